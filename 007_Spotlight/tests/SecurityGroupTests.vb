Imports Spotlight.Security
Imports Spotlight.UserProfileManager
Imports Spotlight.Data.SQLFunctions

''' <summary>Security groups with their rights and users, and security components.</summary>
Public Class SecurityGroupTests

    ''' <summary>A group row of its own (the code reads and updates groups, it makes none), with the test user in it.</summary>
    Friend Shared Function NewGroup(ByVal strToken As String, ByVal Description As String) As String
        ' The group ID is a 36-character GUID string, which matches the VarChar(36) parameters.
        Dim strGroup As String = Guid.NewGuid.ToString
        Dim objHelper As New DataHelper(strToken, False)
        objHelper.ExecuteQuery(CommandType.Text, "INSERT INTO SEC_Group VALUES (@ID, @Desc)", {InitializeParameter("@ID", SqlDbType.VarChar, 36, strGroup), InitializeParameter("@Desc", SqlDbType.VarChar, 255, Description)})
        ' Adds the test user to the group, which is why GetUserList later returns "spot".
        objHelper.ExecuteQuery(CommandType.Text, "INSERT INTO SEC_GroupUsers VALUES (@ID, @User)", {InitializeParameter("@ID", SqlDbType.VarChar, 36, strGroup), InitializeParameter("@User", SqlDbType.VarChar, 36, UserCLID)})
        Return strGroup
    End Function

    Friend Shared Function NewComponent(ByVal strToken As String, ByRef NameKey As String) As SecurityComponent
        ' NameKey is ByRef so the caller gets back the generated unique key.
        NameKey = "Clients" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim objComponent As New SecurityComponent(strToken, False)
        objComponent.NameKey = NameKey : objComponent.Description = "Client maintenance"
        ' The indexer sets function-name slots by number; slots 1 and 30 are filled and slot 2 is
        ' left unset.
        objComponent(1) = "View" : objComponent(30) = "Export"
        Assert.True(objComponent.Update(strToken))
        ' Reloading by NameKey fills in the stored component, so the returned object carries the
        ' ComponentID that callers use.
        Assert.True(objComponent.Refresh(strToken, NameKey:=NameKey))
        Return objComponent
    End Function

    <Fact> Public Sub SecurityGroupsRightsAndUsers()
        Dim strToken As String = Login()
        Dim strGroup As String = NewGroup(strToken, "Clerks")
        Dim objGroup As New SecurityGroup(strToken, False)
        Assert.True(objGroup.Refresh(strToken, strGroup))
        Assert.Equal("Clerks", objGroup.GroupDescription)
        objGroup.GroupDescription = "Senior clerks"
        Assert.True(objGroup.Update(strToken))
        Dim objLoaded As New SecurityGroup(strToken, False)
        Assert.True(objLoaded.Refresh(strToken, strGroup))
        Assert.Equal("Senior clerks", objLoaded.GroupDescription)
        ' Only the test user was added to the group, so the member list holds exactly "spot".
        Assert.Equal({"spot"}, objLoaded.GetUserList(strToken).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("LoginName")))

        Dim strNameKey As String = Nothing
        Dim strComponent As String = NewComponent(strToken, strNameKey).ComponentID
        ' Rights are flags combined with Or, and the stored value is 128 Or 1024, that is 1152.
        Assert.True(objGroup.AddRights(strToken, strComponent, FunctionAccessRights.Group_Can_View_Group Or FunctionAccessRights.Groups_Can_Get_Rights))
        Assert.Equal(128 Or 1024, objGroup.GetRights(strToken, strComponent))
        ' UpdateRights replaces the stored rights rather than adding to them, so 1152 becomes 256.
        Assert.True(objGroup.UpdateRights(strToken, strComponent, FunctionAccessRights.Groups_Can_Maintain_Group))
        ' Rights can also be read by the component's NameKey instead of its ID.
        Assert.Equal(256, objGroup.GetRights(strToken, NameKey:=strNameKey))
        Dim objHelper As New DataHelper(strToken, False)
        ' RemoveRights takes the GroupRightsID row key, so it is read straight from
        ' SEC_GroupRights. Afterwards GetRights reports 0.
        objHelper.GetDataSet(CommandType.Text, "SELECT GroupRightsID FROM SEC_GroupRights WHERE SecGroupID = @ID", {InitializeParameter("@ID", SqlDbType.VarChar, 36, strGroup)})
        Assert.True(objGroup.RemoveRights(strToken, objHelper.DataSet.Tables(0).Rows(0)(0).ToString))
        Assert.Equal(0, objGroup.GetRights(strToken, strComponent))
    End Sub

    <Fact> Public Sub SecurityComponents()
        Dim strToken As String = Login()
        Dim strNameKey As String = Nothing
        Dim objComponent As SecurityComponent = NewComponent(strToken, strNameKey)
        ' An unset slot reads as an empty string, not Nothing.
        Assert.Equal({"Client maintenance", "View", "", "Export"}, {objComponent.Description, objComponent(1), objComponent(2), objComponent(30)})
        objComponent.Description = "Clients" : objComponent(2) = "Edit"
        Assert.True(objComponent.Update(strToken))
        Dim objLoaded As New SecurityComponent(strToken, False)
        ' A separate object loaded by ComponentID shows that the description change and the new
        ' slot 2 were stored.
        Assert.True(objLoaded.Refresh(strToken, objComponent.ComponentID))
        Assert.Equal({strNameKey, "Clients", "View", "Edit", "Export"}, {objLoaded.NameKey, objLoaded.Description, objLoaded(1), objLoaded(2), objLoaded(30)})
    End Sub

End Class

Public Class SecurityRules

    ''' <summary>Rights and functions are stored as RC4+hex under the code's own (placeholder) keys.</summary>
    <Fact> Public Sub RightsAndFunctionsAreStoredEncrypted()
        Dim strToken As String = Login()
        Dim strGroup As String = SecurityGroupTests.NewGroup(strToken, "Auditors")
        Dim objComponent As SecurityComponent = SecurityGroupTests.NewComponent(strToken, Nothing)
        Dim objGroup As New SecurityGroup(strToken, False)
        ' Setting SecGroupID without Refresh is enough for AddRights.
        objGroup.SecGroupID = strGroup
        Assert.True(objGroup.AddRights(strToken, objComponent.ComponentID, 2048))
        Dim objHelper As New DataHelper(strToken, False)
        objHelper.GetDataSet(CommandType.Text, "SELECT r.Rights, c.Functions FROM SEC_GroupRights r INNER JOIN SEC_Component c ON r.ComponentID = c.ComponentID WHERE r.SecGroupID = @ID", {InitializeParameter("@ID", SqlDbType.VarChar, 36, strGroup)})
        Dim objRow As DataRow = objHelper.DataSet.Tables(0).Rows(0)
        ' Rights are stored as the decimal text of the flags, encrypted under the rights key.
        ' Functions decrypt under the component key to the slot names joined by "|", with empty
        ' slots between View and Export.
        Assert.Equal("2048", CryptUtilities.DecryptString(objRow("Rights").ToString, "YOUR_RIGHTS_KEY"))
        Assert.StartsWith("View|||", CryptUtilities.DecryptString(objRow("Functions").ToString, "YOUR_COMPONENT_KEY"))
    End Sub

    ''' <summary>No rights, no component or nothing changed: no write; an unknown component or group: not found.</summary>
    <Fact> Public Sub RefusedAndUnchangedCallsWriteNothing()
        Dim strToken As String = Login()
        Dim objGroup As New SecurityGroup(strToken, False)
        Assert.True(objGroup.Refresh(strToken, SecurityGroupTests.NewGroup(strToken, "Tellers")))
        ' An empty component ID or zero rights is refused, and GetRights without a component gives
        ' 0.
        Assert.False(objGroup.AddRights(strToken, "", 4))
        Assert.False(objGroup.AddRights(strToken, Guid.NewGuid.ToString, 0))
        Assert.Equal(0, objGroup.GetRights(strToken))
        ' Update with nothing changed returns True. After the description change the test expects
        ' False, and the Refresh below shows the stored description still "Tellers".
        Assert.True(objGroup.Update(strToken))
        objGroup.GroupDescription = "Administrators"
        Assert.False(objGroup.Update(strToken))
        Assert.True(objGroup.Refresh(strToken, objGroup.SecGroupID))
        Assert.Equal("Tellers", objGroup.GroupDescription)
        ' An unknown group ID, an unknown NameKey or no key at all makes Refresh return False.
        Assert.False(New SecurityGroup(strToken, False).Refresh(strToken, Guid.NewGuid.ToString))
        Assert.False(New SecurityComponent(strToken, False).Refresh(strToken, NameKey:="NoSuchComponent"))
        Assert.False(New SecurityComponent(strToken, False).Refresh(strToken))
    End Sub

End Class

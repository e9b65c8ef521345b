Imports Spotlight.ClientServices.Client

''' <summary>
''' Tests for finding, listing and maintaining clients, and for relationships, defaults and
''' assumptions between them.
''' </summary>
Public Class ClientTests

    ''' <summary>A new individual in the login's group, with a surname unique to the run.</summary>
    Friend Shared Function NewIndividual(ByVal strToken As String, ByVal First1 As String, ByRef Surname As String) As String
        ' Starts empty; CreateIndividual is expected to fill it with the new client's ID, which is
        ' returned.
        Dim strCLID As String = ""
        ' Eight hex digits of a new GUID make the surname unique to the run, so searches by
        ' surname see only this run's rows; callers passing Nothing discard it.
        Surname = "Smith" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The 4 May 1980 birth date is what the 1980 and 1990 search windows below are checked
        ' against.
        Assert.True(New Individual(strToken, False).CreateIndividual(strCLID, Surname, 1, "", First1:=First1, DateOfBirth:=#5/4/1980#, Gender_ID:=2))
        Return strCLID
    End Function

    <Fact> Public Sub FindAndListClients()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        Dim strCLID As String = NewIndividual(strToken, "Ann", strSurname)
        Dim strCompany As String = New Company(strToken, False).CreateCompany2("Acme " & strSurname, 1, GroupCLID, EstablishedDate:=#3/1/2001#)
        Dim objClient As New Client(strToken, False)
        Dim objFound As DataSet = objClient.GetClients(DisplayName:=strSurname)
        ' The surname matches two clients, the individual and "Acme " plus the surname, and the
        ' company comes first in row 0.
        Assert.Equal(2, objFound.Tables("Clients").Rows.Count)
        Assert.Equal("Acme " & strSurname, objFound.Tables(0).Rows(0)("Name"))
        ' With a group and a CLID, GetClients returns exactly one row, the individual, named by
        ' its surname.
        Assert.Equal(strSurname, objClient.GetClients(GroupCLID, strCLID).Tables(0).Rows.Cast(Of DataRow).Single()("Name"))
        ' Of the rows returned, exactly one has fCompany False, the individual created above.
        Assert.Equal(1, objClient.GetSpecifiedClients(New Integer() {1}, True, "", "", strSurname).Tables("SpecifiedClients").Select("fCompany = False").Length)
        ' With False and the group given, the same surname gives Nothing rather than an empty
        ' DataSet.
        Assert.Null(objClient.GetSpecifiedClients(New Integer() {1}, False, GroupCLID, "", strSurname))
        Assert.Contains(strCLID, New Individual(strToken, False).SearchIndividual(GroupCLID, "An", strSurname, #1/1/1980#, #12/31/1980#))
        ' A search with no match returns text containing "<Error>" instead of throwing.
        Assert.Contains("<Error>", New Individual(strToken, False).SearchIndividual(GroupCLID, "An", strSurname, #1/1/1990#, #12/31/1990#))
        Assert.Contains(strCompany, New Company(strToken, False).SearchCompany(GroupCLID, "Acme " & strSurname))
        ' Date filters match at midnight.
        Assert.Equal(strCLID, New Individual(strToken, False).GetIndividual(GroupCLID, Surname:=strSurname, DateOfBirth:=#5/4/1980#).Tables(0).Rows(0)("ID"))
        ' The company's EstablishedDate filter matches the date it was created with, as the
        ' individual's DateOfBirth does above.
        Assert.Equal(strCompany, New Company(strToken, False).GetCompany(GroupCLID, CompanyName:="Acme " & strSurname, EstablishedDate:=#3/1/2001#).Tables(0).Rows(0)("ID"))
        ' Navigation: the clients of a group and of the groups below it.
        Dim strOwn As String = New Company(strToken, False).CreateCompany2("Own " & strSurname, 1, UserCLID)
        ' Tree lists the CLIDs in the ClientHierachy table, keeping that table name as it is
        ' spelled.
        Dim Tree = Function(strGroup As String) objClient.HierarchyClients(strGroup).Tables("ClientHierachy").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLID"))).ToList()
        ' The group's tree must include all three clients, the one created under UserCLID as well,
        ' while the tree below it holds only its own.
        Assert.Subset(New HashSet(Of String)(Tree(GroupCLID)), New HashSet(Of String)({strCLID, strCompany, strOwn}))
        Assert.Equal({strOwn}, Tree(UserCLID).Intersect({strCLID, strCompany, strOwn}))
    End Sub

    <Fact> Public Sub MaintainAnIndividual()
        Dim strToken As String = Login()
        Dim objPerson As New Individual(strToken, False)
        objPerson.Surname = "Jones" : objPerson.First1 = "Bea" : objPerson.DateOfBirth = #5/4/1980# : objPerson.TitleID = 3
        objPerson.RecordTypeID = 1 : objPerson.IsMarried = True : objPerson.Occupation = "Teacher" : objPerson.Avocation1 = "Diving"
        ' Update on an object with no CLID creates the client, and objPerson.CLID is then used as
        ' its ID.
        Assert.True(objPerson.Update())
        Dim objLoaded As New Individual(strToken, False)
        Assert.True(objLoaded.Refresh(GroupCLID, objPerson.CLID))
        ' DisplayName is read back as first name then surname, "Bea Jones".
        Assert.Equal({"Bea Jones", "Teacher", "Diving"}, {objLoaded.DisplayName, objLoaded.Occupation, objLoaded.Avocation1})
        Assert.Equal(#5/4/1980#, objLoaded.DateOfBirth)
        Assert.True(objLoaded.IsMarried)
        objLoaded.Surname = "Brown" : objLoaded.Occupation = "Principal" : objLoaded.ReasonContact = "Wants a review of her cover"
        Assert.True(objLoaded.Update())
        Assert.True(objPerson.Refresh(GroupCLID, objPerson.CLID))
        ' Two objects on one record: objPerson sees objLoaded's changes after Refresh, and TitleID
        ' keeps 3 because the second Update did not change it.
        Assert.Equal({"Bea Brown", "Principal", 3L, "Wants a review of her cover"}, {objPerson.DisplayName, objPerson.Occupation, objPerson.TitleID, objPerson.ReasonContact})
        Assert.True(objPerson.DeleteClient(objPerson.CLID))
        ' After DeleteClient, Refresh reports False.
        Assert.False(objLoaded.Refresh(GroupCLID, objPerson.CLID))
    End Sub

    <Fact> Public Sub MaintainACompany()
        Dim strToken As String = Login()
        Dim objCompany As New Company(strToken, False)
        objCompany.CompanyName = "Acme" : objCompany.TradeName = "Acme Trading" : objCompany.RegistrationNo = "2001/1"
        objCompany.CompanyType = 2 : objCompany.RecordTypeID = 1 : objCompany.TotalPayRoll = 1234.5
        Assert.True(objCompany.Update())
        Dim objLoaded As New Company(strToken, False)
        Assert.True(objLoaded.Refresh(GroupCLID, objCompany.CLID))
        Assert.Equal({"Acme", "Acme Trading", "2001/1"}, {objLoaded.CompanyName, objLoaded.TradeName, objLoaded.RegistrationNo})
        ' CDbl puts TotalPayRoll on the same type as 1234.5 for the comparison.
        Assert.Equal(1234.5, CDbl(objLoaded.TotalPayRoll))
        objLoaded.TradeName = "Acme Holdings"
        Assert.True(objLoaded.Update())
        Assert.True(objCompany.Refresh(GroupCLID, objCompany.CLID))
        ' CLng puts CompanyType on the same type as 2L.
        Assert.Equal({"Acme Holdings", 2L}, {objCompany.TradeName, CLng(objCompany.CompanyType)})
        Assert.True(objCompany.DeleteClient(objCompany.CLID))
        Assert.False(objLoaded.Refresh(GroupCLID, objCompany.CLID))
    End Sub

    <Fact> Public Sub RelationshipsDefaultsAndAssumptions()
        Dim strToken As String = Login()
        Dim strParent As String = NewIndividual(strToken, "Pat", Nothing)
        Dim strChild As String = NewIndividual(strToken, "Kim", Nothing)
        Dim objClient As New Client(strToken, False)
        ' One call records both directions: type 3 from child to parent and type 4 from parent to
        ' child, as the next two checks show.
        Assert.True(objClient.SetRelationship(strParent, 3, strChild))
        Assert.True(objClient.CheckIfRelationshipExists(strChild, strParent, 3))
        Assert.True(objClient.CheckIfRelationshipExists(strParent, strChild, 4))
        ' The parent has exactly one relationship row, naming the child and described as "Child
        ' of".
        Dim objRow As DataRow = objClient.GetRelationships(strParent).Tables("Relationships").Rows.Cast(Of DataRow).Single()
        Assert.Equal({strChild, "Child of"}, {objRow("Related_CLID"), objRow("Relationship")})
        Assert.Equal(strChild, objClient.GetRelationships(strParent, True).Tables(0).Rows(0)("CLID"))
        Assert.True(objClient.DeleteRelationships(strParent, 3, strChild))
        ' Deleting the type 3 relationship also removes what was found from the child's side.
        Assert.False(objClient.CheckIfRelationshipExists(strChild, strParent, 3))
        Assert.True(objClient.CreateClientDefaults(strParent, 2))
        Assert.True(objClient.InsertClientAssumptionsfromGlobal(strParent))
        Dim objHelper As New DataHelper(strToken, False)
        ' The raw SQL counts the parent's assumption rows; the result is read from
        ' objHelper.DataSet, which the next line expects to hold nine.
        objHelper.GetDataSet(CommandType.Text, "Select count(*) from T_ClientAssumptions Where CLID = @CLID", {SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, strParent)})
        Assert.Equal(9, CInt(objHelper.DataSet.Tables(0).Rows(0)(0)))
    End Sub

End Class

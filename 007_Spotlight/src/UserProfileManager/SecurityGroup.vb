' Stores and reads one security group's description and its per-component rights through the
' inherited data-services layer. Most methods build a fresh SecurityUtilities, check the caller
' and its initialisation for the named operation, fill the shared parameter array, then run SQL or
' a stored procedure. Rights travel as an integer that AddRights and UpdateRights RC4-encrypt and
' hex-encode before storing, and GetRights reverses both steps. Refresh loads SecGroupID and
' GroupDescription and clears the change flag, and Update writes the description back only when
' that flag is set and no group already has that description.
Imports System.Security
Imports System.Security.Cryptography
Imports Spotlight.Data
Imports Spotlight.Security

Namespace UserProfileManager
Public Class SecurityGroup
    Inherits Spotlight.Data.DataServices
    ''' <summary>
    ''' Shared by every method: each one creates a new instance at its start and releases it in its
    ''' Finally block, so no call reuses another call's instance.
    ''' </summary>
    Private objSecurityUtilities As SecurityUtilities
    Private mSecGroupID As String
    ''' <summary>
    ''' Set by either property setter and cleared only by a successful Refresh; Update returns True
    ''' without touching the database while it is False.
    ''' </summary>
    Private bDataChanged As Boolean
    Private mGroupDescription As String
    
    Public Property GroupDescription() As String
        Set(ByVal Value As String)
            mGroupDescription = Value.Trim
            bDataChanged = True
        End Set
        Get
            Return mGroupDescription
        End Get
    End Property

    ''' <summary>
    ''' Unlike GroupDescription, the value is stored untrimmed, so surrounding spaces reach every
    ''' query that filters on SecGroupID.
    ''' </summary>
    Public Property SecGroupID() As String
        Set(ByVal Value As String)
            mSecGroupID = Value
            bDataChanged = True
        End Set
        Get
            Return mSecGroupID
        End Get
    End Property

    Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
        MyBase.New(Token, LogTrace)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the initialisation check fails. Unlike the other public methods, it
    ''' does not call PerformSpotlightAuthentication first.
    ''' </summary>
    Public Function GetUserList(ByVal Token As String) As DataSet
    
        Dim ds As DataSet
        Try
            objSecurityUtilities = New SecurityUtilities(Me.Token, LogTrace)
            If Not objSecurityUtilities.Initialised("SecGroup.GetUserList", Token) Then Exit Function
            Me.InitializeIDbDataParamters(1)
            Select Case Me.ProviderType
                Case Spotlight.Data.ProviderType.SQL
                    ' The group id is passed as a 16-byte UniqueIdentifier here, while every other
                    ' method passes it as VarChar, so SecGroupID must hold GUID text for this
                    ' call. Only the SQL provider fills the parameter.
                    Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@pGroupID", SqlDbType.UniqueIdentifier, 16, Me.SecGroupID)
            End Select

            ds = Me.GetDataSet(Token, CommandType.StoredProcedure, "SEC_GetUsersOfSecurityGroup", Me.IDBDataParameter, "")

        Catch ex As Exception
            ' Callers always receive a plain Exception whose message is the original exception's
            ' full text, including its stack trace.
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Inserts a new rights row linking this group to pComponentID and returns the result of
    ''' UpdateData. It returns False on failed authentication, an empty component id, a rights value
    ''' of zero or less, or a failed initialisation check.
    ''' </summary>
    Public Function AddRights(ByVal Token As String, ByVal pComponentID As String, ByVal pRights As Integer) As Boolean
        Dim strCrypt As String
        Dim strHex As String
        Dim bReturn As Boolean
        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Caller As String = Me.GetLoginUserName()
            If (objSecurityUtilities.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                bReturn = False
                ' The early Exit Function returns the default Boolean, which is False.
                If pComponentID.Trim.Length = 0 Or pRights <= 0 Then Exit Function
                If objSecurityUtilities.Initialised("SecGroup.AddRights", Token) = False Then Exit Function
                ' Rights are stored as text: for example, pRights = 5 becomes "5", is
                ' RC4-encrypted with the rights key, and is then hex-encoded, so the RIGHTS column
                ' holds only hex characters. GetRights depends on this exact order.
                strCrypt = CryptUtilities.RC4EncryptDecrypt(CStr(pRights), "YOUR_RIGHTS_KEY")
                strHex = CryptUtilities.StringToHex(strCrypt)

                Dim strSQL As String = "INSERT INTO SEC_GROUPRIGHTS(SECGROUPID,ComponentID,RIGHTS) VALUES (@SecGroupID, @pComponentID, @strFunc)"
                Me.InitializeIDbDataParamters(3)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@SecGroupID", SqlDbType.VarChar, 255, Me.SecGroupID)
                        Me.IDBDataParameter(1) = SQLFunctions.InitializeParameter("@pComponentID", SqlDbType.VarChar, 255, pComponentID)
                        Me.IDBDataParameter(2) = SQLFunctions.InitializeParameter("@strFunc", SqlDbType.VarChar, 255, strHex)
                End Select
                bReturn = Me.UpdateData(Token, CommandType.Text, strSQL, IDBDataParameter)
            End If
            Data = Nothing
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Uses the same checks and the same encoding as AddRights, but rewrites an existing row
    ''' matched by both component id and group id. If no row matches, nothing is inserted.
    ''' </summary>
    Public Function UpdateRights(ByVal Token As String, ByVal pComponentID As String, ByVal pRights As Integer) As Boolean
        Dim strCrypt As String
        Dim strHex As String
        Dim bReturn As Boolean
        Try

            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Caller As String = Me.GetLoginUserName()
            If (objSecurityUtilities.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                bReturn = False
                If pComponentID.Trim.Length = 0 Or pRights <= 0 Then Exit Function
                If objSecurityUtilities.Initialised("SecGroup.UpdateRights", Token) = False Then Exit Function
                strCrypt = CryptUtilities.RC4EncryptDecrypt(CStr(pRights), "YOUR_RIGHTS_KEY")
                strHex = CryptUtilities.StringToHex(strCrypt)

                ' The parameters are bound by name, so their order in the array does not have to
                ' follow their order in the statement.
                Dim strSQL As String = "UPDATE SEC_GROUPRIGHTS SET RIGHTS = @Func WHERE COMPONENTID = @ComponentID AND SECGROUPID = @SecGroupID"
                Me.InitializeIDbDataParamters(3)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Func", SqlDbType.VarChar, 255, strHex)
                        Me.IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ComponentID", SqlDbType.VarChar, 255, pComponentID)
                        Me.IDBDataParameter(2) = SQLFunctions.InitializeParameter("@SecGroupID", SqlDbType.VarChar, 255, Me.SecGroupID)
                End Select
                bReturn = Me.UpdateData(Token, CommandType.Text, strSQL, Me.IDBDataParameter)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            Me.objSecurityUtilities = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Deletes a single rights row by its own GROUPRIGHTSID, not by group and component, so the
    ''' caller needs that row key, typically read from a query result.
    ''' </summary>
    Public Function RemoveRights(ByVal Token As String, ByVal pGroupRightsID As String) As Boolean
        Dim bReturn As Boolean
        Try
            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Caller As String = Me.GetLoginUserName()
            If (objSecurityUtilities.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                bReturn = False
                If pGroupRightsID.Trim.Length = 0 Then Exit Function
                If objSecurityUtilities.Initialised("SecGroup.RemoveRights", Token) = False Then Exit Function
                Dim strSQL As String = "DELETE FROM SEC_GROUPRIGHTS WHERE GROUPRIGHTSID = @pGroupRightsID"
                Me.InitializeIDbDataParamters(1)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@pGroupRightsID", SqlDbType.VarChar, 255, pGroupRightsID)
                End Select
                bReturn = Me.UpdateData(Token, CommandType.Text, strSQL, IDBDataParameter)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the decoded rights integer, or 0 when no id is given, initialisation fails or no
    ''' data set comes back. Unlike AddRights, it does not call PerformSpotlightAuthentication.
    ''' </summary>
    Public Function GetRights(ByVal Token As String, Optional ByVal pComponentID As String = "", Optional ByVal NameKey As String = "") As Integer
        Dim ds As DataSet
        Dim RetValue As Integer


        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)
            RetValue = 0
            ' Checking for empty ids before initialisation means a call with no ids returns 0
            ' without any security or database work.
            If pComponentID.Trim.Length = 0 And NameKey.Trim.Length = 0 Then Return 0
            If (objSecurityUtilities.Initialised("SecGroup.GetRights", Token) = False) Then Exit Function
            Me.InitializeIDbDataParamters(2)
            Select Case Me.ProviderType
                Case Spotlight.Data.ProviderType.SQL
                    ' Only the group parameter is inside the provider switch; the second parameter
                    ' below is created for every provider.
                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@SecGroupID", SqlDbType.VarChar, 255, Me.SecGroupID)
            End Select
            Dim StrSQL As String
            ' A component id takes precedence, so NameKey is used only when pComponentID is blank.
            ' Both branches assign StrSQL, so the length test below always passes.
            If pComponentID.Trim.Length > 0 Then
                IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ComponentID", SqlDbType.VarChar, 255, pComponentID)
                StrSQL = "SELECT RIGHTS FROM SEC_GROUPRIGHTS WHERE SECGROUPID = @SecGroupID AND ComponentID = @ComponentID"
            Else
                IDBDataParameter(1) = SQLFunctions.InitializeParameter("@NameKey", SqlDbType.VarChar, 255, NameKey)
                ' Resolves the name key to a component by joining components, groups and rights,
                ' then filters by this group.
                StrSQL = "SELECT SEC_Group.SecGroupID, SEC_Component.NameKey, SEC_GroupRights.Rights FROM SEC_Component INNER JOIN (SEC_Group INNER JOIN SEC_GroupRights ON SEC_Group.SecGroupID = SEC_GroupRights.SecGroupID) ON SEC_Component.ComponentID = SEC_GroupRights.ComponentID WHERE SEC_Group.SecGroupID = @SecGroupID AND SEC_Component.NameKey = @NameKey"
            End If
            If StrSQL.Trim.Length > 0 Then
                ds = Me.GetDataSet(Token, CommandType.Text, StrSQL, IDBDataParameter, "")
            End If
            If Not (ds Is Nothing) Then
                ' Reverses the AddRights encoding: the hex text is turned back into encrypted
                ' text, and RC4 with the same key restores it, for example back to "5" and then 5.
                ' A value that is not numeric after decoding makes CInt throw, and the exception
                ' is rewrapped.
                Dim strRights As String = CryptUtilities.HexToString(CStr(SQLFunctions.GetFieldValue(ds, "Rights")))
                Dim strResult As String = CryptUtilities.RC4EncryptDecrypt(strRights, "YOUR_RIGHTS_KEY")
                RetValue = CInt(strResult)
            End If
            Data = Nothing
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
            ds = Nothing
        End Try
        Return RetValue
    End Function

    ''' <summary>
    ''' Loads the group's id and description from SEC_GROUP. It returns True only when a data set
    ''' comes back and False when authentication or lookup fails.
    ''' </summary>
    Public Function Refresh(ByVal Token As String, Optional ByVal GroupID As String = "") As Boolean
        Dim bReturn As Boolean = False
        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Caller As String = Me.GetLoginUserName()
            If (objSecurityUtilities.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                Dim bRet As Boolean = False
                ' Written straight to the field, skipping the setter. A blank GroupID keeps the
                ' current SecGroupID, and the new id stays assigned even if the initialisation
                ' check that follows fails.
                If GroupID.Trim.Length > 0 Then mSecGroupID = GroupID
                If (objSecurityUtilities.Initialised("SecGroup.Refresh", Token) = False) Then Exit Function
                Dim strSQL As String = "SELECT * FROM SEC_GROUP WHERE SECGROUPID = @SecGroupID"
                InitializeIDbDataParamters(1)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@SecGroupID", SqlDbType.VarChar, 255, Me.SecGroupID)
                End Select
                
                Dim ds As DataSet = Me.GetDataSet(Token, CommandType.Text, strSQL, IDBDataParameter, "")
                If Not (ds Is Nothing) Then
                    ' These assignments go through the property setters, which set bDataChanged,
                    ' so the reset to False must come after them.
                    Me.SecGroupID = SQLFunctions.GetFieldValue(ds, "SecGroupID").ToString
                    Me.GroupDescription = "" & SQLFunctions.GetFieldValue(ds, "SecGroupDesc").ToString
                    bDataChanged = False
                    bRet = True
                End If
                bReturn = bRet
            End If
            Data = Nothing
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Saves GroupDescription for the current SecGroupID. It returns True with no write when
    ''' nothing has changed since construction or the last Refresh, and False when the description
    ''' is already in use.
    ''' </summary>
    Public Function Update(ByVal Token As String) As Boolean
        Dim bReturn As Boolean
        Dim strSQL As String
        Dim ds As DataSet

        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            objSecurityUtilities = New SecurityUtilities(Me.Token, Me.LogTrace)

            Dim Caller As String = Me.GetLoginUserName()
            If (objSecurityUtilities.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                If bDataChanged = False Then
                    bReturn = True
                    Return bReturn
                End If
                If objSecurityUtilities.Initialised("SecGroup.Update", Token) = False Then Exit Function
                '//-- Check if there is any such specified Group exist in the database
                strSQL = "SELECT SecGroupId FROM SEC_GROUP WHERE SecGroupDesc = @GroupDescription"
                Me.InitializeIDbDataParamters(1)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@GroupDescription", SqlDbType.VarChar, 255, Me.GroupDescription)
                End Select
                ds = Me.GetDataSet(Token, CommandType.Text, strSQL, IDBDataParameter, "")
                ' Any returned data set counts as a match, including this same group's own row. In
                ' that case the method returns False before running the UPDATE.
                If Not (ds Is Nothing) Then
                    bReturn = False
                    Return bReturn
                End If
                strSQL = "UPDATE SEC_GROUP SET SECGROUPDESC = @GroupDescription WHERE SECGROUPID = @SecGroupID "
                Me.InitializeIDbDataParamters(2)
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@GroupDescription", SqlDbType.VarChar, 255, Me.GroupDescription)
                        Me.IDBDataParameter(1) = SQLFunctions.InitializeParameter("@SecGroupID", SqlDbType.VarChar, 255, Me.SecGroupID)
                End Select
                ' bDataChanged is not cleared here, so a second Update call without a Refresh
                ' between them writes again.
                bReturn = Me.UpdateData(Token, CommandType.Text, strSQL, Me.IDBDataParameter)
            End If
            Data = Nothing
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            objSecurityUtilities = Nothing
            ds = Nothing
        End Try
        Return bReturn
    End Function
End Class
End Namespace

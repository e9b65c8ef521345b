Imports Spotlight.Data
Imports Spotlight.Security

Namespace UserProfileManager

    ''' <summary>
    ''' Logs a user in and returns the token every data class takes: "#" and the encryption, with
    ''' DataHelper's key, of "connection|UserCLID|DisplayName|ParentCLID" (see TokenPart), read from
    ''' the login's T_UsersGroups row. With an initial catalog the data source is a SQL Server
    ''' (BuildConnectionString's OLE DB form); without one it is an ODBC data source name (DSN),
    ''' which names its own database. A login that is refused, or has no T_UsersGroups row, gets "".
    ''' </summary>
    Public Class SecurityServices
        Implements ISecurityServices

        Public Function InitialiseToken(ByVal UserName As String, ByVal Password As String, Optional ByVal Datasource As String = "", Optional ByVal InitialCatalog As String = "", Optional ByVal PesistSecInfo As Boolean = True) As String Implements ISecurityServices.InitialiseToken
            Dim strConnection As String
            If InitialCatalog.Trim.Length > 0 Then
                strConnection = SQLFunctions.BuildConnectionString(UserName, Password, Datasource, InitialCatalog, , PesistSecInfo)
            Else
                strConnection = SQLFunctions.BuildConnectionString(UserName, Password, Datasource)
            End If
            Try
                Dim objDataHelper As New DataHelper(strConnection, False)
                If objDataHelper.GetDataSet(CommandType.Text, "Select UserGroup_CLID, DisplayName, Parent_CLID from T_UsersGroups Where LoginName = SUser_SName()") Then
                    Dim objLogin As DataRow = objDataHelper.DataSet.Tables(0).Rows(0)
                    Return "#" & CryptUtilities.EncryptString(String.Join("|", strConnection, objLogin("UserGroup_CLID"), objLogin("DisplayName"), objLogin("Parent_CLID")), DataHelper.SL_TokenKey)
                End If
            Catch ex As Exception
                ' The connection is refused (a wrong password, for one): no token.
            End Try
            Return ""
        End Function

    End Class
End Namespace

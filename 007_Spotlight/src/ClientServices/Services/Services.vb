Imports Spotlight.Data.SQLFunctions
Imports Spotlight.Data
Imports Spotlight.ClientServices
Imports Spotlight.ClientServicesConstants
Imports Spotlight.Misc

Namespace ClientServices.Services

    ''' <summary>
    ''' Queries T_UsersGroups for user and group details, either inside the caller's data
    ''' transaction or on its own connection.
    ''' </summary>
    <Serializable()> _
    Public Class Services
        Inherits Spotlight.Data.DataServices

        ''' <summary>
        ''' Creates an instance for use outside a transaction; Token goes to the base class, and the
        ''' non-transactional branches of GetUserDetail and GetUsersGroups pass the Token member as
        ''' their connection argument.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)

        End Sub


        ''' <summary>
        ''' Creates an instance bound to an existing DataTransaction; each query method branches on
        ''' UseTransactions and, when set, calls the GetDataSet overload that takes no connection
        ''' argument.
        ''' </summary>
        Public Sub New(ByVal Transaction As DataTransaction)
            MyBase.New(Transaction)
        End Sub

        ''' <summary>
        ''' Returns the T_UsersGroups rows whose MainFrameLogin equals the argument, in a table
        ''' named UserDetailFromMainFrameLogin; unlike the other queries, its non-transactional path
        ''' connects with a connection string built here instead of Token.
        ''' </summary>
        Public Function GetUserDetailFromMainFrameLogin(ByVal MainFrameLogin As String) As DataSet
            Dim dsReturn As DataSet = Nothing

            Try
                Dim strSQL As String

                ' Doubling single quotes keeps the login inside the SQL string literal: ab'c
                ' becomes 'ab''c'.
                strSQL = "Select UserGroup_CLID, CreationDate, LoginName, LastContractNo, BrokerNo, BrokerStatus," & _
                "CommencementDate, TerminationDate, TerminationReason, DisplayName, Parent_CLID," & _
                "UserGroupType_ID, CommissionPerc, TrailCommissionPerc, LapsePercent from T_UsersGroups Where " & _
                "MainFrameLogin = '" & Replace(MainFrameLogin, "'", "''") & "'"

                Dim strConString As String
                ' This connection string is used only outside a transaction; the transactional
                ' call runs on the transaction's connection.
                strConString = SQLFunctions.BuildConnectionString("systemuser", "<password>", , , , False)

                If Me.UseTransactions Then
                    dsReturn = GetDataSet(CommandType.Text, strSQL, Nothing, "UserDetailFromMainFrameLogin")
                Else
                    dsReturn = GetDataSet(strConString, CommandType.Text, strSQL, Nothing, "UserDetailFromMainFrameLogin")
                End If

            Catch ex As Exception
                ' Every failure is rethrown as a plain Exception whose message is the original's
                ' full ToString text (type, message and stack trace), so callers cannot catch the
                ' original exception type.
                Throw New Exception(ex.ToString)
            End Try
            Return dsReturn
        End Function

        ''' <summary>
        ''' Returns the user's details plus RecordType_ID from T_Client and ReportName from
        ''' T_Contact in a table named UserDetail; both joins are inner, so a user with no matching
        ''' client or contact row yields an empty table.
        ''' </summary>
        Public Function GetUserDetail(Optional ByVal CLID As String = "") As DataSet
            Dim dsReturn As DataSet = Nothing
            Try

                Dim strSQL As String
                strSQL = "SELECT T_UsersGroups.UserGroup_CLID, T_UsersGroups.CreationDate, T_UsersGroups.LoginName, " & _
                       "T_UsersGroups.LastContractNo, T_UsersGroups.BrokerNo, T_UsersGroups.BrokerStatus, " & _
                       " T_UsersGroups.CommencementDate, T_UsersGroups.TerminationDate,  " & _
                       "T_UsersGroups.TerminationReason, T_UsersGroups.DisplayName, T_UsersGroups.Parent_CLID," & _
                       " T_UsersGroups.UserGroupType_ID,  " & _
                       "T_UsersGroups.CommissionPerc , T_UsersGroups.TrailCommissionPerc, " & _
                       " T_UsersGroups.MainFrameLogin , T_Client.RecordType_ID,  " & _
                       "T_UsersGroups.LapsePercent, T_Contact.ReportName " & _
                       "FROM T_UsersGroups INNER JOIN  " & _
                       "T_Client ON T_UsersGroups.UserGroup_CLID = T_Client.CLID INNER JOIN " & _
                       "T_Contact ON T_Client.CLID = T_Contact.CLID " & _
                       "WHERE "

                ' An empty or whitespace CLID selects the row for the current SQL Server login,
                ' SUSER_SNAME(), instead.
                If CLID.Trim.Length > 0 Then
                    ' PrepareGUIDForSP's result is appended with no quoting added here, so it must
                    ' already be a complete SQL literal.
                    strSQL = strSQL & " T_UsersGroups.UserGroup_CLID = " & PrepareGUIDForSP(CLID)
                Else
                    ' SUSER_SNAME() is evaluated by the server, so the row found depends on which
                    ' login the connection used, Token or the transaction's.
                    strSQL = strSQL & " LoginName = SUser_SName()"
                End If

                If Me.UseTransactions Then
                    dsReturn = GetDataSet(CommandType.Text, strSQL, Nothing, "UserDetail")
                Else
                    dsReturn = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "UserDetail")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return dsReturn
        End Function

        ''' <summary>
        ''' Returns neighbours of GroupID in the group hierarchy as a table named UsersGroups, with
        ''' the same six columns in either direction.
        ''' </summary>
        Public Function GetUsersGroups(Optional ByVal GroupID As String = "", Optional ByVal DownHeirarchy As Boolean = True) As DataSet
            Dim dsReturn As DataSet = Nothing
            Try
                With Me.SQLFunctions
                    ' A blank GroupID is replaced by the current login's Parent_CLID. This lookup
                    ' always runs through Token, even when a transaction is in use. If it returns
                    ' Nothing, GroupID stays blank.
                    If GroupID.Trim.Length = 0 Then
                        Dim strSQLGetGroupCLID As String
                        Dim dtsUserDetail As DataSet
                        strSQLGetGroupCLID = "Select Parent_CLID from T_UsersGroups Where LoginName = SUser_SName()"
                        dtsUserDetail = GetDataSet(Token, CommandType.Text, strSQLGetGroupCLID, Nothing, "")
                        If Not dtsUserDetail Is Nothing Then
                            ' The Parent_CLID text found for the current login becomes the GroupID
                            ' used by both queries below.
                            GroupID = GetFieldValue(dtsUserDetail, "Parent_CLID").ToString
                        End If
                    End If
                    Dim strSQL As String
                    ' DownHeirarchy True lists the groups whose parent is GroupID; False returns
                    ' the one group that is GroupID's parent.
                    If DownHeirarchy Then
                        ' Example: with groups B and C both having Parent_CLID A, GroupID A
                        ' returns the rows for B and C; a group with no children gives an empty
                        ' table.
                        strSQL = "Select UserGroup_CLID, BrokerNo, DisplayName, UserGroupType_ID,MainFrameLogin, Parent_CLID from T_UsersGroups Where Parent_CLID = " & PrepareGUIDForSP(GroupID)
                    Else
                        ' Example: if A's Parent_CLID is P, GroupID A returns P's row; if A has no
                        ' parent or does not exist, the subquery yields NULL, the equality matches
                        ' nothing, and the table is empty.
                        strSQL = "Select UserGroup_CLID, BrokerNo, DisplayName, UserGroupType_ID, MainFrameLogin, Parent_CLID from T_UsersGroups Where " _
                                & "UserGroup_CLID = (Select  Parent_CLID From T_UsersGroups Where T_UsersGroups.UserGroup_CLID = " & PrepareGUIDForSP(GroupID) & ")"
                    End If

                    ' Only the final query follows UseTransactions; the Parent_CLID lookup above
                    ' has already run through Token.
                    If UseTransactions Then
                        dsReturn = GetDataSet(CommandType.Text, strSQL, Nothing, "UsersGroups")
                    Else
                        dsReturn = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "UsersGroups")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            ' Nothing is returned only if GetDataSet itself returned Nothing, since any exception
            ' leaves through the Catch instead.
            Return dsReturn
        End Function


        ''' <summary>
        ''' Returns the version of the assembly containing this class, from GetExecutingAssembly, as
        ''' its four dotted parts such as 1.2.0.0.
        ''' </summary>
        Public Function GetVersion() As String

            Dim strVersion As String

            Try
                Dim asbCurrentAssembly As System.Reflection.Assembly
                asbCurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly
                strVersion = asbCurrentAssembly.GetName.Version.ToString

                Return strVersion
            Catch ex As Exception
                ' Failures are wrapped the same way as in the query methods; otherwise the
                ' function returns from inside the Try.
                Throw New Exception(ex.ToString)
            End Try

        End Function

    End Class

End Namespace

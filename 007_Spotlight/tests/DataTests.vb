Imports System.Data.Odbc
Imports Spotlight.Data.SQLFunctions

Public Class DataTests

    ''' <summary>
    ''' Wraps InitializeParameter as a VarChar of size 255, so every value in these tests is bound
    ''' as a string parameter, whatever its own type.
    ''' </summary>
    Private Function Par(ByVal Name As String, ByVal Value As Object) As IDbDataParameter
        Return InitializeParameter(Name, SqlDbType.VarChar, 255, Value)
    End Function

    <Fact> Public Sub DataHelperQueriesTransactionsAndSQLFunctionsHelpers()
        ' The database is expected to map this login to display name "Sam Spot", to hold a SQL
        ' login named spot and to give GBP as master value "2" of ClientCurrency.
        Dim strToken As String = Login()
        Dim objHelper As New DataHelper(strToken, False)
        Assert.True(objHelper.GetDataSet(CommandType.Text, "Select DisplayName from T_UsersGroups Where LoginName = SUser_SName()"))
        Assert.Equal("Sam Spot", objHelper.DataSet.Tables(0).Rows(0)(0))
        ' The fourth argument names the result table, which is read back below as Tables("Logins")
        ' instead of by index.
        Assert.True(objHelper.GetDataSet(CommandType.StoredProcedure, "sp_helplogins", {Par("@LoginNamePattern", "sp%")}, "Logins"))
        Assert.Equal("spot", objHelper.DataSet.Tables("Logins").Rows(0)("LoginName"))
        ' ExecuteQuery returns the rows affected; exactly one row carries the group's CLID.
        Assert.Equal(1, objHelper.ExecuteQuery(CommandType.Text, "Update T_UsersGroups Set BrokerStatus = @Status Where UserGroup_CLID = @CLID", {Par("@Status", "Active"), Par("@CLID", GroupCLID)}))

        Dim strStatus As String = "Select BrokerStatus from T_UsersGroups Where UserGroup_CLID = '" & GroupCLID & "'"
        ' The same DataTransaction is used again after Rollback for a second update, which Commit
        ' makes lasting. Reads go through the separate objHelper, so they show only what the
        ' transaction rolled back or committed.
        Dim objTransaction As New DataTransaction(strToken, False)
        objTransaction.ExecuteQuery(CommandType.Text, "Update T_UsersGroups Set BrokerStatus = @Status Where UserGroup_CLID = @CLID", {Par("@Status", "Rolled back"), Par("@CLID", GroupCLID)})
        objTransaction.Rollback()
        objHelper.GetDataSet(CommandType.Text, strStatus)
        Assert.Equal("Active", objHelper.DataSet.Tables(0).Rows(0)(0))
        objTransaction.ExecuteQuery(CommandType.Text, "Update T_UsersGroups Set BrokerStatus = @Status Where UserGroup_CLID = @CLID", {Par("@Status", "Committed"), Par("@CLID", GroupCLID)})
        objTransaction.Commit()
        objHelper.GetDataSet(CommandType.Text, strStatus)
        Assert.Equal("Committed", objHelper.DataSet.Tables(0).Rows(0)(0))
        Dim strGroup As String = "Select UserGroup_CLID, BrokerStatus from T_UsersGroups Where UserGroup_CLID = '" & GroupCLID & "'"
        objHelper.GetDataSet(CommandType.Text, strGroup)
        ' The change is made in the loaded DataSet and SaveDataSet writes it back using the select
        ' text strGroup; the table is the one named "Table", since this select gave no name.
        objHelper.DataSet.Tables(0).Rows(0)("BrokerStatus") = "Saved"
        objHelper.SaveDataSet(strToken, strGroup, objHelper.DataSet, "Table")
        ' After the save the helper's connection is expected to be closed again.
        Assert.Equal(ConnectionState.Closed, objHelper.Connection.State)
        objHelper.GetDataSet(CommandType.Text, strStatus)
        Assert.Equal("Saved", objHelper.DataSet.Tables(0).Rows(0)(0))

        ' The catalogue helpers work from the token alone: a known and an unknown column, the
        ' login spot, the database user given in upper case as SPOT, and a master field value.
        Assert.True(CheckifFieldExists(strToken, False, "T_Client", "Rem_CLID"))
        Assert.False(CheckifFieldExists(strToken, False, "T_Client", "NoSuchColumn"))
        Assert.True(IsSQLLogin(strToken, False, "spot"))
        Assert.True(IsDBUser(strToken, False, "SPOT"))
        Assert.False(IsDBUser(strToken, False, "nobody"))
        Assert.Equal("GBP", GetMasterFieldValue(strToken, False, "ClientCurrency", "2"))
    End Sub

    ''' <summary>The ODBC seam: @names bound in marker order (one name twice), SqlTypes nulls as
    ''' NULL, procedures with and without parameters, T-SQL EXEC and IF ... ELSE.</summary>
    <Fact> Public Sub OdbcSeamBindsNamesNullsProceduresAndTSql()
        Dim objHelper As New DataHelper(Login(), False)
        ' @B comes before @A in the text and @A appears twice, so binding has to follow the order
        ' of the markers, not the order of the array. The empty string given for @A reaches the
        ' server as NULL, as the ANull column shows.
        Assert.True(objHelper.GetDataSet(CommandType.Text, "Select @B as B, @A as A, @A is null as ANull, @B is null as BNull", {Par("@A", ""), Par("@B", "b")}))
        Dim objRow As DataRow = objHelper.DataSet.Tables(0).Rows(0)
        Assert.Equal("b", objRow("B"))
        Assert.Equal(DBNull.Value, objRow("A"))
        ' The is-null tests come back as integers, so they are read with CLng: 1 for @A and 0 for
        ' @B.
        Assert.Equal({1L, 0L}, {CLng(objRow("ANull")), CLng(objRow("BNull"))})
        ' A Nothing value for the procedure's only parameter still has to run.
        Assert.True(objHelper.GetDataSet(CommandType.StoredProcedure, "sp_helplogins", {Par("@LoginNamePattern", Nothing)}))
        Assert.True(objHelper.GetDataSet(CommandType.Text, "EXEC cs3_GetMasterData 'ClientType_ID', '2'"))
        Assert.Equal(2, CInt(objHelper.DataSet.Tables(0).Rows(0)(0)))
        ' No object named 'nothing' is expected, so the ELSE branch runs and X is 1.
        Assert.True(objHelper.GetDataSet(CommandType.Text, "if exists (select * from sysobjects where name = 'nothing') select 0 as X Else select 1 as X"))
        Assert.Equal(1, CInt(objHelper.DataSet.Tables(0).Rows(0)("X")))
    End Sub

    ''' <summary>GetProviderType: ODBC tokens (reported as SQL, with an OdbcConnection), SQLOLEDB
    ''' and a provider that is not recognised (Mono has no OLE DB to try the OLE DB names).</summary>
    <Fact> Public Sub ProviderTypeFollowsTheToken()
        ' A space after "Driver=" here, and before the equals sign in "dsn =" below, still leaves
        ' the token read as ODBC.
        Dim objOdbc As New DataHelper("Driver= {MariaDB Unicode};Server=127.0.0.1", False)
        Assert.Equal(ProviderType.SQL, objOdbc.ProviderType)
        Assert.IsType(Of OdbcConnection)(objOdbc.Connection)
        Assert.IsType(Of OdbcConnection)(New DataHelper("dsn =spotlight;uid=u;", False).Connection)
        ' A SQLOLEDB provider with a data source and a catalog maps to a SqlClient connection.
        Dim objSql As New DataHelper("Provider=SQLOLEDB.1;Data Source=s;Initial Catalog=c;", False)
        Assert.Equal(ProviderType.SQL, objSql.ProviderType)
        Assert.IsType(Of System.Data.SqlClient.SqlConnection)(objSql.Connection)
        ' The test expects some exception both for a spaced "Provider =" token without a catalog
        ' and for a bare provider name.
        Assert.ThrowsAny(Of Exception)(Function() New DataHelper("Provider = SQLOLEDB;Data Source=s;", False))
        Assert.ThrowsAny(Of Exception)(Function() New DataHelper("Provider=SQLOLEDB", False))
    End Sub

End Class

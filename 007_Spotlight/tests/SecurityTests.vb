Imports Spotlight.UserProfileManager

''' <summary>The test login of 007_Spotlight/db/spotlight.sql, on the server DB_PORT names.</summary>
Public Module Db
    ''' <summary>
    ''' Group and user CLIDs of the seeded test login.
    ''' </summary>
    Public Const GroupCLID As String = "a0000000-0000-4000-8000-000000000001"
    Public Const UserCLID As String = "a0000000-0000-4000-8000-000000000002"

    ''' <summary>The ODBC data source scripts/servers.sh registers for the server.</summary>
    Public Function Dsn() As String
        ' With DB_PORT unset or 3306 the DSN is "spotlight"; with 3307 it is "spotlight-3307".
        Dim strPort As String = If(System.Environment.GetEnvironmentVariable("DB_PORT"), "3306")
        Return If(strPort = "3306", "spotlight", "spotlight-" & strPort)
    End Function

    Public Function Login() As String
        ' Returns a token for the test user through the chosen DSN. On failure it returns an empty
        ' string rather than throwing.
        Return New SecurityServices().InitialiseToken("spot", "spotpass", Dsn())
    End Function
End Module

Public Class SecurityTests

    <Fact> Public Sub LoginGivesTheTokenOfTheUsersRowAndAWrongPasswordNone()
        Dim strToken As String = Login()
        ' A good login gives a token starting with "#", from which Services reads the user's CLID,
        ' parent group and name.
        Assert.StartsWith("#", strToken)
        Dim objServices As New ClientServices.Services.Services(strToken, False)
        Assert.Equal(UserCLID, objServices.GetLoginCLID)
        Assert.Equal(GroupCLID, objServices.GetLoginParentCLID)
        Assert.Equal("spot", objServices.GetLoginUserName)
        Assert.Equal("", New SecurityServices().InitialiseToken("spot", "wrong", Dsn()))
    End Sub

    ''' <summary>A plain connection string is a token for DataHelper, not for the data classes.</summary>
    <Fact> Public Sub TokenRules()
        ' A plain ODBC connection string works as a token for DataHelper, but the Services and
        ' XMLife classes throw on it.
        Dim strPlain As String = "dsn=" & Dsn() & ";uid=spot;pwd=spotpass;"
        Dim objHelper As New DataHelper(strPlain, False)
        Assert.True(objHelper.GetDataSet(CommandType.Text, "Select SUser_SName() as LoginName"))
        Assert.Equal("spot", objHelper.DataSet.Tables(0).Rows(0)("LoginName"))
        Assert.ThrowsAny(Of Exception)(Function() New ClientServices.Services.Services(strPlain, False))
        Assert.ThrowsAny(Of Exception)(Function() New XMLife.Application(strPlain, False))
        ' An unknown DSN gives an empty token, like a wrong password.
        Assert.Equal("", New SecurityServices().InitialiseToken("spot", "spotpass", "nosuchdsn"))
    End Sub

End Class

Namespace Security
''' <summary>
''' Checks made by the security classes before they touch their tables: Initialised tells whether a
''' call got a token, PerformSpotlightAuthentication whether the caller is a login and a user of the
''' database that the token opens.
''' </summary>
Public Class SecurityUtilities
    Private m_blnLogTrace As Boolean

    Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
        m_blnLogTrace = LogTrace
    End Sub

    Public Function Initialised(ByVal Caller As String, ByVal Token As String) As Boolean
        Return Not Token Is Nothing AndAlso Token.Trim.StartsWith("#")
    End Function

    Public Function PerformSpotlightAuthentication(ByVal Token As String, ByVal Caller As String) As Boolean
        Return Spotlight.Data.SQLFunctions.IsSQLLogin(Token, m_blnLogTrace, Caller) AndAlso Spotlight.Data.SQLFunctions.IsDBUser(Token, m_blnLogTrace, Caller)
    End Function
End Class
End Namespace

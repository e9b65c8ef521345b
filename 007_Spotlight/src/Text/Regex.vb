Namespace Text
''' <summary>
''' Checks a value against one of the program's RegularExpression patterns: a GUID, with or without
''' braces, or an e-mail address.
''' </summary>
Public NotInheritable Class Regex
    Public Shared Function IsMatch(ByVal Expression As RegularExpression, ByVal Value As String) As Boolean
        Dim strPattern As String = "^[^@\s]+@[^@\s]+\.[^@\s]+$"
        If Expression = RegularExpression.GUID Then strPattern = "^\{?[0-9A-Fa-f]{8}-([0-9A-Fa-f]{4}-){3}[0-9A-Fa-f]{12}\}?$"
        Return Value IsNot Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(Value, strPattern)
    End Function
End Class
End Namespace

Namespace Xml
''' <summary>
''' Numeric character references: StringToXMLChar writes the XML markup characters &amp; &lt; &gt;
''' and quote, and every character past ASCII, as "&amp;#n;"; XMLCharToString reads them back.
''' </summary>
Public NotInheritable Class XML
    Public Shared Function StringToXMLChar(ByVal Value As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In Value
            If AscW(c) > 127 OrElse "&<>""".IndexOf(c) >= 0 Then
                sb.Append("&#" & AscW(c) & ";")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function

    Public Shared Function XMLCharToString(ByVal Value As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(Value, "&#(\d+);", Function(m) ChrW(CInt(m.Groups(1).Value)))
    End Function
End Class
End Namespace

Imports Microsoft.Win32

Namespace Win32
''' <summary>
''' Reads the program's settings from the registry.
''' </summary>
Public NotInheritable Class RegistryFunctions
    ''' <summary>
    ''' Returns the value as text, or "" when the key or the value is missing. With CreateKey a
    ''' missing key is created, so that the setting has its place to be filled in.
    ''' </summary>
    Public Shared Function GetKeyValue(ByVal RootKey As RegistryKey, ByVal KeyName As String, ByVal ValueName As String, ByVal CreateKey As Boolean) As String
        Dim objKey As RegistryKey = RootKey.OpenSubKey(KeyName)
        If objKey Is Nothing AndAlso CreateKey Then objKey = RootKey.CreateSubKey(KeyName)
        If objKey Is Nothing Then Return ""
        Try
            Return Convert.ToString(objKey.GetValue(ValueName, ""))
        Finally
            objKey.Close()
        End Try
    End Function
End Class
End Namespace

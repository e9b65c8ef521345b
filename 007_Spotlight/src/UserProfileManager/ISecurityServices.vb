' Declares a single operation that takes a user name and password, plus optional data source,
' catalog and persist flag, and returns a string.
Namespace UserProfileManager

    Public Interface ISecurityServices

        Function InitialiseToken(ByVal UserName As String, ByVal Password As String, Optional ByVal Datasource As String = "", Optional ByVal InitialCatalog As String = "", Optional ByVal PesistSecInfo As Boolean = True) As String

    End Interface
End Namespace

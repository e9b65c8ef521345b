' Declares a contract that fetches, creates and updates persons or institutions as XMLife strings,
' plus an Initialize that takes a token and a trace flag.
Namespace XMLife
    Public Interface IApplication

        'Party Selection
        Function GetPerson(ByVal CLID As String) As String
        Function GetInstitution(ByVal CLID As String) As String

        ''' <summary>
        ''' Creation returns a string, while updates return only a Boolean.
        ''' </summary>
        Function CreatePerson(ByVal XMLifeStream As String, ByVal AllowDuplicates As Boolean) As String
        Function CreateInstitution(ByVal XMLifeStream As String, ByVal AllowDuplicates As Boolean) As String

        Function UpdatePerson(ByVal XMLifeStream As String) As Boolean
        Function UpdateInstitution(ByVal XMLifeStream As String) As Boolean

        Sub Initialize(ByVal Token As String, ByVal LogTrace As Boolean)

    End Interface
End Namespace

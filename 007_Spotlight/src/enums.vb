''' <summary>
''' Groups four public enums that callers can reach without naming the module; FileToGet starts at
''' 1, while the others start at 0.
''' </summary>
Public Module Enums
    Public Enum VSLanguageType
        VB = 0
        CSharp = 1
    End Enum

    Public Enum RegularExpression
        GUID
        EMAIL
    End Enum

    Public Enum FileToGet
        SelectedClientXML = 1
        DashBoardHTML = 2
        SecurityXML = 3
        ShellXML = 4
        BNAXMLFile = 5
    End Enum

    Public Enum RemoteFormatterType
        Binary
        SOAP
    End Enum

End Module

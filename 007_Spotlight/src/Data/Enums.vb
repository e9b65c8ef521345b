' Defines two Short-backed enums: an insert or edit mode with Insert as zero, and a data provider
' kind where None is zero.
Namespace Data

    Public Enum ClassMode As Short
        [Insert] = 0
        Edit = 1
    End Enum

    Public Enum ProviderType As Short
        None = 0
        SQL = 1
        OLEDB = 2
        ODBC = 3
    End Enum

End Namespace

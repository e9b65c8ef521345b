' Declares a read-only contract that exposes a DataTransaction object and a flag telling whether
' transactions are in use.
Namespace Data

    Public Interface IDataTransaction
        ReadOnly Property DataTransaction() As DataTransaction
        ReadOnly Property UseTransactions() As Boolean

    End Interface

End Namespace

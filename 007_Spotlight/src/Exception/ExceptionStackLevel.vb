' Three detail levels for exception stacks, ordered from Summary (0) through Intemediate (1) to
' Complete (2).
Namespace Exception

    Public Enum ExceptionStackLevel As Integer
        Summary = 0
        Intemediate = 1
        Complete = 2
    End Enum
End Namespace

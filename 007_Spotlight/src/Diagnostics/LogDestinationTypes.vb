' Each destination is a distinct power-of-two bit, so several can be combined with Or and tested
' with And.
Namespace Diagnostics

    Public Enum LogDestinationTypes
        Display = &H1
        [Log] = &H2
        Debugger = &H4
        Window = &H8
        SystemEventLog = &H10
    End Enum

End Namespace

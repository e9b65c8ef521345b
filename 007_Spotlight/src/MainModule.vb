' Holds process-wide shared state: a logger, two fields used for string slicing, and declarations
' of the kernel32 GetSystemTime and GetLocalTime calls. Both calls fill a SYSTEMTIME structure of
' eight Short fields, the first in UTC and the second in local time, so the field order must stay
' as declared.
Imports Spotlight.Diagnostics

Friend Module MainModule
    Public g_objLogger As Logger

    Public SliceStringSepLen As Short
    Public SliceStringEOF As Boolean

    ' Type to Hold GetSystemTime API information
    Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    Public Declare Sub GetSystemTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)
    Public Declare Sub GetLocalTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)

End Module

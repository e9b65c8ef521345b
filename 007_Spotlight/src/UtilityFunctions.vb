Option Explicit On 
Option Compare Binary
Module UtilityFunctions

	Public Const PAD_LEFT As Short = 1
	Public Const PAD_RIGHT As Short = 2
	Public Const PAD_CENTRE As Short = 3

	Structure POINTAPI
		Dim x As Short
		Dim Y As Short
	End Structure

	Structure Rect
		Dim Left_Renamed As Short 'Left_Renamed
		Dim Top As Short
		Dim Right_Renamed As Short 'Right_Renamed
		Dim Bottom As Short
	End Structure

	Structure WINDOWPLACEMENT
		Dim Length As Short
		Dim FLAGS As Short
		Dim showCmd As Short
		Dim ptMinPosition As POINTAPI
		Dim ptMaxPosition As POINTAPI
		Dim rcNormalPosition As Rect
	End Structure

    ' True if the string is empty once control characters and spaces are stripped.
    Function IsEmptyStr(ByVal S As String) As Boolean
        Do While Len(S) > 0
            If Asc(Left(S, 1)) < 32 Then
                S = Mid(S, 2)
            Else
                Exit Do
            End If
        Loop
        Do While Len(S) > 0
            If Asc(Right(S, 1)) < 32 Then
                S = Left(S, Len(S) - 1)
            Else
                Exit Do
            End If
        Loop
        Return Trim(S) = ""
    End Function

    ' Pad a string object up to a specified length with the given
    ' character in the given position (left=1; right=2; centre=3)
    Function PadString(ByRef S As Object, ByRef Length As Short, Optional ByRef char_Renamed As Object = Nothing, Optional ByRef Align As Object = Nothing) As String
        Dim pad_Renamed As String
        Dim PaddedString As String
        Dim PadChar As Char
        If IsNothing(char_Renamed) Then
            char_Renamed = " "
        End If
        If CStr(char_Renamed) = "" Then
            char_Renamed = " "
        End If
        If IsNothing(Align) Then
            Align = PAD_LEFT
        End If
        ' Accept either a character or a character code
        If IsNumeric(char_Renamed) Then
            PadChar = Chr(CInt(char_Renamed))
        Else
            PadChar = CChar(char_Renamed)
        End If
        Select Case Align
            Case PAD_LEFT
                pad_Renamed = New String(PadChar, Length) ' Replicate char_Renamed
                '' Prepend the pad string and extract the rightmost characters
                PaddedString = Microsoft.VisualBasic.Right(pad_Renamed & Trim(CStr(S)), Length)
            Case PAD_RIGHT
                pad_Renamed = New String(PadChar, Length) ' Replicate char_Renamed
                '' Append the pad string and extract the leftmost characters
                PaddedString = Microsoft.VisualBasic.Left(Trim(CStr(S)) & pad_Renamed, Length)
            Case PAD_CENTRE
                Dim OrigStringLength As Short
                Dim PadLength As Short
                OrigStringLength = CShort(Len(Trim(CStr(S)))) 'UPGRADE_WARNING: Couldn't resolve default property of object S. Click for more: 'ms-help://MS.VSCC.7.1033/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'

                PadLength = CShort(Math.Max((Length - OrigStringLength) / 2#, 0#))
                pad_Renamed = New String(PadChar, PadLength) ' Replicate char_Renamed
                '' Centre the string left and right and crop to make same size as original.
                PaddedString = Microsoft.VisualBasic.Left(pad_Renamed + S + pad_Renamed, Length)
        End Select
        Return PaddedString
    End Function

    ' Parse the command line.  Same behaviour as the Windows 3.1 API.
    Function SliceString(Optional ByRef cmd As Object = Nothing) As String
        Static tmp_cmd As String
        Static qualifier As String
        Dim tmp_substr As String

        If SliceStringSepLen = 0 Then
            SliceStringSepLen = 1
        End If
        If IsNothing(cmd) = True Then
            cmd = ""
        End If

        If Trim(CStr(cmd)) <> "" Then
            qualifier = Microsoft.VisualBasic.Left(CStr(cmd), SliceStringSepLen)
            tmp_cmd = Mid(CStr(cmd), SliceStringSepLen + 1)
            tmp_substr = ""
        Else
            Dim sep_pos As Short
            sep_pos = InStr(tmp_cmd, qualifier) 'Only 1 version of InStr in V.B. so no ambiguity here.
            If sep_pos > 1 Then
                tmp_substr = Mid(tmp_cmd, 1, sep_pos - 1)
                tmp_cmd = Mid(tmp_cmd, CShort(sep_pos + SliceStringSepLen))
            ElseIf sep_pos = 1 Then
                tmp_substr = ""
                tmp_cmd = Mid(tmp_cmd, CShort(sep_pos + SliceStringSepLen))
            Else
                sep_pos = InStr(tmp_cmd, "#")
                If sep_pos > 1 Then
                    tmp_substr = Mid(tmp_cmd, 1, sep_pos - 1)
                Else
                    tmp_substr = ""
                End If
                tmp_cmd = "#"
            End If
        End If
        SliceStringEOF = Mid(tmp_cmd, 1, 1) = "#"

        SliceString = tmp_substr
    End Function

End Module

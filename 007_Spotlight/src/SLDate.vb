Option Explicit On 
Option Strict On

Imports Microsoft.VisualBasic

Public NotInheritable Class SLDate

#Region "Shared Methods"

    ''' <summary>
    ''' Moves the birth date into the current year, takes the rounded-up years to it, and adds
    ''' one once that day has come.
    ''' </summary>
    Public Shared Function GetAgeAtNextBirthday(ByVal DateOfBirth As Date) As Long
        ' * ----------------------------------------------------------------------
        ' * Variables
        ' * ----------------------------------------------------------------------
        Dim lngAge As Long = 0
        Dim dtmBirthDate As Date

        dtmBirthDate = DateOfBirth

        ' A 29 February birth date moves to 28 February in a non-leap year.
        dtmBirthDate = dtmBirthDate.AddYears(Now.Year - dtmBirthDate.Year)

        ' The rounded-up years are counted in calendar years. For example, 24 years with 6 leap
        ' days is 8766 days, which gives 24.
        lngAge = CLng(Spotlight.SLDate.GetYearsDifference(DateOfBirth, dtmBirthDate, False))

        ' Now includes the time, so on the birthday itself after midnight the day counts as
        ' passed and one is added.
        If dtmBirthDate < Now Then
            lngAge = lngAge + 1
        End If

        Return lngAge

    End Function

    ''' <summary>
    ''' Returns 0 when either date is the default Date value or noon of that day, and when
    ''' EndDate is not after StartDate.
    ''' </summary>
    Public Overloads Shared Function GetYearsDifference(ByVal StartDate As Date, _
                ByVal EndDate As Date, _
                ByVal FloorResult As Boolean) As Int32

        Dim lngAge As Int32 = 0

        Try
            ' * ----------------------------------------------------------------------
            ' * Sanity check
            ' * ----------------------------------------------------------------------
            If StartDate = #12:00:00 PM# OrElse StartDate = #12:00:00 AM# Then
                ' * ----------------------------------------------------------------------
                ' * Return 0 as the result
            ElseIf EndDate = #12:00:00 PM# Then
            ElseIf EndDate = #12:00:00 AM# Then

                ' * ----------------------------------------------------------------------
                ' * Calculate the age in YEARS
                ' * 2/15/2004 - Added Ceiling to the date so the age eqauls the current age
                ' * ----------------------------------------------------------------------

            Else
                Dim objTimeSpan As TimeSpan
                objTimeSpan = EndDate.Subtract(StartDate)

                ' Days counts whole days only, so spans under a day and negative spans give 0.
                If objTimeSpan.Days <= 0 Then

                    lngAge = CInt(0)

                Else
                    If FloorResult Then
                        ' 365.28 days count as one year. For example, 400 days gives 1 here
                        ' and 2 when rounded up.
                        lngAge = CType(Math.Floor(objTimeSpan.Days / 365.28), Int32)
                    Else
                        ' StartDate moved into the year before EndDate's always lies before
                        ' EndDate, so the years are EndDate's year less StartDate's, or one more.
                        Dim intYears As Int32 = EndDate.Year - StartDate.Year
                        If StartDate.AddYears(intYears) < EndDate Then
                            intYears = intYears + 1
                        End If
                        lngAge = intYears
                    End If
                End If
            End If

        Catch e As System.Exception

            Throw New System.Exception(e.ToString)

        End Try

        Return lngAge

    End Function


#End Region

End Class

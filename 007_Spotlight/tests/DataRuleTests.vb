Imports System.Data.SqlTypes
Imports Spotlight.Data.SQLFunctions

Public Class RulesTests

    ''' <summary>
    ''' The cases trace InitializeParameter's null rules: spaces only, Nothing and a default
    ''' DateTime all become typed SqlTypes nulls, while an empty NVarChar string stays "". With True
    ''' as fifth argument, -1 for Int and "-2" for VarChar become nulls, yet 5 passes through;
    ''' without it, -1 is kept.
    ''' </summary>
    <Fact> Public Sub InitializeParameterNullRules()
        Assert.Equal(Of Object)(SqlString.Null, InitializeParameter("@a", SqlDbType.VarChar, 10, "  ").Value)
        Assert.Equal(Of Object)(SqlString.Null, InitializeParameter("@a", SqlDbType.Text, 10, Nothing).Value)
        Assert.Equal("", InitializeParameter("@a", SqlDbType.NVarChar, 10, "").Value)
        Assert.Equal(Of Object)(SqlDateTime.Null, InitializeParameter("@a", SqlDbType.DateTime, 8, New DateTime()).Value)
        Assert.Equal(#5/4/1980#, InitializeParameter("@a", SqlDbType.SmallDateTime, 4, #5/4/1980#).Value)
        Assert.Equal(Of Object)(SqlInt16.Null, InitializeParameter("@a", SqlDbType.Int, 4, -1, True).Value)
        Assert.Equal(Of Object)(SqlString.Null, InitializeParameter("@a", SqlDbType.VarChar, 4, "-2", True).Value)
        Assert.Equal(-1, InitializeParameter("@a", SqlDbType.Int, 4, -1).Value)
        Assert.Equal(5, InitializeParameter("@a", SqlDbType.Int, 4, 5, True).Value)
    End Sub

    ''' <summary>
    ''' Strings are quoted with inner quotes doubled, so O'Neil becomes 'O''Neil', and GUIDs lose
    ''' spaces and braces before quoting. Empty or default values give the literal null;
    ''' PrepareNumForSP turns "-1" into null only with True, but "-2" even with False. Dates are
    ''' quoted as yyyy-MM-ddTHH:mm:ss, so 1:30 PM reads 13:30:00.
    ''' </summary>
    <Fact> Public Sub PrepareForSPRules()
        Assert.Equal("'O''Neil'", PrepareStringForSP("O'Neil"))
        Assert.Equal("null", PrepareStringForSP(""))
        Assert.Equal("null", PrepareNumForSP("-1", True))
        Assert.Equal("-1", PrepareNumForSP("-1", False))
        Assert.Equal("null", PrepareNumForSP("-2", False))
        Assert.Equal("'ab-cd'", PrepareGUIDForSP(" {ab-cd} "))
        Assert.Equal("null", PrepareGUIDForSP(""))
        Assert.Equal(CByte(1), PrepareBoolForSP(True))
        Assert.Equal("null", PrepareDateForSP(New DateTime(), False))
        Assert.Equal("'1980-05-04T13:30:00'", PrepareDateForSP(#5/4/1980 1:30:00 PM#, False))
    End Sub

End Class

''' <summary>
''' Converts between day numbers and dates in the Gregorian and Julian calendars. gregorian_fixed
''' and julian_fixed count the days before the year and add a month start from floor((367·month −
''' 362)/12), which treats February as 30 days, then correct by one or two days after February.
''' fixed_gregorian and fixed_julian reverse this: they find the year first, then the month from the
''' corrected day of the year, then the day by subtracting that month's first fix.
''' </summary>
Friend Class clsGregorian
    ' The Gregorian and Julian calendars on the program's day number (fix 1 = 1 January 1,
    ' Gregorian). Years here are astronomical: 0 is 1 BCE, -1 is 2 BCE.

    Private Const JulianEpoch As Integer = -1      ' fix of 1 January 1, Julian

    Friend Function GregorianLeap(ByVal intYear As Integer) As Boolean
        Return (intYear Mod 4 = 0 And intYear Mod 100 <> 0) Or intYear Mod 400 = 0
    End Function

    Friend Function gregorian_fixed(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal intDay As Integer) As Integer
        Dim intCorrection As Integer = 0
        ' Example: 1 March of year 1 gives 0 + floor(739/12) = 61, minus 2, plus 1, which is fix
        ' 60, after 31 + 28 days.
        If intMonth > 2 Then intCorrection = If(GregorianLeap(intYear), -1, -2)
        Return 365 * (intYear - 1) + Math.Floor((intYear - 1) / 4) - Math.Floor((intYear - 1) / 100) + _
            Math.Floor((intYear - 1) / 400) + Math.Floor((367 * intMonth - 362) / 12) + intCorrection + intDay
    End Function

    ''' <summary>
    ''' The Gregorian year containing the day lngFix.
    ''' </summary>
    Friend Function fixed_gregorianYear(ByVal lngFix As Integer, ByRef blnValid As Boolean) As Integer
        Dim lngD0 As Integer = lngFix - 1
        ' Floor, not \, keeps lngD1 within 0 to 146096 for days before fix 1, so the later \ and
        ' Mod see only non-negative values.
        Dim lngN400 As Integer = Math.Floor(lngD0 / 146097)
        Dim lngD1 As Integer = lngD0 - 146097 * lngN400
        Dim lngN100 As Integer = lngD1 \ 36524
        Dim lngD2 As Integer = lngD1 Mod 36524
        Dim lngN4 As Integer = lngD2 \ 1461
        ' lngN1 reaches 4 only on 31 December of a leap year. For example, fix 1461 gives lngD2
        ' 1460, so lngN1 is 4 and the year stays 4.
        Dim lngN1 As Integer = (lngD2 Mod 1461) \ 365
        blnValid = True
        fixed_gregorianYear = 400 * lngN400 + 100 * lngN100 + 4 * lngN4 + lngN1
        ' the last day of a leap cycle belongs to the year just counted
        If lngN100 <> 4 And lngN1 <> 4 Then fixed_gregorianYear += 1
    End Function

    Friend Sub fixed_gregorian(ByVal lngFix As Integer, ByRef intYear As Integer, ByRef intMonth As Integer, ByRef intDay As Integer)
        Dim blnValid As Boolean
        intYear = fixed_gregorianYear(lngFix, blnValid)
        Dim intCorrection As Integer = 0
        If lngFix >= gregorian_fixed(intYear, 3, 1) Then intCorrection = If(GregorianLeap(intYear), 1, 2)
        ' Example: fix 60 in year 1 has a correction of 2, giving floor((12·61 + 373)/367) = 3,
        ' which is March; the day is then 60 − 60 + 1 = 1.
        intMonth = Math.Floor((12 * (lngFix - gregorian_fixed(intYear, 1, 1) + intCorrection) + 373) / 367)
        intDay = lngFix - gregorian_fixed(intYear, intMonth, 1) + 1
    End Sub

    Friend Function julian_fixed(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal intDay As Integer) As Integer
        Dim intCorrection As Integer = 0
        If intMonth > 2 Then intCorrection = If(intYear Mod 4 = 0, -1, -2)
        Return JulianEpoch - 1 + 365 * (intYear - 1) + Math.Floor((intYear - 1) / 4) + _
            Math.Floor((367 * intMonth - 362) / 12) + intCorrection + intDay
    End Function

    Friend Sub fixed_julian(ByVal lngFix As Integer, ByRef intYear As Integer, ByRef intMonth As Integer, ByRef intDay As Integer)
        ' CDbl makes the product a Double. Fix −1, which is 1 January 1, gives floor(1464/1461) =
        ' 1.
        intYear = Math.Floor((4 * (CDbl(lngFix) - JulianEpoch) + 1464) / 1461)
        Dim intCorrection As Integer = 0
        If lngFix >= julian_fixed(intYear, 3, 1) Then intCorrection = If(intYear Mod 4 = 0, 1, 2)
        intMonth = Math.Floor((12 * (lngFix - julian_fixed(intYear, 1, 1) + intCorrection) + 373) / 367)
        intDay = lngFix - julian_fixed(intYear, intMonth, 1) + 1
    End Sub

    ''' <summary>
    ''' Days in a month of the Gregorian calendar; blnValid ends False for a month outside 1-12.
    ''' </summary>
    Friend Function DaysInGregorianMonth(ByVal intMonth As Short, ByVal intYear As Short, ByRef blnValid As Boolean) As Short
        blnValid = intMonth >= 1 And intMonth <= 12
        If Not blnValid Then Return 0
        Select Case intMonth
            Case 2 : Return If(GregorianLeap(intYear), 29, 28)
            Case 4, 6, 9, 11 : Return 30
            Case Else : Return 31
        End Select
    End Function
End Class

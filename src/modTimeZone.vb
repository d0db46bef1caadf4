Friend Module modTimeZone
    ' Time-zone arithmetic: which entry of a place's time-zone history is in force at a moment,
    ' and when its daylight-saving clock changes fall.
    '
    ' A history lists TimeZone entries in order. An entry with blnLast set is in force until the
    ' UT fix dblLast; the last entry is open-ended. A ClockChange names a month in its calendar
    ' (Gregorian, or Hebrew with 1 = Nisan) and a day: intWeekNo 0 is day intDate itself; 1 to 4
    ' the intWeekNo-th weekday intDayOfWeek (0 = Sunday) on or after day intDate (0 meaning 1);
    ' 5 the last such weekday on or before day intDate (0 meaning the month's last day). The
    ' clock changes at local hour intHour: standard time for the start, daylight time for the end.

    ''' <summary>
    ''' Hours ahead of UT at the UT fix dblFix under the history udtTZ, daylight saving included.
    ''' </summary>
    Friend Function ZoneAtFix(ByRef dblFix As Double, ByRef intNTZ As Short, ByRef udtTZ() As TimeZone, ByRef blnValid As Boolean) As Double
        Dim intEntry As Short = 0
        Dim intYear As Integer
        Dim dblStart, dblEnd As Double
        Dim objGregorian As New clsGregorian
        blnValid = intNTZ > 0
        If Not blnValid Then Exit Function
        Do While intEntry < intNTZ - 1 AndAlso (udtTZ(intEntry).blnLast And dblFix >= udtTZ(intEntry).dblLast)
            intEntry += 1
        Loop
        With udtTZ(intEntry)
            ZoneAtFix = .dblTZ
            If .blnDST Then
                intYear = objGregorian.fixed_gregorianYear(Int(dblFix + .dblTZ / 24), blnValid)
                dblStart = ClockChangeFix(.udtDSTStart, intYear) + (.udtDSTStart.intHour - .dblTZ) / 24
                dblEnd = ClockChangeFix(.udtDSTEnd, intYear) + (.udtDSTEnd.intHour - .dblTZ - 1) / 24
                ' in the southern hemisphere daylight saving runs over the turn of the year
                If (dblStart < dblEnd And dblFix >= dblStart And dblFix < dblEnd) Or _
                   (dblStart > dblEnd And (dblFix >= dblStart Or dblFix < dblEnd)) Then ZoneAtFix += 1
            End If
        End With
    End Function

    ''' <summary>
    ''' The day (fix) on which the clock change udtChange falls in the Gregorian year intYear.
    ''' </summary>
    Friend Function ClockChangeFix(ByRef udtChange As ClockChange, ByVal intYear As Integer) As Integer
        Dim lngFirst, lngLast, lngDay As Integer
        Dim blnValid As Boolean
        Dim objGregorian As New clsGregorian
        Dim objHebrew As New clsHebrew
        Dim udtHebrew As MyDate
        With udtChange
            If .enmDateType = DateType.Hebrew Then
                ' the Hebrew year whose month falls in this Gregorian year
                udtHebrew.intMonth = .intMonthNo
                udtHebrew.intDateOfMonth = 1
                udtHebrew.intYear = intYear + 3760
                lngFirst = objHebrew.hebrew_fixed(udtHebrew, blnValid)
                If objGregorian.fixed_gregorianYear(lngFirst, blnValid) < intYear Then
                    udtHebrew.intYear += 1
                    lngFirst = objHebrew.hebrew_fixed(udtHebrew, blnValid)
                End If
                lngLast = lngFirst + objHebrew.DaysInHebrewMonth(.intMonthNo, udtHebrew.intYear) - 1
            Else
                lngFirst = objGregorian.gregorian_fixed(intYear, .intMonthNo, 1)
                lngLast = lngFirst + objGregorian.DaysInGregorianMonth(.intMonthNo, intYear, blnValid) - 1
            End If
            Select Case .intWeekNo
                Case 0
                    Return lngFirst + .intDate - 1
                Case 5
                    If .intDate > 0 Then lngLast = lngFirst + .intDate - 1
                    ' fix 0 is a Sunday, so MyMod(fix, 7) is the weekday with 0 = Sunday
                    Return lngLast - MyMod(lngLast - .intDayOfWeek, 7)
                Case Else
                    lngDay = lngFirst + Math.Max(.intDate, 1) - 1
                    Return lngDay + MyMod(.intDayOfWeek - lngDay, 7) + 7 * (.intWeekNo - 1)
            End Select
        End With
    End Function
End Module

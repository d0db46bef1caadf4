Friend Class clsHebrew
    ' The Hebrew calendar on the program's day number. Months are numbered from Nisan = 1 to
    ' Adar = 12, with Adar II = 13 in a leap year; the year begins on 1 Tishri (month 7).

    Private Const HebrewEpoch As Integer = -1373427     ' fix of 1 Tishri AM 1

    Friend Function HebrewLeap(ByVal intYear As Integer) As Boolean
        Return MyMod(7 * intYear + 1, 19) < 7
    End Function

    Friend Function MonthsInHebrewYear(ByVal intYear As Integer) As Short
        Return If(HebrewLeap(intYear), 13, 12)
    End Function

    ' Days from the epoch to the molad of Tishri of intYear, after the first postponement.
    Private Function ElapsedDays(ByVal intYear As Integer) As Integer
        Dim lngMonths As Integer = Math.Floor((235 * CDbl(intYear) - 234) / 19)
        Dim dblParts As Double = 12084 + 13753 * CDbl(lngMonths)
        Dim lngDays As Integer = 29 * lngMonths + Math.Floor(dblParts / 25920)
        If MyMod(3 * (lngDays + 1), 7) < 3 Then lngDays += 1
        Return lngDays
    End Function

    Private Function NewYear(ByVal intYear As Integer) As Integer
        Dim lngDelay As Integer = 0
        If ElapsedDays(intYear + 1) - ElapsedDays(intYear) = 356 Then
            lngDelay = 2
        ElseIf ElapsedDays(intYear) - ElapsedDays(intYear - 1) = 382 Then
            lngDelay = 1
        End If
        Return HebrewEpoch + ElapsedDays(intYear) + lngDelay
    End Function

    Friend Function DaysInHebrewMonth(ByVal intMonth As Integer, ByVal intYear As Integer) As Short
        Dim lngYearLength As Integer = NewYear(intYear + 1) - NewYear(intYear)
        Select Case intMonth
            Case 2, 4, 6, 10, 13 : Return 29
            Case 12 : Return If(HebrewLeap(intYear), 30, 29)
            Case 8 : Return If(lngYearLength Mod 10 = 5, 30, 29)     ' Marheshvan is long in a 355 or 385 day year
            Case 9 : Return If(lngYearLength Mod 10 = 3, 29, 30)     ' Kislev is short in a 353 or 383 day year
            Case Else : Return 30
        End Select
    End Function

    ''' <summary>
    ''' The fix of a Hebrew date; blnValid ends False for a month or day outside the year.
    ''' </summary>
    Friend Function hebrew_fixed(ByRef udtHebrew As MyDate, ByRef blnValid As Boolean) As Integer
        Dim intMonth As Integer
        With udtHebrew
            blnValid = .intMonth >= 1 And .intMonth <= MonthsInHebrewYear(.intYear) And .intDateOfMonth >= 1
            If blnValid Then blnValid = .intDateOfMonth <= DaysInHebrewMonth(.intMonth, .intYear)
            hebrew_fixed = NewYear(.intYear) + .intDateOfMonth - 1
            If .intMonth < 7 Then
                ' Nisan to Elul follow the whole of Tishri to Adar
                For intMonth = 7 To MonthsInHebrewYear(.intYear)
                    hebrew_fixed += DaysInHebrewMonth(intMonth, .intYear)
                Next
                For intMonth = 1 To .intMonth - 1
                    hebrew_fixed += DaysInHebrewMonth(intMonth, .intYear)
                Next
            Else
                For intMonth = 7 To .intMonth - 1
                    hebrew_fixed += DaysInHebrewMonth(intMonth, .intYear)
                Next
            End If
        End With
    End Function

    Friend Sub fixed_hebrew(ByVal lngFix As Integer, ByRef udtHebrew As MyDate, ByRef blnValid As Boolean)
        ' an estimate from the mean year, at most one year early
        Dim intYear As Integer = Math.Floor((CDbl(lngFix) - HebrewEpoch) * 98496 / 35975351)
        Dim udtNisan As MyDate
        Dim intMonth As Integer
        Dim lngStart As Integer
        Do While NewYear(intYear + 1) <= lngFix
            intYear += 1
        Loop
        blnValid = intYear >= 1 And intYear <= Short.MaxValue
        If Not blnValid Then Exit Sub
        ' before 1 Nisan the months run on from Tishri
        udtNisan.intYear = intYear
        udtNisan.intMonth = 1
        udtNisan.intDateOfMonth = 1
        lngStart = hebrew_fixed(udtNisan, blnValid)
        intMonth = 1
        If lngFix < lngStart Then
            lngStart = NewYear(intYear)
            intMonth = 7
        End If
        Do While lngFix >= lngStart + DaysInHebrewMonth(intMonth, intYear)
            lngStart += DaysInHebrewMonth(intMonth, intYear)
            intMonth += 1
        Loop
        udtHebrew.enmDateType = DateType.Hebrew
        udtHebrew.intYear = intYear
        udtHebrew.intMonth = intMonth
        udtHebrew.intDateOfMonth = lngFix - lngStart + 1
        udtHebrew.blnCE = True
        udtHebrew.dblDayNumber = lngFix
    End Sub

    ''' <summary>
    ''' The month's name in the current language; in a leap year Adar is written Adar I.
    ''' </summary>
    Friend Function MonthName(ByVal intMonth As Short, ByVal intYear As Short) As String
        MonthName = strTexts(836 + 2 * intMonth + intLanguage)
        If intMonth = 12 And HebrewLeap(intYear) Then MonthName &= strLanguage(" I", " א'")
    End Function
End Class

Friend Class frmDate
    Inherits System.Windows.Forms.Form
    ' Date conversion and writing for the program's calendars (Gregorian, Julian, Hebrew). It is
    ' a form in name: the program reaches its members through the default instance.

    ''' <summary>
    ''' The local day number (fix of the local civil date) of the UT moment dblFix.
    ''' </summary>
    Friend Function ToLngDate(ByRef dblFix As Double, ByRef blnValid As Boolean) As Integer
        Dim objLocal As New clsLocalTime
        Dim dblTZ As Double = objLocal.GetTZ(dblFix, blnValid)
        If blnValid Then Return Int(dblFix + dblTZ / 24)
    End Function

    ''' <summary>
    ''' The date of day lngFix in the calendar enmType.
    ''' </summary>
    Friend Sub ToDate(ByVal lngFix As Integer, ByVal enmType As DateType, ByRef udtMyDate As MyDate, ByRef blnValid As Boolean)
        Dim objGregorian As New clsGregorian
        Dim objHebrew As New clsHebrew
        Dim intYear, intMonth, intDay As Integer
        blnValid = Math.Abs(lngFix) <= FixMax
        If Not blnValid Then Exit Sub
        Select Case enmType
            Case DateType.Hebrew
                objHebrew.fixed_hebrew(lngFix, udtMyDate, blnValid)
                Exit Sub
            Case DateType.julian
                objGregorian.fixed_julian(lngFix, intYear, intMonth, intDay)
            Case Else
                enmType = DateType.gregorian
                objGregorian.fixed_gregorian(lngFix, intYear, intMonth, intDay)
        End Select
        udtMyDate.enmDateType = enmType
        udtMyDate.blnCE = intYear > 0
        ' astronomical year 0 is 1 BCE
        udtMyDate.intYear = If(intYear > 0, intYear, 1 - intYear)
        udtMyDate.intMonth = intMonth
        udtMyDate.intDateOfMonth = intDay
        udtMyDate.dblDayNumber = lngFix
    End Sub

    ''' <summary>
    ''' The fix of udtMyDate; blnValid ends False for a day or month that the calendar lacks.
    ''' </summary>
    Friend Function EvaluateDate(ByRef udtMyDate As MyDate, ByRef blnValid As Boolean) As Double
        Dim objGregorian As New clsGregorian
        Dim objHebrew As New clsHebrew
        Dim intYear As Integer
        With udtMyDate
            If .enmDateType = DateType.Hebrew Then Return objHebrew.hebrew_fixed(udtMyDate, blnValid)
            intYear = If(.blnCE, .intYear, 1 - .intYear)
            blnValid = .intDateOfMonth >= 1 And .intDateOfMonth <= objGregorian.DaysInGregorianMonth(.intMonth, intYear, blnValid) And blnValid
            ' the Julian calendar has 29 February in every fourth year, centuries included
            If .enmDateType = DateType.julian Then
                If .intMonth = 2 And .intDateOfMonth = 29 Then blnValid = intYear Mod 4 = 0
                EvaluateDate = objGregorian.julian_fixed(intYear, .intMonth, .intDateOfMonth)
            Else
                EvaluateDate = objGregorian.gregorian_fixed(intYear, .intMonth, .intDateOfMonth)
            End If
            blnValid = blnValid And Math.Abs(EvaluateDate) <= FixMaxInput
        End With
    End Function

    ''' <summary>
    ''' Reads a date typed as dd/mm/yyyy into the global udtDate, keeping its calendar. On a bad
    ''' entry blnValid ends False and udtDate is left as it was.
    ''' </summary>
    Friend Sub DateFromString(ByRef strDate As String, ByRef blnValid As Boolean)
        Dim strParts() As String = Split(Trim(strDate), "/")
        Dim udtNew As MyDate = udtDate
        blnValid = UBound(strParts) = 2
        If blnValid Then blnValid = GetValue(strParts(0), "Long", 1, 31) And GetValue(strParts(1), "Long", 1, 13) And GetValue(strParts(2), "Long", 1, 9999)
        If Not blnValid Then Exit Sub
        udtNew.intDateOfMonth = CShort(strParts(0))
        udtNew.intMonth = CShort(strParts(1))
        udtNew.intYear = CShort(strParts(2))
        udtNew.blnCE = True
        udtNew.dblDayNumber = EvaluateDate(udtNew, blnValid)
        If blnValid Then udtDate = udtNew
    End Sub

    ''' <summary>
    ''' Writes udtMyDate: dd/mm/yyyy for the Gregorian and Julian calendars (the month's name with
    ''' blnMonthName), day, month name and year for the Hebrew one, with the weekday in front when
    ''' blnIncludeDay. A Hebrew date is followed by its Gregorian date unless
    ''' blnSuppressLocalGregorian; blnHebrewNumerals writes a Hebrew date's day and year in
    ''' Hebrew letters.
    ''' </summary>
    Friend Function WriteDate(ByRef udtMyDate As MyDate, ByRef blnValid As Boolean, ByRef blnSuppressLocalGregorian As Boolean, _
        ByRef blnMonthName As Boolean, ByRef blnIncludeDay As Boolean, ByRef blnHebrewNumerals As Boolean) As String
        Dim objHebrew As New clsHebrew
        Dim udtGregorian As MyDate
        Dim lngFix As Integer = EvaluateDate(udtMyDate, blnValid)
        If Not blnValid Then Return ""
        WriteDate = ""
        If blnIncludeDay Then WriteDate = strTexts(800 + 2 * MyMod(lngFix, 7) + intLanguage) & " "
        With udtMyDate
            If .enmDateType = DateType.Hebrew Then
                If blnHebrewNumerals Then
                    WriteDate &= strHebInt(.intDateOfMonth) & " " & objHebrew.MonthName(.intMonth, .intYear) & " " & strHebInt(.intYear)
                Else
                    WriteDate &= .intDateOfMonth & " " & objHebrew.MonthName(.intMonth, .intYear) & " " & .intYear
                End If
                If Not blnSuppressLocalGregorian Then
                    ToDate(lngFix, DateType.gregorian, udtGregorian, blnValid)
                    WriteDate &= " (" & WriteDate(udtGregorian, blnValid, True, blnMonthName, False, False) & ")"
                End If
            ElseIf blnMonthName Then
                WriteDate &= .intDateOfMonth & " " & strTexts(812 + 2 * .intMonth + intLanguage) & " " & .intYear
            Else
                WriteDate &= Format(.intDateOfMonth, "00") & "/" & Format(.intMonth, "00") & "/" & .intYear
            End If
            If Not .blnCE Then WriteDate &= strLanguage(" BCE", " לפנה""ס")
        End With
    End Function

    ''' <summary>
    ''' Writes a date and time. The date is left out with blnTimeOnly, or when it is the same as
    ''' strOldDate, which then takes the date written. intPrecision -1 writes hours and minutes, 0
    ''' seconds, and 1 or more that many decimals of the seconds; a UT time is marked "UT".
    ''' </summary>
    Friend Function WriteDateTime(ByRef udtMyDate As MyDate, ByRef udtMyTime As Mytime, ByRef strOldDate As String, ByVal intPrecision As Short, _
        ByRef blnTimeOnly As Boolean, ByRef blnSuppressLocalGregorian As Boolean) As String
        Dim blnValid As Boolean
        Dim strDate As String = ""
        With udtMyTime.udtDms
            WriteDateTime = Format(.intDegreesHours, "00") & ":" & Format(.intMinutes, "00")
            If intPrecision = 0 Then
                WriteDateTime &= ":" & Format(Int(.dblSeconds), "00")
            ElseIf intPrecision > 0 Then
                WriteDateTime &= ":" & Format(Int(.dblSeconds * 10 ^ intPrecision) / 10 ^ intPrecision, "00." & New String("0"c, intPrecision))
            End If
        End With
        If udtMyTime.enmTimeType = TimeType.utc Then WriteDateTime &= " UT"
        If Not blnTimeOnly Then strDate = WriteDate(udtMyDate, blnValid, blnSuppressLocalGregorian, False, False, blnSuppressLocalGregorian)
        If strDate <> "" And strDate <> strOldDate Then
            WriteDateTime = strDate & " " & WriteDateTime
            strOldDate = strDate
        End If
    End Function
End Class

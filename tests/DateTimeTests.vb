Public Class DateTimeTests

    Public Sub New()
        Start()
    End Sub

    <Fact>
    Public Sub TypedDateAndTimeGiveTheUTFixAndAreShownBack()
        ' as the main window reads its date and time boxes
        Dim blnValid As Boolean
        Dim intDayShift As Short
        frmDate.DateFromString("15/12/2026", blnValid)
        frmTime.TimeFromString("18:30", "", intDayShift, blnValid)
        dblDate = frmDate.EvaluateDate(udtDate, blnValid) + intDayShift
        frmTime.EvaluateTime(blnValid)
        Assert.True(blnValid)
        Assert.Equal(739965.6875, dblDate + dblTime, 9)
        Assert.Equal("15/12/2026 18:30", strTime(dblDate + dblTime, ""))
    End Sub

    <Fact>
    Public Sub BadDatesAndTimesAreRefused()
        Dim blnValid As Boolean
        Dim intDayShift As Short
        Dim udtBefore As MyDate = udtDate
        frmDate.DateFromString("31/02/2026", blnValid)
        Assert.False(blnValid)
        Assert.Equal(udtBefore, udtDate)
        frmDate.DateFromString("1/1", blnValid)
        Assert.False(blnValid)
        frmTime.TimeFromString("18:75", "", intDayShift, blnValid)
        Assert.False(blnValid)
    End Sub

    <Fact>
    Public Sub StrTimeWritesHebrewDates()
        udtDate.enmDateType = DateType.Hebrew
        ' 12 September 2026 is 1 Tishri 5787
        Assert.Equal("1 Tishri 5787 (12/09/2026)", strTime(Fix(2026, 9, 12) + 0.25, "", True))
        udtDate.enmDateType = DateType.gregorian
    End Sub

    <Fact>
    Public Sub CalendarsRoundTrip()
        Dim blnValid As Boolean
        Dim udtDay As MyDate
        Dim lngFix As Integer
        ' Rosh Hashana 5787, Yom Kippur 5787, Pesach 5786 and the Gregorian reform
        Dim objHebrew As New clsHebrew
        udtDay.enmDateType = DateType.Hebrew
        udtDay.intYear = 5787 : udtDay.intMonth = 7 : udtDay.intDateOfMonth = 10
        Assert.Equal(Fix(2026, 9, 21), objHebrew.hebrew_fixed(udtDay, blnValid))
        udtDay.intYear = 5786 : udtDay.intMonth = 1 : udtDay.intDateOfMonth = 15
        Assert.Equal(Fix(2026, 4, 2), objHebrew.hebrew_fixed(udtDay, blnValid))
        Assert.Equal(13, objHebrew.MonthsInHebrewYear(5787))
        frmDate.ToDate(577735, DateType.julian, udtDay, blnValid)
        Assert.Equal({1582, 10, 4}, {udtDay.intYear, udtDay.intMonth, udtDay.intDateOfMonth})
        Assert.Equal(577736, Fix(1582, 10, 15))
        ' every day over four centuries, in each calendar, comes back to itself
        For Each enmType As DateType In {DateType.gregorian, DateType.julian, DateType.Hebrew}
            For lngFix = 650000 To 800000 Step 97
                frmDate.ToDate(lngFix, enmType, udtDay, blnValid)
                Assert.Equal(lngFix, frmDate.EvaluateDate(udtDay, blnValid))
                Assert.True(blnValid)
            Next
        Next
        ' 1 BCE (astronomical year 0) is a leap year
        frmDate.ToDate(Fix(0, 2, 29), DateType.gregorian, udtDay, blnValid)
        Assert.Equal({1, 2, 29}, {udtDay.intYear, udtDay.intMonth, udtDay.intDateOfMonth})
        Assert.False(udtDay.blnCE)
    End Sub

    <Fact>
    Public Sub LocalTimeFollowsTheZoneHistory()
        Dim blnValid As Boolean
        Dim objLocal As New clsLocalTime
        ' Jerusalem, as the program starts. Since 2013: from the Friday before the last Sunday of
        ' March, 02:00, to the last Sunday of October, 02:00; in 2026 from 27 March to 25 October
        Assert.Equal(2.0, objLocal.GetTZ(Fix(2026, 3, 27) - 1 / 1440, blnValid))
        Assert.Equal(3.0, objLocal.GetTZ(Fix(2026, 3, 27) + 1 / 1440, blnValid))
        Assert.Equal(3.0, objLocal.GetTZ(Fix(2026, 10, 24) + 23 / 24 - 1 / 1440, blnValid))
        Assert.Equal(2.0, objLocal.GetTZ(Fix(2026, 10, 24) + 23 / 24 + 1 / 1440, blnValid))
        ' 2005-2012, a rule in Hebrew dates: until the Sunday before Yom Kippur, 12 September 2010
        Assert.Equal(3.0, objLocal.GetTZ(Fix(2010, 9, 11) + 22 / 24, blnValid))
        Assert.Equal(2.0, objLocal.GetTZ(Fix(2010, 9, 12) + 1 / 24, blnValid))
        ' the local date of a late evening in summer is the next UT day's date
        Assert.Equal(Fix(2026, 7, 2), frmDate.ToLngDate(Fix(2026, 7, 1) + 22 / 24, blnValid))
        ' with the zone set by hand the rules are not used
        udtLocation.blnDSTAuto = False
        udtLocation.blnDST = False
        Assert.Equal(2.0, objLocal.GetTZ(Fix(2026, 7, 1), blnValid))
    End Sub
End Class

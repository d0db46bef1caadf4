Imports System.Text.RegularExpressions

Public Class MoonTests
    ' The Moon menu's jobs through the clsMoon members the main window calls, for Jerusalem
    ' around the new moon of 18 January 2026 (19:52 UT) and the full moon of 1 February 2026
    ' (22:09 UT).

    Private objMoon As New clsMoon

    Public Sub New()
        Start()
    End Sub

    ' the local time written after strLabel in strText, as a day fraction
    Private Function ClockAfter(ByVal strText As String, ByVal strLabel As String) As Double
        Dim objMatch As Match = Regex.Match(strText, Regex.Escape(strLabel) & "[^\r\n]*?(\d\d):(\d\d)")
        Assert.True(objMatch.Success, strText)
        Return (CDbl(objMatch.Groups(1).Value) + CDbl(objMatch.Groups(2).Value) / 60) / 24
    End Function

    <Fact>
    Public Sub FirstVisibilityReportGraphAndOutputFile()
        ' as the main window runs it: photometric, as lngMoonCalcMode 0 gives
        Dim blnValid As Boolean
        dblDate = Fix(2026, 1, 20)
        dblTime = 15 / 24
        Dim strReport As String = objMoon.FirstVisible("Moon", dblDate + dblTime, False, True, blnValid, 0, False)
        Assert.True(blnValid)
        Assert.StartsWith("Crescent Moon - Tuesday 20/01/2026", strReport)
        Assert.Matches("in the SW sky.*at azimuth 236½°.*spans", strReport)
        Assert.Contains("very easy to see", strReport)
        Assert.Equal(strReport & vbCrLf, IO.File.ReadAllText("Output.txt"))
        Assert.True(frmGraph.Visible)
        ' with Jupiter shown and the Moon named in Hebrew: where the Moon stands from Jupiter
        udtGraph.blnJupiter = True
        strReport = objMoon.FirstVisible(strTexts(867), dblDate + dblTime, False, True, blnValid, 0, False)
        udtGraph.blnJupiter = False
        Assert.Matches("Jupiter: at [^\r\n]*the Moon will be [^\r\n]*\(144°\) to the right and [^\r\n]*\(68°\) higher\.", strReport)
        ' the probability curve and the scan of moon sets over the same evening
        objMoon.FirstVisible("Moon", dblDate + dblTime, False, True, blnValid, 1, False)
        Assert.True(blnValid And frmGraph.Visible)
        Assert.Equal("", objMoon.FirstVisible("Moon", dblDate + dblTime, False, True, blnValid, 2, False))
        Assert.True(blnValid And frmGraph.Visible)
        ' at the equator on 16 May 2026, where the Moon passes due north in the night searched
        udtLocation.blnNameValid = False
        udtLocation.dblLatitude = 0
        frmMain.InputChanged()
        dblDate = Fix(2026, 5, 16)
        objMoon.FirstVisible("Moon", dblDate + dblTime, False, True, blnValid, 0, False)
        Assert.True(blnValid)
        ' the scan of moon sets at 70 N from 15 January 2026, a day the Moon does not rise there
        udtLocation.dblLatitude = 70
        frmMain.InputChanged()
        Assert.Equal(strTexts(1132), objMoon.FirstVisible("Moon", Fix(2026, 1, 15) + dblTime, False, True, blnValid, 2, False))
        frmGraph.Hide()
    End Sub

    <Fact>
    Public Sub ProbabilityCurveAloneDrawsTheCurve()
        ' as after Apply on the main window, whose list has the Moon chosen: nothing saved, then
        ' Moon > Probability curve
        Dim blnValid As Boolean
        frmMain.Show()
        dblDate = Fix(2026, 1, 21)
        dblTime = 0.5
        frmMain.InputChanged()
        frmGraph.Hide()
        objMoon.FirstVisible("Moon", dblDate + dblTime, False, True, blnValid, 1, False)
        Assert.True(blnValid And frmGraph.Visible)
        ' the curve is drawn in blue
        Dim intBlue As Integer
        Using bmpGraph As New System.Drawing.Bitmap(frmGraph.ClientSize.Width, frmGraph.ClientSize.Height)
            frmGraph.DrawToBitmap(bmpGraph, New System.Drawing.Rectangle(0, 0, bmpGraph.Width, bmpGraph.Height))
            For intX As Integer = 0 To bmpGraph.Width - 1 Step 2
                For intY As Integer = 0 To bmpGraph.Height - 1
                    If bmpGraph.GetPixel(intX, intY).ToArgb() = System.Drawing.Color.Blue.ToArgb() Then intBlue += 1
                Next
            Next
        End Using
        frmGraph.Hide()
        frmMain.Hide()
        Assert.True(intBlue > 100, intBlue.ToString())
    End Sub

    <Fact>
    Public Sub ConjunctionAndFullMoonAgreeWithPublishedPhases()
        dblDate = Fix(2026, 1, 10)
        dblTime = 0.5
        ' 18 January 2026, 19:52 UT is 21:52 in Jerusalem; 1 February, 22:09 UT is 00:09 on 2 February
        Assert.InRange(ClockAfter(objMoon.ConjunctionText(), "Conjunction (geocentric): 18/01/2026"), (21 * 60 + 49) / 1440, (21 * 60 + 55) / 1440)
        Assert.InRange(ClockAfter(objMoon.FullText(), "Full moon (geocentric): 02/02/2026"), 6 / 1440, 12 / 1440)
    End Sub

    <Fact>
    Public Sub FindPhaseAgreesWithPublishedNewAndFullMoons()
        ' new moon 6 January 2000, 18:14 UT; full moon 21 January 2000, 04:40 UT (a total
        ' eclipse); new moon 8 April 2024, 18:21 UT (a total solar eclipse)
        Dim blnValid As Boolean
        Assert.InRange(objMoon.FindPhase(Fix(2000, 1, 5), 0, False, blnValid) - Fix(2000, 1, 6), (18 * 60 + 10) / 1440, (18 * 60 + 18) / 1440)
        Assert.InRange(objMoon.FindPhase(Fix(2000, 1, 20), 180, False, blnValid) - Fix(2000, 1, 21), (4 * 60 + 36) / 1440, (4 * 60 + 44) / 1440)
        Assert.InRange(objMoon.FindPhase(Fix(2024, 4, 7), 0, False, blnValid) - Fix(2024, 4, 8), (18 * 60 + 17) / 1440, (18 * 60 + 25) / 1440)
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub NextNewMoonAndBackToBackGiveTheirDates()
        ' q, the criterion value, is below 0 on 19 January and not on 20 January: from noon on the
        ' 20th the crescent of that evening is the next new moon
        dblDate = Fix(2026, 1, 20)
        dblTime = 0.5
        Assert.Equal("Tuesday 20/01/2026", objMoon.NextNewMoonText())
        ' from the 21st, the first evening after the conjunction of 17 February (14:03 local)
        ' whose q is not below 0: -1.7 on the 17th, 1.1 on the 18th
        dblDate = Fix(2026, 1, 21)
        Assert.Equal("Wednesday 18/02/2026", objMoon.NextNewMoonText())
        ' the search for a last old crescent and a first new one a day apart runs on past the
        ' February pair
        Assert.Equal("Saturday 16/05/2026", objMoon.BackToBackText())
    End Sub

    <Fact>
    Public Sub CriterionForTheCrescentsOfJanuary2026()
        ' q, the criterion value, is negative for the Moon of 19 January and well above zero for
        ' the easily seen one of 20 January
        dblDate = Fix(2026, 1, 20)
        dblTime = 0.5
        Dim strText As String = objMoon.CriterionText()
        Assert.Matches("Criterion value q: 2\.\d", strText)
        dblDate = Fix(2026, 1, 19)
        Assert.Matches("Criterion value q: -0\.\d", objMoon.CriterionText())
        ' the test by the Moon's altitude above the Sun against their azimuth difference, at Cape
        ' Town, where at sunset on 21 January the Moon stands 21.8° above the Sun and 27° of
        ' azimuth north of it: the table gives 4.9° at 27°
        Dim blnValid As Boolean
        frmLocation.GetPositionFromName("South Africa", "Cape Town", "City Centre", blnValid, udtLocation, True)
        frmLocation.EvaluateLoc(udtLocation)
        frmWeather.WeatherFromLocation(udtLocation)
        udtCriterion.intType = 4
        dblDate = Fix(2026, 1, 21)
        Assert.EndsWith("q: 3.4", objMoon.CriterionText())
    End Sub

    <Fact>
    Public Sub FingersBands()
        Dim blnValid As Boolean = True
        Assert.Equal(strTexts(1212), objMoon.Fingers(3.0, blnValid))
        Assert.Equal(strTexts(1234), objMoon.Fingers(28.0, blnValid))
        Assert.Equal(strTexts(1242), objMoon.Fingers(90.0, blnValid))
        Assert.True(objMoon.FingersStartsWithNumber(3.0))
        Assert.False(objMoon.FingersStartsWithNumber(50.0))
        Dim intShown As Integer = intMessages
        Assert.Equal("", objMoon.Fingers(200.0, blnValid))
        Assert.False(blnValid)
        Assert.Equal(intShown + 1, intMessages)
    End Sub

    <Fact>
    Public Sub AnalyzeSightingsWritesItsRowsAndTellsOfAMissingFile()
        ' a sightings file in the working folder: a sighting on 20 January, none on 19 January
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "LunaCal.Tests")
        Dim strWorking As String = Environment.CurrentDirectory
        IO.Directory.CreateDirectory(strFolder)
        For Each strFile As String In {"Sightings.txt", "SAAO extract.txt"}
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", strFile), IO.Path.Combine(strFolder, strFile), True)
        Next
        IO.File.Delete(IO.Path.Combine(strFolder, "Old_Sightings.txt"))
        Environment.CurrentDirectory = strFolder
        Try
            ' the dialog opens on these choices and is answered OK: the sightings file only,
            ' evening, all sightings, one row per observer
            udtAnalyze.intDataBase = 1
            udtAnalyze.blnEvening = True
            udtAnalyze.intApparition = 10
            udtAnalyze.intCriterion = 0
            objMoon.AnalyzeSightings()
            Dim strRows() As String = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(3, strRows.Length)
            Assert.StartsWith("A. Observer,31.78,35.23,728,20/01/2026,2,Y,17:25,18,", strRows(1))
            Assert.EndsWith(",2.48", strRows(1))
            Assert.StartsWith("B. Observer,31.78,35.23,728,19/01/2026,2,N,17:15,,", strRows(2))
            ' the extract only: one row for each of its three sightings, and no message
            Dim intShown As Integer = intMessages
            udtAnalyze.intDataBase = 2
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(4, strRows.Length)
            Assert.StartsWith("ObsC,31.78,35.23,728,19/01/2026,2,N,", strRows(3))
            Assert.Equal(intShown, intMessages)
            ' morning sightings come from Old_Sightings.txt, which is not there
            udtAnalyze.intDataBase = 1
            udtAnalyze.blnEvening = False
            objMoon.AnalyzeSightings()
            Assert.Equal(intShown + 1, intMessages)
            ' with it, from both files: the unsuccessful ones are D. Observer, whose flags follow
            ' its time in field 16, and the extract's ObsD, graded C (optional); ObsD alone is
            ' optional
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Old_Sightings.txt"), "Old_Sightings.txt")
            udtAnalyze.intDataBase = 0
            udtAnalyze.intApparition = 6
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(3, strRows.Length)
            Assert.StartsWith("D. Observer,31.78,35.23,728,17/01/2026,2,N,,,05:50,", strRows(1))
            Assert.StartsWith("ObsD,31.78,35.23,728,17/01/2026,2,O,", strRows(2))
            udtAnalyze.intApparition = 7
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(2, strRows.Length)
            Assert.StartsWith("ObsD,", strRows(1))
            ' by country, the successful sightings of the extract: ObsA's phase and probability,
            ' seen
            udtAnalyze.intDataBase = 2
            udtAnalyze.blnEvening = True
            udtAnalyze.intApparition = 5
            udtAnalyze.intCriterion = 1
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(2, strRows.Length)
            Assert.Matches("^ObsA, 20/01/2026, 0\.0[23]\d*, (0\.9\d*|1), , Y$", strRows(1))
            ' and from the sightings file after a search on the evening of 18 January, before the
            ' conjunction: A. Observer's sighting is still taken as an evening one, at 17:25
            IO.File.WriteAllText("Sightings.txt", """C. Observer"",N,,Israel,Jerusalem,Temple Mount,,18/01/2026,2,Y,N,17:00,Y,N,N,,,,,,1,,," & vbCrLf & IO.File.ReadAllText("Sightings.txt"))
            udtAnalyze.intDataBase = 1
            udtAnalyze.intApparition = 10
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Matches("^A\. Observer, 20/01/2026, 0\.0307\d*, 1, , Y$", strRows(2))
            udtAnalyze.intDataBase = 2
            ' an extract whose last sighting ends the file, with no closing line, and ones whose
            ' ObsB has columns 33 to 40 or 25 to 32 blank: the other sightings are all written
            udtAnalyze.intApparition = 10
            udtAnalyze.intCriterion = 0
            Dim strExtract() As String = IO.File.ReadAllLines("SAAO extract.txt")
            IO.File.WriteAllText("SAAO extract.txt", String.Join(vbLf, strExtract.Take(strExtract.Length - 1)))
            objMoon.AnalyzeSightings()
            strRows = IO.File.ReadAllLines("Output.txt")
            Assert.Equal(4, strRows.Length)
            Assert.StartsWith("ObsC,", strRows(3))
            For Each intColumn As Integer In {33, 25}
                Dim strBlanked() As String = CType(strExtract.Clone(), String())
                strBlanked(4) = Left(strBlanked(4), intColumn - 1) & Space(8) & Mid(strBlanked(4), intColumn + 8)
                IO.File.WriteAllLines("SAAO extract.txt", strBlanked)
                objMoon.AnalyzeSightings()
                strRows = IO.File.ReadAllLines("Output.txt")
                Assert.StartsWith("ObsA,", strRows(1))
                Assert.StartsWith("ObsC,", strRows.Last())
            Next
        Finally
            Environment.CurrentDirectory = strWorking
        End Try
    End Sub

    <Fact>
    Public Sub MeanLunationOfTheTables()
        ' the mean new moon of Meeus' example 49.a, lunation -283: JDE 2443192.94102, 1977
        ' February 18, 10:35 (12:35 in Jerusalem), as ConjunctionText writes it
        dblDate = Fix(1977, 2, 10)
        dblTime = 0.5
        Assert.InRange(ClockAfter(objMoon.ConjunctionText(), "Mean conjunction:"), (12 * 60 + 34) / 1440, (12 * 60 + 36) / 1440)
    End Sub
End Class

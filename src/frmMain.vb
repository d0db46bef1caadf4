Imports System.IO

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    ' The main window: the date, time, place and results the program works with.

    ' the internal names of the Sun, Moon and planets, in the order of their names in Text.dat
    Private ReadOnly strBodies() As String = {"Sun", "Moon", "Mercury", "Venus", "Mars", "Jupiter", "Saturn"}

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim blnValid As Boolean
        StartUp(blnValid)
        If Not blnValid Then End
        Text = strTexts(22 + intLanguage)
        lblDate.Text = strTexts(24 + intLanguage)
        lblTime.Text = strTexts(26 + intLanguage)
        mnuFile.Text = strTexts(80 + intLanguage)
        mnuExit.Text = strTexts(82 + intLanguage)
        cmdApply.Text = strTexts(78 + intLanguage)
        mnuLocation.Text = strTexts(30 + intLanguage)
        mnuCalculate.Text = strTexts(32 + intLanguage)
        mnuDistSize.Text = strTexts(34 + intLanguage)
        mnuEcliptic.Text = strTexts(36 + intLanguage)
        mnuEquatorial.Text = strTexts(38 + intLanguage)
        mnuHorizon.Text = strTexts(40 + intLanguage)
        mnuMagnitude.Text = strTexts(42 + intLanguage)
        mnuRise.Text = strTexts(44 + intLanguage)
        mnuSet.Text = strTexts(46 + intLanguage)
        mnuMoon.Text = strTexts(48 + intLanguage)
        mnuFirstVisible.Text = strTexts(50 + intLanguage)
        mnuProbCurve.Text = strTexts(52 + intLanguage)
        mnuMoonSet.Text = strTexts(54 + intLanguage)
        mnuConjunction.Text = strTexts(56 + intLanguage)
        mnuFullMoon.Text = strTexts(58 + intLanguage)
        mnuNextNewMoon.Text = strTexts(60 + intLanguage)
        mnuBackToBack.Text = strTexts(62 + intLanguage)
        mnuCriterion.Text = strTexts(64 + intLanguage)
        mnuAnalyze.Text = strTexts(66 + intLanguage)
        mnuNewMoonTable.Text = strTexts(68 + intLanguage)
        mnuDaysAfterRC.Text = strTexts(70 + intLanguage)
        lblBody.Text = strTexts(28 + intLanguage)
        ' the bodies TrueHBody knows, by their names in the current language
        For Each strBody As String In strBodies
            cboBody.Items.Add(TranslateHBody(strBody, True, False, False))
        Next
        For intStar As Short = 0 To intNStars - 1
            cboBody.Items.Add(TranslateHBody(udtStar(intStar).strName(0), True, False, False))
        Next
        cboBody.SelectedIndex = 1
        ' the boxes hold the date and time in use as the line below them shows it, rounded
        txtDate.Text = strTime(dblDate + dblTime, "", True)
        txtTime.Text = strTime(dblDate + dblTime, "", False, True)
        ShowInput()
    End Sub

    ''' <summary>
    ''' Reads the program's texts from Text.dat and sets the options, the place (Temple Mount,
    ''' Jerusalem), the star catalogue and the date and time (now). blnValid ends False when a data
    ''' file cannot be read.
    ''' </summary>
    Friend Sub StartUp(ByRef blnValid As Boolean)
        Dim intFNo As Short
        Dim strLine As String
        Dim intI As Short
        Dim objGregorian As New clsGregorian
        Dim objHBody As New clsHBody
        Dim dtmNow As Date = Date.UtcNow
        Dim dblNow As Double

        On Error GoTo ErrHndl
        blnValid = True
        intFNo = FreeFile()
        FileOpen(intFNo, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Text.dat"), OpenMode.Input, OpenAccess.Read)
        ReDim strTexts(intListHelpBase)
        intNTexts = 0
        Do
            ' texts keep their "." whatever the decimal symbol
            strLine = GetNextLine(intFNo, "#", False)
            If strLine = "" Then Exit Do
            If intNTexts > UBound(strTexts) Then ReDim Preserve strTexts(2 * intNTexts)
            strTexts(intNTexts) = strLine
            intNTexts += 1
        Loop
        FileClose(intFNo)
        ReDim Preserve strTexts(intNTexts - 1)

        ' options
        intLanguage = 0
        blnRtl = False
        strDecimalSymbol = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        strFormat(0) = "0"
        For intI = 1 To 8
            strFormat(intI) = "0." & New String("0"c, intI)
        Next
        lngPrecision = 0
        intNIntegrals = 32
        lngMoonCalcMode = 0
        udtObserver.blnOverall = True
        udtObserver.dblLevel = 0
        udtObserver.blnWomen = False
        udtObserver.lngNWitnesses = 2
        udtObserver.dblPopulation = 100000
        udtCriterion.intType = 1

        ' the place, with its time-zone history and weather
        ReadLocations(blnValid)
        If Not blnValid Then Exit Sub
        frmLocation.GetPositionFromName("Israel", "Jerusalem", "Temple Mount", blnValid, udtLocation, True)
        If Not blnValid Then Exit Sub
        With udtLocation
            .blnNameValid = True
            .dblTZ = 2
            .intTZH = 2
            .intTZM = 0
            .blnAhead = True
            .blnDST = True
            .blnDSTAuto = True
        End With
        frmLocation.EvaluateLoc(udtLocation)
        frmWeather.WeatherFromLocation(udtLocation)

        ' the star catalogue, for the list of bodies
        objHBody.ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
        blnStarRead = True

        ' the date and time: now
        udtDate.enmDateType = DateType.gregorian
        udtTime.enmTimeType = TimeType.localt
        dblNow = objGregorian.gregorian_fixed(dtmNow.Year, dtmNow.Month, dtmNow.Day) + dtmNow.TimeOfDay.TotalDays
        ToDateTime(dblNow, udtDate, DateType.gregorian, udtTime, TimeType.localt, blnValid)
        dblDate = frmDate.EvaluateDate(udtDate, blnValid)
        dblTime = dblNow - dblDate
        DefaultDate = udtDate
        DefaultTime = udtTime
        Exit Sub

ErrHndl:
        MsgBox("Error in frmMain.StartUp, " & Err.Description)
        blnValid = False
    End Sub

    ''' <summary>
    ''' The date in the calendar enmDateType and the time of kind enmTimeType (local time, or UT for
    ''' any other kind) of the UT moment dblFix.
    ''' </summary>
    Friend Sub ToDateTime(ByVal dblFix As Double, ByRef udtMyDate As MyDate, ByVal enmDateType As DateType, ByRef udtMyTime As Mytime, _
        ByVal enmTimeType As TimeType, ByRef blnValid As Boolean)
        Dim objLocal As New clsLocalTime
        Dim objDMS As New clsDMS
        Dim dblClock As Double = dblFix
        blnValid = True
        If enmTimeType = TimeType.localt Then dblClock += objLocal.GetTZ(dblFix, blnValid) / 24
        If Not blnValid Then Exit Sub
        frmDate.ToDate(Int(dblClock), enmDateType, udtMyDate, blnValid)
        If Not blnValid Then Exit Sub
        udtMyTime.enmTimeType = enmTimeType
        udtMyTime.bln24Hr = True
        objDMS.ToDMS((dblClock - Int(dblClock)) * 24, udtMyTime.udtDms, blnValid)
    End Sub

    ''' <summary>
    ''' A body's name. Without blnDisplay, the internal English name of a body given by either
    ''' name; with it, the name in the current language, for the Sun and Moon with the article when
    ''' blnArticle, with a capital first letter when blnCapital. A name not known is returned as
    ''' it is.
    ''' </summary>
    Friend Function TranslateHBody(ByRef strHBody As String, ByRef blnDisplay As Boolean, ByRef blnArticle As Boolean, ByRef blnCapital As Boolean) As String
        Dim intBody As Short
        TranslateHBody = strHBody
        For intBody = 0 To 6
            If strHBody = strBodies(intBody) Or strHBody = strTexts(864 + 2 * intBody) Or strHBody = strTexts(865 + 2 * intBody) Then
                If Not blnDisplay Then Return strBodies(intBody)
                TranslateHBody = strTexts(864 + 2 * intBody + intLanguage)
                If blnArticle And intBody < 2 Then TranslateHBody = strLanguage("the ", "ה") & TranslateHBody
            End If
        Next
        For intBody = 0 To intNStars - 1
            If strHBody = udtStar(intBody).strName(0) Or strHBody = udtStar(intBody).strName(1) Then
                TranslateHBody = udtStar(intBody).strName(If(blnDisplay, intLanguage, 0))
            End If
        Next
        If blnCapital And TranslateHBody <> "" Then TranslateHBody = UCase(Strings.Left(TranslateHBody, 1)) & Mid(TranslateHBody, 2)
    End Function

    ''' <summary>
    ''' After a change of date, time, place or body: results kept for the old input are dropped.
    ''' </summary>
    Friend Sub InputChanged()
        Dim intI As Short
        blnChangedInput = True
        udtSunSave.Fix = 0
        udtMoonSave.Fix = 0
        For intI = 0 To UBound(udtVisibilitySave)
            udtVisibilitySave(intI).blnUpdated = False
        Next
    End Sub

    ' shows the date, time and place in use
    Private Sub ShowInput()
        Dim blnValid As Boolean
        lblOutput1.Text = strTime(dblDate + dblTime, "", False, False, False, False)
        lblOutput2.Text = frmLocation.WriteLocation(blnValid, udtLocation)
    End Sub

    Private Sub mnuLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLocation.Click
        If frmLocation.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        frmLocation.EvaluateLoc(udtLocation)
        frmWeather.WeatherFromLocation(udtLocation)
        InputChanged()
        ShowInput()
    End Sub

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        Dim udtOldDate As MyDate = udtDate
        Dim udtOldTime As Mytime = udtTime
        Dim dblOldDate As Double = dblDate
        Dim dblOldTime As Double = dblTime
        Dim intDayShift As Short
        Dim blnValid As Boolean
        frmDate.DateFromString(txtDate.Text, blnValid)
        If Not blnValid Then
            MsgBox(strTexts(72 + intLanguage))
            Exit Sub
        End If
        frmTime.TimeFromString(txtTime.Text, "", intDayShift, blnValid)
        If blnValid Then
            dblDate = frmDate.EvaluateDate(udtDate, blnValid) + intDayShift
            frmTime.EvaluateTime(blnValid)
        End If
        If Not blnValid Then
            udtDate = udtOldDate
            udtTime = udtOldTime
            dblDate = dblOldDate
            dblTime = dblOldTime
            MsgBox(strTexts(74 + intLanguage))
            Exit Sub
        End If
        InputChanged()
        ShowInput()
    End Sub

    ' the internal name of the body chosen in the list
    Private Function strBody() As String
        Return TranslateHBody(cboBody.Text, False, False, False)
    End Function

    Private Sub cboBody_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboBody.SelectedIndexChanged
        InputChanged()
    End Sub

    ' the Calculate menu: a job for the chosen body at the date, time and place in use
    Private Sub mnuBodyJob_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDistSize.Click, _
        mnuEcliptic.Click, mnuEquatorial.Click, mnuHorizon.Click, mnuMagnitude.Click, mnuRise.Click, mnuSet.Click
        Dim objHBody As New clsHBody
        Dim blnValid As Boolean
        Cursor = Cursors.WaitCursor
        If eventSender Is mnuDistSize Then
            lblOutput3.Text = objHBody.DistSize(strBody, blnValid)
        ElseIf eventSender Is mnuEcliptic Then
            lblOutput3.Text = objHBody.EclipticCoordinates(strBody, blnValid)
        ElseIf eventSender Is mnuEquatorial Then
            lblOutput3.Text = objHBody.EquatorialCoordinates(strBody, blnValid)
        ElseIf eventSender Is mnuHorizon Then
            lblOutput3.Text = objHBody.HorizonCoordinates(strBody, blnValid)
        ElseIf eventSender Is mnuMagnitude Then
            lblOutput3.Text = objHBody.MagText(strBody, blnValid)
        ElseIf eventSender Is mnuRise Then
            lblOutput3.Text = objHBody.Rise(strBody, blnValid)
        Else
            lblOutput3.Text = objHBody.HBSet(strBody, blnValid)
        End If
        Cursor = Cursors.Default
    End Sub

    ' the Moon menu: first visibility and the Moon's phases, criteria, analyses and tables
    Private Sub mnuMoonJob_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFirstVisible.Click, _
        mnuProbCurve.Click, mnuMoonSet.Click, mnuConjunction.Click, mnuFullMoon.Click, mnuNextNewMoon.Click, mnuBackToBack.Click, _
        mnuCriterion.Click, mnuAnalyze.Click, mnuNewMoonTable.Click, mnuDaysAfterRC.Click
        Dim objMoon As New clsMoon
        Dim blnValid As Boolean
        ' the Moon's calculation mode picks topocentric (2) or photometric (0) first visibility, as
        ' NextNewMoon does
        Dim blnTopo As Boolean = lngMoonCalcMode = 2
        Dim blnPhotometric As Boolean = lngMoonCalcMode = 0
        Dim strReport As String = strTexts(76 + intLanguage) & " " & Directory.GetCurrentDirectory() & Path.DirectorySeparatorChar
        Cursor = Cursors.WaitCursor
        If eventSender Is mnuFirstVisible Then
            lblOutput3.Text = objMoon.FirstVisible(strBody, dblDate + dblTime, blnTopo, blnPhotometric, blnValid, 0, False)
        ElseIf eventSender Is mnuProbCurve Then
            objMoon.FirstVisible(strBody, dblDate + dblTime, blnTopo, blnPhotometric, blnValid, 1, False)
        ElseIf eventSender Is mnuMoonSet Then
            lblOutput3.Text = objMoon.FirstVisible(strBody, dblDate + dblTime, blnTopo, blnPhotometric, blnValid, 2, False)
        ElseIf eventSender Is mnuConjunction Then
            lblOutput3.Text = objMoon.ConjunctionText()
        ElseIf eventSender Is mnuFullMoon Then
            lblOutput3.Text = objMoon.FullText()
        ElseIf eventSender Is mnuNextNewMoon Then
            lblOutput3.Text = objMoon.NextNewMoonText()
        ElseIf eventSender Is mnuBackToBack Then
            lblOutput3.Text = objMoon.BackToBackText()
        ElseIf eventSender Is mnuCriterion Then
            lblOutput3.Text = objMoon.CriterionText()
        ElseIf eventSender Is mnuAnalyze Then
            objMoon.AnalyzeSightings()
            If Not blnCancel Then lblOutput3.Text = strReport & "Output.txt"
        ElseIf eventSender Is mnuNewMoonTable Then
            objMoon.NewMoonTable()
            lblOutput3.Text = strReport & "output.txt"
        Else
            objMoon.DaysAfterRC()
            lblOutput3.Text = strReport & "Output.txt"
        End If
        Cursor = Cursors.Default
        ShowInput()
    End Sub

    Private Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub
End Class

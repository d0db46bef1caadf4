Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon

    Friend Sub ProbCurve(ByRef strHBody As String, ByRef lngFix As Integer)
        'ProbCurve: calculate probability curve and plot onscreen

        Dim curBody As New clsHBody 'current body
        Dim rsTime As Double 'time of rise or set or culmination
        Dim blnNeverRises As Boolean 'body never rises?
        Dim blnNeverSets As Boolean 'body never sets?
        Dim blnValid As Boolean 'true if data valid
        Dim lngR As Short 'counter variable
        Dim intRound As Short
        Dim rizTime As Double 'time of second rise/set calculation

        With curBody
            'Find time of first rise before date
            .RiseSet(strHBody, lngFix, False, rsTime, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
            'Find time of setting to get 'tomorrow' parameters
            .RiseSet(strHBody, lngFix, True, rizTime, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
        End With
        'advance day by day until time of rise is reached
        lngR = 0
        ' Rise times are compared against the fixed date shifted by longitude/360 of a day.
        ' Longitude 90 shifts it a quarter day. The loop steps one whole day at a time.
        Do While rsTime < lngFix - udtLocation.dblLongitude / 360 - 0.01752505
            lngR = lngR + 1
            curBody.RiseSet(strHBody, lngFix + lngR, False, rsTime, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
        Loop
        ' A body that never rises hides the graph. Otherwise the graph is shown, or, if already shown,
        ' redrawn by running its resize handler.
        If blnNeverRises Then
            intRound = 0
            frmGraph.Hide()
        ElseIf Not frmGraph.Visible Then
            frmGraph.Show()
        Else
            frmGraph.frmGraph_Resize(Nothing, New System.EventArgs())
        End If

    End Sub

    Friend Sub BrightLimb(ByRef dblFix As Double, ByRef dblAngle As Double, ByRef dblSubtend As Double, ByRef dblAltitude As Double, ByRef dblAzimuth As Double, ByRef blnValid As Boolean, Optional ByRef blnRefract As Boolean = True)
        'BrightLimb: Calculates visible pos of bright limb

        Dim curMoon As HBody 'moon data
        Dim curSun As HBody 'sun data
        Dim HBSun As New clsSun
        Dim curHBody As clsHBody
        Dim udtWeather As WeatherNow
        curHBody = New clsHBody
        On Error GoTo BLErrorHandler
        blnValid = True
        Dim dblSemiDiam As Double 'appar semidiam of moon
        Dim dblMparallax As Double 'horiz parallax of moon at dblAltitude
        Dim dblSelong As Double 'elong E of sun fm moon, angle PMS
        Dim dblPAngle As Double 'position angle of bright limb
        Dim dblNumer As Double 'numerator (for atan2 func)
        Dim dblDenom As Double 'denominator (for atan2 func)

        'Get true parameters of moon and sun
        curHBody.TrueHBody("Moon", dblFix, curMoon, blnValid)
        ' Early exits leave dblAngle, dblSubtend, dblAltitude and dblAzimuth as the caller passed
        ' them.
        If Not blnValid Then Exit Sub
        curHBody.TrueHBody("Sun", dblFix, curSun, blnValid)
        If Not blnValid Then Exit Sub

        'calculate elongation of sun
        dblNumer = cosD(curSun.DeclTopo) * sinD(curSun.RATopo - curMoon.RATopo)
        dblDenom = sinD(curSun.DeclTopo) * cosD(curMoon.DeclTopo) - cosD(curSun.DeclTopo) * sinD(curMoon.DeclTopo) * cosD(curSun.RATopo - curMoon.RATopo)
        dblSelong = 360 - atn2D(dblNumer, dblDenom)

        'position angle of bright limb
        dblNumer = sinD(curMoon.HourAngTopo)
        ' Parallactic angle of the moon from hour angle, declination and observer latitude.
        dblDenom = tanD(udtLocation.dblLatitude) * cosD(curMoon.DeclTopo) - sinD(curMoon.DeclTopo) * cosD(curMoon.HourAngTopo)
        dblPAngle = atn2D(dblNumer, dblDenom)
        ' Values above 180 are folded to negatives so the angle is signed about the vertical.
        dblAngle = FracCirc(180 - dblSelong - dblPAngle)
        If dblAngle > 180 Then dblAngle = dblAngle - 360

        'calculate semidiameter of moon
        dblSemiDiam = curMoon.Radius * (1 - curMoon.Phase)


        'calculate apparent subtended diameter of moon
        dblSubtend = 185 - 1460000000# * (curMoon.ElongationTopo + 25) ^ -4.702
        If dblSubtend < 0 Then dblSubtend = 0
        ' A raised vbObjectError + 609 makes the handler show a message and set blnValid False.
        ' Any other error is re-raised to the caller.
        If dblSubtend > 185 Or dblSubtend < 0 Then Err.Raise(vbObjectError + 609, "cMoon.BrightLimb", "Invalid subtended angle: " & dblSubtend)

        'calculate true altitude of bright limb
        dblAltitude = curMoon.AltTopo - dblSemiDiam * cosD(dblAngle)
        If dblAltitude > 90 Or dblAltitude <= -90 Then Err.Raise(vbObjectError + 609, "cMoon.BrightLimb", "Invalid dblAltitude: " & dblAltitude)

        'apply refraction correction
        frmWeather.GetWeatherNow(dblFix, udtWeather, blnValid)
        If Not blnValid Then Exit Sub
        ' Refraction can push the altitude out of range, so it is checked again after.
        If blnRefract Then dblAltitude = dblAltitude + curHBody.Refract(dblAltitude, True, udtWeather, curMoon.RefrValid, blnValid)
        If Not blnValid Then Exit Sub
        If dblAltitude > 90 Or dblAltitude <= -90 Then Err.Raise(vbObjectError + 609, "cMoon.BrightLimb", "Invalid dblAltitude: " & dblAltitude)

        'calculate azimuth of bright limb
        dblAzimuth = FracCirc(curMoon.AzTopo + dblSemiDiam * sinD(dblAngle))
        ' Only azimuths strictly between 0 and 360 are accepted.
        If dblAzimuth >= 360 Or dblAzimuth <= 0 Then Err.Raise(vbObjectError + 609, "cMoon.BrightLimb", "Invalid dblAzimuth: " & dblAzimuth)
        Exit Sub

BLErrorHandler:
        If Err.Number = vbObjectError + 609 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub

    Friend Function WriteDMSTime(ByRef dblHours As Double) As String
        'WriteDMSTime: return time as string in format 2h33m45s

        Dim strSign As String 'sign of number in string
        Dim curDMS As New clsDMS
        Dim udtDMS As DMS

        curDMS.ToDMS(dblHours, udtDMS, True)
        ' blnSign False means negative.
        If Not udtDMS.blnSign Then strSign = "-" Else strSign = ""

        ' Leading zero units are dropped. 0.5625 h prints 33m45s. Minutes and seconds are padded
        ' to two digits after a larger unit; lone seconds are not.
        If udtDMS.intDegreesHours > 0 Then
            WriteDMSTime = strSign & CStr(udtDMS.intDegreesHours) & strTexts(1140 + intLanguage) & VB6.Format(udtDMS.intMinutes, "00") & strTexts(1142 + intLanguage) & VB6.Format(udtDMS.dblSeconds, "00") & strTexts(1144 + intLanguage)
        ElseIf udtDMS.intMinutes > 0 Then
            WriteDMSTime = strSign & CStr(udtDMS.intMinutes) & strTexts(1142 + intLanguage) & VB6.Format(udtDMS.dblSeconds, "00") & strTexts(1144 + intLanguage)
        Else
            WriteDMSTime = strSign & VB6.Format(udtDMS.dblSeconds, "#0") & strTexts(1144 + intLanguage)
        End If

    End Function

    Friend Function BackToBackText() As String
        'BackToBack: Search for two successive new moons separated by less than 30 days
        'with a full moon in between
        Dim curGregorian As New clsGregorian
        Dim udtMyDate As MyDate
        Dim blnValid As Boolean
        Dim lngR As Short 'loop counter
        Dim lngMoon1 As Integer 'first new moon
        Dim lngMoon2 As Integer 'subsequent new moon
        Dim lngStart As Integer 'date from which to search for next new moon

        'start search at current date
        lngMoon1 = Int(dblDate + dblTime)
        lngStart = lngMoon1
        lngMoon2 = lngMoon1 + 2
        BackToBackText = ""
        ' At latitudes beyond 40 degrees, or when lngMoonCalcMode is above 0, the user must
        ' confirm. Cancel returns an empty string.
        If Math.Abs(udtLocation.dblLatitude) > 40 Then
            If MsgBox(strTexts(1146 + intLanguage) & vbNewLine & strTexts(1154 + intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
        End If
        If lngMoonCalcMode > 0 Then
            If MsgBox(strTexts(1148 + intLanguage) & vbNewLine & strTexts(1154 + intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
        End If
        lngR = 0
        ' lngMoon2 starts two days after lngMoon1 only to enter the loop. The search stops once
        ' the second new moon falls within one day of the first.
        Do While lngMoon2 > lngMoon1 + 1
            lngR = lngR + 1
            ' Shows the year of the previous pair's first new moon, because it is set before this
            ' step's search.
            frmMain.lblOutput3.Text = strTexts(1150 + intLanguage) & curGregorian.fixed_gregorianYear(lngMoon1, blnValid)
            frmMain.lblOutput3.Refresh()

            lngMoon1 = NextNewMoon(CDbl(lngStart), False, False)
            lngMoon2 = NextNewMoon(CDbl(lngMoon1), True, False)
            lngStart = lngMoon2
            ' Every 127 pairs the user may stop. Cancel returns an empty string.
            If lngR = 127 Then
                If MsgBox(strTexts(1152 + intLanguage) & vbNewLine & strTexts(1154 + intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
                lngR = 0
            End If
        Loop
        frmDate.ToDate(lngMoon1, udtDate.enmDateType, udtMyDate, blnValid)
        BackToBackText = frmDate.WriteDate(udtMyDate, blnValid, False, False, True, False)

    End Function

    Friend Function NextNewMoonText(Optional ByRef blnFindNew As Boolean = True) As String
        'NextNewMoonText: Return date of next new moon
        Dim lngMoon As Integer 'date of new moon
        Dim blnValid As Boolean
        Dim udtMyDate As MyDate 'new moon date

        lngMoon = NextNewMoon(dblDate + dblTime, blnFindNew, False)
        frmDate.ToDate(lngMoon, udtDate.enmDateType, udtMyDate, blnValid)
        NextNewMoonText = frmDate.WriteDate(udtMyDate, blnValid, False, False, True, False)

    End Function

    Friend Function ConjunctionText() As String
        'ConjunctionText: find date and time of next conjunction of moon and sun

        Dim curHBody As New clsHBody
        Dim curJDE As New clsJDE
        Dim lngMonthFloat As Integer 'months between mean and apparent new moon
        Dim dblJD As Double 'day of conjunction
        Dim lngConjunction As Integer 'conjunction counter
        Dim dblNewMoon As Double 'day fraction of new moon
        Dim dblNewMoonTopo As Double 'day fraction of apparent new moon
        Dim dblConjunction As Double 'day fraction of near conjunction
        Dim dblShift As Double
        Dim ConjunctionTime As String
        Dim udtHbody As HBody 'True Moon data
        Dim blnValid As Boolean 'true if data valid

        'calculate window for next conjunction
        curHBody.TrueHBody("Moon", dblDate + dblTime, udtHbody, blnValid)
        If udtHbody.EclElong > 0 Then
            'moon past conjunction: start search from estimated date of next new moon
            dblNewMoon = FindPhase((dblDate + dblTime) + (360 - udtHbody.EclElong) * 0.082029411, 0, False, blnValid)
        Else
            'otherwise start search from current date
            dblNewMoon = FindPhase(dblDate + dblTime, 0, False, blnValid)
        End If


        'find apparent new moon just after this date
        dblNewMoonTopo = FindPhase(dblNewMoon, 0, True, blnValid)

        ConjunctionTime = ""

        ConjunctionText = strTexts(1156 + intLanguage) & strTime(dblNewMoon, ConjunctionTime, False, False, False, False)
        ConjunctionText = ConjunctionText & vbNewLine & strTexts(1158 + intLanguage) & strTime(dblNewMoonTopo, ConjunctionTime, False, False, False, False)

        'simple estimate of JDE
        'find JD of j2000
        lngPrecision = lngPrecision + 1
        dblShift = curHBody.ToJ2000(dblDate + dblTime, blnValid)
        ' 2451545 is the JD of J2000.0. The lunation number is the next whole count after it: 100
        ' days past J2000 gives Int(1 + 3.39) = 4.
        lngConjunction = CInt(Int(1 + (curJDE.fixed_jde(dblDate + dblTime, blnValid) - 2451545) / 29.530588861))
        'calculate JDE of mean new moon
        dblJD = 2451550.09766 + (29.530588861 * lngConjunction) + (dblShift * dblShift * (0.0001474490321078704 - dblShift * (0.00000015 - dblShift * 0.00000000073)))
        dblConjunction = curJDE.jde_fixed(dblJD, blnValid)

        'adjust so that mean and apparent anom within half month of each other
        lngMonthFloat = CInt(Int((dblConjunction - dblNewMoon) / 29.530588861 + 0.5))
        If lngMonthFloat <> 0 Then
            dblJD = 2451550.09766 + (29.530588861 * (lngConjunction - lngMonthFloat)) + (dblShift * dblShift * (0.0001474490321078704 - dblShift * (0.00000015 - dblShift * 0.00000000073)))
            dblConjunction = curJDE.jde_fixed(dblJD, blnValid)
        End If

        ConjunctionText = ConjunctionText & vbNewLine & strTexts(1160 + intLanguage) & strTime(dblConjunction, ConjunctionTime, False, False, False, False)

        'calculate simple estimate of JD
        lngConjunction = CInt(1 + Int((dblDate + dblTime + 1373427.13166852#) / 29.5305941358025#))
        dblJD = lngConjunction * 29.5305941358025# - 1373427.13166852#
        'adjust so that mean and apparent phase within half month of each other
        lngMonthFloat = CInt(Int((dblJD - dblNewMoon) / 29.530588861 + 0.5))
        ' Same half-month alignment as above, applied to the simple estimate.
        If lngMonthFloat <> 0 Then dblJD = (lngConjunction - lngMonthFloat) * 29.5305941358025# - 1373427.13166852#

        ConjunctionText = ConjunctionText & vbNewLine & strTexts(1162 + intLanguage) & strTime(dblJD, ConjunctionTime, False, False, False, False)
        lngPrecision = lngPrecision - 1

    End Function

    Friend Function FullText() As String
        'FullText: find date and time of next full moon (opposition)

        Dim curHBody As New clsHBody
        Dim curJDE As New clsJDE
        Dim lngMonthFloat As Integer 'months between mean and apparent full moon
        Dim dblJD As Double 'day of opposition
        Dim lngOpposition As Integer 'opposition counter
        Dim dblOpposition As Double 'day fraction of near opposition
        Dim dblFullMoon As Double 'day fraction of full moon
        Dim dblFullMoonTopo As Double 'day fraction of apparent full moon
        Dim dblShift As Double 'small proportion of year
        Dim ConjunctionTime As String
        Dim udtHbody As HBody 'True moon data
        Dim blnValid As Boolean 'true if data valid

        'calculate window for next opposition
        curHBody.TrueHBody("Moon", dblDate + dblTime, udtHbody, blnValid)
        If udtHbody.EclElong < 0 Then
            'moon past opposition: start search from estimated date of next full moon
            dblFullMoon = FindPhase((dblDate + dblTime) + (180 - udtHbody.EclElong) * 0.082029411, 180, False, blnValid)
        Else
            'otherwise start search from current date
            dblFullMoon = FindPhase(dblDate + dblTime, 180, False, blnValid)
        End If


        'find apparent full moon just after this date
        dblFullMoonTopo = FindPhase(dblFullMoon, 180, True, blnValid)

        ConjunctionTime = ""

        FullText = strTexts(1164 + intLanguage) & strTime(dblFullMoon, ConjunctionTime, False, False, False, False)
        FullText = FullText & vbNewLine & strTexts(1166 + intLanguage) & strTime(dblFullMoonTopo, ConjunctionTime, False, False, False, False)

        'simple estimate of JDE
        'find JD of j2000
        lngPrecision = lngPrecision + 1
        dblShift = curHBody.ToJ2000(dblDate + dblTime, blnValid)
        ' Int(0.5 + ...) with the +0.5 below picks the mean full moon half a lunation after
        ' lunation k.
        lngOpposition = CInt(Int(0.5 + (curJDE.fixed_jde(dblDate + dblTime, blnValid) - 2451545) / 29.530588861))
        'calculate JDE of mean full moon
        dblJD = 2451550.09766 + (29.530588861 * (lngOpposition + 0.5)) + (dblShift * dblShift * (0.0001474490321078704 - dblShift * (0.00000015 - dblShift * 0.00000000073)))
        dblOpposition = curJDE.jde_fixed(dblJD, blnValid)

        'adjust so that mean and apparent anom within half month of each other
        lngMonthFloat = CInt(Int((dblOpposition - dblFullMoon) / 29.530588861 + 0.5))
        If lngMonthFloat <> 0 Then
            dblJD = 2451550.09766 + (29.530588861 * (lngOpposition + 0.5 - lngMonthFloat)) + (dblShift * dblShift * (0.0001474490321078704 - dblShift * (0.00000015 - dblShift * 0.00000000073)))
            dblOpposition = curJDE.jde_fixed(dblJD, blnValid)
        End If

        FullText = FullText & vbNewLine & strTexts(1168 + intLanguage) & strTime(dblOpposition, ConjunctionTime, False, False, False, False)

        'calculate simple estimate of JD
        lngOpposition = CInt(1 + Int((dblDate + dblTime + 1373427.13166852#) / 29.5305941358025#))
        Dim dblFull As Double
        dblFull = (0.5 + lngOpposition) * 29.5305941358025# - 1373427.13166852#
        'adjust so that mean and apparent phase within half month of each other
        lngMonthFloat = CInt(Int((dblFull - dblFullMoon) / 29.530588861 + 0.5))
        If lngMonthFloat <> 0 Then dblFull = (0.5 + lngOpposition - lngMonthFloat) * 29.5305941358025# - 1373427.13166852#

        FullText = FullText & vbNewLine & strTexts(1170 + intLanguage) & strTime(dblFull, ConjunctionTime, False, False, False, False)
        lngPrecision = lngPrecision - 1

    End Function

    ''' <summary>
    ''' dblDate here is the parameter, not the shared current date used by the other members.
    ''' </summary>
    Friend Function Age(ByRef dblDate As Double) As Double
        'Age: return age of moon in days
        Dim curHBody As New clsHBody
        Dim lngDate As Integer 'evening sight date
        Dim blnOK As Boolean 'true if moon visible in evening
        Dim dblRise As Double
        Dim blnRise As Boolean 'true if time of rise of moon required
        Dim blnSet As Boolean 'true if time of setting of moon required, false if of rise
        Dim blnValid As Boolean 'true if data valid
        Dim dblNewMoon As Double 'phase of new moon

        'work out date of rise
        lngDate = frmDate.ToLngDate(dblDate, blnValid)
        'determine whether moon visible in evening
        blnOK = curHBody.EveningSight("Moon", lngDate, blnValid)
        'Calculate time of evening rise
        curHBody.RiseSet("Sun", lngDate, blnOK, dblRise, False, blnRise, blnSet, blnValid, 0, False, 0)

        dblNewMoon = FindPhase(dblRise, 0, False, blnValid)

        ' Age is counted from the new moon found near the Sun event time, not from dblDate itself.
        Age = dblRise - dblNewMoon

    End Function

    ''' <summary>
    ''' Iterates until two successive estimates differ by under 0.00001 day (under a second). The
    ''' first estimate is set one day back so the loop always runs at least once. If TrueHBody
    ''' fails, the last estimate is returned with blnValid False.
    ''' </summary>
    Public Overloads Function FindPhase(ByRef dblDate As Double, ByRef dblPhase As Double, ByRef blnTopo As Boolean, ByRef blnValid As Boolean) As Double

        'FindPhase: Find time nearest to a specific date at which the moon reaches a given phase

        Dim curHBody As New clsHBody 'True body parameters
        Dim udtHBody As HBody 'True body parameters
        Dim dblDate1 As Double 'date to assess to find phase

        'Start search at given date
        dblDate1 = dblDate
        FindPhase = dblDate1 - 1
        Do While Math.Abs(dblDate1 - FindPhase) > 0.00001
            FindPhase = dblDate1
            'calculate true ecliptic longitudes of bodies
            curHBody.TrueHBody("Moon", dblDate1, udtHBody, blnValid)
            If Not blnValid Then Exit Do
            'phase reached?
            If blnTopo Then
                ' The elongation still to go, in degrees, is scaled to days and stepped back from
                ' the current estimate. The topocentric branch converges on the apparent phase
                ' instead of the geocentric one.
                dblDate1 = dblDate1 - FracCirc2(udtHBody.EclElongTopo - dblPhase) * 0.0820441350278
            Else
                dblDate1 = dblDate1 - FracCirc2(udtHBody.EclElong - dblPhase) * 0.0820441350278
            End If
        Loop
        FindPhase = dblDate1

    End Function

    Friend Sub getArcsEtc(ByRef dblDate As Double, ByRef dblAge As Double, ByRef dblLag As Double, ByRef dblARCL As Double, ByRef dblARCV As Double, ByRef dblDAZ As Double)
        'Return visibility / detectability parameters for a crescent

        Dim curHBod As New clsHBody
        Dim udtMoon As HBody 'moon data
        Dim udtSun As HBody 'sun data

        dblAge = Age(dblDate)
        Dim lngDate As Integer 'evening sight date
        Dim blnEveningOK As Boolean 'true if moon visible in evening
        Dim blnRise As Boolean 'true if time of rise of moon required
        Dim blnSet As Boolean 'true if time of setting of moon required, false if of rise
        Dim blnValid As Boolean 'true if data valid
        Dim dblSet As Double 'time of sunset
        Dim dblMoonSet As Double 'time of moonset

        'work out date of rise
        lngDate = frmDate.ToLngDate(dblDate, blnValid)
        'determine whether moon visible in evening
        blnEveningOK = curHBod.EveningSight("Moon", lngDate, blnValid)
        'Calculate time of sunset
        curHBod.RiseSet("Sun", lngDate, blnEveningOK, dblSet, False, blnRise, blnSet, blnValid, 0, False, 0)
        ' Sun and moon positions are both taken at the sunset time, so ARCV, DAZ and ARCL describe
        ' the sky at sunset.
        curHBod.TrueHBody("Sun", dblSet, udtSun, blnValid)

        'find time of moonset after sunset
        curHBod.RiseSet("Moon", lngDate, blnEveningOK, dblMoonSet, False, blnRise, blnSet, blnValid, 0, False, 0)
        'get position of moon at sunset
        curHBod.TrueHBody("Moon", dblSet, udtMoon, blnValid)
        ' Moonset minus sunset, in the same day units as the RiseSet times.
        dblLag = dblMoonSet - dblSet

        'get arcs
        dblARCV = udtMoon.AltGeo - udtSun.AltGeo
        dblDAZ = udtSun.AzGeo - udtMoon.AzGeo
        'get arcl
        dblARCL = sinD(udtMoon.AltGeo) * sinD(udtSun.AltGeo) + cosD(udtMoon.AltGeo) * cosD(udtSun.AltGeo) * cosD(udtMoon.AzGeo - udtSun.AzGeo)
        ' A cosine above 0.999995 means an arc under about 0.18 degrees, so acosD is not used
        ' there. Values at or below -1 from rounding are mapped to 180 rather than passed to
        ' acosD.
        If dblARCL > 0.999995 Then
            dblARCL = Math.Sqrt(Square(dblDAZ) * cosD((udtSun.AltGeo + udtMoon.AltGeo) / 2) + Square(dblARCV))
        ElseIf dblARCL <= -1 Then
            dblARCL = 180
        Else
            dblARCL = acosD(dblARCL)
        End If

    End Sub

    Friend Function PWitness(ByRef dblProbVis As Double) As Double
        'PWitness: Return probability that at least one witness will see thing
        'modelled on Schaefer formula

        Dim blnValid As Boolean
        Dim dblProbVisZ As Double
        Dim dblA As Double, dblG As Double
        Dim dblNumber As Double 'number of observers

        If udtObserver.blnWomen Then
            dblProbVisZ = NormInv(dblProbVis, blnValid)
            dblA = 0.51
            ' Twice the population coefficient of the other branch, so the effective observer
            ' count doubles. Population 100000 with 2 witnesses gives G = 1/3.6 = 0.278 here and
            ' 1/1.3 = 0.769 in the other branch. A zero denominator gives an infinite dblG rather
            ' than an error.
            dblG = 1 / (0.000046 * udtObserver.dblPopulation - udtObserver.lngNWitnesses + 1)
            dblNumber = dblProbVisZ - dblA * NormInv(dblG, blnValid) / 0.86
            PWitness = Norm(dblNumber, blnValid)
        Else
            dblProbVisZ = NormInv(dblProbVis, blnValid)
            dblA = 0.51
            dblG = 1 / (0.000023 * udtObserver.dblPopulation - udtObserver.lngNWitnesses + 1)
            dblNumber = dblProbVisZ - dblA * NormInv(dblG, blnValid) / 0.86
            PWitness = Norm(dblNumber, blnValid)
        End If

    End Function


End Class

' Builds a localized report of when a body (the moon, the sun or another named body) first becomes
' visible, or, depending on intMode, draws a probability curve or steps forward to the moon's next
' set. The report path calls clsHBody's Visibility, RiseSet and TrueHBody in turn. It formats
' times and angles with strTime, strAngleHalfDeg and Fingers, and assembles sentences from
' strTexts by adding intLanguage to a base index, so only languages 0 and 1 are accepted. Later
' RiseSet and TrueHBody calls overwrite dblMoonRS, dblSunRS, blnNeverRises and udtHBody, so each
' use reads whichever call ran last. Results come back through the return string and the ByRef
' blnValid; the report is also written to Output.txt, and frmGraph is shown, refreshed or hidden
' to match.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon
    ''' <summary>
    ''' Every parameter is ByRef, so blnValid also works as an output. It starts True; any helper
    ''' that clears it makes the method return the message built so far, and the error handler
    ''' clears it on a language or mode error. dblFix is turned into a day number by
    ''' frmDate.ToLngDate. blnByCriterion chooses where kappa comes from, which is separate from the
    ''' local blnByCriteria that Visibility sets.
    ''' </summary>
    Friend Function FirstVisible(ByRef strBody As String, ByRef dblFix As Double, ByRef blnTopo As Boolean, ByRef blnPhotometric As Boolean, ByRef blnValid As Boolean, Optional ByRef intMode As Short = 0, Optional ByRef blnByCriterion As Boolean = False) As String

        ' intMode 0 builds the first visibility message, 1 draws the probability curve, 2 scans moon sets.

        Dim blnBelowHorizon As Boolean
        Dim blnNeverRises As Boolean
        Dim blnNeverSets As Boolean
        Dim blnRise As Boolean
        Dim blnByCriteria As Boolean
        Dim dblMoonRS As Double
        Dim dblProb As Double
        Dim dblMoonSet As Double
        Dim dblMoonRise As Double
        Dim dblSunRS As Double
        Dim dblKappaByCriterion As Double
        Dim lngFixNow As Integer
        Dim udtHBody As Main.HBody
        Dim CoordsPlanet As Main.HBody
        Dim blnMoonFirstHaveDisplayed As Boolean
        Dim blnOldOverall As Boolean
        Dim blnSun As Boolean
        Dim sunAltitude As New clsSun
        Dim arrCoordsSun(1) As Main.HBody
        ' arrdblTime receives Visibility's times: index 0 is the first-visibility moment, and
        ' indexes 1 to 3 are the bounds used to build the listed intervals.
        Dim arrdblTime(5) As Double
        Dim Sky As New clsSky
        Dim PlanetAltAz As New clsPlanet
        Dim objHBody As New clsHBody
        Dim arrTime(4) As String
        ' The position arrays share slot numbers: slot 1 is the body against the sun, and slots 2,
        ' 3 and 5 are Mercury, Venus and Jupiter against the body.
        Dim arrstrAltitude(5) As String
        Dim arrstrAngleInFingers(5) As String
        Dim arrblnFingersStartsWithNumber(5) As Boolean
        Dim arrstrPlanetPointers(5) As String
        Dim arrstrAzimuth(5) As String
        Dim arrstrAngle(5) As String
        Dim arrblnAzFingersStartsWithNumber(5) As Boolean
        Dim arrstrAngleTerms(5) As String
        Dim dblDif As Double
        Dim KappaApprox As Double
        Dim dblLag As Double
        Dim dblProbNaked As Double
        Dim strMessage As String
        Dim intRow As Short
        Dim intNRiseSets As Short
        Dim strRS As String
        Dim strProb As String
        Dim strDeg As String
        Dim strComment As String
        Dim strDeg2 As String

        ' Errors raised with vbObjectError + 1 (a bad language or mode) reach the handler at the
        ' end and are shown to the user; any other error is printed and raised again.
        On Error GoTo ErrorHandler
        blnMoonFirstHaveDisplayed = False
        blnValid = True
        strMessage = ""
        strProb = ""

        Select Case intMode

            Case 0

                ' blnSun is True for both the moon and the sun. Later branches test for Moon
                ' first, so the blnSun branches are reached only for the sun.
                blnSun = frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Or frmMain.TranslateHBody(strBody, False, False, False) = "Sun"
                strComment = ""

                ' First visibility.
                objHBody.Visibility(frmMain.TranslateHBody(strBody, False, False, False), frmDate.ToLngDate(dblFix, blnValid), blnRise, dblKappaByCriterion, arrdblTime, blnBelowHorizon, blnByCriteria, dblProb, blnValid, blnTopo, blnPhotometric, blnNeverRises, blnByCriterion, False)
                ' When Visibility reports blnNeverRises, the first-visibility time falls back to
                ' the requested fix.
                If blnNeverRises Then
                    arrdblTime(0) = dblFix
                End If
                ' strMessage is still empty here, so a failed Visibility or date conversion
                ' returns an empty string.
                If Not blnValid Then Return strMessage

                ' Show hidden graph.
                If Not frmGraph.Visible Then
                    frmGraph.Show()
                Else
                    frmGraph.frmGraph_Resize(Nothing, New System.EventArgs)
                End If

                ' Time string and title.
                If blnRise And intLanguage = 1 Then
                    ' In language 1 with a rise event, the time is moved back by 0.25 day (six
                    ' hours) before formatting. For example, a value of 1000.75 is formatted as
                    ' 1000.5.
                    strRS = strTime(arrdblTime(0) - 0.25, strComment, True, False, True, True)
                Else
                    strRS = strTime(arrdblTime(0), strComment, True, False, True, True)
                End If
                ' Moon titles depend on udtGraph.blnMode and on rise versus set, and only the moon
                ' title outside blnMode includes strRS and two line breaks. Any body other than
                ' the moon or the sun uses its raw name as the title.
                If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                    If udtGraph.blnMode Then
                        If blnRise Then
                            strMessage = strTexts(978 + intLanguage)
                        Else
                            strMessage = strTexts(980 + intLanguage)
                        End If
                    Else
                        strMessage = strTexts(982 + intLanguage) & strRS & vbNewLine & vbNewLine
                    End If
                ElseIf frmMain.TranslateHBody(strBody, False, False, False) = "Sun" Then
                    strMessage = strTexts(984 + intLanguage)
                Else
                    strMessage = strBody
                End If
                ' Always asks for the rise (third argument True), whatever blnRise is. Both
                ' dblMoonRS and blnNeverRises are overwritten, so the early return below tests this
                ' call's flag, not the one from Visibility.
                objHBody.RiseSet(frmMain.TranslateHBody(strBody, False, False, False), CInt(Int(arrdblTime(0))), True, dblMoonRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                ' arrTime(1) is the first-visibility time. arrTime(2) to arrTime(4) are filled
                ' below, and arrTime(intNRiseSets) is later used as the end of the last listed
                ' interval.
                arrTime(1) = strTime(arrdblTime(0), strComment, False, True, True, False)
                intNRiseSets = 1

                ' A never-rising body ends the report here with one of two texts, chosen by
                ' whether it is the sun, followed by strRS.
                If blnNeverRises Then
                    If frmMain.TranslateHBody(strBody, False, False, False) = "Sun" Then
                        Return strMessage & strTexts(988 + intLanguage) & strRS & "."
                    End If
                    Return strMessage & strTexts(986 + intLanguage) & strRS & "."
                End If
                ' Without the criterion result, Visibility's times give one or two intervals that
                ' start at arrTime(1). If arrdblTime(2) is at or before arrdblTime(1), there is
                ' one interval, ending at arrdblTime(3). Otherwise the first interval ends at
                ' arrdblTime(1), and the second runs from arrdblTime(2) to the earlier of
                ' arrdblTime(3) and the rise time from the call above. For example, times 0.20,
                ' 0.25 and 0.30 with a rise at 0.28 end the second interval at 0.28.
                If Not blnByCriteria Then
                    If arrdblTime(2) <= arrdblTime(1) Then
                        intNRiseSets = 2
                        arrTime(2) = strTime(arrdblTime(3), strComment, False, True, True, False)
                    Else
                        arrTime(2) = strTime(arrdblTime(1), strComment, False, True, True, False)
                        arrTime(3) = strTime(arrdblTime(2), strComment, False, True, True, False)
                        If dblMoonRS < arrdblTime(3) Then
                            arrTime(4) = strTime(dblMoonRS, strComment, False, True, True, False)
                        Else
                            arrTime(4) = strTime(arrdblTime(3), strComment, False, True, True, False)
                        End If
                        intNRiseSets = 4
                    End If
                End If

                ' Rise or set of the body on the day of first visibility.
                objHBody.RiseSet(frmMain.TranslateHBody(strBody, False, False, False), CInt(Int(arrdblTime(0))), blnRise, dblMoonRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)

                ' Altitude and difference of azimuth from sun.
                objHBody.TrueHBody(frmMain.TranslateHBody(strBody, False, False, False), arrdblTime(0), udtHBody, blnValid)
                ' udtHBody now holds the body's position at first visibility. Its AltRefr and
                ' AzTopo feed the altitude and azimuth strings until udtHBody is replaced at the
                ' sun's rise or set further down.
                If Not blnValid Then Return strMessage
                arrstrAltitude(1) = strAngleHalfDeg(udtHBody.AltRefr)
                ' Altitude text falls into three bands: below 0°, under a quarter degree, and
                ' otherwise a Fingers value. In the last band, FingersStartsWithNumber records how
                ' the text begins. For example, 0.1° gets the second fixed text, while 3° goes
                ' through Fingers.
                If udtHBody.AltRefr < 0 Then
                    arrstrAngleInFingers(1) = strTexts(990 + intLanguage)
                    arrblnFingersStartsWithNumber(1) = False
                ElseIf udtHBody.AltRefr < 0.25 Then
                    arrstrAngleInFingers(1) = strTexts(992 + intLanguage)
                    arrblnFingersStartsWithNumber(1) = False
                Else
                    arrstrAngleInFingers(1) = Fingers(udtHBody.AltRefr, blnValid)
                    arrblnFingersStartsWithNumber(1) = FingersStartsWithNumber(udtHBody.AltRefr)
                End If
                If Not blnValid Then Return strMessage

                ' The sun's rise or set on the same day (same blnRise) gives dblSunRS, which is
                ' used for the azimuth difference here and for dblLag below. This call also
                ' overwrites blnNeverRises, so the criterion test on blnNeverRises further down
                ' reads the sun's flag.
                objHBody.RiseSet("Sun", CInt(Int(arrdblTime(0))), blnRise, dblSunRS, True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                objHBody.TrueHBody("Sun", dblSunRS, arrCoordsSun(0), blnValid)
                If Not blnValid Then Return strMessage
                ' The difference is wrapped into -180..180. For example, a sun azimuth of 350 and
                ' a body azimuth of 10 give 340, which becomes -20; the sign then chooses between
                ' two texts, and Math.Abs gives the size.
                dblDif = arrCoordsSun(0).AzTopo - udtHBody.AzTopo
                If dblDif > 180 Then
                    dblDif -= 360
                ElseIf dblDif < -180 Then
                    dblDif += 360
                End If
                arrstrAzimuth(1) = strAngleHalfDeg(dblDif)
                arrstrAngle(1) = Fingers(Math.Abs(dblDif), blnValid)
                arrblnAzFingersStartsWithNumber(1) = FingersStartsWithNumber(Math.Abs(dblDif))
                ' An offset under a quarter degree counts as none and gets its own text; otherwise
                ' the sign of dblDif picks one of two texts.
                If Math.Abs(dblDif) < 0.25 Then
                    arrstrAngleTerms(1) = strTexts(994 + intLanguage)
                ElseIf dblDif < 0 Then
                    arrstrAngleTerms(1) = strTexts(996 + intLanguage)
                Else
                    arrstrAngleTerms(1) = strTexts(998 + intLanguage)
                End If

                ' Planets, same drill. Only if moon.
                If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" And udtGraph.blnMercury Then
                    objHBody.TrueHBody("Mercury", arrdblTime(0), CoordsPlanet, blnValid)
                    If Not blnValid Then Return strMessage
                    ' A positive dblDif means the planet's refracted altitude is above the body's
                    ' and selects text 1002 + language; a negative one selects 1000 + language.
                    dblDif = CoordsPlanet.AltRefr - udtHBody.AltRefr
                    arrstrAltitude(2) = strAngleHalfDeg(dblDif)
                    arrstrAngleInFingers(2) = Fingers(Math.Abs(dblDif), blnValid)
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrPlanetPointers(2) = ""
                    Else
                        If dblDif < 0 Then
                            arrstrPlanetPointers(2) = strTexts(1000 + intLanguage)
                        Else
                            arrstrPlanetPointers(2) = strTexts(1002 + intLanguage)
                        End If
                    End If
                    dblDif = FracCirc2(CoordsPlanet.AzTopo - udtHBody.AzTopo)
                    arrstrAzimuth(2) = strAngleHalfDeg(dblDif)
                    arrstrAngle(2) = Fingers(Math.Abs(dblDif), blnValid)
                    arrblnAzFingersStartsWithNumber(2) = FingersStartsWithNumber(Math.Abs(dblDif))
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrAngleTerms(2) = ""
                    ElseIf dblDif < 0 Then
                        arrstrAngleTerms(2) = strTexts(996 + intLanguage)
                    Else
                        arrstrAngleTerms(2) = strTexts(998 + intLanguage)
                    End If
                End If

                ' Venus.
                If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" And udtGraph.blnVenus Then
                    objHBody.TrueHBody("Venus", arrdblTime(0), CoordsPlanet, blnValid)
                    If Not blnValid Then Return strMessage
                    dblDif = CoordsPlanet.AltRefr - udtHBody.AltRefr
                    arrstrAltitude(3) = strAngleHalfDeg(dblDif)
                    arrstrAngleInFingers(3) = Fingers(Math.Abs(dblDif), blnValid)
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrPlanetPointers(3) = ""
                    Else
                        If dblDif < 0 Then
                            arrstrPlanetPointers(3) = strTexts(1000 + intLanguage)
                        Else
                            arrstrPlanetPointers(3) = strTexts(1002 + intLanguage)
                        End If
                    End If
                    dblDif = FracCirc2(CoordsPlanet.AzTopo - udtHBody.AzTopo)
                    arrstrAzimuth(3) = strAngleHalfDeg(dblDif)
                    arrstrAngle(3) = Fingers(Math.Abs(dblDif), blnValid)
                    arrblnAzFingersStartsWithNumber(3) = FingersStartsWithNumber(Math.Abs(dblDif))
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrAngleTerms(3) = ""
                    ElseIf dblDif < 0 Then
                        arrstrAngleTerms(3) = strTexts(996 + intLanguage)
                    Else
                        arrstrAngleTerms(3) = strTexts(998 + intLanguage)
                    End If
                End If

                ' Jupiter.
                If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" And udtGraph.blnJupiter Then
                    objHBody.TrueHBody("Jupiter", arrdblTime(0), CoordsPlanet, blnValid)
                    If Not blnValid Then Return strMessage
                    dblDif = CoordsPlanet.AltRefr - udtHBody.AltRefr
                    arrstrAltitude(5) = strAngleHalfDeg(dblDif)
                    arrstrAngleInFingers(5) = Fingers(Math.Abs(dblDif), blnValid)
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrPlanetPointers(5) = ""
                    Else
                        If dblDif < 0 Then
                            arrstrPlanetPointers(5) = strTexts(1000 + intLanguage)
                        Else
                            arrstrPlanetPointers(5) = strTexts(1002 + intLanguage)
                        End If
                    End If
                    dblDif = FracCirc2(CoordsPlanet.AzTopo - udtHBody.AzTopo)
                    arrstrAzimuth(5) = strAngleHalfDeg(dblDif)
                    arrstrAngle(5) = Fingers(Math.Abs(dblDif), blnValid)
                    arrblnAzFingersStartsWithNumber(5) = FingersStartsWithNumber(Math.Abs(dblDif))
                    If Math.Abs(dblDif) < 0.25 Then
                        arrstrAngleTerms(5) = ""
                    ElseIf dblDif < 0 Then
                        arrstrAngleTerms(5) = strTexts(996 + intLanguage)
                    Else
                        arrstrAngleTerms(5) = strTexts(998 + intLanguage)
                    End If
                End If

                ' With blnByCriterion, kappa is taken directly from Visibility. Otherwise it is
                ' rebuilt from dblProb as (NormInv(dblProb) + 1.4) / 2.8, so a NormInv result of 0
                ' gives 0.5 and a result of 1.4 gives 1.
                If blnByCriterion Then
                    KappaApprox = dblKappaByCriterion
                Else
                    KappaApprox = (NormInv(dblProb, blnValid) + 1.4) / 2.8
                    If Not blnValid Then Return strMessage
                End If

                ' Probability string.
                If blnBelowHorizon Then
                    strProb = strTexts(1004 + intLanguage)
                ElseIf blnByCriteria Then
                    strProb = strTexts(1006 + intLanguage)
                    If dblKappaByCriterion > -0.68 And Not blnNeverRises Then
                        strProb &= strTexts(1008 + intLanguage)
                        If dblKappaByCriterion > -0.3 Then
                            strProb &= strTexts(1010 + intLanguage)
                        End If
                    Else
                        strProb = strTexts(1012 + intLanguage)
                    End If
                ElseIf KappaApprox < (1 / 3) Then
                    strProb = strTexts(1014 + intLanguage)
                ElseIf KappaApprox < (2 / 3) Then
                    strProb = strTexts(1016 + intLanguage)
                ElseIf KappaApprox < 1 Then
                    strProb = strTexts(1018 + intLanguage)
                ElseIf KappaApprox < (4 / 3) Then
                    strProb = strTexts(1020 + intLanguage)
                Else
                    strProb = strTexts(1022 + intLanguage)
                End If

                ' Lag between the body and the sun in minutes.
                If blnRise Then
                    dblLag = (dblMoonRS - dblSunRS) * 1440
                Else
                    dblLag = (dblSunRS - dblMoonRS) * 1440
                End If
                ' This repeats the sun call with the fifth argument False. Its dblSunRS replaces
                ' the earlier one and is the value used for the body's position below and for the
                ' closing sun time.
                objHBody.RiseSet("Sun", CInt(Int(arrdblTime(0))), blnRise, dblSunRS, False, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)

                ' Body position at the sun's rise or set.
                objHBody.TrueHBody(frmMain.TranslateHBody(strBody, False, False, False), dblSunRS, udtHBody, blnValid)

                ' Two numbers are printed with two decimals: 50 × WidthTopo / Radius, and 50 × (1
                ' − cos ElongationGeo); an elongation of 12° gives about 1.09. The languages
                ' differ only in which number the % sign follows.
                Select Case intLanguage
                    Case 0
                        strDeg = strTexts(1024 + intLanguage) & VB6.Format(50 * udtHBody.WidthTopo / udtHBody.Radius, "#0.00") & " (" & VB6.Format(50 * (1 - cosD(udtHBody.ElongationGeo)), "#0.00") & ")% " & strTexts(1026 + intLanguage) & " " & VB6.Format(dblLag, "##0") & strTexts(1028 + intLanguage)
                    Case 1
                        strDeg = strTexts(1024 + intLanguage) & VB6.Format(50 * udtHBody.WidthTopo / udtHBody.Radius, "#0.00") & "% (" & VB6.Format(50 * (1 - cosD(udtHBody.ElongationGeo)), "#0.00") & ") " & strTexts(1026 + intLanguage) & " " & VB6.Format(dblLag, "##0") & strTexts(1028 + intLanguage)
                    Case Else
                        strDeg = ""
                        ' With two arguments, the language text goes into Err.Source, which the
                        ' handler shows after "Error in".
                        Err.Raise(vbObjectError + 1, "Invalid language " & intLanguage)
                End Select
                ' Precision grows as the probability nears 0 or 1: 0.42 prints as 42%, 0.995 as
                ' 99.5% and 0.9995 as 99.95%.
                If dblProb >= 0.01 And dblProb <= 0.99 Then
                    strDeg2 = strTexts(1030 + intLanguage) & VB6.Format(100 * dblProb, "##0") & "%"
                ElseIf dblProb >= 0.001 And dblProb <= 0.999 Then
                    strDeg2 = strTexts(1030 + intLanguage) & VB6.Format(100 * dblProb, "##0.0") & "%"
                Else
                    strDeg2 = strTexts(1030 + intLanguage) & VB6.Format(100 * dblProb, "##0.00") & "%"
                End If

                ' For the moon, a second probability is derived. udtObserver.blnOverall is forced
                ' True during the Norm and NormInv calls and restored before each exit. The
                ' population coefficient is 0.000046 when blnWomen is set and 0.000023 otherwise.
                ' With a population of 100000 and no witnesses, the inner argument is 1/5.6 or
                ' 1/3.3. The second NormInv term is scaled by 0.51/0.86, about 0.593.
                If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                    blnOldOverall = udtObserver.blnOverall
                    udtObserver.blnOverall = True
                    If udtObserver.blnWomen Then
                        dblProbNaked = Norm(NormInv(dblProb, blnValid) - 0.51 * NormInv(1 / (0.000046 * udtObserver.dblPopulation - udtObserver.lngNWitnesses + 1), blnValid) / 0.86, blnValid)
                        If Not blnValid Then
                            udtObserver.blnOverall = blnOldOverall
                            Return strMessage
                        End If
                    Else
                        dblProbNaked = Norm(NormInv(dblProb, blnValid) - 0.51 * NormInv(1 / (0.000023 * udtObserver.dblPopulation - udtObserver.lngNWitnesses + 1), blnValid) / 0.86, blnValid)
                        If Not blnValid Then
                            udtObserver.blnOverall = blnOldOverall
                            Return strMessage
                        End If
                    End If
                    udtObserver.blnOverall = blnOldOverall
                    ' These are the same three precision bands as for the first probability.
                    If dblProbNaked >= 0.01 And dblProbNaked <= 0.99 Then
                        strDeg2 = strDeg2 & strTexts(1032 + intLanguage) & VB6.Format(100 * dblProbNaked, "##0") & "%"
                    ElseIf dblProbNaked >= 0.001 And dblProbNaked <= 0.999 Then
                        strDeg2 = strDeg2 & strTexts(1032 + intLanguage) & VB6.Format(100 * dblProbNaked, "##0.0") & "%"
                    Else
                        strDeg2 = strDeg2 & strTexts(1032 + intLanguage) & VB6.Format(100 * dblProbNaked, "##0.00") & "%"
                    End If
                End If

                ' Main message.
                If udtGraph.blnMode Then
                    If blnBelowHorizon Then
                        ' Below horizon.
                        strMessage = strMessage & strTexts(1034 + intLanguage) & strProb & strTexts(1036 + intLanguage) & strRS & "."
                    ElseIf blnByCriteria Then
                        Select Case intLanguage
                            Case 0
                                strMessage = strMessage & strTexts(1034 + intLanguage) & strProb & strTexts(1036 + intLanguage) & strRS & strTexts(1038 + intLanguage) & arrTime(1) & "."
                            Case 1
                                strMessage = strMessage & " " & strProb & strTexts(1036 + intLanguage) & strRS & strTexts(1038 + intLanguage) & arrTime(1) & "."
                            Case Else
                                Err.Raise(vbObjectError + 1, "Invalid language " & intLanguage)
                        End Select
                    Else
                        ' Standard message.
                        strMessage = strMessage & strTexts(1040 + intLanguage) & strRS & strTexts(1042 + intLanguage) & arrTime(1) & strTexts(1044 + intLanguage) & arrTime(2)
                        ' The second interval is appended only when four times were built.
                        If intNRiseSets = 4 Then
                            strMessage = strMessage & strTexts(1046 + intLanguage) & arrTime(3) & strTexts(1044 + intLanguage) & arrTime(4)
                        End If
                        ' Kappa is printed with one decimal, so 0.47 shows as 0.5, followed by the
                        ' probability texts.
                        strMessage = strMessage & strTexts(1048 + intLanguage) & strProb & strTexts(1050 + intLanguage) & VB6.Format(KappaApprox, "0.0") & ". " & strDeg2 & "."
                    End If
                Else
                    If blnBelowHorizon Then
                        ' Below horizon.
                        strMessage = strMessage & strTexts(1052 + intLanguage) & strProb & strTexts(1036 + intLanguage) & strRS & ". " & strDeg & "."
                    ElseIf blnByCriteria Then
                        ' Language 0 inserts an extra text before the moon text; language 1 leaves
                        ' it out.
                        Select Case intLanguage
                            Case 0
                                strMessage = strMessage & strTexts(1072 + intLanguage) & strTexts(1054 + intLanguage) & strProb & strTexts(1036 + intLanguage) & strRS & ". "
                            Case 1
                                strMessage = strMessage & strTexts(1072 + intLanguage) & strProb & strTexts(1036 + intLanguage) & strRS & ". "
                            Case Else
                                Err.Raise(vbObjectError + 1, "Invalid language " & intLanguage)
                        End Select
                        ' Planets.
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" And (udtGraph.blnMercury Or udtGraph.blnVenus Or udtGraph.blnJupiter) Then
                            strMessage &= strTexts(1056 + intLanguage)
                            If udtGraph.blnMercury And Not udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(868 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(1058 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(1060 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(870 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(1062 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And Not udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(874 + intLanguage)
                            End If
                            strMessage &= strTexts(1064 + intLanguage)
                            If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                                strMessage &= strTexts(1066 + intLanguage)
                            ElseIf blnSun Then
                                strMessage = strMessage & strTexts(1062 + intLanguage) & strBody & "."
                            Else
                                strMessage = strMessage & strLanguage(strBody & ".", strBody & ".")
                            End If
                        End If
                        strMessage = strMessage & strTexts(1070 + intLanguage) & arrTime(1) & ". " & strDeg & "." & vbNewLine & vbNewLine
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                            strMessage &= strTexts(1072 + intLanguage)
                        ElseIf blnSun Then
                            strMessage = strMessage & strTexts(1074 + intLanguage) & strBody
                        Else
                            strMessage &= strLanguage(strBody, strBody)
                        End If
                        strMessage = strMessage & strTexts(1076 + intLanguage) & arrTime(1) & ", "
                        ' The azimuth clause is skipped when the formatted difference reads zero,
                        ' in either the "0°" or the "°0" form.
                        If Not (arrstrAzimuth(1) = "0°") And Not (arrstrAzimuth(1) = "°0") Then
                            strMessage = strMessage & arrstrAngle(1) & " (" & arrstrAzimuth(1) & ") "
                        End If
                        If blnRise Then
                            ' This test reads udtHBody, now the position at the sun's rise or set,
                            ' while the fingers and degree strings were built from the
                            ' first-visibility position. Below a quarter degree, only the fingers
                            ' text is used.
                            If udtHBody.AltRefr < 0.25 Then
                                strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1078 + intLanguage) & arrstrAngleInFingers(1) & vbNewLine & vbNewLine
                            Else
                                strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1080 + intLanguage) & arrstrAngleInFingers(1) & " (" & arrstrAltitude(1) & strTexts(1082 + intLanguage) & vbNewLine & vbNewLine
                            End If
                        Else
                            If udtHBody.AltRefr < 0.25 Then
                                strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1084 + intLanguage) & arrstrAngleInFingers(1) & vbNewLine & vbNewLine
                            Else
                                strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1086 + intLanguage) & arrstrAngleInFingers(1) & " (" & arrstrAltitude(1) & strTexts(1082 + intLanguage) & vbNewLine & vbNewLine
                            End If
                        End If
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                            If udtGraph.blnMercury Then
                                strMessage = strMessage & strTexts(1088 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(2) = "0°") And Not (arrstrAzimuth(2) = "°0") Then
                                    ' The text index comes from a Boolean. CShort(True) is -1 in
                                    ' VB.NET, giving 978 + 9 × 2 = 996 + language, while False
                                    ' gives 978 + 66 = 1044 + language.
                                    strMessage = strMessage & arrstrAngle(2) & " (" & arrstrAzimuth(2) & ") " & arrstrAngleTerms(2) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(2))) * 2 + intLanguage)
                                End If
                                ' The altitude clause is left out when the difference formats as
                                ' 0°.
                                If arrstrAltitude(2) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(2) & " (" & arrstrAltitude(2) & ") " & arrstrPlanetPointers(2)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                            If udtGraph.blnVenus Then
                                strMessage = strMessage & strTexts(1096 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(3) = "0°") And Not (arrstrAzimuth(3) = "°0") Then
                                    strMessage = strMessage & arrstrAngle(3) & " (" & arrstrAzimuth(3) & ") " & arrstrAngleTerms(3) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(3))) * 2 + intLanguage)
                                End If
                                If arrstrAltitude(3) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(3) & " (" & arrstrAltitude(3) & ") " & arrstrPlanetPointers(3)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                            If udtGraph.blnJupiter Then
                                strMessage = strMessage & strTexts(1098 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(5) = "0°") And Not (arrstrAzimuth(5) = "°0") Then
                                    strMessage = strMessage & arrstrAngle(5) & " (" & arrstrAzimuth(5) & ") " & arrstrAngleTerms(5) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(5))) * 2 + intLanguage)
                                End If
                                If arrstrAltitude(5) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(5) & " (" & arrstrAltitude(5) & ") " & arrstrPlanetPointers(5)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                        End If
                        If intNRiseSets > 1 Then
                            If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                                strMessage &= strTexts(1072 + intLanguage)
                            ElseIf blnSun Then
                                strMessage &= strTexts(1074 + intLanguage)
                            Else
                                strMessage &= strLanguage(strBody, strBody)
                            End If
                            strMessage &= strTexts(1100 + intLanguage)
                            If dblMoonRS < arrdblTime(3) And blnRise Then
                                strMessage &= strTexts(1102 + intLanguage)
                            End If
                            strMessage = strMessage & strTexts(1104 + intLanguage) & arrTime(intNRiseSets) & vbNewLine & vbNewLine
                        End If
                        ' The closing line gives the sun's rise or set time from the second sun
                        ' call.
                        If blnRise Then
                            strMessage = strMessage & strTexts(1106 + intLanguage) & strTime(dblSunRS, strComment, False, True, True, False)
                        Else
                            strMessage = strMessage & strTexts(1108 + intLanguage) & strTime(dblSunRS, strComment, False, True, True, False)
                        End If
                    Else
                        ' Kappa under 1/3 selects text 1110 + language, and anything higher
                        ' selects 1112 + language; language 0 also puts the moon text first. This
                        ' Select has no Case Else, so other languages add nothing here.
                        If KappaApprox < (1 / 3) Then
                            Select Case intLanguage
                                Case 0
                                    strMessage = strMessage & strTexts(1072 + intLanguage) & strTexts(1110 + intLanguage)
                                Case 1
                                    strMessage &= strTexts(1110 + intLanguage)
                            End Select
                        Else
                            Select Case intLanguage
                                Case 0
                                    strMessage = strMessage & strTexts(1072 + intLanguage) & strTexts(1112 + intLanguage)
                                Case 1
                                    strMessage &= strTexts(1112 + intLanguage)
                            End Select
                        End If
                        strMessage &= strTexts(1114 + intLanguage)
                        strMessage &= strDirection(udtHBody.AzTopo)
                        ' The interval runs from arrTime(1) to arrTime(2) and is followed by
                        ' strRS.
                        strMessage = strMessage & strTexts(1116 + intLanguage) & arrTime(1) & strTexts(1092 + intLanguage) & arrTime(2) & strTexts(1118 + intLanguage) & strRS & ", "
                        strMessage = strMessage & strTexts(1122 + intLanguage) & strAngleHalfDeg(udtHBody.AzTopo) & ", "
                        ' In a set case, the angle and direction text are left out.
                        If blnRise Then
                            If arrstrAngle(1) <> "0" Then
                                strMessage = strMessage & arrstrAngle(1) & " "
                            End If
                            strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1120 + intLanguage)
                        End If
                        strMessage = strMessage & strTexts(1124 + intLanguage) & arrstrAngleInFingers(1) & strTexts(1126 + intLanguage)
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" And (udtGraph.blnMercury Or udtGraph.blnVenus Or udtGraph.blnJupiter) Then
                            strMessage &= strTexts(1128 + intLanguage)
                            If udtGraph.blnMercury And Not udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(868 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(1058 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(1060 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                strMessage &= strTexts(870 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(1062 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And Not udtGraph.blnVenus And udtGraph.blnJupiter Then
                                strMessage &= strTexts(874 + intLanguage)
                            End If
                            strMessage &= strTexts(1130 + intLanguage)
                        End If
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                            strMessage &= strTexts(1072 + intLanguage)
                        ElseIf blnSun Then
                            strMessage &= strTexts(1074 + intLanguage)
                        Else
                            strMessage = strMessage & strLanguage(" " & strBody, strBody)
                        End If
                        ' When strProb equals one fixed phrase, a fixed literal is appended in
                        ' place of the usual text 1052 + language followed by strProb.
                        If strProb = "לא קשה לראייה" Then
                            strMessage &= " לא יהיה קשה לראייה"
                        Else
                            strMessage = strMessage & strTexts(1052 + intLanguage) & strProb
                        End If
                        ' With four times, the second interval from arrTime(3) to arrTime(4) is
                        ' added, with the extra text when dblMoonRS falls before arrdblTime(3) on
                        ' a rise.
                        If intNRiseSets = 4 Then
                            strMessage &= strTexts(1134 + intLanguage)
                            If dblMoonRS < arrdblTime(3) And blnRise Then
                                strMessage &= strTexts(1102 + intLanguage)
                            End If
                            strMessage = strMessage & strTexts(1136 + intLanguage) & arrTime(3) & strTexts(1092 + intLanguage) & arrTime(4)
                        End If
                        strMessage = strMessage & ". " & strDeg & "." & vbNewLine & vbNewLine
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                            strMessage &= strTexts(1072 + intLanguage)
                        ElseIf blnSun Then
                            strMessage &= strTexts(1074 + intLanguage)
                        Else
                            strMessage &= strLanguage(strBody, strBody)
                        End If
                        strMessage = strMessage & strTexts(1076 + intLanguage) & arrTime(1) & ", "
                        If Not (arrstrAzimuth(1) = "0°") And Not (arrstrAzimuth(1) = "°0") Then
                            strMessage = strMessage & arrstrAngle(1) & " (" & arrstrAzimuth(1) & ") "
                        End If
                        If blnRise Then
                            ' Unlike the criterion branch, the degree string is always included
                            ' here, whatever the altitude.
                            strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1080 + intLanguage) & arrstrAngleInFingers(1) & " (" & arrstrAltitude(1) & strTexts(1082 + intLanguage) & vbNewLine & vbNewLine
                        Else
                            strMessage = strMessage & arrstrAngleTerms(1) & strTexts(1086 + intLanguage) & arrstrAngleInFingers(1) & " (" & arrstrAltitude(1) & strTexts(1082 + intLanguage) & vbNewLine & vbNewLine
                        End If
                        If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                            If udtGraph.blnMercury Then
                                strMessage = strMessage & strTexts(1088 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(2) = "0°") And Not (arrstrAzimuth(2) = "°0") Then
                                    strMessage = strMessage & arrstrAngle(2) & " (" & arrstrAzimuth(2) & ") " & arrstrAngleTerms(2) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(2))) * 2 + intLanguage)
                                End If
                                If arrstrAltitude(2) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(2) & " (" & arrstrAltitude(2) & ") " & arrstrPlanetPointers(2)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                            If udtGraph.blnVenus Then
                                strMessage = strMessage & strTexts(1096 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(3) = "0°") And Not (arrstrAzimuth(3) = "°0") Then
                                    strMessage = strMessage & arrstrAngle(3) & " (" & arrstrAzimuth(3) & ") " & arrstrAngleTerms(3) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(3))) * 2 + intLanguage)
                                End If
                                If arrstrAltitude(3) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(3) & " (" & arrstrAltitude(3) & ") " & arrstrPlanetPointers(3)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                            If udtGraph.blnJupiter Then
                                strMessage = strMessage & strTexts(1098 + intLanguage) & arrTime(1) & strTexts(1090 + intLanguage)
                                If Not (arrstrAzimuth(5) = "0°") And Not (arrstrAzimuth(5) = "°0") Then
                                    strMessage = strMessage & arrstrAngle(5) & " (" & arrstrAzimuth(5) & ") " & arrstrAngleTerms(5) & strTexts(978 + (33 + 24 * CShort(arrblnFingersStartsWithNumber(5))) * 2 + intLanguage)
                                End If
                                If arrstrAltitude(5) <> "0°" Then
                                    strMessage = strMessage & arrstrAngleInFingers(5) & " (" & arrstrAltitude(5) & ") " & arrstrPlanetPointers(5)
                                End If
                                strMessage = strMessage & strTexts(1094 + intLanguage) & vbNewLine & vbNewLine
                            End If
                        End If
                        ' Outside the criterion path, intNRiseSets is 2 or 4, so this clause
                        ' reports arrTime(2) or arrTime(4), the end of the last interval.
                        If intNRiseSets > 1 Then
                            If frmMain.TranslateHBody(strBody, False, False, False) = "Moon" Then
                                strMessage &= strTexts(1072 + intLanguage)
                            ElseIf blnSun Then
                                strMessage &= strTexts(1074 + intLanguage)
                            Else
                                strMessage &= strLanguage(strBody, strBody)
                            End If
                            strMessage &= strTexts(1100 + intLanguage)
                            If dblMoonRS < arrdblTime(3) And blnRise Then
                                strMessage &= strTexts(1102 + intLanguage)
                            End If
                            strMessage = strMessage & strTexts(1104 + intLanguage) & arrTime(intNRiseSets) & vbNewLine & vbNewLine
                        End If
                        If blnRise Then
                            strMessage = strMessage & strTexts(1106 + intLanguage) & strTime(dblSunRS, strComment, False, True, True, False)
                        Else
                            strMessage = strMessage & strTexts(1108 + intLanguage) & strTime(dblSunRS, strComment, False, True, True, False)
                        End If
                    End If
                End If

                ' Save the message in a text file.
                FileOpen(1, "Output.txt", OpenMode.Output)
                PrintLine(1, strMessage)
                FileClose(1)

                ' Display graph unless below horizon or very low criterion.
                If Not blnBelowHorizon And (Not blnByCriteria Or dblKappaByCriterion > -0.63) And Not blnMoonFirstHaveDisplayed Then
                    If Not frmGraph.Visible Then
                        frmGraph.Show()
                    Else
                        frmGraph.frmGraph_Resize(Nothing, New System.EventArgs)
                    End If
                    blnMoonFirstHaveDisplayed = True
                Else
                    If Not blnMoonFirstHaveDisplayed Then frmGraph.Hide()
                End If

            Case 1
                ' Mode 1 converts the fix to a day number and hands it to ProbCurve; the returned
                ' string stays empty.
                lngFixNow = frmDate.ToLngDate(dblFix, blnValid)
                If Not blnValid Then Return strMessage
                ProbCurve(frmMain.TranslateHBody(strBody, False, False, False), lngFixNow)

            Case 2
                lngFixNow = frmDate.ToLngDate(dblFix, blnValid)
                If Not blnValid Then Return strMessage
                ' Mode 2 starts from the moon's set and rise on the fix day, passing -1 as the
                ' ninth argument.
                objHBody.RiseSet("Moon", lngFixNow, False, dblMoonSet, True, blnNeverRises, blnNeverSets, blnValid, -1, False, 0)
                If Not blnValid Then Return strMessage
                objHBody.RiseSet("Moon", lngFixNow, True, dblMoonRise, True, blnNeverRises, blnNeverSets, blnValid, -1, False, 0)
                If Not blnValid Then Return strMessage
                intRow = 0
                ' The set time is moved forward one day at a time, with intRow counting the days,
                ' until it reaches lngFixNow − longitude/360 − 0.01752505. For example, a
                ' longitude of 35 puts the threshold at about lngFixNow − 0.115.
                Do While dblMoonSet < lngFixNow - udtLocation.dblLongitude / 360 - 0.01752505
                    intRow += 1
                    objHBody.RiseSet("Moon", lngFixNow + intRow, False, dblMoonSet, True, blnNeverRises, blnNeverSets, blnValid, -1, False, 0)
                    If Not blnValid Then Return strMessage
                Loop
                ' blnNeverRises comes from the last moon-set call in the loop. When it is set, the
                ' report is a fixed text and the graph is hidden.
                If blnNeverRises Then
                    strMessage = strTexts(1132 + intLanguage)
                    frmGraph.Hide()
                Else
                    ' Show hidden graph.
                    If Not frmGraph.Visible Then
                        frmGraph.Show()
                    Else
                        frmGraph.frmGraph_Resize(Nothing, New System.EventArgs)
                    End If
                End If

            ' Any other intMode raises the custom error, which the handler shows as "Error in
            ' cMoon.FirstVisible, Invalid intMode: 3" for a mode of 3.
            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.FirstVisible", "Invalid intMode: " & intMode)

        End Select

        ' This is the normal exit. For mode 1, and for mode 2 unless never-rises is set,
        ' strMessage is empty.
        Return strMessage

ErrorHandler:
        ' Custom errors become a message box, blnValid is set False and the partial message is
        ' returned. Any other error is printed to the debug output and raised again with only its
        ' number.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Return strMessage

    End Function

End Class

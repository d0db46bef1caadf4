Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class clsHBody
	' ensures that any variables are declared before use
    '
    '    clsHBody
    '
    '--------------------------------------------------------------------------
    '
    Friend Sub Visibility(ByRef strHBody As String, ByRef lngFix As Integer, ByRef blnEvening As Boolean, ByRef dblQ As Double, _
            ByRef dblT() As Double, ByRef blnEasy As Boolean, ByRef blnNotVisible As Boolean, _
            ByRef dblProbVis As Double, ByRef blnValid As Boolean, Optional ByRef blnTopo As Boolean = False, _
            Optional ByRef blnPhotometric As Boolean = False, _
            Optional ByRef blnNeverRises As Boolean = False, Optional ByRef blnByCriterion As Boolean = False, _
            Optional ByRef blnNeverSets As Boolean = False)
        '
        '----------------------------------------------------------------------------
        '
        ' Calculates details of visibility of a specified heavenly body
        ' on the specified evening.
        '
        ' Input arguments:
        '   strHBody        Name of body
        '   lngFix          Calendar date of sunset that starts fixed day
        '   blnTopo         True if using topopcentric coordinates (Sun, Moon only)
        '                   False if using astrocentric coordinates
        '   blnPhotometric  True if Moon brightness according to Schaefer 1990
        '                   False if Moon brightness according to AA
        '
        ' Output arguments:
        '   blnEvening      True if evening apparition, False if morning
        '                   Always True for Sun
        '   dblQ            Equivalent zenith distance, in degrees, at end of dusk or beginning of dawn
        '   dblT()          Array of Universal Times, in hours
        '                       (0) start of visibility,
        '                       (1) twilight,
        '                       (2) meridian transit,
        '                       (3) darkness,
        '                       (4) end of visibility
        '   blnEasy         True if easy visibility
        '   blnNotVisible   True if not visible
        '   dblProbVis      Probability of visibility at start and end of visible night
        '                   This series of arguments is designed to be a superset 
        '                   of those in cHBody.RiseSet; if the order of a value in the 
        '                   'Set' list is changed, so must the order in the 'Get' list.
        '   blnValid        True if call valid, false if error or cancelled
        '
        ' Optional input arguments:
        '
        '  blnPhotometric   True to use Schaefer 1990 model for Moon brightness
        '                   Ignored for other bodies
        '                   If not specified, default is False
        '  blnTopo          True if using topopcentric coordinates (applicable to Sun and Moon only)
        '                   Default is False
        '  blnByCriterion   True to force use of Moon criterion
        '                   If not specified, default is False
        '  
        ' Optional output arguments:
        '
        '  blnNeverRises    True if body never rises
        '                   If not specified, error will be raised if body never rises
        '  blnNeverSets     True if body never sets
        '                   If not specified, error will be raised if body never sets
        '
        '----------------------------------------------------------------------------
        '
        Dim udtSun(1) As HBody
        Dim dblXY As Double
        Dim dblSunAlt As Double
        Dim dblMoonAlt As Double
        Dim dblQ1 As Double
        Dim dblQ2 As Double
        Dim dblQ3 As Double
        Dim dblTSunA As Double
        Dim dblTSunB As Double
        Dim dblT0 As Double
        Dim dblT2 As Double
        Dim dblTr As Double
        Dim dblCdz As Double
        Dim dblResolution As Double
        Dim dblp(4) As Double
        Dim shtSunH As Short
        Dim shtNH As Short
        '
        Dim udtCriterion As CriterionOptions
        Dim objMoon As New clsMoon
        Dim shtHBody As Short
        Dim shtMP As Short
        Dim shtJ As Short

        On Error GoTo Err_Handler
        '
        ' Assume all goes well
        blnValid = True
        blnCancel = False
        '
        ' Set resolution on P from user set number of integrals
        Select Case intNIntegrals
            ' More integrals give a finer resolution for FindP. Any other count raises an error,
            ' which is reported and returns blnValid False.
            Case 16
                dblResolution = 0.02
            Case 32
                dblResolution = 0.01
            Case 64
                dblResolution = 0.005
            Case 128
                dblResolution = 0.001
            Case Else
                Err.Raise(vbObjectError + 1, "cHBody.Visibility", _
                        "intNIntegrals not valid: " & intNIntegrals)
        End Select
        '
        ' Check that input args are are valid
        If Not ValidstrHBody(strHBody) Then
            Err.Raise(vbObjectError + 1, "cHBody.Visibility", _
                    "strHBody not valid: " & strHBody)
        End If
        '
        ' Calculate values and store them

        ' Check if visibility of current planet stored for current date
        Select Case strHBody
            Case "Moon"
                shtHBody = 1
            Case "Sun"
                shtHBody = 0
            Case "Mercury"
                shtHBody = 2
            Case "Venus"
                shtHBody = 3
            Case "Mars"
                shtHBody = 4
            Case "Jupiter"
                shtHBody = 5
            Case "Saturn"
                shtHBody = 6
            Case Else
                shtHBody = 7
                ' Stars take slots 7 onward in udtStar order, so slot = star index + 7, e.g.
                ' udtStar(0) is slot 7. The search stops at 66 when no name matches.
                Do Until shtHBody = 66 Or strHBody = udtStar(shtHBody - 7).strName(0)
                    shtHBody = shtHBody + 1
                Loop
        End Select
        ' Reuse the saved result only when the slot is marked updated and the observer's overall
        ' flag and level match the saved ones. For the Moon (slot 1) the topocentric and
        ' photometric flags must match too, since they only change the Moon's result.
        If _
    (udtVisibilitySave(shtHBody).blnUpdated) And _
    ((shtHBody <> 1) Or (blnTopo = udtVisibilitySave(shtHBody).blnTopo And blnPhotometric = udtVisibilitySave(shtHBody).blnPhotometric)) And _
    (udtObserver.blnOverall = udtVisibilitySave(shtHBody).blnOverall) And _
    (udtObserver.dblLevel = udtVisibilitySave(shtHBody).dblLevel) _
        Then
            ' Already calculated for this planet on this date, so don't repeat
            For shtJ = 0 To 5
                ' Six values are copied, so dblT must have at least the elements 0 To 5.
                dblT(shtJ) = udtVisibilitySave(shtHBody).dblT(shtJ)
            Next
            dblQ = udtVisibilitySave(shtHBody).dblQ
            blnEasy = udtVisibilitySave(shtHBody).blnEasy
            blnNotVisible = udtVisibilitySave(shtHBody).blnNotVisible
            dblProbVis = udtVisibilitySave(shtHBody).dblProbVis
            blnEvening = udtVisibilitySave(shtHBody).blnNew
            ' For bodies other than the Moon the flags are not compared, so this can replace the
            ' caller's flag with the one saved on the earlier call.
            blnPhotometric = udtVisibilitySave(shtHBody).blnPhotometric
            blnNeverRises = udtVisibilitySave(shtHBody).blnNeverRises
            blnNeverSets = udtVisibilitySave(shtHBody).blnNeverSets
        Else
            blnChangedInput = False

            ' Find dusk meridian crossing time and height (the 'dusk event')
            ' that nearest before start of fixed day
            Meridian(strHBody, lngFix, 0, dblTSunA, blnValid, 0)
            If Not blnValid Then
                Exit Sub
            End If
            '
            ' Calculate number of solar days between the two meridian times
            shtSunH = (Int(lngFix - (udtLocation.dblLongitude / 360) - dblTSunA) + 1)
            '
            ' Find dusk that nearest before end of fixed day
            RiseSet(strHBody, lngFix + shtSunH, False, dblT0, True, blnNeverRises, _
                    blnNeverSets, blnValid, 0, True, 0)
            If Not blnValid Then
                Exit Sub
            End If
            ' Find dawn that nearest after end of fixed day
            RiseSet(strHBody, lngFix + shtSunH, True, dblT2, True, blnNeverRises, _
                    blnNeverSets, blnValid, 0, True, 0)
            If Not blnValid Then
                Exit Sub
            End If
            '
            ' Check that we have the right values of dusk and dawn
            ' for evening or morning apparition
            ' for evening apparition:

            If (dblT2 <= dblT0) And ((dblT0 + dblT2) / 2 > dblTSunA) Then
                shtSunH = shtSunH - 1
                ' we've got the wrong value of dusk, get the right one
                RiseSet(strHBody, lngFix + shtSunH, False, dblT0, True, blnNeverRises, blnNeverSets, _
                        blnValid, 0, True, 0)
                If Not blnValid Then
                    Exit Sub
                End If
                If (dblT2 - dblT0) > 1.8 Then
                    RiseSet(strHBody, lngFix + shtSunH, True, dblT2, True, blnNeverRises, blnNeverSets, _
                            blnValid, 0, True, 0)
                    If Not blnValid Then
                        Exit Sub
                    End If
                End If
            ElseIf (dblT2 <= dblT0) And (dblT2 + dblT0) / 2 <= dblTSunA Then
                ' For morning apparition:
                ' We've got the wrong value of dawn, so add one day to solar day index
                ' and get the right one
                shtSunH = shtSunH + 1
                RiseSet(strHBody, lngFix + shtSunH, True, dblT2, True, blnNeverRises, blnNeverSets, _
                        blnValid, 0, True, 0)
                If Not blnValid Then
                    Exit Sub
                End If
                ' The pair is still more than 1.8 apart after moving dawn a day on, so take dusk
                ' on that same day.
                If (dblT2 - dblT0) > 1.8 Then
                    ' Find start of twilight on previous evening
                    RiseSet(strHBody, lngFix + shtSunH, False, dblT0, True, blnNeverRises, blnNeverSets, _
                            blnValid, 0, True, 0)
                    If Not blnValid Then
                        Exit Sub
                    End If
                End If
            End If
            If blnNeverSets Then
                ' no setting on current fixed day
                If strHBody = "Sun" Then
                    ' find watch starts before and ends after midday
                    Meridian(strHBody, lngFix, -180, dblT0, blnValid, 0)
                    Meridian(strHBody, lngFix, 180, dblT2, blnValid, 0)
                Else
                    ' find sunrise or sunset, whichever is closer
                    Meridian("Sun", lngFix, 0, dblTr, blnValid, 0)
                    '
                    blnEvening = ((dblT2 + dblT0) / 2) > dblTr
                    If blnEvening Then
                        dblT0 = dblTr
                        Meridian("Sun", lngFix + 1, 0, dblTr, blnValid, 0)
                        dblT2 = dblTr
                    Else
                        dblT2 = dblTr
                        Meridian("Sun", lngFix - 1, 0, dblTr, blnValid, 0)
                        dblT0 = dblTr
                    End If
                End If
            End If
            ' A body that never rises gets zero probability. The Moon criterion branch and the
            ' planet search are both skipped below.
            If blnNeverRises Then
                blnNotVisible = True
                blnEasy = False
                dblProbVis = 0
            End If
            ' If body never rises on given date or Moon photometric, cannot use ICE Ch.15 approach
            ' unless the Moon criterion is forced
            ' Moon:
            If (Not blnNeverRises And (Not blnPhotometric Or blnByCriterion) And strHBody = "Moon") Then
                ' Use ICE Ch.15. Start by using criterion approach, then modify.
                If blnByCriterion Then
                    ' udtCriterion must be filled before objMoon.Criterion reads it.
                    objMoon.SetCriterion(udtCriterion, blnValid, False)
                    If Not blnValid Then
                        Exit Sub
                    End If
                    '
                    ' Calculate equivalent zenith distance, blnEvening, Yallop q, Danjon limits and geocentric paralax
                    blnEvening = EveningSight("Moon", lngFix, blnValid)
                    If Not blnValid Then
                        Exit Sub
                    End If
                    objMoon.Criterion(lngFix, dblCdz, shtNH, shtMP, dblQ1, udtCriterion, _
                                    dblQ2, dblQ, dblQ3, blnValid, 0, 0)
                    If Not blnValid Then
                        Exit Sub
                    End If
                    ' With the criterion, q below 0 means not visible and q above 5 means easy.
                    blnNotVisible = dblQ < 0
                    blnEasy = dblQ > 5
                    ' find start of twilight
                    RiseSet("Sun", lngFix, blnEvening, dblT(0), True, blnNeverRises, _
                            blnNeverSets, blnValid, 0, False, 0)
                    If Not blnValid Then
                        Exit Sub
                    End If
                    ' find Moon's first visibility on same evening (in same day or next day)
                    RiseSet("Moon", lngFix, blnEvening, dblT(1), True, blnNeverRises, _
                            blnNeverSets, blnValid, 0, False, 0)
                    If Not blnValid Then
                        Exit Sub
                    End If
                    ' Provisional end point 60% of the way from twilight start to the Moon event,
                    ' e.g. 18.0 and 19.0 give 18.6.
                    dblT(4) = dblT(0) * 0.4 + dblT(1) * 0.6
                    ' Depending on q calculate dusk, twilight and meridian times
                    If blnNotVisible Then
                        ' All times collapse to one instant, so the visible span has zero length.
                        dblT(3) = dblT(4)
                        dblT(2) = dblT(3)
                        dblT(1) = dblT(2)
                        dblT(0) = dblT(1)
                        dblProbVis = 0
                    Else
                        If udtObserver.blnOverall Then
                            ' 2.72 is 2 × 1.36, so the overall observer uses the offset without
                            ' the 0.86 factor. An individual at level 0 gets 1.36 × 2 × 0.86 =
                            ' 2.3392.
                            dblXY = dblQ3 + 2.72
                        Else
                            dblXY = dblQ3 + 1.36 * (2 + udtObserver.dblLevel) * 0.86
                        End If
                        RiseSet("Sun", lngFix, blnEvening, dblT(0), False, blnNeverRises, _
                                blnNeverSets, blnValid, dblXY, False, 0)
                        If Not blnValid Then
                            Exit Sub
                        End If
                        If udtObserver.blnOverall Then
                            ' Moon altitude limit falls as q rises, e.g. q = 2 gives 3.04 - 1.5 -
                            ' 1.84 = -0.3.
                            dblXY = 3.04 - 0.75 * dblQ - 1.84
                        Else
                            dblXY = 3.04 - 0.75 * dblQ - 0.92 * (2 + udtObserver.dblLevel) * 0.86
                        End If
                        RiseSet("Moon", lngFix, blnEvening, dblT(3), False, blnNeverRises, _
                                blnNeverSets, blnValid, dblXY, False, 0)
                        If Not blnValid Then
                            Exit Sub
                        End If
                        ' Above q = 1 all four limits are searched and the probability is 1.
                        ' Between 0 and 1 the probability is q itself.
                        If dblQ > 1 Then
                            If udtObserver.blnOverall Then
                                dblXY = dblQ3 - 2.72
                            Else
                                dblXY = dblQ3 + 1.36 * (-2 + udtObserver.dblLevel) * 0.86
                            End If
                            RiseSet("Sun", lngFix, blnEvening, dblT(1), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblXY, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            If udtObserver.blnOverall Then
                                dblXY = 3.04 - 0.75 * dblQ + 1.84
                            Else
                                dblXY = 3.04 - 0.75 * dblQ - 0.92 * (-2 + udtObserver.dblLevel) * 0.86
                            End If
                            RiseSet("Moon", lngFix, blnEvening, dblT(2), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblXY, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            dblProbVis = 1
                        Else
                            ' Keep dblT(3) no further from dblT(4) than dblT(0) is, by mirroring
                            ' dblT(0) about dblT(4). For example 18.0, 18.6 and 19.5 become 19.2.
                            If Math.Abs(dblT(3) - dblT(4)) > Math.Abs(dblT(4) - dblT(0)) Then
                                dblT(3) = 2 * dblT(4) - dblT(0)
                            End If
                            dblT(1) = dblT(3)
                            dblT(2) = dblT(0)
                            ' Swap so that dblT(0) comes before dblT(1) in the evening and after
                            ' it in the morning. dblT(4) serves as scratch, so its value is lost
                            ' here.
                            If (((dblT(1) < dblT(0)) And blnEvening) Or ((dblT(1) > dblT(0)) And Not blnEvening)) Then
                                dblT(4) = dblT(1)
                                dblT(1) = dblT(0)
                                dblT(0) = dblT(4)
                            End If
                            If (dblT(3) < dblT(2) And blnEvening) Or (dblT(3) > dblT(2) And Not blnEvening) Then
                                dblT(4) = dblT(3)
                                dblT(3) = dblT(2)
                                dblT(2) = dblT(4)
                            End If
                            dblProbVis = dblQ
                        End If
                    End If

                    ' Dark-limit times may not pass dawn in the evening or dusk in the morning.
                    If (blnEvening And (dblT(3) > dblT2)) Then
                        dblT(3) = dblT2
                    ElseIf (Not blnEvening And (dblT(3) < dblT0)) Then
                        dblT(3) = dblT0
                    End If
                    If (blnEvening And (dblT(2) > dblT2)) Then
                        dblT(2) = dblT2
                    ElseIf (Not blnEvening And (dblT(2) < dblT0)) Then
                        dblT(2) = dblT0
                    End If
                    ' Morning results are reversed (0 with 3, 1 with 2, using dblT(4) as scratch)
                    ' so the array runs in the same order as the evening one.
                    If Not blnEvening Then
                        dblT(4) = dblT(0)
                        dblT(0) = dblT(3)
                        dblT(3) = dblT(4)
                        dblT(4) = dblT(1)
                        dblT(1) = dblT(2)
                        dblT(2) = dblT(4)
                    End If
                End If

                If Not blnEvening Then
                    dblSunAlt = dblSunAlt + 0.8528
                End If
                If Not blnByCriterion Then
                    ' Topocentric limits are q < -1 for not visible and q > 30 for easy. Otherwise
                    ' they are q < -0.1 and q > 3.
                    blnNotVisible = dblQ < -1 Or (dblQ < -0.1 And Not blnTopo)
                    blnEasy = dblQ > 30 Or (dblQ > 3 And Not blnTopo)
                    If blnNotVisible Then
                        dblT(0) = dblTSunB
                        dblT(1) = dblTSunB
                        dblT(2) = dblTSunB
                        dblT(3) = dblTSunB
                        dblProbVis = 0
                    Else
                        If blnEasy Then
                            dblProbVis = 1
                        Else
                            If blnTopo Then
                                ' Sun altitude is linear in q and Moon altitude decays with q.
                                ' Geocentric q = 0.5 gives -3.5132 and 1.879. Topocentric q = 5
                                ' gives -3.5493 and the same 1.879.
                                dblSunAlt = -5.2003 + 0.3302 * dblQ
                                dblMoonAlt = 2.8 * Math.Exp(-0.4 * dblQ) + 1.5
                            Else
                                dblSunAlt = -5.2058 + 3.3852 * dblQ
                                dblMoonAlt = 2.8 * Math.Exp(-4 * dblQ) + 1.5
                            End If
                            ' get moon's visibility on same evening
                            RiseSet("Sun", lngFix, blnEvening, dblT(0), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblSunAlt + 2.538, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            ' If the Sun never reaches the shifted altitude, the time is taken
                            ' from the Moon's opposite event at the lowered Moon altitude instead.
                            If blnNeverRises Then
                                RiseSet("Moon", lngFix, Not blnEvening, dblT(0), False, blnNeverRises, _
                                        blnNeverSets, blnValid, dblMoonAlt - 1.645, False, 0)
                                If Not blnValid Then
                                    Exit Sub
                                End If
                            End If
                            ' get moon's visibility on next evening
                            RiseSet("Sun", lngFix, blnEvening, dblT(1), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblSunAlt - 2.538, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            If blnNeverRises Then
                                RiseSet("Moon", lngFix, Not blnEvening, dblT(1), False, blnNeverRises, _
                                        blnNeverSets, blnValid, dblMoonAlt + 1.645, False, 0)
                                If Not blnValid Then
                                    Exit Sub
                                End If
                            End If
                            ' calculate end of Moon's visibility on same twilight
                            RiseSet("Moon", lngFix, blnEvening, dblT(2), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblMoonAlt + 1.645, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            ' calculate start of Moon's visibility on next twilight
                            RiseSet("Moon", lngFix, blnEvening, dblT(3), False, blnNeverRises, _
                                    blnNeverSets, blnValid, dblMoonAlt - 1.645, False, 0)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            ' get Sun's position midway between them
                            TrueHBody("Sun", (dblT(2) + dblT(3)) / 2, udtSun(1), blnValid)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            ' Probability comes from the Sun's altitude margin in units of 1.52
                            ' degrees, e.g. -3.5 against -5.02 passes 1 to Prob.
                            dblProbVis = Prob((dblSunAlt - udtSun(1).AltTopo) / 1.52)
                            ' A start that falls on the wrong side of dblT(3) means no visible
                            ' interval, so it is marked not visible.
                            If (dblT(0) < dblT(3) And Not blnEvening) Or (dblT(0) > dblT(3) And blnEvening) Then  ' t0, t3 swapped
                                dblT(0) = dblTSunB
                                blnNotVisible = True
                            End If
                            If Not blnEvening Then
                                dblT(4) = dblT(0)
                                dblT(0) = dblT(3)
                                dblT(3) = dblT(4)
                                dblT(4) = dblT(1)
                                dblT(1) = dblT(2)
                                dblT(2) = dblT(4)
                            End If
                        End If
                    End If
                End If
                ' set dusk and dawn

                dblT(4) = dblT0
                ' With the line above, slots 4 and 5 end as the bracketing dusk and dawn.
                dblT(5) = dblT2
            Else
                ' bodies other than the Moon
                blnEasy = False

                If strHBody = "Sun" Then
                    blnEvening = True
                Else
                    blnEvening = EveningSight(strHBody, lngFix, blnValid)
                    If Not blnValid Then
                        Exit Sub
                    End If
                End If
                blnEasy = False
                '
                ' For all planets when it does rise:
                If Not blnNeverRises Then
                    Call frmProgress.Show()
                    ' The progress label steps from 0% to 100% as each search finishes.
                    frmProgress.lblMessage.Text = "Calculating " & strHBody & " 0%"
                    frmProgress.Refresh()
                    frmProgress.Activate()
                    ' dblp(2) and dblT(2) are the reference probability and time for the night.
                    ' The searches below split dusk to dawn at dblT(2).
                    dblp(2) = FindP(strHBody, dblT0, dblT2, 1.1, blnValid, dblResolution, dblT(2))
                    If Not blnValid Then
                        Exit Sub
                    End If
                    frmProgress.lblMessage.Text = "Calculating " & strHBody & " 20%"
                    frmProgress.Refresh()
                    frmProgress.Activate()
                    dblProbVis = dblp(2)
                    ' Below 0.08 every limit collapses onto dblT(2) and the body is not visible.
                    If dblp(2) < 0.08 Then
                        '            meridian is at low height, hence also low probability of visibility
                        dblp(0) = dblp(2)
                        dblT(0) = dblT(2)
                        dblp(1) = dblp(2)
                        dblT(1) = dblT(2)
                        dblp(3) = dblp(2)
                        dblT(3) = dblT(2)
                        dblp(4) = dblp(2)
                        dblT(4) = dblT(2)
                        blnNotVisible = True
                    Else
                        ' first find twilight times.
                        ' start of twilight
                        dblp(0) = HBProbVis(strHBody, dblT0, blnValid)
                        If Not blnValid Then
                            Exit Sub
                        End If
                        ' If the probability at dusk already reaches 0.08, visibility starts at
                        ' dusk. Otherwise the rising half is searched for the 0.08 crossing.
                        If dblp(0) < 0.08 Then
                            dblp(0) = FindP(strHBody, dblT0, dblT(2), 0.08, blnValid, dblResolution, dblT(0))
                            If Not blnValid Then
                                Exit Sub
                            End If
                        Else
                            dblT(0) = dblT0
                        End If
                        frmProgress.lblMessage.Text = "Calculating " & strHBody & " 40%"
                        frmProgress.Refresh()
                        frmProgress.Activate()
                        ' end of twilight
                        dblp(4) = HBProbVis(strHBody, dblT2, blnValid)
                        If Not blnValid Then
                            Exit Sub
                        End If
                        ' The same 0.08 test is used for the end of visibility, searching the
                        ' falling half.
                        If dblp(4) < 0.08 Then
                            dblp(4) = FindP(strHBody, dblT(2), dblT2, 0.08, blnValid, dblResolution, dblT(4))
                            If Not blnValid Then
                                Exit Sub
                            End If
                        Else
                            dblT(4) = dblT2
                        End If
                        frmProgress.lblMessage.Text = "Calculating " & strHBody & " 60%"
                        frmProgress.Refresh()
                        frmProgress.Activate()
                        ' now calculate corresponding times of dark limits
                        ' start of dark night
                        If dblp(2) < 0.92 Then
                            dblp(1) = dblp(2)
                            dblT(1) = dblT(2)
                            dblp(3) = dblp(2)
                            dblT(3) = dblT(2)
                        Else
                            ' find probability of visibility at start of visible period
                            dblp(1) = HBProbVis(strHBody, dblT0, blnValid)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            If dblp(1) > 0.92 Then
                                dblT(1) = dblT0
                            Else
                                dblp(1) = FindP(strHBody, dblT(0), dblT(2), 0.92, blnValid, dblResolution, dblT(1))
                                If Not blnValid Then
                                    Exit Sub
                                End If
                            End If
                            frmProgress.lblMessage.Text = "Calculating " & strHBody & " 80%"
                            frmProgress.Refresh()
                            frmProgress.Activate()
                            '   end of dark night
                            dblp(3) = HBProbVis(strHBody, dblT2, blnValid)
                            If Not blnValid Then
                                Exit Sub
                            End If
                            ' If the probability is still above 0.92 at dawn, the dark night runs
                            ' to dawn. Otherwise it is searched between dblT(2) and the end of
                            ' visibility.
                            If dblp(3) > 0.92 Then
                                dblT(3) = dblT2
                            Else
                                dblp(3) = FindP(strHBody, dblT(2), dblT(4), 0.92, blnValid, dblResolution, dblT(3))
                                If Not blnValid Then
                                    Exit Sub
                                End If
                            End If
                            frmProgress.lblMessage.Text = "Calculating " & strHBody & " 100%"
                            frmProgress.Refresh()
                            frmProgress.Activate()
                        End If
                        ' Shift the dark-night end and visibility end down so that the planet
                        ' result reads 0 start of visibility, 1 start of dark night, 2 end of dark
                        ' night, 3 end of visibility, leaving 4 and 5 free for dusk and dawn.
                        dblT(2) = dblT(3)
                        dblT(3) = dblT(4)
                    End If
                    '
                    dblT(4) = dblT0
                    ' Slots 4 and 5 end as dusk and dawn, as for the Moon.
                    dblT(5) = dblT2
                    frmProgress.Hide()
                End If
            End If
            '
            ' store result for possible re-use
            udtVisibilitySave(shtHBody).lngFix = lngFix
            udtVisibilitySave(shtHBody).blnTopo = blnTopo
            ' The saved array gets six slots to match the copy loop used on reuse.
            ReDim udtVisibilitySave(shtHBody).dblT(5)
            For shtJ = 0 To 5
                udtVisibilitySave(shtHBody).dblT(shtJ) = dblT(shtJ)
            Next
            udtVisibilitySave(shtHBody).dblQ = dblQ
            udtVisibilitySave(shtHBody).blnEasy = blnEasy
            udtVisibilitySave(shtHBody).blnNotVisible = blnNotVisible
            ' The observer settings are saved because the reuse test compares them.
            udtVisibilitySave(shtHBody).blnOverall = udtObserver.blnOverall
            udtVisibilitySave(shtHBody).dblLevel = udtObserver.dblLevel
            udtVisibilitySave(shtHBody).dblProbVis = dblProbVis
            udtVisibilitySave(shtHBody).blnNew = blnEvening
            udtVisibilitySave(shtHBody).blnPhotometric = blnPhotometric
            udtVisibilitySave(shtHBody).blnNeverRises = blnNeverRises
            udtVisibilitySave(shtHBody).blnNeverSets = blnNeverSets
            ' marked updated only now, so a calculation that stopped early is not reused
            udtVisibilitySave(shtHBody).blnUpdated = True
        End If

        Exit Sub

Err_Handler:  ' Error-handling routine.
        ' Errors raised here with vbObjectError + 1 are shown to the user and return blnValid
        ' False. Any other error is raised again to the caller.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub
End Class

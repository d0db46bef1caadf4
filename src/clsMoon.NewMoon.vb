Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class clsMoon

    'Returns the next new moon (astronomically speaking)
    'after the given date.
    Friend Function NextNewMoon(ByRef dblDate As Double, Optional ByRef blnFindNew As Boolean = True, Optional ByRef blnTelescopic As Boolean = False) As Integer
        ' Returns a day number from frmDate.ToLngDate, not a Double date; callers that pass the
        ' result back in must convert it.
        Dim dblT(5) As Double
        Dim objHBody As New clsHBody
        Dim blnEasy As Boolean
        Dim udtMoon As HBody
        Dim intDate As Integer
        Dim blnEvening As Boolean
        Dim blnNotVisible As Boolean
        Dim dblQ As Double
        Dim dblProbVis As Double
        Dim intBestDate As Integer
        Dim shrDay As Short
        Dim dblMinQ As Double
        Dim blnOverallSave As Boolean
        Dim blnPhotometric, blnTopo As Boolean
        Dim blnValid As Boolean
        Dim blnNeverRises As Boolean
        Dim newMoonDetected As Boolean

        ' The crescent counts as seen once dblQ reaches this limit: 0 by eye, or -0.68 with
        ' a telescope so a lower crescent still counts.
        If blnTelescopic Then
            dblMinQ = -0.68
        Else
            dblMinQ = 0
        End If
        ' Overall mode is forced for the search and restored at the end; any early return added
        ' must restore it too.
        blnOverallSave = udtObserver.blnOverall
        ' Force overall mode to be sure to get same results regardless of area
        ' for which we calculate
        udtObserver.blnOverall = True

        blnTopo = (lngMoonCalcMode = 2)
        blnPhotometric = (lngMoonCalcMode = 0)
        ' Get date number from date
        intDate = frmDate.ToLngDate(dblDate, blnValid)
        blnEvening = objHBody.EveningSight("Moon", intDate, blnValid)
        objHBody.TrueHBody("Moon", dblDate, udtMoon, blnValid)

        If blnEvening Then
            ' Use new visibility functions to get both altitude and
            ' azimuth of the moon
            ' Get actual visibility at the date passed
            ' The visibility function calculates in the day prior
            udtVisibilitySave(1).blnUpdated = False
            ' The saved-visibility flag is cleared before every Visibility call in this function,
            ' since the day passed changes each time.
            objHBody.Visibility("Moon", intDate - 1, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)

            ' The crescent is not yet seen on the day passed, so step forward from that day
            ' (shrDay goes -1 then 0) until it is.
            If dblQ < dblMinQ And blnFindNew Then

                shrDay = -1
                ' if still in first evening visibility this is not our date
                ' check  leter days
                ' use visibility function to get information for the date
                ' passed and following
                Do While dblQ < dblMinQ
                    shrDay = shrDay + 1
                    udtVisibilitySave(1).blnUpdated = False
                    objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                Loop
                intBestDate = intDate + shrDay
            Else


                ' Get the approximate date of the refraction less
                ' crescent; use moon's elongation to do this
                ' The purpose here is just to estimate the number of
                ' time the moon's visibility function needs to be
                ' called to get us in the right area
                shrDay = CShort(((360 - udtMoon.ElongationTopo) / 360) * 28)


                If Not blnFindNew Then
                    ' The backward search starts three days later so it begins on the far side of
                    ' the target and can walk back onto it.
                    shrDay = shrDay + 3
                End If
                udtVisibilitySave(1).blnUpdated = False
                objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                If blnFindNew Then
                    newMoonDetected = blnEvening
                    ' Keep stepping until an evening sighting has been seen at least once and
                    ' dblQ reaches the limit.
                    Do While Not newMoonDetected Or dblQ < dblMinQ
                        shrDay = shrDay + 1
                        udtVisibilitySave(1).blnUpdated = False
                        objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                        If Not newMoonDetected And blnEvening Then
                            newMoonDetected = True
                        End If
                    Loop
                Else

                    newMoonDetected = blnEvening
                    ' Walk back past the evening sightings, then keep going until dblQ
                    ' reaches the limit.
                    Do While newMoonDetected Or dblQ < dblMinQ
                        shrDay = shrDay - 1
                        udtVisibilitySave(1).blnUpdated = False
                        objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                        If newMoonDetected And Not blnEvening Then
                            newMoonDetected = False
                        End If
                    Loop
                End If
                intBestDate = intDate + shrDay
            End If
        Else
            If blnEvening Then
                shrDay = CShort(((360 - udtMoon.ElongationTopo) / 360) * 28)
            Else
                ' Morning case: the estimate uses the elongation itself, e.g. 90 degrees gives 7
                ' days.
                shrDay = CShort(((udtMoon.ElongationTopo) / 360) * 28)
            End If
            If Not blnFindNew Then
                shrDay = shrDay + 3
            End If
            udtVisibilitySave(1).blnUpdated = False
            objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
            ' Get the approximate date of the sunset after / before moon's birth
            ' The purpose here is just to estimate the number of
            ' time the moon's visibility function needs to be
            ' called to get us in the right area
            newMoonDetected = blnEvening
            If blnFindNew Then
                Do While Not newMoonDetected Or dblQ < dblMinQ
                    shrDay = shrDay + 1
                    udtVisibilitySave(1).blnUpdated = False
                    objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                    If Not newMoonDetected And blnEvening Then
                        newMoonDetected = True
                    End If
                Loop
            Else
                Do While newMoonDetected Or dblQ < dblMinQ
                    shrDay = shrDay - 1
                    udtVisibilitySave(1).blnUpdated = False
                    objHBody.Visibility("Moon", intDate + shrDay, blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, blnTopo, blnPhotometric, blnNeverRises, True, False)
                    If newMoonDetected And Not blnEvening Then
                        newMoonDetected = False
                    End If
                Loop
            End If
            intBestDate = intDate + shrDay
        End If
        udtVisibilitySave(1).blnUpdated = False
        ' The caller's overall setting is put back only here.
        udtObserver.blnOverall = blnOverallSave
        NextNewMoon = intBestDate
    End Function

    ''' <summary>
    ''' Debug report. For each Hebrew month it starts at day 4 and walks back a day at a time while
    ''' the evening crescent still meets the criterion.
    ''' </summary>
    Friend Sub DaysAfterRC()

        Dim dblAlt(3) As Double
        Dim enmFlip, flag2, blnRefract As Boolean
        Dim HM(1) As HBody
        Dim i, j, k, n As Short
        Dim objHBody As clsHBody
        Dim objHebrew As clsHebrew

        Dim txt, txt2 As String
        Dim strBestText As String
        Dim blnValid As Boolean
        Dim udtTemp As MyDate
        Dim enuCriterion As CriterionOptions
        Dim dblAMP As Double
        Dim dblTimeDiff As Double
        Dim shr1, shr2 As Short
        Dim dblTime, dblObserver, dblQ, dblConj, dblCRAMP As Double

        objHebrew = New clsHebrew
        objHBody = New clsHBody
        ' This writes over any existing Output.txt.
        FileOpen(2, "Output.txt", OpenMode.Output,
                       OpenAccess.Write)
        udtTemp.enmDateType = DateType.Hebrew
        strBestText = ""
        For j = 1 To 6000
            udtTemp.intYear = j
            For i = 1 To objHebrew.MonthsInHebrewYear(udtTemp.intYear)
                udtTemp.intYear = j
                udtTemp.intMonth = i
                udtTemp.intDateOfMonth = 4
                k = 5
                flag2 = True
                SetCriterion(enuCriterion, blnValid, False)
                Do While flag2
                    k = k - 1
                    ' Moves udtTemp back one day. Day 3 is tested with k = 4, and each earlier day
                    ' lowers k by one.
                    objHebrew.fixed_hebrew(objHebrew.hebrew_fixed(udtTemp, blnValid) - 1,
                     udtTemp, blnValid)
                    ' The criterion is taken at the middle of the fixed day.
                    dblTime = objHebrew.hebrew_fixed(udtTemp, blnValid) + 0.5
                    Me.Criterion(CInt(Int(dblTime)), dblObserver, shr1,
                     shr2, dblTimeDiff, enuCriterion, dblAMP, dblQ, dblConj, blnValid, 0, 0)
                    ' The walk stops on the first day with no evening sighting or a negative q.
                    If Not objHBody.EveningSight(("Moon"),
                    CInt(Int(dblTime)), blnValid) Or dblQ < 0 Then
                        flag2 = False
                    ElseIf dblQ < 1 Then
                        ' Between 0 and 1 the probability is q itself: 0.5 is shown as "P =50%".
                        dblCRAMP = dblQ
                        If dblCRAMP >= 0.01 And dblCRAMP <= 0.99 Then
                            strBestText = "P =" &
                              VB6.Format(100 * dblCRAMP, "##0") & "%"
                        ElseIf dblCRAMP >= 0.001 And
                        dblCRAMP <= 0.999 Then
                            strBestText = "P = " &
                              VB6.Format(100 * dblCRAMP, "##0.0") & "%"
                        ElseIf dblCRAMP > 0.0001 Then
                            strBestText = "P =" &
                              VB6.Format(100 * dblCRAMP, "##0.00") & "%"
                        End If
                    Else
                        strBestText = "P = 100.00"
                    End If
                Loop
                ' k < 0 means the stopping day was at least three days before day 1, e.g. k = -1
                ' means three days before.
                If k < 0 Then
                    PrintLine(2, objHebrew.MonthName(i, j),
                       j, k & " days ", strBestText)
                End If
            Next i
        Next j
        FileClose(2)
    End Sub
    ''' <summary>
    ''' Debug report over 25000 lunations starting at 31 Dec 350 CE Julian. Each pass moves udtDate
    ''' to the new moon it found.
    ''' </summary>
    Public Sub NewMoonTable()
        Dim blnNotVisible As Boolean
        Dim blnEnableTest As Boolean
        Dim blnValid As Boolean
        Dim blnEasy, blnNeverRises As Boolean
        Dim objHBody As New clsHBody
        Dim udtMoon As HBody
        Dim objJDE As clsJDE
        Dim objDMS As clsDMS
        Dim dblT(5) As Double
        Dim intSimple As Integer
        Dim dblTrueJDE, dblMeanJDE As Double
        Dim dblJ0, dblToday As Double
        Dim dblNew As Double
        Dim intN As Integer
        Dim intTrueJDE As Integer
        Dim strTab As String
        Dim intMonth, intYear As Integer
        Dim dblQ, dblProbVis As Double

        objJDE = New clsJDE
        objDMS = New clsDMS
        blnEnableTest = False


        ' This subroutine is written for debugging purpose only; do not generally
        ' enable it to run; it can lock up your computer for several hours!
        ' You can test that the new moon times are correct from other ephemeris
        ' and also test that the New Moon Table details are worng, if users tell
        ' you name the Hebrew month/date from New Moon is wrong.

        udtDate.intDateOfMonth = 31
        udtDate.intMonth = 12
        udtDate.intYear = 350
        udtDate.blnCE = True
        udtDate.enmDateType = DateType.julian
        strTab = ""
        For intMonth = 1 To 25000

            dblDate = frmDate.EvaluateDate(udtDate, blnValid) + 1
            dblToday = dblDate
            dblJ0 = objHBody.ToJ2000(dblDate + dblTime, blnValid)
            objHBody.TrueHBody("Moon", dblDate + dblTime, udtMoon, blnValid)

            If udtMoon.EclElong > -40 Then
                ' 0.082029411 is 29.530588861 / 360, days per degree of elongation; 180 degrees
                ' left gives about 14.77 days.
                dblNew = FindPhase(dblDate + dblTime + (360 - udtMoon.EclElong) * 0.082029411, 0,
                 False, blnValid)
            Else
                dblNew = FindPhase(dblDate + dblTime, 0, False, blnValid)
            End If

            ' Whole mean lunations since JDE 2451545, counted with a 29.530588861-day month.
            intSimple = Int(1 + (objJDE.fixed_jde(dblDate + dblTime, blnValid) - 2451545) / 29.530588861)
            dblTrueJDE = objJDE.jde_fixed(2451550.09766 + 29.530588861 * intSimple + dblJ0 * dblJ0 *
                (0.0001474490321078704 - dblJ0 * (1.5E-07 - dblJ0 * 7.3E-10)),
                blnValid)
            ' Moves the lunation index when the mean estimate lies half a month or more from the
            ' FindPhase result.
            intN = Int((dblTrueJDE - dblNew) / 29.530588861 + 0.5)
            If intN <> 0 Then
                dblTrueJDE = objJDE.jde_fixed(2451550.09766 + 29.530588861 * (intSimple - intN) +
                    dblJ0 * dblJ0 * (0.0001474490321078704 -
                    dblJ0 * (1.5E-07 - dblJ0 * 7.3E-10)), blnValid)
            End If
            ' 29.5305941358025 days is the Hebrew calendar's mean month. intTrueJDE counts these
            ' months, and dblMeanJDE is the first mean conjunction after dblTrueJDE.
            intTrueJDE = 1 + Int((dblTrueJDE + 1373427.13166852) / 29.5305941358025)
            dblMeanJDE = intTrueJDE * 29.5305941358025 - 1373427.13166852
            ' blnEnableTest is False, so this runs the backward search in NextNewMoon.
            dblDate = NextNewMoon(dblNew - 4, blnEnableTest, False)
            If intMonth = 1 Then
                ' On the first pass there is no earlier result, so the previous new moon is found
                ' directly.
                dblToday = NextNewMoon(dblNew - 32, blnEnableTest, False) + 1
            End If
            ' Days since the previous result, e.g. 1030 after 1000 gives 30.
            dblToday = dblDate - dblToday + 1
            ' udtDate becomes the date found, which drives the next pass.
            frmDate.ToDate(CInt(dblDate), udtDate.enmDateType, udtDate, blnValid)
            objHBody.Visibility("Moon", Int(dblDate), blnEnableTest, dblQ, dblT, blnEasy,
                              blnNotVisible, dblProbVis, blnValid, False, False, blnNeverRises, True, False)

            If udtDate.intMonth = 1 And udtDate.intYear Mod 100 = 0 Then
                strTab = strTab & strTexts(1172 + intLanguage) & " " & udtDate.intYear & vbCrLf
            End If

            If (blnEnableTest And (dblMeanJDE > Int(dblDate) + 0.40212777778 Or
                     dblTrueJDE > Int(dblDate) + 0.40212777778)) Or
                    (Not blnEnableTest And (dblMeanJDE < Int(dblDate) + 0.40212777778 Or
                    dblTrueJDE < Int(dblDate) + 0.40212777778)) Then

                strTab = strTab & frmDate.WriteDate(udtDate, blnValid, False, False, True, False) & ", " & strTexts(1174 + intLanguage) &
                    VB6.Format(dblProbVis * 100, "##.00") & "%, " & dblToday & vbCrLf
                ' The fractional day times 24 gives the hour, e.g. 0.5 gives 12.
                strTab = strTab & strTexts(1176 + intLanguage) &
                     (dblMeanJDE + 0.09787222222 - Int(dblMeanJDE +
                     0.09787222222)) * 24 & vbCrLf
                strTab = strTab & strTexts(1178 + intLanguage) &
                    (dblTrueJDE + 0.09787222222 - Int(dblTrueJDE + 0.09787222222)) * 24 & vbCrLf
                strTab = strTab & vbCrLf
            End If

        Next
        ' The whole report is held in strTab and written once, replacing output.txt.
        My.Computer.FileSystem.WriteAllText("output.txt", strTab, False, System.Text.Encoding.UTF8)
    End Sub
End Class

' Builds readable text reporting up to three successive rise or set events of a named body,
' starting from the day derived from dblDate + dblTime. Rise and HBSet follow the same path. Each
' calls RiseSet, then uses the blnNeverSets and blnNeverRises flags to pick wording from strTexts
' at an offset of intLanguage. Each event time then passes through CorrectTime, frmMain.ToDateTime
' and frmDate.WriteDateTime. Both functions read class state (dblDate, dblTime, lngPrecision,
' intLanguage, udtDate, udtTime, udtLocation) and report failure through blnValid, returning
' whatever text was built so far.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsHBody
    'Need strHBody; Return result, Valid
    Friend Function Rise(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        ' Runtime errors jump to the handler at Err, which decides whether the caller sees a
        ' message with blnValid False or the error is raised again.
        On Error GoTo Err
        blnValid = True
        ' dblDayPhase becomes RiseSet's last argument; it is -90 for the name "Sun" here (90 in
        ' HBSet) and 0 for every other body name.
        Dim dblDayPhase As Double
        If strHBody = "Sun" _
        Then dblDayPhase = -90 _
        Else dblDayPhase = 0

        Dim lngDate As Integer
        ' Clearing the result before the date conversion means an invalid date returns an empty
        ' string.
        Rise = ""
        Dim strZone As String = ""
        ' The day searched comes from the combined date and time fields of the class; a failure
        ' here leaves the text empty.
        lngDate = frmDate.ToLngDate(dblDate + dblTime, blnValid)
        If Not blnValid Then Exit Function

        Dim dblRiseSetTime As Double
        Dim blnNeverSets As Boolean
        Dim blnNeverRises As Boolean
        ' dblRiseSetTime receives the event time, and blnNeverSets or blnNeverRises tells which
        ' event it is. When neither flag is set, the third wording is used and dblRiseSetTime is
        ' still formatted.
        RiseSet(strHBody, lngDate, False, dblRiseSetTime, False, blnNeverRises, blnNeverSets, blnValid, 0, False, dblDayPhase)
        If Not blnValid Then Exit Function

        ' Each wording uses strTexts indices two apart, offset by intLanguage, so intLanguage 0
        ' picks 752, 754, 756 and intLanguage 1 picks 753, 755, 757; TranslateHBody is told
        ' whether intLanguage is above zero.
        If blnNeverSets _
        Then Rise = strTexts(752 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(754 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
        Else If blnNeverRises _
        Then Rise = strTexts(758 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(760 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
        Else Rise = strTexts(764 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(766 + intLanguage)

        Dim dteResult As MyDate
        Dim tmeResult As Mytime

        frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
        If Not blnValid Then Exit Function

        Rise = Rise + frmDate.WriteDateTime(dteResult, tmeResult, strZone, CShort(lngPrecision), False, False)
        ' Further events are searched only while blnNeverSets is False, so the text ends at the
        ' first "no set" report, after at most three events.
        If Not blnNeverSets Then
            ' Unlike the first call, this one passes True as the fifth argument while
            ' dblRiseSetTime still holds the previous event's time.
            RiseSet(strHBody, lngDate, False, dblRiseSetTime, True, blnNeverRises, blnNeverSets, blnValid, 0, False, dblDayPhase)
            If Not blnValid Then Exit Function

            If blnNeverSets _
            Then Rise = Rise + vbCrLf + strTexts(768 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(770 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
            Else If blnNeverRises _
            Then Rise = Rise + vbCrLf + strTexts(772 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(774 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
            Else Rise = Rise + vbCrLf + strTexts(776 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(774 + intLanguage)

            ' Any failed conversion exits with the text built so far and blnValid False, so
            ' callers must check the flag rather than the text.
            frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision - 1), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
            If Not blnValid Then Exit Function

            Rise = Rise + frmDate.WriteDateTime(dteResult, tmeResult, strZone, lngPrecision - 1, False, False)
            If Not blnNeverSets Then
                ' The third search differs from the second only in passing True as the tenth
                ' argument.
                RiseSet(strHBody, lngDate, False, dblRiseSetTime, True, blnNeverRises, blnNeverSets, blnValid, 0, True, dblDayPhase)
                If Not blnValid Then Exit Function

                If blnNeverSets _
                Then Rise = Rise + vbCrLf + strTexts(780 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(782 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
                Else If blnNeverRises _
                Then Rise = Rise + vbCrLf + strTexts(784 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(786 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
                Else Rise = Rise + vbCrLf + strTexts(788 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(786 + intLanguage)

                frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision - 1), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
                If Not blnValid Then Exit Function

                Rise = Rise + frmDate.WriteDateTime(dteResult, tmeResult, strZone, lngPrecision - 1, False, False)
            End If
        End If
        Exit Function
Err:
        ' Only error number vbObjectError + 1 is shown in a message box and turned into blnValid
        ' False; any other error is printed to the debug output and raised again for the caller.
        If Err.Number = vbObjectError + 1 _
        Then MsgBox("Error in " & Err.Source & ", " & Err.Description) : blnValid = False _
        Else Debug.Print(VB6.TabLayout(Err.Number, Err.Description)) : Err.Raise(Err.Number)
    End Function

    'Need strHBody; Return result, Valid
    Friend Function HBSet(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        ' HBSet mirrors Rise call for call, but passes True as RiseSet's third argument, uses +90
        ' as the Sun's phase and builds its plain-event wording from other strTexts entries
        ' (792/794 first, then 796 with 778 or 790).
        On Error GoTo Err
        blnValid = True
        Dim dblDayPhase As Double
        If strHBody = "Sun" _
        Then dblDayPhase = 90 _
        Else dblDayPhase = 0

        Dim lngDate As Integer
        Dim strZone As String = ""
        blnValid = True
        ' Here the result is cleared after the conversion but before the validity check, so an
        ' invalid date still returns an empty string.
        lngDate = frmDate.ToLngDate(dblDate + dblTime, blnValid)
        HBSet = ""
        If Not blnValid Then Exit Function

        Dim dblRiseSetTime As Double
        Dim blnNeverSets As Boolean
        Dim blnNeverRises As Boolean
        ' This call differs from the one in Rise only in the third argument, True here and False
        ' there, and in the sign of dblDayPhase.
        RiseSet(strHBody, lngDate, True, dblRiseSetTime, False, blnNeverRises, blnNeverSets, blnValid, 0, False, dblDayPhase)
        If Not blnValid Then Exit Function

        If blnNeverSets _
        Then HBSet = strTexts(752 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(754 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
        Else If blnNeverRises _
        Then HBSet = strTexts(758 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(760 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
        Else HBSet = strTexts(792 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(794 + intLanguage)

        Dim dteResult As MyDate
        Dim tmeResult As Mytime

        frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
        If Not blnValid Then Exit Function

        HBSet = HBSet + frmDate.WriteDateTime(dteResult, tmeResult, strZone, CShort(lngPrecision), False, False)
        If Not blnValid Then Exit Function

        If Not blnNeverSets Then
            RiseSet(strHBody, lngDate, True, dblRiseSetTime, True, blnNeverRises, blnNeverSets, blnValid, 0, False, dblDayPhase)
            If Not blnValid Then Exit Function

            If blnNeverSets _
            Then HBSet = HBSet + vbCrLf + strTexts(768 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(770 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
            Else If blnNeverRises _
            Then HBSet = HBSet + vbCrLf + strTexts(772 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(774 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
            Else HBSet = HBSet + vbCrLf + strTexts(796 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(778 + intLanguage)

            frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision - 1), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
            If Not blnValid Then Exit Function

            HBSet = HBSet + frmDate.WriteDateTime(dteResult, tmeResult, strZone, lngPrecision - 1, False, False)
            ' The third event is searched only when the second was not a never-sets report and
            ' udtLocation.dblHeight is zero or greater; a negative height ends the text after two
            ' events.
            If Not blnNeverSets And udtLocation.dblHeight >= 0 Then
                RiseSet(strHBody, lngDate, True, dblRiseSetTime, True, blnNeverRises, blnNeverSets, blnValid, 0, True, dblDayPhase)
                If Not blnValid Then Exit Function

                If blnNeverSets _
                Then HBSet = HBSet + vbCrLf + strTexts(780 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(782 + intLanguage) + vbCrLf + strTexts(756 + intLanguage) _
                Else If blnNeverRises _
                Then HBSet = HBSet + vbCrLf + strTexts(784 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(786 + intLanguage) + vbCrLf + strTexts(762 + intLanguage) _
                Else HBSet = HBSet + vbCrLf + strTexts(796 + intLanguage) + frmMain.TranslateHBody(strHBody, True, intLanguage > 0, False) + strTexts(790 + intLanguage)

                frmMain.ToDateTime(CorrectTime(dblRiseSetTime, lngPrecision - 1), dteResult, udtDate.enmDateType, tmeResult, udtTime.enmTimeType, blnValid)
                If Not blnValid Then Exit Function

                HBSet = HBSet + frmDate.WriteDateTime(dteResult, tmeResult, strZone, lngPrecision - 1, False, False)
            End If
        End If
        Exit Function
Err:
        ' Same handling as in Rise: only vbObjectError + 1 becomes a message and blnValid False,
        ' everything else is raised again.
        If Err.Number = vbObjectError + 1 _
        Then MsgBox("Error in " & Err.Source & ", " & Err.Description) : blnValid = False _
        Else Debug.Print(VB6.TabLayout(Err.Number, Err.Description)) : Err.Raise(Err.Number)
    End Function

End Class

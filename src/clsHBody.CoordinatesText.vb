' Three functions build multi-line text for one body at the instant dblDate + dblTime: ecliptic,
' equatorial and horizon coordinates. Each one passes the body name through frmMain.TranslateHBody
' to TrueHBody, which fills an HBody structure. Each angle from that structure goes through
' clsDMS.ToDMS into degree (or hour), minute and second parts, and the parts are joined to labels
' taken from strTexts at a base index plus intLanguage. blnValid is set True on entry and checked
' after the calls that take it. When it is False the function returns the text built up to that
' point. Topocentric lines are added only when DistanceGeo is below 1.0E10.
#Region "  Option Statements, Imports"

Option Strict On
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

#End Region

Partial Friend Class clsHBody

#Region "CoordinatesText"

    ''' <summary>
    ''' Builds the ecliptic block: longitude and latitude, then elongation unless the body is the
    ''' Sun, then topocentric copies of these lines. It ends with the Moon's illuminated share and
    ''' the phase. strHBody is compared with the literals "Sun" and "Moon", so it is the
    ''' untranslated name. TranslateHBody with all flags True gives the heading text.
    ''' </summary>
    Friend Function EclipticCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        Dim objDMS As DMS
        Dim udt As HBody
        Dim clsDMS As New clsDMS
        On Error GoTo ErrHand
        blnValid = True
        ' Starting empty means an early exit after a failed TrueHBody returns "".
        EclipticCoordinates = ""
        'Get coordinates
        With Me
            ' The date and the time of day are added into one value, and every figure printed
            ' below is read from udt.
            Call .TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblDate + dblTime, udt, blnValid)
        End With
        If Not blnValid Then Exit Function
        'Ecliptic longitude
        With clsDMS
            ' ToDMS leaves unsigned whole degrees and minutes plus seconds, with the sign kept
            ' apart in blnSign. The longitude is printed without that sign.
            Call .ToDMS(udt.EclLong, objDMS, True)
            EclipticCoordinates = _
            frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(712 + intLanguage) & vbCrLf & _
            strTexts(714 + intLanguage) & " " & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        End With
        'Ecliptic latitude
        With clsDMS
            Call .ToDMS(udt.EclDecl, objDMS, True)
            EclipticCoordinates = EclipticCoordinates & strTexts(716 + intLanguage) & " "
            ' blnSign False marks a negative angle, and the digits carry no sign, so "-" goes in
            ' front by hand. For example, -12.5 prints as -12°30' followed by the seconds.
            If Not objDMS.blnSign Then EclipticCoordinates = EclipticCoordinates & "-"
            EclipticCoordinates = EclipticCoordinates & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
        End With
        ' The Sun gets no elongation line.
        If Not strHBody = "Sun" Then
            EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(718 + intLanguage) & " " & _
            strAngle(udt.EclElong, blnValid, CShort(lngPrecision))
        End If
        'Topocentric position [II]
        If udt.DistanceGeo < 1.0E10 Then
            With clsDMS
                .ToDMS(udt.EclLongTopo, objDMS, True)
                EclipticCoordinates = EclipticCoordinates & vbCrLf & _
                frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(720 + intLanguage) & _
                vbCrLf & _
                strTexts(714 + intLanguage) & " " & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
                ' blnValid can only have changed since the last check through the strAngle call
                ' for the elongation, so this stops before the topocentric latitude if that call
                ' failed.
                If Not blnValid Then Exit Function
                .ToDMS(udt.EclDeclTopo, objDMS, True)
                EclipticCoordinates = EclipticCoordinates & strTexts(716 + intLanguage) & " "
                If Not objDMS.blnSign Then EclipticCoordinates = EclipticCoordinates & "-"
                EclipticCoordinates = EclipticCoordinates & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
            End With
            If Not strHBody = "Sun" Then
                EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(722 + intLanguage) & " " & _
                strAngle(udt.EclElongTopo, blnValid, CShort(lngPrecision))
                If Not blnValid Then Exit Function
            End If
        End If
        If strHBody = "Moon" Then
            ' Percentage = (1 - cosD(ElongationGeo)) * 50, shown with two more decimals than
            ' lngPrecision. cosD = 0 gives 50 and cosD = -1 gives 100. The elongation angle
            ' follows in brackets.
            EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(724 + intLanguage) & " " & _
            VB6.Format((1.0# - cosD(udt.ElongationGeo)) * 50.0#, strFormat(lngPrecision + 2)) & _
            "% (" & strAngle(udt.ElongationGeo, blnValid, CShort(lngPrecision)) & ")"
        End If
        If Not blnValid Then Exit Function
        ' Phase is printed as a percentage, and the bracketed angle is acosD(1 - 2·Phase), the
        ' reverse of the relation above. Phase 0.5 gives the angle whose cosine is 0, and Phase 1
        ' gives the angle whose cosine is -1.
        EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(726 + intLanguage) & " " & _
        VB6.Format(udt.Phase * 100.0#, strFormat(lngPrecision + 2)) & _
        "% (" & strAngle(acosD(1.0# - 2.0# * udt.Phase), blnValid, CShort(lngPrecision)) & ")"
        If Not blnValid Then Exit Function
        Exit Function
ErrHand:
        ' Error vbObjectError + 1 is reported in a message box and turned into blnValid = False,
        ' and the function returns whatever text was built. Any other error is printed to the
        ' debug output and raised again with only its number passed on.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Builds the equatorial block: right ascension in hours and again in degrees, then
    ''' declination. This is done geocentric first, then topocentric when the distance test passes.
    ''' Unlike the ecliptic text, it has no Sun or Moon special cases.
    ''' </summary>
    Friend Function EquatorialCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        Dim objDMS As DMS
        Dim udt As HBody
        Dim clsDMS As New clsDMS
        On Error GoTo ErrHand
        blnValid = True
        EquatorialCoordinates = ""
        'Get coordinates
        With Me
            Call .TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblDate + dblTime, udt, blnValid)
        End With
        If Not blnValid Then Exit Function
        'Right ascension (geocentric)
        With clsDMS
            ' Dividing by 15 turns degrees into hours (360° → 24h), so ToDMS gives hours, minutes
            ' and seconds of time. For example, RAGeo 37.5 becomes 2.5, which prints as 2h 30m.
            ' The unit marks come from strTexts 1140/1142/1144, and the seconds get one more
            ' decimal than the arc values.
            Call .ToDMS(udt.RAGeo / 15.0#, objDMS, True)
            EquatorialCoordinates = _
            frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(728 + intLanguage) & vbCrLf & _
             strTexts(730 + intLanguage) & " " & _
            CStr(objDMS.intDegreesHours) & strTexts(1140 + intLanguage) & _
            CStr(objDMS.intMinutes) & strTexts(1142 + intLanguage) & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision + 1)) & strTexts(1144 + intLanguage) & vbCrLf
        End With
        'Declination (geocentric)
        With clsDMS
            ' The same right ascension is converted again without the division and printed in
            ' degrees. It goes on an "=" line padded with spaces to line up under the hours line.
            ' Declination comes only after it.
            Call .ToDMS(udt.RAGeo, objDMS, True)
            EquatorialCoordinates = EquatorialCoordinates & _
            "              = " & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
            Call .ToDMS(udt.DeclGeo, objDMS, True)
            EquatorialCoordinates = EquatorialCoordinates & strTexts(716 + intLanguage) & " "
            ' The same sign rule as the ecliptic latitude: "-" is added when blnSign is False.
            If Not objDMS.blnSign Then EquatorialCoordinates = EquatorialCoordinates & "-"
            EquatorialCoordinates = EquatorialCoordinates & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        End With
        ' The same 1.0E10 distance limit decides whether the topocentric lines appear.
        If udt.DistanceGeo < 1.0E10 Then
            'Right ascension (topocentric)
            With clsDMS
                Call .ToDMS(udt.RATopo / 15.0#, objDMS, True)
                EquatorialCoordinates = EquatorialCoordinates & _
                frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(732 + intLanguage) & vbCrLf & _
                 strTexts(730 + intLanguage) & " " & _
                CStr(objDMS.intDegreesHours) & strTexts(1140 + intLanguage) & _
                CStr(objDMS.intMinutes) & strTexts(1142 + intLanguage) & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision + 1)) & strTexts(1144 + intLanguage) & vbCrLf
            End With
            'Declination (topocentric)
            With clsDMS
                ' The topocentric right ascension repeated in degrees, mirroring the geocentric
                ' pair above.
                Call .ToDMS(udt.RATopo, objDMS, True)
                EquatorialCoordinates = EquatorialCoordinates & _
                "              = " & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
                Call .ToDMS(udt.DeclTopo, objDMS, True)
                EquatorialCoordinates = EquatorialCoordinates & strTexts(716 + intLanguage) & " "
                If Not objDMS.blnSign Then EquatorialCoordinates = EquatorialCoordinates & "-"
                EquatorialCoordinates = EquatorialCoordinates & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
            End With
        End If
        Exit Function
ErrHand:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Builds the horizon block: azimuth and altitude on one line, geocentric and then topocentric,
    ''' followed by the refracted altitude. For the Moon it also adds bright-limb azimuth, altitude
    ''' and clock-face times. If refraction is not valid, a message line takes the place of all the
    ''' refraction and limb output.
    ''' </summary>
    Friend Function HorizonCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        Dim objDMS As DMS
        Dim udt As HBody
        Dim clsDMS As New clsDMS
        ' Used only in the Moon's bright-limb branch.
        Dim objMoon As clsMoon = New clsMoon
        On Error GoTo ErrHand
        blnValid = True
        HorizonCoordinates = ""
        'Get coordinates
        With Me
            Call .TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblDate + dblTime, udt, blnValid)
        End With
        If Not blnValid Then Exit Function
        'Geocentric azimuth
        With clsDMS
            ' The azimuth is printed without a sign. The altitude follows on the same line after
            ' the strTexts(738) label.
            Call .ToDMS(udt.AzGeo, objDMS, True)
            HorizonCoordinates = _
            frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(734 + intLanguage) & vbCrLf & _
             strTexts(736 + intLanguage) & " " & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
        End With
        'Geocentric altitude [apparent]
        With clsDMS
            Call .ToDMS(udt.AltGeo, objDMS, True)
            HorizonCoordinates = HorizonCoordinates & " " & strTexts(738 + intLanguage) & " "
            If Not objDMS.blnSign Then HorizonCoordinates = HorizonCoordinates & "-"
            HorizonCoordinates = HorizonCoordinates & _
            CStr(objDMS.intDegreesHours) & "°" & _
            CStr(objDMS.intMinutes) & "'" & _
            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        End With
        ' The same distance limit as in the other two functions gates the topocentric azimuth and
        ' altitude.
        If udt.DistanceGeo < 1.0E10 Then
            'Topocentric azimuth
            With clsDMS
                Call .ToDMS(udt.AzTopo, objDMS, True)
                HorizonCoordinates = HorizonCoordinates & _
                frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(740 + intLanguage) & vbCrLf & _
                 strTexts(736 + intLanguage) & " " & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
            End With
            'Topocentric altitude [apparent]
            With clsDMS
                Call .ToDMS(udt.AltTopo, objDMS, True)
                HorizonCoordinates = HorizonCoordinates & " " & strTexts(738 + intLanguage) & " "
                If Not objDMS.blnSign Then HorizonCoordinates = HorizonCoordinates & "-"
                HorizonCoordinates = HorizonCoordinates & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'" & _
                VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
            End With
        End If
        ' RefrValid chooses between the refracted-altitude output (and possibly the bright limb)
        ' and the notice in the Else branch.
        If udt.RefrValid Then
            With clsDMS
                Call .ToDMS(udt.AltRefr, objDMS, True)
                ' The strTexts(742) heading goes on its own line, then the body name reuses the
                ' topocentric label 740 before the value.
                HorizonCoordinates = HorizonCoordinates & _
                strTexts(742 + intLanguage) & vbCrLf & _
                frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(740 + intLanguage) & " "
                If Not objDMS.blnSign Then HorizonCoordinates = HorizonCoordinates & "-"
                HorizonCoordinates = HorizonCoordinates & _
                CStr(objDMS.intDegreesHours) & "°" & _
                CStr(objDMS.intMinutes) & "'"
                ' At 1° or more the seconds use the full lngPrecision. Below 1° they get one
                ' decimal fewer, and with lngPrecision 0 the seconds are left out, so only degrees
                ' and minutes show. The test is on the signed AltRefr, so negative altitudes also
                ' take the lower-precision path.
                If udt.AltRefr >= 1.0# Then
                    HorizonCoordinates = HorizonCoordinates & _
                    VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
                Else
                    If lngPrecision > 0 Then
                        HorizonCoordinates = HorizonCoordinates & _
                        VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision - 1)) & """"
                    End If
                End If
            End With
            'Bright limb
            If strHBody = "Moon" Then
                Dim dblLimbAlt As Double, dblLimbAngle As Double
                Dim dblLimbAz As Double
                Dim dblSubtend As Double, dblT0 As Double, dblT1 As Double
                ' objMoon is a new clsMoon for each call. BrightLimb fills dblLimbAngle, dblSubtend,
                ' dblLimbAlt and dblLimbAz, and if it clears blnValid the text stops here.
                Call objMoon.BrightLimb(dblDate + dblTime, dblLimbAngle, dblSubtend, dblLimbAlt, dblLimbAz, blnValid, True)
                If Not blnValid Then Exit Function
                With clsDMS
                    ' The limb azimuth uses the label from strTexts(736), while the altitude label
                    ' is the literal "Altitude ".
                    Call .ToDMS(dblLimbAz, objDMS, True)
                    HorizonCoordinates = HorizonCoordinates & vbCrLf & _
                    strTexts(744 + intLanguage) & vbCrLf & _
                    strTexts(736 + intLanguage) & " " & _
                    CStr(objDMS.intDegreesHours) & "°" & _
                    CStr(objDMS.intMinutes) & "'" & _
                    VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """" & _
                    vbCrLf & _
                    "Altitude "
                    Call .ToDMS(dblLimbAlt, objDMS, True)
                    If Not objDMS.blnSign Then HorizonCoordinates = HorizonCoordinates & "-"
                    HorizonCoordinates = HorizonCoordinates & _
                    CStr(objDMS.intDegreesHours) & "°" & _
                    CStr(objDMS.intMinutes) & "'"
                    ' The same precision rule as the refracted altitude above, applied to dblLimbAlt.
                    If dblLimbAlt >= 1.0# Then
                        HorizonCoordinates = HorizonCoordinates & _
                        VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision)) & """"
                    Else
                        If lngPrecision > 0 Then
                            HorizonCoordinates = HorizonCoordinates & _
                            VB6.Format(objDMS.dblSeconds, strFormat(lngPrecision - 1)) & """"
                        End If
                    End If
                End With
                ' Bright-limb times on a clock face, 30° per hour, counted back from 6 o'clock.
                ' The limb spans dblLimbAngle ± dblSubtend/2. With dblLimbAngle 90 and dblSubtend 60 this
                ' gives 6 - 120/30 = 2 and 6 - 60/30 = 4, printed as "2:00 to 4:00". Minutes are rounded
                ' to the nearest whole minute and wrapped with Mod 60.
                dblT0 = 6.0# - ((dblLimbAngle + dblSubtend / 2.0#) / 30.0#)
                dblT1 = 6.0# - ((dblLimbAngle - dblSubtend / 2.0#) / 30.0#)
                ' strTexts 746 and 748 wrap the two times. The hour is VB.Int of the value, and
                ' the minutes come from the rounded total minutes, taken Mod 60.
                HorizonCoordinates = HorizonCoordinates & vbCrLf & _
                strTexts(746 + intLanguage) & VB.Int(dblT0) & ":" & _
                VB6.Format((VB.Int(dblT0 * 60.0# + 0.5#)) Mod 60.0#, "00") & " to " & _
                VB.Int(dblT1) & ":" & _
                VB6.Format((VB.Int(dblT1 * 60.0# + 0.5#)) Mod 60.0#, "00") & _
                strTexts(748 + intLanguage) & " "
                ' The Moon path ends here. For other bodies with valid refraction, execution
                ' reaches the plain exit below.
                Exit Function
            End If
        Else
            ' With no valid refraction, a notice made of strTexts 676, the translated body name
            ' and strTexts 750 is added in place of all refraction and limb output.
            HorizonCoordinates = HorizonCoordinates & strTexts(676 + intLanguage) & " " & frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(750 + intLanguage) & " "
            Exit Function
        End If
        Exit Function
ErrHand:
        ' The same handling as the other two functions: error vbObjectError + 1 becomes blnValid =
        ' False with the partial text returned, and other errors are printed and raised again by
        ' number.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

#End Region

End Class

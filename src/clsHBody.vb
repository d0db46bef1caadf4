' Builds a multi-line text for a heavenly body giving its distance, elongation and apparent
' radius, plus topocentric values and phase for nearer bodies. DistSize gets positions from
' TrueHBody for the shared dblDate plus dblTime and turns angles into degrees, minutes and seconds
' with clsDMS. Labels come from strTexts at base indices offset by intLanguage, and numbers use
' strFormat levels derived from lngPrecision.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsHBody


    'Constants

    Private Const AU As Integer = 149597870
    ''' <summary>
    ''' Far bodies show their geocentric distance divided by this, giving parsecs.
    ''' </summary>
    Private Const PARSEC As Double = 30856775670286.6#
    Private Const PI As Double = 3.1415926535897931
    Private Const TPI As Double = 2 * PI
    Private Const NATTOMAG As Double = 0.9210340371976

    'Strings

    Friend Function DistSize(ByRef strHBody As String, ByRef blnValid As Boolean) As String

        Dim objDMS As clsDMS
        objDMS = New clsDMS

        Dim degrees As DMS
        Dim body As HBody

        On Error GoTo Err

        ' TrueHBody may clear blnValid, and then the empty string is returned.
        blnValid = True
        DistSize = ""

        Call TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblDate + dblTime, body, blnValid)

        If Not blnValid Then
            Exit Function
        End If

        ' The test uses the topocentric distance, but the far branch shows only geocentric
        ' distance and elongation.
        If body.DistanceTopo > 10000000000.0# Then
            ' With intLanguage 0 the body name precedes the label; otherwise the label comes
            ' first.
            If intLanguage = 0 Then
                DistSize = frmMain.TranslateHBody(strHBody, True, True, True) & strTexts(678 + intLanguage)
            Else
                DistSize = strTexts(678 + intLanguage) & " " & frmMain.TranslateHBody(strHBody, True, True, True)
            End If
            DistSize = DistSize & vbCrLf & strTexts(680 + intLanguage) & " " & VB6.Format(body.DistanceGeo / PARSEC, strFormat(lngPrecision + 1)) & " " & strTexts(682 + intLanguage) & vbCrLf

            Call objDMS.ToDMS(body.ElongationGeo, degrees, True)

            DistSize = (DistSize & strTexts(684 + intLanguage)) & " " & CStr(degrees.intDegreesHours) & "°" & CStr(degrees.intMinutes) & "'" & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        Else
            If intLanguage = 0 Then
                DistSize = (DistSize & frmMain.TranslateHBody(strHBody, True, True, True)) & strTexts(678 + intLanguage)
            Else
                DistSize = strTexts(678 + intLanguage) & " " & frmMain.TranslateHBody(strHBody, True, True, True)
            End If
            DistSize = DistSize & vbCrLf & strTexts(680 + intLanguage) & " " & VB6.Format(body.DistanceGeo, strFormat(lngPrecision + 1)) & " " & strTexts(686 + intLanguage) & vbCrLf

            Call objDMS.ToDMS(body.ElongationGeo, degrees, True)

            DistSize = (DistSize & strTexts(688 + intLanguage)) & " " & CStr(degrees.intDegreesHours) & "°" & CStr(degrees.intMinutes) & "'" & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf

            ' Topocentric distance uses half the precision level, rounded by CInt.
            DistSize = DistSize & strTexts(690 + intLanguage) & " " & VB6.Format(body.DistanceTopo, strFormat(CInt(lngPrecision / 2))) & " " & strTexts(686 + intLanguage) & vbCrLf

            Call objDMS.ToDMS(body.ElongationTopo, degrees, True)

            DistSize = DistSize & strTexts(692 + intLanguage) & " " & CStr(degrees.intDegreesHours) & "°" & CStr(degrees.intMinutes) & "'" & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision)) & """"

            ' Phase angle from the illuminated fraction: Phase 1 gives 0°, 0.5 gives 90°, 0 gives
            ' 180°.
            Call objDMS.ToDMS(acosD((body.Phase - 0.5) * 2), degrees, True)

            DistSize = DistSize & vbCrLf & strTexts(694 + intLanguage) & " " & VB6.Format(body.Phase * 100, strFormat(lngPrecision + 2)) & "% " & strTexts(696 + intLanguage) & " " & CStr(degrees.intDegreesHours) & "°" & CStr(degrees.intMinutes) & "'" & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        End If

        ' Radius is an angle in degrees; below 0.01 it goes straight to arc seconds without ToDMS,
        ' so 0.005 gives 18 seconds.
        If body.Radius < 0.01 Then
            degrees.blnSign = True
            degrees.intDegreesHours = 0
            degrees.intMinutes = 0
            degrees.dblSeconds = body.Radius * 3600
        Else
            Call objDMS.ToDMS(body.Radius, degrees, True)
        End If

        If degrees.intMinutes > 0 Then
            DistSize = DistSize & strTexts(698 + intLanguage) & " " & CStr(degrees.intMinutes) & "'" & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision)) & """"
        Else
            ' With seconds only, smaller values get more decimals: lngPrecision 3 and 0.05 seconds
            ' give Int(Log10) = -2, so format level 7.
            DistSize = DistSize & strTexts(798 + intLanguage) & " " & VB6.Format(degrees.dblSeconds, strFormat(lngPrecision - Int(Log10(degrees.dblSeconds)) + 2)) & """"
        End If

        Exit Function

Err:

        ' Error vbObjectError + 1 is shown to the user and marks the result invalid; any other
        ' error is printed and raised again.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

End Class

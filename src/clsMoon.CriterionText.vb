' Builds the explanatory text for the class's current visibility criterion and holds the preset
' values for each criterion type. SetCriterion fills a CriterionOptions record from the type taken
' from the class's udtCriterion, unless the caller overrides it. CriterionText calls SetCriterion,
' passes the record to Criterion for the numeric results, and turns those results into localized
' lines taken from strTexts at offsets added to intLanguage. Types 3, 4 and 5 get an extra q
' value, and type 7 gets a percentage and a distance. IsUp and strAngleHalfDeg are small
' standalone helpers.
Imports Microsoft.VisualBasic.Compatibility

Partial Class clsMoon

    ''' <summary>
    ''' Fills udtMyCriterion in place and reports success through blnValid; with blnOverride True
    ''' the caller's own intType picks the preset.
    ''' </summary>
    Friend Sub SetCriterion(ByRef udtMyCriterion As Main.CriterionOptions, ByRef blnValid As Boolean, _
    Optional ByRef blnOverride As Boolean = False)
        'Sets criterion values according to the criterion type,
        'unless override flag is set.

        On Error GoTo L0
        ' Starts as True; only the custom-error branch of the handler sets it False.
        blnValid = True

        ' Without the override, the caller's record takes the type stored in udtCriterion before
        ' the presets are chosen.
        If Not blnOverride Then udtMyCriterion.intType = udtCriterion.intType
        Select Case udtMyCriterion.intType
            ' Type 0 copies all six fields from udtCriterion, so values the user set earlier carry
            ' over unchanged.
            Case 0  'User choice - retain current choice
                udtMyCriterion.dblWhen = udtCriterion.dblWhen
                udtMyCriterion.intBrightness = udtCriterion.intBrightness
                udtMyCriterion.intDarkness = udtCriterion.intDarkness
                udtMyCriterion.intMeasFrom = udtCriterion.intMeasFrom
                udtMyCriterion.intMeasTo = udtCriterion.intMeasTo
                udtMyCriterion.intWhen = udtCriterion.intWhen
            Case 1  'Classic
                udtMyCriterion.dblWhen = 0.6
                udtMyCriterion.intBrightness = 6
                udtMyCriterion.intDarkness = 3
                udtMyCriterion.intMeasFrom = 1
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 2
            Case 2  'In the bright sky - but not in full moonlight
                udtMyCriterion.dblWhen = 0.6
                udtMyCriterion.intBrightness = 3
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 3
                udtMyCriterion.intMeasTo = 2
                udtMyCriterion.intWhen = 2
            Case 3  'Observing parallax in daylight
                udtMyCriterion.dblWhen = 20
                udtMyCriterion.intBrightness = 1
                udtMyCriterion.intDarkness = 1
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 1
            Case 4   'At transit with a star
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 2
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 0
            Case 5  'At transit without a star
                udtMyCriterion.dblWhen = 0.444444444444444
                udtMyCriterion.intBrightness = 3
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 2
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 3
            ' Type 6 gets exactly the same six values as type 4.
            Case 6   'In zenith with a star
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 2
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 0
            Case 7   'New Moon
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 4
                udtMyCriterion.intDarkness = 0
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 1
            ' Any type outside 0 to 7 raises vbObjectError + 1, which the handler below turns into
            ' a message box instead of a crash.
            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.SetCriterion", _
                "udtCriterion.intType not valid: " & CStr(udtCriterion.intType))
        End Select
        Exit Sub

' The handler separates the custom invalid-type error, shown to the user with blnValid False, from
' every other error.
L0:     If Err.Number = vbObjectError + 1 Then
            'not a Run-time error
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            ' Other errors are printed for debugging and then re-raised, so the caller's own
            ' handler deals with them.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)   'Pass up to calling Sub
        End If
    End Sub

    Friend Function CriterionText() As String
        'Writes information about the Criterion

        Dim blnNeverRises As Boolean, blnNeverSets As Boolean, blnVisible As Boolean
        Dim blnValid As Boolean, objHBodyLocal As New clsHBody
        Dim dblDiffDeg As Double, strCriterionText As String
        Dim dblBeta As Double, dblWorldInt(12) As Double, dblAltRel As Double
        Dim dblDirect As Double, dblGamma As Double, dblA(2) As Double
        Dim dblHS As Double, dblRiseSet As Double
        Dim dblQ As Double, dblDistanceTopo As Double, dblPercent As Double
        Dim intIndex As Short
        Dim intRef1 As Short, intRef2 As Short
        Dim intLngTime As Integer
        Dim udtMoon As New Main.HBody
        Dim recMyCriterion As Main.CriterionOptions
        Dim udtSun As Main.HBody

        ' Adds the class's date and time and converts the sum to the integer time form used by the
        ' body routines below.
        intLngTime = frmDate.ToLngDate(dblDate + dblTime, blnValid)
        blnVisible = objHBodyLocal.EveningSight("Moon", intLngTime, blnValid)
        strCriterionText = ""
        ' Override False, so the record gets the class's current type and its preset values before
        ' Criterion reads it.
        SetCriterion(recMyCriterion, blnValid, False)

        ' Criterion returns its results through the ByRef arguments; every line of text below is
        ' built only from these outputs and the record.
        Criterion(intLngTime, dblBeta, intRef1, intRef2, dblDirect, recMyCriterion, dblGamma, _
                  dblQ, dblHS, blnValid, dblPercent, dblDistanceTopo)

        ' intRef1 and intRef2 each add a line for 1 or -1; any other value adds nothing.
        If intRef1 = 1 Then
            strCriterionText = strTexts(intLanguage + 636) & vbCrLf
        ElseIf intRef1 = -1 Then
            strCriterionText = strTexts(intLanguage + 638) & vbCrLf
        End If
        If intRef2 = 1 Then
            strCriterionText = strCriterionText & strTexts(intLanguage + 640) & vbCrLf
        ElseIf intRef2 = -1 Then
            strCriterionText = strCriterionText & strTexts(intLanguage + 642) & vbCrLf
        End If
        ' The darkness code decides how dblBeta is shown. Code 0 shows it as a time of dblBeta/60,
        ' and codes 1 and 2 show it as an angle. Code 3 shows it as a luminance of Exp(-dblBeta),
        ' for example dblBeta = 2 gives about 0.135 cd/m^2.
        Select Case recMyCriterion.intDarkness
            Case 0
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 644) & " " & WriteDMSTime(dblBeta / 60) & vbCrLf
            Case 1
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 646) & " " & strAngle(dblBeta, CBool(CShort(lngPrecision))) & vbCrLf
            Case 2
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 648) & " " & strAngle(dblBeta, CBool(CShort(lngPrecision))) & vbCrLf
            Case 3
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 650) _
                    & " " & VB6.Format(Math.Exp(-dblBeta), strFormat(CShort(lngPrecision + 1))) _
                    & " cd/m^2" & vbCrLf
        End Select
        ' The brightness code decides how dblDirect is shown. There is no case for code 5, so that
        ' code adds no line.
        Select Case recMyCriterion.intBrightness
            Case 0
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 652) _
                    & " " & WriteDMSTime(dblDirect)
            Case 1
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 654) & " " & strAngle(dblDirect, CBool(CShort(lngPrecision)))
            Case 2
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 656) & " " & strAngle(dblDirect, CBool(CShort(lngPrecision)))
            Case 3
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 658) & " " _
                    & strAngle(dblDirect / 60, CBool(CShort(lngPrecision)))
            Case 4
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 660) _
                    & " " & VB6.Format(dblDirect, strFormat(CShort(lngPrecision + 2))) & "%"
            ' Takes the natural log of dblDirect, passes it through Square twice and negates the
            ' result. Math.Log returns -Infinity for 0 and NaN for negative input.
            Case 6
                strCriterionText = strCriterionText _
                    & strTexts(intLanguage + 662) & " " _
                    & VB6.Format(-Square(Square(Math.Log(dblDirect))), strFormat(CShort(lngPrecision + 1)))
        End Select
        ' The gamma line is written for every type, followed by the general q under a label that
        ' differs only for type 5.
        strCriterionText = strCriterionText _
            & vbCrLf & strTexts(intLanguage + 664) _
            & " " & VB6.Format(dblGamma, strFormat(CShort(lngPrecision + 1)))
        If recMyCriterion.intType = 3 Then
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 666) _
                & " " & strAngle(dblDirect + dblBeta, CBool(CShort(lngPrecision)))
        End If
        If recMyCriterion.intType = 5 Then
            strCriterionText = strCriterionText & vbCrLf _
            & strTexts(intLanguage + 668) _
            & " " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))
        Else
            strCriterionText = strCriterionText & vbCrLf _
            & strTexts(intLanguage + 670) _
            & " " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))
        End If

        ' The Sun's rise or set time is added only when the general q is not negative. blnVisible
        ' then picks which of the two labels is used.
        If Not blnNeverRises And Not blnNeverSets Then
            If dblQ >= 0 Then
                objHBodyLocal.RiseSet("Sun", intLngTime, blnVisible, dblRiseSet, _
                    False, blnNeverRises, blnNeverSets, blnValid, dblHS)
                If blnVisible Then
                    strCriterionText = strCriterionText _
                        & vbCrLf & strTexts(intLanguage + 672) _
                        & " " & strTime(dblRiseSet, 0)
                Else
                    strCriterionText = strCriterionText _
                        & vbCrLf & strTexts(intLanguage + 674) _
                        & " " & strTime(dblRiseSet, 0)
                End If
            End If
        End If

        ' Types 3, 4 and 5 compute their own q into dblQ, after the general q has already been
        ' written.
        If recMyCriterion.intType = 3 Then
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1244) & vbCrLf
            ' When dblDirect is below 9, type 3 adds only the fixed text 1246 and computes no q.
            If dblDirect < 9 Then
                strCriterionText = strCriterionText & strTexts(intLanguage + 1246)
            ElseIf dblBeta < 13.8575 Then
                ' dblQ is reused for this test's q. Its earlier value has already been written
                ' into the text above. With dblGamma = 20 and dblBeta = 10, q = (20 - 5.475 -
                ' 9.955) / 6.975 ≈ 0.655.
                dblQ = (dblGamma - 0.5475 * dblBeta - 9.955) / 6.975
                strCriterionText = strCriterionText _
                    & "q: " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))
            Else
                ' With dblGamma = 20 and dblDirect = 10, q = (20 - 9 - 4.525) / 6.975 ≈ 0.928.
                dblQ = (dblGamma - 9 - 0.4525 * dblDirect) / 6.975
                strCriterionText = strCriterionText _
                    & "q: " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))
            End If
        ElseIf recMyCriterion.intType = 4 Then
            ' Type 4 finds the Sun's rise or set time. It then takes the true positions of the Sun
            ' and the Moon at that instant and compares the Moon's altitude above the Sun with a
            ' value read from the table by azimuth difference.
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1248) & vbCrLf
            'Rise or set time of the Sun:
            objHBodyLocal.RiseSet("Sun", intLngTime, blnVisible, _
                dblRiseSet, False, blnNeverRises, blnNeverSets, blnValid, 0)
            'Get the Sun's coordinates at that time:
            objHBodyLocal.TrueHBody("Sun", dblRiseSet, udtSun, blnValid)
            'Moon's True coords for that time:
            objHBodyLocal.TrueHBody("Moon", dblRiseSet, udtMoon, blnValid)

            dblAltRel = udtMoon.AltGeo - udtSun.AltGeo          'Altitude of Moon with respect to Sun
            dblDiffDeg = FracCirc2(udtSun.AzGeo - udtMoon.AzGeo)  'Difference in degrees between the Sun's azimuth & Moon's
            If Not blnVisible Then dblDiffDeg = -dblDiffDeg

            ' Thirteen table values at 5-degree steps of the absolute azimuth difference, from 0
            ' to 60 degrees, falling from 10.25 to 4.1.
            dblWorldInt(0) = 10.25
            dblWorldInt(1) = 10
            dblWorldInt(2) = 9.3
            dblWorldInt(3) = 8
            dblWorldInt(4) = 6.5
            dblWorldInt(5) = 5.2
            dblWorldInt(6) = 4.6
            dblWorldInt(7) = 4.3
            dblWorldInt(8) = 4.28
            dblWorldInt(9) = 4.23
            dblWorldInt(10) = 4.18
            dblWorldInt(11) = 4.13
            dblWorldInt(12) = 4.1

            'Interpolate along row.
            If Math.Abs(dblDiffDeg) < 60 Then
                ' Rounds |dblDiffDeg|/5 and subtracts 1, so the three points centre on the nearest
                ' step. For 17 degrees, 3.4 rounds to 3, giving index 2 and points 9.3, 8 and 6.5
                ' at offset 1.4. The cap at 10 keeps intIndex + 2 within the table.
                intIndex = CShort(Int(Math.Abs(dblDiffDeg) / 5 + 0.5) - 1)
                If intIndex > 10 Then intIndex = 10
                ' Below 2.5 degrees the index would fall before the table, so the points mirror
                ' around step 0 as 10, 10.25 and 10.
                If intIndex = -1 Then
                    dblA(0) = dblWorldInt(1)
                    dblA(1) = dblWorldInt(0)
                    dblA(2) = dblWorldInt(1)
                Else
                    dblA(0) = dblWorldInt(CInt(intIndex))
                    dblA(1) = dblWorldInt(intIndex + 1)
                    dblA(2) = dblWorldInt(intIndex + 2)
                End If
                dblQ = Interp(dblA, Math.Abs(dblDiffDeg) / 5 - intIndex, 3, False)
            Else
                ' From 60 degrees on, the last table value is used without interpolation.
                dblQ = 4.1
            End If
            ' With the Moon 12 degrees above the Sun and a table value of 4.1, q = (12 - 4.1) /
            ' 4.97 ≈ 1.590.
            dblQ = (dblAltRel - dblQ) / 4.97
            strCriterionText = strCriterionText _
            & "q: " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))
        ElseIf recMyCriterion.intType = 5 Then
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1250) & vbCrLf
            ' A cubic in dblDirect in nested form: dblBeta - 11.8371 + 6.3226d - 0.7319d² +
            ' 0.1018d³, divided by 10. For d = 0 and dblBeta = 12, q ≈ 0.0163.
            dblQ = (dblBeta - 11.8371 + dblDirect * (6.3226 _
                   - dblDirect * (0.7319 - dblDirect * 0.1018))) / 10
            strCriterionText = strCriterionText _
            & "q: " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 2)))
        ElseIf recMyCriterion.intType = 7 Then
            ' Type 7 adds no q; it reports the percentage and the topocentric distance returned by
            ' Criterion.
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1252)
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1254) & VB6.Format(dblPercent, strFormat(CShort(lngPrecision + 2))) _
                & "%"
            strCriterionText = strCriterionText & vbCrLf _
                & strTexts(intLanguage + 1256) & VB6.Format(dblDistanceTopo, strFormat(CShort(lngPrecision))) _
                & strTexts(intLanguage + 1258)

        End If
        CriterionText = strCriterionText

    End Function

    ''' <summary>
    ''' blnNeverRises is tested first, so it wins when both flags are set.
    ''' </summary>
    Public Function IsUp(ByRef blnNeverRises As Boolean, ByRef blnNeverSets As _
    Boolean) As Short
        'Returns -1 if the Moon never rises, +1 if it never sets, otherwise 0.

        If blnNeverRises Then
            IsUp = -1
        ElseIf blnNeverSets Then
            IsUp = 1
        Else
            IsUp = 0
        End If

    End Function

    ''' <summary>
    ''' Rounds the absolute value to the nearest half degree, dropping the sign. Adding 0.25 makes
    ''' the integer part the whole degrees and a fraction of at least 0.5 the half. For example, 3.3
    ''' becomes 3.55, shown as 3½°, and 3.2 becomes 3.45, shown as 3°.
    ''' </summary>
    Public Function strAngleHalfDeg(ByRef dblA As Double) As String
        Dim strHold As String

        strHold = CStr(Int(Math.Abs(dblA) + 0.25))
        If Math.Abs(dblA) + 0.25 - Int(Math.Abs(dblA) + 0.25) >= 0.5 Then
            ' A bare "0" is dropped only when a half follows, so 0.4 is shown as ½° rather than
            ' 0½°.
            If strHold = "0" Then strHold = ""
            ' Language 1 puts the half and degree signs before the number; languages other than 0
            ' and 1 get neither sign.
            Select Case intLanguage
                Case 0  'English
                    strHold = strHold & "½"   '½ = &H BD
                Case 1
                    strHold = "½" & strHold
            End Select
        End If
        Select Case intLanguage
            Case 0  'English
                strHold = strHold & "°"   '° = &H B0
            Case 1
                strHold = "°" & strHold
        End Select
        strAngleHalfDeg = strHold

    End Function

End Class

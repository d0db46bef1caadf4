Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class clsHBody

    'Given a heavenly body and a time, this function returns the probability that the body would be visible
    'at least once while it sweeps through the sky near the horizon.
    'Input:
    '   strHBody: The name of the heavenly body.
    '   dblFix: The time at which to find the probability, expressed as a Julian Ephemeris Date plus fractional day.
    'Output:
    '   HBProbVis: The probability of visibility.
    '   blnValid: Calculations were valid.
    Friend Function HBProbVis(ByRef strHBody As String, ByRef dblFix As Double, ByRef blnValid As Boolean) As Double

        Dim udtHBody As HBody 'heavenly body
        Dim udtSun As HBody 'sun
        Dim objSky As New clsSky
        Dim objMoon As New clsMoon 'to evaluate the Moon's bright limb
        Dim dblMagnitude As Double 'magnitude of the body before the sky correction
        Dim dblMagBody As Double 'magnitude of the light-producing body
        Dim dblFovMag As Double 'magnitude in the field of view
        Dim dblPerMag As Double 'magnitude in peripheral vision
        Dim dblBrightLimbAng As Double 'angle of the bright limb
        Dim dblSubtend As Double 'angle subtended by the bright limb
        Dim dblAltTopo As Double 'body's topocentric altitude w/o refraction
        Dim dblAltRefr As Double 'refracted altitude
        Dim dblAzTopo As Double 'body's topocentric azimuth
        Dim dblPW As Double 'sky brightness
        Dim dblUsefulWidth As Double 'useful width
        Dim dblMagDep As Double 'magnitude deprecation

        Dim dblHA0 As Double, dblHAR As Double, dblHA1 As Double 'hour angles
        Dim dblCosI As Double, dblX As Double, dblZ As Double, dblW As Double 'sweep levels
        Dim T As Double 'angle of the outer limb in degrees
        Dim dblPhase As Double 'phase in degrees
        Dim dblCSang As Double 'angle of the lit crescent
        Dim dblWidth As Double 'lit perimeter

        On Error GoTo Err

        blnValid = True

        'read HBody
        TrueHBody(frmMain.TranslateHBody(strHBody, False, False, False), dblFix, udtHBody, blnValid) : If Not blnValid Then Exit Function

        'read Sun
        TrueHBody("Sun", dblFix, udtSun, blnValid) : If Not blnValid Then Exit Function

        'find magnitudes
        dblMagnitude = Magnitude(frmMain.TranslateHBody(strHBody, False, False, False), udtHBody, dblFix, blnValid, dblFovMag, dblPerMag)
        ' Without a valid refraction the function returns 0 while blnValid stays True, so this is
        ' not an error.
        If udtHBody.RefrValid Then 'all numbers depending on Altitude are good
            'Moon gets special actions
            If strHBody = "Moon" Then
                ' The bright limb is used instead of the centre. The first call gives the
                ' unrefracted altitude and the second the refracted altitude. Both calls write
                ' dblAzTopo.
                objMoon.BrightLimb(dblFix, dblBrightLimbAng, dblSubtend, dblAltTopo, dblAzTopo, blnValid, False) : If Not blnValid Then Exit Function
                objMoon.BrightLimb(dblFix, dblBrightLimbAng, dblSubtend, dblAltRefr, dblAzTopo, blnValid, True) : If Not blnValid Then Exit Function
            Else 'use the topocentric altitude and azimuth of the center
                dblAltTopo = udtHBody.AltTopo
                dblAltRefr = udtHBody.AltRefr
                dblAzTopo = udtHBody.AzTopo
            End If
            'correct magnitude to the sky and thinness of air
            dblMagBody = dblMagnitude + objSky.DeltaM(dblFix, dblAltTopo, dblAzTopo, 2, blnValid) : If Not blnValid Then Exit Function

            'brightness of the sky at the body
            dblPW = objSky.BSky(dblFix, dblAltTopo, dblAzTopo, 2, blnValid, False, 0) : If Not blnValid Then Exit Function

            ' Get the K constants
            objSky.GetK(dblFix, 2, udtSun.RATopo, udtSun.HourAngTopo, dblCosI, dblZ, dblX, dblW, dblAltRefr, blnValid, True) : If Not blnValid Then Exit Function

            ' Get the hour angles
            objSky.GetX(dblFix, 2, 90 - dblAltTopo, 90 - dblAltRefr, dblHA0, dblHAR, dblHA1, blnValid) : If Not blnValid Then Exit Function
            Select Case strHBody
                Case "Sun" 'The body is the sun.
                    ' The sky correction dblMagBody - dblMagnitude is added to both the field-of-view
                    ' and peripheral magnitudes, so their offsets from the uncorrected magnitude
                    ' are kept.
                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, _
                     dblFovMag + dblMagBody - dblMagnitude, dblPerMag + dblMagBody - dblMagnitude, dblCosI, dblHA0, blnValid) : If Not blnValid Then Exit Function
                Case "Moon" 'The body is the moon.
                    If dblSubtend >= 180 Then
                        T = 180
                    Else
                        T = 180 - (180 - dblSubtend)
                        If T < 0 Then T = 0
                    End If
                    'Get the useful width
                    dblUsefulWidth = objSky.UsefulWidth(dblPW)

                    dblMagDep = Log10(dblPW)

                    dblPhase = acosD(2 * udtHBody.Phase - 1) 'phase in degrees
                    dblCSang = (1 - Square((1 - udtHBody.Phase) * udtHBody.Radius / (udtHBody.Radius - dblUsefulWidth))) / (1 - Square(1 - udtHBody.Phase))
                    ' A non-positive ratio means the useful width leaves no lit crescent, so the
                    ' angle is 0 rather than an asinD of a negative square root.
                    If dblCSang <= 0 Then
                        dblCSang = 0
                    Else
                        dblCSang = asinD(Math.Sqrt(dblCSang)) * 2
                    End If
                    If dblPhase <= 90 Then
                        dblWidth = Math.Abs(El2(tanD(180 - dblCSang / 2), cosD(dblPhase), 1, Square(cosD(dblPhase))))
                    Else
                        dblWidth = Math.Abs(El2(tanD(dblCSang / 2), cosD(dblPhase), 1, Square(cosD(dblPhase))))
                    End If
                    ' An inner perimeter longer than the outer one raises vbObjectError + 1, which
                    ' sets blnValid to False.
                    If dblWidth > (PI * T) / 360 Then
                        Err.Raise(vbObjectError + 1, "cHBody.HBProbVis", "Inner perimeter of Moon (" & CStr(dblWidth * 2 * udtHBody.Radius) & ") is larger than the outer perimeter (" & CStr(udtHBody.Radius * PI * T / 180))
                    End If

                    dblWidth = udtHBody.Radius * (PI * T / 180 + 2 * dblWidth)

                    'Return the probability
                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, _
                     dblFovMag + dblMagBody - dblMagnitude, dblPerMag + dblMagBody - dblMagnitude, dblCosI, dblHA0, blnValid) : If Not blnValid Then Exit Function
                Case Else
                    ' A peripheral magnitude of 100000 leaves only direct vision to count for
                    ' bodies other than the Sun and Moon.
                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, _
                     dblMagBody, 100000, dblCosI, dblHA0, blnValid) : If Not blnValid Then Exit Function
            End Select
        Else 'not visible at middle of apparition
            HBProbVis = 0
            Exit Function
        End If

        'exit without error
        Exit Function

Err:

        ' vbObjectError + 1 marks a calculation error. It is shown to the user, blnValid becomes
        ' False, and the function returns whatever value it had already set. Any other error is
        ' printed and raised again to the caller.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            'Unknown error
            Err.Raise(Err.Number)
        End If

    End Function

    'Given a heavenly body, this function returns its magnitude.
    'Input:
    '   strHBody: The name of the heavenly body.
    '   udtHBody: The heavenly body's data.
    '   dblFix: The time, expressed as a Julian Ephemeris Date plus fractional day.
    'Output:
    '   Magnitude: The magnitude of the body.
    '   dblFovMag: The magnitude in the field of view.
    '   dblPerMag: The magnitude in peripheral vision.
    '   blnValid: Calculations were valid.
    Friend Function Magnitude(ByRef strHBody As String, ByRef udtHBody As HBody, ByRef dblFix As Double, ByRef blnValid As Boolean,
     Optional ByRef dblFovMag As Double = 0, Optional ByRef dblPerMag As Double = 0) As Double
        Dim intBins As Integer 'file entry index
        Dim shtMoonPhaseAngle As Short 'moon magnitude file record index
        Dim intMoonDataFileIndex As Integer 'number of entries in the moon magnitude file
        Dim shtMoonMagDim As Short 'which index in the first dimension
        Dim strMoonData() As String 'entries of the moon magnitude file
        Dim clsRead As New clsReadResource

        Dim udtSun As HBody 'Sun
        Dim udtMoon As HBody 'Moon

        Dim shtIndex As Short 'star index

        Dim dblPhaseAngle As Double 'phase angle in degrees
        Dim dblSunMoon As Double 'distance Moon-Sun in AU
        Dim dblFracVisible As Double 'visible fraction of the sun
        Dim dblAngleSun As Double 'angle of the segment of the sun covered
        Dim dblAngleMoon As Double 'angle of the segment of the moon covering
        Dim dblDist As Double 'distance factor of the planet
        Dim dblCent As Double 'time since J2000
        Dim dblLongDegSS As Double 'longitude of the ascending node of the ring plane
        Dim dblBS As Double 'latitude referred to the ring plane
        Dim dblRingA As Double 'major axis of the ring
        Dim dblBC As Double
        Dim dblU11 As Double 'corrected heliocentric longitude of Saturn
        Dim dblUS As Double
        Dim dblUL As Double
        Dim dblDelUL As Double

        Dim dblNewMoonInterp(2) As Double 'moon data being interpolated
        Dim shtHAX As Short 'lower phase angle in data

        On Error GoTo Err

        blnValid = True

        Select Case strHBody
            Case "Sun" 'The sun has a standard magnitude of -26.73
                ' Converting km to AU makes the term zero at 1 AU. At 1.0167 AU it adds 5 *
                ' Log10(1.0167) = 0.036.
                Magnitude = -26.73 + 5 * Log10(udtHBody.DistanceTopo / 1.4959787E+08) 'convert dist to AU
                TrueHBody("Moon", dblFix, udtMoon, blnValid) : If Not blnValid Then Exit Function

                Dim dblDiff As Double = 0, dblDark As Double = 0
                ' The discs overlap only when the centre separation is below the sum of the radii.
                ' dblDiff becomes nonzero only when one disc lies wholly inside the other. It is
                ' positive when the Moon is larger (total) and negative when the Sun is larger,
                ' and only its sign is used below.
                If udtMoon.ElongationTopo < udtMoon.Radius + udtHBody.Radius Then
                    dblDark = (udtMoon.Radius + udtHBody.Radius - udtMoon.ElongationTopo) / 2 / udtHBody.Radius
                    If udtMoon.ElongationTopo < Math.Abs(udtMoon.Radius - udtHBody.Radius) Then
                        dblDiff = (udtMoon.Radius - udtHBody.Radius - udtMoon.ElongationTopo) / 2 / udtHBody.Radius
                    End If
                End If

                If dblDiff > 0 Then 'Eclipse is total
                    dblFracVisible = 0.00000001
                ElseIf dblDiff < 0 Then
                    dblFracVisible = 1 - Square(udtMoon.Radius / udtHBody.Radius)
                    If dblFracVisible < 0.00000001 Then dblFracVisible = 0.00000001
                Else
                    If dblDark > 0 Then
                        'Find the dblAngle of each segment covered by the Moon.
                        dblAngleSun = 2 * acosD((Square(udtHBody.Radius) + Square(udtMoon.ElongationTopo) - _
                         Square(udtMoon.Radius)) / 2 / udtHBody.Radius / udtMoon.ElongationTopo) / 57.2957795130823
                        dblAngleMoon = 2 * acosD((Square(udtMoon.Radius) + Square(udtMoon.ElongationTopo) - _
                         Square(udtHBody.Radius)) / 2 / udtMoon.Radius / udtMoon.ElongationTopo) / 57.2957795130823
                        dblFracVisible = 1 - _
                         (Square(udtHBody.Radius) * (dblAngleSun - Math.Sin(dblAngleSun)) + _
                         Square(udtMoon.Radius) * (dblAngleMoon - Math.Sin(dblAngleMoon))) / _
                         (Square(udtHBody.Radius)) / 2 / PI
                        If dblFracVisible < 0.00000001 Then dblFracVisible = 0.00000001
                    Else
                        dblFracVisible = 1 'no eclipse
                    End If
                End If
                ' Every branch above leaves the fraction in the range 1E-08 to 1. Anything outside
                ' it raises vbObjectError + 1, which the handler reports and turns into blnValid =
                ' False.
                If dblFracVisible > 1 Or dblFracVisible < 0.00000001 Then
                    Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "dblFracVisible out of range: " & CStr(dblFracVisible))
                End If
                ' The visible fraction becomes a magnitude dimming. -Ln(f) / NATTOMAG equals -2.5
                ' * Log10(f), so half the disc adds 0.75. The 1E-08 floor keeps the logarithm
                ' finite and caps the dimming at 20 magnitudes.
                Magnitude = Magnitude - Math.Log(dblFracVisible) / NATTOMAG
                dblFovMag = Magnitude + 0.29
                dblPerMag = Magnitude + 0.04
            Case "Moon" 'The Moon has a variable magnitude, interpolated from tabulated data
                ' Phase is the lit fraction k, and the phase angle is acosD(2k - 1). For example k
                ' = 1 gives 0, k = 0.5 gives 90 and k = 0 gives 180.
                dblPhaseAngle = acosD(2 * udtHBody.Phase - 1)
                ' The table is parsed from the MoonMag resource into dblMoonMag. There are 181
                ' records for angles 0 to 180. Each record is a phase angle, which is checked but
                ' not stored because its position is the index, followed by three magnitudes
                ' between -20 and 25. Row 0 is the overall magnitude, row 1 the field of view and
                ' row 2 peripheral. A short file raises error vbObjectError + 1.
                If Not blnMoonMagRead Then 'read in data file
                    ReDim strMoonData(0)
                    clsRead.ReadResource(My.Resources.MoonMag, strMoonData, intMoonDataFileIndex, "_"c, "'"c, True, ","c)
                    intBins = -1
                    shtMoonPhaseAngle = 0
                    Do
                        intBins = intBins + 1
                        If intBins >= intMoonDataFileIndex Then
                            Err.Raise(vbObjectError + 1, "clsHBody.Magnitude", "Error in MoonMag file: File truncated at entry: " & CStr(intBins - 1))
                        End If
                        If Not GetValue(strMoonData(intBins), "Double", 0, 180, True, True) Then
                            Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", "Invalid phase angle in file MoonMag, entry " & _
                             CStr(shtMoonPhaseAngle) & ": " & strMoonData(intBins))
                        End If
                        shtMoonMagDim = 0

                        Do
                            intBins = intBins + 1
                            If intBins >= intMoonDataFileIndex Then
                                Err.Raise(vbObjectError + 1, "clsHBody.Magnitude", "Error in MoonMag file: File truncated at file record: " & CStr(intBins - 1))
                            End If
                            If Not GetValue(strMoonData(intBins), "Double", -20, 25, False, False) Then
                                Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", "Invalid magnitude in file MoonMag at file record " & _
                                 CStr(shtMoonPhaseAngle) & ": " & strMoonData(intBins))
                            End If
                            dblMoonMag(shtMoonMagDim, shtMoonPhaseAngle) = CDbl(strMoonData(intBins))
                            shtMoonMagDim = shtMoonMagDim + 1
                        Loop Until shtMoonMagDim >= 3

                        shtMoonPhaseAngle = shtMoonPhaseAngle + 1
                    Loop Until shtMoonPhaseAngle > 180
                    ReDim strMoonData(-1)
                    blnMoonMagRead = True
                End If
                ' shtHAX is the lowest of the three table entries fed to Interp, and Interp
                ' receives dblPhaseAngle - shtHAX as the offset. A negative index mirrors the
                ' table about 0 degrees as entries 1, 0, 1. The cap at 178 keeps shtHAX + 2 within
                ' the last record, 180.
                shtHAX = CShort(Int(dblPhaseAngle) - 0.5)
                If shtHAX < 0 Then
                    dblNewMoonInterp(0) = dblMoonMag(0, 1)
                    dblNewMoonInterp(1) = dblMoonMag(0, 0)
                    dblNewMoonInterp(2) = dblMoonMag(0, 1)
                Else
                    If shtHAX > 178 Then shtHAX = 178
                    dblNewMoonInterp(0) = dblMoonMag(0, shtHAX)
                    dblNewMoonInterp(1) = dblMoonMag(0, shtHAX + 1)
                    dblNewMoonInterp(2) = dblMoonMag(0, shtHAX + 2)
                End If

                'Distance Moon-Sun
                TrueHBody("Sun", dblFix, udtSun, blnValid) : If Not blnValid Then Exit Function
                ' The Moon-Sun distance comes from the law of cosines on the Earth-Moon and
                ' Earth-Sun distances and the elongation, then is converted to AU. Values outside
                ' 0.9 to 1.1 AU are rejected.
                dblSunMoon = Math.Sqrt(Square(udtHBody.DistanceTopo) + Square(udtSun.DistanceTopo) _
                 - 2 * udtHBody.DistanceTopo * udtSun.DistanceTopo * cosD(udtHBody.ElongationTopo)) / 1.4959787E+08
                If dblSunMoon < 0.9 Or dblSunMoon > 1.1 Then Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "Invalid Moon-Sun distnce " & CStr(dblSunMoon))

                ' Determine the magnitude from polynomial interpolation of tabulated data
                Magnitude = Interp(dblNewMoonInterp, dblPhaseAngle - shtHAX, 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblSunMoon)

                If shtHAX < 0 Then
                    dblNewMoonInterp(0) = dblMoonMag(1, 1)
                    dblNewMoonInterp(1) = dblMoonMag(1, 0)
                    dblNewMoonInterp(2) = dblMoonMag(1, 1)
                Else
                    If shtHAX > 178 Then shtHAX = 178
                    dblNewMoonInterp(0) = dblMoonMag(1, shtHAX)
                    dblNewMoonInterp(1) = dblMoonMag(1, shtHAX + 1)
                    dblNewMoonInterp(2) = dblMoonMag(1, shtHAX + 2)
                End If
                ' Determine the field of view magnitude from polynomial interpolation of tabulated data
                dblFovMag = Interp(dblNewMoonInterp, dblPhaseAngle - shtHAX, 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblSunMoon)

                If shtHAX < 0 Then
                    dblNewMoonInterp(0) = dblMoonMag(2, 1)
                    dblNewMoonInterp(1) = dblMoonMag(2, 0)
                    dblNewMoonInterp(2) = dblMoonMag(2, 1)
                Else
                    If shtHAX > 178 Then shtHAX = 178
                    dblNewMoonInterp(0) = dblMoonMag(2, shtHAX)
                    dblNewMoonInterp(1) = dblMoonMag(2, shtHAX + 1)
                    dblNewMoonInterp(2) = dblMoonMag(2, shtHAX + 2)
                End If
                ' Determine the peripheral magnitude from polynomial interpolation of tabulated data
                dblPerMag = Interp(dblNewMoonInterp, dblPhaseAngle - shtHAX, 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblSunMoon)
            Case "Mercury", "Venus", "Mars", "Jupiter", "Saturn" 'planets
                dblPhaseAngle = acosD(2 * udtHBody.Phase - 1)
                ' By the law of sines, sin(elongation) * Earth distance / sin(180 - elongation -
                ' phase) gives the Sun-planet distance. Multiplying by the Earth distance and
                ' dividing by the AU twice gives r * delta in AU squared. Jupiter at r = 5.2 and
                ' delta = 4.2 gives 21.84, so 5 * Log10 adds 6.70 and the magnitude is -8.93 +
                ' 6.70 = -2.23.
                dblDist = Math.Abs(sinD(udtHBody.ElongationTopo) * udtHBody.DistanceTopo / sinD(180 - udtHBody.ElongationTopo - dblPhaseAngle) * udtHBody.DistanceTopo / 1.4959787E+08 / 1.4959787E+08)
                Select Case strHBody
                    Case "Mercury" 'formulas from Table 39.A
                        Magnitude = 1.16 + 5 * Log10(dblDist) + (dblPhaseAngle - 50) * (0.02838 + (dblPhaseAngle - 50) * 0.0001023)
                    Case "Venus" 'Table 39.A
                        Magnitude = -4 + 5 * Log10(dblDist) + dblPhaseAngle * (0.01322 + dblPhaseAngle * dblPhaseAngle * 0.0000004247)
                    Case "Mars" 'Table 39.A
                        Magnitude = -1.3 + 5 * Log10(dblDist) + dblPhaseAngle * 0.01486
                    Case "Jupiter" 'Table 39.A
                        Magnitude = -8.93 + 5 * Log10(dblDist)
                    Case "Saturn" 'Saturn with its rings
                        dblCent = ToJ2000(dblFix, blnValid) : If Not blnValid Then Exit Function
                        ' From here dblPhaseAngle no longer holds a phase angle. It holds the
                        ' ring-plane tilt, about 28.08 degrees at J2000, and is used with the node
                        ' longitude dblLongDegSS.
                        dblPhaseAngle = 28.075216 - 0.012998 * (dblCent - 0.000004 * dblCent)
                        dblLongDegSS = 169.50847 + 1.394681 * (dblCent + 0.000412 * dblCent)
                        dblBS = asinD(
                             sinD(dblPhaseAngle) * cosD(udtHBody.EclDecl) * _
                              sinD(udtHBody.EclLong - dblLongDegSS) - _
                              cosD(dblPhaseAngle) * sinD(udtHBody.EclDecl))
                        dblRingA = 0.10426388888888889 / udtHBody.DistanceGeo * 1.4959787E+08
                        dblBC = dblRingA * sinD(Math.Abs(dblBS))

                        dblU11 = udtSaturnSave.L - 0.01759 / udtSaturnSave.R
                        dblBC = dblBC - 0.000764 * cosD(udtSaturnSave.L - 113.6655 - 0.8771 * dblCent) / udtSaturnSave.R
                        dblUS = atn2D((sinD(dblPhaseAngle) * sinD(dblBC) + cosD(dblPhaseAngle) * cosD(dblBC) * sinD(dblU11 - dblLongDegSS)),
                         (cosD(dblBC) * cosD(dblU11 - dblLongDegSS)))
                        dblUL = atn2D((sinD(dblPhaseAngle) * sinD(udtHBody.EclDecl) + cosD(dblPhaseAngle) * cosD(udtHBody.EclDecl) * sinD(udtHBody.EclLong - dblLongDegSS)),
                         (cosD(udtHBody.EclDecl) * cosD(udtHBody.EclLong - dblLongDegSS)))
                        ' Unwrapping keeps the two longitudes within 180 degrees of each other, so
                        ' a pair like 359 and 1 gives a difference of 2.
                        If dblUS - dblUL < -180 Then
                            dblUS = dblUS + 360
                        ElseIf dblUS - dblUL > 180 Then
                            dblUL = dblUL + 360
                        End If
                        dblDelUL = Math.Abs(dblUS - dblUL)
                        ' The ring term is zero when the rings are edge-on, with dblBS = 0. At
                        ' dblBS = 27 degrees it is -2.6 * 0.454 + 1.25 * 0.206 = -0.92.
                        Magnitude = -8.68 + 5 * Log10(dblDist) + 0.044 * Math.Abs(dblDelUL) - 2.6 * sinD(Math.Abs(dblBS)) + 1.25 * Square(sinD(dblBS))
                End Select
                dblFovMag = Magnitude
                ' Magnitude 30 is far below any naked-eye limit, so planets and stars count only
                ' in direct view.
                dblPerMag = 30
            Case Else 'star
                shtIndex = 0
                Do While shtIndex < intNStars - 1 And Not (strHBody = udtStar(shtIndex).strName(0))
                    shtIndex = shtIndex + 1
                Loop
                'The HBody hasn't been found.
                If strHBody <> udtStar(shtIndex).strName(0) Then
                    Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "Invalid strHBody " & strHBody)
                    End
                End If
                'The HBody has been found.
                Magnitude = udtStar(shtIndex).dblMag + 5 * Log10(udtHBody.DistanceGeo / udtStar(shtIndex).dblDist / 3.08568E+13)
                dblFovMag = Magnitude
                dblPerMag = 30
        End Select

        'exit without error
        Exit Function

Err:

        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            'Unknown error
            Err.Raise(Err.Number)
        End If

    End Function

    ''' <summary>
    ''' Computes the general elliptic integral of the second kind from dblX, dblQQC, dblAA and
    ''' dblBB. dblX = 0 returns 0. dblQQC = 0 shows a message and returns 0.
    ''' </summary>
    Public Function El2(ByRef dblX As Double, ByRef dblQQC As Double, ByRef dblAA As Double, ByRef dblBB As Double) As Double

        'computes the general elliptic integral of the second kind
        Const ELLIPRE As Double = 0.0003
        Const ELLLIM As Double = 1.0E+09
        Dim bExit As Boolean
        Dim A As Double
        Dim a1 As Double
        Dim B As Double
        Dim C As Double
        Dim C1 As Double
        Dim D As Double
        Dim e As Double
        Dim q As Short
        Dim r As Double
        Dim t As Double
        Dim t1 As Double
        Dim t2 As Double
        Dim X As Double
        Dim y As Double

        If dblX = 0 Then
            El2 = 0
        ElseIf (dblQQC <> 0) Then
            y = dblQQC
            A = dblAA
            B = dblBB
            t2 = dblX * dblX
            a1 = 1 + t2
            t = Math.Sqrt((1 + t2 * y * y) / a1)
            a1 = dblX / a1
            t2 = a1 / (t + t)
            C1 = A
            X = C1 - B
            A = 0.5 * (B + A)
            r = Math.Abs(1 / dblX)
            t1 = 0
            q = 0
            C = 1
            y = Math.Abs(y)
            Do While False = bExit
                B = B + C1 * y
                D = C * y
                e = D / t
                a1 = a1 + t1 * e
                t1 = t2
                C1 = A
                t = t + e
                t2 = 0.5 * (a1 / t + t2)
                e = C
                C = C + y
                A = 0.5 * (B / C + A)
                r = r - D / r
                ' A zero r is replaced with a large value, so Atan(C / r) does not divide by zero.
                If 0.0 = r Then
                    r = Math.Sqrt(D) * ELLLIM
                End If
                ' The loop stops once the relative change is at most 3E-04, so the result is only
                ' good to about that precision.
                If Math.Abs(e - y) <= ELLIPRE * e Then
                    bExit = True
                Else
                    y = Math.Sqrt(D) * 2
                    q = q * 2
                    ' q counts half-turns that Atan cannot see. PI * q is added back below.
                    If r < 0 Then
                        q = q + 1
                    End If
                End If
            Loop
            If r < 0 Then
                q = q + 1
            End If
            C = (Math.Atan(C / r) + PI * q) * A / C
            If dblX < 0 Then
                C = -C
            End If
            El2 = C + t2 * X
        Else
            MsgBox("Bad dblQQC in El2.")
        End If
    End Function

End Class

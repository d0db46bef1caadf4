' Computes one lunar crescent visibility score for sighting date lngFix in three chained steps
' that share the evaluation instant held in dblSunRise. First udtMyCriterion.intWhen picks that
' instant from Sun and Moon rise/set times. Then intDarkness turns Sun and Moon data into a
' darkness term, and intBrightness turns them into a brightness term. The last Select folds the
' two terms into dblV, then dblQ and dblHS, with coefficients chosen by the pair of options. Each
' helper reports through blnValid, and a false value ends the sub at once, leaving later ByRef
' outputs as the caller passed them.
#Region "Imports"

Imports System.Math
Imports Microsoft.VisualBasic.Compatibility.VB6

#End Region

Partial Friend Class clsMoon

#Region "Criterion"

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '
    ' Procedure:    Criterion
    ' Description:  Calculate criterion for lunar crescent visibility
    '
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Friend Sub Criterion(ByRef lngFix As Int32, ByRef dblDarkness As Double, ByRef intMoonUp As Int16, ByRef intSunUp As Int16, ByRef dblBrightness As Double, ByRef udtMyCriterion As Main.CriterionOptions, ByRef dblV As Double, ByRef dblQ As Double, ByRef dblHS As Double, ByRef blnValid As Boolean, Optional ByRef dblKaraiteIllumAppar As Double = 0.0#, Optional ByRef dblKaraiteDistTopo As Double = 0.0#)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Calculate criterion
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Dim blnUp As Boolean
        Dim blnDown As Boolean
        ' Despite its name, after the first Select Case this holds the chosen evaluation instant,
        ' a day count comparable with lngFix. Every later position, sky, phase and magnitude call
        ' is made at that instant.
        Dim dblSunRise As Double
        Dim dblMoonRise As Double
        Dim dblMoonSet As Double
        Dim dblSS As Double
        ' Filled by TrueHBody at the evaluation instant. The darkness and brightness steps read
        ' the altitude, coordinate, elongation, radius, phase, width and distance fields from
        ' these.
        Dim Moon As Main.HBody
        Dim Sun As Main.HBody
        ' Only filled in the branches that add refraction to the Moon's limb altitude (intMeasFrom
        ' 3).
        Dim udtWeather As Main.WeatherNow
        Dim blnEvening As Boolean
        Dim objHBody As New clsHBody
        Dim objSky As New clsSky
        Dim dblZ1 As Double
        Dim dblZ0 As Double
        Dim dblRadius As Double

        ' Option values outside the handled ranges raise vbObjectError + 1 below. The handler
        ' tells those apart from every other runtime error.
        On Error GoTo ErrorHandler

        ' Each helper below may clear this flag. Setting it first means a run that reaches the end
        ' reports success.
        blnValid = True
        ' The evening/morning choice steers the whole routine: whether minutes are added or
        ' subtracted, which way day retries go, which sign the darkness lag takes and whether
        ' elongation is negated.
        blnEvening = objHBody.EveningSight("Moon", lngFix, blnValid)
        If Not blnValid Then
            Exit Sub
        End If

        Select Case udtMyCriterion.intWhen

            ' The negated dblWhen goes in as the ninth RiseSet argument. For example, dblWhen 8 is
            ' passed as -8.
            Case 0
                'sun dblWhen degrees below the horizon
                objHBody.RiseSet("Sun", lngFix, blnEvening, dblSunRise, False, blnUp, blnDown, blnValid, -udtMyCriterion.dblWhen, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                ' The up/down flags come from the latest RiseSet call, so later calls in the
                ' darkness step may overwrite intSunUp.
                intSunUp = IsUp(blnUp, blnDown)

            Case 1
                'sun dblWhen minutes (param in minutes) after sunset
                objHBody.RiseSet("Sun", lngFix, blnEvening, dblSunRise, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                If blnEvening Then
                    ' Converts minutes to days at 1440 per day. For example, 20 minutes is about
                    ' 0.01389 day, moved later in the evening and earlier in the morning.
                    dblSunRise += (udtMyCriterion.dblWhen / 1440.0#)
                Else
                    dblSunRise -= (udtMyCriterion.dblWhen / 1440.0#)
                End If
                intSunUp = IsUp(blnUp, blnDown)

            ' Finds both the Sun and Moon horizon events, then moves the instant the fraction
            ' dblWhen of the way from the Sun event to the Moon event.
            Case 2
                objHBody.RiseSet("Sun", lngFix, blnEvening, dblSunRise, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                intSunUp = IsUp(blnUp, blnDown)
                ' The final argument is the Sun event's offset from lngFix + 0.5, turned into
                ' degrees at 360 per day. For example, a Sun event at lngFix + 0.75 gives 90.
                objHBody.RiseSet("Moon", lngFix, blnEvening, dblMoonRise, False, blnUp, blnDown, blnValid, _
                    0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                ' A Moon event on the wrong side of the Sun event is searched again with lngFix +
                ' 1. Only one retry is made and its result is not compared again.
                If dblMoonRise < dblSunRise And blnEvening Then
                    'The case where moon set is after the sun set on the previous cycle
                    objHBody.RiseSet("Moon", lngFix + 1, blnEvening, dblMoonRise, False, blnUp, blnDown, blnValid, _
                        0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                    If Not blnValid Then
                        Exit Sub
                    End If
                ElseIf dblMoonRise > dblSunRise And Not blnEvening Then
                    'The case where moon rise is before sun rise on the previous cycle
                    objHBody.RiseSet("Moon", lngFix + 1, blnEvening, dblMoonRise, False, blnUp, blnDown, blnValid, _
                        0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                    If Not blnValid Then
                        Exit Sub
                    End If
                End If
                ' Uses the flags of the last Moon call, which is the retry's call if one was made.
                intMoonUp = IsUp(blnUp, blnDown)

                ' For example, a Sun event at fraction 0.70, a Moon event at 0.745 and dblWhen 4/9
                ' give 0.70 + 0.045 × 4/9 = 0.72. dblWhen 0 keeps the Sun event and 1 takes the
                ' Moon event.
                dblSunRise = dblSunRise + (dblMoonRise - dblSunRise) * udtMyCriterion.dblWhen

            ' Same steps and interpolation as case 2, except that every RiseSet call passes True
            ' as the fifth argument.
            Case 3
                ' 3 = Specific point between sunset and moonset
                objHBody.RiseSet("Sun", lngFix, blnEvening, dblSunRise, True, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                intSunUp = IsUp(blnUp, blnDown)
                objHBody.RiseSet("Moon", lngFix, blnEvening, dblMoonRise, True, blnUp, blnDown, blnValid, _
                    0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                If dblMoonRise < dblSunRise And blnEvening Then
                    'The case where moon set is after the sun set on the previous cycle
                    objHBody.RiseSet("Moon", lngFix + 1, blnEvening, dblMoonRise, True, blnUp, blnDown, blnValid, _
                        0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                    If Not blnValid Then
                        Exit Sub
                    End If
                ElseIf dblMoonRise > dblSunRise And Not blnEvening Then
                    'The case where moon rise is before sun rise on the previous cycle
                    objHBody.RiseSet("Moon", lngFix + 1, blnEvening, dblMoonRise, True, blnUp, blnDown, blnValid, _
                        0.0#, False, (dblSunRise - lngFix - 0.5) * 360.0#)
                    If Not blnValid Then
                        Exit Sub
                    End If
                End If
                intMoonUp = IsUp(blnUp, blnDown)

                dblSunRise = dblSunRise + (dblMoonRise - dblSunRise) * udtMyCriterion.dblWhen

            ' Raised errors jump to ErrorHandler, which shows the message and returns with
            ' blnValid False.
            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                        "udtMyCriterion.intWhen not valid: " & udtMyCriterion.intWhen)
        End Select

        ' The darkness term. Cases 0 and 1 are time based, 2 is angle based and 3 comes from sky
        ' brightness. The final combination accepts case 3 only when intBrightness is 6.
        Select Case udtMyCriterion.intDarkness
            ' Recomputes the plain horizon events for both bodies, whatever instant intWhen chose,
            ' so the lag does not depend on dblWhen.
            Case 0, 1 'Time between sunset/rise and moonset/rise
                objHBody.RiseSet("Moon", lngFix, blnEvening, dblMoonSet, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                intMoonUp = IsUp(blnUp, blnDown)
                objHBody.RiseSet("Sun", lngFix, blnEvening, dblSS, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                If Not blnValid Then
                    Exit Sub
                End If
                ' 0.05 day is 72 minutes. In the evening, a sunset more than that after moonset is
                ' taken from lngFix - 1. In the morning, a moonrise more than that after sunrise
                ' makes the sunrise come from lngFix + 1.
                If dblSS > dblMoonSet + 0.05 And blnEvening Then
                    objHBody.RiseSet("Sun", lngFix - 1, blnEvening, dblSS, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                ElseIf dblMoonSet > dblSS + 0.05 And Not blnEvening Then
                    objHBody.RiseSet("Sun", lngFix + 1, blnEvening, dblSS, False, blnUp, blnDown, blnValid, 0.0#, False, 0.0#)
                End If
                ' One check covers whichever retry ran. With no retry, blnValid still holds the
                ' already checked result of the first Sun call.
                If Not blnValid Then
                    Exit Sub
                End If
                intSunUp = IsUp(blnUp, blnDown)
                ' The lag is positive when the Moon event follows sunset in the evening or
                ' precedes sunrise in the morning. Days times 1440 gives minutes, e.g. 0.03 day
                ' gives 43.2.
                If blnEvening Then
                    dblDarkness = (dblMoonSet - dblSS) * 1440.0#
                Else
                    dblDarkness = (dblSS - dblMoonSet) * 1440.0#
                End If
                ' Divides by four minutes per degree, since the sky turns 360 degrees in 1440
                ' minutes. For example, 43.2 minutes becomes 10.8.
                If udtMyCriterion.intDarkness = 1 Then
                    dblDarkness /= 4
                End If

            ' Both bodies are positioned at the evaluation instant, so this term depends on
            ' intWhen, unlike cases 0 and 1.
            Case 2
                'Darkness in terms of degrees (zenithal)

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If
                objHBody.TrueHBody("Sun", dblSunRise, Sun, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                ' intMeasTo picks the lunar point and intMeasFrom the frame. Under intMeasTo 0 and
                ' 1 there is no Case Else, so an intMeasFrom outside 0 to 3 leaves dblDarkness as
                ' passed in.
                Select Case udtMyCriterion.intMeasTo

                    Case 0
                        'Measured at horizon

                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        'this version based on the difference in altitudes between the sun and moon
                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                        Select Case udtMyCriterion.intMeasFrom

                            Case 0, 2
                                'From centre of Earth

                                'Altitude difference
                                dblDarkness = Moon.AltGeo - Sun.AltGeo

                            Case 1
                                'From Observer

                                'Altitude difference
                                dblDarkness = Moon.AltTopo - Sun.AltTopo

                            ' The refracted Moon altitude is set against the unrefracted
                            ' topocentric Sun altitude.
                            Case 3
                                'From Observer, refracted Moon altitude
                                dblDarkness = Moon.AltRefr - Sun.AltTopo

                        End Select

                    Case 1
                        'measured to centre of moon

                        Select Case udtMyCriterion.intMeasFrom

                            Case 0, 2
                                'From centre of Earth

                                dblZ0 = 360.0# - atn2D(cosD(Sun.DeclGeo) * sinD(Sun.RAGeo - Moon.RAGeo), _
                                    sinD(Sun.DeclGeo) * cosD(Moon.DeclGeo) - cosD(Sun.DeclGeo) * sinD(Moon.DeclGeo) * cosD(Sun.RAGeo - Moon.RAGeo))
                                ' Parallactic-angle form from the Moon's hour angle, declination
                                ' and site latitude. dblQ serves as scratch here, and the final
                                ' Select overwrites it on every non-error path.
                                dblQ = atn2D(sinD(Moon.HourAngGeo), _
                                    tanD(udtLocation.dblLatitude) * cosD(Moon.DeclGeo) - sinD(Moon.DeclGeo) * cosD(Moon.HourAngGeo))
                                ' A wrapped value above 180 has 360 subtracted, so 350 becomes
                                ' -10. cosD gives the same value either way, so only the sign
                                ' convention of dblZ1 changes.
                                dblZ1 = FracCirc(180.0# - dblZ0 - dblQ)
                                If dblZ1 > 180.0# Then
                                    dblZ1 -= 360.0#
                                End If
                                dblRadius = Moon.Radius
                                ' The Moon's centre altitude is shifted by the vertical part of a
                                ' radius at angle dblZ1. With radius 0.25, dblZ1 0 lowers it by
                                ' 0.25, 180 raises it by 0.25 and ±90 leaves it unchanged.
                                dblDarkness = Moon.AltGeo - (dblRadius * cosD(dblZ1)) - Sun.AltGeo

                            Case 1, 3
                                'From Observer

                                dblZ0 = 360.0# - atn2D(cosD(Sun.DeclTopo) * sinD(Sun.RATopo - Moon.RATopo), _
                                    sinD(Sun.DeclTopo) * cosD(Moon.DeclTopo) - cosD(Sun.DeclTopo) * sinD(Moon.DeclTopo) * cosD(Sun.RATopo - Moon.RATopo))
                                dblQ = atn2D(sinD(Moon.HourAngTopo), _
                                    tanD(udtLocation.dblLatitude) * cosD(Moon.DeclTopo) - sinD(Moon.DeclTopo) * cosD(Moon.HourAngTopo))
                                dblZ1 = FracCirc(180.0# - dblZ0 - dblQ)
                                If dblZ1 > 180.0# Then
                                    dblZ1 -= 360.0#
                                End If
                                dblRadius = Moon.Radius
                                ' intMeasFrom 1 takes the bare limb altitude. Value 3 adds
                                ' refraction using weather generated for the instant.
                                If udtMyCriterion.intMeasFrom = 1 Then
                                    dblDarkness = Moon.AltTopo - (dblRadius * cosD(dblZ1)) - Sun.AltGeo
                                Else
                                    'generate weather conditions given date
                                    frmWeather.GetWeatherNow(dblSunRise, udtWeather, blnValid)
                                    If Not blnValid Then
                                        Exit Sub
                                    End If
                                    ' Refraction is evaluated at the limb point's own altitude,
                                    ' not the Moon's centre, and added before the Sun altitude is
                                    ' subtracted.
                                    dblDarkness = Moon.AltTopo - (dblRadius * cosD(dblZ1)) _
                                        + objHBody.Refract(Moon.AltTopo - (dblRadius * cosD(dblZ1)), True, udtWeather, Moon.RefrValid, blnValid) - Sun.AltGeo
                                End If

                        End Select

                    Case 2
                        'measured to edge of Moon's illuminated area

                        Select Case udtMyCriterion.intMeasFrom

                            Case 0, 2
                                'From centre of Earth

                                dblZ0 = 360.0# - atn2D(cosD(Sun.DeclGeo) * sinD(Sun.RAGeo - Moon.RAGeo), _
                                    sinD(Sun.DeclGeo) * cosD(Moon.DeclGeo) - cosD(Sun.DeclGeo) * sinD(Moon.DeclGeo) * cosD(Sun.RAGeo - Moon.RAGeo))
                                dblQ = atn2D(sinD(Moon.HourAngGeo), _
                                    tanD(udtLocation.dblLatitude) * cosD(Moon.DeclGeo) - sinD(Moon.DeclGeo) * cosD(Moon.HourAngGeo))
                                dblZ1 = FracCirc(180.0# - dblZ0 - dblQ)
                                If dblZ1 > 180.0# Then
                                    dblZ1 -= 360.0#
                                End If
                                ' The offset uses the radius scaled by (1 - Phase). For example,
                                ' radius 0.25 and Phase 0.02 give 0.245.
                                dblRadius = Moon.Radius * (1.0# - Moon.Phase)
                                dblDarkness = Moon.AltGeo - (dblRadius * cosD(dblZ1)) - Sun.AltGeo

                            Case 1, 3
                                'From Observer

                                dblZ0 = 360.0# - atn2D(cosD(Sun.DeclTopo) * sinD(Sun.RATopo - Moon.RATopo), _
                                    sinD(Sun.DeclTopo) * cosD(Moon.DeclTopo) - cosD(Sun.DeclTopo) * sinD(Moon.DeclTopo) * cosD(Sun.RATopo - Moon.RATopo))
                                dblQ = atn2D(sinD(Moon.HourAngTopo), _
                                    tanD(udtLocation.dblLatitude) * cosD(Moon.DeclTopo) - sinD(Moon.DeclTopo) * cosD(Moon.HourAngTopo))
                                dblZ1 = FracCirc(180.0# - dblZ0 - dblQ)
                                If dblZ1 > 180.0# Then
                                    dblZ1 -= 360.0#
                                End If
                                dblRadius = Moon.Radius * (1.0# - Moon.Phase)
                                If udtMyCriterion.intMeasFrom = 1 Then
                                    dblDarkness = Moon.AltTopo - (dblRadius * cosD(dblZ1)) - Sun.AltGeo
                                Else
                                    'generate weather conditions given date
                                    frmWeather.GetWeatherNow(dblSunRise, udtWeather, blnValid)
                                    If Not blnValid Then
                                        Exit Sub
                                    End If
                                    dblDarkness = Moon.AltTopo - (dblRadius * cosD(dblZ1)) _
                                        + objHBody.Refract(Moon.AltTopo - (dblRadius * cosD(dblZ1)), True, udtWeather, Moon.RefrValid, blnValid) - Sun.AltGeo
                                End If

                            ' Only this intMeasTo branch rejects unknown intMeasFrom values.
                            Case Else
                                Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                                    "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                        End Select

                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasTo not valid: " & udtMyCriterion.intMeasTo)

                End Select

            Case 3
                'Darkness in terms of background sky brightness

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                ' Takes the natural log of the sky brightness at the Moon's refracted position,
                ' negated, so a brighter sky gives a smaller darkness. A zero result gives
                ' +Infinity and a negative one gives NaN. blnValid is checked only after Log runs.
                dblDarkness = -Log(objSky.BSky(dblSunRise, Moon.AltRefr, Moon.AzTopo, 2, blnValid, False, 0.0#))
                If Not blnValid Then
                    Exit Sub
                End If

            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                    "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

        End Select

        ' The brightness term. Each case fetches the Moon again at the evaluation instant.
        Select Case udtMyCriterion.intBrightness

            Case 0
                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                Select Case udtMyCriterion.intMeasFrom
                    Case 0, 2
                        If Moon.EclElong > 0 Then
                            ' Hours since the phase found by FindPhase. The search start is moved
                            ' back by EclElong × 0.082029411 days, e.g. 10 degrees gives about
                            ' 0.82 day. The day difference is multiplied by 24.
                            dblBrightness = (dblSunRise - FindPhase(dblSunRise - Moon.EclElong * 0.082029411, 0.0#, False, blnValid)) * 24.0#
                            If Not blnValid Then
                                Exit Sub
                            End If
                        Else
                            ' With zero or negative elongation, the search starts at the instant
                            ' itself.
                            dblBrightness = (dblSunRise - FindPhase(dblSunRise, 0.0#, False, blnValid)) * 24.0#
                            If Not blnValid Then
                                Exit Sub
                            End If
                        End If

                    Case 1, 3
                        If Moon.EclElongTopo > 0 Then
                            ' Same as the geocentric branch, but with topocentric elongation and
                            ' True as FindPhase's third argument.
                            dblBrightness = (dblSunRise - FindPhase(dblSunRise - Moon.EclElongTopo * 0.082029411, 0.0#, True, blnValid)) * 24.0#
                            If Not blnValid Then
                                Exit Sub
                            End If
                        Else
                            dblBrightness = (dblSunRise - FindPhase(dblSunRise, 0.0#, True, blnValid)) * 24.0#
                            If Not blnValid Then
                                Exit Sub
                            End If
                        End If

                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                End Select

            Case 1
                'Elongation in degrees

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If
                Select Case udtMyCriterion.intMeasFrom
                    Case 0, 2
                        dblBrightness = Moon.EclElong
                    Case 1, 3
                        dblBrightness = Moon.EclElongTopo
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select
                ' Morning results are negated, so the sign marks evening or morning. Case 2 below
                ' does not do this.
                If Not blnEvening Then
                    dblBrightness = -dblBrightness
                End If

            Case 2
                'Elongation in degrees

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If
                Select Case udtMyCriterion.intMeasFrom
                    Case 0, 2
                        dblBrightness = Moon.ElongationGeo
                    Case 1, 3
                        dblBrightness = Moon.ElongationTopo
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case 3
                'Crescent width in arc minutes

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If
                Select Case udtMyCriterion.intMeasFrom
                    Case 0
                        ' Width is (1 - cos elongation) × radius × 60. For example, elongation 10
                        ' and radius 0.25 give about 0.228.
                        dblBrightness = (1.0# - cosD(Moon.ElongationGeo)) * Moon.Radius * 60
                    Case 1
                        dblBrightness = (1.0# - cosD(Moon.ElongationTopo)) * Moon.Radius * 60
                    Case 2
                        dblBrightness = (1.0# - cosD(Moon.ElongationGeo)) * Moon.Radius * 60
                    Case 3
                        ' Uses the topocentric width field directly, scaled by 60 like the
                        ' computed widths.
                        dblBrightness = Moon.WidthTopo * 60
                    Case Else

                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case 4
                'Illuminated fraction in percent

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                Select Case udtMyCriterion.intMeasFrom
                    Case 0
                        ' Half of (1 - cos elongation) as a percent. For example, elongation 10
                        ' gives about 0.76.
                        dblBrightness = 50.0# * (1.0# - cosD(Moon.ElongationGeo))
                        ' The two optional outputs are written only with intMeasFrom 0 and
                        ' intDarkness 0. Otherwise they keep the caller's values.
                        If udtMyCriterion.intDarkness = 0 Then
                            dblKaraiteIllumAppar = 50.0# * Moon.WidthTopo / Moon.Radius
                            dblKaraiteDistTopo = Moon.DistanceTopo
                        End If
                    Case 1
                        dblBrightness = 50.0# * (1.0# - cosD(Moon.ElongationTopo))
                    Case 2
                        dblBrightness = 50.0# * (1.0# - cosD(Moon.ElongationGeo))
                    Case 3
                        ' The fraction comes from topocentric width over radius instead of
                        ' elongation, so 0.005 over 0.25 gives 1.
                        dblBrightness = 50.0# * Moon.WidthTopo / Moon.Radius
                    Case Else

                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case 5
                'Illuminated fraction in percent scaled by distance

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                Select Case udtMyCriterion.intMeasFrom
                    Case 0
                        ' Divides by distance over 384400. For example, 0.76 at distance 400000
                        ' becomes about 0.73.
                        dblBrightness = ((50.0# * (1.0# - cosD(Moon.ElongationGeo))) / (Moon.DistanceGeo / 384400.0#))
                    Case 1
                        dblBrightness = ((50.0# * (1.0# - cosD(Moon.ElongationTopo))) / (Moon.DistanceTopo / 384400.0#))
                    Case 2
                        dblBrightness = ((50.0# * (1.0# - cosD(Moon.ElongationGeo))) / (Moon.DistanceGeo / 384400.0#))
                    Case 3
                        dblBrightness = (50.0# * Moon.WidthTopo / Moon.Radius) / (Moon.DistanceTopo / 384400.0#)
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                End Select

            Case 6
                'Brightness from the Moon's magnitude

                objHBody.TrueHBody("Moon", dblSunRise, Moon, blnValid)
                If Not blnValid Then
                    Exit Sub
                End If

                ' Exp(-0.25 × magnitude). For example, magnitude -5 gives about 3.49, and
                ' magnitude 0 gives 1.
                dblBrightness = Exp(-0.25 * objHBody.Magnitude("Moon", Moon, dblSunRise, blnValid, 0.0#, 0.0#))
                If Not blnValid Then
                    Exit Sub
                End If

            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                    "udtMyCriterion.intBrightness not valid: " & udtMyCriterion.intBrightness)

        End Select

        ' Combines the terms as V = darkness + k × f(brightness), Q = (V - a) / b and HS = c × Q -
        ' d. The constants are picked by the option pair, and some pairs also depend on
        ' intMeasFrom.
        Select Case udtMyCriterion.intBrightness

            Case 0

                Select Case udtMyCriterion.intDarkness
                    Case 0
                        ' For example, a 40 minute lag and 20 hours give V = 55.4, Q ≈ -0.152 and
                        ' HS ≈ -6.04.
                        dblV = dblDarkness + (0.77 * dblBrightness)
                        dblQ = (dblV - 59.57) / 27.43
                        dblHS = 2.21 * dblQ - 5.7
                    Case 1
                        dblV = dblDarkness + 0.194 * dblBrightness
                        dblQ = (dblV - 14.89) / 6.86
                        dblHS = 2.21 * dblQ - 5.7
                    Case 2
                        dblV = dblDarkness + 0.131 * dblBrightness
                        dblQ = (dblV - 11.03) / 6.03
                        dblHS = 2.68 * dblQ - 6.29
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            Case 1
                Select Case udtMyCriterion.intDarkness
                    Case 0
                        dblV = dblDarkness + 1.95 * dblBrightness
                        dblQ = (dblV - 64.05) / 27.87
                        dblHS = 2.19 * dblQ - 5.93

                    Case 1
                        dblV = dblDarkness + 0.483 * dblBrightness
                        dblQ = (dblV - 15.95) / 6.9
                        dblHS = 2.02 * dblQ - 5.87

                    Case 2
                        dblV = dblDarkness + 0.384 * dblBrightness
                        dblQ = (dblV - 13.65) / 5.31
                        dblHS = 2.2 * dblQ - 5.95

                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            Case 2
                Select Case udtMyCriterion.intDarkness
                    Case 0
                        dblV = dblDarkness + (1.91 * dblBrightness)
                        dblQ = (dblV - 63.72) / 27.69
                        dblHS = (2.21 * dblQ) - 6

                    Case 1
                        dblV = dblDarkness + (0.477 * dblBrightness)
                        dblQ = (dblV - 15.93) / 6.92
                        dblHS = (2.21 * dblQ) - 6

                    Case 2
                        ' Only intMeasFrom 0 takes the first set. Values 1, 2 and 3 take the
                        ' second.
                        If udtMyCriterion.intMeasFrom = 0 Then
                            'Geocentric
                            dblV = dblDarkness + (0.396 * dblBrightness)
                            dblQ = (dblV - 13.89) / 5.31
                            dblHS = (2.2 * dblQ) - 6
                        Else
                            dblV = dblDarkness + (0.359 * dblBrightness)
                            dblQ = (dblV - 12.11) / 5.18
                            dblHS = (2.2 * dblQ) - 6.04
                        End If

                    Case Else

                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            Case 3
                Select Case udtMyCriterion.intDarkness
                    Case 0
                        ' Cases 3 to 5 use the square root of brightness. A negative brightness
                        ' makes V, Q and HS NaN.
                        dblV = dblDarkness + (39.92 * Sqrt(dblBrightness))
                        dblQ = (dblV - 62.19) / 27.38
                        dblHS = (2.18 * dblQ) - 6.02
                    Case 1
                        dblV = dblDarkness + (9.98 * Sqrt(dblBrightness))
                        dblQ = (dblV - 15.55) / 6.84
                        dblHS = (2.18 * dblQ) - 6.03
                    Case 2
                        ' Only intMeasFrom 2 takes the first set. The other frames take the
                        ' second.
                        If udtMyCriterion.intMeasFrom = 2 Then
                            dblV = dblDarkness + (8.52 * Sqrt(dblBrightness))
                            dblQ = (dblV - 14.04) / 5.45
                            dblHS = (1.974 * dblQ) - 5.83
                        Else
                            dblV = dblDarkness + (7.37 * Sqrt(dblBrightness))
                            dblQ = (dblV - 12.16) / 5.19
                            dblHS = (1.9 * dblQ) - 5.84
                        End If
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            Case 4
                Select Case udtMyCriterion.intDarkness
                    Case 0
                        dblV = dblDarkness + 21.83 * Sqrt(dblBrightness)
                        dblQ = (dblV - 63.29) / 27.42
                        dblHS = 2.21 * dblQ - 6
                    Case 1
                        dblV = dblDarkness + 5.19 * Sqrt(dblBrightness)
                        dblQ = (dblV - 15.25) / 6.76
                        dblHS = 2.19 * dblQ - 5.98
                    Case 2
                        dblV = dblDarkness + 3.88 * Sqrt(dblBrightness)
                        dblQ = (dblV - 11.59) / 5.07
                        dblHS = 2.19 * dblQ - 5.97
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            ' Uses the same constants as case 4, even though this brightness is distance scaled.
            Case 5
                Select Case udtMyCriterion.intDarkness
                    Case 0
                        dblV = dblDarkness + 21.83 * Sqrt(dblBrightness)
                        dblQ = (dblV - 63.29) / 27.42
                        dblHS = 2.21 * dblQ - 6
                    Case 1
                        dblV = dblDarkness + 5.19 * Sqrt(dblBrightness)
                        dblQ = (dblV - 15.25) / 6.76
                        dblHS = 2.19 * dblQ - 5.98
                    Case 2
                        dblV = dblDarkness + 3.88 * Sqrt(dblBrightness)
                        dblQ = (dblV - 11.59) / 5.07
                        dblHS = 2.19 * dblQ - 5.97
                    Case Else
                        Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                            "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            ' The only case that ignores intDarkness, and so the only one accepting darkness case
            ' 3.
            Case 6
                dblV = dblDarkness + (0.833 * dblBrightness)
                dblQ = (dblV + 1.8) / 3.06
                ' Q is negated here, so HS moves opposite to V, unlike the other cases.
                dblHS = (-dblQ * 3.7) - 6.9

            Case Else
                Err.Raise(vbObjectError + 1, "cMoon.Criterion", _
                        "udtMyCriterion.intBrightness not valid: " & udtMyCriterion.intBrightness)
        End Select

        ' Keeps the normal path out of the handler below.
        Exit Sub
ErrorHandler:
        ' Errors raised for bad option values are shown to the user and reported through blnValid,
        ' so the caller returns normally.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            ' Any other error is printed with its number and description, then raised again by
            ' number to the caller.
            Dim ErrString(1) As Object
            ErrString(0) = Err.Number
            ErrString(1) = Err.Description
            Debug.Print(TabLayout(ErrString))
            Err.Raise(Err.Number)
        End If

    End Sub
#End Region

End Class

Partial Friend Class clsHBody
    ' Time, obliquity, refraction and the conversion of ecliptic positions into the observer's
    ' sky, for TrueHBody and the routines that use its results.

    ' Earth's equatorial radius, km
    Private Const EarthRadius As Double = 6378.14

    ''' <summary>
    ''' Julian centuries from J2000.0 (1 January 2000, 12h, fix 730120.5) to the fix dblFix.
    ''' </summary>
    Friend Function ToJ2000(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        blnValid = Math.Abs(dblFix) <= 1.0592252E+07
        Return (dblFix - 730120.5) / 36525
    End Function

    ''' <summary>
    ''' Mean obliquity of the ecliptic in degrees, T in Julian centuries from J2000.0 (Meeus,
    ''' Astronomical Algorithms, 22.2).
    ''' </summary>
    Friend Function Eps(ByRef T As Double, ByRef blnValid As Boolean) As Double
        blnValid = Math.Abs(T) < 100
        Return 23.4392911 - T * (0.0130041667 + T * (0.0000001638 - T * 0.0000005036))
    End Function

    ''' <summary>
    ''' True for a body TrueHBody knows: the Sun, the Moon, the five planets and the catalogue's
    ''' stars.
    ''' </summary>
    Friend Function ValidstrHBody(ByRef strHBody As String) As Boolean
        Dim intStar As Short
        Select Case strHBody
            Case "Sun", "Moon", "Mercury", "Venus", "Mars", "Jupiter", "Saturn"
                Return True
        End Select
        If Not blnStarRead Then
            ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
            blnStarRead = True
        End If
        For intStar = 0 To intNStars - 1
            If strHBody = udtStar(intStar).strName(0) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Refraction in degrees. With blnAirless dblAltitude is the true (airless) altitude
    ''' (Saemundsson's formula), otherwise the apparent one (Bennett's formula); both are scaled
    ''' to the pressure and temperature now (Meeus, Astronomical Algorithms, ch. 16). blnRefrValid
    ''' ends True when the refracted altitude is above the sea-level horizon, where the body can be
    ''' seen; below 2 degrees under the horizon the formulas fail, so the value there is held.
    ''' </summary>
    Friend Function Refract(ByRef dblAltitude As Double, ByRef blnAirless As Boolean, ByRef udtWeatherNow As WeatherNow, _
        ByRef blnRefrValid As Boolean, ByRef blnValid As Boolean) As Double
        Dim dblH As Double = Math.Max(dblAltitude, -2)
        Dim dblDip As Double
        blnValid = Math.Abs(dblAltitude) <= 90
        If blnAirless Then
            Refract = 1.02 / tanD(dblH + 10.3 / (dblH + 5.11)) / 60
        Else
            Refract = 1 / tanD(dblH + 7.31 / (dblH + 4.4)) / 60
        End If
        With udtWeatherNow
            Refract *= .dblPressure / 1010 * 283 / (273 + .dblTemperature)
        End With
        ' the sea-level horizon lies below 0 degrees as seen from a height
        dblDip = acosD(EarthRadius / (EarthRadius + Math.Max(udtLocation.dblHeight, 0) / 1000))
        blnRefrValid = dblAltitude + If(blnAirless, Refract, 0) >= -dblDip
    End Function

    ''' <summary>
    ''' From udtHBody's ecliptic longitude, latitude and distance at the UT fix dblFix: right
    ''' ascension, declination, hour angle, altitude and azimuth (from north through east), seen
    ''' from the Earth's centre and from the observer at udtLocation, the topocentric distance and
    ''' ecliptic position, and the altitude with refraction.
    ''' </summary>
    Friend Sub ConvCoords(ByRef udtHBody As HBody, ByRef dblFix As Double, ByRef blnValid As Boolean)
        Dim objLST As New clsLST
        Dim udtWeatherNow As WeatherNow
        Dim dblEps, dblLST, dblU, dblRhoSin, dblRhoCos As Double
        Dim dblX, dblY, dblZ As Double
        Dim dblLat As Double = udtLocation.dblLatitude

        dblEps = Eps(ToJ2000(dblFix, blnValid), blnValid)
        If Not blnValid Then Exit Sub
        dblLST = objLST.FixToLST(dblFix, False, blnValid)
        If Not blnValid Then Exit Sub
        With udtHBody
            ' equatorial coordinates (Meeus 13.3, 13.4)
            .RAGeo = atn2D(sinD(.EclLong) * cosD(dblEps) - tanD(.EclDecl) * sinD(dblEps), cosD(.EclLong))
            .DeclGeo = asinD(sinD(.EclDecl) * cosD(dblEps) + cosD(.EclDecl) * sinD(dblEps) * sinD(.EclLong))
            .HourAngGeo = FracCirc2(dblLST - .RAGeo)
            HorizonPosition(.HourAngGeo, .DeclGeo, .AltGeo, .AzGeo)

            ' the observer's place relative to the Earth's centre, in Earth radii (Meeus ch. 11)
            dblU = atn2D(0.99664719 * sinD(dblLat), cosD(dblLat))
            dblRhoSin = 0.99664719 * sinD(dblU) + udtLocation.dblHeight / 6378140 * sinD(dblLat)
            dblRhoCos = cosD(dblU) + udtLocation.dblHeight / 6378140 * cosD(dblLat)
            ' the body seen from there, in a frame turning with the hour angle
            dblX = .DistanceGeo * cosD(.DeclGeo) * cosD(.HourAngGeo) - EarthRadius * dblRhoCos
            dblY = .DistanceGeo * cosD(.DeclGeo) * sinD(.HourAngGeo)
            dblZ = .DistanceGeo * sinD(.DeclGeo) - EarthRadius * dblRhoSin
            .DistanceTopo = Math.Sqrt(dblX * dblX + dblY * dblY + dblZ * dblZ)
            .HourAngTopo = FracCirc2(atn2D(dblY, dblX))
            .DeclTopo = asinD(dblZ / .DistanceTopo)
            .RATopo = FracCirc(dblLST - .HourAngTopo)
            HorizonPosition(.HourAngTopo, .DeclTopo, .AltTopo, .AzTopo)
            ' back to the ecliptic (Meeus 13.1, 13.2)
            .EclLongTopo = atn2D(sinD(.RATopo) * cosD(dblEps) + tanD(.DeclTopo) * sinD(dblEps), cosD(.RATopo))
            .EclDeclTopo = asinD(sinD(.DeclTopo) * cosD(dblEps) - cosD(.DeclTopo) * sinD(dblEps) * sinD(.RATopo))

            frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid)
            If Not blnValid Then Exit Sub
            .AltRefr = .AltTopo + Refract(.AltTopo, True, udtWeatherNow, .RefrValid, blnValid)
        End With
    End Sub

    ' altitude and azimuth (from north through east) for an hour angle and a declination
    Private Sub HorizonPosition(ByVal dblHourAngle As Double, ByVal dblDecl As Double, ByRef dblAlt As Double, ByRef dblAz As Double)
        Dim dblLat As Double = udtLocation.dblLatitude
        dblAlt = asinD(sinD(dblLat) * sinD(dblDecl) + cosD(dblLat) * cosD(dblDecl) * cosD(dblHourAngle))
        dblAz = atn2D(-cosD(dblDecl) * sinD(dblHourAngle), sinD(dblDecl) * cosD(dblLat) - cosD(dblDecl) * cosD(dblHourAngle) * sinD(dblLat))
    End Sub
    ''' <summary>
    ''' True when strHBody's apparition on the day lngFix is an evening one: at that day's local
    ''' evening (18h mean solar time) it stands east of the Sun in ecliptic longitude, so it sets
    ''' after the Sun; for the Moon, after conjunction.
    ''' </summary>
    Friend Function EveningSight(ByRef strHBody As String, ByRef lngFix As Integer, ByRef blnValid As Boolean) As Boolean
        Dim udtHBody As HBody
        TrueHBody(strHBody, lngFix + 0.75 - udtLocation.dblLongitude / 360, udtHBody, blnValid)
        Return udtHBody.EclElong > 0
    End Function

    ''' <summary>
    ''' The probability search Visibility makes with HBProbVis between the UT fixes dblT0 and
    ''' dblT1. With dblPTarget above 1 it finds the greatest probability, from intNIntegrals
    ''' samples and then a golden-section search about the best one; otherwise the moment the
    ''' probability crosses dblPTarget, by bisection. Both stop when the probability is known to
    ''' dblResolution, or the interval is under ten seconds. dblTOut is the moment found; the
    ''' probability there is returned.
    ''' </summary>
    Friend Function FindP(ByRef strHBody As String, ByRef dblT0 As Double, ByRef dblT1 As Double, ByRef dblPTarget As Double, _
        ByRef blnValid As Boolean, ByRef dblResolution As Double, ByRef dblTOut As Double) As Double
        Const dblGolden As Double = 0.381966011250105
        Const dblShortest As Double = 0.0001
        Dim dblA, dblB, dblTa, dblTb, dblPa, dblPb, dblP As Double
        Dim intI As Short
        If dblPTarget > 1 Then
            dblTOut = dblT0
            FindP = -1
            For intI = 0 To intNIntegrals
                dblTa = dblT0 + (dblT1 - dblT0) * intI / intNIntegrals
                dblPa = HBProbVis(strHBody, dblTa, blnValid)
                If Not blnValid Then Exit Function
                If dblPa > FindP Then
                    FindP = dblPa
                    dblTOut = dblTa
                End If
            Next
            dblA = Math.Max(dblT0, dblTOut - (dblT1 - dblT0) / intNIntegrals)
            dblB = Math.Min(dblT1, dblTOut + (dblT1 - dblT0) / intNIntegrals)
            Do While dblB - dblA > dblShortest
                dblTa = dblA + dblGolden * (dblB - dblA)
                dblTb = dblB - dblGolden * (dblB - dblA)
                dblPa = HBProbVis(strHBody, dblTa, blnValid)
                If Not blnValid Then Exit Function
                dblPb = HBProbVis(strHBody, dblTb, blnValid)
                If Not blnValid Then Exit Function
                If Math.Max(dblPa, dblPb) > FindP Then
                    FindP = Math.Max(dblPa, dblPb)
                    dblTOut = If(dblPa > dblPb, dblTa, dblTb)
                End If
                If Math.Abs(dblPa - dblPb) < dblResolution Then Exit Do
                If dblPa > dblPb Then dblB = dblTb Else dblA = dblTa
            Loop
        Else
            ' the probability is below the target at one end and above it at the other
            dblA = dblT0
            dblB = dblT1
            dblPa = HBProbVis(strHBody, dblA, blnValid) - dblPTarget
            If Not blnValid Then Exit Function
            Do
                dblTOut = (dblA + dblB) / 2
                dblP = HBProbVis(strHBody, dblTOut, blnValid)
                If Not blnValid Then Exit Function
                If Math.Abs(dblP - dblPTarget) < dblResolution Or dblB - dblA < dblShortest Then Exit Do
                If (dblP - dblPTarget < 0) = (dblPa < 0) Then dblA = dblTOut Else dblB = dblTOut
            Loop
            FindP = dblP
        End If
    End Function
End Class

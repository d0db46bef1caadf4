Option Strict Off
Option Explicit On

''' <summary>
''' The sky as the eye meets it: the sea-level horizon, the extinction of a body's light, the
''' luminance of the sky at any point, and the probability that a body is seen against it.
''' </summary>
Friend Class clsSky
    ' THE MODEL. One published model is used throughout: B. E. Schaefer's model of atmospheric
    ' extinction, sky brightness and the visual threshold, as set out in
    '   Schaefer, B. E. 1993, "Astronomy and the limits of vision", Vistas in Astronomy 36, 311, and
    '   Schaefer, B. E. 1998, "To the visual limits", Sky & Telescope, May 1998 (with its program),
    ' whose threshold law is Hecht's with the constants of
    '   Schaefer, B. E. 1990, "Telescopic limiting magnitudes", Publ. Astron. Soc. Pacific 102, 212.
    ' Its parts, with the names they have in Main.BSkySave (the global udtBSky):
    '   extinction coefficients, magnitudes per air mass, for Rayleigh scattering (dblKR), aerosols
    '   (dblKA), ozone (dblKOz) and water vapour (dblKW), from the height, latitude, humidity,
    '   temperature and season (the Sun's right ascension);
    '   air masses of the line of sight (dblX), of the Moon (dblXM) and of the Sun (dblXS);
    '   the sky as the sum of the night sky (dblBNightBase), moonlight (dblBMoonBase, with the
    '   Moon's magnitude dblMoonMag and its distance dblRhoM from the point), and twilight
    '   (dblBTwiBase, with the Sun's altitude dblSunAlt) or daylight (dblBDayBase, with the
    '   Sun's distance dblRhoS, and dblRhoS2 its square), whichever is smaller, as in
    '   Schaefer's program; dblZ is the zenith distance of the point.
    ' The "Base" terms are the parts that do not depend on the extinction coefficient; the
    ' luminance is found by applying the coefficient to them.
    '
    ' THE BAND. The Short argument that follows the azimuth (or the fix) is the index of the
    ' model's wavelength band: 0 = U, 1 = B, 2 = V, 3 = R, 4 = I (Schaefer's five bands, here
    ' counted from 0). The program asks for 2, V, the band of the visual magnitudes and of the
    ' eye's threshold. Luminances in cd/m² are only strictly luminances in V.
    '
    ' UNITS. Schaefer's sky brightness is in his band units, of which 1.11E-15 make a nanolambert
    ' (nL) in V; 1 nL = 1E-5 / π cd/m². Angles are in degrees, azimuths from north through east.
    '
    ' ERRORS. An invalid argument raises vbObjectError + 1 with the member's name as the source;
    ' the member's handler shows it and sets blnValid to False. Other errors are passed on.

    Private Const NBands As Short = 5                       ' U, B, V, R, I
    Private Const BandV As Short = 2                        ' the visual band
    Private Const SchaeferPerNL As Double = 1.11E-15        ' Schaefer's units in one nanolambert
    Private Const CdM2PerNL As Double = 0.00001 / Math.PI   ' cd/m² in one nanolambert
    Private Const XHorizon As Double = 40                   ' the sky air mass at the horizon, 1 / 0.025
    Private Const RhoMin As Double = 0.25                   ' closest distance (°) to the Sun or Moon that the scattering terms take
    Private Const EarthRadius As Double = 6378.14           ' km, as in clsHBody
    Private Const OzoneLayer As Double = 20                 ' height of the ozone layer, km (Schaefer)
    Private Const LumSwitch As Double = 1500                ' nL: above it the eye sees with cones (photopic), below with rods
    Private Const NoPeripheral As Double = 30               ' a peripheral magnitude this faint or fainter means "none"

    ' The spread of the threshold, in magnitudes. Schaefer's model gives the threshold itself;
    ' to turn it into a probability this class lets an observer's threshold differ from the
    ' model's by a normal error, with values adopted here, of the size of the scatter of naked-
    ' eye limits between observers and nights. SigmaObserver is the spread over observers and
    ' occasions; an individual observer (udtObserver.blnOverall False) has the smaller spread
    ' IndividualFactor times it, and a threshold shifted by udtObserver.dblLevel of those
    ' spreads (positive for a better observer), in the same way as clsHBody.Visibility treats the
    ' criterion's spread. SigmaK is the uncertainty of the extinction per air mass: the
    ' extinction of the day is never known better, so it widens the spread toward the horizon.
    Private Const SigmaObserver As Double = 0.5
    Private Const IndividualFactor As Double = 0.86
    Private Const SigmaK As Double = 0.05

    ' Schaefer's band data (U, B, V, R, I)
    Private Shared ReadOnly dblWaveLength() As Double = {0.365, 0.44, 0.55, 0.7, 0.9}      ' µm
    Private Shared ReadOnly dblZeroMag() As Double = {-10.93, -10.45, -11.05, -11.9, -12.7} ' zero points of the brightness unit
    Private Shared ReadOnly dblOzone() As Double = {0.0, 0.0, 0.031, 0.008, 0.0}             ' ozone extinction, mag per air mass
    Private Shared ReadOnly dblWater() As Double = {0.074, 0.045, 0.031, 0.02, 0.015}       ' water vapour extinction
    Private Shared ReadOnly dblNightSky() As Double = {8.0E-14, 7.0E-14, 1.0E-13, 1.0E-13, 3.0E-13} ' dark sky at the zenith, above the air
    Private Shared ReadOnly dblMoonColour() As Double = {1.36, 0.91, 0.0, -0.76, -1.17}     ' the Moon's magnitude in the band less its V
    Private Shared ReadOnly dblSunMag() As Double = {-25.96, -26.09, -26.74, -27.26, -27.55} ' the Sun's magnitude in the band

    ' The Sun and Moon for the last fix and place asked for. Callers make a new clsSky for each
    ' use, so these are shared; they are refilled when the fix, the place or the weather changes.
    Private Shared mblnHave As Boolean
    Private Shared mdblHaveFix, mdblHaveLat, mdblHaveLong, mdblHaveHeight As Double
    Private Shared mudtHaveWeather As WeatherNow
    Private Shared mudtSun As HBody
    Private Shared mblnHaveMoon As Boolean      ' the Moon below has been found for this fix and place
    Private Shared mudtMoon As HBody
    Private Shared mdblMoonV As Double          ' the Moon's V magnitude, when it is above the horizon
    Private Shared mlngHave As Integer          ' counts the refills

    ' the last luminance BSky gave, reused when it is asked for the same thing again
    Private Shared mblnLast As Boolean
    Private Shared mdblLastFix, mdblLastAlt, mdblLastAz, mdblLastSetK, mdblLastLum As Double
    Private Shared mintLastBand As Short
    Private Shared mblnLastSetK As Boolean
    Private Shared mlngLastHave As Integer

    '********************************* The horizon *********************************

    ''' <summary>
    ''' The true (airless) altitude, in degrees and negative, at which a body's centre stands when
    ''' it appears on the sea-level horizon seen from the height udtLocation.dblHeight: minus the
    ''' dip of the horizon, minus the astronomical refraction of a ray seen at that dip. The dip
    ''' is the geometric one, acos(R / (R + h)), shrunk by terrestrial refraction to
    ''' √(1 − k) of it, with the coefficient k = 503 P / T² (0.0343 − 0.0065) for the standard
    ''' lapse rate (P in mbar, T in kelvin; about 0.17 at sea level). The refraction is
    ''' clsHBody.Refract's for that apparent altitude, so at a height of 0 m or below (the
    ''' astronomical horizon, no dip) the result is minus clsHBody.Refract(0): about −0.57° at
    ''' 1010 mbar and 10 °C; at 728 m, 932 mbar and 17.5 °C it is −1.49° (dip 0.80°, refraction
    ''' 0.70°).
    ''' </summary>
    Friend Function SeaLevelHorizon(ByRef udtWeatherNow As WeatherNow, ByRef blnValid As Boolean) As Double
        Const LapseRate As Double = 0.0065          ' K/m, the standard atmosphere
        Dim dblKelvin, dblKTerr, dblDip As Double
        Dim blnRefrValid As Boolean
        Dim objHBody As New clsHBody

        On Error GoTo ErrHndl
        blnValid = True
        With udtWeatherNow
            If Double.IsNaN(.dblPressure) Or Double.IsNaN(.dblTemperature) Or .dblPressure < 0 Or .dblTemperature <= -273 Then
                Err.Raise(vbObjectError + 1, "clsSky.SeaLevelHorizon", "Invalid weather: " & .dblPressure & " mbar, " & .dblTemperature & " °C")
            End If
            dblKelvin = 273.15 + .dblTemperature
            dblDip = 0
            If udtLocation.dblHeight > 0 Then
                ' the coefficient of terrestrial refraction, kept to the range where the dip
                ' formula holds
                dblKTerr = 503 * .dblPressure / Square(dblKelvin) * (0.0343 - LapseRate)
                If dblKTerr > 0.5 Then dblKTerr = 0.5
                dblDip = acosD(EarthRadius / (EarthRadius + udtLocation.dblHeight / 1000)) * Math.Sqrt(1 - dblKTerr)
            End If
        End With
        ' the refraction at the apparent altitude of the horizon
        Return -dblDip - objHBody.Refract(-dblDip, False, udtWeatherNow, blnRefrValid, blnValid)
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    '********************************* Extinction *********************************

    ''' <summary>
    ''' The extinction, in magnitudes, of light from the altitude dblAlt (degrees, topocentric
    ''' and airless) at the UT fix dblFix in the band intBand (2 = V): Schaefer's
    ''' ΔM = kR·XG + kA·XA + kOz·XO + kW·XG, each coefficient with the air mass of its own layer
    ''' (gas, aerosol, ozone). About 0.2 to 0.35 at the zenith, growing to some 10 to 20 at the
    ''' horizon; below the horizon the horizon's value. The model's air is the same in every
    ''' direction, so dblAz is not used.
    ''' </summary>
    Friend Function DeltaM(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef intBand As Short, ByRef blnValid As Boolean) As Double
        Dim udtWeatherNow As WeatherNow
        Dim dblKR, dblKA, dblKOz, dblKW, dblZ As Double

        On Error GoTo ErrHndl
        blnValid = True
        CheckArguments("clsSky.DeltaM", dblFix, intBand)
        CheckAltitude("clsSky.DeltaM", dblAlt)
        Conditions(dblFix, False, udtWeatherNow, blnValid) : If Not blnValid Then Exit Function
        KParts(intBand, mudtSun.RATopo, udtWeatherNow, dblKR, dblKA, dblKOz, dblKW)
        dblZ = ZenithDistance(90 - dblAlt)
        Return dblKR * AirMassGas(dblZ) + dblKA * AirMassAerosol(dblZ) + dblKOz * AirMassOzone(dblZ) + dblKW * AirMassGas(dblZ)
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' The extinction coefficients (the "K constants") of the band intBand at the UT fix dblFix,
    ''' with the season given by the Sun's right ascension dblRA (degrees), and what goes with
    ''' them:
    ''' dblCosI, the cosine of the Sun's zenith distance (its incidence on the ground), from its
    ''' hour angle dblHA and its declination, found from dblRA as the Sun is on the ecliptic;
    ''' dblZ, the zenith distance 90 − dblAltRefr of the body whose refracted altitude is
    ''' dblAltRefr; dblX, the air mass of the line of sight at dblZ; dblW, the total zenith
    ''' extinction K = kR + kA + kOz + kW, magnitudes per air mass.
    ''' When blnStore is True the four coefficients are also put in udtBSky (dblKR, dblKA,
    ''' dblKOz, dblKW).
    ''' </summary>
    Friend Sub GetK(ByRef dblFix As Double, ByRef intBand As Short, ByRef dblRA As Double, ByRef dblHA As Double, _
        ByRef dblCosI As Double, ByRef dblZ As Double, ByRef dblX As Double, ByRef dblW As Double, _
        ByRef dblAltRefr As Double, ByRef blnValid As Boolean, ByRef blnStore As Boolean)
        Dim udtWeatherNow As WeatherNow
        Dim dblKR, dblKA, dblKOz, dblKW, dblEps, dblDecl, dblLat As Double
        Dim objHBody As New clsHBody

        On Error GoTo ErrHndl
        blnValid = True
        CheckArguments("clsSky.GetK", dblFix, intBand)
        CheckAltitude("clsSky.GetK", dblAltRefr)
        If Double.IsNaN(dblRA) Or Double.IsNaN(dblHA) Then
            Err.Raise(vbObjectError + 1, "clsSky.GetK", "Invalid position of the Sun: " & dblRA & ", " & dblHA)
        End If
        frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid) : If Not blnValid Then Exit Sub
        KParts(intBand, dblRA, udtWeatherNow, dblKR, dblKA, dblKOz, dblKW)
        dblW = dblKR + dblKA + dblKOz + dblKW
        dblZ = 90 - dblAltRefr
        dblX = AirMassSky(ZenithDistance(dblZ))

        ' the Sun's declination on the ecliptic from its right ascension: tan δ = sin α tan ε,
        ' with the mean obliquity of the date
        dblEps = objHBody.Eps(objHBody.ToJ2000(dblFix, blnValid), blnValid)
        dblDecl = Math.Atan(sinD(dblRA) * tanD(dblEps)) * RADCON
        dblLat = udtLocation.dblLatitude
        dblCosI = sinD(dblLat) * sinD(dblDecl) + cosD(dblLat) * cosD(dblDecl) * cosD(dblHA)

        If blnStore Then
            udtBSky.dblKR = dblKR
            udtBSky.dblKA = dblKA
            udtBSky.dblKOz = dblKOz
            udtBSky.dblKW = dblKW
        End If
        Exit Sub

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Sub

    ''' <summary>
    ''' Air masses (the "HA" values: how many zenith thicknesses of air the light crosses) for
    ''' the body whose zenith distance is dblZenith without refraction and dblZenithRefr with
    ''' it (degrees): dblHA0, the air mass of the line of sight along the airless zenith
    ''' distance; dblHAR, the same along the refracted one, the path the light takes; dblHA1,
    ''' the aerosol air mass along the refracted path (Schaefer's XA: the low, hazy layer, whose
    ''' thickness varies most). The sky air mass is Schaefer's 1 / (cos Z + 0.025 e^(−11 cos Z)),
    ''' 1 at the zenith and 40 at the horizon and below it. Zenith distances from −1° to 181°
    ''' are accepted and taken within 0° to 90°. The air masses do not depend on the fix or the
    ''' band; both are checked only.
    ''' </summary>
    Friend Sub GetX(ByRef dblFix As Double, ByRef intBand As Short, ByRef dblZenith As Double, ByRef dblZenithRefr As Double, _
        ByRef dblHA0 As Double, ByRef dblHAR As Double, ByRef dblHA1 As Double, ByRef blnValid As Boolean)

        On Error GoTo ErrHndl
        blnValid = True
        CheckArguments("clsSky.GetX", dblFix, intBand)
        If Double.IsNaN(dblZenith) Or Double.IsNaN(dblZenithRefr) Or dblZenith < -1 Or dblZenith > 181 Or dblZenithRefr < -1 Or dblZenithRefr > 181 Then
            Err.Raise(vbObjectError + 1, "clsSky.GetX", "Invalid zenith distance: " & dblZenith & ", " & dblZenithRefr)
        End If
        dblHA0 = AirMassSky(ZenithDistance(dblZenith))
        dblHAR = AirMassSky(ZenithDistance(dblZenithRefr))
        dblHA1 = AirMassAerosol(ZenithDistance(dblZenithRefr))
        Exit Sub

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Sub

    '********************************* The sky *********************************

    ''' <summary>
    ''' The luminance of the sky, in cd/m² (always above 0), at the altitude dblAlt and azimuth
    ''' dblAz (degrees) at the UT fix dblFix in the band intBand (2 = V), for the weather now at
    ''' udtLocation: Schaefer's night sky + moonlight (when the Moon is up) + the smaller of
    ''' twilight and daylight. When blnSetK is True, dblSetK (magnitudes per air mass, above 0)
    ''' replaces the band's total extinction coefficient that the model finds, as when it has
    ''' been measured; callers that want the model's own pass False and 0.
    ''' The terms are kept in udtBSky; asked again for the same fix, point, band and coefficient,
    ''' with the place and weather unchanged, the saved luminance is returned.
    ''' </summary>
    Friend Function BSky(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef intBand As Short, _
        ByRef blnValid As Boolean, ByRef blnSetK As Boolean, ByRef dblSetK As Double) As Double
        Dim udtWeatherNow As WeatherNow
        Dim dblKR, dblKA, dblKOz, dblKW, dblK, dblYear As Double
        Dim dblScatter, dblC, dblBNight, dblBMoon, dblBTwi, dblBDay, dblB As Double

        On Error GoTo ErrHndl
        blnValid = True
        CheckArguments("clsSky.BSky", dblFix, intBand)
        CheckAltitude("clsSky.BSky", dblAlt)
        If Double.IsNaN(dblAz) Or Double.IsInfinity(dblAz) Then
            Err.Raise(vbObjectError + 1, "clsSky.BSky", "Invalid azimuth: " & dblAz)
        End If
        If blnSetK And Not (dblSetK > 0 And dblSetK < 100) Then
            Err.Raise(vbObjectError + 1, "clsSky.BSky", "Invalid extinction coefficient: " & dblSetK)
        End If
        Conditions(dblFix, True, udtWeatherNow, blnValid) : If Not blnValid Then Exit Function

        If mblnLast AndAlso mlngLastHave = mlngHave AndAlso mdblLastFix = dblFix AndAlso mdblLastAlt = dblAlt _
            AndAlso mdblLastAz = dblAz AndAlso mintLastBand = intBand AndAlso mblnLastSetK = blnSetK _
            AndAlso (Not blnSetK OrElse mdblLastSetK = dblSetK) Then
            Return mdblLastLum
        End If
        mblnLast = False

        KParts(intBand, mudtSun.RATopo, udtWeatherNow, dblKR, dblKA, dblKOz, dblKW)
        dblK = dblKR + dblKA + dblKOz + dblKW
        If blnSetK Then dblK = dblSetK

        With udtBSky
            .dblFixSave = dblFix
            .dblAltSave = dblAlt
            .dblAzSave = dblAz
            .dblKR = dblKR
            .dblKA = dblKA
            .dblKOz = dblKOz
            .dblKW = dblKW
            .dblZ = ZenithDistance(90 - dblAlt)
            .dblX = AirMassSky(.dblZ)

            ' the Sun: its altitude, its air mass and its distance from the point
            .dblSunAlt = mudtSun.AltTopo
            .dblXS = AirMassSky(ZenithDistance(90 - mudtSun.AltTopo))
            .dblRhoS = Math.Max(AngularDistance(dblAlt, dblAz, mudtSun.AltTopo, mudtSun.AzTopo), RhoMin)
            .dblRhoS2 = Square(.dblRhoS)

            ' the Moon, which lights the sky only when it is up
            .dblRhoM = Math.Max(AngularDistance(dblAlt, dblAz, mudtMoon.AltTopo, mudtMoon.AzTopo), RhoMin)
            If mudtMoon.AltTopo > 0 Then
                .dblXM = AirMassSky(90 - mudtMoon.AltTopo)
                .dblMoonMag = mdblMoonV + dblMoonColour(intBand)
                .dblBMoonBase = 10 ^ (-0.4 * (.dblMoonMag - dblZeroMag(intBand) + 43.27))
            Else
                .dblXM = XHorizon
                .dblMoonMag = 0
                .dblBMoonBase = 0
            End If

            ' the night sky at the zenith above the air, with the 11-year solar cycle (maxima
            ' about 1992 + 11 n), and its growth toward the horizon
            dblYear = 2000 + (dblFix - 730120) / 365.2425
            .dblBNightBase = dblNightSky(intBand) * (1 + 0.3 * Math.Cos(TwoPi * (dblYear - 1992) / 11)) _
                * (0.4 + 0.6 / Math.Sqrt(1 - 0.96 * Square(sinD(.dblZ))))
            ' twilight: falls by a magnitude per degree of the Sun's depression
            .dblBTwiBase = 10 ^ (-0.4 * (dblSunMag(intBand) - dblZeroMag(intBand) + 32.5 - .dblSunAlt)) * (100 / .dblRhoS)
            ' daylight
            .dblBDayBase = 10 ^ (-0.4 * (dblSunMag(intBand) - dblZeroMag(intBand) + 43.27))

            ' the extinction applied: the night sky is dimmed by the air along the line of sight,
            ' the scattered light grows with the fraction of light the air there scatters
            dblScatter = 1 - 10 ^ (-0.4 * dblK * .dblX)
            dblBNight = .dblBNightBase * 10 ^ (-0.4 * dblK * .dblX)
            dblBMoon = 0
            If .dblBMoonBase > 0 Then
                dblC = 10 ^ (-0.4 * dblK * .dblXM)
                dblBMoon = .dblBMoonBase * dblScatter * (ScatterFunction(.dblRhoM) * dblC + 440000 * (1 - dblC))
            End If
            dblBTwi = .dblBTwiBase * 10 ^ (0.4 * .dblZ / (360 * dblK)) * dblScatter
            dblC = 10 ^ (-0.4 * dblK * .dblXS)
            dblBDay = .dblBDayBase * dblScatter * (ScatterFunction(.dblRhoS) * dblC + 440000 * (1 - dblC))
        End With

        dblB = dblBNight + Math.Min(dblBTwi, dblBDay) + dblBMoon
        ' a floor keeps the luminance above 0 however dark the sky is made
        BSky = Math.Max(dblB / SchaeferPerNL * CdM2PerNL, 1.0E-30)

        mdblLastFix = dblFix
        mdblLastAlt = dblAlt
        mdblLastAz = dblAz
        mintLastBand = intBand
        mblnLastSetK = blnSetK
        mdblLastSetK = dblSetK
        mdblLastLum = BSky
        mlngLastHave = mlngHave
        mblnLast = True
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    '********************************* Seeing *********************************

    ''' <summary>
    ''' The probability, 0 to 1, that a body at the altitude dblAlt and azimuth dblAz (degrees,
    ''' topocentric) is seen at the UT fix dblFix, when the light of it that direct vision
    ''' gathers has the magnitude dblFovMag and the light peripheral vision gathers dblPerMag,
    ''' both already corrected for extinction. dblCosI is the cosine of the Sun's zenith distance
    ''' and dblHA0 the air mass of the line of sight (from GetK and GetX).
    ''' The limiting magnitude for the sky luminance B there (BSky in V, in nL) is Schaefer's
    ''' m = −16.57 − 2.5 log10 I with Hecht's threshold I = c (1 + √(k B))² (foot-candles):
    ''' c = 10^−9.8, k = 10^−1.9 for rods (scotopic), c = 10^−8.35, k = 10^−5.9 for cones
    ''' (photopic). Direct vision uses whichever the eye is adapted to: cones above 1500 nL, rods
    ''' below, as in Schaefer. Peripheral vision is rod vision, so it uses the scotopic law at any
    ''' B; it counts only while the Sun is below the horizon (dblCosI at or below 0): with the Sun
    ''' up the eye is light-adapted and its rods give nothing. A peripheral magnitude of 30 or
    ''' fainter (100000, as for the planets and stars) means no peripheral light.
    ''' The observer's threshold scatters normally about the model's: σ = 0.5 mag over
    ''' observers (udtObserver.blnOverall True); an individual observer has 0.86 of that spread,
    ''' and a threshold moved by udtObserver.dblLevel times it (positive: a better observer). To
    ''' this adds in quadrature the uncertainty of the day's extinction, 0.05 mag per air mass.
    ''' The body is seen when either kind of vision sees it; the two share the observer and the
    ''' air, so the result is the larger of the two probabilities.
    ''' </summary>
    Friend Function ProbVis(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef dblFovMag As Double, _
        ByRef dblPerMag As Double, ByRef dblCosI As Double, ByRef dblHA0 As Double, ByRef blnValid As Boolean) As Double
        Dim intBand As Short = BandV
        Dim dblBNL, dblSigmaObs, dblShift, dblSigma, dblZ, dblProbFov, dblProbPer As Double

        On Error GoTo ErrHndl
        blnValid = True
        ProbVis = 0
        If Double.IsNaN(dblFovMag) Or Double.IsNaN(dblPerMag) Then
            Err.Raise(vbObjectError + 1, "clsSky.ProbVis", "Invalid magnitude: " & dblFovMag & ", " & dblPerMag)
        End If
        If Double.IsNaN(dblCosI) Or Math.Abs(dblCosI) > 1.000001 Then
            Err.Raise(vbObjectError + 1, "clsSky.ProbVis", "Invalid cosine of the Sun's zenith distance: " & dblCosI)
        End If
        If Double.IsNaN(dblHA0) Or dblHA0 < 0.999 Or dblHA0 > 1000 Then
            Err.Raise(vbObjectError + 1, "clsSky.ProbVis", "Invalid air mass: " & dblHA0)
        End If

        dblBNL = BSky(dblFix, dblAlt, dblAz, intBand, blnValid, False, 0) / CdM2PerNL
        If Not blnValid Then Exit Function

        If udtObserver.blnOverall Then
            dblSigmaObs = SigmaObserver
            dblShift = 0
        Else
            dblSigmaObs = SigmaObserver * IndividualFactor
            dblShift = udtObserver.dblLevel * dblSigmaObs
        End If
        dblSigma = Math.Sqrt(Square(dblSigmaObs) + Square(SigmaK * dblHA0))

        dblZ = (LimitingMagnitude(dblBNL, False) + dblShift - dblFovMag) / dblSigma
        dblProbFov = Norm(dblZ, blnValid) : If Not blnValid Then Exit Function
        dblProbPer = 0
        If dblPerMag < NoPeripheral And dblCosI <= 0 Then
            dblZ = (LimitingMagnitude(dblBNL, True) + dblShift - dblPerMag) / dblSigma
            dblProbPer = Norm(dblZ, blnValid) : If Not blnValid Then Exit Function
        End If
        Return Math.Max(dblProbFov, dblProbPer)
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' The width, in degrees, that a thin crescent must have to be useful for detection against
    ''' a sky of luminance dblLuminance (cd/m²): half the eye's minimum angle of resolution
    ''' there, so that a crescent counts where its full width (twice this) is at least one
    ''' resolution element; thinner parts toward the cusps are not seen as a band. The angle of
    ''' resolution follows the classic measurements of acuity against background luminance
    ''' (König 1897; Shlaer 1937) as MAR = 0.5′ (1 + L^−0.3), L in cd/m²: about 0.55′ in
    ''' daylight, 1′ near 1 cd/m², 2′ near 0.03 cd/m², 7′ under a dark sky, held at 60′ at most.
    ''' A luminance of 0 or below is taken as the darkest. For example 100 cd/m² gives 0.31′,
    ''' 0.0052°.
    ''' </summary>
    Friend Function UsefulWidth(ByRef dblLuminance As Double) As Double
        Const MARMax As Double = 60                 ' arcmin
        Dim dblMAR As Double

        On Error GoTo ErrHndl
        If Double.IsNaN(dblLuminance) Then
            Err.Raise(vbObjectError + 1, "clsSky.UsefulWidth", "Invalid luminance: " & dblLuminance)
        End If
        If dblLuminance > 0 Then
            dblMAR = Math.Min(0.5 * (1 + dblLuminance ^ -0.3), MARMax)
        Else
            dblMAR = MARMax
        End If
        Return dblMAR / 2 / 60
        Exit Function

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            Return MARMax / 2 / 60
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    '********************************* The model's parts *********************************

    ' Schaefer's extinction coefficients of the band, magnitudes per air mass, at the place
    ' udtLocation in the weather udtWeatherNow, in the season given by the Sun's right ascension
    ' dblSunRA (degrees): Rayleigh scattering falls with height (scale height 8.2 km) and goes
    ' as λ^−4; aerosols fall with height (1.5 km), grow with the humidity, go as λ^−1.3 and are
    ' a third higher in the local summer; ozone varies with latitude and season; water vapour
    ' grows with the humidity and temperature. The humidity term has no limit at saturation, so
    ' the humidity is held at 99 % at most.
    Private Sub KParts(ByRef intBand As Short, ByRef dblSunRA As Double, ByRef udtWeatherNow As WeatherNow, _
        ByRef dblKR As Double, ByRef dblKA As Double, ByRef dblKOz As Double, ByRef dblKW As Double)
        Dim dblWave As Double = dblWaveLength(intBand) / 0.55
        Dim dblHeight As Double = udtLocation.dblHeight
        Dim dblLat As Double = udtLocation.dblLatitude / RADCON      ' radians, as Schaefer's formula has it
        Dim dblRA As Double = dblSunRA / RADCON
        Dim dblRH As Double = Math.Min(Math.Max(udtWeatherNow.dblHumidity, 0), 99)

        dblKR = 0.1066 * Math.Exp(-dblHeight / 8200) * dblWave ^ -4
        dblKA = 0.1 * dblWave ^ -1.3 * Math.Exp(-dblHeight / 1500)
        If dblRH > 0 Then dblKA *= (1 - 0.32 / Math.Log(dblRH / 100)) ^ 1.33
        dblKA *= 1 + 0.33 * Math.Sign(dblLat) * Math.Sin(dblRA)
        dblKOz = dblOzone(intBand) * (3 + 0.4 * (dblLat * Math.Cos(dblRA) - Math.Cos(3 * dblLat))) / 3
        dblKW = dblWater(intBand) * 0.94 * (dblRH / 100) * Math.Exp(udtWeatherNow.dblTemperature / 15) * Math.Exp(-dblHeight / 8200)
    End Sub

    ' The Sun (and, when blnMoon, the Moon with its magnitude if it is up) at the UT fix dblFix,
    ' and the weather then, found again only when the fix, the place or the weather has changed.
    Private Sub Conditions(ByRef dblFix As Double, ByVal blnMoon As Boolean, ByRef udtWeatherNow As WeatherNow, ByRef blnValid As Boolean)
        Dim objHBody As clsHBody
        Dim udtBody As HBody

        frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid) : If Not blnValid Then Exit Sub
        If Not (mblnHave AndAlso mdblHaveFix = dblFix AndAlso mdblHaveLat = udtLocation.dblLatitude _
            AndAlso mdblHaveLong = udtLocation.dblLongitude AndAlso mdblHaveHeight = udtLocation.dblHeight _
            AndAlso mudtHaveWeather.dblTemperature = udtWeatherNow.dblTemperature _
            AndAlso mudtHaveWeather.dblPressure = udtWeatherNow.dblPressure _
            AndAlso mudtHaveWeather.dblHumidity = udtWeatherNow.dblHumidity) Then
            mblnHave = False
            objHBody = New clsHBody
            objHBody.TrueHBody("Sun", dblFix, udtBody, blnValid) : If Not blnValid Then Exit Sub
            mudtSun = udtBody
            mdblHaveFix = dblFix
            mdblHaveLat = udtLocation.dblLatitude
            mdblHaveLong = udtLocation.dblLongitude
            mdblHaveHeight = udtLocation.dblHeight
            mudtHaveWeather = udtWeatherNow
            mblnHaveMoon = False
            mlngHave = If(mlngHave = Integer.MaxValue, 0, mlngHave + 1)
            mblnHave = True
        End If
        If blnMoon And Not mblnHaveMoon Then
            objHBody = New clsHBody
            objHBody.TrueHBody("Moon", dblFix, udtBody, blnValid) : If Not blnValid Then Exit Sub
            If udtBody.AltTopo > 0 Then
                mdblMoonV = objHBody.Magnitude("Moon", udtBody, dblFix, blnValid) : If Not blnValid Then Exit Sub
            Else
                mdblMoonV = 0
            End If
            mudtMoon = udtBody
            mblnHaveMoon = True
        End If
    End Sub

    ' Schaefer's scattering function of the angle dblRho (degrees) from the Sun or Moon: the
    ' aureole, aerosol (Mie) scattering and Rayleigh scattering.
    Private Shared Function ScatterFunction(ByVal dblRho As Double) As Double
        Return 62000000.0 / Square(dblRho) + 10 ^ (6.15 - dblRho / 40) + 10 ^ 5.36 * (1.06 + Square(cosD(dblRho)))
    End Function

    ' the air mass of the line of sight (for the sky), at the zenith distance dblZ (0 to 90°)
    Private Shared Function AirMassSky(ByVal dblZ As Double) As Double
        Dim dblCos As Double = cosD(dblZ)
        If dblZ >= 90 Then Return XHorizon
        Return 1 / (dblCos + 0.025 * Math.Exp(-11 * dblCos))
    End Function

    ' the air mass of the gases (Rayleigh scattering, water vapour)
    Private Shared Function AirMassGas(ByVal dblZ As Double) As Double
        Dim dblCos As Double = If(dblZ >= 90, 0, cosD(dblZ))
        Return 1 / (dblCos + 0.0286 * Math.Exp(-10.5 * dblCos))
    End Function

    ' the air mass of the aerosols
    Private Shared Function AirMassAerosol(ByVal dblZ As Double) As Double
        Dim dblCos As Double = If(dblZ >= 90, 0, cosD(dblZ))
        Return 1 / (dblCos + 0.0123 * Math.Exp(-24.5 * dblCos))
    End Function

    ' the air mass of the ozone layer, a thin shell 20 km up
    Private Shared Function AirMassOzone(ByVal dblZ As Double) As Double
        Dim dblSin As Double = If(dblZ >= 90, 1, sinD(dblZ))
        Return 1 / Math.Sqrt(1 - Square(dblSin / (1 + OzoneLayer / EarthRadius)))
    End Function

    ' a zenith distance kept to 0..90°: below the horizon the model takes the horizon's values
    Private Shared Function ZenithDistance(ByVal dblZ As Double) As Double
        Return Math.Min(Math.Max(dblZ, 0), 90)
    End Function

    ' the angle (degrees) between two points of the sky given by altitude and azimuth
    Private Shared Function AngularDistance(ByVal dblAlt1 As Double, ByVal dblAz1 As Double, ByVal dblAlt2 As Double, ByVal dblAz2 As Double) As Double
        Return acosD(sinD(dblAlt1) * sinD(dblAlt2) + cosD(dblAlt1) * cosD(dblAlt2) * cosD(dblAz1 - dblAz2))
    End Function

    ' Schaefer's limiting magnitude for a point source against the sky luminance dblBNL (nL):
    ' the law of the rods when blnRods or below 1500 nL, otherwise that of the cones
    Private Shared Function LimitingMagnitude(ByVal dblBNL As Double, ByVal blnRods As Boolean) As Double
        Dim dblC, dblK As Double
        If blnRods Or dblBNL < LumSwitch Then
            dblC = 10 ^ -9.8
            dblK = 10 ^ -1.9
        Else
            dblC = 10 ^ -8.35
            dblK = 10 ^ -5.9
        End If
        Return -16.57 - 2.5 * Math.Log10(dblC * Square(1 + Math.Sqrt(dblK * Math.Max(dblBNL, 0))))
    End Function

    ' raises the error for a fix or band out of range
    Private Shared Sub CheckArguments(ByVal strSource As String, ByVal dblFix As Double, ByVal intBand As Short)
        If Double.IsNaN(dblFix) OrElse Math.Abs(dblFix) > FixMax Then
            Err.Raise(vbObjectError + 1, strSource, "Date out of range: " & dblFix)
        End If
        If intBand < 0 Or intBand >= NBands Then
            Err.Raise(vbObjectError + 1, strSource, "Invalid band: " & intBand & " (0 = U, 1 = B, 2 = V, 3 = R, 4 = I)")
        End If
    End Sub

    ' raises the error for an altitude out of range; a degree is allowed beyond ±90 for a
    ' refracted altitude, which the model then takes as ±90
    Private Shared Sub CheckAltitude(ByVal strSource As String, ByVal dblAlt As Double)
        If Double.IsNaN(dblAlt) OrElse Math.Abs(dblAlt) > 91 Then
            Err.Raise(vbObjectError + 1, strSource, "Invalid altitude: " & dblAlt)
        End If
    End Sub

End Class

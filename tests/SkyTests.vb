Imports System.Text.RegularExpressions

Public Class SkyTests
    ' Rise, set, coordinates, magnitude and the sky model, through the clsHBody members the
    ' main window's Calculate menu calls.

    Private objHBody As New clsHBody
    Private objSky As New clsSky

    Public Sub New()
        Start()
    End Sub

    ' a place given by coordinates, its zone set by hand, in a plain standard climate
    Private Sub PlaceAt(ByVal dblLatitude As Double, ByVal dblLongitude As Double, ByVal dblHeight As Double, ByVal dblTZ As Double)
        With udtLocation
            .blnNameValid = False
            .dblLatitude = dblLatitude
            .dblLongitude = dblLongitude
            .dblHeight = dblHeight
            .dblTZ = dblTZ
            .blnDSTAuto = False
            .blnDST = False
        End With
        udtWeather.udtClimate = New Climate
        udtWeather.udtClimate.udtPressure.dblMean = 1010
        udtWeather.udtClimate.udtTemperature.dblMean = 10
        udtWeather.udtClimate.udtHumidity.dblMean = 50
        frmMain.InputChanged()
    End Sub

    ' the first angle written as d°m's" after strLabel in strText, in degrees
    Private Function Angle(ByVal strText As String, ByVal strLabel As String) As Double
        Dim objMatch As Match = Regex.Match(strText, Regex.Escape(strLabel) & " (-?)(\d+)°(\d+)'([\d.]+)""")
        Assert.True(objMatch.Success, strText)
        Angle = CDbl(objMatch.Groups(2).Value) + CDbl(objMatch.Groups(3).Value) / 60 + CDbl(objMatch.Groups(4).Value) / 3600
        If objMatch.Groups(1).Value = "-" Then Angle = -Angle
    End Function

    <Fact>
    Public Sub RiseAndSetOfVenusAgreeWithMeeus15a()
        ' Boston, 1988 March 20: Venus rises at 12h25m and sets at 2h55m UT (Meeus, Astronomical
        ' Algorithms, example 15.a); the set is that of the local evening of 19 March
        Dim blnValid As Boolean
        PlaceAt(42.3333, -71.0833, 0, -5)
        udtTime.enmTimeType = TimeType.utc
        dblDate = Fix(1988, 3, 20)
        dblTime = 0.5
        Assert.Contains("Rise of Venus (apparent: upper limb, with refraction): 12:25 UT", objHBody.Rise("Venus", blnValid))
        dblDate = Fix(1988, 3, 19)
        Assert.Contains("Set of Venus (apparent: upper limb, with refraction): 02:55 UT", objHBody.HBSet("Venus", blnValid))
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub ASetNearMidnightIsOneThatHappens()
        ' Jerusalem: the Moon sets about midnight after 24 March 2026 and Sirius about midnight
        ' before 21 March 2026, where the search moves its estimate a day
        Dim blnValid, blnNeverRises, blnNeverSets, blnRefrValid As Boolean
        Dim dblSet As Double
        Dim udtBody As HBody
        Dim udtWeatherNow As WeatherNow
        PlaceAt(31.776, 35.234, 0, 2)
        For Each strBody As String In {"Moon", "Sirius"}
            objHBody.RiseSet(strBody, If(strBody = "Moon", Fix(2026, 3, 24), Fix(2026, 3, 21)), True, dblSet, True, blnNeverRises, blnNeverSets, blnValid)
            Assert.True(blnValid)
            ' then the upper limb, lifted by refraction, is on the horizon
            objHBody.TrueHBody(strBody, dblSet, udtBody, blnValid)
            frmWeather.GetWeatherNow(dblSet, udtWeatherNow, blnValid)
            Assert.InRange(udtBody.AltTopo + udtBody.Radius + objHBody.Refract(0, False, udtWeatherNow, blnRefrValid, blnValid), -0.05, 0.05)
        Next
    End Sub

    <Fact>
    Public Sub TheMoonsWatchRunsFromItsRiseToItsSet()
        ' at 70 degrees north on 16 May 2026 the Moon's rise is taken a day earlier for an
        ' evening apparition and its set is still two days on, so the set is taken on the rise's
        ' day: dusk (slot 4) is a rise and dawn (slot 5) the set that follows within the day
        Dim blnEvening, blnEasy, blnNotVisible, blnValid As Boolean
        Dim dblQ, dblProbVis As Double
        Dim dblT(5) As Double
        Dim udtBefore, udtAfter As HBody
        PlaceAt(70, 35.234, 0, 2)
        objHBody.Visibility("Moon", Fix(2026, 5, 16), blnEvening, dblQ, dblT, blnEasy, blnNotVisible, dblProbVis, blnValid, False, True)
        Assert.True(blnValid)
        Assert.InRange(dblT(5) - dblT(4), 0, 1)
        objHBody.TrueHBody("Moon", dblT(4) - 0.01, udtBefore, blnValid)
        objHBody.TrueHBody("Moon", dblT(4) + 0.01, udtAfter, blnValid)
        Assert.True(udtAfter.AltTopo > udtBefore.AltTopo)
    End Sub

    <Fact>
    Public Sub TheMoonTransitsWhereItsHourAngleIsNought()
        ' Jerusalem, 3 January 2026: the first estimate of the Moon's transit lies more than half a
        ' day before noon, so the transit a day later is worked out too and the nearer one kept
        Dim blnValid As Boolean
        Dim dblTransit As Double
        Dim udtMoon As HBody
        Dim objLST As New clsLST
        PlaceAt(31.776, 35.234, 0, 2)
        objHBody.Meridian("Moon", Fix(2026, 1, 3), 0, dblTransit, blnValid, 0)
        Assert.True(blnValid)
        objHBody.TrueHBody("Moon", dblTransit, udtMoon, blnValid)
        Assert.InRange(FracCirc2(objLST.FixToLST(dblTransit, False, blnValid) - udtMoon.RATopo), -1, 1)
    End Sub

    <Fact>
    Public Sub AStarThatNeverSetsSaysSo()
        ' Deneb, declination +45°, at latitude 51.5° N
        Dim blnValid As Boolean
        Dim blnNeverRises, blnNeverSets As Boolean
        Dim dblTime As Double
        PlaceAt(51.5, 0, 0, 0)
        dblDate = Fix(2026, 6, 1)
        Assert.StartsWith("No set of Deneb", objHBody.HBSet("Deneb", blnValid))
        objHBody.RiseSet("Deneb", Fix(2026, 6, 1), True, dblTime, True, blnNeverRises, blnNeverSets, blnValid)
        Assert.True(blnNeverSets)
        Assert.False(blnNeverRises)
        ' and Canopus, declination -53°, never rises there
        objHBody.RiseSet("Canopus", Fix(2026, 6, 1), False, dblTime, True, blnNeverRises, blnNeverSets, blnValid)
        Assert.True(blnNeverRises)
    End Sub

    <Fact>
    Public Sub CoordinatesOfTheMoonAndVenusAgreeWithMeeus()
        Dim blnValid As Boolean
        PlaceAt(31.776, 35.234, 728, 2)
        ' the Moon, 1992 April 12, 0h: longitude 133.1627 (47.a; with nutation 133.1673)
        dblDate = Fix(1992, 4, 12)
        dblTime = 0
        Assert.InRange(Angle(objHBody.EclipticCoordinates("Moon", blnValid), "Longitude"), 133.15, 133.18)
        ' Venus, 1992 December 20, 0h: right ascension 316.17°, declination -18.889° (33.a)
        dblDate = Fix(1992, 12, 20)
        Dim strText As String = objHBody.EquatorialCoordinates("Venus", blnValid)
        Assert.InRange(Angle(strText, "="), 316.17 - 0.02, 316.17 + 0.02)
        Assert.InRange(Angle(strText, "Latitude/declination"), -18.889 - 0.02, -18.889 + 0.02)
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub TheSunIsUpByDayAndDownByNight()
        Dim blnValid As Boolean
        PlaceAt(31.776, 35.234, 728, 2)
        dblDate = Fix(2026, 6, 21)
        dblTime = 0.4
        Dim strDay As String = objHBody.HorizonCoordinates("Sun", blnValid)
        Assert.InRange(Angle(strDay, "Altitude"), 75, 82)
        Assert.Contains("Altitude with atmospheric refraction", strDay)
        Assert.Contains("Probability of seeing it", objHBody.MagText("Sun", blnValid))
        dblTime = 0.9
        Assert.True(Angle(objHBody.HorizonCoordinates("Sun", blnValid), "Altitude") < -30)
        Assert.Contains("below the horizon", objHBody.MagText("Sun", blnValid))
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub RefractionAndTheSeaLevelHorizon()
        Dim blnValid, blnRefrValid As Boolean
        Dim udtWeatherNow As WeatherNow
        PlaceAt(31.776, 35.234, 0, 2)
        frmWeather.GetWeatherNow(Fix(2026, 1, 1), udtWeatherNow, blnValid)
        ' about 34' at the apparent horizon, none at the zenith, less in thinner air
        Assert.InRange(objHBody.Refract(0, False, udtWeatherNow, blnRefrValid, blnValid), 0.55, 0.6)
        Assert.InRange(objHBody.Refract(90, True, udtWeatherNow, blnRefrValid, blnValid), -0.001, 0.001)
        Assert.InRange(objSky.SeaLevelHorizon(udtWeatherNow, blnValid), -0.6, -0.55)
        udtLocation.dblHeight = 728
        Assert.True(objSky.SeaLevelHorizon(udtWeatherNow, blnValid) < -1.3)
        ' a body 1° below the horizon can be seen from 728 m, not 3° below
        objHBody.Refract(-1, True, udtWeatherNow, blnRefrValid, blnValid)
        Assert.True(blnRefrValid)
        objHBody.Refract(-3, True, udtWeatherNow, blnRefrValid, blnValid)
        Assert.False(blnRefrValid)
    End Sub

    <Fact>
    Public Sub SkyBrightnessByDayInTwilightAndAtNight()
        ' Jerusalem, 20 March 2026, looking north-east 40° up: noon, the Sun 5° down, midnight
        Dim blnValid As Boolean
        PlaceAt(31.776, 35.234, 0, 2)
        Dim dblNoon As Double = Fix(2026, 3, 20) + 0.4
        Dim dblDay As Double = objSky.BSky(dblNoon, 40, 45, 2, blnValid, False, 0)
        Dim dblTwilight As Double = objSky.BSky(Fix(2026, 3, 20) + 0.667, 40, 45, 2, blnValid, False, 0)
        Dim dblNight As Double = objSky.BSky(Fix(2026, 3, 20) + 0.9, 40, 45, 2, blnValid, False, 0)
        Assert.InRange(dblDay, 1000, 20000)
        Assert.InRange(dblTwilight, 0.1, 100)
        Assert.InRange(dblNight, 0.00001, 0.001)
        ' extinction grows toward the horizon
        Assert.True(objSky.DeltaM(dblNoon, 5, 45, 2, blnValid) > 5 * objSky.DeltaM(dblNoon, 90, 45, 2, blnValid))
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub TheSunDimsByTheShareOfItsDiscTheMoonCovers()
        ' the annular eclipse of 15 January 2010 from Male, Maldives: at 7:28 UT the Moon's disc
        ' (radius 0.2492 degrees) lies inside the Sun's (0.2710), so 1 - (0.2492 / 0.2710)^2 =
        ' 15.4% of the Sun shows, 2.03 magnitudes fainter than the uncovered Sun's -26.77; at 6:30
        ' UT the centres are 0.2353 degrees apart and the discs overlap in a lens that leaves
        ' 59.2% showing, 0.57 magnitudes fainter
        Dim blnValid As Boolean
        Dim udtSun As HBody
        PlaceAt(4.17, 73.51, 0, 5)
        Dim dblFix As Double = Fix(2010, 1, 15) + 7.4667 / 24
        objHBody.TrueHBody("Sun", dblFix, udtSun, blnValid)
        Assert.InRange(objHBody.Magnitude("Sun", udtSun, dblFix, blnValid), -26.77 + 2.03 - 0.05, -26.77 + 2.03 + 0.05)
        dblFix = Fix(2010, 1, 15) + 6.5 / 24
        objHBody.TrueHBody("Sun", dblFix, udtSun, blnValid)
        Assert.InRange(objHBody.Magnitude("Sun", udtSun, dblFix, blnValid), -26.77 + 0.57 - 0.05, -26.77 + 0.57 + 0.05)
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub TheMoonsMagnitudeComesFromTheMoonMagTable()
        ' near full moon (2026 March 3) and near first quarter (2026 March 25)
        Dim blnValid As Boolean
        Dim udtMoon As HBody
        PlaceAt(31.776, 35.234, 0, 2)
        blnMoonMagRead = False
        dblDate = Fix(2026, 3, 3)
        dblTime = 0.5
        objHBody.TrueHBody("Moon", dblDate + dblTime, udtMoon, blnValid)
        Assert.InRange(objHBody.Magnitude("Moon", udtMoon, dblDate + dblTime, blnValid), -13, -12.3)
        dblDate = Fix(2026, 3, 25)
        objHBody.TrueHBody("Moon", dblDate + dblTime, udtMoon, blnValid)
        Assert.InRange(objHBody.Magnitude("Moon", udtMoon, dblDate + dblTime, blnValid), -10.6, -9.4)
        Assert.True(blnValid)
    End Sub
End Class

Public Class PositionTests
    ' Worked examples from J. Meeus, Astronomical Algorithms (2nd ed., 1998); the fix is taken
    ' as dynamical time, as TrueHBody takes it.

    Private objHBody As New clsHBody

    Public Sub New()
        Start()
    End Sub

    Private Function Body(ByVal strHBody As String, ByVal dblFix As Double) As HBody
        Dim blnValid As Boolean
        objHBody.TrueHBody(strHBody, dblFix, Body, blnValid)
        Assert.True(blnValid)
    End Function

    <Fact>
    Public Sub DistanceAndSizeOfTheMoon()
        ' as the main window's Calculate menu runs it for the chosen body at the date and time in use
        Dim blnValid As Boolean
        dblDate = Fix(1992, 4, 12)
        dblTime = 0
        Dim strText As String = objHBody.DistSize("Moon", blnValid)
        Assert.True(blnValid)
        Assert.StartsWith("The Moon: distance and size" & vbCrLf & "Geocentric distance: 36840", strText)
        Assert.Contains("Angular radius: 16'", strText)
    End Sub

    <Fact>
    Public Sub TheMoonAgreesWithMeeus47a()
        ' 1992 April 12, 0h: longitude 133.162655, latitude -3.229126, distance 368409.7 km
        Dim udtMoon As HBody = Body("Moon", Fix(1992, 4, 12))
        Assert.InRange(udtMoon.EclLong, 133.162655 - 0.02, 133.162655 + 0.02)
        ' as the Sun's: nutation -0.00478 sin(274.400656) and a constant -0.00569 for aberration
        Assert.InRange(udtMoon.EclLong, 133.161731 - 0.0005, 133.161731 + 0.0005)
        Assert.InRange(udtMoon.EclDecl, -3.229126 - 0.02, -3.229126 + 0.02)
        Assert.InRange(udtMoon.DistanceGeo, 368409.7 - 20, 368409.7 + 20)
    End Sub

    <Fact>
    Public Sub TheSunAndVenusAgreeWithMeeus()
        ' 25.b: 1992 October 13, 0h: apparent longitude 199.906060, R 0.99760775 AU
        Dim udtSun As HBody = Body("Sun", Fix(1992, 10, 13))
        Assert.InRange(udtSun.EclLong, 199.90606 - 0.002, 199.90606 + 0.002)
        Assert.InRange(udtSun.DistanceGeo / 149597870.7, 0.99760775 - 0.00001, 0.99760775 + 0.00001)
        ' 33.a: 1992 December 20, 0h, with light time: longitude 313.08102, latitude -2.08474,
        ' distance 0.910947 AU (the example's longitude has aberration and nutation, 0.01 degree)
        Dim udtVenus As HBody = Body("Venus", Fix(1992, 12, 20))
        Assert.InRange(udtVenus.EclLong, 313.08102 - 0.02, 313.08102 + 0.02)
        Assert.InRange(udtVenus.EclDecl, -2.08474 - 0.01, -2.08474 + 0.01)
        Assert.InRange(udtVenus.DistanceGeo / 149597870.7, 0.910947 - 0.00002, 0.910947 + 0.00002)
        ' lit fraction (1 + cos i) / 2 with phase angle i from Meeus 41.a's method: 0.647 here
        Assert.InRange(udtVenus.Phase, 0.62, 0.67)
    End Sub

    <Fact>
    Public Sub TheMoonsElongationAtAnEclipseIsTheSeparationOfTheCentres()
        ' the total eclipse of 2009 July 22, 2:48, seen from 24.2 N 144.1 E on its path: the
        ' centres are about 0.1 degree apart from the Earth's centre and from the place, where
        ' the short-distance formula (Meeus 17.2) must give what the full one gives
        With udtLocation
            .blnNameValid = False
            .dblLatitude = 24.2
            .dblLongitude = 144.1
        End With
        frmMain.InputChanged()
        Dim udtMoon As HBody = Body("Moon", Fix(2009, 7, 22) + 2.8 / 24)
        Dim udtSun As HBody = Body("Sun", Fix(2009, 7, 22) + 2.8 / 24)
        Dim dblGeo As Double = Separation(udtMoon.RAGeo, udtMoon.DeclGeo, udtSun.RAGeo, udtSun.DeclGeo)
        Dim dblTopo As Double = Separation(udtMoon.RATopo, udtMoon.DeclTopo, udtSun.RATopo, udtSun.DeclTopo)
        Assert.InRange(udtMoon.ElongationGeo, dblGeo - 0.0005, dblGeo + 0.0005)
        Assert.InRange(udtMoon.ElongationTopo, dblTopo - 0.0005, dblTopo + 0.0005)
        Assert.True(dblGeo < 0.18 And dblTopo < 0.18)
    End Sub

    ' the angle between two directions by the haversine formula, in degrees
    Private Function Separation(ByVal dblRA1 As Double, ByVal dblDecl1 As Double, ByVal dblRA2 As Double, ByVal dblDecl2 As Double) As Double
        Separation = 2 * asinD(Math.Sqrt(Square(sinD((dblDecl1 - dblDecl2) / 2)) + cosD(dblDecl1) * cosD(dblDecl2) * Square(sinD((dblRA1 - dblRA2) / 2))))
    End Function

    <Fact>
    Public Sub AStarStandsAtItsCatalogueplaceAtJ2000AndFarAway()
        Dim udtSirius As HBody = Body("Sirius", 730120.5)
        Assert.InRange(udtSirius.RAGeo, 101.287 - 0.01, 101.287 + 0.01)
        Assert.InRange(udtSirius.DeclGeo, -16.716 - 0.01, -16.716 + 0.01)
        Assert.InRange(udtSirius.DistanceGeo / 30856775670286.6, 2.6, 2.7)
        Assert.Equal(1.0, udtSirius.Phase)
    End Sub

    <Fact>
    Public Sub AnUnknownBodyIsRefused()
        Dim blnValid As Boolean
        Dim udtBody As HBody
        Dim intShown As Integer = intMessages
        objHBody.TrueHBody("Vulcan", Fix(2026, 1, 1), udtBody, blnValid)
        Assert.False(blnValid)
        Assert.Equal(intShown + 1, intMessages)
        Assert.False(objHBody.ValidstrHBody("Vulcan"))
    End Sub
End Class

Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class clsPlanet

    '   Purpose : Heliocentric positions of the Earth and the planets from the VSOP87D series

    Private Const AUKM As Double = 149597870.7      ' kilometres in an astronomical unit
    Private Const FIXJ2000 As Double = 730120.5     ' fix of J2000.0, 2000 January 1.5
    Private Const DAYSMILLENNIUM As Double = 365250.0# ' days in a Julian millennium

    '/* HelioPlanet procedure */
    ' Given a planet ("Earth", "Mercury", "Venus", "Mars", "Jupiter" or "Saturn") and a fix, taken as
    ' dynamical time, returns the heliocentric ecliptic longitude dblL (0 to 360 degrees) and latitude
    ' dblB (degrees), referred to the ecliptic and equinox of date, and the radius vector dblR (km).
    ' The planet's series is read from VSOP87D.dat the first time it is needed, and the last
    ' result for each planet is kept in udtEarthSave ... udtSaturnSave (L and B in degrees, R in AU),
    ' which is returned as it is when the same fix comes again.
    Friend Sub HelioPlanet(ByRef strPlanet As String, ByRef dblFix As Double, ByRef dblL As Double, _
                           ByRef dblB As Double, ByRef dblR As Double, ByRef blnValid As Boolean)

        On Error GoTo CatchErr
        blnValid = True

        Select Case strPlanet
            Case "Earth" : SumVSOP(strPlanet, dblFix, udtEarth, blnEarth, udtEarthSave)
                dblL = udtEarthSave.L : dblB = udtEarthSave.B : dblR = udtEarthSave.R * AUKM
            Case "Mercury" : SumVSOP(strPlanet, dblFix, udtMercury, blnMercury, udtMercurySave)
                dblL = udtMercurySave.L : dblB = udtMercurySave.B : dblR = udtMercurySave.R * AUKM
            Case "Venus" : SumVSOP(strPlanet, dblFix, udtVenus, blnVenus, udtVenusSave)
                dblL = udtVenusSave.L : dblB = udtVenusSave.B : dblR = udtVenusSave.R * AUKM
            Case "Mars" : SumVSOP(strPlanet, dblFix, udtMars, blnMars, udtMarsSave)
                dblL = udtMarsSave.L : dblB = udtMarsSave.B : dblR = udtMarsSave.R * AUKM
            Case "Jupiter" : SumVSOP(strPlanet, dblFix, udtJupiter, blnJupiter, udtJupiterSave)
                dblL = udtJupiterSave.L : dblB = udtJupiterSave.B : dblR = udtJupiterSave.R * AUKM
            Case "Saturn" : SumVSOP(strPlanet, dblFix, udtSaturn, blnSaturn, udtSaturnSave)
                dblL = udtSaturnSave.L : dblB = udtSaturnSave.B : dblR = udtSaturnSave.R * AUKM
            Case Else
                Err.Raise(vbObjectError + 1, "clsPlanet.HelioPlanet", "Invalid planet name: " & CStr(strPlanet))
        End Select

        Exit Sub

' Only vbObjectError + 1 becomes a message and a False flag; any other error is printed and raised
' again with its number, so the caller has to handle it.
CatchErr:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print( _
                    VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Sub
    End Sub

    ' Fills udtSave with the planet's position at dblFix (L and B in degrees, R in AU), reading the
    ' series first if blnRead is False. A save record holding this fix is left as it is; a record
    ' that was never filled has R = 0 and is never taken as a result.
    Private Sub SumVSOP(ByRef strPlanet As String, ByRef dblFix As Double, ByRef udtVSOP As VSOP, _
                        ByRef blnRead As Boolean, ByRef udtSave As HelioPlanetSave)
        Dim objHBody As clsHBody
        Dim dblTau As Double            ' Julian millennia from J2000.0

        If Not blnRead Then
            objHBody = New clsHBody
            objHBody.ReadHBody(strPlanet, udtVSOP, lngMoonLR, lngMoonB, udtStar)
            blnRead = True
        ElseIf dblFix = udtSave.Fix And udtSave.R > 0.0# Then
            Exit Sub
        End If

        dblTau = (dblFix - FIXJ2000) / DAYSMILLENNIUM
        udtSave.L = FracCirc(SumSeries(udtVSOP.L, udtVSOP.NL, dblTau) * RADCON)
        udtSave.B = SumSeries(udtVSOP.B, udtVSOP.NB, dblTau) * RADCON
        udtSave.R = SumSeries(udtVSOP.R, udtVSOP.NR, dblTau)
        udtSave.Fix = dblFix
    End Sub

    ' Sums one coordinate: the sum over the powers i of tau^i times the sum of the terms
    ' A * cos(B + C * tau) of power i, evaluated from the highest power down (Horner's scheme).
    Private Function SumSeries(ByRef udtSeries() As Vector, ByVal intNPow As Short, ByVal dblTau As Double) As Double
        Dim dblTotal As Double = 0.0#
        Dim dblPower As Double
        Dim intP As Short, intT As Short

        For intP = intNPow - 1 To 0 Step -1
            dblPower = 0.0#
            With udtSeries(intP)
                For intT = 0 To .N - 1
                    dblPower = dblPower + .A(intT) * Math.Cos(.B(intT) + .C(intT) * dblTau)
                Next intT
            End With
            dblTotal = dblTotal * dblTau + dblPower
        Next intP
        Return dblTotal
    End Function

End Class

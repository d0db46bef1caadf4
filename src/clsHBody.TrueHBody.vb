' Computes the position record of one named body for the time value dblFix: the Sun, the Moon,
' five planets, or any star in the udtStar table. Each branch builds ecliptic longitude, latitude
' and geocentric distance, then hands them to ConvCoords for the equatorial and observer-relative
' fields. Every branch except the Sun then calls this routine for the Sun to derive elongation,
' phase and apparent size. Sun and Moon results are cached in udtSunSave and udtMoonSave, keyed on
' the fix and gated by blnChangedInput, and ReadHBody loads the coefficient and star tables on
' first use. Every result is range-checked at the end, and a failed check clears blnValid.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Class clsHBody

    '   Purpose : Calculate the true heavenly body position

    '/* TrueHBody procedure */
    Friend Sub TrueHBody(ByRef strHBody As String, ByRef dblFix As Double, ByRef udtHBody As HBody, ByRef blnValid As Boolean)
        Dim alpha As Double
        Dim m_ As Double, A2 As Double
        Dim x As Short

        Dim objMoon As clsMoon
        Dim objPlanet As clsPlanet

        Dim BodyDiam As Double, T As Double, u As Double, W As Double
        Dim d_ As Double
        Dim Einc As Double

        ' Holds 1, Ecc and Ecc squared, indexed by the absolute multiplier of M in a Moon series
        ' row, so every such multiplier must lie between -2 and 2 or the index fails.
        Dim arrCoeff(2) As Double
        Dim A As Double, dxs As Double, dys As Double, DistSunBody As Double
        ' In the planet branch EarthX, EarthY and EarthZ receive the Earth's heliocentric
        ' longitude, latitude and radius. In the star branch the same variables hold the star's
        ' moved rectangular coordinates.
        Dim dzs As Double, EarthX As Double, EarthY As Double, EarthZ As Double, EEqx As Double
        Dim EEqy As Double, EEqZ As Double
        Dim JL As Double, L_ As Double, Elong_ As Double, A3 As Double
        Dim Mean As Double, M As Double, F As Double, L1 As Double, Ecc As Double, total As Double
        Dim ZetaA As Double, Zee As Double, ThetaA As Double
        ' c receives the Sun's record from a recursive call and is the reference for elongation,
        ' Sun distance and phase.
        Dim c As HBody
        Dim tot As Double, totp As Double, v As Double, x1 As Double, y1 As Double, y2 As Double


        objPlanet = New clsPlanet
        objMoon = New clsMoon
        ' The handler is installed first, so errors from the range checks below and from called
        ' routines all reach CatchErr. blnValid starts True and is cleared only by the handler or
        ' by a helper that fails.
        On Error GoTo CatchErr
        blnValid = True

        ' This first pass only sets the disk diameter used for apparent radius. For a star it only
        ' verifies that the name exists, because the star branch uses the catalog's own dblDiam.
        Select Case strHBody
            Case "Sun"
                '//* Set radii of the bodies
                BodyDiam = 1392000.0#
            Case "Mercury"
                BodyDiam = 4880.0#
            Case "Venus"
                BodyDiam = 12103.6
            Case "Moon"
                BodyDiam = 3476.0#
            Case "Mars"
                BodyDiam = 6790.0#
            Case "Jupiter"
                BodyDiam = 116600.0#
            Case "Saturn"
                BodyDiam = 100000.0#
            Case Else
                '' Get parameters for the selected star

                x = 0
                ' The linear search stops at the last index even when nothing matches, so the
                ' comparison after the loop decides whether the name was found.
                While x < intNStars - 1 And strHBody <> udtStar(x).strName(0)
                    x += 1
                End While

                If strHBody <> udtStar(x).strName(0) Then
                    ' The handler turns this into a message box and blnValid = False, and the Sub
                    ' returns without filling udtHBody.
                    Err.Raise(vbObjectError + 1, _
                              "cHBody.TrueHBody", _
                              "Invalid heavenly body name: " & CStr(strHBody))
                End If
        End Select

        ' Rejects fixes beyond the same bound that the final checks apply to udtHBody.Fix.
        If Abs(dblFix) > 1.0592252E+07 Then
            Err.Raise(vbObjectError + 1, _
                      "cHBody.TrueHBody", _
                      "Magnitude of dblFix too large: " & CStr(dblFix))
        End If

        Select Case strHBody
            Case "Sun"
                '//  Use special value for the sun for speed
                If blnEarth = False Then GoTo SunOut
                ' The cached Sun is reused only when blnEarth is True, inputs are unchanged, and
                ' the fix equals the cached Fix and is nonzero. A zero fix therefore always
                ' recomputes.
                If blnChangedInput = True Then GoTo SunOut
                '   Input has changed
                If dblFix <> udtSunSave.Fix Then GoTo SunOut
                '   Fix has changed
                If dblFix = 0.0# Then GoTo SunOut
                '    invalid fix
                CopyHBody(udtSunSave, udtHBody)

                ' Skips the computation, but the range checks at the end still run on the cached
                ' copy.
                GoTo SunDone
SunOut:

                ' Compute the T (number of Julian Centuries
                ' from noon, 1 January 2000)
                T = ToJ2000(dblFix, blnValid)
                ' On a failed conversion the Sub returns with udtHBody partly filled and without
                ' the range checks.
                If (Not blnValid) Then Exit Sub

                '/* Get the obliquity of the ecliptic (degrees) */
                d_ = 125.04 - 1934.136 * T
                ' d_ is in degrees. At T = 0 it is 125.04, whose cosine is about -0.574, so the
                ' obliquity is lowered by about 0.00147 degrees.
                Einc = Eps(T, blnValid) + 0.00256 * cosD(d_)
                If (Not blnValid) Then Exit Sub

                '/* To get the heliocentric position of the sun,
                ' *  the reverse of the geocentric position of the Earth
                ' *  is correct */
                objPlanet.HelioPlanet("Earth", dblFix, udtHBody.EclLong, udtHBody.EclDecl, udtHBody.DistanceGeo, blnValid)
                ' HelioPlanet has written the Earth's heliocentric longitude, latitude and
                ' distance into the Sun's record. The next two statements reverse the direction by
                ' adding 180 degrees and negating the latitude. The longitude correction at T = 0
                ' is -0.00569 - 0.00478 * 0.819, about -0.0096 degrees, and the Moon branch
                ' applies the same correction.
                If (Not blnValid) Then Exit Sub
                '/* Find the longitude of the sun from the Earth */
                udtHBody.EclLong = FracCirc(180.0# + udtHBody.EclLong - 0.00569 - 0.00478 * sinD(d_))
                '/* Find the latitude of the sun from the Earth */
                udtHBody.EclDecl = -udtHBody.EclDecl
                '   Get observer-relative data
                ConvCoords(udtHBody, dblFix, blnValid)
                ' ConvCoords fills the equatorial, horizontal and topocentric fields, including
                ' DistanceTopo, which the radius below divides by.
                If (Not blnValid) Then Exit Sub

                udtHBody.Phase = 1.0#
                ' Assume the whole sun is lit up

                '//* The angular divergence of the solar disk
                '//* From      p = R_full * 360/(2*pi*b) * arcsin(r/b)
                '//*           = R_full * 360/(2*pi)  * atan2(r,b)
                '//*           R_full * 360/(2*pi*b)  * r when r<<b
                udtHBody.Radius = atn2D(BodyDiam / 2.0# / udtHBody.DistanceTopo, 1.0#)
                ' Radius is the angle whose tangent is half the diameter over DistanceTopo. A
                ' ratio of 0.004652 gives about 0.2666 degrees and a width near 0.533, inside the
                ' 0 to 1 bound checked later.
                udtHBody.WidthTopo = 2 * udtHBody.Radius
                ' The Sun's elongation from itself is zero in every form.
                udtHBody.EclElong = 0.0#
                udtHBody.ElongationGeo = 0.0#
                udtHBody.ElongationTopo = 0.0#
                ' Fix is stored before copying so that the next call can match it against dblFix.
                udtHBody.Fix = dblFix

                ' The cache is written before the range checks, so a result that later fails a
                ' check stays cached.
                CopyHBody(udtHBody, udtSunSave)
SunDone:

            Case "Moon"
                '/* Find the geocentric position of the Moon
                '   using Meeus, chap. 45 */

                '//  Use special value for the moon for speed
                If (blnMoonRead) Then
                    ' Same cache rule as the Sun, with blnMoonRead in place of blnEarth. On the
                    ' first call the tables are read instead and the cache is not consulted.
                    If (blnChangedInput = False) Then
                        If (dblFix = udtMoonSave.Fix) Then
                            If (dblFix <> 0.0#) Then
                                CopyHBody(udtMoonSave, udtHBody)
                                GoTo MoonDone
                            End If
                        End If
                    End If
                Else
                    ' Fills lngMoonLR and lngMoonB, the 60-row coefficient tables summed below,
                    ' and sets the flag so later calls skip the read.
                    ReadHBody("Moon", udtMercury, lngMoonLR, lngMoonB, udtStar)
                    blnMoonRead = True
                End If

                '/* Compute the T (number of Julian Centuries
                '   from noon, 1 January 2000). W is 0.445 centuries
                '   back from T, to account for \Delta T */
                W = ((dblFix + 14.25 + 365.25) / 365.25 - 2000.0#) / 100.0# + 0.445

                '/* To account for delta T, move the fix back */
                If (W >= 0.0) Then
                    ' W grows with dblFix. Where W is zero or above, the fix is used unchanged.
                    u = dblFix
                Else
                    ' The double minus adds 1.788107648 * W^2 / 86400. For dblFix = 0, W = (379.5
                    ' / 365.25 - 2000) / 100 + 0.445, about -19.545, so u is about 0.0079.
                    u = dblFix - -1.788107648 * Square(W) / 86400.0#
                End If

                ' All Moon arguments use u, but ConvCoords and the Sun call below still use
                ' dblFix.
                T = ToJ2000(u, blnValid)
                If (Not blnValid) Then Exit Sub

                ' Mean is the base to which the series sum is added, and it also appears in the
                ' latitude corrections.
                Mean = objMoon.MeanMoon(u, blnValid)
                If (Not blnValid) Then Exit Sub

                '/* additional arguments */
                Elong_ = T * (1.8319447192361523E-06 - T / 113065000.0#)
                ' Elong_ is evaluated in Horner form over two statements. The first builds the
                ' cubic and quartic terms, the second the full polynomial in T, which is then
                ' passed through FracCirc.
                Elong_ = FracCirc(297.8501921 + T * (445267.1114034 - T * (0.0018819 - Elong_)))

                M = FracCirc(357.5291092 + T * (35999.0502909 - T * (0.0001536 - T / 24490000.0#)))

                m_ = T * (1.4347408140719379E-05 - T / 14712000.0#)
                ' m_ and F follow the same two-step pattern, while M uses a single nested
                ' expression.
                m_ = FracCirc(134.9633964 + T * (477198.8675055 + T * (0.0087414 + m_)))

                F = T * (2.8360748723766307E-07 - T / 863310000.0#)
                F = FracCirc(93.272095 + T * (483202.0175233 - T * (0.0036539 + F)))
                ' L1, A2 and A3 are used only in the additive longitude and latitude corrections
                ' after the series.
                L1 = FracCirc(119.75 + T * 131.849)
                A2 = FracCirc(53.09 + T * 479264.29)
                A3 = FracCirc(313.45 + T * 481266.484)

                '//* eccentricity */
                Ecc = 1.0# - T * (0.002516 + T * 7.4E-06)

                ' With Ecc = 1 - T(0.002516 + 7.4E-06 T), T = 1 gives 0.9974766, so arrCoeff
                ' becomes 1, 0.9974766 and about 0.99496.
                arrCoeff(0) = 1.0#
                x = 1

                ' Fills indexes 1 and 2 only, each being the previous one times Ecc.
                Do Until x > 2
                    arrCoeff(x) = arrCoeff(x - 1) * Ecc
                    x += 1
                Loop

                '   Sum the Sine and Cosine series:
                udtHBody.EclLong = 0.0#
                ' The accumulators are reset because udtHBody is ByRef and may still hold values
                ' from an earlier call.
                udtHBody.DistanceGeo = 0.0#
                udtHBody.EclDecl = 0.0#
                '/* Using the table as in Meeus' Table 45A */
                x = 0
                ' Each row holds multipliers of Elong_, M, m_ and F in columns 0 to 3. In
                ' lngMoonLR, column 4 is the longitude sine coefficient and column 5 the distance
                ' cosine coefficient. In lngMoonB, column 4 is the latitude sine coefficient. Rows
                ' whose M multiplier is 1 or 2 in size are scaled by Ecc or Ecc squared.
                Do While x < 60
                    total = Elong_ * lngMoonLR(0, x) + M * lngMoonLR(1, x) + m_ * _
                            lngMoonLR(2, x) + F * lngMoonLR(3, x)
                    ' The combined angle is reduced with Int, which floors, so -30 becomes 330. It
                    ' is then divided by degrees per radian because Math.Sin and Math.Cos take
                    ' radians.
                    total = (total - 360.0# * Int(total / 360.0#)) / 57.2957795130823
                    '/* Longitude */
                    udtHBody.EclLong = udtHBody.EclLong + lngMoonLR(4, x) * _
                        arrCoeff(Abs(lngMoonLR(1, x))) * Math.Sin(total)
                    '/* Distance */
                    udtHBody.DistanceGeo = udtHBody.DistanceGeo + (lngMoonLR(5, x) _
                                        * arrCoeff(Abs(lngMoonLR(1, x))) * Math.Cos(total))
                    ' The latitude term uses the same column layout from its own table and the
                    ' same angle reduction.
                    total = Elong_ * lngMoonB(0, x) + M * lngMoonB(1, x) + m_ * _
                            lngMoonB(2, x) + F * lngMoonB(3, x)
                    total = (total - 360.0# * Int(total / 360.0#)) / 57.2957795130823
                    '/* Latitude */
                    udtHBody.EclDecl = udtHBody.EclDecl + _
                        lngMoonB(4, x) * arrCoeff(Abs(lngMoonB(1, x))) * Math.Sin(total)
                    '/* Go to next term */
                    x += 1
                Loop

                ' The above series were much too hard to compute
                'before computers existed!

                '   This is a long, messy, equation from
                'Meeus, p. 338.
                udtHBody.EclLong = Mean + (udtHBody.EclLong + 3958.0# * sinD(L1) _
                                           + 1962.0# * sinD(Mean - F) _
                                           + 318.0# * sinD(A2)) / 1000000.0#

                ' The series sums and extra terms are in millionths of a degree, hence the
                ' division before adding to Mean.
                d_ = (125.04 - 1934.136 * T)
                udtHBody.EclLong = FracCirc(udtHBody.EclLong - 0.00569 - _
                                                                    0.00478 * sinD(d_))
                '/* Latitude */
                udtHBody.EclDecl = (udtHBody.EclDecl - 2235.0# * sinD(Mean) _
                                                           + 382.0# * sinD(A3) _
                                                            + 175.0# * sinD(L1 - F) _
                                                            + 175.0# * sinD(L1 + F) _
                                                            + 127.0# * sinD(Mean - m_) _
                                                            - 115.0# * sinD(Mean + m_)) _
                                / 1000000.0#
                ' The distance sum is divided by 1000 and offset by 385000.56. The radius and
                ' phase ratios below assume BodyDiam and the constants 1738 and 1505.152 use this
                ' same length unit.
                udtHBody.DistanceGeo = udtHBody.DistanceGeo / 1000.0# _
                                                           + 385000.56#

                '/* Convert ecliptic coords and distance to
                '   equatorial coords */
                ConvCoords(udtHBody, dblFix, blnValid)
                If (Not blnValid) Then Exit Sub
                ' Recursive Sun call, which may be served from the Sun cache. The Sun branch never
                ' recurses, so the depth stays at one.
                TrueHBody("Sun", dblFix, c, blnValid)
                If (Not blnValid) Then Exit Sub

                '   Find *Ecliptical* elongation
                udtHBody.EclElong = FracCirc2( _
                        (udtHBody.EclLong - c.EclLong))
                ' Signed longitude differences, body minus Sun, passed through FracCirc2. The
                ' final checks require them in (-180, 180].
                udtHBody.EclElongTopo = FracCirc2( _
                        (udtHBody.EclLongTopo - c.EclLongTopo))

                '   Geocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationGeo = (sinD(udtHBody.DeclGeo) * _
                                      sinD(c.DeclGeo)) + _
                                      (cosD(udtHBody.DeclGeo) * cosD(c.DeclGeo) * _
                                      cosD(udtHBody.RAGeo - c.RAGeo))
                ' Meeus identifies accuracy flaw for small angles
                ' Eldridge, 1977, p.325
                If udtHBody.ElongationGeo > 0.999995 Then
                    ' The spherical cosine formula loses precision near 1. Above 0.999995, an
                    ' angle of about 0.18 degrees, the flat approximation sqrt((dRA * cos mean
                    ' Dec)^2 + dDec^2) is used instead. Cosines at or below -1 map to 180, so
                    ' acosD only ever receives arguments inside (-1, 0.999995].
                    udtHBody.ElongationGeo = Math.Sqrt(Square((c.RAGeo - udtHBody.RAGeo) * _
                                                cosD((udtHBody.DeclGeo + c.DeclGeo) / 2.0#)) + _
                                                Square(udtHBody.DeclGeo - c.DeclGeo))
                ElseIf udtHBody.ElongationGeo <= -1.0# Then
                    udtHBody.ElongationGeo = 180.0#
                Else
                    udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                End If
                '/* The elongation problem is only significant
                ' * for planets, whose elongation can be small (less than 1 degree). */

                '   Topocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationTopo = (sinD(udtHBody.DeclTopo) * sinD(c.DeclTopo)) _
                         + (cosD(udtHBody.DeclTopo) * cosD(c.DeclTopo) * _
                                    cosD(udtHBody.RATopo - c.RATopo))
                If udtHBody.ElongationTopo > 0.999995 Then
                    ' Same three-way choice with topocentric coordinates. This value feeds
                    ' DistSunBody and the phase geometry below.
                    udtHBody.ElongationTopo = Math.Sqrt(Square((c.RATopo - udtHBody.RATopo) * _
                                                cosD((udtHBody.DeclTopo + c.DeclTopo) / 2.0#)) + _
                                                Square(udtHBody.DeclTopo - c.DeclTopo))
                ElseIf udtHBody.ElongationTopo <= -1.0# Then
                    udtHBody.ElongationTopo = 180.0#
                Else
                    udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                End If

                '//* The angular divergence of the luminary disk

                udtHBody.Radius = asinD(BodyDiam / 2.0# / udtHBody.DistanceTopo)

                '   Distance between sun and body
                DistSunBody = Math.Sqrt((Square(udtHBody.DistanceTopo)) + _
                                    Square(c.DistanceTopo) - _
                                    (2.0# * udtHBody.DistanceTopo * c.DistanceTopo * _
                                    cosD(udtHBody.ElongationTopo)))

                '   Triangle relationship (Meeus functions)
                If Square(udtHBody.DistanceTopo) _
                    + Square(DistSunBody) < Square(c.DistanceTopo) Then
                    ' The law of cosines gave the Sun-body side of the Earth-body-Sun triangle. If
                    ' the squares of the two sides meeting at the body sum below the square of the
                    ' Earth-Sun side, the angle at the body is obtuse, and asin alone would give
                    ' its supplement. In both branches v ends as the angle at the body minus 90.
                    ' An angle of 120 gives asin 60 and v = 30, while an angle of 60 gives v =
                    ' -30.
                    y1 = 90.0#
                    ' By the law of sines, x1 is the sine of the angle at the body.
                    x1 = (sinD(udtHBody.ElongationTopo) * _
                          c.DistanceTopo) / DistSunBody
                    v = y1 - asinD(x1)
                Else
                    x1 = (sinD(udtHBody.ElongationTopo) * _
                          c.DistanceTopo) / DistSunBody
                    v = asinD(x1) - 90.0#
                End If

                ' y2 is the angle subtended by the length 1505.152 at DistanceTopo. The 3010.304
                ' below is twice 1505.152, so tot is a law-of-cosines length.
                y1 = 1505.152 / udtHBody.DistanceTopo
                y2 = asinD(y1)
                x1 = 1505.152
                tot = Math.Sqrt(Square(x1) + _
                                Square(udtHBody.DistanceTopo) - _
                                (3010.304 * udtHBody.DistanceTopo * cosD(v)))
                ' With v = 0 the asin is 0 and Phase is 0.5. As v nears +90, the body lying
                ' between Earth and Sun, the ratio nears 1 and Phase nears 0. As v nears -90,
                ' Phase approaches 1.
                udtHBody.Phase = (1.0# - (asinD((1505.152 * _
                                   sinD(v)) / tot) / y2)) / 2.0#

                ' Same construction with 1738, half the Moon's 3476 diameter, and 3476 in the
                ' distance term is twice 1738. WidthTopo equals y2 at v = 0 and shrinks or grows
                ' with the projected offset.
                y1 = 1738.0# / udtHBody.DistanceTopo
                y2 = asinD(y1)
                x1 = 1738.0#
                tot = Math.Sqrt(Square(x1) + _
                                Square(udtHBody.DistanceTopo) - _
                                (3476.0# * udtHBody.DistanceTopo * cosD(v)))
                udtHBody.WidthTopo = y2 - _
                                    asinD((1738.0# * sinD(v)) / tot)


                ' Fix is saved and the result cached, as in the Sun branch.
                udtHBody.Fix = dblFix

                CopyHBody(udtHBody, udtMoonSave)
MoonDone:

            Case "Mercury", "Venus", "Mars", "Jupiter", "Saturn"
                '/* Find the true heliocentric position of a
                ' * planet by correcting for light time */
                totp = 0.0#

                '/* Do several times to fix up the answer accurately. */

                x = 0
                ' Three passes refine the light time. Pass one uses totp = 0, and each later pass
                ' re-evaluates the planet at dblFix - totp using the distance from the previous
                ' pass. The Earth is always taken at dblFix.
                Do While x < 3
                    '/* Calculate the heliocentric position of the planet at the
                    ' * time light left it */
                    objPlanet.HelioPlanet(strHBody, dblFix - totp, L_, A, JL, blnValid)
                    If (Not blnValid) Then Exit Sub

                    '/* Calculate the heliocentric position of the Earth */
                    objPlanet.HelioPlanet("Earth", dblFix, EarthX, EarthY, EarthZ, blnValid)
                    ' EarthX, EarthY and EarthZ are consumed as longitude, latitude and radius, as
                    ' the spherical-to-rectangular products below show.
                    If (Not blnValid) Then Exit Sub

                    '   Get the position of the sun at the same time
                    TrueHBody("Sun", dblFix - totp, c, blnValid)
                    ' The Sun is re-evaluated at the shifted time. After the loop, c and
                    ' udtSunSave therefore hold the Sun at dblFix minus the light time found in
                    ' the second pass.
                    If (Not blnValid) Then Exit Sub

                    '/* Calculate the rectangular coordinates of the planet, as
                    ' *  viewed from the Earth, considering light time. */
                    ' Meeus, chap. 31
                    dxs = JL * cosD(A) * cosD(L_) - _
                            EarthZ * cosD(EarthY) * cosD(EarthX)
                    dys = JL * cosD(A) * sinD(L_) - _
                            EarthZ * cosD(EarthY) * sinD(EarthX)
                    ' Together with dxs and dys, this is the planet's heliocentric rectangular
                    ' position minus the Earth's, the Earth-to-planet vector.
                    dzs = JL * sinD(A) - EarthZ * sinD(EarthY)
                    '   Distance
                    totp = Math.Sqrt(Square(dxs) + _
                                     Square(dys) + _
                                     Square(dzs)) * 3.86068915885E-11
                    '   Divided by speed of light to give light time
                    x += 1
                Loop

                '   Ecliptic longitude
                udtHBody.EclLong = atn2D(dys, dxs)
                '   Ecliptic latitude
                udtHBody.EclDecl = (atn2D(dzs, Math.Sqrt(Square(dxs) + Square(dys))))
                ' A latitude of 180 or more is folded to negative, since the final check requires
                ' -90 to 90.
                If udtHBody.EclDecl >= 180.0# Then _
                    udtHBody.EclDecl -= 360.0#
                '   Convert light time back to Geocentric Distance
                udtHBody.DistanceGeo = totp / 3.86068915885E-11

                '/* Convert ecliptic coords and distance to
                '   equatorial coords */
                ConvCoords(udtHBody, dblFix, blnValid)
                ' ConvCoords needs the geocentric distance restored from totp before it derives
                ' DistanceTopo.
                If (Not blnValid) Then Exit Sub

                '   Find *Ecliptical* elongation
                udtHBody.EclElong = FracCirc2( _
                        (udtHBody.EclLong - c.EclLong))
                ' Uses the Sun record c from the last light-time pass.
                udtHBody.EclElongTopo = FracCirc2( _
                                    (udtHBody.EclLongTopo - c.EclLongTopo))

                '   Geocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationGeo = (sinD(udtHBody.DeclGeo) * _
                                          sinD(c.DeclGeo)) + _
                                          (cosD(udtHBody.DeclGeo) * _
                                          cosD(c.DeclGeo) * _
                                          cosD(udtHBody.RAGeo - c.RAGeo))
                ' Eldridge, 1977, p.325
                If udtHBody.ElongationGeo > 0.999995 Then
                    ' Same small-angle approximation as in the Moon branch.
                    udtHBody.ElongationGeo = Math.Sqrt(Square((c.RAGeo - udtHBody.RAGeo) * _
                                                cosD((udtHBody.DeclGeo + c.DeclGeo) / 2.0#)) + _
                                                Square(udtHBody.DeclGeo - c.DeclGeo))
                ElseIf udtHBody.ElongationGeo <= -1.0# Then
                    udtHBody.ElongationGeo = 180.0#
                Else
                    udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                End If
                '/* The elongation problem is only significant
                ' * for planets, whose elongation can be small (less than 1 degree). */

                '   Topocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationTopo = (sinD(udtHBody.DeclTopo) * _
                                           sinD(c.DeclTopo)) + _
                                           (cosD(udtHBody.DeclTopo) * _
                                           cosD(c.DeclTopo) * _
                                           cosD(udtHBody.RATopo - c.RATopo))
                If udtHBody.ElongationTopo > 0.999995 Then
                    udtHBody.ElongationTopo = Math.Sqrt(Square((c.RATopo - udtHBody.RATopo) * _
                                                        cosD((udtHBody.DeclTopo + c.DeclTopo) / 2.0#)) + _
                                                        Square(udtHBody.DeclTopo - c.DeclTopo))
                ElseIf udtHBody.ElongationTopo <= -1.0# Then
                    udtHBody.ElongationTopo = 180.0#
                Else
                    udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                End If

                '//* The angular divergence of the planetary disk
                udtHBody.Radius = asinD(BodyDiam / 2.0# / udtHBody.DistanceTopo)

                '   Distance between sun and body
                DistSunBody = Math.Sqrt((Square(udtHBody.DistanceTopo)) + _
                                        Square(c.DistanceTopo) - _
                                        (2.0# * c.DistanceTopo * _
                                         udtHBody.DistanceTopo * cosD(udtHBody.ElongationTopo)))

                '   Triangle relationship (Meeus functions)
                If Square(udtHBody.DistanceTopo) + _
                    Square(DistSunBody) < _
                    Square(c.DistanceTopo) Then
                    ' Same triangle rule as the Moon, so v is the angle at the planet minus 90.
                    y1 = 90.0#
                    x1 = (sinD(udtHBody.ElongationTopo) * _
                          c.DistanceTopo) / DistSunBody
                    v = y1 - asinD(x1)
                Else
                    x1 = (sinD(udtHBody.ElongationTopo) * _
                          c.DistanceTopo) / DistSunBody
                    v = asinD(x1) - 90.0#
                End If
                ' Phase uses the Moon's construction with BodyDiam * 0.433 in place of 1505.152.
                ' The 2 * BodyDiam * 0.433 term is the matching law-of-cosines product.
                y1 = ((BodyDiam * 0.433)) / udtHBody.DistanceTopo
                y2 = asinD(y1)
                x1 = ((BodyDiam * 0.433))
                tot = Math.Sqrt((Square(x1)) + _
                                (Square(udtHBody.DistanceTopo)) - _
                                    (2.0# * BodyDiam * 0.433 * _
                                    udtHBody.DistanceTopo * cosD(v)))
                udtHBody.Phase = (1.0# - (asinD(((BodyDiam * 0.433) * _
                                    sinD(v)) / tot) / y2)) / 2.0#
                ' Unlike the Moon, width is the phase fraction times the angular radius. For
                ' example, Phase 0.5 and Radius 0.004 give 0.002.
                udtHBody.WidthTopo = udtHBody.Phase * udtHBody.Radius

            Case Else
                ' Loads the star catalog on first use and sets blnStarRead so later calls skip the
                ' read.
                If blnStarRead = False Then
                    ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
                    blnStarRead = True
                End If

                '/* Find out which star we want */

                x = 0
                ' The index found here selects every catalog field used below.
                Do While x < intNStars - 1 And strHBody <> udtStar(x).strName(0)
                    x += 1
                Loop

                If strHBody <> udtStar(x).strName(0) Then
                    ' An unknown name shows the text at index 700 plus intLanguage, and End
                    ' terminates the whole application instead of returning through blnValid.
                    MsgBox(strTexts(700 + intLanguage))
                    End
                End If

                ' Compute the T (number of Julian Centuries
                ' from noon, 1 January 2000)
                T = ToJ2000(dblFix, blnValid)
                ' T is in centuries, so T * 100 below is the elapsed years used for proper motion.
                If (Not blnValid) Then Exit Sub

                '/* Move position to new time (Meeus, p. 293) */
                ' Rough cartesian equivalents
                ' of right ascension and declination
                dxs = (udtStar(x).dblDist * cosD(udtStar(x).dblDec) * _
                      cosD(udtStar(x).dblRA))
                ' dxs, dys and dzs convert the catalog RA, Dec and dblDist into rectangular
                ' coordinates.
                dys = (udtStar(x).dblDist * cosD(udtStar(x).dblDec) * _
                      sinD(udtStar(x).dblRA))
                dzs = (udtStar(x).dblDist * sinD(udtStar(x).dblDec))

                '   Adjust for change over time
                EarthX = dxs + ((dxs / udtStar(x).dblDist) * _
                        udtStar(x).dblDDist / 977792.0# - _
                        dzs * udtStar(x).dblDDec * _
                        cosD(udtStar(x).dblRA) / 206265.0# - _
                        dys * udtStar(x).dblDRA / 206265) * _
                        T * 100.0#
                ' Each axis is moved linearly by the catalog rates dblDDist, dblDRA and dblDDec
                ' times T * 100. The results go into EarthX, EarthY and EarthZ, reused here to
                ' hold the moved star position.
                EarthY = dys + ((dys / udtStar(x).dblDist) * _
                        udtStar(x).dblDDist / 977792.0# - _
                        dzs * udtStar(x).dblDDec * _
                        sinD(udtStar(x).dblRA) / 206265.0# + _
                        dxs * udtStar(x).dblDRA / 206265) * _
                        T * 100.0#
                ' The Z axis takes no RA rate, only the distance rate and the declination rate.
                EarthZ = dzs + ((dzs / udtStar(x).dblDist) * _
                        udtStar(x).dblDDist / 977792.0# + _
                        udtStar(x).dblDist * udtStar(x).dblDDec * _
                        cosD(udtStar(x).dblDec) / 206265.0#) * _
                        T * 100.0#

                '   Precession angles (degrees)
                ZetaA = T * (2306.2181 + T * (0.30188 + T * 0.017998)) / 3600.0#
                ' The precession angles are polynomials in arcseconds divided by 3600 to give
                ' degrees. For T = 0.25, ZetaA = 0.25 * 2306.2947 / 3600, about 0.1602 degrees.
                Zee = T * (2306.2181 + T * (1.09468 + T * 0.018203)) / 3600.0#
                ThetaA = T * (2004.3109 - T * (0.42665 + T * 0.041833)) / 3600.0#

                '   to approx. these new rectangular coordinates
                '   back into equatorial coordinates
                udtHBody.RAGeo = atn2D(EarthY, EarthX)
                ' RA and Dec are recovered from the moved rectangular coordinates before
                ' precession is applied.
                udtHBody.DeclGeo = (atn2D(EarthZ, Math.Sqrt(Square(EarthX) + Square(EarthY))))
                '   Convert rough geocentric rectangular coordinates
                '   into geocentric distance
                udtHBody.DistanceGeo = (Math.Sqrt(Square(EarthX) + _
                                                 Square(EarthY) + _
                                                 Square(EarthZ))) * 30856800000000.0#

                '   Calculate new mean equatorial coordinates
                '/* Correct for precession of the equinox
                '   Meeus equations 20.3 and 20.4, p 133 */
                EEqx = cosD(udtHBody.DeclGeo) * _
                       sinD(udtHBody.RAGeo + ZetaA)
                ' EEqx, EEqy and EEqZ rotate the unit vector by ZetaA and ThetaA. Adding Zee to
                ' the recovered RA completes the precession.
                EEqy = cosD(ThetaA) * _
                       cosD(udtHBody.DeclGeo) * _
                       cosD(udtHBody.RAGeo + ZetaA) - _
                       sinD(ThetaA) * sinD(udtHBody.DeclGeo)
                EEqZ = (sinD(ThetaA) * _
                       cosD(udtHBody.DeclGeo) * _
                       cosD(udtHBody.RAGeo + ZetaA)) + _
                       cosD(ThetaA) * sinD(udtHBody.DeclGeo)
                udtHBody.DeclGeo = (asinD(EEqZ))
                udtHBody.RAGeo = FracCirc( _
                            (atn2D(EEqx, EEqy) + Zee))

                '   Find obliquity
                '/* This is the inclination of the earth's equator
                '    with respect to the plane of the ecliptic. */
                alpha = Eps(ToJ2000( _
                            dblFix, blnValid), blnValid)
                ' A single check follows both ToJ2000 and Eps, which share blnValid.
                If (Not blnValid) Then Exit Sub

                '   Convert RA/Dec to ecliptic coordinates (i.e., polar)
                'Meeus equations 12.5 and 12.6, p. 93 */
                udtHBody.EclLong = atn2D( _
                                   sinD(udtHBody.RAGeo) * cosD(alpha) + tanD(udtHBody.DeclGeo) * sinD(alpha), _
                                   cosD(udtHBody.RAGeo))
                ' Equatorial-to-ecliptic conversion with obliquity alpha. Giving atn2D the cosine
                ' of RA as its second argument selects the quadrant.
                udtHBody.EclDecl = (asinD( _
                        sinD(udtHBody.DeclGeo) * cosD(alpha) - _
                        cosD(udtHBody.DeclGeo) * sinD(alpha) * _
                        sinD(udtHBody.RAGeo)))

                '   Get observer-relative data
                ConvCoords(udtHBody, dblFix, blnValid)
                If (Not blnValid) Then Exit Sub

                '   Get data to handle case of nearness to sun
                TrueHBody("Sun", dblFix, c, blnValid)
                ' The Sun is fetched at dblFix, so elongation is measured at the same instant as
                ' the star.
                If (Not blnValid) Then Exit Sub

                '   Find *Ecliptical* elongation
                udtHBody.EclElong = FracCirc2( _
                    (udtHBody.EclLong - c.EclLong))
                ' Same signed differences as the other branches.
                udtHBody.EclElongTopo = FracCirc2( _
                                (udtHBody.EclLongTopo - c.EclLongTopo))

                '   Geocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationGeo = (sinD(udtHBody.DeclGeo) * _
                                          sinD(c.DeclGeo)) + _
                                          (cosD(udtHBody.DeclGeo) * cosD(c.DeclGeo) * _
                                          cosD(udtHBody.RAGeo - c.RAGeo))
                ' Eldridge, 1977, p.325
                If udtHBody.ElongationGeo > 0.999995 Then
                    ' Same small-angle approximation as in the Moon branch.
                    udtHBody.ElongationGeo = Math.Sqrt(Square((c.RAGeo - udtHBody.RAGeo) * _
                                                cosD((udtHBody.DeclGeo + c.DeclGeo) / 2.0#)) + _
                                                Square(udtHBody.DeclGeo - c.DeclGeo))
                ElseIf udtHBody.ElongationGeo <= -1.0# Then
                    udtHBody.ElongationGeo = 180.0#
                Else
                    udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                End If
                '/* The elongation problem is only significant
                ' * for planets, whose elongation can be small (less than 1 degree). */

                '   Topocentric elongation from sun
                '   Meeus, chap. 14
                udtHBody.ElongationTopo = (sinD(udtHBody.DeclTopo) * _
                                           sinD(c.DeclTopo)) + _
                                           (cosD(udtHBody.DeclTopo) * _
                                           cosD(c.DeclTopo) * _
                                           cosD(udtHBody.RATopo - c.RATopo))
                If udtHBody.ElongationTopo > 0.999995 Then
                    udtHBody.ElongationTopo = Math.Sqrt(Square((c.RATopo - udtHBody.RATopo) * _
                                                cosD((udtHBody.DeclTopo + c.DeclTopo) / 2.0#)) + _
                                                Square(udtHBody.DeclTopo - c.DeclTopo))
                ElseIf udtHBody.ElongationTopo <= -1.0# Then
                    udtHBody.ElongationTopo = 180.0#
                Else
                    udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                End If

                '/* The angular divergence of the stellar disk */
                udtHBody.Radius = asinD(udtStar(x).dblDiam / 2.0# / udtHBody.DistanceTopo)

                ' Stars are treated as fully lit disks of diameter dblDiam, so width is twice the
                ' radius.
                udtHBody.Phase = 1.0#
                udtHBody.WidthTopo = 2 * udtHBody.Radius

        End Select

        '/* Check generated values */
        If (udtHBody.AltGeo > 90.0# Or udtHBody.AltGeo < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.AltGeo: " & CStr(udtHBody.AltGeo))
        ' These checks run for every branch, including cached copies. The first failing check
        ' raises vbObjectError + 1, which CatchErr reports before setting blnValid = False.
        If (udtHBody.AltRefr > 90.0# Or udtHBody.AltRefr < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.AltRefr: " & CStr(udtHBody.AltRefr))
        If (udtHBody.AltTopo > 90.0# Or udtHBody.AltTopo < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.AltTopo: " & CStr(udtHBody.AltTopo))
        ' Azimuths, like RA and ecliptic longitude, must lie in [0, 360).
        If (udtHBody.AzGeo >= 360.0# Or udtHBody.AzGeo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.AzGeo: " & CStr(udtHBody.AzGeo))
        If (udtHBody.AzTopo >= 360.0# Or udtHBody.AzTopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.AzTopo: " & CStr(udtHBody.AzTopo))
        If (udtHBody.DeclGeo > 90.0# Or udtHBody.DeclGeo < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.DeclGeo: " & CStr(udtHBody.DeclGeo))
        If (udtHBody.DeclTopo > 90.0# Or udtHBody.DeclTopo < -90.0#) Then Err.Raise(vbObjectError + 1, _
             "cHBody.TrueHBody", _
             "Invalid udtHBody.DeclTopo: " & CStr(udtHBody.DeclTopo))
        ' Distances must be non-negative.
        If (udtHBody.DistanceGeo < 0.0#) Then Err.Raise(vbObjectError + 1, _
             "cHBody.TrueHBody", _
             "Invalid udtHBody.DistanceGeo: " & CStr(udtHBody.DistanceGeo))
        If (udtHBody.DistanceTopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
             "cHBody.TrueHBody", _
             "Invalid udtHBody.DistanceGeo: " & CStr(udtHBody.DistanceTopo))
        If (udtHBody.EclDecl > 90.0# Or udtHBody.EclDecl < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.EclDecl: " & CStr(udtHBody.EclDecl))
        If (udtHBody.EclDeclTopo > 90.0# Or udtHBody.EclDeclTopo < -90.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.EclDeclTopo: " & CStr(udtHBody.EclDeclTopo))
        ' Signed ecliptic elongations must lie in (-180, 180].
        If (udtHBody.EclElong > 180.0# Or udtHBody.EclElong <= -180.0#) Then Err.Raise(vbObjectError + 1, _
             "cHBody.TrueHBody", _
             "Invalid udtHBody.EclElong: " & CStr(udtHBody.EclElong))
        If (udtHBody.EclElongTopo > 180.0# Or udtHBody.EclElongTopo <= -180.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.EclElongTopo: " & CStr(udtHBody.EclElongTopo))
        If (udtHBody.EclLong >= 360.0# Or udtHBody.EclLong < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.EclLong: " & CStr(udtHBody.EclLong))
        If (udtHBody.EclLongTopo >= 360.0# Or udtHBody.EclLongTopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.EclLongTopo: " & CStr(udtHBody.EclLongTopo))
        ' Elongation from the Sun is checked only against [0, 360).
        If (udtHBody.ElongationGeo >= 360.0# Or udtHBody.ElongationGeo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.ElongationGeo: " & CStr(udtHBody.ElongationGeo))
        If (udtHBody.ElongationTopo >= 360.0# Or udtHBody.ElongationTopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.ElongationTopo: " & CStr(udtHBody.ElongationTopo))
        ' Fix must stay within the bound applied to dblFix on entry.
        If Abs(udtHBody.Fix) > 1.0592252E+07 Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.Fix: " & CStr(udtHBody.Fix))
        ' Hour angles must lie in (-180, 180].
        If (udtHBody.HourAngGeo > 180.0# Or udtHBody.HourAngGeo <= -180.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.HourAngGeo: " & CStr(udtHBody.HourAngGeo))
        If (udtHBody.HourAngTopo > 180.0# Or udtHBody.HourAngTopo <= -180.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.HourAngTopo: " & CStr(udtHBody.HourAngTopo))
        ' Phase is accepted anywhere from 0 to 180.
        If (udtHBody.Phase > 180.0# Or udtHBody.Phase < 0.0#) Then _
               Err.Raise(vbObjectError + 1, _
                    "cHBody.TrueHBody", _
                    "Invalid udtHBody.Phase: " & CStr(udtHBody.Phase))
        ' Only a negative radius is rejected.
        If (udtHBody.Radius < 0.0#) Then Err.Raise(vbObjectError + 1, _
               "cHBody.TrueHBody", _
               "Invalid udtHBody.Radius: " & CStr(udtHBody.Radius))
        If (udtHBody.RAGeo >= 360.0# Or udtHBody.RAGeo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.RAGeo: " & CStr(udtHBody.RAGeo))
        If (udtHBody.RATopo >= 360.0# Or udtHBody.RATopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", _
            "Invalid udtHBody.RATopo: " & CStr(udtHBody.RATopo))
        ' WidthTopo must lie between 0 and 1 inclusive.
        If (udtHBody.WidthTopo > 1.0# Or udtHBody.WidthTopo < 0.0#) Then Err.Raise(vbObjectError + 1, _
                "cHBody.TrueHBody", _
                 "Invalid udtHBody.WidthTopo: " & CStr(udtHBody.WidthTopo))

        ' Normal exit, skipping the handler.
        Exit Sub

CatchErr:
        ' Any error numbered vbObjectError + 1, whether from these checks or from a called
        ' routine, is shown in a message box and reaches the caller only through blnValid.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            ' Any other error is printed to the debug output and re-raised with its number, so the
            ' caller's handler receives it.
            Debug.Print( _
                    VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Sub
    End Sub

End Class

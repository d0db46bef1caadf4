Friend Class clsLST
    ' Local sidereal time at udtLocation.

    ''' <summary>
    ''' Local mean sidereal time in degrees (0 to 360) at the UT fix dblFix (Meeus, Astronomical
    ''' Algorithms, 12.4). With blnApparent the equation of the equinoxes is added.
    ''' </summary>
    Friend Function FixToLST(ByRef dblFix As Double, ByRef blnApparent As Boolean, ByRef blnValid As Boolean) As Double
        Dim dblDays As Double = dblFix - 730120.5              ' days from J2000.0
        Dim T As Double = dblDays / 36525
        blnValid = Math.Abs(dblFix) <= FixMax
        FixToLST = 280.46061837 + 360.98564736629 * dblDays + T * T * (0.000387933 - T / 38710000)
        If blnApparent Then
            ' nutation in longitude times the cosine of the obliquity, from the two largest terms
            FixToLST += (-0.004778 * sinD(125.04 - 1934.136 * T) - 0.000367 * sinD(2 * (280.47 + 36000.77 * T))) * cosD(23.439)
        End If
        Return FracCirc(FixToLST + udtLocation.dblLongitude)
    End Function
End Class

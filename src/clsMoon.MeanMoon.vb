Partial Friend Class clsMoon

    ''' <summary>
    ''' The Moon's mean longitude L' in degrees at the fix dblFix (Meeus, Astronomical Algorithms,
    ''' 47.1).
    ''' </summary>
    Friend Function MeanMoon(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        Dim objHBody As New clsHBody
        Dim T As Double = objHBody.ToJ2000(dblFix, blnValid)
        Return FracCirc(218.3164477 + T * (481267.88123421 - T * (0.0015786 - T * (1 / 538841 - T / 65194000))))
    End Function
End Class

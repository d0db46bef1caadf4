Friend Class clsJDE
    ' Julian Ephemeris Day numbers: the program's fix counts days from 1 January 1 (Gregorian),
    ' and JDE 1721424.5 is the start of that day. The fix is taken as dynamical time here.

    Private Const FixToJD As Double = 1721424.5

    Friend Function fixed_jde(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        blnValid = Math.Abs(dblFix) <= FixMax
        Return dblFix + FixToJD
    End Function

    Friend Function jde_fixed(ByRef dblJDE As Double, ByRef blnValid As Boolean) As Double
        blnValid = Math.Abs(dblJDE - FixToJD) <= FixMax
        Return dblJDE - FixToJD
    End Function
End Class

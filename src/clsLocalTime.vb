Friend Class clsLocalTime
    ' Local civil time at the place in udtLocation.

    ''' <summary>
    ''' Hours ahead of UT at the UT fix dblFix. With automatic daylight saving the place's
    ''' time-zone history decides; otherwise the zone set by hand, plus an hour when daylight
    ''' saving is chosen.
    ''' </summary>
    Friend Function GetTZ(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        blnValid = Math.Abs(dblFix) <= FixMax
        If Not blnValid Then Exit Function
        With udtLocation
            If .blnDSTAuto And .intNTZ > 0 Then
                Return ZoneAtFix(dblFix, .intNTZ, .udtTZ, blnValid)
            ElseIf .blnDST And Not .blnDSTAuto Then
                Return .dblTZ + 1
            Else
                Return .dblTZ
            End If
        End With
    End Function
End Class

Friend Class clsDMS
    ' Converts between a decimal number of degrees (or hours) and degrees, minutes and seconds.

    ''' <summary>
    ''' Splits dblX into unsigned degrees (or hours), minutes and seconds; blnSign is True for
    ''' dblX >= 0. The seconds are rounded only to 1e-9, so callers round before calling. blnValid ends
    ''' False for a number that is not finite.
    ''' </summary>
    Friend Sub ToDMS(ByRef dblX As Double, ByRef udtDMS As DMS, ByRef blnValid As Boolean)
        Dim dblAbs As Double = Math.Abs(dblX)
        blnValid = Not (Double.IsNaN(dblX) Or Double.IsInfinity(dblX))
        If Not blnValid Then Exit Sub
        udtDMS.blnSign = dblX >= 0
        udtDMS.intDegreesHours = Int(dblAbs)
        udtDMS.intMinutes = Int((dblAbs - udtDMS.intDegreesHours) * 60)
        ' rounded to 1e-9 second, below which the binary fraction only adds noise (31.776 degrees
        ' would give 33.5999999999991 seconds); that can leave 60 seconds
        udtDMS.dblSeconds = Math.Round((dblAbs - udtDMS.intDegreesHours - udtDMS.intMinutes / 60) * 3600, 9)
        If udtDMS.dblSeconds < 0 Then udtDMS.dblSeconds = 0
        If udtDMS.dblSeconds >= 60 Then
            udtDMS.dblSeconds -= 60
            udtDMS.intMinutes += 1
        End If
        If udtDMS.intMinutes >= 60 Then
            udtDMS.intMinutes -= 60
            udtDMS.intDegreesHours += 1
        End If
    End Sub

    ''' <summary>
    ''' The signed decimal value of udtDMS. blnValid ends False when the minutes or seconds lie
    ''' outside 0 to 60 or the degrees are negative.
    ''' </summary>
    Friend Function FromDMS(ByRef udtDMS As DMS, ByRef blnValid As Boolean) As Double
        With udtDMS
            blnValid = .intDegreesHours >= 0 And .intMinutes >= 0 And .intMinutes < 60 And .dblSeconds >= 0 And .dblSeconds < 60
            FromDMS = .intDegreesHours + .intMinutes / 60 + .dblSeconds / 3600
            If Not .blnSign Then FromDMS = -FromDMS
        End With
    End Function
End Class

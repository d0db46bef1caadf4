Friend Class frmTime
    Inherits System.Windows.Forms.Form
    ' Time entry for the program. It is a form in name: the program reaches its members through
    ' the default instance.

    ''' <summary>
    ''' Reads a time typed as hh:mm or hh:mm:ss into the global udtTime. strZone names the clock:
    ''' empty for local time, "UT" (or "UTC", "GMT") for universal time, or a number of hours
    ''' ahead of UT, which is taken off to give UT. intDayShift is the number of days the result
    ''' moved past midnight (hours from 24 up count into the next day). On a bad entry blnValid
    ''' ends False and udtTime is left as it was.
    ''' </summary>
    Friend Sub TimeFromString(ByRef strTime As String, ByRef strZone As String, ByRef intDayShift As Short, ByRef blnValid As Boolean)
        Dim strParts() As String = Split(Trim(strTime), ":")
        Dim udtNew As Mytime = udtTime
        Dim dblHours As Double
        Dim objDMS As New clsDMS
        intDayShift = 0
        blnValid = UBound(strParts) = 1 Or UBound(strParts) = 2
        If blnValid Then blnValid = GetValue(strParts(0), "Long", 0, 47) And GetValue(strParts(1), "Long", 0, 59)
        If blnValid And UBound(strParts) = 2 Then blnValid = GetValue(strParts(2), "Double", 0, 60, True, False)
        If blnValid Then blnValid = Trim(strZone) = "" Or IsNumeric(strZone) Or InStr("UT UTC GMT", UCase(Trim(strZone))) > 0
        If Not blnValid Then Exit Sub
        dblHours = CDbl(strParts(0)) + CDbl(strParts(1)) / 60
        If UBound(strParts) = 2 Then dblHours += CDbl(strParts(2)) / 3600
        If Trim(strZone) = "" Then
            udtNew.enmTimeType = TimeType.localt
        Else
            udtNew.enmTimeType = TimeType.utc
            If IsNumeric(strZone) Then dblHours -= CDbl(strZone)
        End If
        intDayShift = Int(dblHours / 24)
        objDMS.ToDMS(dblHours - 24 * intDayShift, udtNew.udtDms, blnValid)
        udtNew.bln24Hr = True
        udtTime = udtNew
    End Sub

    ''' <summary>
    ''' Sets the global dblTime, the UT fraction of day dblDate at which the clock reads udtTime.
    ''' </summary>
    Friend Sub EvaluateTime(ByRef blnValid As Boolean)
        Dim objDMS As New clsDMS
        Dim objLocal As New clsLocalTime
        Dim dblClock As Double = objDMS.FromDMS(udtTime.udtDms, blnValid) / 24
        Dim dblTZ As Double
        If Not blnValid Then Exit Sub
        dblTime = dblClock
        If udtTime.enmTimeType = TimeType.localt Then
            ' the zone at the moment itself, found from the zone at the clock reading taken as UT
            dblTZ = objLocal.GetTZ(dblDate + dblClock, blnValid)
            dblTZ = objLocal.GetTZ(dblDate + dblClock - dblTZ / 24, blnValid)
            dblTime = dblClock - dblTZ / 24
        End If
    End Sub
End Class

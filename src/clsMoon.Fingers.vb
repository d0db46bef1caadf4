' Maps an angle from 0 to 180 to a text in strTexts by testing ascending thresholds. Both methods
' share intLanguage and the same band boundaries, so FingersStartsWithNumber returns one fixed
' answer for each band that Fingers selects.
#Region "Imports"

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

#End Region

Partial Friend Class clsMoon

    ''' <summary>
    ''' False below 0, above 180 or from 47.6; otherwise True when intLanguage is 0, else only below
    ''' 1.5 or in 2.475–8.65, 11.25–18.75 or 25.2–47.6, so 10 with intLanguage 1 gives False.
    ''' </summary>
    Public Function FingersStartsWithNumber(dblA As Double) As Boolean
        If dblA < 0 Or dblA > 180 Then Return False
        Return (intLanguage = 0 Or
                dblA < 1.5 _
                Or (dblA >= 2.475 And dblA < 8.65) _
                Or (dblA >= 11.25 And dblA < 18.75) _
                Or dblA >= 25.2) And dblA < 47.6
    End Function

    Public Function Fingers(ByRef dblA As Double, ByRef blnValid As Boolean) As String
        On Error GoTo Err1
        Fingers = ""
        If dblA < 0 Or dblA > 180 Then Err.Raise(vbObjectError + 1, "cMoon.Fingers", "dblA not valid: " & dblA)

        ' The first threshold passed wins, and each band's index is 2 above the previous plus
        ' intLanguage, so 10 gives strTexts(1224 + intLanguage).
        If dblA < 0.25 Then Return strTexts(1204 + intLanguage)
        If dblA < 0.5 Then Return strTexts(1206 + intLanguage)
        If dblA < 1.5 Then Return strTexts(1208 + intLanguage)
        If dblA < 2.475 Then Return strTexts(1210 + intLanguage)
        If dblA < 3.425 Then Return strTexts(1212 + intLanguage)
        If dblA < 4.4 Then Return strTexts(1214 + intLanguage)
        If dblA < 5.4 Then Return strTexts(1216 + intLanguage)
        If dblA < 6.475 Then Return strTexts(1218 + intLanguage)
        If dblA < 7.625 Then Return strTexts(1220 + intLanguage)
        If dblA < 8.65 Then Return strTexts(1222 + intLanguage)
        If dblA < 11.25 Then Return strTexts(1224 + intLanguage)
        If dblA < 13.75 Then Return strTexts(1226 + intLanguage)
        If dblA < 16.25 Then Return strTexts(1228 + intLanguage)
        If dblA < 18.75 Then Return strTexts(1230 + intLanguage)
        If dblA < 25.2 Then Return strTexts(1232 + intLanguage)
        If dblA < 30.8 Then Return strTexts(1234 + intLanguage)
        If dblA < 36.4 Then Return strTexts(1236 + intLanguage)
        If dblA < 42 Then Return strTexts(1238 + intLanguage)
        If dblA < 47.6 Then Return strTexts(1240 + intLanguage)

        ' Covers 47.6 up to 180.
        Return strTexts(1242 + intLanguage)

Err1:
        ' Only the range error is handled: a message is shown, blnValid becomes False and the
        ' empty result is returned. The method never sets blnValid to True.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

End Class

' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which is
' not to be had here. It holds only the two members LunaCal calls: Format, for the numeric
' patterns of digit placeholders the program uses ("00", "##0.0", "##.####", "0.000" ...), with
' VB6's results, and TabLayout, which joins its arguments with tabs.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support

        ' Formats a number with a pattern of '0' (digit always shown) and '#' (digit shown only
        ' when significant) placeholders and an optional '.': VB6 keeps the decimal point even
        ' when no decimals follow, so Format(31, "##.####") is "31.", and rounds half away
        ' from zero.
        Public Function Format(ByVal Expression As Object, ByVal Style As String) As String
            Dim dblValue As Double = CDbl(Expression)
            Dim intPoint As Integer = Style.IndexOf("."c)
            Dim strInt As String = If(intPoint < 0, Style, Style.Substring(0, intPoint))
            Dim strDec As String = If(intPoint < 0, "", Style.Substring(intPoint + 1))
            Dim dblRounded As Double = Math.Round(Math.Abs(dblValue), strDec.Length, MidpointRounding.AwayFromZero)
            Dim strDigits As String = dblRounded.ToString("F" & strDec.Length, Globalization.CultureInfo.InvariantCulture)
            Dim strWhole As String = strDigits.Split("."c)(0)
            Dim strFraction As String = If(strDec.Length > 0, strDigits.Split("."c)(1), "")
            ' whole part: no digit beyond what the '0' placeholders require when it is zero
            Dim intMinWhole As Integer = strInt.Length - strInt.Replace("0", "").Length
            If strWhole = "0" Then strWhole = ""
            strWhole = strWhole.PadLeft(intMinWhole, "0"c)
            ' decimals: '#' places drop trailing zeros, '0' places keep them
            Dim intMinDec As Integer = strDec.LastIndexOf("0"c) + 1
            Do While strFraction.Length > intMinDec AndAlso strFraction.EndsWith("0")
                strFraction = strFraction.Substring(0, strFraction.Length - 1)
            Loop
            Dim strResult As String = strWhole
            If intPoint >= 0 Then strResult &= Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & strFraction
            If dblValue < 0 AndAlso dblRounded <> 0 Then strResult = "-" & strResult
            Return strResult
        End Function

        ' Joins the values with tab characters, as Debug.Print's comma layout did in VB6.
        Public Function TabLayout(ByVal ParamArray Args() As Object) As String
            Return String.Join(vbTab, Args)
        End Function

    End Module
End Namespace

Imports System.Math
Imports System.IO
Imports LunaCal.clsMoon
Imports LunaCal.clsSun


Module Main
    Public strTexts() As String                 ' contains program text, from Text.dat
    Public intNTexts As Integer                 ' number of strings in strTexts
    ' The following contain options to be saved as an .ini file.
    Public udtCriterion As CriterionOptions
    Public udtAnalyze As AnalyzeOptions
    ''' <summary>
    ''' 67 entries, each needing Initialize before its dblT array is used.
    ''' </summary>
    Public udtVisibilitySave(66) As VisibilitySave
    Public udtBSky As BSkySave
    Public blnChangedInput As Boolean           ' changed input flag to draw input screen
    Public strDecimalSymbol As String           ' decimal symbol
    Public Const ReleaseVersion As Boolean = True  ' true if this is a release version rather than a beta version
    Public Const FixMax As Integer = 10592250   '  2600 Dec 31 19:00, moon tables then start to become undefined
    Public Const FixMaxInput As Integer = 10591519 ' same, at Jan 1.5

    '******************************* Constants *******************************

    Public Const RADCON As Double = 180 / PI    ' radian conversion, deg/rad
    Public Const TwoPi As Double = 2 * PI
    Public Const SQRT2 As Double = 1.4142135623731 'sqrt(2)
    Public Const TMin As Short = -162           ' lowest temperature, °C
    Public Const TSetMin As Short = -90         ' lowest temperature that can be set by CheckTemperature
    Public Const TMax As Short = 70             ' highest temperature, °C
    Public Const PMin As Short = 0              ' lowest pressure, mbar
    Public Const PSetMax As Short = 1150        ' highest pressure set in CheckPressure
    Public Const PMax As Short = 1550           ' highest pressure, mbar
    Public Const HMin As Short = 0              ' lowest relative humidity, %
    Public Const HMax As Short = 100            ' highest relative humidity, %
    Public Const HeightMin As Short = -1000     ' min height, m
    Public Const HeightMax As Integer = 100000  ' max height, m
    Public Const LongMax As Double = 2.147483647E+09 ' maximum long Integer

    '**************************** Constants also used in clsMoon *****************

    Public Const LunAcc As Double = -25.858     ' value of ΔT + longitude from which moon tables are calculated. = -(ΔT value given in 1620 page 34) - (36 arcsec from 1620 page 35) = -17.191 - 8.667
    Public Const LunAccDTTables As Short = -26  ' same value as LunAcc, but rounded to nearest integer. Used with degrees table
    Public Const LunAccPast As Double = -25.7376 ' spline fit from -1999 to 1600 deltaT tables, U longitude, in 1620.pdf
    Public Const LunAccMoon As Double = -23.8946 ' value of deltaT from which moon lat and long were calculated

    '*************************** Integers for counting loops and tables  ******************

    Public Const NDeltaTModern As Short = 197   ' number of lines with observed deltaT data, 1657 to 2007 inclusive


    '**************************** Language version **************************

    Public Const intNLanguages As Short = 2     ' number of languages available

    ' Constants giving the size of each string in "Text.dat"

    Public Const intStringBase As Integer = 8
    ''' <summary>
    ''' Each block here holds two strTexts entries per item, one per language, so the next base
    ''' is always base + 2 × count. For example, 8 + 2 × 38 = 84 and 1308 + 2 × 8 = 1324.
    ''' Changing any count means shifting every later base.
    ''' </summary>
    Public Const intNDatevbLabels As Integer = 38
    Public Const intfrmCriterionBase As Integer = 84
    Public Const intNCriterionLabels As Integer = 13
    Public Const intfrmDateBase As Integer = 110
    Public Const intNDateLabels As Integer = 69
    Public Const intfrmLocationBase As Integer = 248
    Public Const intNLocationLabels As Integer = 76
    Public Const intfrmObserverBase As Integer = 400
    Public Const intNObserverLabels As Integer = 7
    Public Const intfrmOptionsBase As Integer = 414
    Public Const intNOptionsLabels As Integer = 32
    Public Const intfrmTimeBase As Integer = 478
    Public Const intNTimeLabels As Integer = 28
    Public Const intfrmWeatherBase As Integer = 534
    Public Const intNWeatherLabels As Integer = 34
    Public Const intAnalyzeBase As Integer = 602
    Public Const intNAnalyzeLabels As Integer = 17
    Public Const intclsMoonBase As Integer = 636
    Public Const intNclsMoonLabels As Integer = 20
    Public Const intclsHBodyBase As Integer = 676
    Public Const intNclsHBodyLabels As Integer = 62
    Public Const intListBase As Integer = 800
    Public Const intNListDatevb As Integer = 39
    Public Const intListfrmCriterionBase As Integer = 878
    Public Const intNListCriterion As Integer = 30
    Public Const intListfrmWeatherBase As Integer = 938
    Public Const intNListWeather As Integer = 4
    Public Const intListAnalyzeBase As Integer = 946
    Public Const intNListAnalyze As Integer = 16
    Public Const intListclsMoonFirstVisibleBase As Integer = 978
    Public Const intNListMoonFirstVisible As Integer = 81
    Public Const intListclsMoonWriteDMSTimeBase As Integer = 1140
    Public Const intNListMoonWriteDMSTime As Integer = 3
    Public Const intListclsMoonBackToBackTextBase As Integer = 1146
    Public Const intNListMoonBackToBackText As Integer = 5
    Public Const intListclsMoonConjunctionTextBase As Integer = 1156
    Public Const intNListMoonConjunctionText As Integer = 4
    Public Const intListclsMoonFullTextBase As Integer = 1164
    Public Const intNListMoonFullText As Integer = 4
    Public Const intListclsMoonNewMoonTableBase As Integer = 1172
    Public Const intNListMoonNewMoonTable As Integer = 4
    Public Const intListclsMoonAnalyzeSightingsBase As Integer = 1180
    Public Const intNListMoonAnalyzeSightings As Integer = 12
    Public Const intListclsMoonFingersBase As Integer = 1204
    Public Const intNListMoonFingers As Integer = 20
    Public Const intListclsMoonCriterionTextBase As Integer = 1244
    Public Const intNListMoonCriterionText As Integer = 8
    Public Const intListMainDirectionBase As Integer = 1260
    Public Const intNListMainDirectionText As Integer = 8
    Public Const intListfrmGraphDrawProbBase As Integer = 1276
    Public Const intNListfrmGraphDrawProb As Integer = 4
    Public Const intListfrmGraphLightcurveBase As Integer = 1284
    Public Const intNListfrmGraphLightcurve As Integer = 5
    Public Const intListfrmGraphDrawgraphBase As Integer = 1294
    Public Const intNListfrmGraphDrawgraph As Integer = 5
    Public Const intListfrmGraphGraphResizeBase As Integer = 1304
    Public Const intNListfrmGraphResize As Integer = 1
    Public Const intListclsSunBase As Integer = 1306
    Public Const intNListclsSun As Integer = 1
    Public Const intListcalccurve As Integer = 1308
    Public Const intNListCalCurve As Integer = 8
    Public Const intListHelpBase As Integer = 1324 ' Help test starts here


    '********************************* Functions for calculating with integers ******************************

    Public Function MyMod(ByRef lngA, ByRef lngB) As Integer
        ' replacement for function Mod, which works for negative numbers
        ' input and output must be integers
        If Abs(lngA) > 1000000000 Then
            ' Above 1e9 in magnitude the integer path is skipped. The remainder is taken as a
            ' floor-based fraction of lngA / lngB times lngB, then rounded when returned as
            ' Integer.
            MyMod = (lngA / lngB - Int(lngA / lngB)) * lngB ' if lngA is extremely large,
        Else
            MyMod = lngA Mod lngB                           ' must be overflow around 4e30 or whatever
            ' VB Mod keeps the sign of lngA, so a positive lngB is added to give a result from
            ' 0 to lngB - 1. For example, MyMod(-7, 3) = -1 + 3 = 2.
            If MyMod < 0 Then MyMod += lngB                 ' something is probably overflowing here
        End If
    End Function


    '********************************* Functions for range reduction ***********************************

    Public Function Frac(ByRef dblX As Double) As Double
        'returns the fractional part of dblX in the range 0 to 1.
        Return dblX - Int(dblX)
    End Function

    Public Function dblMod(ByRef dblX As Double, ByRef intI As Short) As Double
        ' mod function for floating point numbers
        ' returns a number between 0 and intI, e.g. intI = 360 for degrees, 24 for hours.
        Dim dblY As Double = dblX / intI
        ' Int rounds down, so negative input wraps upward. For example, dblMod(-30, 360) =
        ' 330.
        Return Frac(dblY) * intI
    End Function

    ''' <summary>
    ''' Example: FracCirc(-30) = 330 and FracCirc(725) = 5.
    ''' </summary>
    Public Function FracCirc(ByRef dblX) As Double
        'Converts dblX to a number in the range 0 to 360. dblX can be double, Single or Integer
        Return dblX - 360 * Int(dblX / 360)
    End Function

    ''' <summary>
    ''' The result lies in (-180, 180]. For example, 190 gives -170, and -180 gives 180.
    ''' </summary>
    Public Function FracCirc2(ByRef dblX) As Double
        'Converts dblX to a number in the range -180 to 180
        Dim dblY As Double = dblX - 360 * Int(dblX / 360)
        ' Exactly 180 is kept rather than turned into -180.
        If dblY > 180 Then dblY -= 360
        Return dblY
    End Function

    Public Function FracRadCirc(ByRef dblX) As Double
        ' converts dblX to the range 0 to 2 Pi. dblX can be double, Single or Integer,
        ' but the output is always Double
        Return dblX - TwoPi * Int(dblX / TwoPi)
    End Function


    '********************************* Trigonometric functions *********************************

    Public Function sinD(ByRef dblX As Double) As Double
        ' sine function for degrees
        Return Sin(FracCirc(dblX) / RADCON)
    End Function

    Public Function cosD(ByRef dblX As Double) As Double
        ' cosine function for degrees
        Return Cos(FracCirc(dblX) / RADCON)
    End Function

    Public Function tanD(ByRef dblX As Double) As Double
        ' tangent function for degrees
        Return Tan(FracCirc(dblX) / RADCON)
    End Function

    ''' <summary>
    ''' Input outside -1..1 is clamped to 0° or 180° instead of producing NaN. This also avoids
    ''' dividing by zero at ±1 in the Atan form below.
    ''' </summary>
    Public Function acosD(ByRef dblX As Double) As Double
        ' inverse cosine function for degrees
        If dblX >= 1 Then
            Return 0
        ElseIf dblX <= -1 Then
            Return 180
        Else : Return Atan(-dblX / Sqrt(1 - Square(dblX))) * RADCON + 90
        End If
    End Function

    ''' <summary>
    ''' Input outside -1..1 is clamped to ±90°. This also avoids a zero denominator at ±1.
    ''' </summary>
    Public Function asinD(ByRef dblX As Double) As Double
        ' inverse sine function for degrees
        If dblX >= 1 Then
            Return 90
        ElseIf dblX <= -1 Then
            Return -90
        Else : Return Atan(dblX / Sqrt(1 - Square(dblX))) * RADCON
        End If
    End Function

    ''' <summary>
    ''' The result always lies in [0, 360). For example, atn2D(-1, -1) = 45 + 180 = 225 and
    ''' atn2D(-1, 1) = -45 + 360 = 315.
    ''' </summary>
    Public Function atn2D(ByRef dblY As Double, ByRef dblX As Double) As Double
        ' inverse tangent function for degrees
        ' returns a number between 0 and 360, and gives the correct result for any
        ' value of x and y, unlike the Atan function
        If dblX = 0 Then
            ' With dblX = 0 the angle is straight up or down. 0,0 returns 90.
            If dblY >= 0 Then
                Return 90
            Else : Return 270
            End If
        ElseIf dblX < 0 Then
            ' For dblX < 0, Atan's result is off by 180° whatever the sign of dblY, so both
            ' branches add 180.
            If dblY < 0 Then
                Return Atan(dblY / dblX) * RADCON + 180
            Else : Return Atan(dblY / dblX) * RADCON + 180
            End If
        ElseIf dblY < 0 Then
            ' Fourth quadrant: Atan gives a negative value, and adding 360 brings it into
            ' range.
            Return Atan(dblY / dblX) * RADCON + 360
        Else : Return Atan(dblY / dblX) * RADCON
        End If
    End Function


    '*********************************** Functions used in numerical analysis *******************************

    Public Function Square(ByRef dblX As Double) As Double
        ' the square function
        Return dblX * dblX
    End Function

    ''' <summary>
    ''' In every supported case dblY(k) is the value at x = k, so dblY(0) is at x = 0. Only 2, 3
    ''' or 5 points are accepted.
    ''' </summary>
    Public Function Interp(ByRef dblY() As Double, ByRef dblX As Double, ByRef intN As Short, Optional ByRef blnVerbose As Boolean = False) As Double
        ' from Numerical Recipes 3.1 page 108
        ' This program interpolates data given in an array dblY(0 To intN - 1)
        ' such that dblY(intN / 2 - 1) corresponds to x = 0, dblY(intN / 2) to x = 1, etc
        ' Based on page 108 of Numerical Recipes.
        On Error GoTo Err
        Select Case intN

            Case 2
                ' trivial linear interpolation
                If (dblX < 0 Or dblX > 1) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                Return (dblY(1) - dblY(0)) * dblX + dblY(0)

            Case 3
                If (dblX < 0.5 Or dblX > 1.5) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                ' Three-point Lagrange parabola through x = 0, 1 and 2. It returns dblY(1)
                ' exactly at x = 1.
                Return dblY(0) * (dblX - 1) * (dblX - 2) / 2 - dblY(1) * dblX * (dblX - 2) + dblY(2) * dblX * (dblX - 1) / 2

            Case 5
                ' Use 5-point Stirling's interpolation formula. The error should be of order (dblX^4 - dblX^2/4) times
                ' the fifth difference. This is to be used for 1.5 <= dblX <=2.5. It will run beyond these limits.
                ' For dblX beyond 0.5 or 2.5, use 3-point parabolic interpolation.

                If (dblX < 1.5 Or dblX > 2.5) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                ' dblW is measured from the centre point dblY(2). At dblW = 0 the result is
                ' dblY(2), and at dblW = 1 it reduces to dblY(3).
                Dim dblW As Double = dblX - 2
                Return dblY(2) + dblW / 2 * (dblY(3) - dblY(1)) + dblW * dblW / 2 * (dblY(3) - 2 * dblY(2) + dblY(1)) + _
                dblW * (dblW * dblW - 1) / 12 * (dblY(4) - 2 * dblY(3) + 2 * dblY(1) - dblY(0)) + _
                dblW * dblW * (dblW * dblW - 1) / 24 * (dblY(4) - 4 * dblY(3) + 6 * dblY(2) - 4 * dblY(1) + dblY(0))

            Case Else
                Err.Raise(vbObjectError + 513, "Main.Interp", "Incorrect number of points in Interp: " & intN)

        End Select
        Exit Function
Err:
        If Err.Number = vbObjectError + 513 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            End
        Else
            ' Errors other than the custom one are passed on to the caller.
            Err.Raise(Err.Number)
        End If
    End Function
    Public Function Prob(ByRef dblX As Double) As Double
        ' returns the integral over a gaussian from negative infinity to x
        ' from numerical recipes, page 224
        Dim dblZ As Double = Abs(dblX / SQRT2)
        Dim dblT As Double = 1 / (1 + dblZ / 2)
        Dim dblErf As Double = dblT * (1.48851587 + dblT * (-0.82215223 + dblT * 0.17087277))
        dblErf = dblT * (-0.18628806 + dblT * (0.27886807 + dblT * (-1.13520398 + dblErf)))
        dblErf = -Square(dblZ) - 1.26551223 + dblT * (1.00002368 + dblT * (0.37409196 + dblT * (0.09678418 + dblErf)))
        ' dblErf is still the logarithm of erfc / t at this point. Very negative values are
        ' taken as 0 rather than evaluating Exp.
        If dblErf < -80 Then
            dblErf = 0
        Else
            dblErf = dblT * Exp(dblErf)
        End If
        ' Uses the symmetry: for x ≥ 0 the result is 1 - erfc / 2, otherwise erfc / 2.
        If dblX >= 0 Then
            dblErf = 1 - dblErf / 2
        Else
            dblErf /= 2
        End If
        Return dblErf
    End Function

    ''' <summary>
    ''' Divides the natural logarithm by ln 10. For example, Log10(100) = 2. Input of 0 or below
    ''' gives -Infinity or NaN.
    ''' </summary>
    Public Function Log10(ByRef dblX As Double) As Double
        ' the base 10 logarithm function, More exact than Excel function log(x,10)
        Return Log(dblX) / 2.302585092994
    End Function

    ' **************************Communication with Text.dat *****************************
    Public Function ToIntNum(ByRef strLine As String) As String
        ' converts decimal numbers into the user preference format
        Dim strLine2 As String = strLine
        Dim i As Short
        For i = 1 To Len(strLine) - 1
            ' For example, with strDecimalSymbol "," the string "3.25" becomes "3,25". A dot
            ' in the final position is outside the loop and stays unchanged.
            If StrComp(Mid(strLine, i, 1), ".", CompareMethod.Binary) = 0 Then strLine2 = Left(strLine, i - 1) & strDecimalSymbol & _
            Right(strLine, Len(strLine) - i)
        Next
        Return strLine2
    End Function
    ''' <summary>
    ''' "Long" is always inclusive of dblMin and dblMax and also requires a whole number.
    ''' Because of the default bounds, only 0 passes unless bounds are given. Only "Double" uses
    ''' blnIncludeMin and blnIncludeMax.
    ''' </summary>
    Public Function GetValue(ByRef strLine As String, ByRef strType As String, _
    Optional ByRef dblMin As Double = 0, Optional ByRef dblMax As Double = 0, _
    Optional ByRef blnIncludeMin As Boolean = True, Optional ByRef blnIncludeMax As Boolean = True) As Boolean
        ' check whether the string is a number of the correct type
        ' there is no check for the correct number of decimal places
        ' if strType = long, check that the value is an integer
        ' if strType is string, dblMin, dblMax etc are ignored, and the string is simply assumed valid
        Select Case strType
            Case "String" : Return True
            Case "Long"
                If IsNumeric(strLine) Then
                    Return CDbl(strLine) >= dblMin And CDbl(strLine) <= dblMax And CDbl(strLine) = Int(CDbl(strLine))
                Else
                    Return False
                End If
            Case "Double"
                If IsNumeric(strLine) Then
                    Return (CDbl(strLine) > dblMin Or (CDbl(strLine) = dblMin And blnIncludeMin)) And _
                                    (CDbl(strLine) < dblMax Or (CDbl(strLine) = dblMax And blnIncludeMax))
                Else : Return False
                End If
            ' "#TRUE#" and "#FALSE#" are the forms written by VB's Write # statement.
            Case "Boolean" : Return strLine = "True" Or strLine = "False" Or strLine = "#TRUE#" Or strLine = "#FALSE#"
            ' For an unknown type the message is shown and the function returns False.
            Case Else : MsgBox("Invalid or unsupported type in GetValue")
        End Select

    End Function

    ''' <summary>
    ''' Only the first character is checked against strComment, so a comment must start in
    ''' column 1.
    ''' </summary>
    Public Function GetNextLine(Optional ByRef intFNo As Short = 1, Optional ByRef strComment As String = "#", _
        Optional ByRef blnDecimal As Boolean = True) As String
        ' this routine only reads the next line with valid data
        ' and ignores lines which are whitespace or beginning with "#"
        ' return value = "" if there is no valid data before EOF
        ' intFNo should be the number of the file being read
        ' if blnDecimal is true, replace the decimal symbol (".") with the user preferred symbol

        Dim strTemp As String = ""
        Dim blnOK As Boolean = False
        Do While Not EOF(intFNo) And Not blnOK
            ' Input # reads one comma- or newline-delimited field, so a value containing a
            ' comma is split across calls.
            Input(intFNo, strTemp)
            If Not strTemp = "" And Not Mid(strTemp, 1, 1) = strComment Then blnOK = True
        Loop
        ' The decimal symbol is replaced before the EOF check, so the result is blanked below
        ' even after conversion.
        If blnDecimal Then strTemp = ToIntNum(strTemp)
        ' if unable to locate valid data, empty the string
        If Not blnOK Then strTemp = ""
        Return strTemp
    End Function

    ' ************************************Miscellaneous routines**************************************************

    Public Sub CopyHBody(ByRef udtFrom As HBody, ByRef udtTo As HBody)
        ' Every HBody field is copied one at a time, so a field added to HBody must also be
        ' added here or it is left stale in udtTo.
        With udtTo
            .AltGeo = udtFrom.AltGeo
            .AltRefr = udtFrom.AltRefr
            .AltTopo = udtFrom.AltTopo
            .AzGeo = udtFrom.AzGeo
            .AzTopo = udtFrom.AzTopo
            .DeclGeo = udtFrom.DeclGeo
            .DeclTopo = udtFrom.DeclTopo
            .DistanceGeo = udtFrom.DistanceGeo
            .DistanceTopo = udtFrom.DistanceTopo
            .EclDecl = udtFrom.EclDecl
            .EclElong = udtFrom.EclElong
            .EclLong = udtFrom.EclLong
            .EclDeclTopo = udtFrom.EclDeclTopo
            .EclElongTopo = udtFrom.EclElongTopo
            .EclLongTopo = udtFrom.EclLongTopo
            .ElongationGeo = udtFrom.ElongationGeo
            .ElongationTopo = udtFrom.ElongationTopo
            .HourAngGeo = udtFrom.HourAngGeo
            .HourAngTopo = udtFrom.HourAngTopo
            .Phase = udtFrom.Phase
            .Radius = udtFrom.Radius
            .RAGeo = udtFrom.RAGeo
            .RATopo = udtFrom.RATopo
            .RefrValid = udtFrom.RefrValid
            .Fix = udtFrom.Fix
            .WidthTopo = udtFrom.WidthTopo
        End With
    End Sub

    Public Function strAngle(ByRef dblAngle As Double, ByRef blnValid As Boolean, Optional ByRef intDP As Short = 0) As String
        ' This function is used by other routines to convert dblAngle to the strLanguage sexagesimal output format
        ' This is not currently used to write output tables. In future could replace strTime

        Static udtDMS As DMS
        Dim dblRounding As Double
        Dim objDMS As New clsDMS
        On Error GoTo Err
        strAngle = ""
        blnValid = True

        ' define rounding value
        Select Case intDP
            ' Half of the smallest displayed unit, in degrees: 0.5° for whole degrees, 1/120°
            ' for half a minute, 1/7200° for half a second, and 1/7200 / 10^intDP° for decimal
            ' seconds. For example, 12.49999° with intDP = 0 shows as 12°30'00".
            Case -2 : dblRounding = 0.5
            Case -1 : dblRounding = 1 / 120
            Case 0 : dblRounding = 1 / 7200
            Case 1 To 8 : dblRounding = 1 / 7200 / 10 ^ intDP
            ' Raises the error caught below: a message box is shown, blnValid is set to False,
            ' and the empty string set above is returned.
            Case Else : Err.Raise(vbObjectError + 513, "Main.strAngle", "Invalid number of decimal places: " & intDP)
        End Select

        ' Adding the rounding with the sign of dblAngle rounds away from zero, so negative
        ' angles are rounded the same way as positive ones.
        objDMS.ToDMS(dblAngle + dblRounding * Sign(dblAngle), udtDMS, True)

        Select Case intLanguage
            Case 0
                ' English version
                ' add the negative sign, and only then round
                If dblAngle < -dblRounding And udtDMS.intDegreesHours = 0 Then
                    ' A Short of 0 cannot carry a minus sign, so angles such as -0°30' get
                    ' their minus written here. Below -dblRounding means the angle does not
                    ' round to zero.
                    strAngle = "-"
                Else : strAngle = ""
                End If
                Select Case intDP
                    Case -2 : strAngle += udtDMS.intDegreesHours & "°"
                    Case -1 : strAngle += udtDMS.intDegreesHours & "°" & Format(udtDMS.intMinutes, "00") & "'"
                    Case 0 : strAngle += udtDMS.intDegreesHours & "°" & Format(udtDMS.intMinutes, "00") & "'" & Format(Int(udtDMS.dblSeconds), "00") & Chr(34)
                    Case 1 To 8 : strAngle += udtDMS.intDegreesHours & "°" & udtDMS.intMinutes & "'" & Int(udtDMS.dblSeconds * 10 ^ intDP) / 10 ^ intDP & """"
                End Select


            Case 1
                ' Hebrew version
                strAngle = ""
                ' The Hebrew order is reversed, with seconds first and degrees last, and the
                ' minus for small negative angles is appended at the end.
                Select Case intDP
                    Case -2 : strAngle &= "°" & udtDMS.intDegreesHours
                    Case -1 : strAngle &= "'" & Format(udtDMS.intMinutes, "00") & "°" & udtDMS.intDegreesHours
                    Case 0 : strAngle &= Chr(34) & Format(Int(udtDMS.dblSeconds), "00") & "'" & Format(udtDMS.intMinutes, "00") & "°" & udtDMS.intDegreesHours
                    Case 1 To 8 : strAngle &= Chr(34) & Int(udtDMS.dblSeconds * 10 ^ intDP) / 10 ^ intDP & "'" & udtDMS.intMinutes & "°" & udtDMS.intDegreesHours
                End Select
                If dblAngle < -dblRounding And udtDMS.intDegreesHours = 0 Then strAngle = strAngle & "-"
            Case Else
                Err.Raise(vbObjectError + 513, "Main.strAngle", "Invalid intLanguage: " & intLanguage)
        End Select
        Exit Function
Err:
        If Err.Number = vbObjectError + 513 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(Err.Number, Err.Description)
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' dblTime is in days. Each case adds half of the last shown unit so that later truncation
    ''' rounds: 1/2880 is 30 s, 1/172800 is 0.5 s, 1/1728000 is 0.05 s, and 1/17280000 is 0.005
    ''' s. For example, 20:13:43 + 30 s = 20:14:13, shown as 20:14. Any other lngPrecision
    ''' returns 0.
    ''' </summary>
    Public Function CorrectTime(ByRef dblTime As Double, ByRef lngPrecision As Integer) As Double
        ' this function corrects for the rounding of dblTime in the format "##:##" or ##:##:##
        ' e.g. if lngPrecision = -1, it adds 1/2 minute to dblTime, so 20:13:43 -> 20:14
        ' This procedure is then suitable for Mod 1 or Frac
        Select Case lngPrecision
            Case -1 : CorrectTime = dblTime + 1 / 2880
            Case 0 : CorrectTime = dblTime + 1 / 172800
            Case 1 : CorrectTime = dblTime + 1 / 1728000
            Case 2 : CorrectTime = dblTime + 1 / 17280000
        End Select
    End Function


    Public Function strTime(ByRef dblTime As Double, ByRef strOldDate As String, Optional ByRef blnDateOnly As Boolean = False, _
    Optional ByRef blnTimeOnly As Boolean = False, Optional ByRef blnSuppressLocalGregorian As Boolean = False, _
    Optional ByRef blnIncludeDay As Boolean = False) As String
        ' this function converts dblTime to the correct string for the given date and time format
        ' lngPrecision gives the precision, 0 gives hours and minutes, 1 gives h, min and s
        ' if blnDateOnly is true, only the date is returned (this was strCalDate)
        ' if blnTimeOnly is true, only the time is returned
        ' if strOldDate is non-empty, the function returns the new date, otherwise "" (this was strDateTime)

        Dim blnOK As Boolean = True
        Dim udtDay As MyDate, udtTimeOut As Mytime
        ' strTime may override the global udtDate.enmDateType, so the caller's value is saved
        ' here and put back at the end.
        Dim SaveMode As DateType = udtDate.enmDateType

        ' round dblTime to the correct precision (four options)
        If blnSuppressLocalGregorian Then
            ' Forces the calendar of the display language: Gregorian for English, Hebrew for
            ' Hebrew.
            Select Case intLanguage
                Case 0 : udtDate.enmDateType = DateType.gregorian
                Case 1 : udtDate.enmDateType = DateType.Hebrew
            End Select
        End If
        ' The global lngPrecision is passed as lngPrecision - 1, so 0 (minutes) becomes
        ' CorrectTime's -1. Only global values 0 to 3 add any rounding.
        frmMain.ToDateTime(CorrectTime(dblTime, lngPrecision - 1), udtDay, udtDate.enmDateType, udtTimeOut, udtTime.enmTimeType, blnOK)
        If blnOK Then
            If blnDateOnly Then
                strTime = frmDate.WriteDate(udtDay, blnOK, blnSuppressLocalGregorian, False, blnIncludeDay, blnSuppressLocalGregorian)
            Else : strTime = frmDate.WriteDateTime(udtDay, udtTimeOut, strOldDate, lngPrecision - 1, blnTimeOnly, blnSuppressLocalGregorian)
            End If
        Else : strTime = "Date out of range."
        End If

        ' reset the date type to its original value
        udtDate.enmDateType = SaveMode
    End Function

    '********************************* Functions used in probability distributions ************************************

    Public Function Norm(ByRef dblX As Double, ByRef blnValid As Boolean) As Double
        ' returns the probability that a number in a normal distribution with standard deviation 1, mean 0,
        ' will have a value less than dblX.
        ' based on Numerical Recipes erfc function
        On Error GoTo Err
        blnValid = True
        Dim dblZ As Double = Abs(dblX) / 1.4142135
        Dim dblT As Double = 1 / (1 + dblZ / 2)
        Dim dblErfC As Double = -1.13520398 + dblT * (1.48851587 + dblT * (-0.82215223 + dblT * 0.17087277))
        dblErfC = 0.09678418 + dblT * (-0.186288608 + dblT * (0.27886807 + dblT * dblErfC))
        dblErfC = -dblZ * dblZ - 1.26551223 + dblT * (1.00002368 + dblT * (0.37409196 + dblT * dblErfC))
        ' dblErfC holds ln(erfc / t) until the exponent is taken. Below -70, erfc is treated
        ' as exactly 0.
        If dblErfC < -70 Then
            dblErfC = 0
        Else
            dblErfC = dblT * Exp(dblErfC)
        End If
        If dblX >= 0 Then
            dblErfC = 1 - dblErfC / 2
        Else
            dblErfC = dblErfC / 2
        End If
        ' On this error a message is shown, blnValid becomes False and the function returns 0.
        If dblErfC < 0 Or dblErfC > 1 Then Err.Raise(vbObjectError + 513, "Main.Norm", "Norm out of range: " & dblErfC)
        Return dblErfC
        Exit Function
Err:
        If Err.Number = vbObjectError + 513 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(Err.Number, Err.Description)
            Err.Raise(Err.Number)
        End If
    End Function

    Public Function NormInv(ByRef dblX As Double, ByRef blnValid As Boolean) As Double
        ' this function gives the value of x such that dblX = Norm(x)
        ' to the nearest 0.01.
        ' If n is the number of iterations, this requires ln 2/ln(2^n) = n/k iterations.
        ' K = n/k = 8 sigma/0.01 -> n = 10.

        On Error GoTo Err
        blnValid = True
        ' The code is vbObjectError, not vbObjectError + 513, so the handler re-raises it to
        ' the caller instead of showing a message.
        If dblX < 0 Or dblX > 1 Then Err.Raise(vbObjectError, "Main.NormInv", "dblX out of range: " & dblX)
        Dim dblA(2) As Double, dblXLim(2) As Double
        dblA(0) = 0 : dblXLim(0) = -8
        dblA(1) = 0.5 : dblXLim(1) = 0
        dblA(2) = 1 : dblXLim(2) = 8

        ' This is bisection over x from -8 to 8, halving the interval from a width of 16 until
        ' it is at most 0.01. That takes 11 passes, since 16 / 2^11 ≈ 0.0078.
        Do While dblXLim(2) - dblXLim(0) > 0.01
            ' dblXLim(0) = lower limit of x, dblXLim(1) = middle, dblXLim(2) = upper limit of x
            ' dblA(0) corresponds to dblXLim(0), etc
            If dblX > dblA(1) Then
                dblA(0) = dblA(1)
                dblXLim(0) = dblXLim(1)
            Else
                dblA(2) = dblA(1)
                dblXLim(2) = dblXLim(1)
            End If
            dblXLim(1) = (dblXLim(0) + dblXLim(2)) / 2
            dblA(1) = Norm(dblXLim(1), blnValid)
            ' If Norm fails, the function returns 0 with blnValid False.
            If Not blnValid Then Exit Function
        Loop
        ' Returns the midpoint of the final interval, so input near 0 or 1 gives values close
        ' to -8 or 8.
        Return dblXLim(1)
        Exit Function
Err:
        If Err.Number = vbObjectError + 513 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(Err.Number, Err.Description)
            Err.Raise(Err.Number)
        End If
    End Function

    '******************************************* Other functions ***************************************

    Public Sub Regress(ByRef dblX() As Double, ByRef dblY() As Double, ByRef intN As Short, ByRef dblA As Double, _
    ByRef dblB As Double, ByRef dblSD As Double, ByRef dblR2 As Double, ByRef dblCOV As Double)
        ' simple regression.
        ' results are saved as dblY = dblA + dblB * dblX
        ' dblSD is the normalised standard error of estimate
        ' dblR2 = RSq (regression coefficient squared
        ' dblCOV is the normalised covariance
        Dim dblSXX As Double = 0     ' sum of squares
        Dim dblSDX As Double = 0    ' sum of dblX
        Dim dblSXY As Double = 0  ' sum of dblX * dblY
        Dim dblSDY As Double = 0    ' sum of dblY
        Dim dblSYY As Double = 0    ' sum of squares of dblY
        Dim i As Short
        For i = 0 To intN - 1
            dblSXX += Square(dblX(i))
            dblSDX += dblX(i)
            dblSXY += dblX(i) * dblY(i)
            dblSDY += dblY(i)
            dblSYY += Square(dblY(i))
        Next
        ' dblD is 0 when intN < 2 or all dblX are equal. Double division then gives Infinity
        ' or NaN rather than raising an error.
        Dim dblD As Double = intN * dblSXX - Square(dblSDX)
        dblA = (dblSXX * dblSDY - dblSDX * dblSXY) / dblD
        dblB = (intN * dblSXY - dblSDX * dblSDY) / dblD
        dblSD = 0
        For i = 0 To intN - 1
            dblSD += Square(dblY(i) - dblA - dblB * dblX(i))
        Next
        ' Divides by intN, so this is the root-mean-square residual about the fitted line.
        dblSD = Sqrt(dblSD / intN)
        dblR2 = Square(intN * dblSXY - dblSDX * dblSDY) / dblD / (intN * dblSYY - Square(dblSDY))
        dblCOV = -dblSDX / dblD
    End Sub

    ''' <summary>
    ''' Numbers of 0 or below come back from Str. For positive numbers the sum of letter values
    ''' gives the number, and thousands recurse on intI \ 1000.
    ''' </summary>
    Public Function strHebInt(ByRef intI As Short) As String
        ' This function writes intI (integer number of years) as a Hebrew number
        ' This function only gives the correct result for integers from zero to 9000
        If intI <= 0 Then
            strHebInt = Str(intI)
        Else

            ' calculate the millenium number
            If intI >= 1000 Then
                strHebInt = strHebInt(intI \ 1000)
                ' The thousands part is followed by an apostrophe only from 10000 up.
                If intI >= 10000 And intI Mod 1000 > 0 Then strHebInt &= "'"
            Else
                strHebInt = ""
            End If

            ' Whole thousands end in the Hebrew word for thousands, for example 5000 becomes
            ' the letter for 5 followed by that word.
            If intI Mod 1000 = 0 Then
                strHebInt &= " אלפים"
            Else

                ' calculate the hundreds
                Select Case intI Mod 1000 \ 100
                    Case 1 : strHebInt &= "ק"
                    Case 2 : strHebInt &= "ר"
                    Case 3 : strHebInt &= "ש"
                    Case 4 : strHebInt &= "ת"
                    Case 5 : strHebInt &= "תק"
                    Case 6 : strHebInt &= "תר"
                    Case 7 : strHebInt &= "תש"
                    Case 8 : strHebInt &= "תת"
                    Case 9 : strHebInt &= "תתק"
                End Select

                ' calculate the tens
                If intI Mod 100 = 15 Then
                    ' 15 and 16 are written as 9 + 6 and 9 + 7, the customary forms, with the
                    ' gershayim already included.
                    strHebInt &= "ט""ו"
                ElseIf intI Mod 100 = 16 Then
                    strHebInt &= "ט""ז"
                Else
                    Select Case intI Mod 100 \ 10
                        Case 1 : strHebInt &= "י"
                        Case 2 : strHebInt &= "כ"
                        Case 3 : strHebInt &= "ל"
                        Case 4 : strHebInt &= "מ"
                        Case 5 : strHebInt &= "נ"
                        Case 6 : strHebInt &= "ס"
                        Case 7 : strHebInt &= "ע"
                        Case 8 : strHebInt &= "פ"
                        Case 9 : strHebInt &= "צ"
                    End Select

                    ' calculate the units
                    Select Case intI Mod 10
                        Case 1 : strHebInt &= "א"
                        Case 2 : strHebInt &= "ב"
                        Case 3 : strHebInt &= "ג"
                        Case 4 : strHebInt &= "ד"
                        Case 5 : strHebInt &= "ה"
                        Case 6 : strHebInt &= "ו"
                        Case 7 : strHebInt &= "ז"
                        Case 8 : strHebInt &= "ח"
                        Case 9 : strHebInt &= "ט"
                    End Select

                    ' VB evaluates And before Or. The test is true exactly when the part below
                    ' 1000 is one letter (a whole hundred below 500, a whole ten below 100, or
                    ' a unit), and that letter gets a geresh. Otherwise the gershayim goes
                    ' before the last letter, for example the last two letters of 784 are
                    ' written with the gershayim between them.
                    If intI Mod 100 = 0 And intI Mod 1000 < 500 Or intI Mod 10 = 0 And intI Mod 1000 < 100 Or intI Mod 1000 < 10 Then
                        strHebInt &= "'"
                    Else : strHebInt = Left(strHebInt, Len(strHebInt) - 1) & Chr(34) & Right(strHebInt, 1)
                    End If
                End If
            End If

        End If
    End Function

    Public Function strLanguage(ByRef strEnglish As String, ByRef strHebrew As String) As String
        ' returns either the English or Hebrew version of a string
        On Error GoTo Err
        Select Case intLanguage
            Case 0 : Return strEnglish
            Case 1 : Return strHebrew
            ' Any intLanguage other than 0 or 1 shows a message and the function returns
            ' Nothing, because the Return after Err.Raise is never reached.
            Case Else
                Dim strTemp As String = strEnglish
                Err.Raise(vbObjectError + 513, "main.strLanguage", "Invalid value of strLanguage: " & strTemp)
                Return strTemp
        End Select
        Exit Function
Err:
        If Err.Number = vbObjectError + 513 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
        Else
            Debug.Print(Err.Number, Err.Description)
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' strTexts stores English and Hebrew in alternating pairs from index 1260, with eight 45°
    ''' sectors centred on the compass points. Adding 22.5 makes 337.5..22.5 sector 0. For
    ''' example, an azimuth of 45 gives Int(67.5 / 45) = 1, so the index is 1262 + intLanguage.
    ''' </summary>
    Public Function strDirection(ByRef dblAzimuth As Double) As String
        ' this function converts the azimuth into direction, e.g. 45 -> NE
        Return strTexts(intListMainDirectionBase + Int(FracCirc(dblAzimuth + 22.5) / 45) * 2 + intLanguage)
    End Function

    ' ************************* function ran2 *******************************
    'returns a uniform random deviate between low and high
    Public gidum As Integer
    Public gix1, gix2, gix3 As Integer
    ''' <summary>
    ''' gr(1 To 97) is the shuffle table. Initialising clears the caller's initialize flag and
    ''' sets idum to 1, both ByRef, and that call returns 0 rather than a deviate.
    ''' </summary>
    Public Function ran1(ByRef idum As Integer, ByRef initialize As Boolean) As Double
        ' from numerical recipes 2007 page 783

        If initialize Or idum < 0 Then ' initialise
            initialize = False
            gix1 = (54773 - idum) Mod 259200
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix2 = gix1 Mod 134456
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix3 = gix1 Mod 243000
            For j As Integer = 1 To 97
                gix1 = (7141 * gix1 + 54773) Mod 259200
                gix2 = (8121 * gix2 + 28411) Mod 134456
                ' The two factors are 1/134456 and 1/259200, so each deviate is (gix1 + gix2 /
                ' 134456) / 259200, which lies in [0, 1).
                gr(j) = (gix1 + gix2 * 7.437377283274826E-06) * 3.858024691358025E-06
            Next
            idum = 1
            ran1 = 0
        Else
            ' Every product stays below 2^31: 7141 × 259199, 8121 × 134455 and 4561 × 242999
            ' are all about 1.1e9 to 1.9e9. Larger multipliers or moduli would overflow
            ' Integer.
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix2 = (8121 * gix2 + 28411) Mod 134456
            gix3 = (4561 * gix3 + 51349) Mod 243000
            ' VB "\" binds looser than "*", so this is (97 × gix3) \ 243000. With gix3 from 0
            ' to 242999, j runs from 1 to 97.
            Dim j As Integer = 1 + 97 * gix3 \ 243000
            If j > 97 Or j < 1 Then MsgBox("Error in ran1")
            ' The value returned is the stored deviate; the slot is then refilled, so
            ' successive outputs are shuffled.
            ran1 = gr(j)
            gr(j) = (gix1 + gix2 * 7.437377283274826E-06) * 3.858024691358025E-06
        End If
    End Function
    Public Function ran2(ByRef intLow As Integer, ByRef intHigh As Integer) As Integer
        ' ran1 is below 1, so this gives an integer from intLow to intHigh inclusive. For
        ' example, ran1 = 0.999 with 1..6 gives Int(5.994) + 1 = 6.
        Return Int(ran1(gidum, False) * (intHigh - intLow + 1)) + intLow
    End Function
    ''' <summary>
    ''' True for ran1 values from 0.5 up, about half the time.
    ''' </summary>
    Public Function blnran() As Boolean
        Return ran1(gidum, False) >= 0.5
    End Function

    ''' <summary>
    ''' In right-to-left mode the X position is mirrored from the right edge, with
    ''' intClientWidth left unscaled. For example, client width 800, intX 10, width 100 and
    ''' scale 1 give X = 690, which is 10 from the right edge.
    ''' </summary>
    Public Sub setsize(ByVal intX As Single, ByVal intY As Single, ByVal intWidth As Single, ByVal intHeight As Single, ByVal dblScale As Double, _
    ByVal intClientWidth As Single, ByRef sngScalePoint As Point, ByRef sngScaleSize As Size)
        ' sub to set the size and location of a graphics element
        ' in English, it just gets rounded
        ' in Hebrew, if the screen is resized, it should move to the other side of the client area,
        ' so that you can write to the left of the preselected option buttons.

        If blnRtl Then
            sngScalePoint.X = intClientWidth - (intX + intWidth) * dblScale
        Else : sngScalePoint.X = intX * dblScale
        End If
        sngScalePoint.Y = intY * dblScale
        sngScaleSize.Width = intWidth * dblScale
        sngScaleSize.Height = intHeight * dblScale
    End Sub

    ''' <summary>
    ''' This is a heap sort that carries the original indices along with the strings. With intN
    ''' of 0 or 1 the loop is skipped and the arrays are only copied.
    ''' </summary>
    Public Sub sortstrings(ByVal strOriginal() As String, _
                           ByRef strSorted() As String, _
                           ByRef intOrder() As Integer, _
                           ByRef intInverseOrder() As Integer, _
                           ByVal intN As Integer)
        ' Routine from page 231 of Numerical Recipes, to sort arrays of strings
        ' such that the first entry in strSorted has the same value as strOriginal is first alphabetically
        ' intOrder(i) is the element of the original array corresponding to strSorted(i)
        ' for input values with the same string arguments, the output will be in the order of the input
        Dim blnDone As Boolean = False
        Dim k As Integer
        Dim intL As Integer = intN / 2
        Dim intIR As Integer = intN - 1
        ReDim strSorted(intN - 1)
        ReDim intOrder(intN - 1)
        Dim intTemp(intN - 1) As Integer
        ReDim intInverseOrder(intN - 1)
        For i As Integer = 0 To intN - 1
            strSorted(i) = strOriginal(i)
            intOrder(i) = i
        Next
        Do While Not blnDone And intN > 1
            Dim strQ As String, intP As Integer
            If intL > 0 Then
                intL -= 1
                strQ = strSorted(intL)
                intP = intOrder(intL)
            Else
                strQ = strSorted(intIR)
                intP = intOrder(intIR)
                strSorted(intIR) = strSorted(0)
                intOrder(intIR) = intOrder(0)
                intIR -= 1
                ' Once the heap is down to one element, the held value goes to position 0 and
                ' the sort is complete.
                If intIR = 0 Then
                    strSorted(0) = strQ
                    intOrder(0) = intP
                    blnDone = True
                End If
            End If
            If Not blnDone Then
                Dim intJ As Integer = intL
                ' 0-based left child of node intL; k + k + 1 below steps to the next left
                ' child.
                k = (intL + 1) * 2 - 1
                Do While k <= intIR
                    If k < intIR Then
                        If strSorted(k) < strSorted(k + 1) Then k += 1 ' compare right and left offspring
                    End If
                    If strQ < strSorted(k) Then
                        ' if the parent is less than the highest offspring, change them (sift down)
                        strSorted(intJ) = strSorted(k)
                        intOrder(intJ) = intOrder(k)
                        intJ = k
                        k = k + k + 1
                    Else
                        ' Puts k past intIR so the sift-down loop ends.
                        k = intIR + 1  ' if the parent is larger than the
                    End If
                Loop
                strSorted(intJ) = strQ
                intOrder(intJ) = intP
            End If
        Loop
        ' sort the integers
        sortintegers(intOrder, intTemp, intInverseOrder, intN)
    End Sub

    Public Sub sortintegers(ByVal intOriginal() As Integer, _
                            ByRef intSorted() As Integer, _
                            ByRef intOrder2() As Integer, _
                            ByVal intN As Integer)
        ' sorts integer arrays
        Dim blnDone As Boolean = False
        Dim k As Integer
        Dim intL As Integer = intN / 2
        Dim intIR As Integer = intN - 1
        ReDim intSorted(intN - 1)
        ReDim intOrder2(intN - 1)
        For i As Integer = 0 To intN - 1
            intSorted(i) = intOriginal(i)
            intOrder2(i) = i
        Next
        Do While Not blnDone And intN > 1
            Dim intQ As Integer, intP As Integer
            If intL > 0 Then
                intL -= 1
                intQ = intSorted(intL)
                intP = intOrder2(intL)
            Else
                intQ = intSorted(intIR)
                intP = intOrder2(intIR)
                intSorted(intIR) = intSorted(0)
                intOrder2(intIR) = intOrder2(0)
                intIR -= 1
                If intIR = 0 Then
                    intSorted(0) = intQ
                    intOrder2(0) = intP
                    blnDone = True
                End If
            End If
            If Not blnDone Then
                Dim intJ As Integer = intL
                k = (intL + 1) * 2 - 1
                Do While k <= intIR
                    If k < intIR Then
                        If intSorted(k) < intSorted(k + 1) Then k += 1 ' compare right and left offspring
                    End If
                    If intQ < intSorted(k) Then
                        ' if the parent is less than the highest offspring, change them (sift down)
                        intSorted(intJ) = intSorted(k)
                        intOrder2(intJ) = intOrder2(k)
                        intJ = k
                        k = k + k + 1
                    Else
                        k = intIR + 1  ' if the parent is larger than the
                    End If
                Loop
                intSorted(intJ) = intQ
                intOrder2(intJ) = intP
            End If
        Loop
    End Sub

    '************* Variable types

    Public Structure VisibilitySave ' stores the results of calculations, so should be re-displayed without re-calculating.
        Dim lngFix As Integer
        Dim blnTopo As Boolean
        <VBFixedArray(5)> Public dblT() As Double
        Public dblQ As Double
        Public blnEasy As Boolean
        Public blnNotVisible As Boolean
        Public blnOverall As Boolean
        Public dblLevel As Double
        Public dblProbVis As Double
        Public blnNew As Boolean
        Public blnPhotometric As Boolean
        Public blnUpdated As Boolean
        Public blnNeverRises, blnNeverSets As Boolean
        ''' <summary>
        ''' Structures start with dblT as Nothing, so Initialize must run before dblT(0..5) is
        ''' used.
        ''' </summary>
        Public Sub Initialize()
            Me.dblT = New Double(5) {}
        End Sub
    End Structure

    Public Structure AnalyzeOptions
        Public intDataBase As Short                    ' location of database: 1 = Eincor, 2 = Mesopotamia, 3 = China, 4 = Yale cuneiforms
        Public blnEvening As Boolean                   ' true if points are sightings which occur after conjunction.
        Public intApparition As Short                  ' which apparition to consider
        Public intCriterion As Short                   ' which criterion best fits the data.
    End Structure

    Public Structure BSkySave
        Public dblFixSave, dblAltSave, dblAzSave As Double
        Public dblKA, dblKR, dblKOz, dblKW, dblX, dblXM, dblXS As Double
        Public dblRhoM, dblRhoS, dblRhoS2, dblMoonMag, dblSunAlt As Double
        Public dblZ, dblBNightBase, dblBMoonBase, dblBTwiBase, dblBDayBase As Double
    End Structure

    Public Structure City
        ' contains all the information for cities, except height, which is stored with the weather data
        Public strCity() As String                                  ' name of the city
        Public intNNeighborhoods As Short                           ' number of neighborhoods
        Public udtNeighborhood() As Neighborhood                    ' data for each neighborhood
    End Structure
    Public Structure Climate
        ' stores the weather data
        Public udtTemperature As Range, udtPressure As Range, udtHumidity As Range
    End Structure

    Public Structure ClockChange
        ' contains the date and time of a change to daylight savings time

        Public intHour As Short                     ' hour of change, range 0 to 23
        Public intDayOfWeek As Short                ' 1 = Sunday, 2 = Monday etc  U
        Public intWeekNo As Short                   ' week number, range -5 to 4
        Public intDate As Short                     ' date, range 1 to 31
        Public intMonthNo As Short                  ' month number, range 1 to 12
        Public enmDateType As DateType
    End Structure

    Public Structure CountryState
        ' contains all the information for countries or states
        ' strings containing the name, ie needed for frmLocation
        Public strCountryState() As String          ' name of the state or country
        Public intNTZ As Short                      ' number of different time zones
        Public udtTZ() As TimeZone                  ' array containing possible time zones
        Public intNCities As Short                  ' number of cities
        Public udtCity() As City                    ' each City structure
    End Structure
    Public Structure CriterionOptions
        ' the user defined smallest angular separation required to distinguish all bodies
        Public intType As Short                        ' the field type: 1 = definite, 2 = lunar/turner lower, 3 = new moon lower
        Public intDarkness As Short                    ' darkness requirement, 0 = dark sky, 1 = start of nautical twilight, 2 = lunar/turner lower
        Public intMeasTo As Short                      ' the body measured to: 0 = sun, 1 = moon, 2 = conjunction
        Public intBrightness As Short                  ' brightness requirement: 0 = moon bright compared to twilight. 1 = lunar/turner lower
        Public intMeasFrom As Short                    ' body the parameters are measured from: 0 = sun, 1 = moon, 2 = Earth, irrelevant for new moons.
        Public dblWhen As Double                       ' time criterion is visible: dblT before sunset (if -ve) or dblT after sunset (if +ve)
        Public intWhen As Short                        ' time criterion is visible: dblT before sunset (if -ve) or dblT after sunset (if +ve)
    End Structure
    Public Structure DMS
        ' if Degrees or hours, minutes and seconds etc are needed.
        ' sign > 0 is required to mean obs or RA > 0
        Public intDegreesHours As Short, intMinutes As Short, dblSeconds As Double, blnSign As Boolean
    End Structure

    Public Enum DateType
        ' lists the different types of date to be used in the menus
        Fixed
        JD
        JDE
        mjd
        gregorian
        julian
        Hebrew
        Islamic
    End Enum

    Public Structure GraphSave       ' stores options for the different types of graph.
        Public blnMode As Boolean       ' scatterplot or probability
        Public blnMercury As Boolean    ' true if Mercury will be displayed
        Public blnVenus As Boolean      ' true if Venus will be displayed
        Public blnJupiter As Boolean    ' Jupiter will be displayed
    End Structure

    Public Structure HBody
        ' this structure contains all the information needed for a body body with altitude like a star, planet or the moon.
        ' this is complicated because it needs to return Hebrew or English unicode, so cannot simply be stored in a string.
        Public EclLong As Double             ' saves ecliptic longitude without aberration
        Public EclDecl As Double             ' saves ecliptic latitude without aberration
        Public EclElong As Double            ' elongation from sun
        Public EclLongTopo As Double         ' saves ecliptic longitude at time of observation
        Public EclDeclTopo As Double         ' saves ecliptic latitude at time of observation
        Public EclElongTopo As Double        ' topocentric elongation from sun
        Public DistanceGeo As Double         ' saves distance from body
        Public DistanceTopo As Double        ' topocentric distance from body
        Public RAGeo, RATopo As Double           ' Right Ascension
        Public DeclGeo, DeclTopo As Double       ' declination
        Public HourAngGeo, HourAngTopo As Double ' hour angle, geocentric and topocentric
        Public AltGeo, AzGeo As Double           ' altitude, geocentric
        Public AltTopo, AzTopo As Double        ' altitude, topocentric, corrected for parallax and refraction
        Public AltRefr As Double             ' topocentric altitude corrected for refraction only
        Public RefrValid As Boolean          ' true if the topocentric altitude has been corrected for refraction and parallax
        Public Radius As Double              ' radius of body, Earth's equatorial radii
        Public Phase As Double               ' the phase angle
        Public WidthTopo As Double           ' the topocentric width of the body
        Public ElongationGeo As Double       ' elongation from Sun
        Public ElongationTopo As Double      ' topocentric elongation from Sun
        Public Fix As Double             ' last Fix for which this data was calculated
    End Structure

    Public Structure HelioPlanetSave
        Public Fix As Double
        Public L, B, R As Double
    End Structure

    Public Structure LocationData
        Public intNStatesCountries As Short                             ' number of states or countries in the whole world
        Public udtCountryState() As CountryState                        ' array containing the global location data
    End Structure

    Public Structure Location
        ' contains the location information, but not the weather data

        ' if using DMS mode:
        Public blnDMSMode As Boolean
        Public blnNameValid As Boolean  ' whether the position was determined using a location name
        Public strCountryState() As String                              ' name of the state or country
        Public strTownCity() As String                                  ' name of the city
        Public strNeighborhood() As String                              ' name of the neighborhood or district
        Public dblLatitude As Double
        Public udtLatitude As DMS                                       ' used if not using the menu option
        Public dblLongitude As Double
        Public udtLongitude As DMS                                      ' used if not using the menu option

        ' settings independent of DMSMode
        Public dblHeight As Double                                      ' the height above sea level in m

        ' stuff needed for time zones
        Public dblTZ As Double                                          ' the time zone being used only changes if One Time Zone is selected
        Public intTZH, intTZM As Short                                  ' the hours and minutes that the time zone is ahead of UT
        Public blnAhead As Boolean
        Public blnDST As Boolean                                        ' true if daylight savings time is being used
        Public blnDSTAuto As Boolean                                    ' true if the time and date of daylight saving time automatically change
        Public intNTZ As Short                                          ' number of different time zones at this place
        Public udtTZ() As TimeZone                                      ' time zones
    End Structure

    Public Structure MyDate
        Public enmDateType As DateType     ' determines whether this is Julian, Gregorian, Hebrew or Islamic
        Public dblDayNumber As Double      ' the Julian day number
        Public intDateOfMonth As Short     ' the date, range 1 to 31
        Public intMonth As Short           ' the month, 1 = Jan, 2 = Feb, etc
        Public intYear As Short            ' the year
        Public blnCE As Boolean            ' true for CE or AD, false for BCE or BC
        Public blneve As Boolean           ' true if it is after sunset (6 pm), during the evening of this date
    End Structure

    Public Enum TimeType
        ' defines the allowable time types
        utc
        localt
        meansolar
        truesolar
        gmst
        lst
        seasonal
    End Enum

    Public Structure Mytime
        ' holds the information used to record and calculate the time
        Public enmTimeType As TimeType    ' the type of time being stored
        Public bln24Hr As Boolean         ' true if in 24 hr mode, false if am/pm mode
        Public blnPM As Boolean           ' only used if bln24Hr is false. True if the time is displayed in PM, false if in AM
        Public udtDms As DMS              ' the time of day
        Public blnSecondTime As Boolean   ' set to true if the output time will correspond to the second occurence of the an hour,
        ' otherwise false.
    End Structure

    Public Structure Neighborhood
        ' stores information about a specific neighborhood
        Public strNeighborhood() As String       ' name of each neighborhood
        Public udtPosition As Position
        Public udtLocalClimate As Climate        ' local climate
    End Structure

    Public Structure Observer
        ' stores the observer options
        ' a "new" observer corresponds to an experienced observer for the first time.
        Public blnOverall As Boolean    ' false for a "young" observer
        Public dblLevel As Double
        ' note, the probability that a "young" observer will find an overall criterion
        ' visible = 1 - the probability that an Overall criterion is invisible.
        Public blnWomen As Boolean
        Public lngNWitnesses As Integer
        Public dblPopulation As Double
    End Structure

    Public Structure Position
        ' something of a vestigial structure.
        Public dblLatitude As Double        ' in degrees, positive for north (U)
        Public dblLongitude As Double       ' in degrees, positive for east
        Public dblHeight As Double          ' in metres
    End Structure

    Public Structure Range
        ' stores the mean, annual range, and daily range of a weather parameter
        Public dblMean As Double, dblAnnualRange As Double, dblDailyRange As Double
    End Structure

    Public Structure Sighting
        ' data on the observation and location of a visibility interval
        Public Year As Short                ' year of sighting, to nearest integer.
        Public Month As Short               ' month of sighting
        Public Day As Short                 ' date of sighting
        Public Longitude As Double          ' longitude where the sighting was made
        Public Latitude As Double           ' latitude where the sighting was made
        Public Height As Double             ' height (m) above sea level
    End Structure

    Public Structure StarData
        ' includes the names, right ascension, declination and possibly distance and proper motion of the star.
        Public strName() As String        ' name of the star
        Public dblRA As Double            ' right ascension of the star, radians
        Public dblDec As Double           ' declination of the star, radians
        Public dblDist As Double          ' distance from Earth (pc)
        Public dblDRA As Double           ' proper motion in right ascension
        Public dblDDec As Double          ' proper motion in declination
        Public dblDDist As Double         ' proper motion in distance
        Public dblMag As Double           ' visual magnitude of the star
        Public dblDiam As Double          ' diameter of star
    End Structure

    Public Structure TimeZone
        ' the last change is saved in order to avoid calculating 126 times for every table.
        Public blnLast As Boolean           ' set to true if this is the last time saved
        Public dblLast As Double            ' last time saved for that moon
        Public dblTZ As Double              ' the time zone
        Public blnDST As Boolean            ' true if daylight savings time is used
        Public udtDSTStart As ClockChange   ' day and time daylight savings time starts
        Public udtDSTEnd As ClockChange     ' day and time daylight savings time ends
    End Structure

    Public Structure TwiData
        ' certain functions are easier using arrays of altitude and twilight brightness
        ' this structure only contains the raw data,
        Public intNHS As Short      ' number of altitudes for each HS in the raw data
        Public intNAlt As Short     ' number of altitudes for the rest of the data
        Public intNDAZ As Short     ' number of values of DAZ
        Public HS() As Double       ' equivalent height of horizontal plane
        Public H() As Double        ' altitude above horizon.
        Public DAZ() As Double      ' the difference in azimuth between the body and point for which data was calculated, in radians
        Public LogB() As Double     ' Base 10 logarithm of b_twi
        Public Y2() As Double       ' y", also needed for Numerical Recipes splines.
    End Structure

    Public Enum WeatherBasis
        ' how the weather is updated
        GlobalW                     ' update for each location set by menu
        LocalW                      ' update for each neighborhood
        manual                      ' entered manually by user
        fixedw                      ' fixed in source code
    End Enum

    Public Structure Weather
        ' Current weather, ie what is used in the calculations
        Public udtBasis As WeatherBasis     ' how the weather is updated
        Public udtClimate As Climate        ' the weather parameters are taken from this climate
    End Structure

    Public Structure WeatherNow
        ' current weather including local every day variations etc.
        Public dblTemperature As Double
        Public dblPressure As Double
        Public dblHumidity As Double
    End Structure
    Public Structure VSOP
        ' VSOP data on the planets
        Public NL, NB, NR As Short
        ' Some coefficients have both A B and C array members, but can still be stored in a vector,
        ' because A is multiplied by Cos(B + Ct), such that this is the mixed product of three vectors
        ' and can be treated as a vector in three space.
        Public L() As Vector, B() As Vector, R() As Vector
    End Structure

    Public Structure Vector
        ' A vector structure, for saving the VSOP data
        Public N As Short
        Public A() As Double, B() As Double, C() As Double
    End Structure
    Public udtMercury As VSOP, blnMercury As Boolean            ' VSOP data on the planets
    Public udtVenus As VSOP, blnVenus As Boolean                ' blnPNNN = true if the Planet's data has been read from the file
    Public udtEarth As VSOP, blnEarth As Boolean
    Public udtMars As VSOP, blnMars As Boolean
    Public udtJupiter As VSOP, blnJupiter As Boolean
    Public udtSaturn As VSOP, blnSaturn As Boolean
    Public udtMercurySave, udtVenusSave, udtEarthSave As HelioPlanetSave
    Public udtMarsSave, udtJupiterSave, udtSaturnSave As HelioPlanetSave
    Public udtMoonSave, udtSunSave As HBody
    Public blnBTwi As Boolean
    Public udtBTwiData As TwiData
    Public blnDMSMode As Boolean                                ' set to true if the DMS mode menu function is selected
    Public udtTime As Mytime
    Public udtDate As MyDate
    Public dblDate, dblTime As Double
    Public udtLocation As Location, udtWeather As Weather, udtObserver As Observer                    ' global options
    Public udtLocationData As LocationData             ' global database of locations
    Public udtPosition As Position                             ' current position of the Observer
    Public udtLastWeatherPosition As Position
    Public intLastWeatherCountry, intLastWeatherCity, intLastWeatherNeighborhood As Short ' if future weather changes remember the country, city and neighborhood saved

    Public blnDeltaTRead As Boolean                                  ' universal value of deltaTread from DeltaT.dat is true if DeltaT has already been read in, to avoid unnecesarily opening files
    Public blnMoonMagRead As Boolean                                 ' true if Moon's magnitude has been read
    Public blnMoonRead As Boolean                                    ' true if Moon coefficients have been read
    Public blnStarRead As Boolean                                    ' true if Stars.dat has been read
    Public udtStar() As StarData                                   ' array containing information on the stars
    Public blnRefractRead As Boolean                                 ' true if refractive index file has been read
    Public intNStars As Short                                        ' number of stars in the dataset

    Public enmLastDateType As DateType, enmLastTimeType As TimeType  ' last Date and time types used for the date/time text box
    Public intLastPar, intLastPlanet As Short
    Public udtGraph As GraphSave                                         ' options for the graphs
    Public blnCancel As Boolean                                         ' true if the graph drawing subroutine has been cancelled
    ''' <summary>
    ''' strTime passes this minus one to CorrectTime, which rounds only for -1 to 2, so the
    ''' useful values are 0 to 3.
    ''' </summary>
    Public lngPrecision As Integer                                         ' precision of th time, 0 means minutes, 1 means seconds.
    Public lngGraphType As Integer                                     ' Graph type, 0 for date vs time, 1 for probability vs time
    Public lngMoonCalcMode As Integer                                  ' results are initially displayed in very brief mode, then the EXpress mode or the Advanced mode
    Public lngPlotMode As Integer                                      ' 0 for table, 1 for graph.
    ''' <summary>
    ''' ran1 uses only indices 1 to 97 as its shuffle table.
    ''' </summary>
    Public gr(98) As Double
    ''' <summary>
    ''' dblDeltaT has NDeltaTModern entries, indexed 0 to 196.
    ''' </summary>
    Public dblPastDeltaT(42), dblDeltaT(NDeltaTModern - 1) As Double                  ' historical values of deltaT, as given by Meeus' polynomials
    Public dblMoonMag(2, 180) As Double                              ' Lunar magnitudes between 99.5% and 100%
    Public lngMoonLR(5, 59), lngMoonB(4, 59) As Integer              ' the Moon's true longitude, latitude and distance

    Public intNIntegrals As Short                               ' number of integrals at which the altitude of the moon and sun are calculated
    ' to find out whether the bodies are visible between sunset and moonset
    Public dblRefA(15), dblRefR(15), dblRefR2(15) As Double          ' interpolation data for the refractive index.

    Public strFormat(8) As String                                    ' The format to be used for numbers with n decimal places, e.g. strFormat(2) = "0.00"

    ''' <summary>
    ''' 0 is English and 1 is Hebrew. This is also added as an offset within each English/Hebrew
    ''' pair in strTexts, and other values make strLanguage and strAngle show an error.
    ''' </summary>
    Public intLanguage As Short                                      ' language number
    Public strMsgBox As String, blnRtl As Boolean                    ' for Hebrew, and blnRtl is true if the program reads from Right to Left.

    Public DefaultTime As Mytime, DefaultDate As MyDate

End Module

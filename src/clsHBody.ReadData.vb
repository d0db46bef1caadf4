Option Strict Off
Option Explicit On

Imports System.IO

Partial Friend Class clsHBody

    '   Purpose : Read the data files of the heavenly bodies

    ' The data files lie in the program's folder. Each is read with GetNextLine, one comma- or
    ' newline-delimited field at a time (lines beginning with # are comments), and every value is
    ' checked with GetValue. A missing file, a value out of range or a file that ends too soon
    ' raises vbObjectError + 1 with source "clsHBody.ReadHBody"; the caller's handler shows it.
    Private Const MOONFILE As String = "Moon.dat"
    Private Const STARFILE As String = "Stars.dat"
    Private Const VSOPFILE As String = "VSOP87D.dat"
    Private Const MOONTERMS As Short = 60           ' number of terms in each table of Moon.dat
    Private Const MAXSTARS As Short = 60            ' udtVisibilitySave has room for 60 stars (slots 7 to 66)

    ''' <summary>
    ''' Reads the data on strWhat from its file:
    ''' "Moon": the 60 terms of the longitude and distance into lngMoonLR(0..5, 0..59) (multipliers of
    ''' D, M, M', F, then the longitude coefficient in 1e-6 degree and the distance coefficient in
    ''' 1e-3 km) and the 60 terms of the latitude into lngMoonB(0..4, 0..59), from Moon.dat.
    ''' "Star": the stars of Stars.dat into udtStar (0-based) and their number into intNStars.
    ''' "Earth", "Mercury", "Venus", "Mars", "Jupiter", "Saturn": the planet's VSOP87D series from
    ''' VSOP87D.dat into udtVSOP. Only the arguments for strWhat are changed, and only after the whole
    ''' record has been read without error.
    ''' </summary>
    Friend Sub ReadHBody(ByRef strWhat As String, ByRef udtVSOP As VSOP, ByRef lngMoonLR(,) As Integer, _
                         ByRef lngMoonB(,) As Integer, ByRef udtStar() As StarData)
        Dim strFile As String           ' name of the data file
        Dim strPath As String           ' full path of the data file
        Dim intFNo As Short             ' file number

        Select Case strWhat
            Case "Moon" : strFile = MOONFILE
            Case "Star" : strFile = STARFILE
            Case "Earth", "Mercury", "Venus", "Mars", "Jupiter", "Saturn" : strFile = VSOPFILE
            Case Else
                Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", "No data file for " & strWhat)
                Exit Sub
        End Select

        strPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strFile)
        If Not File.Exists(strPath) Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", "File not found: " & strPath)
        End If

        intFNo = FreeFile()
        FileOpen(intFNo, strPath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Try
            Select Case strWhat
                Case "Moon" : ReadMoonFile(intFNo, strFile, lngMoonLR, lngMoonB)
                Case "Star" : ReadStarFile(intFNo, strFile, udtStar)
                Case Else : ReadVSOPFile(intFNo, strFile, strWhat, udtVSOP)
            End Select
        Finally
            FileClose(intFNo)
        End Try
    End Sub

    ' Reads Moon.dat: a count (60) and 60 rows of six integers, then a count (60) and 60 rows of
    ' five integers. Nothing but comments may follow.
    Private Sub ReadMoonFile(ByRef intFNo As Short, ByRef strFile As String, _
                             ByRef lngMoonLR(,) As Integer, ByRef lngMoonB(,) As Integer)
        Dim lngLR(5, MOONTERMS - 1) As Integer
        Dim lngB(4, MOONTERMS - 1) As Integer
        Dim intX As Short               ' term
        Dim intY As Short               ' column
        Dim strWhere As String

        ' Smallest and largest multiplier of D, M, M' and F. TrueHBody takes E^|M| from an
        ' array of E^0 to E^2, so M must lie between -2 and 2.
        Dim dblMinArg() As Double = {0, -2, -6, -6}
        Dim dblMaxArg() As Double = {6, 2, 6, 6}

        ' longitude and distance
        If ReadHBodyLong(intFNo, strFile, "number of terms of the longitude and distance", 0, 32767) <> MOONTERMS Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": the longitude and distance table must have " & _
                      CStr(MOONTERMS) & " terms")
        End If
        For intX = 0 To MOONTERMS - 1
            strWhere = "longitude and distance term " & CStr(intX + 1)
            For intY = 0 To 3
                lngLR(intY, intX) = ReadHBodyLong(intFNo, strFile, strWhere, dblMinArg(intY), dblMaxArg(intY))
            Next intY
            lngLR(4, intX) = ReadHBodyLong(intFNo, strFile, strWhere, -100000000, 100000000)
            lngLR(5, intX) = ReadHBodyLong(intFNo, strFile, strWhere, -100000000, 100000000)
        Next intX

        ' latitude
        If ReadHBodyLong(intFNo, strFile, "number of terms of the latitude", 0, 32767) <> MOONTERMS Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": the latitude table must have " & _
                      CStr(MOONTERMS) & " terms")
        End If
        For intX = 0 To MOONTERMS - 1
            strWhere = "latitude term " & CStr(intX + 1)
            For intY = 0 To 3
                lngB(intY, intX) = ReadHBodyLong(intFNo, strFile, strWhere, dblMinArg(intY), dblMaxArg(intY))
            Next intY
            lngB(4, intX) = ReadHBodyLong(intFNo, strFile, strWhere, -100000000, 100000000)
        Next intX

        If GetNextLine(intFNo, "#", False) <> "" Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": unexpected data after the latitude table")
        End If

        lngMoonLR = lngLR
        lngMoonB = lngB
    End Sub

    ' Reads Stars.dat: one record of ten fields a star, up to the end of the file.
    Private Sub ReadStarFile(ByRef intFNo As Short, ByRef strFile As String, _
                             ByRef udtStar() As StarData)
        Dim udtNew() As StarData
        Dim intN As Short               ' number of stars read
        Dim intX As Short
        Dim strName As String
        Dim strWhere As String

        ReDim udtNew(MAXSTARS - 1)
        intN = 0
        Do
            strName = GetNextLine(intFNo, "#", False)
            If strName = "" Then Exit Do
            If intN >= MAXSTARS Then
                Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": more than " & CStr(MAXSTARS) & " stars")
            End If
            strWhere = "star " & CStr(intN + 1) & " (" & strName & ")"
            ' the English name is the one the program uses, so it must be unique and not a body's name
            Select Case strName
                Case "Sun", "Moon", "Earth", "Mercury", "Venus", "Mars", "Jupiter", "Saturn"
                    Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": " & strWhere & " has the name of a body")
            End Select
            For intX = 0 To intN - 1
                If udtNew(intX).strName(0) = strName Then
                    Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": " & strWhere & " appears twice")
                End If
            Next intX

            With udtNew(intN)
                ReDim .strName(1)
                .strName(0) = strName
                .strName(1) = ReadHBodyField(intFNo, strFile, strWhere & " Hebrew name", False)
                .dblRA = ReadHBodyDouble(intFNo, strFile, strWhere & " right ascension", 0, 360, True, False)
                .dblDec = ReadHBodyDouble(intFNo, strFile, strWhere & " declination", -90, 90)
                .dblDist = ReadHBodyDouble(intFNo, strFile, strWhere & " distance", 0, 1000000000.0#, False)
                .dblDRA = ReadHBodyDouble(intFNo, strFile, strWhere & " proper motion in right ascension", -1000, 1000)
                .dblDDec = ReadHBodyDouble(intFNo, strFile, strWhere & " proper motion in declination", -100, 100)
                .dblDDist = ReadHBodyDouble(intFNo, strFile, strWhere & " radial velocity", -10000, 10000)
                .dblMag = ReadHBodyDouble(intFNo, strFile, strWhere & " magnitude", -30, 30)
                .dblDiam = ReadHBodyDouble(intFNo, strFile, strWhere & " diameter", 0, 1.0E+12, False)
            End With
            intN += 1
        Loop

        If intN = 0 Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": no stars")
        End If
        ReDim Preserve udtNew(intN - 1)
        udtStar = udtNew
        intNStars = intN
    End Sub

    ' Reads the series of the planet strPlanet from VSOP87D.dat. Each planet's record is its name,
    ' then for L, B and R in turn the number of powers of tau and, for each power, the number of
    ' terms followed by the terms A, B, C. The records of the other planets are read past (and
    ' checked as well).
    Private Sub ReadVSOPFile(ByRef intFNo As Short, ByRef strFile As String, _
                             ByRef strPlanet As String, ByRef udtVSOP As VSOP)
        Dim udtNew As New VSOP
        Dim udtSeries() As Vector       ' the powers of one coordinate
        Dim strName As String
        Dim strCoord As String          ' "L", "B" or "R"
        Dim strWhere As String
        Dim intC As Short               ' coordinate
        Dim intNPow As Short            ' number of powers
        Dim intP As Short               ' power
        Dim intN As Short               ' number of terms
        Dim intT As Short               ' term
        Dim dblAMax As Double           ' largest amplitude allowed
        Dim blnFound As Boolean

        blnFound = False
        Do
            strName = GetNextLine(intFNo, "#", False)
            If strName = "" Then
                Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": no data on " & strPlanet)
            End If
            Select Case strName
                Case "Earth", "Mercury", "Venus", "Mars", "Jupiter", "Saturn", "Uranus", "Neptune"
                Case Else
                    Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": a planet's name was expected instead of " & strName)
            End Select
            blnFound = (strName = strPlanet)

            For intC = 0 To 2
                strCoord = Mid("LBR", intC + 1, 1)
                ' L and B in radians, R in AU; the amplitudes of L1 are the mean motions in radians a
                ' millennium (26088 for Mercury)
                If intC = 0 Then dblAMax = 100000 Else dblAMax = 100
                intNPow = ReadHBodyLong(intFNo, strFile, strName & " " & strCoord & " number of powers", 1, 10)
                ReDim udtSeries(intNPow - 1)
                For intP = 0 To intNPow - 1
                    strWhere = strName & " " & strCoord & CStr(intP)
                    intN = ReadHBodyLong(intFNo, strFile, strWhere & " number of terms", 0, 32767)
                    udtSeries(intP).N = intN
                    ReDim udtSeries(intP).A(intN - 1)
                    ReDim udtSeries(intP).B(intN - 1)
                    ReDim udtSeries(intP).C(intN - 1)
                    For intT = 0 To intN - 1
                        udtSeries(intP).A(intT) = ReadHBodyDouble(intFNo, strFile, strWhere & " term " & CStr(intT + 1), -dblAMax, dblAMax)
                        udtSeries(intP).B(intT) = ReadHBodyDouble(intFNo, strFile, strWhere & " term " & CStr(intT + 1), -7, 7)
                        udtSeries(intP).C(intT) = ReadHBodyDouble(intFNo, strFile, strWhere & " term " & CStr(intT + 1), -10000000.0#, 10000000.0#)
                    Next intT
                Next intP
                Select Case intC
                    Case 0 : udtNew.NL = intNPow : udtNew.L = udtSeries
                    Case 1 : udtNew.NB = intNPow : udtNew.B = udtSeries
                    Case 2 : udtNew.NR = intNPow : udtNew.R = udtSeries
                End Select
            Next intC
        Loop Until blnFound

        udtVSOP = udtNew
    End Sub

    ' Returns the next field of the file; a file that ends first raises an error.
    Private Function ReadHBodyField(ByRef intFNo As Short, ByRef strFile As String, ByRef strWhere As String, _
                                    ByVal blnNumber As Boolean) As String
        Dim strField As String

        ' the files write numbers with a ".", which GetNextLine turns into the decimal symbol
        strField = GetNextLine(intFNo, "#", blnNumber)
        If strField = "" Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": the file ends too soon, at " & strWhere)
        End If
        Return strField
    End Function

    ' Returns the next field as a whole number between dblMin and dblMax.
    Private Function ReadHBodyLong(ByRef intFNo As Short, ByRef strFile As String, _
                                   ByVal strWhere As String, ByVal dblMin As Double, ByVal dblMax As Double) As Integer
        Dim strField As String

        strField = ReadHBodyField(intFNo, strFile, strWhere, True)
        If Not GetValue(strField, "Long", dblMin, dblMax) Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": invalid value at " & strWhere & ": " & strField)
        End If
        Return CInt(strField)
    End Function

    ' Returns the next field as a number between dblMin and dblMax.
    Private Function ReadHBodyDouble(ByRef intFNo As Short, ByRef strFile As String, _
                                     ByVal strWhere As String, ByVal dblMin As Double, ByVal dblMax As Double, _
                                     Optional ByVal blnIncludeMin As Boolean = True, Optional ByVal blnIncludeMax As Boolean = True) As Double
        Dim strField As String

        strField = ReadHBodyField(intFNo, strFile, strWhere, True)
        If Not GetValue(strField, "Double", dblMin, dblMax, blnIncludeMin, blnIncludeMax) Then
            Err.Raise(vbObjectError + 1, "clsHBody.ReadHBody", strFile & ": invalid value at " & strWhere & ": " & strField)
        End If
        Return CDbl(strField)
    End Function

End Class

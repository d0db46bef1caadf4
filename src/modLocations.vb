Option Strict Off
Option Explicit On

Friend Module modLocations
    ' Reads the database of places, Locations.dat, into the global udtLocationData.
    ' The layout of the file is described in its own header.

    ''' <summary>
    ''' Fills udtLocationData from Locations.dat beside the program. On bad or missing data the
    ''' error is shown, the file is closed and blnValid ends False; udtLocationData then holds
    ''' no countries.
    ''' </summary>
    Friend Sub ReadLocations(ByRef blnValid As Boolean)
        Dim intFNo As Short
        Dim blnOpen As Boolean = False
        Dim intCountry, intTZ, intCity, intNeighborhood, intLang, intI As Short
        Dim strCountry, strTZ, strCity As String   ' names for the error messages
        On Error GoTo ErrHndl
        blnValid = True
        udtLocationData.intNStatesCountries = 0
        intFNo = FreeFile()
        FileOpen(intFNo, System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Locations.dat"), OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        blnOpen = True

        Dim intNCountries As Short = CShort(ReadNumber(intFNo, "number of countries", 1, 32766, True))
        Dim udtCountryState(intNCountries - 1) As CountryState
        For intCountry = 0 To intNCountries - 1
            With udtCountryState(intCountry)
                ' names, English then Hebrew, unique among the countries
                ReDim .strCountryState(1)
                ReadNames(intFNo, "country " & intCountry + 1, .strCountryState)
                For intI = 0 To intCountry - 1
                    For intLang = 0 To 1
                        If .strCountryState(intLang) = udtCountryState(intI).strCountryState(intLang) Then
                            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Country name repeated: " & .strCountryState(intLang))
                        End If
                    Next intLang
                Next intI
                strCountry = .strCountryState(0)

                ' time-zone history, oldest first; only the last entry is open-ended
                .intNTZ = CShort(ReadNumber(intFNo, "number of time zones of " & strCountry, 1, 32766, True))
                ReDim .udtTZ(.intNTZ - 1)
                For intTZ = 0 To .intNTZ - 1
                    With .udtTZ(intTZ)
                        strTZ = "time zone " & intTZ + 1 & " of " & strCountry
                        .blnLast = ReadBoolean(intFNo, strTZ)
                        .dblLast = ReadNumber(intFNo, "end of " & strTZ, -FixMax, FixMax, False)
                        If .blnLast <> (intTZ < udtCountryState(intCountry).intNTZ - 1) Then
                            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Only the last entry may be open-ended (blnLast False): " & strTZ)
                        End If
                        If intTZ > 0 And .blnLast Then
                            If .dblLast <= udtCountryState(intCountry).udtTZ(intTZ - 1).dblLast Then
                                Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Time zone history out of order: " & strTZ)
                            End If
                        End If
                        .dblTZ = ReadNumber(intFNo, strTZ, -14, 14, False)
                        .blnDST = ReadBoolean(intFNo, "daylight saving of " & strTZ)
                        If .blnDST Then
                            ReadClockChange(intFNo, "start of daylight saving of " & strTZ, .udtDSTStart)
                            ReadClockChange(intFNo, "end of daylight saving of " & strTZ, .udtDSTEnd)
                        End If
                    End With
                Next intTZ

                ' cities and their neighborhoods
                .intNCities = CShort(ReadNumber(intFNo, "number of cities of " & strCountry, 1, 32766, True))
                ReDim .udtCity(.intNCities - 1)
                For intCity = 0 To .intNCities - 1
                    With .udtCity(intCity)
                        ReDim .strCity(1)
                        ReadNames(intFNo, "city " & intCity + 1 & " of " & strCountry, .strCity)
                        For intI = 0 To intCity - 1
                            For intLang = 0 To 1
                                If .strCity(intLang) = udtCountryState(intCountry).udtCity(intI).strCity(intLang) Then
                                    Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "City name repeated: " & .strCity(intLang) & ", " & strCountry)
                                End If
                            Next intLang
                        Next intI
                        strCity = .strCity(0) & ", " & strCountry
                        .intNNeighborhoods = CShort(ReadNumber(intFNo, "number of neighborhoods of " & strCity, 1, 32766, True))
                        ReDim .udtNeighborhood(.intNNeighborhoods - 1)
                        For intNeighborhood = 0 To .intNNeighborhoods - 1
                            With .udtNeighborhood(intNeighborhood)
                                ReDim .strNeighborhood(1)
                                ReadNames(intFNo, "neighborhood " & intNeighborhood + 1 & " of " & strCity, .strNeighborhood)
                                For intI = 0 To intNeighborhood - 1
                                    For intLang = 0 To 1
                                        If .strNeighborhood(intLang) = udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intI).strNeighborhood(intLang) Then
                                            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Neighborhood name repeated: " & .strNeighborhood(intLang) & ", " & strCity)
                                        End If
                                    Next intLang
                                Next intI
                                Dim strPlace As String = .strNeighborhood(0) & ", " & strCity
                                .udtPosition.dblLatitude = ReadNumber(intFNo, "latitude of " & strPlace, -90, 90, False)
                                .udtPosition.dblLongitude = ReadNumber(intFNo, "longitude of " & strPlace, -180, 180, False)
                                .udtPosition.dblHeight = ReadNumber(intFNo, "height of " & strPlace, HeightMin, HeightMax, False)
                                ' climate: mean, annual range (may be negative) and daily range of each
                                ReadRange(intFNo, "temperature of " & strPlace, TMin, TMax, .udtLocalClimate.udtTemperature)
                                ReadRange(intFNo, "pressure of " & strPlace, PMin, PMax, .udtLocalClimate.udtPressure)
                                ReadRange(intFNo, "humidity of " & strPlace, HMin, HMax, .udtLocalClimate.udtHumidity)
                            End With
                        Next intNeighborhood
                    End With
                Next intCity
            End With
        Next intCountry

        ' nothing but comments may follow the last country
        If GetNextLine(intFNo, "#", False) <> "" Then
            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Unexpected data after the last country")
        End If
        FileClose(intFNo)
        blnOpen = False
        udtLocationData.udtCountryState = udtCountryState
        udtLocationData.intNStatesCountries = intNCountries
        Exit Sub

ErrHndl:
        ' every error, a bad value or a missing or unreadable file alike, is reported here and
        ' leaves the database empty
        MsgBox("Error in " & Err.Source & ", " & Err.Description)
        If blnOpen Then FileClose(intFNo)
        udtLocationData.intNStatesCountries = 0
        blnValid = False
    End Sub

    ''' <summary>
    ''' The next field as a number from dblMin to dblMax, a whole one if blnWhole. GetNextLine
    ''' turns the field's "." into the decimal symbol that CDbl expects.
    ''' </summary>
    Private Function ReadNumber(ByRef intFNo As Short, ByRef strWhat As String, ByVal dblMin As Double, ByVal dblMax As Double, ByVal blnWhole As Boolean) As Double
        Dim strField As String = GetNextLine(intFNo, "#", True)
        If Not GetValue(strField, If(blnWhole, "Long", "Double"), dblMin, dblMax) Then
            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Invalid or missing " & strWhat & ": " & strField)
        End If
        Return CDbl(strField)
    End Function

    Private Function ReadBoolean(ByRef intFNo As Short, ByRef strWhat As String) As Boolean
        Dim strField As String = GetNextLine(intFNo, "#", False)
        If Not GetValue(strField, "Boolean") Then
            Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Invalid or missing True or False for " & strWhat & ": " & strField)
        End If
        Return strField = "True" Or strField = "#TRUE#"
    End Function

    ''' <summary>
    ''' Reads the English and then the Hebrew name; neither may be empty.
    ''' </summary>
    Private Sub ReadNames(ByRef intFNo As Short, ByRef strWhat As String, ByRef strNames() As String)
        Dim intLang As Short
        For intLang = 0 To 1
            strNames(intLang) = Trim(GetNextLine(intFNo, "#", False))
            If strNames(intLang) = "" Then
                Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Missing name of " & strWhat)
            End If
        Next intLang
    End Sub

    ''' <summary>
    ''' Reads calendar, month, week, weekday, date and hour, with the limits CheckDSTChangeover
    ''' applies: a Hebrew month or a Gregorian month of 30 days has no day 31, February no day 30.
    ''' </summary>
    Private Sub ReadClockChange(ByRef intFNo As Short, ByRef strWhat As String, ByRef udtChange As ClockChange)
        Dim strField As String = GetNextLine(intFNo, "#", False)
        Dim intMaxDate As Short
        With udtChange
            Select Case LCase(strField)
                Case "gregorian" : .enmDateType = DateType.gregorian
                Case "hebrew" : .enmDateType = DateType.Hebrew
                Case Else : Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Calendar must be Gregorian or Hebrew for " & strWhat & ": " & strField)
            End Select
            .intMonthNo = CShort(ReadNumber(intFNo, "month of " & strWhat, 1, 12, True))
            .intWeekNo = CShort(ReadNumber(intFNo, "week of " & strWhat, 0, 5, True))
            .intDayOfWeek = CShort(ReadNumber(intFNo, "day of week of " & strWhat, 0, 6, True))
            Select Case .intMonthNo
                Case 2 : intMaxDate = 29
                Case 4, 6, 9, 11 : intMaxDate = 30
                Case Else : intMaxDate = 31
            End Select
            If .enmDateType = DateType.Hebrew Then intMaxDate = 30
            .intDate = CShort(ReadNumber(intFNo, "date of " & strWhat, 0, intMaxDate, True))
            ' day 0 names a day only for weeks 1 to 5
            If .intWeekNo = 0 And .intDate = 0 Then
                Err.Raise(vbObjectError + 1, "modLocations.ReadLocations", "Date 0 needs a week from 1 to 5 for " & strWhat)
            End If
            .intHour = CShort(ReadNumber(intFNo, "hour of " & strWhat, 0, 23, True))
        End With
    End Sub

    ''' <summary>
    ''' Reads mean, annual range and daily range. The mean lies from dblMin to dblMax, the annual
    ''' range (warm season less cold season) within the span either way, the daily range from 0.
    ''' </summary>
    Private Sub ReadRange(ByRef intFNo As Short, ByRef strWhat As String, ByVal dblMin As Double, ByVal dblMax As Double, ByRef udtRange As Range)
        udtRange.dblMean = ReadNumber(intFNo, "mean " & strWhat, dblMin, dblMax, False)
        udtRange.dblAnnualRange = ReadNumber(intFNo, "annual range of " & strWhat, dblMin - dblMax, dblMax - dblMin, False)
        udtRange.dblDailyRange = ReadNumber(intFNo, "daily range of " & strWhat, 0, dblMax - dblMin, False)
    End Sub

End Module

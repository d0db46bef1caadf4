' Resolves a place either from numeric coordinates or by looking up country/state, city and
' neighborhood names in udtLocationData. It fills a Location record with position, DMS forms,
' names in two languages and a time zone history. GetPositionFromName then range-checks the result
' and passes the history to CheckTZHistory, which hands each daylight-saving entry's start and end
' rules to CheckDSTChangeover. Errors raised with vbObjectError + 1 are shown in a message box by
' the routine that raised them and become blnValid = False; other errors are printed and raised
' again to the caller. Option Strict Off lets numeric strings be compared with numbers and
' assigned to Double fields.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Fills udtThisLocation by one of two paths and reports success through blnValid. The record
	''' is changed in place, so a failure partway leaves the fields set before it already
	''' overwritten.
	''' </summary>
	Sub GetPositionFromName(ByRef strCountry As String, ByRef strCity As String, ByRef strNeighborhood As String, ByRef blnValid As Boolean, ByRef udtThisLocation As Location, Optional ByRef blnForceTZLoad As Object = False)
		Dim intI As Short
		Dim intJ As Short
		Dim intK As Short
		Dim intLang As Integer
		Dim intTZ As Short
		Dim udtTZ() As TimeZone
		Dim objDMS As New clsDMS
		On Error GoTo ErrHndl
		blnValid = True
		' When both country and city are numeric, they are taken as longitude and latitude, with
		' the neighborhood as an optional height; e.g. "34.8", "32.1", "" gives longitude 34.8,
		' latitude 32.1, height 0.
		If IsNumeric(strCountry) And IsNumeric(strCity) Then
			' This path has no country name, so forcing a time zone load is an error.
			If blnForceTZLoad Then
				Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Cannot load time zone data without the name of a country")
			End If
			If IsNumeric(strNeighborhood) Then
				If strNeighborhood < HeightMin Or strNeighborhood > HeightMax Then
					Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Height above sea level out of range: " & strNeighborhood)
				End If
				udtThisLocation.dblHeight = strNeighborhood
			Else
				udtThisLocation.dblHeight = 0
			End If
			' The value is stored before its range is checked, so a rejected latitude is still
			' left in udtThisLocation.
			udtThisLocation.dblLatitude = strCity
			If strCity < -90 Or strCity > 90 Then
				Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Latitude out of range: " & strCity)
			End If
			udtThisLocation.dblLongitude = strCountry
			' Longitude must be above -180 and at most 180: "-180" is rejected, "180" accepted.
			If strCountry <= -180 Or strCountry > 180 Then
				Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Longitude out of range: " & strCountry)
			End If
			objDMS.ToDMS(udtThisLocation.dblLatitude, udtThisLocation.udtLatitude, True)
			objDMS.ToDMS(udtThisLocation.dblLongitude, udtThisLocation.udtLongitude, True)
			blnValid = True
		Else
			intJ = 0
			blnValid = False
			' Linear search of countries/states by their name in language intLanguage. StrComp
			' gets no compare mode, so the module's Option Compare setting decides whether case
			' matters. On a match, intJ stays on the found entry.
			Do While blnValid = False And intJ < udtLocationData.intNStatesCountries
				blnValid = StrComp(strCountry, udtLocationData.udtCountryState(intJ).strCountryState(intLanguage)) = 0
				If blnValid = False Then
					intJ = intJ + 1
				End If
			Loop
			If blnValid = False Then
				MsgBox("Country/State not found in GetPositionFromName: " & strCountry)
			End If
			' Each lower level is searched only within the entry found above it, and only if that
			' search succeeded. A miss shows a message box and leaves blnValid False.
			intI = 0
			If blnValid Then
				blnValid = False
				Do While blnValid = False And intI < udtLocationData.udtCountryState(intJ).intNCities
					blnValid = StrComp(strCity, udtLocationData.udtCountryState(intJ).udtCity(intI).strCity(intLanguage)) = 0
					If blnValid = False Then
						intI = intI + 1
					End If
				Loop
				If blnValid = False Then
					MsgBox("City/Town not found in GetPositionFromName: " & strCity & ", " & strCountry)
				End If
			End If
			intK = 0
			If blnValid Then
				blnValid = False
				Do While blnValid = False And intK < udtLocationData.udtCountryState(intJ).udtCity(intI).intNNeighborhoods
					blnValid = StrComp(strNeighborhood, udtLocationData.udtCountryState(intJ).udtCity(intI).udtNeighborhood(intK).strNeighborhood(intLanguage)) = 0
					If blnValid = False Then
						intK = intK + 1
					End If
				Loop
				If blnValid = False Then
					MsgBox("Neighborhood not found in GetPositionFromName: " & strNeighborhood & ", " & strCity & ", " & strCountry)
				End If
			End If
			If blnValid Then
				udtThisLocation.dblHeight = udtLocationData.udtCountryState(intJ).udtCity(intI).udtNeighborhood(intK).udtPosition.dblHeight
				udtThisLocation.dblLatitude = udtLocationData.udtCountryState(intJ).udtCity(intI).udtNeighborhood(intK).udtPosition.dblLatitude
				udtThisLocation.dblLongitude = udtLocationData.udtCountryState(intJ).udtCity(intI).udtNeighborhood(intK).udtPosition.dblLongitude
				objDMS.ToDMS(udtThisLocation.dblLatitude, udtThisLocation.udtLatitude, True)
				objDMS.ToDMS(udtThisLocation.dblLongitude, udtThisLocation.udtLongitude, True)
				' Names are copied for both languages, indices 0 and 1, whichever language was
				' used for the search.
				ReDim udtThisLocation.strNeighborhood(1)
				ReDim udtThisLocation.strTownCity(1)
				ReDim udtThisLocation.strCountryState(1)
				For intLang = 0 To 1
					udtThisLocation.strNeighborhood(intLang) = udtLocationData.udtCountryState(intJ).udtCity(intI).udtNeighborhood(intK).strNeighborhood(intLang)
					udtThisLocation.strTownCity(intLang) = udtLocationData.udtCountryState(intJ).udtCity(intI).strCity(intLang)
					udtThisLocation.strCountryState(intLang) = udtLocationData.udtCountryState(intJ).strCountryState(intLang)
					' The time zone history is copied once, on the language-0 pass, when forced or
					' when the country name test finds a difference. Otherwise udtThisLocation
					' keeps the intNTZ and udtTZ it arrived with.
					If intLang = 0 And (udtThisLocation.strCountryState(intLang) <> strCountry(intLang) Or blnForceTZLoad) Then
						udtThisLocation.intNTZ = udtLocationData.udtCountryState(intJ).intNTZ
						' The array is recreated, so fields skipped below (dblLast when blnLast is
						' False, the DST rules when blnDST is False) keep their initial values. An
						' intNTZ of 0 gives an empty array, which CheckTZHistory later rejects.
						ReDim udtThisLocation.udtTZ(udtThisLocation.intNTZ - 1)
						udtTZ = udtLocationData.udtCountryState(intJ).udtTZ
						For intTZ = 0 To udtThisLocation.intNTZ - 1
							udtThisLocation.udtTZ(intTZ).blnLast = udtTZ(intTZ).blnLast
							If udtThisLocation.udtTZ(intTZ).blnLast Then
								udtThisLocation.udtTZ(intTZ).dblLast = udtTZ(intTZ).dblLast
							End If
							udtThisLocation.udtTZ(intTZ).blnDST = udtTZ(intTZ).blnDST
							udtThisLocation.udtTZ(intTZ).dblTZ = udtTZ(intTZ).dblTZ
							udtThisLocation.udtTZ(intTZ).blnLast = udtTZ(intTZ).blnLast
							If udtThisLocation.udtTZ(intTZ).blnDST Then
								udtThisLocation.udtTZ(intTZ).udtDSTStart.intDate = udtTZ(intTZ).udtDSTStart.intDate
								udtThisLocation.udtTZ(intTZ).udtDSTStart.intDayOfWeek = udtTZ(intTZ).udtDSTStart.intDayOfWeek
								udtThisLocation.udtTZ(intTZ).udtDSTStart.intHour = udtTZ(intTZ).udtDSTStart.intHour
								udtThisLocation.udtTZ(intTZ).udtDSTStart.intMonthNo = udtTZ(intTZ).udtDSTStart.intMonthNo
								udtThisLocation.udtTZ(intTZ).udtDSTStart.intWeekNo = udtTZ(intTZ).udtDSTStart.intWeekNo
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.intDate = udtTZ(intTZ).udtDSTEnd.intDate
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.intDayOfWeek = udtTZ(intTZ).udtDSTEnd.intDayOfWeek
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.intHour = udtTZ(intTZ).udtDSTEnd.intHour
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.intMonthNo = udtTZ(intTZ).udtDSTEnd.intMonthNo
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.intWeekNo = udtTZ(intTZ).udtDSTEnd.intWeekNo
								udtThisLocation.udtTZ(intTZ).udtDSTStart.enmDateType = udtTZ(intTZ).udtDSTStart.enmDateType
								udtThisLocation.udtTZ(intTZ).udtDSTEnd.enmDateType = udtTZ(intTZ).udtDSTEnd.enmDateType
							End If
						Next intTZ
					End If
				Next intLang
			End If
		End If
		' These output checks run on both paths, even after a failed lookup, when the record still
		' holds what the caller passed in.
		If udtThisLocation.dblHeight < HeightMin Or udtThisLocation.dblHeight > HeightMax Then
			Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output height out of range: " & udtThisLocation.dblHeight)
		End If
		If udtThisLocation.dblLatitude < -90 Or udtThisLocation.dblLatitude > 90 Then
			Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output latitude out of range: " & udtThisLocation.dblLatitude)
		End If
		If udtThisLocation.dblLongitude < -180 Or udtThisLocation.dblLongitude > 180 Then
			Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output longitude out of range: " & udtThisLocation.dblLongitude)
		End If
		' dblTZ is not assigned in this method, so this tests the value the record arrived with.
		If udtThisLocation.dblTZ < -14 Or udtThisLocation.dblTZ > 14 Then
			Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output time zone out of range: " & udtThisLocation.dblTZ)
		End If
		' Runs on both paths. CheckTZHistory reports its own errors and can only turn blnValid to
		' False.
		CheckTZHistory("frmLocation.GetPositionFromName", udtThisLocation.intNTZ, udtThisLocation.udtTZ, blnValid)
		Exit Sub

ErrHndl:
		' Errors raised here with vbObjectError + 1 are shown and end the call normally with
		' blnValid False. Any other error, such as a failed string-to-number conversion, is
		' printed to the debug output and raised again.
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			Err.Raise(Err.Number) 'Pass the error back up to the calling routine; it will call its own error handler
		End If
	End Sub
	''' <summary>
	''' Checks a time zone history: a count from 1 to 32766, each offset from -14 to 14 hours, each
	''' |dblLast| at most FixMax, and the DST rules of entries that use daylight saving. The first
	''' failure is shown in a message box and sets blnValid False. Nothing here sets blnValid True.
	''' </summary>
	Friend Sub CheckTZHistory(ByRef strSubroutine As String, ByRef intNTZ As Short, ByRef udtTZ() As TimeZone, ByRef blnValid As Boolean)
		Dim intI As Short
		On Error GoTo ErrHndl
		If intNTZ < 1 Or intNTZ > 32766 Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Number of time zone histories out of range: " & intNTZ)
		End If
		For intI = 0 To intNTZ - 1
			If udtTZ(intI).dblTZ < -14 Or udtTZ(intI).dblTZ > 14 Then
				Err.Raise(vbObjectError + 1, strSubroutine, "Invalid time zone in time zone history " & intI & ": " & udtTZ(intI).dblTZ)
			End If
			' dblLast is checked on every entry, whether or not blnLast is set.
			If Math.Abs(udtTZ(intI).dblLast) > FixMax Then
				Err.Raise(vbObjectError + 1, strSubroutine, "Invalid end date of zone in time zone history " & intI & ": " & udtTZ(intI).dblLast)
			End If
			' The changeover rules are checked only for entries that use daylight saving.
			' CheckDSTChangeover tells its own failure, so the check stops after it.
			If udtTZ(intI).blnDST Then
				CheckDSTChangeover(strSubroutine, udtTZ(intI).udtDSTStart, intI, False, blnValid)
				If blnValid Then CheckDSTChangeover(strSubroutine, udtTZ(intI).udtDSTEnd, intI, True, blnValid)
				If Not blnValid Then Exit Sub
				' These end-rule checks cover cases that CheckDSTChangeover has already tested for
				' the end rule. The month and date messages carry GetPositionFromName as their
				' source instead of strSubroutine.
				If udtTZ(intI).udtDSTEnd.enmDateType <> DateType.gregorian And udtTZ(intI).udtDSTEnd.enmDateType <> DateType.Hebrew Then
					Err.Raise(vbObjectError + 1, strSubroutine, "Invalid end date type in time zone history " & intI & ": " & udtTZ(intI).udtDSTEnd.enmDateType)
				End If
				If udtTZ(intI).udtDSTEnd.intMonthNo < 1 Or udtTZ(intI).udtDSTEnd.intMonthNo > 12 Then
					Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Invalid end month in time zone history " & intI & ": " & udtTZ(intI).udtDSTEnd.intMonthNo)
				End If
				' The date may be 0 to 31, except 31 in months 2, 4, 6, 9 and 11, and 30 in month
				' 2.
				If udtTZ(intI).udtDSTEnd.intDate < 0 Or udtTZ(intI).udtDSTEnd.intDate > 31 Or ((udtTZ(intI).udtDSTEnd.intMonthNo = 2 Or udtTZ(intI).udtDSTEnd.intMonthNo = 4 Or udtTZ(intI).udtDSTEnd.intMonthNo = 6 Or udtTZ(intI).udtDSTEnd.intMonthNo = 9 Or udtTZ(intI).udtDSTEnd.intMonthNo = 11) And udtTZ(intI).udtDSTEnd.intDate = 31) Or (udtTZ(intI).udtDSTEnd.intMonthNo = 2 And udtTZ(intI).udtDSTEnd.intDate = 30) Then
					Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Invalid date of month in time zone history " & intI & ": " & udtTZ(intI).udtDSTEnd.intDate)
				End If
			End If
		Next intI
		Exit Sub

ErrHndl:
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description & vbCrLf)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			Err.Raise(Err.Number) 'Pass the error back up to the calling routine; it will call its own error handler
		End If
	End Sub
	''' <summary>
	''' Validates one clock-change rule; blnEnd only picks "start" or "end" for the messages. Like
	''' CheckTZHistory, it stops at the first failure, shows it and sets blnValid False without
	''' raising an error to the caller.
	''' </summary>
	Friend Sub CheckDSTChangeover(ByRef strSubroutine As String, ByRef udtDSTChange As ClockChange, ByRef intI As Short, ByRef blnEnd As Boolean, ByRef blnValid As Boolean)
		Dim strEndStart As String
		On Error GoTo ErrHndl
		If blnEnd Then
			strEndStart = "end"
		Else
			strEndStart = "start"
		End If
		If udtDSTChange.enmDateType <> DateType.gregorian And udtDSTChange.enmDateType <> DateType.Hebrew Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " date type in time zone history " & intI & ": " & udtDSTChange.enmDateType)
		End If
		If udtDSTChange.intMonthNo < 1 Or udtDSTChange.intMonthNo > 12 Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " month in time zone history " & intI & ": " & udtDSTChange.intMonthNo)
		End If
		' The date may be 0 to 31; 31 is refused for Hebrew dates and for months 2, 4, 6, 9 and
		' 11, and 30 is refused for month 2. For example, Gregorian month 2 with date 29 passes
		' and date 30 fails; Hebrew month 7 with date 31 fails.
		If udtDSTChange.intDate < 0 Or udtDSTChange.intDate > 31 Or ((udtDSTChange.enmDateType = DateType.Hebrew Or udtDSTChange.intMonthNo = 2 Or udtDSTChange.intMonthNo = 4 Or udtDSTChange.intMonthNo = 6 Or udtDSTChange.intMonthNo = 9 Or udtDSTChange.intMonthNo = 11) And udtDSTChange.intDate = 31) Or (udtDSTChange.intMonthNo = 2 And udtDSTChange.intDate = 30) Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " date of month in time zone history " & intI & ": " & udtDSTChange.intDate)
		End If
		' Day of week must be 0 to 6, hour 0 to 23, and week number 0 to 5.
		If udtDSTChange.intDayOfWeek < 0 Or udtDSTChange.intDayOfWeek > 6 Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " day of week in time zone history " & intI & ": " & udtDSTChange.intDayOfWeek)
		End If
		If udtDSTChange.intHour < 0 Or udtDSTChange.intHour > 23 Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " hour in time zone history " & intI & ": " & udtDSTChange.intHour)
		End If
		If udtDSTChange.intWeekNo < 0 Or udtDSTChange.intWeekNo > 5 Then
			Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEndStart & " week in time zone history " & intI & ": " & udtDSTChange.intWeekNo)
		End If
		Exit Sub

ErrHndl:
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description & vbCrLf)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			Err.Raise(Err.Number) 'Pass the error back up to the calling routine; it will call its own error handler
		End If
	End Sub
	''' <summary>
	''' Copies only the height, latitude and longitude of the given location into udtPosition. Names
	''' and time zone data are not carried over.
	''' </summary>
	Sub EvaluateLoc(ByRef udtThisLocation As Location)
		udtPosition.dblHeight = udtThisLocation.dblHeight
		udtPosition.dblLatitude = udtThisLocation.dblLatitude
		udtPosition.dblLongitude = udtThisLocation.dblLongitude
	End Sub
End Class

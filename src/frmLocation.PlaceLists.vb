' Keeps the location form's three cascading combo boxes (country or state, city, neighbourhood) in
' step with the location data, fills a location's time-zone history from its country, and handles
' Cancel. Each combo shows names sorted for the current language while the data keeps its own
' order, so an index array maps a combo position to a data index and an inverse array maps back. A
' country change refills cities and, through ChangeCity, neighbourhoods; a city change refills
' only neighbourhoods. The shared blnAllowChange flag stops the code's own SelectedIndex changes
' from re-running the cascade.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Finds a country by name in the current language, or keeps the passed intCountry when the
	''' name is empty, selects it and rebuilds the city list. When blnNameValid and blnAllowChange
	''' are both set, the country handler takes over; it clears the flag and calls back here with an
	''' empty name, so the refill runs in the else branch.
	''' </summary>
	Private Sub ChangeCountry(ByRef strCountry As String, ByRef intCountry As Short, ByRef intCity As Short, ByRef intNeighborhood As Short, ByVal blnZeroCity As Boolean)
		
		Dim strCities(0) As String
		Dim strCitiesSorted(0) As String
		
		ReDim intCityIndex(0)
		ReDim intCityInverseIndex(0)
		
		If strCountry <> "" Then
			intCountry = 0
			
			' The loop stops on a match or at the last entry, so it never indexes past the array;
			' the test after it tells the two apart. With three countries and an unknown name it
			' stops at 2, the recheck fails, a message shows and entry 0 is taken.
			Do While VB.StrComp(udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage), strCountry, CompareMethod.Binary) <> 0 And intCountry < udtLocationData.intNStatesCountries - 1
				intCountry = intCountry + 1
			Loop 
			If VB.StrComp(udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage), strCountry, CompareMethod.Binary) <> 0 Then
				' Messages are picked from strTexts by adding intLanguage to a fixed base.
				MsgBox(strTexts(300 + intLanguage))
				intCountry = 0
			End If
		End If
		' The combo is in sorted order, so the data index goes through the inverse map to find the
		' position to select.
		cboCountry.SelectedIndex = intCountryInverseIndex(intCountry)
		cboCountry.Text = udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage)
		
		If blnNameValid And blnAllowChange Then
			cboCountry_SelectedIndexChanged(cboCountry, New System.EventArgs())
		Else
			cboCity.Items.Clear()
			ReDim strCities(udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).intNCities - 1)
			For intCity = 0 To udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).intNCities - 1
				strCities(intCity) = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCity).strCity(intLanguage)
			Next intCity
			' Judging by their uses, sortstrings fills intCityIndex(position) with the data index
			' of the city shown at that position and intCityInverseIndex(data index) with its
			' position.
			Call sortstrings(strCities, strCitiesSorted, intCityIndex, intCityInverseIndex, udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).intNCities)
			For intCity = 0 To udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).intNCities - 1
				cboCity.Items.Add(strCitiesSorted(intCity))
			Next intCity
			' The alphabetically first city is the first in the sorted list.
			cboCity.SelectedIndex = 0
			' intCityIndex(0) is the data index of the alphabetically first city; intCountry here
			' must match the selected country.
			cboCity.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCityIndex(0)).strCity(intLanguage)
			
			If blnZeroCity Then
				ChangeCity("", intCountry, 0, 0, True)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Selects a city of intCountry by name, or by index when the name is empty, then rebuilds the
	''' sorted neighbourhood list and its maps the same way the city list is built.
	''' </summary>
	Private Sub ChangeCity(ByRef strCity As String, ByRef intCountry As Short, ByRef intCity As Short, ByRef intNeighborhood As Short, ByVal blnZeroCity As Boolean)
		
		Dim strNeighborhoods(0) As String
		Dim strNeighborhoodsSorted(0) As String
		
		ReDim intNeighborhoodIndex(0)
		ReDim intNeighborhoodInverseIndex(0)
		
		If blnZeroCity Then
			' With blnZeroCity the alphabetically first city wins over the passed index;
			' intCityIndex must already hold this country's maps, which ChangeCountry builds just
			' before calling here.
			intCity = intCityIndex(0)
		End If
		
		If StrComp(strCity, "") <> 0 Then
			intCity = 0
			
			Do While VB.StrComp(udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage), strCity, CompareMethod.Binary) <> 0 And intCity < udtLocationData.udtCountryState(intCountry).intNCities - 1
				intCity = intCity + 1
			Loop 
			If VB.StrComp(udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage), strCity, CompareMethod.Binary) <> 0 Then
				MsgBox(strTexts(302 + intLanguage))
				intCity = 0
			End If
		End If
		cboCity.SelectedIndex = intCityInverseIndex(intCity)
		cboCity.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage)
		
		If blnNameValid And blnAllowChange Then
			' As with countries, the city handler clears blnAllowChange and calls back here, so
			' the neighbourhood refill runs in the else branch.
			cboCity_SelectedIndexChanged(cboCity, New System.EventArgs())
		Else
			cboNeighborhood.Items.Clear()
			ReDim strNeighborhoods(udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).intNNeighborhoods - 1)
			For intNeighborhood = 0 To udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).intNNeighborhoods - 1
				
				strNeighborhoods(intNeighborhood) = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)
			Next intNeighborhood
			
			Call sortstrings(strNeighborhoods, strNeighborhoodsSorted, intNeighborhoodIndex, intNeighborhoodInverseIndex, udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).intNNeighborhoods)
			
			For intNeighborhood = 0 To udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).intNNeighborhoods - 1
				cboNeighborhood.Items.Add(strNeighborhoodsSorted(intNeighborhood))
			Next intNeighborhood
			
			cboNeighborhood.SelectedIndex = 0
			' The alphabetically first neighbourhood is selected, its name found through
			' intNeighborhoodIndex(0).
			cboNeighborhood.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhoodIndex(0)).strNeighborhood(intLanguage)
		End If
	End Sub
	
	''' <summary>
	''' Selects a neighbourhood of the given country and city by name; with an empty name or no
	''' match it takes data entry 0, which need not be first in the sorted combo. The Object
	''' parameters make the array indexing late-bound under Option Strict Off.
	''' </summary>
	Private Sub ChangeNeighborhood(ByRef strNeighborhood As String, ByRef intCountry As Object, ByRef intCity As Object, ByRef intNeighborhood As Object)
		
		intNeighborhood = 0
		If strNeighborhood <> "" Then
			
			Do While VB.StrComp(udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage), strNeighborhood, CompareMethod.Binary) <> 0 And intNeighborhood < udtLocationData.udtCountryState(intCountry).udtCity(intCity).intNNeighborhoods - 1
				intNeighborhood = intNeighborhood + 1
			Loop 
			If VB.StrComp(udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage), strNeighborhood, CompareMethod.Binary) <> 0 Then
				MsgBox(strTexts(304 + intLanguage))
				intNeighborhood = 0
			End If
		End If
		cboNeighborhood.SelectedIndex = intNeighborhoodInverseIndex(intNeighborhood)
		cboNeighborhood.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)
		' Only blnNameValid is tested here; the neighbourhood handler checks blnAllowChange and
		' only recomputes the position.
		If blnNameValid Then
			cboNeighborhood_SelectedIndexChanged(cboNeighborhood, New System.EventArgs())
		End If
	End Sub
	
	Private Sub cboCity_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboCity.SelectedIndexChanged
		' The flag blocks re-entry: ChangeCity sets cboCity.SelectedIndex, which raises this event
		' again. It must be restored afterwards, or all three combo handlers stop reacting. The
		' position boxes then take the city's first neighbourhood, as a country change does.
		If blnAllowChange Then
			blnAllowChange = False
			ChangeCity("", CShort(intCountryIndex(cboCountry.SelectedIndex)), CShort(intCityIndex(cboCity.SelectedIndex)), 0, False)
			ChangePosition()
			blnAllowChange = True
		End If
	End Sub
	
	''' <summary>
	''' Copies the time-zone history of the location's country into the location, then shows the
	''' offset at dblFix in the time-zone boxes. The country is matched by name in the current
	''' language, and blnValid reports whether it was found.
	''' </summary>
	Friend Sub SetTZHistory(ByRef dblFix As Double, ByRef blnValid As Boolean, ByRef udtThisLocation As Location)
		
		Dim objLocal As New clsLocalTime
		
		Dim intIndex As Short
		Dim intNTZ As Short
		Dim intCountry As Integer
		
		intCountry = 0
		blnValid = False
		Do While Not blnValid And intCountry < udtLocationData.intNStatesCountries
			blnValid = VB.StrComp(udtThisLocation.strCountryState(intLanguage), udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage), CompareMethod.Binary) = 0
			If Not blnValid Then
				intCountry = intCountry + 1
			End If
		Loop 
		' Without the country there is no history to take: the location keeps the one it has.
		If Not blnValid Then
			MsgBox(strTexts(306 + intLanguage))
			Exit Sub
		End If
		intNTZ = udtLocationData.udtCountryState(intCountry).intNTZ
		ReDim udtThisLocation.udtTZ(intNTZ)
		udtThisLocation.intNTZ = intNTZ
		With udtLocationData.udtCountryState(intCountry)
			For intIndex = 0 To intNTZ - 1
				udtThisLocation.udtTZ(intIndex).blnLast = .udtTZ(intIndex).blnLast
				With udtThisLocation.udtTZ(intIndex)
					' dblLast is copied only for entries marked blnLast, and the DST start and end
					' rules only for entries that have DST.
					If .blnLast Then
						.dblLast = udtLocationData.udtCountryState(intCountry).udtTZ(intIndex).dblLast
					End If
					.dblTZ = udtLocationData.udtCountryState(intCountry).udtTZ(intIndex).dblTZ
					.blnDST = udtLocationData.udtCountryState(intCountry).udtTZ(intIndex).blnDST
					If .blnDST Then
						Call GetTZChange(.udtDSTStart, udtLocationData.udtCountryState(intCountry).udtTZ(intIndex).udtDSTStart)
						Call GetTZChange(.udtDSTEnd, udtLocationData.udtCountryState(intCountry).udtTZ(intIndex).udtDSTEnd)
					End If
				End With 
			Next intIndex
		End With 
		' clsLocalTime.GetTZ gives the offset at dblFix; its sign picks Ahead or Behind, and the
		' boxes then show its absolute value.
		txtTZ.Text = CStr(objLocal.GetTZ(dblFix, blnValid))
		
		' Under Option Strict Off the text is compared with 0 as a number.
		optAhead.Checked = (txtTZ.Text >= 0)
		optBehind.Checked = (txtTZ.Text < 0)
		txtTZ.Text = CStr(System.Math.Abs(CDbl(txtTZ.Text)))
		' Adding half a minute before Int rounds to the nearest minute without the minutes
		' reaching 60: 5.4999 hours gives 5 and Int(29.994 + 0.5) = 30; 3.9995 gives 4 and
		' Int(-0.03 + 0.5) = 0.
		txtTZH.Text = CStr(Int(CDbl(txtTZ.Text) + 1 / 60 / 2))
		txtTZM.Text = CStr(Int((CDbl(txtTZ.Text) - CDbl(txtTZH.Text)) * 60 + 1 / 2))
		' Only the last history entry counts here: without DST, Standard time is forced; with DST
		' the options stay as they are.
		With udtThisLocation.udtTZ(intNTZ - 1)
			If Not .blnDST Then
				optDST.Checked = False
				optST.Checked = True
			End If
		End With 
	End Sub
	
	''' <summary>
	''' A country change refills cities and neighbourhoods through ChangeCountry with blnZeroCity
	''' set, then recomputes the position, with the flag cleared around it as in the city handler.
	''' </summary>
	Private Sub cboCountry_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboCountry.SelectedIndexChanged
		If blnAllowChange Then
			blnAllowChange = False
			ChangeCountry("", intCountryIndex(cboCountry.SelectedIndex), 0, 0, True)
			ChangePosition()
			blnAllowChange = True
		End If
	End Sub
	
	Private Sub cboNeighborhood_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboNeighborhood.SelectedIndexChanged
		If blnAllowChange Then
			Call ChangePosition()
		End If
	End Sub
	
	''' <summary>
	''' With unsaved changes the shared MyMsgBox asks first, using the text placed in strMsgBox, and
	''' any answer but OK leaves the form open. Both closing paths set blnResultSet and clear
	''' blnChangedInput before Close.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		If blnChanged Then
			strMsgBox = strTexts(18 + intLanguage)
			MyMsgBox.ShowDialog()
			If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
				blnResultSet = True
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				blnResultSet = True
				blnChangedInput = False
				Me.Close()
			End If
		Else
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			blnResultSet = True
			blnChangedInput = False
			Me.Close()
		End If
	End Sub
End Class

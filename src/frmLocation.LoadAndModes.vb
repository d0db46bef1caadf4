' The load handler copies the global udtLocation field by field into the working copy
' udtMyLocation and fills every control from it. It then fills the sorted country list and
' resolves the country, city and neighborhood selections through ChangeCountry, ChangeCity and
' ChangeNeighborhood. DMSChange switches between the degrees-minutes-seconds inputs and the
' decimal inputs, and EntryModeChange enables either the name combo boxes or the coordinate
' inputs. ChangePosition fills the coordinate boxes from the database entry picked in the three
' combo boxes, and WriteLocation turns a location into a multi-line summary. blnAllowChange is
' held False whenever controls are set from code, so the entry-mode handlers do nothing during
' those steps.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Order matters here: captions first, then the working copy, then the control values, then the
	''' combo boxes, then the mode sync, and only at the end is blnAllowChange set to True.
	''' </summary>
	Private Sub frmLocation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim blnValid As Boolean
		Dim intCity, intNeighborhood As Short
		
		Dim intCountry As Short
		Dim strCountries(0) As String
		Dim strSortedCountries(0) As String
		Dim udtTZHistory() As TimeZone
		' ReDim without Preserve clears both city index arrays, so no mapping from an earlier
		' showing of the form is kept before the Change calls run.
		ReDim intCityIndex(0)
		ReDim intCityInverseIndex(0)
		
		' While this is False, optName_CheckedChanged and optlatlong_CheckedChanged skip
		' EntryModeChange as the checks below are set; EntryModeChange is instead called once near
		' the end.
		blnAllowChange = False
		
		' Each caption is read from strTexts at a fixed base offset plus intLanguage, so one base
		' index serves every language.
		Text = strTexts(248 + intLanguage)
		lblCountry.Text = strTexts(250 + intLanguage)
		lblCity.Text = strTexts(252 + intLanguage)
		lblNeighborhood.Text = strTexts(254 + intLanguage)
		optDMS.Text = strTexts(256 + intLanguage)
		optDeg.Text = strTexts(258 + intLanguage)
		fraLatitude.Text = strTexts(260 + intLanguage)
		optNorth.Text = strTexts(262 + intLanguage)
		optSouth.Text = strTexts(264 + intLanguage)
		fraLongitude.Text = strTexts(266 + intLanguage)
		optEast.Text = strTexts(268 + intLanguage)
		optWest.Text = strTexts(270 + intLanguage)
		lblHeight.Text = strTexts(272 + intLanguage)
		lblHeightM.Text = strTexts(274 + intLanguage)
		fraTZ.Text = strTexts(276 + intLanguage)
		lblTZ2.Text = strTexts(278 + intLanguage)
		lblTZH.Text = strTexts(278 + intLanguage)
		lblTZM.Text = strTexts(280 + intLanguage)
		fraAhead.Text = strTexts(282 + intLanguage)
		optAhead.Text = strTexts(284 + intLanguage)
		optBehind.Text = strTexts(286 + intLanguage)
		fraDST.Text = strTexts(288 + intLanguage)
		optST.Text = strTexts(290 + intLanguage)
		optDST.Text = strTexts(292 + intLanguage)
		fraAutoTZ.Text = strTexts(294 + intLanguage)
		optAuto.Text = strTexts(296 + intLanguage)
		optManual.Text = strTexts(298 + intLanguage)
		cmdOK.Text = strTexts(12 + intLanguage)
		cmdCancel.Text = strTexts(10 + intLanguage)
		cmdDefault.Text = strTexts(8 + intLanguage)
		Entrymode.Text = strTexts(392 + intLanguage)
		optName.Text = strTexts(394 + intLanguage)
		optlatlong.Text = strTexts(396 + intLanguage)
		Decimalmode.Text = strTexts(398 + intLanguage)
		
		' Scalar fields are assigned one at a time into udtMyLocation, which is the copy this
		' form's edits work on; the three name fields are assigned as whole per-language arrays.
		blnNameValid = udtLocation.blnNameValid
		udtMyLocation.dblLatitude = udtLocation.dblLatitude
		udtMyLocation.udtLatitude.intDegreesHours = udtLocation.udtLatitude.intDegreesHours
		udtMyLocation.udtLatitude.intMinutes = udtLocation.udtLatitude.intMinutes
		udtMyLocation.udtLatitude.dblSeconds = udtLocation.udtLatitude.dblSeconds
		udtMyLocation.udtLatitude.blnSign = udtLocation.udtLatitude.blnSign
		udtMyLocation.dblLongitude = udtLocation.dblLongitude
		udtMyLocation.udtLongitude.intDegreesHours = udtLocation.udtLongitude.intDegreesHours
		udtMyLocation.udtLongitude.intMinutes = udtLocation.udtLongitude.intMinutes
		udtMyLocation.udtLongitude.dblSeconds = udtLocation.udtLongitude.dblSeconds
		udtMyLocation.udtLongitude.blnSign = udtLocation.udtLongitude.blnSign
		udtMyLocation.dblHeight = udtLocation.dblHeight
		udtMyLocation.dblTZ = udtLocation.dblTZ
		udtMyLocation.intTZH = udtLocation.intTZH
		udtMyLocation.intTZM = udtLocation.intTZM
		udtMyLocation.blnAhead = udtLocation.blnAhead
		udtMyLocation.blnDST = udtLocation.blnDST
		udtMyLocation.blnDSTAuto = udtLocation.blnDSTAuto
		udtMyLocation.strCountryState = udtLocation.strCountryState
		udtMyLocation.strTownCity = udtLocation.strTownCity
		udtMyLocation.strNeighborhood = udtLocation.strNeighborhood
		' The time-zone history is set up for the current day number on the working copy, not on
		' udtLocation.
		SetTZHistory(udtDate.dblDayNumber, blnValid, udtMyLocation)
		
		optName.Checked = blnNameValid
		optlatlong.Checked = Not blnNameValid
		' Decimal boxes show only the magnitude. For example, a latitude of -33.5 shows 33.5, and
		' the hemisphere comes from the DMS record's blnSign through the North/South pair.
		txtLat.Text = CStr(Math.Abs(udtLocation.dblLatitude))
		txtLatDeg.Text = CStr(udtLocation.udtLatitude.intDegreesHours)
		txtLatMin.Text = CStr(udtLocation.udtLatitude.intMinutes)
		txtLatSec.Text = CStr(udtLocation.udtLatitude.dblSeconds)
		optNorth.Checked = udtLocation.udtLatitude.blnSign
		optSouth.Checked = Not udtLocation.udtLatitude.blnSign
		
		txtLong.Text = CStr(Math.Abs(udtLocation.dblLongitude))
		txtLongDeg.Text = CStr(udtLocation.udtLongitude.intDegreesHours)
		txtLongMin.Text = CStr(udtLocation.udtLongitude.intMinutes)
		txtLongSec.Text = CStr(udtLocation.udtLongitude.dblSeconds)
		optEast.Checked = udtLocation.udtLongitude.blnSign
		optWest.Checked = Not udtLocation.udtLongitude.blnSign
		
		txtHeight.Text = CStr(udtLocation.dblHeight)
		
		' The time zone follows the same pattern: the magnitude goes in the box and the direction
		' goes in the Ahead/Behind pair.
		txtTZ.Text = CStr(Math.Abs(udtLocation.dblTZ))
		txtTZH.Text = CStr(udtLocation.intTZH)
		txtTZM.Text = CStr(udtLocation.intTZM)
		optAhead.Checked = udtLocation.blnAhead
		optBehind.Checked = Not udtLocation.blnAhead
		optDST.Checked = udtLocation.blnDST
		optST.Checked = Not udtLocation.blnDST
		optAuto.Checked = udtLocation.blnDSTAuto
		optManual.Checked = Not udtLocation.blnDSTAuto
		intNTZ = udtLocation.intNTZ
		
		
		'Find user's country in database
		intCountry = 0
		' Compares names in the current language. When nothing matches, intCountry ends equal to
		' intNStatesCountries, which the next test treats as not found.
		While intCountry < udtLocationData.intNStatesCountries AndAlso udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage) <> udtLocation.strCountryState(intLanguage)
			intCountry = intCountry + 1
		End While
		
		' Here the loop ran past the last country, so no name matched. Entry 0 of the local
		' history gets today's offset, raised by one hour when DST is on. For example, dblTZ -5
		' with blnDST True stores -4.
		If intCountry >= udtLocationData.intNStatesCountries Then
			intNTZ = 1 'not today; store today's TZ in copy 1
			ReDim udtTZHistory(intNTZ)
			With udtTZHistory(0)
				.blnLast = False
				.dblTZ = udtLocation.dblTZ
				If udtLocation.blnDST Then .dblTZ = .dblTZ + 1 'start of today's DST
				.blnDST = False 'not if today is the last DST
			End With
		End If
		
		cboCountry.Items.Clear()
		' The array is sized to hold exactly the database's countries. sortstrings returns them
		' sorted, together with intCountryIndex, which maps a combo position back to a database
		' position; ChangePosition relies on that mapping.
		ReDim strCountries(udtLocationData.intNStatesCountries - 1)
		For intCountry = 0 To udtLocationData.intNStatesCountries - 1
			strCountries(intCountry) = udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage)
		Next 
		sortstrings(strCountries, strSortedCountries, intCountryIndex, intCountryInverseIndex, udtLocationData.intNStatesCountries)
		For intCountry = 0 To udtLocationData.intNStatesCountries - 1
			cboCountry.Items.Add(strSortedCountries(intCountry))
		Next 
		
		'find the current position in this database
		ChangeCountry(udtLocation.strCountryState(intLanguage), intCountry, intCity, intNeighborhood, False)
		ChangeCity(udtLocation.strTownCity(intLanguage), intCountry, intCity, intNeighborhood, False)
		ChangeNeighborhood(udtLocation.strNeighborhood(intLanguage), intCountry, intCity, intNeighborhood)
		
		' Setting Checked raises CheckedChanged only when the value actually changes, so DMSChange
		' and EntryModeChange are also called directly to sync the controls in every case.
		optDMS.Checked = blnDMSMode
		optDeg.Checked = Not optDMS.Checked
		DMSChange()
		EntryModeChange()
		blnAllowChange = True
		' With this False, closing the form runs cmdOK_Click from the FormClosed handler unless
		' something sets blnResultSet to True first.
		blnResultSet = False
		
		
	End Sub
	''' <summary>
	''' The mode is stored both in the global blnDMSMode and in the working copy. WriteLocation
	''' reads the global, so switching here also changes how summaries are formatted.
	''' </summary>
	Private Sub DMSChange()
		
		blnDMSMode = optDMS.Checked
		udtMyLocation.blnDMSMode = optDMS.Checked
		
		txtLat.Visible = optDeg.Checked
		lblLat2.Visible = optDeg.Checked
		
		txtLatDeg.Visible = optDMS.Checked
		txtLatMin.Visible = optDMS.Checked
		txtLatSec.Visible = optDMS.Checked
		lblLatDeg.Visible = optDMS.Checked
		lblLatMin.Visible = optDMS.Checked
		lblLatSec.Visible = optDMS.Checked
		
		txtLong.Visible = optDeg.Checked
		lblLongDeg2.Visible = optDeg.Checked
		txtLongDeg.Visible = optDMS.Checked
		txtLongMin.Visible = optDMS.Checked
		txtLongSec.Visible = optDMS.Checked
		lblLongDeg.Visible = optDMS.Checked
		lblLongMin.Visible = optDMS.Checked
		lblLongSec.Visible = optDMS.Checked
		
		' In decimal mode the hours/minutes pair is hidden and the single txtTZ box is shown
		' instead.
		txtTZ.Visible = optDeg.Checked ' the same text box is used to display time zone in degrees
		lblTZ2.Visible = optDeg.Checked
		
		txtTZH.Visible = optDMS.Checked
		txtTZM.Visible = optDMS.Checked
		lblTZH.Visible = optDMS.Checked
		lblTZM.Visible = optDMS.Checked
	End Sub
	''' <summary>
	''' Name mode enables the city and neighborhood combos and locks the coordinate inputs;
	''' coordinate mode does the reverse. cboCountry, height and time-zone inputs are not touched in
	''' either mode.
	''' </summary>
	Private Sub EntryModeChange()
		
		blnNameValid = optName.Checked
		cboCity.Enabled = optName.Checked
		cboNeighborhood.Enabled = optName.Checked
		
		txtLat.Enabled = Not optName.Checked
		txtLatDeg.Enabled = Not optName.Checked
		txtLatMin.Enabled = Not optName.Checked
		txtLatSec.Enabled = Not optName.Checked
		optNorth.Enabled = Not optName.Checked
		optSouth.Enabled = Not optName.Checked
		
		txtLong.Enabled = Not optName.Checked
		txtLongDeg.Enabled = Not optName.Checked
		txtLongMin.Enabled = Not optName.Checked
		txtLongSec.Enabled = Not optName.Checked
		optWest.Enabled = Not optName.Checked
		optEast.Enabled = Not optName.Checked
	End Sub
	
	Private Sub frmLocation_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' Closing the window any way other than Cancel runs the OK handler, so the title-bar close
		' also commits the edits. blnResultSet is reset to False at the end of Load.
		If Not blnResultSet Then cmdOK_Click(cmdOK, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' Switching a radio pair raises CheckedChanged on both buttons. The Checked test runs
	''' DMSChange only for the newly checked button; eventSender is late-bound, which Option Strict
	''' Off allows.
	''' </summary>
	Private Sub optDeg_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDeg.CheckedChanged
		If eventSender.Checked Then DMSChange()
	End Sub
	
	Private Sub optDMS_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDMS.CheckedChanged
		If eventSender.Checked Then DMSChange()
	End Sub
	
	''' <summary>
	''' There is no Checked test here. The blnAllowChange gate is what stops these calls while Load
	''' and ChangePosition set the controls.
	''' </summary>
	Private Sub optName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optName.CheckedChanged
		If blnAllowChange Then EntryModeChange()
	End Sub
	
	Private Sub optlatlong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optlatlong.CheckedChanged
		If blnAllowChange Then EntryModeChange()
	End Sub
	
	Private Sub optEast_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optEast.CheckedChanged
		If eventSender.Checked Then
			
			
		End If
	End Sub
	
	Private Sub optNorth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNorth.CheckedChanged
		If eventSender.Checked Then
			
			
			
		End If
		
		
	End Sub
	
	Private Sub optSouth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSouth.CheckedChanged
		If eventSender.Checked Then
			
			
			
			
		End If
	End Sub
	
	Private Sub optWest_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optWest.CheckedChanged
		If eventSender.Checked Then
			
			
			
		End If
	End Sub
	
	Private Sub txtLat_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLat.TextChanged
		
		
		
		
	End Sub
	
	Private Sub txtLatDeg_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatDeg.TextChanged
		
		
	End Sub
	
	Private Sub txtLatMin_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatMin.TextChanged
		
		
	End Sub
	
	Private Sub txtLatSec_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatSec.TextChanged
		
		
	End Sub
	
	Private Sub txtLong_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLong.TextChanged
		
		
		
	End Sub
	
	Private Sub txtLongDeg_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongDeg.TextChanged
		
		
	End Sub
	
	Private Sub txtLongMin_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongMin.TextChanged
		
		
	End Sub
	
	Private Sub txtLongSec_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongSec.TextChanged
		
		
	End Sub
	
	''' <summary>
	''' Only the six listed ClockChange fields are copied from udtTZIn into the caller's udtTZ,
	''' which is passed ByRef; any other fields of udtTZ keep their values.
	''' </summary>
	Friend Sub GetTZChange(ByRef udtTZ As Main.ClockChange, ByRef udtTZIn As Main.ClockChange)
		udtTZ.intDate = udtTZIn.intDate
		udtTZ.intDayOfWeek = udtTZIn.intDayOfWeek
		udtTZ.intHour = udtTZIn.intHour
		udtTZ.intMonthNo = udtTZIn.intMonthNo
		udtTZ.intWeekNo = udtTZIn.intWeekNo
		udtTZ.enmDateType = udtTZIn.enmDateType
		
	End Sub
	
	''' <summary>
	''' Each combo's SelectedIndex is mapped through intCountryIndex, intCityIndex and
	''' intNeighborhoodIndex to a database position, so all three combos need a selection. A
	''' SelectedIndex of -1 would be used as an array index.
	''' </summary>
	Public Sub ChangePosition()
		Dim udtDMS As DMS
		Dim objDMS As New clsDMS
		Dim intCountryItem, intCityItem, intNeighborhoodItem As Integer
		' This is held False while the boxes and option buttons are rewritten, and restored to
		' True at the end.
		blnAllowChange = False
		intCountryItem = cboCountry.SelectedIndex
		intCityItem = cboCity.SelectedIndex
		intNeighborhoodItem = cboNeighborhood.SelectedIndex
		' The decimal box gets the magnitude, and ToDMS splits the same value into udtDMS, whose
		' blnSign sets North/South.
		txtLat.Text = CStr(Math.Abs(udtLocationData.udtCountryState(intCountryIndex(intCountryItem)).udtCity(intCityIndex(intCityItem)).udtNeighborhood(intNeighborhoodIndex(intNeighborhoodItem)).udtPosition.dblLatitude))
		objDMS.ToDMS(udtLocationData.udtCountryState(intCountryIndex(intCountryItem)).udtCity(intCityIndex(intCityItem)).udtNeighborhood(intNeighborhoodIndex(intNeighborhoodItem)).udtPosition.dblLatitude, udtDMS, True)
		optNorth.Checked = udtDMS.blnSign
		optSouth.Checked = Not udtDMS.blnSign
		txtLatDeg.Text = CStr(udtDMS.intDegreesHours)
		txtLatMin.Text = CStr(udtDMS.intMinutes)
		txtLatSec.Text = CStr(udtDMS.dblSeconds)
		
		' Longitude follows the same path as latitude, with blnSign driving East/West.
		txtLong.Text = CStr(Math.Abs(udtLocationData.udtCountryState(intCountryIndex(intCountryItem)).udtCity(intCityIndex(intCityItem)).udtNeighborhood(intNeighborhoodIndex(intNeighborhoodItem)).udtPosition.dblLongitude))
		objDMS.ToDMS(udtLocationData.udtCountryState(intCountryIndex(intCountryItem)).udtCity(intCityIndex(intCityItem)).udtNeighborhood(intNeighborhoodIndex(intNeighborhoodItem)).udtPosition.dblLongitude, udtDMS, True)
		optEast.Checked = udtDMS.blnSign
		optWest.Checked = Not udtDMS.blnSign
		txtLongDeg.Text = CStr(udtDMS.intDegreesHours)
		txtLongMin.Text = CStr(udtDMS.intMinutes)
		txtLongSec.Text = CStr(udtDMS.dblSeconds)
		
		txtHeight.Text = CStr(udtLocationData.udtCountryState(intCountryIndex(intCountryItem)).udtCity(intCityIndex(intCityItem)).udtNeighborhood(intNeighborhoodIndex(intNeighborhoodItem)).udtPosition.dblHeight)
		blnAllowChange = True
	End Sub
	
	''' <summary>
	''' The summary is built line by line: name or a fixed text, latitude, longitude, then height
	''' and time zone on one line. A range check raises vbObjectError, which lands in the handler;
	''' the handler shows a message, sets blnValid False and returns no text.
	''' </summary>
	Friend Function WriteLocation(ByRef blnValid As Boolean, ByRef udtThisLocation As Main.Location) As String
		Dim outstring As String
		Dim objLT As New clsLocalTime
		Dim dblTZ As Double
		
		On Error GoTo WriteLocationError
		
		blnValid = True
		
		' When the name is not valid, the first line pairs the heading text with a fixed second
		' text instead of the neighborhood, city and country names.
		If udtThisLocation.blnNameValid Then
			outstring = strTexts(366 + intLanguage) & " " & udtThisLocation.strNeighborhood(intLanguage) & ", " & udtThisLocation.strTownCity(intLanguage) & ", " & udtThisLocation.strCountryState(intLanguage)
		Else
			outstring = strTexts(366 + intLanguage) & " " & strTexts(368 + intLanguage)
		End If
		
		' The latitude range is -90 to 90 inclusive at both ends.
		If udtThisLocation.dblLatitude < -90 Or udtThisLocation.dblLatitude > 90 Then
			Err.Raise(vbObjectError, "frmLocation.WriteLocation", "udtLocation.dblLatitude out of range: " & udtThisLocation.dblLatitude)
		End If
		If blnDMSMode Then
			outstring = outstring & vbNewLine & udtThisLocation.udtLatitude.intDegreesHours & "°" & udtThisLocation.udtLatitude.intMinutes & "'" & udtThisLocation.udtLatitude.dblSeconds & """"
		Else
			' The value is rounded to at most four decimals. For example, 51.47789 is written as
			' 51.4779.
			outstring = outstring & vbNewLine & VB6.Format(Math.Abs(udtThisLocation.dblLatitude), "##.####") & "°"
		End If
		' The hemisphere suffix comes from the sign of dblLatitude even in DMS mode. A latitude of
		' exactly 0 gets no suffix.
		If udtThisLocation.dblLatitude > 0 Then
			outstring = outstring & strTexts(370 + intLanguage)
		ElseIf udtThisLocation.dblLatitude < 0 Then 
			outstring = outstring & strTexts(372 + intLanguage)
		End If
		
		' Longitude accepts values above -180 up to and including 180.
		If udtThisLocation.dblLongitude <= -180 Or udtThisLocation.dblLongitude > 180 Then
			Err.Raise(vbObjectError, "frmLocation.WriteLocation", "udtLocation.dblLongitude out of range: " & udtThisLocation.dblLongitude)
		End If
		If blnDMSMode Then
			outstring = outstring & vbNewLine & udtThisLocation.udtLongitude.intDegreesHours & "°" & udtThisLocation.udtLongitude.intMinutes & "'" & udtThisLocation.udtLongitude.dblSeconds & """"
		Else
			outstring = outstring & vbNewLine & VB6.Format(Math.Abs(udtThisLocation.dblLongitude), "###.####") & "°"
		End If
		' A longitude of exactly 180 or exactly 0 gets no east/west suffix.
		If udtThisLocation.dblLongitude > 0 And udtThisLocation.dblLongitude < 180 Then
			outstring = outstring & strTexts(374 + intLanguage)
		ElseIf udtThisLocation.dblLongitude < 0 Then 
			outstring = outstring & strTexts(376 + intLanguage)
		End If
		
		If udtThisLocation.dblHeight < HeightMin Or udtThisLocation.dblHeight > HeightMax Then
			Err.Raise(vbObjectError, "frmLocation.WriteLocation", "udtLocation.dblHeight out of range: " & udtThisLocation.dblHeight)
		End If
		' The height text ends with ", " so that the time-zone text continues on the same line.
		outstring = outstring & vbNewLine & strTexts(378 + intLanguage) & " " & udtThisLocation.dblHeight & strTexts(380 + intLanguage) & ", "
		
		' The offset comes from clsLocalTime for dblDate, not from udtThisLocation. This call also
		' overwrites blnValid; when it returns False, the text so far, ending in ", ", is
		' returned.
		dblTZ = objLT.GetTZ(dblDate, blnValid)
		If Not blnValid Then
			WriteLocation = outstring
			Exit Function
		End If
		' Offsets from -14 to 15 hours are accepted.
		If dblTZ < -14 Or dblTZ > 15 Then
			Err.Raise(vbObjectError, "frmLocation.WriteLocation", "dblTZ out of range: " & dblTZ)
		End If
		outstring = outstring & strTexts(382 + intLanguage) & " " & Math.Abs(dblTZ) & strTexts(384 + intLanguage)
		' Only the magnitude is printed, followed by a direction text. For example, -5 prints 5
		' and then the text at 388, while 0 prints no direction.
		If dblTZ > 0 Then
			outstring = outstring & " " & strTexts(386 + intLanguage)
		ElseIf dblTZ < 0 Then 
			outstring = outstring & " " & strTexts(388 + intLanguage)
		End If
		
		WriteLocation = outstring
		Exit Function
		
		
' Only errors raised above with exactly vbObjectError are reported to the user; any other error is
' logged and passed on.
WriteLocationError: 
		If Err.Number = vbObjectError Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			
			' The re-raise passes only the error number, so the source and description are not
			' carried to the caller.
			Err.Raise(Err.Number)
		End If
		Exit Function
	End Function
End Class

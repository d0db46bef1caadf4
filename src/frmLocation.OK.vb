' Handles the OK button of the location dialog. If no entry differs from the stored location, it
' closes with Cancel. Otherwise it checks the entries for the active input mode,
' degrees-minutes-seconds or decimal, and gathers every failure into one localized message. On
' errors it shows that message and keeps the dialog open. Otherwise it writes the values into
' udtLocation, derives the other form of each coordinate through clsDMS, calls SetTZHistory and
' closes with OK. blnChanged makes the first decision, and blnBoxesNumeric guards it so that its
' Double conversions only see numbers.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each check appends to strItem instead of returning at once, so the user sees all problems
    ''' together. The two modes store in opposite directions: DMS mode writes the parts and derives
    ''' the decimal values with FromDMS, and decimal mode writes the decimal values and derives the
    ''' parts with ToDMS.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim strItem As String
        ' Loop counter over the saved visibility records 0 to 6.
        Dim intRecord As Short
        Dim blnHasErrors As Boolean
        Dim blnError As Boolean

        ' Converts between signed decimal degrees and degree, minute, second parts with a sign
        ' flag.
        Dim objDMS As New clsDMS

        ' Checking for errors
        blnHasErrors = False

        ' blnResultSet is set even on Cancel, so the closing logic sees that the dialog has
        ' produced a result.
        If Not blnChanged() Then

            blnResultSet = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Else

            ' Elevation
            strItem = strTexts(308 + intLanguage)
            ' strItem already holds a heading text, and each failed check adds one line below it.
            ' The message index is the text number plus intLanguage, and consecutive messages step
            ' by two. The height check runs in both modes.
            If Not IsNumeric(txtHeight.Text) Then
                strItem &= vbNewLine & strTexts(310 + intLanguage)
                blnHasErrors = True
            ElseIf CDbl(txtHeight.Text) < HeightMin Or CDbl(txtHeight.Text) > HeightMax Then
                ' The message prints the limits of the check above, HeightMin and HeightMax.
                strItem &= vbNewLine & strTexts(312 + intLanguage) & " " & HeightMin & " " & strTexts(314 + intLanguage) & " " & HeightMax & "."
                blnHasErrors = True
            End If

            ' The boxes hold magnitudes, and the hemisphere and zone direction come from the
            ' option buttons.
            If optDMS.Checked Then

                ' Latitude
                If Not IsNumeric(txtLatDeg.Text) Then
                    strItem &= vbNewLine & strTexts(316 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLatDeg.Text) < 0 Or CDbl(txtLatDeg.Text) > 90 Then
                    ' Degrees are a magnitude from 0 to 90, and optNorth or optSouth gives the
                    ' sign.
                    strItem &= vbNewLine & strTexts(318 + intLanguage)
                    blnHasErrors = True
                End If

                If Not IsNumeric(txtLatMin.Text) Then
                    strItem &= vbNewLine & strTexts(320 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLatMin.Text) < 0 Or CDbl(txtLatMin.Text) > 59 Then
                    ' Minutes must lie from 0 to 59, so 59.5 is rejected because it is above 59.
                    strItem &= vbNewLine & strTexts(322 + intLanguage)
                    blnHasErrors = True
                End If

                If Not IsNumeric(txtLatSec.Text) Then
                    strItem &= vbNewLine & strTexts(324 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLatSec.Text) < 0 Or CDbl(txtLatSec.Text) >= 60 Then
                    ' The seconds bound is exclusive because seconds may be fractional: 59.999
                    ' passes and 60 fails.
                    strItem &= vbNewLine & strTexts(326 + intLanguage)
                    blnHasErrors = True
                End If

                ' The pole check runs only when all three boxes are numeric, so its CDbl calls
                ' cannot fail. For example, 90° 0' 1" is past the pole and is rejected.
                If IsNumeric(txtLatDeg.Text) And IsNumeric(txtLatMin.Text) And IsNumeric(txtLatSec.Text) Then
                    If CDbl(txtLatDeg.Text) = 90 And (CDbl(txtLatMin.Text) > 0 Or CDbl(txtLatSec.Text) > 0) Then
                        strItem &= vbNewLine & strTexts(328 + intLanguage)
                        blnHasErrors = True
                    End If
                End If

                ' Longitude
                If Not IsNumeric(txtLongDeg.Text) Then
                    strItem &= vbNewLine & strTexts(330 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLongDeg.Text) < 0 Or CDbl(txtLongDeg.Text) > 180 Or (CDbl(txtLongDeg.Text) = 180 And optWest.Checked) Then
                    ' 180 West is refused so that the antimeridian has the single form 180 East,
                    ' which the decimal branch also produces.
                    strItem &= vbNewLine & strTexts(332 + intLanguage)
                    blnHasErrors = True
                End If

                If Not IsNumeric(txtLongMin.Text) Then
                    strItem &= vbNewLine & strTexts(334 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLongMin.Text) < 0 Or CDbl(txtLongMin.Text) > 59 Then
                    strItem &= vbNewLine & strTexts(336 + intLanguage)
                    blnHasErrors = True
                End If

                If Not IsNumeric(txtLongSec.Text) Then
                    strItem &= vbNewLine & strTexts(338 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLongSec.Text) < 0 Or CDbl(txtLongSec.Text) >= 60 Then
                    strItem &= vbNewLine & strTexts(340 + intLanguage)
                    blnHasErrors = True
                End If

                If IsNumeric(txtLongDeg.Text) And IsNumeric(txtLongMin.Text) And IsNumeric(txtLongSec.Text) Then
                    ' Any minutes or seconds on 180 degrees go past the antimeridian, for example
                    ' 180° 0' 0.5".
                    If CDbl(txtLongDeg.Text) = 180 And (CDbl(txtLongMin.Text) > 0 Or CDbl(txtLongSec.Text) > 0) Then
                        strItem &= vbNewLine & strTexts(342 + intLanguage)
                        blnHasErrors = True
                    End If
                End If

                ' Time Zone
                If Not IsNumeric(txtTZH.Text) Then
                    ' Zone hours are a magnitude from 0 to 14, and optAhead or optBehind gives the
                    ' direction.
                    strItem &= vbNewLine & strTexts(344 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtTZH.Text) < 0 Or CDbl(txtTZH.Text) > 14 Then
                    strItem &= vbNewLine & strTexts(346 + intLanguage)
                    blnHasErrors = True
                End If

                If Not IsNumeric(txtTZM.Text) Then
                    strItem &= vbNewLine & strTexts(348 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtTZM.Text) < 0 Or CDbl(txtTZM.Text) > 59 Then
                    strItem &= vbNewLine & strTexts(350 + intLanguage)
                    blnHasErrors = True
                End If

                If IsNumeric(txtTZH.Text) And IsNumeric(txtTZM.Text) Then
                    ' 14:00 is the largest accepted offset, so 14:30 is rejected.
                    If CDbl(txtTZH.Text) = 14 And CDbl(txtTZM.Text) > 0 Then
                        strItem &= vbNewLine & strTexts(352 + intLanguage)
                        blnHasErrors = True
                    End If
                End If

                ' Storing happens only after every check has passed, so the CShort and CDbl
                ' conversions below only see validated numbers.
                If Not blnHasErrors Then

                    ' The parts must be written before FromDMS reads them at the next step.
                    udtLocation.udtLatitude.intDegreesHours = CShort(txtLatDeg.Text)
                    udtLocation.udtLatitude.intMinutes = CShort(txtLatMin.Text)
                    udtLocation.udtLatitude.dblSeconds = CDbl(txtLatSec.Text)
                    udtLocation.udtLatitude.blnSign = optNorth.Checked

                    udtLocation.udtLongitude.intDegreesHours = CShort(txtLongDeg.Text)
                    udtLocation.udtLongitude.intMinutes = CShort(txtLongMin.Text)
                    udtLocation.udtLongitude.dblSeconds = CDbl(txtLongSec.Text)
                    udtLocation.udtLongitude.blnSign = optEast.Checked

                    ' This branch marks the input as changed outright, so the seven saved
                    ' visibility records are always flagged as not updated.
                    blnChangedInput = True

                    If blnChangedInput Then
                        For intRecord = 0 To 6
                            udtVisibilitySave(intRecord).blnUpdated = False
                        Next
                    End If

                    ' The signed decimal values are derived from the parts just stored, with
                    ' blnSign selecting the sign.
                    udtLocation.dblLatitude = objDMS.FromDMS(udtLocation.udtLatitude, blnError)
                    udtLocation.dblLongitude = objDMS.FromDMS(udtLocation.udtLongitude, blnError)

                    udtLocation.intTZH = CShort(txtTZH.Text)
                    udtLocation.intTZM = CShort(txtTZM.Text)
                    udtLocation.blnAhead = optAhead.Checked

                    ' For example, 5 h 30 min gives 5 + 30/60 = 5.5, and optBehind turns it into
                    ' −5.5.
                    udtLocation.dblTZ = CDbl(txtTZH.Text) + CDbl(txtTZM.Text) / 60
                    udtLocation.dblHeight = CDbl(txtHeight.Text)

                    If optBehind.Checked Then
                        udtLocation.dblTZ = -udtLocation.dblTZ
                    End If

                    udtLocation.blnDSTAuto = optAuto.Checked

                    ' intCountryIndex maps the combo position to the matching entry in
                    ' udtLocationData, and intCityIndex and intNeighborhoodIndex do the same for
                    ' the other combos.
                    intNTZ = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).intNTZ

                    udtLocation.blnDMSMode = udtMyLocation.blnDMSMode
                    udtLocation.blnDST = optDST.Checked
                    udtLocation.blnDSTAuto = optAuto.Checked
                    udtLocation.blnNameValid = blnNameValid
                    ' Clone copies the whole per-language name array from the table, so
                    ' udtLocation does not share that array with udtLocationData.
                    udtLocation.strCountryState = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).strCountryState.Clone()
                    udtLocation.strTownCity = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).strCity.Clone()
                    udtLocation.strNeighborhood = udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).udtNeighborhood(intNeighborhoodIndex(cboNeighborhood.SelectedIndex)).strNeighborhood.Clone()

                    ' SetTZHistory runs only after every field of udtLocation is filled, because
                    ' it receives the complete record.
                    SetTZHistory(dblDate, blnError, udtLocation)

                    blnResultSet = True
                    Me.DialogResult = Windows.Forms.DialogResult.OK

                Else
                    ' Errors
                    MsgBox(strItem)
                End If
            Else ' Decimal degrees
                ' Latitude
                If Not IsNumeric(txtLat.Text) Then
                    ' Latitude is a magnitude from 0 to 90, and the sign comes from optNorth or
                    ' optSouth.
                    strItem &= vbNewLine & strTexts(354 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLat.Text) < 0 Or CDbl(txtLat.Text) > 90 Then
                    strItem &= vbNewLine & strTexts(356 + intLanguage)
                    blnHasErrors = True
                End If

                ' Longitude
                If Not IsNumeric(txtLong.Text) Then
                    strItem &= vbNewLine & strTexts(358 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtLong.Text) < 0 Or CDbl(txtLong.Text) > 180 Then
                    ' Unlike the DMS branch, 180 West is accepted here, and the storing step below
                    ' folds it to 180.
                    strItem &= vbNewLine & strTexts(360 + intLanguage)
                    blnHasErrors = True
                End If

                ' Time Zone
                If Not IsNumeric(txtTZ.Text) Then
                    ' The zone is given in decimal hours from 0 to 14, so 14.5 is rejected.
                    strItem &= vbNewLine & strTexts(362 + intLanguage)
                    blnHasErrors = True
                ElseIf CDbl(txtTZ.Text) < 0 Or CDbl(txtTZ.Text) > 14 Then
                    strItem &= vbNewLine & strTexts(364 + intLanguage)
                    blnHasErrors = True
                End If

                If Not blnHasErrors Then
                    ' In VB And binds tighter than Or, so each comparison counts only when its
                    ' option is checked. This flag is computed before udtLocation is overwritten.
                    ' For example, with a stored latitude of −33.9, a box value of 33.9 and South
                    ' checked, −(−33.9) equals 33.9, so latitude counts as unchanged.
                    blnChangedInput = udtLocation.dblLatitude <> CDbl(txtLat.Text) And optNorth.Checked Or -udtLocation.dblLatitude <> CDbl(txtLat.Text) And optSouth.Checked Or udtLocation.dblLongitude <> CDbl(txtLong.Text) And optEast.Checked Or -udtLocation.dblLongitude <> CDbl(txtLong.Text) And optWest.Checked Or udtLocation.dblTZ <> CDbl(txtTZ.Text) And optAhead.Checked Or -udtLocation.dblTZ <> CDbl(txtTZ.Text) And optBehind.Checked Or udtLocation.blnDSTAuto <> optAuto.Checked

                    udtLocation.dblLatitude = CDbl(txtLat.Text)
                    If optSouth.Checked Then udtLocation.dblLatitude = -udtLocation.dblLatitude
                    ' ToDMS fills the degree, minute and second parts from the signed value just
                    ' stored.
                    objDMS.ToDMS(udtLocation.dblLatitude, udtLocation.udtLatitude, True)

                    udtLocation.dblLongitude = CDbl(txtLong.Text)
                    If optWest.Checked Then udtLocation.dblLongitude = -udtLocation.dblLongitude
                    ' −180 becomes 180, so 180 West is stored the same way as 180 East.
                    If udtLocation.dblLongitude = -180 Then udtLocation.dblLongitude = 180
                    objDMS.ToDMS(udtLocation.dblLongitude, udtLocation.udtLongitude, True)

                    udtLocation.dblTZ = CDbl(txtTZ.Text)
                    If optBehind.Checked Then udtLocation.dblTZ = -udtLocation.dblTZ

                    udtLocation.blnAhead = optAhead.Checked
                    udtLocation.intTZH = Int(CDbl(txtTZ.Text))
                    ' Int takes the whole hours, and the minutes are the fraction rounded half up.
                    ' For example, 5.75 gives 5 h and Int(60 × 0.75 + 0.5) = Int(45.5) = 45 min.
                    udtLocation.intTZM = Int(60 * (CDbl(txtTZ.Text) - Int(CDbl(txtTZ.Text))) + 0.5)
                End If

                If blnHasErrors Then
                    MsgBox(strItem)
                Else

                    udtLocation.blnNameValid = blnNameValid
                    ' This branch runs only in decimal mode, so the value stored here is False.
                    udtLocation.blnDMSMode = optDMS.Checked
                    udtLocation.blnDST = optDST.Checked
                    udtLocation.blnDSTAuto = optAuto.Checked
                    udtLocation.dblHeight = CDbl(txtHeight.Text)

                    ' Only the current language's name entry is written, and it is taken from the
                    ' combo text rather than from the location table.
                    udtLocation.strCountryState(intLanguage) = cboCountry.Text
                    udtLocation.strTownCity(intLanguage) = cboCity.Text
                    udtLocation.strNeighborhood(intLanguage) = cboNeighborhood.Text

                    udtLocation.intNTZ = intNTZ

                    SetTZHistory(dblDate, blnError, udtLocation)

                    ' The result is set last: under Mono setting it closes the dialog at once,
                    ' and FormClosed must find blnResultSet set and the location complete.
                    blnResultSet = True
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True when any entry differs from udtLocation, which makes cmdOK_Click validate and
    ''' save instead of cancelling.
    ''' </summary>
    Private Function blnChanged() As Boolean

        ' A box that does not hold a number cannot match the stored location, and the checks in
        ' cmdOK_Click then report it. The boxes are read as Double, as those checks read them, so
        ' a number out of range is reported too.
        If Not blnBoxesNumeric() Then Return True
        ' Check to see if the fields have changed
        If optDMS.Checked = True Then
            ' Short fields are compared with Double values, so a box holding "12.0" matches a
            ' stored 12. In DMS mode the zone is compared by its hour and minute parts plus the
            ' direction.
            blnChanged = udtLocation.udtLatitude.intDegreesHours <> CDbl(txtLatDeg.Text) Or udtLocation.udtLatitude.intMinutes <> CDbl(txtLatMin.Text) Or udtLocation.udtLatitude.dblSeconds <> CDbl(txtLatSec.Text) Or udtLocation.udtLatitude.blnSign <> optNorth.Checked Or udtLocation.udtLongitude.intDegreesHours <> CDbl(txtLongDeg.Text) Or udtLocation.udtLongitude.intMinutes <> CDbl(txtLongMin.Text) Or udtLocation.udtLongitude.dblSeconds <> CDbl(txtLongSec.Text) Or udtLocation.udtLongitude.blnSign <> optEast.Checked Or udtLocation.intTZH <> CDbl(txtTZH.Text) Or udtLocation.intTZM <> CDbl(txtTZM.Text) Or udtLocation.blnAhead <> optAhead.Checked
        Else
            ' The boxes hold magnitudes, so each value is compared with the sign its option gives.
            blnChanged = udtLocation.dblLatitude <> CDbl(txtLat.Text) And optNorth.Checked Or -udtLocation.dblLatitude <> CDbl(txtLat.Text) And optSouth.Checked Or udtLocation.dblLongitude <> CDbl(txtLong.Text) And optEast.Checked Or -udtLocation.dblLongitude <> CDbl(txtLong.Text) And optWest.Checked Or udtLocation.dblTZ <> CDbl(txtTZ.Text) And optAhead.Checked Or -udtLocation.dblTZ <> CDbl(txtTZ.Text) And optBehind.Checked
        End If
        ' These fields are compared in both modes. Place names are compared only in the current
        ' language, against the table entries chosen through the combo index maps.
        blnChanged = blnChanged Or udtLocation.dblHeight <> CDbl(txtHeight.Text) Or udtLocation.blnDSTAuto <> optAuto.Checked Or udtLocation.blnDMSMode <> optDMS.Checked Or udtLocation.blnDST <> optDST.Checked Or udtLocation.blnDSTAuto <> optAuto.Checked Or udtLocation.blnNameValid <> blnNameValid Or udtLocation.strCountryState(intLanguage) <> udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).strCountryState(intLanguage) Or udtLocation.strTownCity(intLanguage) <> udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).strCity(intLanguage) Or udtLocation.strNeighborhood(intLanguage) <> udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).udtNeighborhood(intNeighborhoodIndex(cboNeighborhood.SelectedIndex)).strNeighborhood(intLanguage)

    End Function

    ''' <summary>
    ''' True when every number box of the dialog holds a number.
    ''' </summary>
    Private Function blnBoxesNumeric() As Boolean
        ' The result starts True and is combined with And, so one non-numeric box makes it False.
        blnBoxesNumeric = True
        ' The boxes of both modes are checked. In DMS mode, a non-numeric box in the hidden
        ' decimal set still makes blnChanged return True, so the full validation runs.
        For Each objBox As TextBox In New TextBox() {txtLat, txtLatDeg, txtLatMin, txtLatSec, txtLong, txtLongDeg, txtLongMin, txtLongSec, txtTZ, txtTZH, txtTZM, txtHeight}
            blnBoxesNumeric = blnBoxesNumeric And IsNumeric(objBox.Text)
        Next
    End Function
End Class

' The Default button puts the location form back to one fixed place after the user confirms.
' cmdDefault_Click checks every field against the default values and shows the shared MyMsgBox
' dialog only when something differs. On OK it writes the coordinates, time zone, height and
' option buttons with blnAllowChange cleared. It then selects country, city and neighborhood in
' that order, using names in the language given by intLanguage.
Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form

#Region "Windows Code"
    Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click
        ' All three start at 0, and the same three variables are passed to each Change call in
        ' turn.
        Dim shtCountryIndex, shtCityIndex, shtNeighborhoodIndex As Short

        ' Or does not short-circuit, so every operand in the brackets runs: all three combo boxes
        ' must hold a selection. A box without a number differs from the default, and the boxes
        ' are read as Double, so a number of any size can be compared. The prompt only
        ' appears when some field differs from the default; otherwise the click does nothing.
        If Not blnBoxesNumeric() OrElse (CDbl(txtLatDeg.Text) <> 31 Or CDbl(txtLatMin.Text) <> 46 _
        Or CDbl(txtLatSec.Text) <> 33.6 Or optNorth.Checked = False _
        Or CDbl(txtLongDeg.Text) <> 35 Or CDbl(txtLongMin.Text) <> 14 _
        Or CDbl(txtLongSec.Text) <> 2.4 Or optEast.Checked = False _
        Or CDbl(txtTZH.Text) <> 2 Or CDbl(txtTZM.Text) <> 0 _
        Or optAhead.Checked = False Or (CDbl(txtLat.Text) <> 31.776 _
        Or CDbl(txtLong.Text) <> 35.234 Or CDbl(txtTZ.Text) <> 2) _
        Or CDbl(txtHeight.Text) <> 728 Or optAuto.Checked = False _
        Or optDST.Checked = False Or blnNameValid = False _
        Or udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).strCountryState(0) <> "Israel" _
        Or udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).strCity(0) <> "Jerusalem" _
        Or udtLocationData.udtCountryState(intCountryIndex(cboCountry.SelectedIndex)).udtCity(intCityIndex(cboCity.SelectedIndex)).udtNeighborhood(intNeighborhoodIndex(cboNeighborhood.SelectedIndex)).strNeighborhood(0) <> "Temple Mount") Then


            ' The message text goes into the shared strMsgBox before the dialog opens, and is
            ' offset by language: intLanguage 0 reads entry 20 and 1 reads entry 21.
            strMsgBox = strTexts(20 + intLanguage)
            MyMsgBox.ShowDialog()

            ' Any result other than OK leaves every field as it was.
            If MyMsgBox.DialogResult() = System.Windows.Forms.DialogResult.OK Then

                ' blnAllowChange stays False through every assignment below and returns to True
                ' only after the neighborhood has been chosen.
                blnAllowChange = False
                txtLatDeg.Text = "31"
                txtLatMin.Text = "46"
                txtLatSec.Text = "33.6"
                optNorth.Checked = True
                optSouth.Checked = False
                txtLongDeg.Text = "35"
                txtLongMin.Text = "14"
                txtLongSec.Text = "2.4"
                optEast.Checked = True
                optWest.Checked = False
                txtTZH.Text = "2"
                txtTZM.Text = "0"
                optAhead.Checked = True
                optBehind.Checked = False

                ' These decimal values match the fields above: 31 + 46/60 + 33.6/3600 = 31.776 and
                ' 35 + 14/60 + 2.4/3600 = 35.234.
                txtLat.Text = "31.776"
                txtLong.Text = "35.234"
                txtTZ.Text = "2"
                txtHeight.Text = "728"
                ' Both buttons of each pair are set explicitly, so the result does not depend on
                ' the pair's current state.
                optAuto.Checked = True
                optManual.Checked = False
                optDST.Checked = True
                optST.Checked = False
                blnNameValid = True

                ' An intLanguage other than 0 or 1 matches no Case, so the three combo boxes keep
                ' their current selection.
                Select Case intLanguage
                    Case 0
                        ' The country is set first, then the city within it, then the neighborhood
                        ' within that city.
                        ChangeCountry("Israel", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex, False)
                        ChangeCity("Jerusalem", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex, True)
                        ChangeNeighborhood("Temple Mount", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex)

                    Case 1
                        ChangeCountry("ישראל", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex, False)
                        ChangeCity("ירושלים", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex, True)
                        ChangeNeighborhood("הר הבית", shtCountryIndex, shtCityIndex, shtNeighborhoodIndex)

                End Select
                blnAllowChange = True


            End If

        End If


    End Sub
#End Region
End Class

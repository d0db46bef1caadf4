Option Strict Off
Option Explicit On

Friend Class frmAnalyze
    Inherits System.Windows.Forms.Form
    ' The options of clsMoon.AnalyzeSightings: which files are read, evening or morning sightings,
    ' which sightings are taken (the apparition) and how the report is grouped (the criterion).
    ' OK stores them in udtAnalyze and clears blnCancel; Cancel or closing the window sets
    ' blnCancel. The dialog opens with the choices last stored in udtAnalyze.

    Private Const intNApparitions As Short = 11     ' options of udtAnalyze.intApparition, 0 to 10

    Friend WithEvents lblDataBase As System.Windows.Forms.Label
    Friend WithEvents cboDataBase As System.Windows.Forms.ComboBox
    Friend WithEvents lblEvening As System.Windows.Forms.Label
    Friend WithEvents cboEvening As System.Windows.Forms.ComboBox
    Friend WithEvents lblCriterion As System.Windows.Forms.Label
    Friend WithEvents cboCriterion As System.Windows.Forms.ComboBox
    Friend WithEvents fraApparition As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The eleven radio buttons are made in the constructor, and an element's index is the value
    ''' stored in udtAnalyze.intApparition. Because they all sit in fraApparition, checking one
    ''' unchecks the others.
    ''' </summary>
    Friend optApparition(intNApparitions - 1) As System.Windows.Forms.RadioButton
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Dim intI As Short
        lblDataBase = New System.Windows.Forms.Label
        cboDataBase = New System.Windows.Forms.ComboBox
        lblEvening = New System.Windows.Forms.Label
        cboEvening = New System.Windows.Forms.ComboBox
        lblCriterion = New System.Windows.Forms.Label
        cboCriterion = New System.Windows.Forms.ComboBox
        fraApparition = New System.Windows.Forms.GroupBox
        lblOutput = New System.Windows.Forms.Label
        cmdOK = New System.Windows.Forms.Button
        cmdCancel = New System.Windows.Forms.Button
        ' Layout is suspended while every control is sized and added, and resumed once at the end
        ' of the constructor.
        SuspendLayout()

        lblDataBase.SetBounds(12, 15, 160, 20)
        cboDataBase.SetBounds(180, 12, 348, 21)
        ' DropDownList allows no typed text, so SelectedIndex is the only value read back in
        ' cmdOK_Click.
        cboDataBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cboDataBase.TabIndex = 0
        lblEvening.SetBounds(12, 45, 160, 20)
        cboEvening.SetBounds(180, 42, 348, 21)
        cboEvening.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cboEvening.TabIndex = 1
        lblCriterion.SetBounds(12, 75, 160, 20)
        cboCriterion.SetBounds(180, 72, 348, 21)
        cboCriterion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ' Eleven visible items lets all eleven criteria show without a scroll bar.
        cboCriterion.MaxDropDownItems = 11
        cboCriterion.TabIndex = 2

        ' the apparitions in two columns of six and five
        fraApparition.SetBounds(12, 104, 516, 176)
        fraApparition.TabIndex = 3
        For intI = 0 To intNApparitions - 1
            optApparition(intI) = New System.Windows.Forms.RadioButton
            ' Integer division picks the column and Mod picks the row. For intI = 7 the column is
            ' 1, giving x = 12 + 252 = 264, and the row is 1, giving y = 45. Buttons 0 to 5 fill
            ' the left column and 6 to 10 the right; the lowest ends at 145 + 22 = 167, inside the
            ' frame's 176.
            optApparition(intI).SetBounds(12 + 252 * (intI \ 6), 20 + 25 * (intI Mod 6), 244, 22)
            ' Tab order counts within the group box, not across the form.
            optApparition(intI).TabIndex = intI
            fraApparition.Controls.Add(optApparition(intI))
        Next

        lblOutput.SetBounds(12, 288, 516, 20)
        cmdOK.SetBounds(342, 316, 90, 26)
        cmdOK.TabIndex = 4
        cmdCancel.SetBounds(438, 316, 90, 26)
        cmdCancel.TabIndex = 5

        Controls.Add(lblDataBase)
        Controls.Add(cboDataBase)
        Controls.Add(lblEvening)
        Controls.Add(cboEvening)
        Controls.Add(lblCriterion)
        Controls.Add(cboCriterion)
        Controls.Add(fraApparition)
        Controls.Add(lblOutput)
        Controls.Add(cmdOK)
        Controls.Add(cmdCancel)
        ' Enter clicks cmdOK and Esc clicks cmdCancel, so both keys run the same handlers as the
        ' buttons.
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ClientSize = New System.Drawing.Size(540, 354)
        Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Each time the dialog opens: captions from Text.dat (intAnalyzeBase: title, the four group
    ''' labels, the eleven apparitions, the output note; intListAnalyzeBase: the three data bases,
    ''' evening and morning, the eleven criteria) and the choices stored in udtAnalyze.
    ''' </summary>
    Private Sub frmAnalyze_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.VisibleChanged
        Dim intI As Short

        ' VisibleChanged also fires when the dialog hides, and this return keeps captions and
        ' choices from being rebuilt then.
        If Not Visible Then Exit Sub
        ' Any error, for example an index outside strTexts, shows a message and skips the
        ' remaining steps.
        On Error GoTo ErrHndl
        ' The layout direction is changed only when it differs from the shared blnRtl setting.
        If RightToLeftLayout <> blnRtl Then
            RightToLeft = If(blnRtl, System.Windows.Forms.RightToLeft.Yes, System.Windows.Forms.RightToLeft.No)
            RightToLeftLayout = blnRtl
        End If
        ' Captions are two entries apart in strTexts, with intLanguage added to each index. For
        ' example, apparition 3 is read from intAnalyzeBase + 16 + intLanguage.
        Text = strTexts(intAnalyzeBase + intLanguage)
        lblDataBase.Text = strTexts(intAnalyzeBase + 2 + intLanguage)
        lblEvening.Text = strTexts(intAnalyzeBase + 4 + intLanguage)
        fraApparition.Text = strTexts(intAnalyzeBase + 6 + intLanguage)
        lblCriterion.Text = strTexts(intAnalyzeBase + 8 + intLanguage)
        For intI = 0 To intNApparitions - 1
            optApparition(intI).Text = strTexts(intAnalyzeBase + 10 + 2 * intI + intLanguage)
        Next
        ' The note at +32 follows the last apparition, which is at 10 + 2 * 10 = 30.
        lblOutput.Text = strTexts(intAnalyzeBase + 32 + intLanguage)
        ' The OK and Cancel captions use fixed indices that do not depend on intAnalyzeBase.
        cmdOK.Text = strTexts(12 + intLanguage)
        cmdCancel.Text = strTexts(10 + intLanguage)

        ' Each list is cleared before it is filled, so reopening the dialog does not add the
        ' entries a second time.
        cboDataBase.Items.Clear()
        For intI = 0 To 2
            cboDataBase.Items.Add(strTexts(intListAnalyzeBase + 2 * intI + intLanguage))
        Next
        cboEvening.Items.Clear()
        ' Evening is index 0 and morning index 1; the reading of udtAnalyze and cmdOK_Click both
        ' rely on this order.
        cboEvening.Items.Add(strTexts(intListAnalyzeBase + 6 + intLanguage))
        cboEvening.Items.Add(strTexts(intListAnalyzeBase + 8 + intLanguage))
        cboCriterion.Items.Clear()
        For intI = 0 To 10
            cboCriterion.Items.Add(strTexts(intListAnalyzeBase + 10 + 2 * intI + intLanguage))
        Next

        ' the last choices; a value out of range gives the first entry
        With udtAnalyze
            ' Both sides of And are evaluated, which does no harm here. A stored intDataBase of 5
            ' selects entry 0.
            If .intDataBase >= 0 And .intDataBase <= 2 Then cboDataBase.SelectedIndex = .intDataBase Else cboDataBase.SelectedIndex = 0
            If .blnEvening Then cboEvening.SelectedIndex = 0 Else cboEvening.SelectedIndex = 1
            If .intCriterion >= 0 And .intCriterion <= 10 Then cboCriterion.SelectedIndex = .intCriterion Else cboCriterion.SelectedIndex = 0
            ' The range test also keeps the array index valid before optApparition is indexed.
            If .intApparition >= 0 And .intApparition < intNApparitions Then optApparition(.intApparition).Checked = True Else optApparition(0).Checked = True
        End With
        Exit Sub

ErrHndl:
        MsgBox("Error in " & Err.Source & ", " & Err.Description)
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim intI As Short
        ' All three lists were given a selection when the dialog opened, so these indices are
        ' within their lists' ranges.
        udtAnalyze.intDataBase = cboDataBase.SelectedIndex
        udtAnalyze.blnEvening = (cboEvening.SelectedIndex = 0)
        udtAnalyze.intCriterion = cboCriterion.SelectedIndex
        ' Opening checks exactly one button, and this loop stores its index. If no button were
        ' checked, intApparition would keep its old value.
        For intI = 0 To intNApparitions - 1
            If optApparition(intI).Checked Then udtAnalyze.intApparition = intI
        Next
        ' Only this handler clears blnCancel.
        blnCancel = False
        ' Setting DialogResult closes the modal dialog, and FormClosed then sees OK and leaves
        ' blnCancel False.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        blnCancel = True
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ' closing the window other than by OK cancels the analysis
    Private Sub frmAnalyze_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This catches closing by the title bar, which leaves DialogResult other than OK.
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then blnCancel = True
    End Sub
End Class

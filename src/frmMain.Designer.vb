<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLocation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCalculate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDistSize As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEcliptic As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEquatorial As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHorizon As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuMagnitude As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuRise As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSet As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuMoon As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFirstVisible As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuProbCurve As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuMoonSet As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConjunction As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFullMoon As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNextNewMoon As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuBackToBack As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCriterion As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAnalyze As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNewMoonTable As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDaysAfterRC As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblBody As System.Windows.Forms.Label
    Public WithEvents cboBody As System.Windows.Forms.ComboBox
    Public WithEvents lblDate As System.Windows.Forms.Label
    Public WithEvents txtDate As System.Windows.Forms.TextBox
    Public WithEvents lblTime As System.Windows.Forms.Label
    Public WithEvents txtTime As System.Windows.Forms.TextBox
    Public WithEvents cmdApply As System.Windows.Forms.Button
    Public WithEvents lblOutput1 As System.Windows.Forms.Label
    Public WithEvents lblOutput2 As System.Windows.Forms.Label
    Public WithEvents lblOutput3 As System.Windows.Forms.Label

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLocation = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCalculate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDistSize = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEcliptic = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEquatorial = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHorizon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMagnitude = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRise = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSet = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMoon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFirstVisible = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuProbCurve = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMoonSet = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuConjunction = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFullMoon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNextNewMoon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBackToBack = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCriterion = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAnalyze = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNewMoonTable = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDaysAfterRC = New System.Windows.Forms.ToolStripMenuItem
        Me.lblBody = New System.Windows.Forms.Label
        Me.cboBody = New System.Windows.Forms.ComboBox
        Me.lblDate = New System.Windows.Forms.Label
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.lblTime = New System.Windows.Forms.Label
        Me.txtTime = New System.Windows.Forms.TextBox
        Me.cmdApply = New System.Windows.Forms.Button
        Me.lblOutput1 = New System.Windows.Forms.Label
        Me.lblOutput2 = New System.Windows.Forms.Label
        Me.lblOutput3 = New System.Windows.Forms.Label
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuLocation, Me.mnuCalculate, Me.mnuMoon})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(640, 24)
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "E&xit"
        '
        'mnuLocation
        '
        Me.mnuLocation.Name = "mnuLocation"
        Me.mnuLocation.Text = "&Location..."
        '
        'mnuCalculate
        '
        Me.mnuCalculate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDistSize, Me.mnuEcliptic, Me.mnuEquatorial, Me.mnuHorizon, Me.mnuMagnitude, Me.mnuRise, Me.mnuSet})
        Me.mnuCalculate.Name = "mnuCalculate"
        Me.mnuCalculate.Text = "&Calculate"
        '
        'mnuDistSize
        '
        Me.mnuDistSize.Name = "mnuDistSize"
        Me.mnuDistSize.Text = "Distance and size"
        '
        'mnuEcliptic
        '
        Me.mnuEcliptic.Name = "mnuEcliptic"
        Me.mnuEcliptic.Text = "Ecliptic coordinates"
        '
        'mnuEquatorial
        '
        Me.mnuEquatorial.Name = "mnuEquatorial"
        Me.mnuEquatorial.Text = "Equatorial coordinates"
        '
        'mnuHorizon
        '
        Me.mnuHorizon.Name = "mnuHorizon"
        Me.mnuHorizon.Text = "Horizon coordinates"
        '
        'mnuMagnitude
        '
        Me.mnuMagnitude.Name = "mnuMagnitude"
        Me.mnuMagnitude.Text = "Magnitude"
        '
        'mnuRise
        '
        Me.mnuRise.Name = "mnuRise"
        Me.mnuRise.Text = "Rise"
        '
        'mnuSet
        '
        Me.mnuSet.Name = "mnuSet"
        Me.mnuSet.Text = "Set"
        '
        'mnuMoon
        '
        Me.mnuMoon.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFirstVisible, Me.mnuProbCurve, Me.mnuMoonSet, Me.mnuConjunction, Me.mnuFullMoon, Me.mnuNextNewMoon, Me.mnuBackToBack, Me.mnuCriterion, Me.mnuAnalyze, Me.mnuNewMoonTable, Me.mnuDaysAfterRC})
        Me.mnuMoon.Name = "mnuMoon"
        Me.mnuMoon.Text = "&Moon"
        '
        'mnuFirstVisible
        '
        Me.mnuFirstVisible.Name = "mnuFirstVisible"
        Me.mnuFirstVisible.Text = "First visibility"
        '
        'mnuProbCurve
        '
        Me.mnuProbCurve.Name = "mnuProbCurve"
        Me.mnuProbCurve.Text = "Probability curve"
        '
        'mnuMoonSet
        '
        Me.mnuMoonSet.Name = "mnuMoonSet"
        Me.mnuMoonSet.Text = "Moon set scan"
        '
        'mnuConjunction
        '
        Me.mnuConjunction.Name = "mnuConjunction"
        Me.mnuConjunction.Text = "Conjunction"
        '
        'mnuFullMoon
        '
        Me.mnuFullMoon.Name = "mnuFullMoon"
        Me.mnuFullMoon.Text = "Full moon"
        '
        'mnuNextNewMoon
        '
        Me.mnuNextNewMoon.Name = "mnuNextNewMoon"
        Me.mnuNextNewMoon.Text = "Next new moon"
        '
        'mnuBackToBack
        '
        Me.mnuBackToBack.Name = "mnuBackToBack"
        Me.mnuBackToBack.Text = "Back-to-back new moons"
        '
        'mnuCriterion
        '
        Me.mnuCriterion.Name = "mnuCriterion"
        Me.mnuCriterion.Text = "Criterion"
        '
        'mnuAnalyze
        '
        Me.mnuAnalyze.Name = "mnuAnalyze"
        Me.mnuAnalyze.Text = "Analyze sightings..."
        '
        'mnuNewMoonTable
        '
        Me.mnuNewMoonTable.Name = "mnuNewMoonTable"
        Me.mnuNewMoonTable.Text = "New moon table"
        '
        'mnuDaysAfterRC
        '
        Me.mnuDaysAfterRC.Name = "mnuDaysAfterRC"
        Me.mnuDaysAfterRC.Text = "Days after RC"
        '
        'lblBody
        '
        Me.lblBody.Location = New System.Drawing.Point(12, 66)
        Me.lblBody.Name = "lblBody"
        Me.lblBody.Size = New System.Drawing.Size(150, 20)
        Me.lblBody.Text = "Body"
        '
        'cboBody
        '
        Me.cboBody.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBody.Location = New System.Drawing.Point(165, 63)
        Me.cboBody.MaxDropDownItems = 16
        Me.cboBody.Name = "cboBody"
        Me.cboBody.Size = New System.Drawing.Size(160, 21)
        Me.cboBody.TabIndex = 3
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(12, 36)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(150, 20)
        Me.lblDate.Text = "Date (dd/mm/yyyy)"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(165, 33)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(100, 20)
        Me.txtDate.TabIndex = 0
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(280, 36)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(160, 20)
        Me.lblTime.Text = "Local time (hh:mm[:ss])"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(443, 33)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(80, 20)
        Me.txtTime.TabIndex = 1
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(535, 31)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(90, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "Apply"
        '
        'lblOutput1
        '
        Me.lblOutput1.Location = New System.Drawing.Point(12, 92)
        Me.lblOutput1.Name = "lblOutput1"
        Me.lblOutput1.Size = New System.Drawing.Size(613, 20)
        '
        'lblOutput2
        '
        Me.lblOutput2.Location = New System.Drawing.Point(12, 116)
        Me.lblOutput2.Name = "lblOutput2"
        Me.lblOutput2.Size = New System.Drawing.Size(613, 60)
        '
        'lblOutput3
        '
        Me.lblOutput3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOutput3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOutput3.Location = New System.Drawing.Point(12, 184)
        Me.lblOutput3.Name = "lblOutput3"
        Me.lblOutput3.Size = New System.Drawing.Size(613, 290)
        '
        'frmMain
        '
        Me.AcceptButton = Me.cmdApply
        Me.ClientSize = New System.Drawing.Size(640, 486)
        Me.Controls.Add(Me.lblOutput3)
        Me.Controls.Add(Me.lblOutput2)
        Me.Controls.Add(Me.lblOutput1)
        Me.Controls.Add(Me.cboBody)
        Me.Controls.Add(Me.lblBody)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.txtDate)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.mnuMain)
        Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lunar Calendar"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class

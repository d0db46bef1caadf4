Partial Class frmLocation
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLocation))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cboCountry = New System.Windows.Forms.ComboBox
		Me.cboCity = New System.Windows.Forms.ComboBox
		Me.fraTZ = New System.Windows.Forms.GroupBox
		Me.fraAutoTZ = New System.Windows.Forms.GroupBox
		Me.optManual = New System.Windows.Forms.RadioButton
		Me.optAuto = New System.Windows.Forms.RadioButton
		Me.fraDST = New System.Windows.Forms.GroupBox
		Me.optDST = New System.Windows.Forms.RadioButton
		Me.optST = New System.Windows.Forms.RadioButton
		Me.fraAhead = New System.Windows.Forms.GroupBox
		Me.optBehind = New System.Windows.Forms.RadioButton
		Me.optAhead = New System.Windows.Forms.RadioButton
		Me.txtTZM = New System.Windows.Forms.TextBox
		Me.txtTZH = New System.Windows.Forms.TextBox
		Me.txtTZ = New System.Windows.Forms.TextBox
		Me.lblTZM = New System.Windows.Forms.Label
		Me.lblTZ2 = New System.Windows.Forms.Label
		Me.lblTZH = New System.Windows.Forms.Label
		Me.txtHeight = New System.Windows.Forms.TextBox
		Me.fraLongitude = New System.Windows.Forms.GroupBox
		Me.optWest = New System.Windows.Forms.RadioButton
		Me.optEast = New System.Windows.Forms.RadioButton
		Me.txtLongSec = New System.Windows.Forms.TextBox
		Me.txtLongMin = New System.Windows.Forms.TextBox
		Me.txtLongDeg = New System.Windows.Forms.TextBox
		Me.txtLong = New System.Windows.Forms.TextBox
		Me.lblLongDeg2 = New System.Windows.Forms.Label
		Me.lblLongSec = New System.Windows.Forms.Label
		Me.lblLongMin = New System.Windows.Forms.Label
		Me.lblLongDeg = New System.Windows.Forms.Label
		Me.fraLatitude = New System.Windows.Forms.GroupBox
		Me.optSouth = New System.Windows.Forms.RadioButton
		Me.optNorth = New System.Windows.Forms.RadioButton
		Me.txtLatDeg = New System.Windows.Forms.TextBox
		Me.txtLatMin = New System.Windows.Forms.TextBox
		Me.txtLatSec = New System.Windows.Forms.TextBox
		Me.txtLat = New System.Windows.Forms.TextBox
		Me.lblLat2 = New System.Windows.Forms.Label
		Me.lblLatDeg = New System.Windows.Forms.Label
		Me.lblLatMin = New System.Windows.Forms.Label
		Me.lblLatSec = New System.Windows.Forms.Label
		Me.optDeg = New System.Windows.Forms.RadioButton
		Me.optDMS = New System.Windows.Forms.RadioButton
		Me.cboNeighborhood = New System.Windows.Forms.ComboBox
		Me.lblCountry = New System.Windows.Forms.Label
		Me.lblCity = New System.Windows.Forms.Label
		Me.lblHeightM = New System.Windows.Forms.Label
		Me.lblHeight = New System.Windows.Forms.Label
		Me.lblNeighborhood = New System.Windows.Forms.Label
		Me.cmdDefault = New System.Windows.Forms.Button
		Me.Decimalmode = New System.Windows.Forms.GroupBox
		Me.Entrymode = New System.Windows.Forms.GroupBox
		Me.optName = New System.Windows.Forms.RadioButton
		Me.optlatlong = New System.Windows.Forms.RadioButton
		Me.fraTZ.SuspendLayout()
		Me.fraAutoTZ.SuspendLayout()
		Me.fraDST.SuspendLayout()
		Me.fraAhead.SuspendLayout()
		Me.fraLongitude.SuspendLayout()
		Me.fraLatitude.SuspendLayout()
		Me.Decimalmode.SuspendLayout()
		Me.Entrymode.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(142, 497)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
		Me.cmdCancel.TabIndex = 28
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(207, 497)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(57, 20)
		Me.cmdOK.TabIndex = 27
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'cboCountry
		'
		Me.cboCountry.BackColor = System.Drawing.SystemColors.Window
		Me.cboCountry.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboCountry.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboCountry.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboCountry.Location = New System.Drawing.Point(89, 57)
		Me.cboCountry.Name = "cboCountry"
		Me.cboCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboCountry.Size = New System.Drawing.Size(145, 22)
		Me.cboCountry.TabIndex = 3
		Me.cboCountry.Text = "Israel"
		'
		'cboCity
		'
		Me.cboCity.BackColor = System.Drawing.SystemColors.Window
		Me.cboCity.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboCity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboCity.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboCity.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboCity.Location = New System.Drawing.Point(89, 87)
		Me.cboCity.Name = "cboCity"
		Me.cboCity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboCity.Size = New System.Drawing.Size(145, 22)
		Me.cboCity.TabIndex = 4
		Me.cboCity.Text = "Jerusalem"
		'
		'fraTZ
		'
		Me.fraTZ.BackColor = System.Drawing.SystemColors.Control
		Me.fraTZ.Controls.Add(Me.fraAutoTZ)
		Me.fraTZ.Controls.Add(Me.fraDST)
		Me.fraTZ.Controls.Add(Me.fraAhead)
		Me.fraTZ.Controls.Add(Me.txtTZM)
		Me.fraTZ.Controls.Add(Me.txtTZH)
		Me.fraTZ.Controls.Add(Me.txtTZ)
		Me.fraTZ.Controls.Add(Me.lblTZM)
		Me.fraTZ.Controls.Add(Me.lblTZ2)
		Me.fraTZ.Controls.Add(Me.lblTZH)
		Me.fraTZ.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraTZ.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraTZ.Location = New System.Drawing.Point(8, 333)
		Me.fraTZ.Name = "fraTZ"
		Me.fraTZ.Padding = New System.Windows.Forms.Padding(0)
		Me.fraTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraTZ.Size = New System.Drawing.Size(218, 156)
		Me.fraTZ.TabIndex = 39
		Me.fraTZ.TabStop = False
		Me.fraTZ.Text = "Time Zone"
		'
		'fraAutoTZ
		'
		Me.fraAutoTZ.BackColor = System.Drawing.SystemColors.Control
		Me.fraAutoTZ.Controls.Add(Me.optManual)
		Me.fraAutoTZ.Controls.Add(Me.optAuto)
		Me.fraAutoTZ.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraAutoTZ.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraAutoTZ.Location = New System.Drawing.Point(129, 82)
		Me.fraAutoTZ.Name = "fraAutoTZ"
		Me.fraAutoTZ.Padding = New System.Windows.Forms.Padding(0)
		Me.fraAutoTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraAutoTZ.Size = New System.Drawing.Size(81, 66)
		Me.fraAutoTZ.TabIndex = 43
		Me.fraAutoTZ.TabStop = False
		Me.fraAutoTZ.Text = "AutoTZ"
		'
		'optManual
		'
		Me.optManual.BackColor = System.Drawing.SystemColors.Control
		Me.optManual.Cursor = System.Windows.Forms.Cursors.Default
		Me.optManual.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optManual.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optManual.Location = New System.Drawing.Point(8, 41)
		Me.optManual.Name = "optManual"
		Me.optManual.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optManual.Size = New System.Drawing.Size(65, 17)
		Me.optManual.TabIndex = 26
		Me.optManual.TabStop = True
		Me.optManual.Text = "Manual"
		Me.optManual.UseVisualStyleBackColor = False
		'
		'optAuto
		'
		Me.optAuto.BackColor = System.Drawing.SystemColors.Control
		Me.optAuto.Checked = True
		Me.optAuto.Cursor = System.Windows.Forms.Cursors.Default
		Me.optAuto.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optAuto.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optAuto.Location = New System.Drawing.Point(8, 16)
		Me.optAuto.Name = "optAuto"
		Me.optAuto.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optAuto.Size = New System.Drawing.Size(65, 17)
		Me.optAuto.TabIndex = 25
		Me.optAuto.TabStop = True
		Me.optAuto.Text = "Auto"
		Me.optAuto.UseVisualStyleBackColor = False
		'
		'fraDST
		'
		Me.fraDST.BackColor = System.Drawing.SystemColors.Control
		Me.fraDST.Controls.Add(Me.optDST)
		Me.fraDST.Controls.Add(Me.optST)
		Me.fraDST.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDST.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraDST.Location = New System.Drawing.Point(129, 16)
		Me.fraDST.Name = "fraDST"
		Me.fraDST.Padding = New System.Windows.Forms.Padding(0)
		Me.fraDST.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraDST.Size = New System.Drawing.Size(81, 66)
		Me.fraDST.TabIndex = 42
		Me.fraDST.TabStop = False
		Me.fraDST.Text = "ST/DST"
		'
		'optDST
		'
		Me.optDST.BackColor = System.Drawing.SystemColors.Control
		Me.optDST.Cursor = System.Windows.Forms.Cursors.Default
		Me.optDST.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optDST.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optDST.Location = New System.Drawing.Point(8, 41)
		Me.optDST.Name = "optDST"
		Me.optDST.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optDST.Size = New System.Drawing.Size(65, 17)
		Me.optDST.TabIndex = 24
		Me.optDST.TabStop = True
		Me.optDST.Text = "DST"
		Me.optDST.UseVisualStyleBackColor = False
		'
		'optST
		'
		Me.optST.BackColor = System.Drawing.SystemColors.Control
		Me.optST.Checked = True
		Me.optST.Cursor = System.Windows.Forms.Cursors.Default
		Me.optST.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optST.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optST.Location = New System.Drawing.Point(8, 16)
		Me.optST.Name = "optST"
		Me.optST.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optST.Size = New System.Drawing.Size(65, 17)
		Me.optST.TabIndex = 23
		Me.optST.TabStop = True
		Me.optST.Text = "ST"
		Me.optST.UseVisualStyleBackColor = False
		'
		'fraAhead
		'
		Me.fraAhead.BackColor = System.Drawing.SystemColors.Control
		Me.fraAhead.Controls.Add(Me.optBehind)
		Me.fraAhead.Controls.Add(Me.optAhead)
		Me.fraAhead.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraAhead.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraAhead.Location = New System.Drawing.Point(8, 44)
		Me.fraAhead.Name = "fraAhead"
		Me.fraAhead.Padding = New System.Windows.Forms.Padding(0)
		Me.fraAhead.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraAhead.Size = New System.Drawing.Size(113, 66)
		Me.fraAhead.TabIndex = 41
		Me.fraAhead.TabStop = False
		Me.fraAhead.Text = "Direction"
		'
		'optBehind
		'
		Me.optBehind.BackColor = System.Drawing.SystemColors.Control
		Me.optBehind.Cursor = System.Windows.Forms.Cursors.Default
		Me.optBehind.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optBehind.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optBehind.Location = New System.Drawing.Point(8, 41)
		Me.optBehind.Name = "optBehind"
		Me.optBehind.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optBehind.Size = New System.Drawing.Size(97, 17)
		Me.optBehind.TabIndex = 22
		Me.optBehind.TabStop = True
		Me.optBehind.Text = "Behind UT"
		Me.optBehind.UseVisualStyleBackColor = False
		'
		'optAhead
		'
		Me.optAhead.BackColor = System.Drawing.SystemColors.Control
		Me.optAhead.Checked = True
		Me.optAhead.Cursor = System.Windows.Forms.Cursors.Default
		Me.optAhead.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optAhead.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optAhead.Location = New System.Drawing.Point(8, 16)
		Me.optAhead.Name = "optAhead"
		Me.optAhead.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optAhead.Size = New System.Drawing.Size(97, 17)
		Me.optAhead.TabIndex = 21
		Me.optAhead.TabStop = True
		Me.optAhead.Text = "Ahead of UT"
		Me.optAhead.UseVisualStyleBackColor = False
		'
		'txtTZM
		'
		Me.txtTZM.AcceptsReturn = True
		Me.txtTZM.BackColor = System.Drawing.SystemColors.Window
		Me.txtTZM.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTZM.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtTZM.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTZM.Location = New System.Drawing.Point(50, 16)
		Me.txtTZM.MaxLength = 0
		Me.txtTZM.Name = "txtTZM"
		Me.txtTZM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTZM.Size = New System.Drawing.Size(25, 20)
		Me.txtTZM.TabIndex = 20
		Me.txtTZM.Text = "0"
		'
		'txtTZH
		'
		Me.txtTZH.AcceptsReturn = True
		Me.txtTZH.BackColor = System.Drawing.SystemColors.Window
		Me.txtTZH.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTZH.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtTZH.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTZH.Location = New System.Drawing.Point(8, 16)
		Me.txtTZH.MaxLength = 0
		Me.txtTZH.Name = "txtTZH"
		Me.txtTZH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTZH.Size = New System.Drawing.Size(33, 20)
		Me.txtTZH.TabIndex = 19
		Me.txtTZH.Text = "2"
		'
		'txtTZ
		'
		Me.txtTZ.AcceptsReturn = True
		Me.txtTZ.BackColor = System.Drawing.SystemColors.Window
		Me.txtTZ.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTZ.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtTZ.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTZ.Location = New System.Drawing.Point(8, 16)
		Me.txtTZ.MaxLength = 0
		Me.txtTZ.Name = "txtTZ"
		Me.txtTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTZ.Size = New System.Drawing.Size(67, 20)
		Me.txtTZ.TabIndex = 28
		Me.txtTZ.Text = "2"
		'
		'lblTZM
		'
		Me.lblTZM.BackColor = System.Drawing.SystemColors.Control
		Me.lblTZM.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTZM.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTZM.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTZM.Location = New System.Drawing.Point(75, 17)
		Me.lblTZM.Name = "lblTZM"
		Me.lblTZM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTZM.Size = New System.Drawing.Size(9, 17)
		Me.lblTZM.TabIndex = 40
		Me.lblTZM.Text = "m"
		'
		'lblTZ2
		'
		Me.lblTZ2.BackColor = System.Drawing.SystemColors.Control
		Me.lblTZ2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTZ2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTZ2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTZ2.Location = New System.Drawing.Point(75, 17)
		Me.lblTZ2.Name = "lblTZ2"
		Me.lblTZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTZ2.Size = New System.Drawing.Size(9, 17)
		Me.lblTZ2.TabIndex = 32
		Me.lblTZ2.Text = "h"
		'
		'lblTZH
		'
		Me.lblTZH.BackColor = System.Drawing.SystemColors.Control
		Me.lblTZH.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTZH.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTZH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTZH.Location = New System.Drawing.Point(41, 17)
		Me.lblTZH.Name = "lblTZH"
		Me.lblTZH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTZH.Size = New System.Drawing.Size(9, 17)
		Me.lblTZH.TabIndex = 31
		Me.lblTZH.Text = "h"
		'
		'txtHeight
		'
		Me.txtHeight.AcceptsReturn = True
		Me.txtHeight.BackColor = System.Drawing.SystemColors.Window
		Me.txtHeight.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtHeight.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtHeight.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtHeight.Location = New System.Drawing.Point(137, 305)
		Me.txtHeight.MaxLength = 0
		Me.txtHeight.Name = "txtHeight"
		Me.txtHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtHeight.Size = New System.Drawing.Size(33, 20)
		Me.txtHeight.TabIndex = 18
		Me.txtHeight.Text = "740"
		'
		'fraLongitude
		'
		Me.fraLongitude.BackColor = System.Drawing.SystemColors.Control
		Me.fraLongitude.Controls.Add(Me.optWest)
		Me.fraLongitude.Controls.Add(Me.optEast)
		Me.fraLongitude.Controls.Add(Me.txtLongSec)
		Me.fraLongitude.Controls.Add(Me.txtLongMin)
		Me.fraLongitude.Controls.Add(Me.txtLongDeg)
		Me.fraLongitude.Controls.Add(Me.txtLong)
		Me.fraLongitude.Controls.Add(Me.lblLongDeg2)
		Me.fraLongitude.Controls.Add(Me.lblLongSec)
		Me.fraLongitude.Controls.Add(Me.lblLongMin)
		Me.fraLongitude.Controls.Add(Me.lblLongDeg)
		Me.fraLongitude.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraLongitude.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraLongitude.Location = New System.Drawing.Point(8, 251)
		Me.fraLongitude.Name = "fraLongitude"
		Me.fraLongitude.Padding = New System.Windows.Forms.Padding(0)
		Me.fraLongitude.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraLongitude.Size = New System.Drawing.Size(256, 46)
		Me.fraLongitude.TabIndex = 36
		Me.fraLongitude.TabStop = False
		Me.fraLongitude.Text = "Longitude"
		'
		'optWest
		'
		Me.optWest.BackColor = System.Drawing.SystemColors.Control
		Me.optWest.Cursor = System.Windows.Forms.Cursors.Default
		Me.optWest.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optWest.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optWest.Location = New System.Drawing.Point(191, 17)
		Me.optWest.Name = "optWest"
		Me.optWest.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optWest.Size = New System.Drawing.Size(57, 17)
		Me.optWest.TabIndex = 17
		Me.optWest.TabStop = True
		Me.optWest.Text = "West"
		Me.optWest.UseVisualStyleBackColor = False
		'
		'optEast
		'
		Me.optEast.BackColor = System.Drawing.SystemColors.Control
		Me.optEast.Checked = True
		Me.optEast.Cursor = System.Windows.Forms.Cursors.Default
		Me.optEast.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optEast.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optEast.Location = New System.Drawing.Point(126, 17)
		Me.optEast.Name = "optEast"
		Me.optEast.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optEast.Size = New System.Drawing.Size(57, 17)
		Me.optEast.TabIndex = 16
		Me.optEast.TabStop = True
		Me.optEast.Text = "East"
		Me.optEast.UseVisualStyleBackColor = False
		'
		'txtLongSec
		'
		Me.txtLongSec.AcceptsReturn = True
		Me.txtLongSec.BackColor = System.Drawing.SystemColors.Window
		Me.txtLongSec.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLongSec.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLongSec.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLongSec.Location = New System.Drawing.Point(76, 16)
		Me.txtLongSec.MaxLength = 0
		Me.txtLongSec.Name = "txtLongSec"
		Me.txtLongSec.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLongSec.Size = New System.Drawing.Size(33, 20)
		Me.txtLongSec.TabIndex = 15
		Me.txtLongSec.Text = "12"
		'
		'txtLongMin
		'
		Me.txtLongMin.AcceptsReturn = True
		Me.txtLongMin.BackColor = System.Drawing.SystemColors.Window
		Me.txtLongMin.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLongMin.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLongMin.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLongMin.Location = New System.Drawing.Point(42, 16)
		Me.txtLongMin.MaxLength = 0
		Me.txtLongMin.Name = "txtLongMin"
		Me.txtLongMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLongMin.Size = New System.Drawing.Size(25, 20)
		Me.txtLongMin.TabIndex = 14
		Me.txtLongMin.Text = "13"
		'
		'txtLongDeg
		'
		Me.txtLongDeg.AcceptsReturn = True
		Me.txtLongDeg.BackColor = System.Drawing.SystemColors.Window
		Me.txtLongDeg.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLongDeg.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLongDeg.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLongDeg.Location = New System.Drawing.Point(8, 16)
		Me.txtLongDeg.MaxLength = 0
		Me.txtLongDeg.Name = "txtLongDeg"
		Me.txtLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLongDeg.Size = New System.Drawing.Size(25, 20)
		Me.txtLongDeg.TabIndex = 13
		Me.txtLongDeg.Text = "35"
		'
		'txtLong
		'
		Me.txtLong.AcceptsReturn = True
		Me.txtLong.BackColor = System.Drawing.SystemColors.Window
		Me.txtLong.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLong.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLong.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLong.Location = New System.Drawing.Point(8, 16)
		Me.txtLong.MaxLength = 0
		Me.txtLong.Name = "txtLong"
		Me.txtLong.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLong.Size = New System.Drawing.Size(101, 20)
		Me.txtLong.TabIndex = 16
		Me.txtLong.Text = "35.22"
		'
		'lblLongDeg2
		'
		Me.lblLongDeg2.BackColor = System.Drawing.SystemColors.Control
		Me.lblLongDeg2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLongDeg2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLongDeg2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLongDeg2.Location = New System.Drawing.Point(109, 17)
		Me.lblLongDeg2.Name = "lblLongDeg2"
		Me.lblLongDeg2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLongDeg2.Size = New System.Drawing.Size(9, 17)
		Me.lblLongDeg2.TabIndex = 25
		Me.lblLongDeg2.Text = "°"
		'
		'lblLongSec
		'
		Me.lblLongSec.BackColor = System.Drawing.SystemColors.Control
		Me.lblLongSec.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLongSec.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLongSec.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLongSec.Location = New System.Drawing.Point(109, 17)
		Me.lblLongSec.Name = "lblLongSec"
		Me.lblLongSec.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLongSec.Size = New System.Drawing.Size(9, 17)
		Me.lblLongSec.TabIndex = 24
		Me.lblLongSec.Text = """"
		'
		'lblLongMin
		'
		Me.lblLongMin.BackColor = System.Drawing.SystemColors.Control
		Me.lblLongMin.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLongMin.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLongMin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLongMin.Location = New System.Drawing.Point(67, 17)
		Me.lblLongMin.Name = "lblLongMin"
		Me.lblLongMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLongMin.Size = New System.Drawing.Size(9, 17)
		Me.lblLongMin.TabIndex = 23
		Me.lblLongMin.Text = "'"
		'
		'lblLongDeg
		'
		Me.lblLongDeg.BackColor = System.Drawing.SystemColors.Control
		Me.lblLongDeg.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLongDeg.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLongDeg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLongDeg.Location = New System.Drawing.Point(33, 17)
		Me.lblLongDeg.Name = "lblLongDeg"
		Me.lblLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLongDeg.Size = New System.Drawing.Size(9, 17)
		Me.lblLongDeg.TabIndex = 22
		Me.lblLongDeg.Text = "°"
		'
		'fraLatitude
		'
		Me.fraLatitude.BackColor = System.Drawing.SystemColors.Control
		Me.fraLatitude.Controls.Add(Me.optSouth)
		Me.fraLatitude.Controls.Add(Me.optNorth)
		Me.fraLatitude.Controls.Add(Me.txtLatDeg)
		Me.fraLatitude.Controls.Add(Me.txtLatMin)
		Me.fraLatitude.Controls.Add(Me.txtLatSec)
		Me.fraLatitude.Controls.Add(Me.txtLat)
		Me.fraLatitude.Controls.Add(Me.lblLat2)
		Me.fraLatitude.Controls.Add(Me.lblLatDeg)
		Me.fraLatitude.Controls.Add(Me.lblLatMin)
		Me.fraLatitude.Controls.Add(Me.lblLatSec)
		Me.fraLatitude.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraLatitude.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraLatitude.Location = New System.Drawing.Point(8, 197)
		Me.fraLatitude.Name = "fraLatitude"
		Me.fraLatitude.Padding = New System.Windows.Forms.Padding(0)
		Me.fraLatitude.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraLatitude.Size = New System.Drawing.Size(256, 46)
		Me.fraLatitude.TabIndex = 35
		Me.fraLatitude.TabStop = False
		Me.fraLatitude.Text = "Latitude"
		'
		'optSouth
		'
		Me.optSouth.BackColor = System.Drawing.SystemColors.Control
		Me.optSouth.Cursor = System.Windows.Forms.Cursors.Default
		Me.optSouth.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optSouth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optSouth.Location = New System.Drawing.Point(191, 17)
		Me.optSouth.Name = "optSouth"
		Me.optSouth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optSouth.Size = New System.Drawing.Size(57, 17)
		Me.optSouth.TabIndex = 12
		Me.optSouth.TabStop = True
		Me.optSouth.Text = "South"
		Me.optSouth.UseVisualStyleBackColor = False
		'
		'optNorth
		'
		Me.optNorth.BackColor = System.Drawing.SystemColors.Control
		Me.optNorth.Checked = True
		Me.optNorth.Cursor = System.Windows.Forms.Cursors.Default
		Me.optNorth.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optNorth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optNorth.Location = New System.Drawing.Point(126, 17)
		Me.optNorth.Name = "optNorth"
		Me.optNorth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optNorth.Size = New System.Drawing.Size(57, 17)
		Me.optNorth.TabIndex = 11
		Me.optNorth.TabStop = True
		Me.optNorth.Text = "North"
		Me.optNorth.UseVisualStyleBackColor = False
		'
		'txtLatDeg
		'
		Me.txtLatDeg.AcceptsReturn = True
		Me.txtLatDeg.BackColor = System.Drawing.SystemColors.Window
		Me.txtLatDeg.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLatDeg.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLatDeg.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLatDeg.Location = New System.Drawing.Point(8, 16)
		Me.txtLatDeg.MaxLength = 0
		Me.txtLatDeg.Name = "txtLatDeg"
		Me.txtLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLatDeg.Size = New System.Drawing.Size(25, 20)
		Me.txtLatDeg.TabIndex = 8
		Me.txtLatDeg.Text = "31"
		'
		'txtLatMin
		'
		Me.txtLatMin.AcceptsReturn = True
		Me.txtLatMin.BackColor = System.Drawing.SystemColors.Window
		Me.txtLatMin.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLatMin.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLatMin.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLatMin.Location = New System.Drawing.Point(42, 16)
		Me.txtLatMin.MaxLength = 0
		Me.txtLatMin.Name = "txtLatMin"
		Me.txtLatMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLatMin.Size = New System.Drawing.Size(25, 20)
		Me.txtLatMin.TabIndex = 9
		Me.txtLatMin.Text = "46"
		'
		'txtLatSec
		'
		Me.txtLatSec.AcceptsReturn = True
		Me.txtLatSec.BackColor = System.Drawing.SystemColors.Window
		Me.txtLatSec.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLatSec.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLatSec.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLatSec.Location = New System.Drawing.Point(76, 16)
		Me.txtLatSec.MaxLength = 0
		Me.txtLatSec.Name = "txtLatSec"
		Me.txtLatSec.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLatSec.Size = New System.Drawing.Size(33, 20)
		Me.txtLatSec.TabIndex = 10
		Me.txtLatSec.Text = "48"
		'
		'txtLat
		'
		Me.txtLat.AcceptsReturn = True
		Me.txtLat.BackColor = System.Drawing.SystemColors.Window
		Me.txtLat.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLat.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLat.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLat.Location = New System.Drawing.Point(8, 16)
		Me.txtLat.MaxLength = 0
		Me.txtLat.Name = "txtLat"
		Me.txtLat.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLat.Size = New System.Drawing.Size(101, 20)
		Me.txtLat.TabIndex = 5
		Me.txtLat.Text = "31.78"
		'
		'lblLat2
		'
		Me.lblLat2.BackColor = System.Drawing.SystemColors.Control
		Me.lblLat2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLat2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLat2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLat2.Location = New System.Drawing.Point(109, 17)
		Me.lblLat2.Name = "lblLat2"
		Me.lblLat2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLat2.Size = New System.Drawing.Size(9, 17)
		Me.lblLat2.TabIndex = 14
		Me.lblLat2.Text = "°"
		'
		'lblLatDeg
		'
		Me.lblLatDeg.BackColor = System.Drawing.SystemColors.Control
		Me.lblLatDeg.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLatDeg.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLatDeg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLatDeg.Location = New System.Drawing.Point(33, 17)
		Me.lblLatDeg.Name = "lblLatDeg"
		Me.lblLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLatDeg.Size = New System.Drawing.Size(9, 17)
		Me.lblLatDeg.TabIndex = 13
		Me.lblLatDeg.Text = "°"
		'
		'lblLatMin
		'
		Me.lblLatMin.BackColor = System.Drawing.SystemColors.Control
		Me.lblLatMin.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLatMin.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLatMin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLatMin.Location = New System.Drawing.Point(67, 17)
		Me.lblLatMin.Name = "lblLatMin"
		Me.lblLatMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLatMin.Size = New System.Drawing.Size(9, 17)
		Me.lblLatMin.TabIndex = 12
		Me.lblLatMin.Text = "'"
		'
		'lblLatSec
		'
		Me.lblLatSec.BackColor = System.Drawing.SystemColors.Control
		Me.lblLatSec.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLatSec.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLatSec.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLatSec.Location = New System.Drawing.Point(109, 17)
		Me.lblLatSec.Name = "lblLatSec"
		Me.lblLatSec.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLatSec.Size = New System.Drawing.Size(9, 17)
		Me.lblLatSec.TabIndex = 11
		Me.lblLatSec.Text = """"
		'
		'optDeg
		'
		Me.optDeg.BackColor = System.Drawing.SystemColors.Control
		Me.optDeg.Cursor = System.Windows.Forms.Cursors.Default
		Me.optDeg.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optDeg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optDeg.Location = New System.Drawing.Point(89, 16)
		Me.optDeg.Name = "optDeg"
		Me.optDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optDeg.Size = New System.Drawing.Size(129, 17)
		Me.optDeg.TabIndex = 7
		Me.optDeg.TabStop = True
		Me.optDeg.Text = "Degs/Hours only"
		Me.optDeg.UseVisualStyleBackColor = False
		'
		'optDMS
		'
		Me.optDMS.BackColor = System.Drawing.SystemColors.Control
		Me.optDMS.Checked = True
		Me.optDMS.Cursor = System.Windows.Forms.Cursors.Default
		Me.optDMS.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optDMS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optDMS.Location = New System.Drawing.Point(8, 16)
		Me.optDMS.Name = "optDMS"
		Me.optDMS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optDMS.Size = New System.Drawing.Size(73, 17)
		Me.optDMS.TabIndex = 6
		Me.optDMS.TabStop = True
		Me.optDMS.Text = "° ' ""/hms"
		Me.optDMS.UseVisualStyleBackColor = False
		'
		'cboNeighborhood
		'
		Me.cboNeighborhood.BackColor = System.Drawing.SystemColors.Window
		Me.cboNeighborhood.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboNeighborhood.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboNeighborhood.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboNeighborhood.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboNeighborhood.Location = New System.Drawing.Point(89, 117)
		Me.cboNeighborhood.Name = "cboNeighborhood"
		Me.cboNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboNeighborhood.Size = New System.Drawing.Size(145, 22)
		Me.cboNeighborhood.TabIndex = 5
		Me.cboNeighborhood.Text = "Center"
		'
		'lblCountry
		'
		Me.lblCountry.BackColor = System.Drawing.SystemColors.Control
		Me.lblCountry.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCountry.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCountry.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCountry.Location = New System.Drawing.Point(8, 59)
		Me.lblCountry.Name = "lblCountry"
		Me.lblCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCountry.Size = New System.Drawing.Size(73, 17)
		Me.lblCountry.TabIndex = 31
		Me.lblCountry.Text = "Country"
		'
		'lblCity
		'
		Me.lblCity.BackColor = System.Drawing.SystemColors.Control
		Me.lblCity.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCity.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCity.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCity.Location = New System.Drawing.Point(8, 89)
		Me.lblCity.Name = "lblCity"
		Me.lblCity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCity.Size = New System.Drawing.Size(73, 17)
		Me.lblCity.TabIndex = 32
		Me.lblCity.Text = "Town/City"
		'
		'lblHeightM
		'
		Me.lblHeightM.BackColor = System.Drawing.SystemColors.Control
		Me.lblHeightM.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHeightM.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblHeightM.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHeightM.Location = New System.Drawing.Point(178, 306)
		Me.lblHeightM.Name = "lblHeightM"
		Me.lblHeightM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHeightM.Size = New System.Drawing.Size(17, 17)
		Me.lblHeightM.TabIndex = 38
		Me.lblHeightM.Text = "m"
		'
		'lblHeight
		'
		Me.lblHeight.BackColor = System.Drawing.SystemColors.Control
		Me.lblHeight.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHeight.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblHeight.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHeight.Location = New System.Drawing.Point(8, 306)
		Me.lblHeight.Name = "lblHeight"
		Me.lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHeight.Size = New System.Drawing.Size(121, 17)
		Me.lblHeight.TabIndex = 37
		Me.lblHeight.Text = "Height above sea level"
		'
		'lblNeighborhood
		'
		Me.lblNeighborhood.BackColor = System.Drawing.SystemColors.Control
		Me.lblNeighborhood.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblNeighborhood.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNeighborhood.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblNeighborhood.Location = New System.Drawing.Point(8, 119)
		Me.lblNeighborhood.Name = "lblNeighborhood"
		Me.lblNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblNeighborhood.Size = New System.Drawing.Size(73, 17)
		Me.lblNeighborhood.TabIndex = 33
		Me.lblNeighborhood.Text = "Neighborhood"
		'
		'cmdDefault
		'
		Me.cmdDefault.Location = New System.Drawing.Point(77, 497)
		Me.cmdDefault.Name = "cmdDefault"
		Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
		Me.cmdDefault.TabIndex = 29
		Me.cmdDefault.Text = "Default"
		Me.cmdDefault.UseVisualStyleBackColor = True
		'
		'Decimalmode
		'
		Me.Decimalmode.Controls.Add(Me.optDMS)
		Me.Decimalmode.Controls.Add(Me.optDeg)
		Me.Decimalmode.Location = New System.Drawing.Point(8, 148)
		Me.Decimalmode.Name = "Decimalmode"
		Me.Decimalmode.Size = New System.Drawing.Size(256, 41)
		Me.Decimalmode.TabIndex = 34
		Me.Decimalmode.TabStop = False
		Me.Decimalmode.Text = "Decimal mode"
		'
		'Entrymode
		'
		Me.Entrymode.Controls.Add(Me.optName)
		Me.Entrymode.Controls.Add(Me.optlatlong)
		Me.Entrymode.Location = New System.Drawing.Point(8, 8)
		Me.Entrymode.Name = "Entrymode"
		Me.Entrymode.Size = New System.Drawing.Size(256, 41)
		Me.Entrymode.TabIndex = 30
		Me.Entrymode.TabStop = False
		Me.Entrymode.Text = "Entry mode"
		'
		'optName
		'
		Me.optName.BackColor = System.Drawing.SystemColors.Control
		Me.optName.Checked = True
		Me.optName.Cursor = System.Windows.Forms.Cursors.Default
		Me.optName.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optName.Location = New System.Drawing.Point(8, 16)
		Me.optName.Name = "optName"
		Me.optName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optName.Size = New System.Drawing.Size(73, 17)
		Me.optName.TabIndex = 1
		Me.optName.TabStop = True
		Me.optName.Text = "By name"
		Me.optName.UseVisualStyleBackColor = False
		'
		'optlatlong
		'
		Me.optlatlong.BackColor = System.Drawing.SystemColors.Control
		Me.optlatlong.Cursor = System.Windows.Forms.Cursors.Default
		Me.optlatlong.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optlatlong.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optlatlong.Location = New System.Drawing.Point(89, 16)
		Me.optlatlong.Name = "optlatlong"
		Me.optlatlong.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optlatlong.Size = New System.Drawing.Size(129, 17)
		Me.optlatlong.TabIndex = 2
		Me.optlatlong.TabStop = True
		Me.optlatlong.Text = "By lat/long"
		Me.optlatlong.UseVisualStyleBackColor = False
		'
		'frmLocation
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(272, 525)
		Me.Controls.Add(Me.Entrymode)
		Me.Controls.Add(Me.Decimalmode)
		Me.Controls.Add(Me.cmdDefault)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cboCountry)
		Me.Controls.Add(Me.cboCity)
		Me.Controls.Add(Me.fraTZ)
		Me.Controls.Add(Me.txtHeight)
		Me.Controls.Add(Me.fraLongitude)
		Me.Controls.Add(Me.fraLatitude)
		Me.Controls.Add(Me.cboNeighborhood)
		Me.Controls.Add(Me.lblCountry)
		Me.Controls.Add(Me.lblCity)
		Me.Controls.Add(Me.lblHeightM)
		Me.Controls.Add(Me.lblHeight)
		Me.Controls.Add(Me.lblNeighborhood)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "frmLocation"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "Location"
		Me.fraTZ.ResumeLayout(False)
		Me.fraTZ.PerformLayout()
		Me.fraAutoTZ.ResumeLayout(False)
		Me.fraDST.ResumeLayout(False)
		Me.fraAhead.ResumeLayout(False)
		Me.fraLongitude.ResumeLayout(False)
		Me.fraLongitude.PerformLayout()
		Me.fraLatitude.ResumeLayout(False)
		Me.fraLatitude.PerformLayout()
		Me.Decimalmode.ResumeLayout(False)
		Me.Entrymode.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class

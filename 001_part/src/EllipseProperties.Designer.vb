<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EllipseProperties
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			UserControl_Terminate()
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents UDElevation As UpDownControl
	Friend WithEvents UDHeight As UpDownControl
	Friend WithEvents lblHeight As System.Windows.Forms.Label
	Friend WithEvents lblElevation As System.Windows.Forms.Label
	Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
	Friend WithEvents txtKey As System.Windows.Forms.TextBox
	Friend WithEvents cmdFill As System.Windows.Forms.Button
	Friend WithEvents PaletteButton1 As PaletteButton
	Friend WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
	Friend WithEvents UDWidth As UpDownControl
	Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
	Friend WithEvents lblKey As System.Windows.Forms.Label
	Friend WithEvents lblColor As System.Windows.Forms.Label
	Friend WithEvents lblWidth As System.Windows.Forms.Label
	Friend WithEvents lblLineStyle As System.Windows.Forms.Label
	Friend WithEvents lblLayer As System.Windows.Forms.Label
	Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
	Friend WithEvents txtAngle As System.Windows.Forms.TextBox
	Friend WithEvents lblAngle As System.Windows.Forms.Label
	Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
	Friend WithEvents txtb As System.Windows.Forms.TextBox
	Friend WithEvents txta As System.Windows.Forms.TextBox
	Friend WithEvents lblY2 As System.Windows.Forms.Label
	Friend WithEvents lblX2 As System.Windows.Forms.Label
	Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
	Friend WithEvents txtZc As System.Windows.Forms.TextBox
	Friend WithEvents cmdPickPoint As System.Windows.Forms.Button
	Friend WithEvents txtXc As System.Windows.Forms.TextBox
	Friend WithEvents txtYc As System.Windows.Forms.TextBox
	Friend WithEvents lblZ1 As System.Windows.Forms.Label
	Friend WithEvents lblX1 As System.Windows.Forms.Label
	Friend WithEvents lblY1 As System.Windows.Forms.Label
	Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Frame5 = New System.Windows.Forms.GroupBox
		Me.lblHeight = New System.Windows.Forms.Label
		Me.lblElevation = New System.Windows.Forms.Label
		Me.Frame4 = New System.Windows.Forms.GroupBox
		Me.txtKey = New System.Windows.Forms.TextBox
		Me.cmdFill = New System.Windows.Forms.Button
		Me.LineStylesCombo = New System.Windows.Forms.ComboBox
		Me.LayersCombo = New System.Windows.Forms.ComboBox
		Me.lblKey = New System.Windows.Forms.Label
		Me.lblColor = New System.Windows.Forms.Label
		Me.lblWidth = New System.Windows.Forms.Label
		Me.lblLineStyle = New System.Windows.Forms.Label
		Me.lblLayer = New System.Windows.Forms.Label
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.txtAngle = New System.Windows.Forms.TextBox
		Me.lblAngle = New System.Windows.Forms.Label
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.txtb = New System.Windows.Forms.TextBox
		Me.txta = New System.Windows.Forms.TextBox
		Me.lblY2 = New System.Windows.Forms.Label
		Me.lblX2 = New System.Windows.Forms.Label
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.txtZc = New System.Windows.Forms.TextBox
		Me.cmdPickPoint = New System.Windows.Forms.Button
		Me.txtXc = New System.Windows.Forms.TextBox
		Me.txtYc = New System.Windows.Forms.TextBox
		Me.lblZ1 = New System.Windows.Forms.Label
		Me.lblX1 = New System.Windows.Forms.Label
		Me.lblY1 = New System.Windows.Forms.Label
		Me.UDElevation = New UpDownControl
		Me.UDHeight = New UpDownControl
		Me.PaletteButton1 = New PaletteButton
		Me.UDWidth = New UpDownControl
		Me.Frame5.SuspendLayout()
		Me.Frame4.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame5
		'
		Me.Frame5.BackColor = System.Drawing.SystemColors.Control
		Me.Frame5.Controls.Add(Me.UDElevation)
		Me.Frame5.Controls.Add(Me.UDHeight)
		Me.Frame5.Controls.Add(Me.lblHeight)
		Me.Frame5.Controls.Add(Me.lblElevation)
		Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame5.Location = New System.Drawing.Point(8, 512)
		Me.Frame5.Name = "Frame5"
		Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame5.Size = New System.Drawing.Size(161, 81)
		Me.Frame5.TabIndex = 23
		Me.Frame5.TabStop = False
		Me.Frame5.Text = "3D"
		'
		'lblHeight
		'
		Me.lblHeight.BackColor = System.Drawing.SystemColors.Control
		Me.lblHeight.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHeight.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHeight.Location = New System.Drawing.Point(8, 48)
		Me.lblHeight.Name = "lblHeight"
		Me.lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHeight.Size = New System.Drawing.Size(70, 17)
		Me.lblHeight.TabIndex = 25
		Me.lblHeight.Tag = "HEIGHT"
		Me.lblHeight.Text = "Height:"
		Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblElevation
		'
		Me.lblElevation.BackColor = System.Drawing.SystemColors.Control
		Me.lblElevation.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblElevation.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblElevation.Location = New System.Drawing.Point(8, 24)
		Me.lblElevation.Name = "lblElevation"
		Me.lblElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblElevation.Size = New System.Drawing.Size(70, 17)
		Me.lblElevation.TabIndex = 24
		Me.lblElevation.Tag = "ELEVATION"
		Me.lblElevation.Text = "Elevation:"
		Me.lblElevation.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame4
		'
		Me.Frame4.BackColor = System.Drawing.SystemColors.Control
		Me.Frame4.Controls.Add(Me.txtKey)
		Me.Frame4.Controls.Add(Me.cmdFill)
		Me.Frame4.Controls.Add(Me.PaletteButton1)
		Me.Frame4.Controls.Add(Me.LineStylesCombo)
		Me.Frame4.Controls.Add(Me.UDWidth)
		Me.Frame4.Controls.Add(Me.LayersCombo)
		Me.Frame4.Controls.Add(Me.lblKey)
		Me.Frame4.Controls.Add(Me.lblColor)
		Me.Frame4.Controls.Add(Me.lblWidth)
		Me.Frame4.Controls.Add(Me.lblLineStyle)
		Me.Frame4.Controls.Add(Me.lblLayer)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(8, 292)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(161, 217)
		Me.Frame4.TabIndex = 12
		Me.Frame4.TabStop = False
		Me.Frame4.Tag = "OTHER_PROPS"
		Me.Frame4.Text = "Other properties"
		'
		'txtKey
		'
		Me.txtKey.AcceptsReturn = True
		Me.txtKey.BackColor = System.Drawing.SystemColors.Window
		Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtKey.Location = New System.Drawing.Point(56, 192)
		Me.txtKey.MaxLength = 0
		Me.txtKey.Name = "txtKey"
		Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtKey.Size = New System.Drawing.Size(97, 20)
		Me.txtKey.TabIndex = 31
		'
		'cmdFill
		'
		Me.cmdFill.BackColor = System.Drawing.SystemColors.Control
		Me.cmdFill.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdFill.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdFill.Location = New System.Drawing.Point(32, 75)
		Me.cmdFill.Name = "cmdFill"
		Me.cmdFill.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdFill.Size = New System.Drawing.Size(97, 24)
		Me.cmdFill.TabIndex = 28
		Me.cmdFill.Tag = "FILL"
		Me.cmdFill.Text = "Fill"
		Me.cmdFill.UseVisualStyleBackColor = False
		'
		'LineStylesCombo
		'
		Me.LineStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.LineStylesCombo.Location = New System.Drawing.Point(8, 120)
		Me.LineStylesCombo.Name = "LineStylesCombo"
		Me.LineStylesCombo.Size = New System.Drawing.Size(145, 21)
		Me.LineStylesCombo.TabIndex = 14
		'
		'LayersCombo
		'
		Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.LayersCombo.Location = New System.Drawing.Point(8, 160)
		Me.LayersCombo.Name = "LayersCombo"
		Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
		Me.LayersCombo.TabIndex = 16
		'
		'lblKey
		'
		Me.lblKey.BackColor = System.Drawing.SystemColors.Control
		Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblKey.Location = New System.Drawing.Point(8, 192)
		Me.lblKey.Name = "lblKey"
		Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblKey.Size = New System.Drawing.Size(36, 17)
		Me.lblKey.TabIndex = 32
		Me.lblKey.Tag = "KEY"
		Me.lblKey.Text = "Key:"
		Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblColor
		'
		Me.lblColor.BackColor = System.Drawing.SystemColors.Control
		Me.lblColor.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblColor.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblColor.Location = New System.Drawing.Point(8, 24)
		Me.lblColor.Name = "lblColor"
		Me.lblColor.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblColor.Size = New System.Drawing.Size(45, 17)
		Me.lblColor.TabIndex = 20
		Me.lblColor.Tag = "COLOR"
		Me.lblColor.Text = "Color:"
		Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblWidth
		'
		Me.lblWidth.BackColor = System.Drawing.SystemColors.Control
		Me.lblWidth.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblWidth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblWidth.Location = New System.Drawing.Point(8, 48)
		Me.lblWidth.Name = "lblWidth"
		Me.lblWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblWidth.Size = New System.Drawing.Size(48, 17)
		Me.lblWidth.TabIndex = 19
		Me.lblWidth.Tag = "WIDTH"
		Me.lblWidth.Text = "Width:"
		Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblLineStyle
		'
		Me.lblLineStyle.BackColor = System.Drawing.SystemColors.Control
		Me.lblLineStyle.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLineStyle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLineStyle.Location = New System.Drawing.Point(8, 104)
		Me.lblLineStyle.Name = "lblLineStyle"
		Me.lblLineStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLineStyle.Size = New System.Drawing.Size(72, 17)
		Me.lblLineStyle.TabIndex = 18
		Me.lblLineStyle.Tag = "LINE_STYLE"
		Me.lblLineStyle.Text = "Line style:"
		'
		'lblLayer
		'
		Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
		Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLayer.Location = New System.Drawing.Point(8, 144)
		Me.lblLayer.Name = "lblLayer"
		Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLayer.Size = New System.Drawing.Size(48, 17)
		Me.lblLayer.TabIndex = 17
		Me.lblLayer.Tag = "LAYER"
		Me.lblLayer.Text = "Layer:"
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.txtAngle)
		Me.Frame3.Controls.Add(Me.lblAngle)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(8, 231)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(161, 57)
		Me.Frame3.TabIndex = 10
		Me.Frame3.TabStop = False
		Me.Frame3.Tag = "ROTATION"
		Me.Frame3.Text = "Rotation"
		'
		'txtAngle
		'
		Me.txtAngle.AcceptsReturn = True
		Me.txtAngle.BackColor = System.Drawing.SystemColors.Window
		Me.txtAngle.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtAngle.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtAngle.Location = New System.Drawing.Point(56, 24)
		Me.txtAngle.MaxLength = 0
		Me.txtAngle.Name = "txtAngle"
		Me.txtAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtAngle.Size = New System.Drawing.Size(73, 20)
		Me.txtAngle.TabIndex = 21
		'
		'lblAngle
		'
		Me.lblAngle.BackColor = System.Drawing.SystemColors.Control
		Me.lblAngle.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAngle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAngle.Location = New System.Drawing.Point(3, 24)
		Me.lblAngle.Name = "lblAngle"
		Me.lblAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAngle.Size = New System.Drawing.Size(48, 17)
		Me.lblAngle.TabIndex = 11
		Me.lblAngle.Tag = "ANGLE"
		Me.lblAngle.Text = "Angle:"
		Me.lblAngle.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.txtb)
		Me.Frame2.Controls.Add(Me.txta)
		Me.Frame2.Controls.Add(Me.lblY2)
		Me.Frame2.Controls.Add(Me.lblX2)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(8, 146)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(161, 81)
		Me.Frame2.TabIndex = 5
		Me.Frame2.TabStop = False
		Me.Frame2.Tag = "RADIUS"
		Me.Frame2.Text = "Radius"
		'
		'txtb
		'
		Me.txtb.AcceptsReturn = True
		Me.txtb.BackColor = System.Drawing.SystemColors.Window
		Me.txtb.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtb.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtb.Location = New System.Drawing.Point(32, 48)
		Me.txtb.MaxLength = 0
		Me.txtb.Name = "txtb"
		Me.txtb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtb.Size = New System.Drawing.Size(97, 20)
		Me.txtb.TabIndex = 7
		'
		'txta
		'
		Me.txta.AcceptsReturn = True
		Me.txta.BackColor = System.Drawing.SystemColors.Window
		Me.txta.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txta.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txta.Location = New System.Drawing.Point(32, 24)
		Me.txta.MaxLength = 0
		Me.txta.Name = "txta"
		Me.txta.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txta.Size = New System.Drawing.Size(97, 20)
		Me.txta.TabIndex = 6
		'
		'lblY2
		'
		Me.lblY2.BackColor = System.Drawing.SystemColors.Control
		Me.lblY2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblY2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblY2.Location = New System.Drawing.Point(8, 48)
		Me.lblY2.Name = "lblY2"
		Me.lblY2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblY2.Size = New System.Drawing.Size(20, 17)
		Me.lblY2.TabIndex = 9
		Me.lblY2.Text = "b:"
		Me.lblY2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblX2
		'
		Me.lblX2.BackColor = System.Drawing.SystemColors.Control
		Me.lblX2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX2.Location = New System.Drawing.Point(8, 24)
		Me.lblX2.Name = "lblX2"
		Me.lblX2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX2.Size = New System.Drawing.Size(20, 17)
		Me.lblX2.TabIndex = 8
		Me.lblX2.Text = "a:"
		Me.lblX2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.txtZc)
		Me.Frame1.Controls.Add(Me.cmdPickPoint)
		Me.Frame1.Controls.Add(Me.txtXc)
		Me.Frame1.Controls.Add(Me.txtYc)
		Me.Frame1.Controls.Add(Me.lblZ1)
		Me.Frame1.Controls.Add(Me.lblX1)
		Me.Frame1.Controls.Add(Me.lblY1)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(8, 8)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(161, 132)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Tag = "CENTER_POINT"
		Me.Frame1.Text = "Center point"
		'
		'txtZc
		'
		Me.txtZc.AcceptsReturn = True
		Me.txtZc.BackColor = System.Drawing.SystemColors.Window
		Me.txtZc.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtZc.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtZc.Location = New System.Drawing.Point(32, 72)
		Me.txtZc.MaxLength = 0
		Me.txtZc.Name = "txtZc"
		Me.txtZc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtZc.Size = New System.Drawing.Size(97, 20)
		Me.txtZc.TabIndex = 29
		'
		'cmdPickPoint
		'
		Me.cmdPickPoint.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPickPoint.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPickPoint.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPickPoint.Location = New System.Drawing.Point(32, 98)
		Me.cmdPickPoint.Name = "cmdPickPoint"
		Me.cmdPickPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPickPoint.Size = New System.Drawing.Size(97, 24)
		Me.cmdPickPoint.TabIndex = 22
		Me.cmdPickPoint.Tag = "PICK_POINT"
		Me.cmdPickPoint.Text = "Pick point"
		Me.cmdPickPoint.UseVisualStyleBackColor = False
		'
		'txtXc
		'
		Me.txtXc.AcceptsReturn = True
		Me.txtXc.BackColor = System.Drawing.SystemColors.Window
		Me.txtXc.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtXc.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtXc.Location = New System.Drawing.Point(32, 24)
		Me.txtXc.MaxLength = 0
		Me.txtXc.Name = "txtXc"
		Me.txtXc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtXc.Size = New System.Drawing.Size(97, 20)
		Me.txtXc.TabIndex = 2
		'
		'txtYc
		'
		Me.txtYc.AcceptsReturn = True
		Me.txtYc.BackColor = System.Drawing.SystemColors.Window
		Me.txtYc.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtYc.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtYc.Location = New System.Drawing.Point(32, 48)
		Me.txtYc.MaxLength = 0
		Me.txtYc.Name = "txtYc"
		Me.txtYc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtYc.Size = New System.Drawing.Size(97, 20)
		Me.txtYc.TabIndex = 1
		'
		'lblZ1
		'
		Me.lblZ1.BackColor = System.Drawing.SystemColors.Control
		Me.lblZ1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblZ1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblZ1.Location = New System.Drawing.Point(8, 72)
		Me.lblZ1.Name = "lblZ1"
		Me.lblZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblZ1.Size = New System.Drawing.Size(21, 17)
		Me.lblZ1.TabIndex = 30
		Me.lblZ1.Text = "Z:"
		Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblX1
		'
		Me.lblX1.BackColor = System.Drawing.SystemColors.Control
		Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX1.Location = New System.Drawing.Point(8, 24)
		Me.lblX1.Name = "lblX1"
		Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX1.Size = New System.Drawing.Size(21, 17)
		Me.lblX1.TabIndex = 4
		Me.lblX1.Text = "X:"
		Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblY1
		'
		Me.lblY1.BackColor = System.Drawing.SystemColors.Control
		Me.lblY1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblY1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblY1.Location = New System.Drawing.Point(8, 48)
		Me.lblY1.Name = "lblY1"
		Me.lblY1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblY1.Size = New System.Drawing.Size(21, 17)
		Me.lblY1.TabIndex = 3
		Me.lblY1.Text = "Y:"
		Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'UDElevation
		'
		Me.UDElevation.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.UDElevation.DecimalStep = False
		Me.UDElevation.Location = New System.Drawing.Point(80, 24)
		Me.UDElevation.MaxValue = 1000
		Me.UDElevation.MinValue = 0
		Me.UDElevation.Name = "UDElevation"
		Me.UDElevation.Repeat = False
		Me.UDElevation.Size = New System.Drawing.Size(57, 25)
		Me.UDElevation.TabIndex = 26
		Me.UDElevation.Tag = Nothing
		Me.UDElevation.Value = 1.0!
		'
		'UDHeight
		'
		Me.UDHeight.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.UDHeight.DecimalStep = False
		Me.UDHeight.Location = New System.Drawing.Point(80, 48)
		Me.UDHeight.MaxValue = 1000
		Me.UDHeight.MinValue = 0
		Me.UDHeight.Name = "UDHeight"
		Me.UDHeight.Repeat = False
		Me.UDHeight.Size = New System.Drawing.Size(57, 25)
		Me.UDHeight.TabIndex = 27
		Me.UDHeight.Tag = Nothing
		Me.UDHeight.Value = 1.0!
		'
		'PaletteButton1
		'
		Me.PaletteButton1.Location = New System.Drawing.Point(56, 24)
		Me.PaletteButton1.Name = "PaletteButton1"
		Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
		Me.PaletteButton1.TabIndex = 13
		Me.PaletteButton1.Visible_Renamed = True
		'
		'UDWidth
		'
		Me.UDWidth.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.UDWidth.DecimalStep = False
		Me.UDWidth.Location = New System.Drawing.Point(56, 48)
		Me.UDWidth.MaxValue = 1000
		Me.UDWidth.MinValue = 0
		Me.UDWidth.Name = "UDWidth"
		Me.UDWidth.Repeat = False
		Me.UDWidth.Size = New System.Drawing.Size(57, 25)
		Me.UDWidth.TabIndex = 15
		Me.UDWidth.Tag = Nothing
		Me.UDWidth.Value = 1.0!
		'
		'EllipseProperties
		'
		Me.Controls.Add(Me.Frame5)
		Me.Controls.Add(Me.Frame4)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Name = "EllipseProperties"
		Me.Size = New System.Drawing.Size(182, 598)
		Me.Frame5.ResumeLayout(False)
		Me.Frame4.ResumeLayout(False)
		Me.Frame4.PerformLayout()
		Me.Frame3.ResumeLayout(False)
		Me.Frame3.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.Frame2.PerformLayout()
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class

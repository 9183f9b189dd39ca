<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class LineProperties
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
	Friend WithEvents lblElevation As System.Windows.Forms.Label
	Friend WithEvents lblHeight As System.Windows.Forms.Label
	Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
	Friend WithEvents txtKey As System.Windows.Forms.TextBox
	Friend WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
	Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
	Friend WithEvents PaletteButton1 As PaletteButton
	Friend WithEvents UDWidth As UpDownControl
	Friend WithEvents lblKey As System.Windows.Forms.Label
	Friend WithEvents lblLayer As System.Windows.Forms.Label
	Friend WithEvents lblLineStyle As System.Windows.Forms.Label
	Friend WithEvents lblWidth As System.Windows.Forms.Label
	Friend WithEvents lblColor As System.Windows.Forms.Label
	Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
	Friend WithEvents txtZ2 As System.Windows.Forms.TextBox
	Friend WithEvents cmdPickPoint2 As System.Windows.Forms.Button
	Friend WithEvents txtX2 As System.Windows.Forms.TextBox
	Friend WithEvents txtY2 As System.Windows.Forms.TextBox
	Friend WithEvents lblZ2 As System.Windows.Forms.Label
	Friend WithEvents lblX2 As System.Windows.Forms.Label
	Friend WithEvents lblY2 As System.Windows.Forms.Label
	Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
	Friend WithEvents txtZ1 As System.Windows.Forms.TextBox
	Friend WithEvents cmdPickPoint1 As System.Windows.Forms.Button
	Friend WithEvents txtY1 As System.Windows.Forms.TextBox
	Friend WithEvents txtX1 As System.Windows.Forms.TextBox
	Friend WithEvents lblZ1 As System.Windows.Forms.Label
	Friend WithEvents lblY1 As System.Windows.Forms.Label
	Friend WithEvents lblX1 As System.Windows.Forms.Label
	Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblElevation = New System.Windows.Forms.Label
        Me.lblHeight = New System.Windows.Forms.Label
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.PaletteButton1 = New PaletteButton
        Me.UDWidth = New UpDownControl
        Me.lblKey = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.lblLineStyle = New System.Windows.Forms.Label
        Me.lblWidth = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.txtZ2 = New System.Windows.Forms.TextBox
        Me.cmdPickPoint2 = New System.Windows.Forms.Button
        Me.txtX2 = New System.Windows.Forms.TextBox
        Me.txtY2 = New System.Windows.Forms.TextBox
        Me.lblZ2 = New System.Windows.Forms.Label
        Me.lblX2 = New System.Windows.Forms.Label
        Me.lblY2 = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtZ1 = New System.Windows.Forms.TextBox
        Me.cmdPickPoint1 = New System.Windows.Forms.Button
        Me.txtY1 = New System.Windows.Forms.TextBox
        Me.txtX1 = New System.Windows.Forms.TextBox
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.Frame5.SuspendLayout()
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
        Me.Frame5.Controls.Add(Me.lblElevation)
        Me.Frame5.Controls.Add(Me.lblHeight)
        Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame5.Location = New System.Drawing.Point(8, 464)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(161, 81)
        Me.Frame5.TabIndex = 21
        Me.Frame5.TabStop = False
        Me.Frame5.Text = "3D"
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
        Me.UDElevation.TabIndex = 22
        Me.UDElevation.Tag = Nothing
        Me.UDElevation.Value = 1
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
        Me.UDHeight.TabIndex = 23
        Me.UDHeight.Tag = Nothing
        Me.UDHeight.Value = 1
        '
        'lblElevation
        '
        Me.lblElevation.BackColor = System.Drawing.SystemColors.Control
        Me.lblElevation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblElevation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElevation.Location = New System.Drawing.Point(8, 24)
        Me.lblElevation.Name = "lblElevation"
        Me.lblElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblElevation.Size = New System.Drawing.Size(65, 17)
        Me.lblElevation.TabIndex = 25
        Me.lblElevation.Tag = "ELEVATION"
        Me.lblElevation.Text = "Elevation:"
        Me.lblElevation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblHeight
        '
        Me.lblHeight.BackColor = System.Drawing.SystemColors.Control
        Me.lblHeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHeight.Location = New System.Drawing.Point(8, 48)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHeight.Size = New System.Drawing.Size(65, 17)
        Me.lblHeight.TabIndex = 24
        Me.lblHeight.Tag = "HEIGHT"
        Me.lblHeight.Text = "Height:"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtKey)
        Me.Frame3.Controls.Add(Me.LineStylesCombo)
        Me.Frame3.Controls.Add(Me.LayersCombo)
        Me.Frame3.Controls.Add(Me.PaletteButton1)
        Me.Frame3.Controls.Add(Me.UDWidth)
        Me.Frame3.Controls.Add(Me.lblKey)
        Me.Frame3.Controls.Add(Me.lblLayer)
        Me.Frame3.Controls.Add(Me.lblLineStyle)
        Me.Frame3.Controls.Add(Me.lblWidth)
        Me.Frame3.Controls.Add(Me.lblColor)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(8, 264)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(161, 193)
        Me.Frame3.TabIndex = 10
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "OTHER_PROPS"
        Me.Frame3.Text = "Other properties"
        '
        'txtKey
        '
        Me.txtKey.AcceptsReturn = True
        Me.txtKey.BackColor = System.Drawing.SystemColors.Window
        Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKey.Location = New System.Drawing.Point(56, 168)
        Me.txtKey.MaxLength = 0
        Me.txtKey.Name = "txtKey"
        Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtKey.Size = New System.Drawing.Size(97, 20)
        Me.txtKey.TabIndex = 30
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LineStylesCombo.Location = New System.Drawing.Point(8, 96)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(145, 21)
        Me.LineStylesCombo.TabIndex = 12
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 136)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
        Me.LayersCombo.TabIndex = 16
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(80, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 17
        Me.PaletteButton1.Visible_Renamed = True
        '
        'UDWidth
        '
        Me.UDWidth.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDWidth.DecimalStep = False
        Me.UDWidth.Location = New System.Drawing.Point(80, 48)
        Me.UDWidth.MaxValue = 1000
        Me.UDWidth.MinValue = 0
        Me.UDWidth.Name = "UDWidth"
        Me.UDWidth.Repeat = False
        Me.UDWidth.Size = New System.Drawing.Size(57, 25)
        Me.UDWidth.TabIndex = 18
        Me.UDWidth.Tag = Nothing
        Me.UDWidth.Value = 1
        '
        'lblKey
        '
        Me.lblKey.BackColor = System.Drawing.SystemColors.Control
        Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKey.Location = New System.Drawing.Point(8, 168)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKey.Size = New System.Drawing.Size(41, 17)
        Me.lblKey.TabIndex = 31
        Me.lblKey.Tag = "KEY"
        Me.lblKey.Text = "Key:"
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLayer
        '
        Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLayer.Location = New System.Drawing.Point(8, 120)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLayer.Size = New System.Drawing.Size(129, 17)
        Me.lblLayer.TabIndex = 15
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'lblLineStyle
        '
        Me.lblLineStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblLineStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLineStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLineStyle.Location = New System.Drawing.Point(8, 80)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLineStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblLineStyle.TabIndex = 14
        Me.lblLineStyle.Tag = "LINE_STYLE"
        Me.lblLineStyle.Text = "Line style:"
        '
        'lblWidth
        '
        Me.lblWidth.BackColor = System.Drawing.SystemColors.Control
        Me.lblWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWidth.Location = New System.Drawing.Point(8, 48)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWidth.Size = New System.Drawing.Size(65, 17)
        Me.lblWidth.TabIndex = 13
        Me.lblWidth.Tag = "WIDTH"
        Me.lblWidth.Text = "Width:"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblColor
        '
        Me.lblColor.BackColor = System.Drawing.SystemColors.Control
        Me.lblColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColor.Location = New System.Drawing.Point(8, 24)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblColor.Size = New System.Drawing.Size(65, 17)
        Me.lblColor.TabIndex = 11
        Me.lblColor.Tag = "COLOR"
        Me.lblColor.Text = "Color:"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.txtZ2)
        Me.Frame2.Controls.Add(Me.cmdPickPoint2)
        Me.Frame2.Controls.Add(Me.txtX2)
        Me.Frame2.Controls.Add(Me.txtY2)
        Me.Frame2.Controls.Add(Me.lblZ2)
        Me.Frame2.Controls.Add(Me.lblX2)
        Me.Frame2.Controls.Add(Me.lblY2)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 136)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(161, 124)
        Me.Frame2.TabIndex = 5
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "END_POINT"
        Me.Frame2.Text = "End point"
        '
        'txtZ2
        '
        Me.txtZ2.AcceptsReturn = True
        Me.txtZ2.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ2.Location = New System.Drawing.Point(32, 72)
        Me.txtZ2.MaxLength = 0
        Me.txtZ2.Name = "txtZ2"
        Me.txtZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ2.Size = New System.Drawing.Size(97, 20)
        Me.txtZ2.TabIndex = 28
        '
        'cmdPickPoint2
        '
        Me.cmdPickPoint2.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickPoint2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickPoint2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickPoint2.Location = New System.Drawing.Point(32, 94)
        Me.cmdPickPoint2.Name = "cmdPickPoint2"
        Me.cmdPickPoint2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickPoint2.Size = New System.Drawing.Size(97, 24)
        Me.cmdPickPoint2.TabIndex = 20
        Me.cmdPickPoint2.Tag = "PICK_POINT"
        Me.cmdPickPoint2.Text = "Pick point"
        Me.cmdPickPoint2.UseVisualStyleBackColor = False
        '
        'txtX2
        '
        Me.txtX2.AcceptsReturn = True
        Me.txtX2.BackColor = System.Drawing.SystemColors.Window
        Me.txtX2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX2.Location = New System.Drawing.Point(32, 24)
        Me.txtX2.MaxLength = 0
        Me.txtX2.Name = "txtX2"
        Me.txtX2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX2.Size = New System.Drawing.Size(97, 20)
        Me.txtX2.TabIndex = 7
        '
        'txtY2
        '
        Me.txtY2.AcceptsReturn = True
        Me.txtY2.BackColor = System.Drawing.SystemColors.Window
        Me.txtY2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY2.Location = New System.Drawing.Point(32, 48)
        Me.txtY2.MaxLength = 0
        Me.txtY2.Name = "txtY2"
        Me.txtY2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY2.Size = New System.Drawing.Size(97, 20)
        Me.txtY2.TabIndex = 6
        '
        'lblZ2
        '
        Me.lblZ2.BackColor = System.Drawing.SystemColors.Control
        Me.lblZ2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZ2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZ2.Location = New System.Drawing.Point(8, 72)
        Me.lblZ2.Name = "lblZ2"
        Me.lblZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZ2.Size = New System.Drawing.Size(17, 17)
        Me.lblZ2.TabIndex = 29
        Me.lblZ2.Text = "Z:"
        Me.lblZ2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblX2
        '
        Me.lblX2.BackColor = System.Drawing.SystemColors.Control
        Me.lblX2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX2.Location = New System.Drawing.Point(8, 24)
        Me.lblX2.Name = "lblX2"
        Me.lblX2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX2.Size = New System.Drawing.Size(17, 17)
        Me.lblX2.TabIndex = 9
        Me.lblX2.Text = "X:"
        Me.lblX2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblY2
        '
        Me.lblY2.BackColor = System.Drawing.SystemColors.Control
        Me.lblY2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblY2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblY2.Location = New System.Drawing.Point(8, 48)
        Me.lblY2.Name = "lblY2"
        Me.lblY2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblY2.Size = New System.Drawing.Size(17, 17)
        Me.lblY2.TabIndex = 8
        Me.lblY2.Text = "Y:"
        Me.lblY2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtZ1)
        Me.Frame1.Controls.Add(Me.cmdPickPoint1)
        Me.Frame1.Controls.Add(Me.txtY1)
        Me.Frame1.Controls.Add(Me.txtX1)
        Me.Frame1.Controls.Add(Me.lblZ1)
        Me.Frame1.Controls.Add(Me.lblY1)
        Me.Frame1.Controls.Add(Me.lblX1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(161, 124)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Tag = "START_POINT"
        Me.Frame1.Text = "Start point"
        '
        'txtZ1
        '
        Me.txtZ1.AcceptsReturn = True
        Me.txtZ1.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ1.Location = New System.Drawing.Point(32, 72)
        Me.txtZ1.MaxLength = 0
        Me.txtZ1.Name = "txtZ1"
        Me.txtZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ1.Size = New System.Drawing.Size(97, 20)
        Me.txtZ1.TabIndex = 26
        '
        'cmdPickPoint1
        '
        Me.cmdPickPoint1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickPoint1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickPoint1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickPoint1.Location = New System.Drawing.Point(32, 94)
        Me.cmdPickPoint1.Name = "cmdPickPoint1"
        Me.cmdPickPoint1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickPoint1.Size = New System.Drawing.Size(97, 24)
        Me.cmdPickPoint1.TabIndex = 19
        Me.cmdPickPoint1.Tag = "PICK_POINT"
        Me.cmdPickPoint1.Text = "Pick point"
        Me.cmdPickPoint1.UseVisualStyleBackColor = False
        '
        'txtY1
        '
        Me.txtY1.AcceptsReturn = True
        Me.txtY1.BackColor = System.Drawing.SystemColors.Window
        Me.txtY1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY1.Location = New System.Drawing.Point(32, 48)
        Me.txtY1.MaxLength = 0
        Me.txtY1.Name = "txtY1"
        Me.txtY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY1.Size = New System.Drawing.Size(97, 20)
        Me.txtY1.TabIndex = 3
        '
        'txtX1
        '
        Me.txtX1.AcceptsReturn = True
        Me.txtX1.BackColor = System.Drawing.SystemColors.Window
        Me.txtX1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX1.Location = New System.Drawing.Point(32, 24)
        Me.txtX1.MaxLength = 0
        Me.txtX1.Name = "txtX1"
        Me.txtX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX1.Size = New System.Drawing.Size(97, 20)
        Me.txtX1.TabIndex = 1
        '
        'lblZ1
        '
        Me.lblZ1.BackColor = System.Drawing.SystemColors.Control
        Me.lblZ1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZ1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZ1.Location = New System.Drawing.Point(8, 72)
        Me.lblZ1.Name = "lblZ1"
        Me.lblZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZ1.Size = New System.Drawing.Size(17, 17)
        Me.lblZ1.TabIndex = 27
        Me.lblZ1.Text = "Z:"
        Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblY1
        '
        Me.lblY1.BackColor = System.Drawing.SystemColors.Control
        Me.lblY1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblY1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblY1.Location = New System.Drawing.Point(8, 48)
        Me.lblY1.Name = "lblY1"
        Me.lblY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblY1.Size = New System.Drawing.Size(17, 17)
        Me.lblY1.TabIndex = 4
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblX1
        '
        Me.lblX1.BackColor = System.Drawing.SystemColors.Control
        Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX1.Location = New System.Drawing.Point(8, 24)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX1.Size = New System.Drawing.Size(17, 17)
        Me.lblX1.TabIndex = 2
        Me.lblX1.Text = "X:"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LineProperties
        '
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Name = "LineProperties"
        Me.Size = New System.Drawing.Size(180, 551)
        Me.Frame5.ResumeLayout(False)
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

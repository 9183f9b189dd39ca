<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArcProperties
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
    Friend WithEvents Frame7 As System.Windows.Forms.GroupBox
    Friend WithEvents txtX2 As System.Windows.Forms.TextBox
    Friend WithEvents txtY2 As System.Windows.Forms.TextBox
    Friend WithEvents txtZ2 As System.Windows.Forms.TextBox
    Friend WithEvents lblX2 As System.Windows.Forms.Label
    Friend WithEvents lblY2 As System.Windows.Forms.Label
    Friend WithEvents lblZ2 As System.Windows.Forms.Label
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtZ1 As System.Windows.Forms.TextBox
    Friend WithEvents txtY1 As System.Windows.Forms.TextBox
    Friend WithEvents txtX1 As System.Windows.Forms.TextBox
    Friend WithEvents lblZ1 As System.Windows.Forms.Label
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEndAngle As System.Windows.Forms.TextBox
    Friend WithEvents txtStartAngle As System.Windows.Forms.TextBox
    Friend WithEvents lblEndAngle As System.Windows.Forms.Label
    Friend WithEvents lblStartAngle As System.Windows.Forms.Label
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents UDWidth As UpDownControl
    Friend WithEvents PaletteButton1 As PaletteButton
    Friend WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
    Friend WithEvents lblLineStyle As System.Windows.Forms.Label
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents Frame6 As System.Windows.Forms.GroupBox
    Friend WithEvents txtRadius As System.Windows.Forms.TextBox
    Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtXc As System.Windows.Forms.TextBox
    Friend WithEvents txtYc As System.Windows.Forms.TextBox
    Friend WithEvents cmdPickPoint1 As System.Windows.Forms.Button
    Friend WithEvents txtZc As System.Windows.Forms.TextBox
    Friend WithEvents lblXc As System.Windows.Forms.Label
    Friend WithEvents lblYc As System.Windows.Forms.Label
    Friend WithEvents lblZc As System.Windows.Forms.Label
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.Frame7 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblHeight = New System.Windows.Forms.Label
        Me.lblElevation = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.txtX2 = New System.Windows.Forms.TextBox
        Me.txtY2 = New System.Windows.Forms.TextBox
        Me.txtZ2 = New System.Windows.Forms.TextBox
        Me.lblX2 = New System.Windows.Forms.Label
        Me.lblY2 = New System.Windows.Forms.Label
        Me.lblZ2 = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtZ1 = New System.Windows.Forms.TextBox
        Me.txtY1 = New System.Windows.Forms.TextBox
        Me.txtX1 = New System.Windows.Forms.TextBox
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.txtEndAngle = New System.Windows.Forms.TextBox
        Me.txtStartAngle = New System.Windows.Forms.TextBox
        Me.lblEndAngle = New System.Windows.Forms.Label
        Me.lblStartAngle = New System.Windows.Forms.Label
        Me.Frame6 = New System.Windows.Forms.GroupBox
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.UDWidth = New UpDownControl
        Me.PaletteButton1 = New PaletteButton
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.lblLineStyle = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.lblKey = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblWidth = New System.Windows.Forms.Label
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.txtRadius = New System.Windows.Forms.TextBox
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.txtXc = New System.Windows.Forms.TextBox
        Me.txtYc = New System.Windows.Forms.TextBox
        Me.cmdPickPoint1 = New System.Windows.Forms.Button
        Me.txtZc = New System.Windows.Forms.TextBox
        Me.lblXc = New System.Windows.Forms.Label
        Me.lblYc = New System.Windows.Forms.Label
        Me.lblZc = New System.Windows.Forms.Label
        Me.Frame7.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.Frame5.SuspendLayout()
        Me.Frame6.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame7
        '
        Me.Frame7.BackColor = System.Drawing.SystemColors.Control
        Me.Frame7.Controls.Add(Me.UDElevation)
        Me.Frame7.Controls.Add(Me.UDHeight)
        Me.Frame7.Controls.Add(Me.lblHeight)
        Me.Frame7.Controls.Add(Me.lblElevation)
        Me.Frame7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame7.Location = New System.Drawing.Point(8, 712)
        Me.Frame7.Name = "Frame7"
        Me.Frame7.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame7.Size = New System.Drawing.Size(161, 81)
        Me.Frame7.TabIndex = 40
        Me.Frame7.TabStop = False
        Me.Frame7.Text = "3D"
        '
        'UDElevation
        '
        Me.UDElevation.DecimalStep = False
        Me.UDElevation.Location = New System.Drawing.Point(80, 24)
        Me.UDElevation.MaxValue = 1000
        Me.UDElevation.MinValue = 0
        Me.UDElevation.Name = "UDElevation"
        Me.UDElevation.Repeat = False
        Me.UDElevation.Size = New System.Drawing.Size(57, 25)
        Me.UDElevation.TabIndex = 41
        Me.UDElevation.Tag = Nothing
        Me.UDElevation.Value = 1
        '
        'UDHeight
        '
        Me.UDHeight.DecimalStep = False
        Me.UDHeight.Location = New System.Drawing.Point(80, 48)
        Me.UDHeight.MaxValue = 1000
        Me.UDHeight.MinValue = 0
        Me.UDHeight.Name = "UDHeight"
        Me.UDHeight.Repeat = False
        Me.UDHeight.Size = New System.Drawing.Size(57, 25)
        Me.UDHeight.TabIndex = 42
        Me.UDHeight.Tag = Nothing
        Me.UDHeight.Value = 1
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
        Me.lblHeight.TabIndex = 44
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
        Me.lblElevation.Size = New System.Drawing.Size(65, 17)
        Me.lblElevation.TabIndex = 43
        Me.lblElevation.Tag = "ELEVATION"
        Me.lblElevation.Text = "Elevation:"
        Me.lblElevation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.txtX2)
        Me.Frame2.Controls.Add(Me.txtY2)
        Me.Frame2.Controls.Add(Me.txtZ2)
        Me.Frame2.Controls.Add(Me.lblX2)
        Me.Frame2.Controls.Add(Me.lblY2)
        Me.Frame2.Controls.Add(Me.lblZ2)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 121)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(161, 105)
        Me.Frame2.TabIndex = 24
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "END_POINT"
        Me.Frame2.Text = "End point"
        '
        'txtX2
        '
        Me.txtX2.AcceptsReturn = True
        Me.txtX2.BackColor = System.Drawing.SystemColors.Window
        Me.txtX2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX2.Enabled = False
        Me.txtX2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX2.Location = New System.Drawing.Point(40, 24)
        Me.txtX2.MaxLength = 0
        Me.txtX2.Name = "txtX2"
        Me.txtX2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX2.Size = New System.Drawing.Size(97, 19)
        Me.txtX2.TabIndex = 27
        '
        'txtY2
        '
        Me.txtY2.AcceptsReturn = True
        Me.txtY2.BackColor = System.Drawing.SystemColors.Window
        Me.txtY2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY2.Enabled = False
        Me.txtY2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY2.Location = New System.Drawing.Point(40, 48)
        Me.txtY2.MaxLength = 0
        Me.txtY2.Name = "txtY2"
        Me.txtY2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY2.Size = New System.Drawing.Size(97, 19)
        Me.txtY2.TabIndex = 26
        '
        'txtZ2
        '
        Me.txtZ2.AcceptsReturn = True
        Me.txtZ2.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ2.Enabled = False
        Me.txtZ2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ2.Location = New System.Drawing.Point(40, 72)
        Me.txtZ2.MaxLength = 0
        Me.txtZ2.Name = "txtZ2"
        Me.txtZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ2.Size = New System.Drawing.Size(97, 19)
        Me.txtZ2.TabIndex = 25
        '
        'lblX2
        '
        Me.lblX2.BackColor = System.Drawing.SystemColors.Control
        Me.lblX2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX2.Location = New System.Drawing.Point(16, 24)
        Me.lblX2.Name = "lblX2"
        Me.lblX2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX2.Size = New System.Drawing.Size(17, 17)
        Me.lblX2.TabIndex = 30
        Me.lblX2.Text = "X:"
        Me.lblX2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblY2
        '
        Me.lblY2.BackColor = System.Drawing.SystemColors.Control
        Me.lblY2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblY2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblY2.Location = New System.Drawing.Point(16, 48)
        Me.lblY2.Name = "lblY2"
        Me.lblY2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblY2.Size = New System.Drawing.Size(17, 17)
        Me.lblY2.TabIndex = 29
        Me.lblY2.Text = "Y:"
        Me.lblY2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblZ2
        '
        Me.lblZ2.BackColor = System.Drawing.SystemColors.Control
        Me.lblZ2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZ2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZ2.Location = New System.Drawing.Point(16, 72)
        Me.lblZ2.Name = "lblZ2"
        Me.lblZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZ2.Size = New System.Drawing.Size(17, 17)
        Me.lblZ2.TabIndex = 28
        Me.lblZ2.Text = "Z:"
        Me.lblZ2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtZ1)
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
        Me.Frame1.Size = New System.Drawing.Size(161, 105)
        Me.Frame1.TabIndex = 17
        Me.Frame1.TabStop = False
        Me.Frame1.Tag = "START_POINT"
        Me.Frame1.Text = "Start point"
        '
        'txtZ1
        '
        Me.txtZ1.AcceptsReturn = True
        Me.txtZ1.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ1.Enabled = False
        Me.txtZ1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ1.Location = New System.Drawing.Point(40, 72)
        Me.txtZ1.MaxLength = 0
        Me.txtZ1.Name = "txtZ1"
        Me.txtZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ1.Size = New System.Drawing.Size(97, 19)
        Me.txtZ1.TabIndex = 20
        '
        'txtY1
        '
        Me.txtY1.AcceptsReturn = True
        Me.txtY1.BackColor = System.Drawing.SystemColors.Window
        Me.txtY1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY1.Enabled = False
        Me.txtY1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY1.Location = New System.Drawing.Point(40, 48)
        Me.txtY1.MaxLength = 0
        Me.txtY1.Name = "txtY1"
        Me.txtY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY1.Size = New System.Drawing.Size(97, 19)
        Me.txtY1.TabIndex = 19
        '
        'txtX1
        '
        Me.txtX1.AcceptsReturn = True
        Me.txtX1.BackColor = System.Drawing.SystemColors.Window
        Me.txtX1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX1.Enabled = False
        Me.txtX1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX1.Location = New System.Drawing.Point(40, 24)
        Me.txtX1.MaxLength = 0
        Me.txtX1.Name = "txtX1"
        Me.txtX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX1.Size = New System.Drawing.Size(97, 19)
        Me.txtX1.TabIndex = 18
        '
        'lblZ1
        '
        Me.lblZ1.BackColor = System.Drawing.SystemColors.Control
        Me.lblZ1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZ1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZ1.Location = New System.Drawing.Point(16, 72)
        Me.lblZ1.Name = "lblZ1"
        Me.lblZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZ1.Size = New System.Drawing.Size(17, 17)
        Me.lblZ1.TabIndex = 23
        Me.lblZ1.Text = "Z:"
        Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblY1
        '
        Me.lblY1.BackColor = System.Drawing.SystemColors.Control
        Me.lblY1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblY1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblY1.Location = New System.Drawing.Point(16, 48)
        Me.lblY1.Name = "lblY1"
        Me.lblY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblY1.Size = New System.Drawing.Size(17, 17)
        Me.lblY1.TabIndex = 22
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblX1
        '
        Me.lblX1.BackColor = System.Drawing.SystemColors.Control
        Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX1.Location = New System.Drawing.Point(16, 24)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX1.Size = New System.Drawing.Size(17, 17)
        Me.lblX1.TabIndex = 21
        Me.lblX1.Text = "X:"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.txtEndAngle)
        Me.Frame5.Controls.Add(Me.txtStartAngle)
        Me.Frame5.Controls.Add(Me.lblEndAngle)
        Me.Frame5.Controls.Add(Me.lblStartAngle)
        Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame5.Location = New System.Drawing.Point(8, 420)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(161, 81)
        Me.Frame5.TabIndex = 13
        Me.Frame5.TabStop = False
        Me.Frame5.Tag = "ANGLE"
        Me.Frame5.Text = "Angle"
        '
        'txtEndAngle
        '
        Me.txtEndAngle.AcceptsReturn = True
        Me.txtEndAngle.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndAngle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEndAngle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEndAngle.Location = New System.Drawing.Point(40, 48)
        Me.txtEndAngle.MaxLength = 0
        Me.txtEndAngle.Name = "txtEndAngle"
        Me.txtEndAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEndAngle.Size = New System.Drawing.Size(97, 19)
        Me.txtEndAngle.TabIndex = 31
        '
        'txtStartAngle
        '
        Me.txtStartAngle.AcceptsReturn = True
        Me.txtStartAngle.BackColor = System.Drawing.SystemColors.Window
        Me.txtStartAngle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStartAngle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStartAngle.Location = New System.Drawing.Point(40, 24)
        Me.txtStartAngle.MaxLength = 0
        Me.txtStartAngle.Name = "txtStartAngle"
        Me.txtStartAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStartAngle.Size = New System.Drawing.Size(97, 19)
        Me.txtStartAngle.TabIndex = 14
        '
        'lblEndAngle
        '
        Me.lblEndAngle.BackColor = System.Drawing.SystemColors.Control
        Me.lblEndAngle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEndAngle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEndAngle.Location = New System.Drawing.Point(3, 48)
        Me.lblEndAngle.Name = "lblEndAngle"
        Me.lblEndAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEndAngle.Size = New System.Drawing.Size(30, 17)
        Me.lblEndAngle.TabIndex = 16
        Me.lblEndAngle.Text = "End:"
        Me.lblEndAngle.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStartAngle
        '
        Me.lblStartAngle.BackColor = System.Drawing.SystemColors.Control
        Me.lblStartAngle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStartAngle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStartAngle.Location = New System.Drawing.Point(3, 24)
        Me.lblStartAngle.Name = "lblStartAngle"
        Me.lblStartAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStartAngle.Size = New System.Drawing.Size(32, 17)
        Me.lblStartAngle.TabIndex = 15
        Me.lblStartAngle.Text = "Start:"
        '
        'Frame6
        '
        Me.Frame6.BackColor = System.Drawing.SystemColors.Control
        Me.Frame6.Controls.Add(Me.txtKey)
        Me.Frame6.Controls.Add(Me.UDWidth)
        Me.Frame6.Controls.Add(Me.PaletteButton1)
        Me.Frame6.Controls.Add(Me.LineStylesCombo)
        Me.Frame6.Controls.Add(Me.LayersCombo)
        Me.Frame6.Controls.Add(Me.lblLineStyle)
        Me.Frame6.Controls.Add(Me.lblLayer)
        Me.Frame6.Controls.Add(Me.lblKey)
        Me.Frame6.Controls.Add(Me.lblColor)
        Me.Frame6.Controls.Add(Me.lblWidth)
        Me.Frame6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame6.Location = New System.Drawing.Point(8, 509)
        Me.Frame6.Name = "Frame6"
        Me.Frame6.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame6.Size = New System.Drawing.Size(161, 193)
        Me.Frame6.TabIndex = 9
        Me.Frame6.TabStop = False
        Me.Frame6.Tag = "OTHER_PROPS"
        Me.Frame6.Text = "Other properties"
        '
        'txtKey
        '
        Me.txtKey.AcceptsReturn = True
        Me.txtKey.BackColor = System.Drawing.SystemColors.Window
        Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKey.Location = New System.Drawing.Point(56, 160)
        Me.txtKey.MaxLength = 0
        Me.txtKey.Name = "txtKey"
        Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtKey.Size = New System.Drawing.Size(97, 19)
        Me.txtKey.TabIndex = 34
        '
        'UDWidth
        '
        Me.UDWidth.DecimalStep = False
        Me.UDWidth.Location = New System.Drawing.Point(72, 48)
        Me.UDWidth.MaxValue = 1000
        Me.UDWidth.MinValue = 0
        Me.UDWidth.Name = "UDWidth"
        Me.UDWidth.Repeat = False
        Me.UDWidth.Size = New System.Drawing.Size(57, 25)
        Me.UDWidth.TabIndex = 33
        Me.UDWidth.Tag = Nothing
        Me.UDWidth.Value = 1
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(72, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 32
        Me.PaletteButton1.Visible_Renamed = True
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LineStylesCombo.Location = New System.Drawing.Point(8, 88)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(145, 21)
        Me.LineStylesCombo.TabIndex = 35
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 128)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
        Me.LayersCombo.TabIndex = 36
        '
        'lblLineStyle
        '
        Me.lblLineStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblLineStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLineStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLineStyle.Location = New System.Drawing.Point(8, 72)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLineStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblLineStyle.TabIndex = 39
        Me.lblLineStyle.Tag = "LINE_STYLE"
        Me.lblLineStyle.Text = "Line style:"
        '
        'lblLayer
        '
        Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLayer.Location = New System.Drawing.Point(8, 112)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLayer.Size = New System.Drawing.Size(129, 17)
        Me.lblLayer.TabIndex = 38
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'lblKey
        '
        Me.lblKey.BackColor = System.Drawing.SystemColors.Control
        Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKey.Location = New System.Drawing.Point(8, 160)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKey.Size = New System.Drawing.Size(41, 17)
        Me.lblKey.TabIndex = 37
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
        Me.lblColor.Size = New System.Drawing.Size(57, 17)
        Me.lblColor.TabIndex = 11
        Me.lblColor.Tag = "COLOR"
        Me.lblColor.Text = "Color:"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblWidth
        '
        Me.lblWidth.BackColor = System.Drawing.SystemColors.Control
        Me.lblWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWidth.Location = New System.Drawing.Point(16, 48)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWidth.Size = New System.Drawing.Size(49, 17)
        Me.lblWidth.TabIndex = 10
        Me.lblWidth.Text = "Width:"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.txtRadius)
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Location = New System.Drawing.Point(8, 363)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(161, 49)
        Me.Frame4.TabIndex = 8
        Me.Frame4.TabStop = False
        Me.Frame4.Tag = "RADIUS"
        Me.Frame4.Text = "Radius"
        '
        'txtRadius
        '
        Me.txtRadius.AcceptsReturn = True
        Me.txtRadius.BackColor = System.Drawing.SystemColors.Window
        Me.txtRadius.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRadius.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRadius.Location = New System.Drawing.Point(40, 16)
        Me.txtRadius.MaxLength = 0
        Me.txtRadius.Name = "txtRadius"
        Me.txtRadius.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRadius.Size = New System.Drawing.Size(97, 19)
        Me.txtRadius.TabIndex = 12
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtXc)
        Me.Frame3.Controls.Add(Me.txtYc)
        Me.Frame3.Controls.Add(Me.cmdPickPoint1)
        Me.Frame3.Controls.Add(Me.txtZc)
        Me.Frame3.Controls.Add(Me.lblXc)
        Me.Frame3.Controls.Add(Me.lblYc)
        Me.Frame3.Controls.Add(Me.lblZc)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(8, 234)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(161, 121)
        Me.Frame3.TabIndex = 0
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "CENTER_POINT"
        Me.Frame3.Text = "Center point"
        '
        'txtXc
        '
        Me.txtXc.AcceptsReturn = True
        Me.txtXc.BackColor = System.Drawing.SystemColors.Window
        Me.txtXc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtXc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtXc.Location = New System.Drawing.Point(40, 24)
        Me.txtXc.MaxLength = 0
        Me.txtXc.Name = "txtXc"
        Me.txtXc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtXc.Size = New System.Drawing.Size(97, 19)
        Me.txtXc.TabIndex = 4
        '
        'txtYc
        '
        Me.txtYc.AcceptsReturn = True
        Me.txtYc.BackColor = System.Drawing.SystemColors.Window
        Me.txtYc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtYc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtYc.Location = New System.Drawing.Point(40, 48)
        Me.txtYc.MaxLength = 0
        Me.txtYc.Name = "txtYc"
        Me.txtYc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtYc.Size = New System.Drawing.Size(97, 19)
        Me.txtYc.TabIndex = 3
        '
        'cmdPickPoint1
        '
        Me.cmdPickPoint1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickPoint1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickPoint1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickPoint1.Location = New System.Drawing.Point(40, 96)
        Me.cmdPickPoint1.Name = "cmdPickPoint1"
        Me.cmdPickPoint1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickPoint1.Size = New System.Drawing.Size(97, 22)
        Me.cmdPickPoint1.TabIndex = 2
        Me.cmdPickPoint1.Tag = "PICK_POINT"
        Me.cmdPickPoint1.Text = "Pick point"
        Me.cmdPickPoint1.UseVisualStyleBackColor = False
        '
        'txtZc
        '
        Me.txtZc.AcceptsReturn = True
        Me.txtZc.BackColor = System.Drawing.SystemColors.Window
        Me.txtZc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZc.Location = New System.Drawing.Point(40, 72)
        Me.txtZc.MaxLength = 0
        Me.txtZc.Name = "txtZc"
        Me.txtZc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZc.Size = New System.Drawing.Size(97, 19)
        Me.txtZc.TabIndex = 1
        '
        'lblXc
        '
        Me.lblXc.BackColor = System.Drawing.SystemColors.Control
        Me.lblXc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblXc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblXc.Location = New System.Drawing.Point(16, 24)
        Me.lblXc.Name = "lblXc"
        Me.lblXc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblXc.Size = New System.Drawing.Size(17, 17)
        Me.lblXc.TabIndex = 7
        Me.lblXc.Text = "X:"
        Me.lblXc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblYc
        '
        Me.lblYc.BackColor = System.Drawing.SystemColors.Control
        Me.lblYc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblYc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblYc.Location = New System.Drawing.Point(16, 48)
        Me.lblYc.Name = "lblYc"
        Me.lblYc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblYc.Size = New System.Drawing.Size(17, 17)
        Me.lblYc.TabIndex = 6
        Me.lblYc.Text = "Y:"
        Me.lblYc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblZc
        '
        Me.lblZc.BackColor = System.Drawing.SystemColors.Control
        Me.lblZc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZc.Location = New System.Drawing.Point(16, 72)
        Me.lblZc.Name = "lblZc"
        Me.lblZc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZc.Size = New System.Drawing.Size(17, 17)
        Me.lblZc.TabIndex = 5
        Me.lblZc.Text = "Z:"
        Me.lblZc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ArcProperties
        '
        Me.Controls.Add(Me.Frame7)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame6)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame3)
        Me.Name = "ArcProperties"
        Me.Size = New System.Drawing.Size(178, 804)
        Me.Frame7.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame5.ResumeLayout(False)
        Me.Frame6.ResumeLayout(False)
        Me.Frame4.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommonProperties
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents UDElevation As UpDownControl
    Friend WithEvents UDHeight As UpDownControl
    Friend WithEvents lblElevation As System.Windows.Forms.Label
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdFill As System.Windows.Forms.Button
    Friend WithEvents PaletteButton1 As PaletteButton
    Friend WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UDWidth As UpDownControl
    Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PointStylesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UDZOrder As UpDownControl
    Friend WithEvents lblZOrder As System.Windows.Forms.Label
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents lblLineStyle As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblPointStyle As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblElevation = New System.Windows.Forms.Label
        Me.lblHeight = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.cmdFill = New System.Windows.Forms.Button
        Me.PaletteButton1 = New PaletteButton
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox
        Me.UDWidth = New UpDownControl
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.PointStylesCombo = New System.Windows.Forms.ComboBox
        Me.UDZOrder = New UpDownControl
        Me.lblZOrder = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.lblLineStyle = New System.Windows.Forms.Label
        Me.lblWidth = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblPointStyle = New System.Windows.Forms.Label
        Me.Frame5.SuspendLayout()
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
        Me.Frame5.Location = New System.Drawing.Point(8, 240)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(161, 81)
        Me.Frame5.TabIndex = 11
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
        Me.UDElevation.TabIndex = 12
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
        Me.UDHeight.TabIndex = 13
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
        Me.lblElevation.TabIndex = 15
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
        Me.lblHeight.TabIndex = 14
        Me.lblHeight.Tag = "HEIGHT"
        Me.lblHeight.Text = "Height:"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.cmdFill)
        Me.Frame1.Controls.Add(Me.PaletteButton1)
        Me.Frame1.Controls.Add(Me.LineStylesCombo)
        Me.Frame1.Controls.Add(Me.UDWidth)
        Me.Frame1.Controls.Add(Me.LayersCombo)
        Me.Frame1.Controls.Add(Me.PointStylesCombo)
        Me.Frame1.Controls.Add(Me.UDZOrder)
        Me.Frame1.Controls.Add(Me.lblZOrder)
        Me.Frame1.Controls.Add(Me.lblLayer)
        Me.Frame1.Controls.Add(Me.lblLineStyle)
        Me.Frame1.Controls.Add(Me.lblWidth)
        Me.Frame1.Controls.Add(Me.lblColor)
        Me.Frame1.Controls.Add(Me.lblPointStyle)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(161, 225)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Tag = "OTHER_PROPS"
        Me.Frame1.Text = "Other properties"
        '
        'cmdFill
        '
        Me.cmdFill.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFill.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFill.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFill.Location = New System.Drawing.Point(32, 74)
        Me.cmdFill.Name = "cmdFill"
        Me.cmdFill.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFill.Size = New System.Drawing.Size(97, 24)
        Me.cmdFill.TabIndex = 16
        Me.cmdFill.Tag = "FILL"
        Me.cmdFill.Text = "Fill"
        Me.cmdFill.UseVisualStyleBackColor = False
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(80, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 1
        Me.PaletteButton1.Visible_Renamed = True
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LineStylesCombo.Location = New System.Drawing.Point(8, 120)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(145, 21)
        Me.LineStylesCombo.TabIndex = 2
        '
        'UDWidth
        '
        Me.UDWidth.DecimalStep = False
        Me.UDWidth.Location = New System.Drawing.Point(80, 48)
        Me.UDWidth.MaxValue = 1000
        Me.UDWidth.MinValue = 0
        Me.UDWidth.Name = "UDWidth"
        Me.UDWidth.Repeat = False
        Me.UDWidth.Size = New System.Drawing.Size(57, 25)
        Me.UDWidth.TabIndex = 3
        Me.UDWidth.Tag = Nothing
        Me.UDWidth.Value = 1
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 160)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
        Me.LayersCombo.TabIndex = 4
        '
        'PointStylesCombo
        '
        Me.PointStylesCombo.Location = New System.Drawing.Point(8, 120)
        Me.PointStylesCombo.Name = "PointStylesCombo"
        Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
        Me.PointStylesCombo.TabIndex = 9
        Me.PointStylesCombo.Visible = False
        '
        'UDZOrder
        '
        Me.UDZOrder.DecimalStep = False
        Me.UDZOrder.Location = New System.Drawing.Point(80, 192)
        Me.UDZOrder.MaxValue = 1000
        Me.UDZOrder.MinValue = 0
        Me.UDZOrder.Name = "UDZOrder"
        Me.UDZOrder.Repeat = False
        Me.UDZOrder.Size = New System.Drawing.Size(41, 25)
        Me.UDZOrder.TabIndex = 17
        Me.UDZOrder.Tag = Nothing
        Me.UDZOrder.Value = 1
        '
        'lblZOrder
        '
        Me.lblZOrder.BackColor = System.Drawing.SystemColors.Control
        Me.lblZOrder.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZOrder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZOrder.Location = New System.Drawing.Point(8, 192)
        Me.lblZOrder.Name = "lblZOrder"
        Me.lblZOrder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZOrder.Size = New System.Drawing.Size(65, 25)
        Me.lblZOrder.TabIndex = 18
        Me.lblZOrder.Tag = "ZORDER"
        Me.lblZOrder.Text = "Z Order:"
        Me.lblZOrder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLayer
        '
        Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLayer.Location = New System.Drawing.Point(8, 144)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLayer.Size = New System.Drawing.Size(129, 17)
        Me.lblLayer.TabIndex = 8
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'lblLineStyle
        '
        Me.lblLineStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblLineStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLineStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLineStyle.Location = New System.Drawing.Point(8, 104)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLineStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblLineStyle.TabIndex = 7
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
        Me.lblWidth.TabIndex = 6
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
        Me.lblColor.TabIndex = 5
        Me.lblColor.Tag = "COLOR"
        Me.lblColor.Text = "Color:"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPointStyle
        '
        Me.lblPointStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblPointStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPointStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPointStyle.Location = New System.Drawing.Point(8, 104)
        Me.lblPointStyle.Name = "lblPointStyle"
        Me.lblPointStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPointStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblPointStyle.TabIndex = 10
        Me.lblPointStyle.Tag = "POINT_STYLE"
        Me.lblPointStyle.Text = "Point style:"
        Me.lblPointStyle.Visible = False
        '
        'CommonProperties
        '
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame1)
        Me.Name = "CommonProperties"
        Me.Size = New System.Drawing.Size(179, 327)
        Me.Frame5.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PointProperties
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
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
    Friend WithEvents UDElevation As UpDownControl
    Friend WithEvents UDHeight As UpDownControl
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblElevation As System.Windows.Forms.Label
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtZ As System.Windows.Forms.TextBox
    Friend WithEvents cmdPickPoint As System.Windows.Forms.Button
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents lblZ1 As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents PaletteButton1 As PaletteButton
    Friend WithEvents PointStylesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UDWidth As UpDownControl
    Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents lblPointStyle As System.Windows.Forms.Label
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblElevation = New System.Windows.Forms.Label
        Me.lblHeight = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtZ = New System.Windows.Forms.TextBox
        Me.cmdPickPoint = New System.Windows.Forms.Button
        Me.txtX = New System.Windows.Forms.TextBox
        Me.txtY = New System.Windows.Forms.TextBox
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.PaletteButton1 = New PaletteButton
        Me.PointStylesCombo = New System.Windows.Forms.ComboBox
        Me.UDWidth = New UpDownControl
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.lblKey = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblWidth = New System.Windows.Forms.Label
        Me.lblPointStyle = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.Frame5.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.Frame2.SuspendLayout()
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
        Me.Frame5.Location = New System.Drawing.Point(8, 336)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(161, 81)
        Me.Frame5.TabIndex = 15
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
        Me.UDElevation.TabIndex = 16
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
        Me.UDHeight.TabIndex = 17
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
        Me.lblElevation.TabIndex = 19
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
        Me.lblHeight.TabIndex = 18
        Me.lblHeight.Tag = "HEIGHT"
        Me.lblHeight.Text = "Height:"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtZ)
        Me.Frame1.Controls.Add(Me.cmdPickPoint)
        Me.Frame1.Controls.Add(Me.txtX)
        Me.Frame1.Controls.Add(Me.txtY)
        Me.Frame1.Controls.Add(Me.lblZ1)
        Me.Frame1.Controls.Add(Me.lblX1)
        Me.Frame1.Controls.Add(Me.lblY1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(161, 124)
        Me.Frame1.TabIndex = 9
        Me.Frame1.TabStop = False
        Me.Frame1.Tag = "INSERTION_POINT"
        Me.Frame1.Text = "Insertion point"
        '
        'txtZ
        '
        Me.txtZ.AcceptsReturn = True
        Me.txtZ.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ.Location = New System.Drawing.Point(32, 72)
        Me.txtZ.MaxLength = 0
        Me.txtZ.Name = "txtZ"
        Me.txtZ.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ.Size = New System.Drawing.Size(97, 20)
        Me.txtZ.TabIndex = 20
        '
        'cmdPickPoint
        '
        Me.cmdPickPoint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickPoint.Location = New System.Drawing.Point(32, 94)
        Me.cmdPickPoint.Name = "cmdPickPoint"
        Me.cmdPickPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickPoint.Size = New System.Drawing.Size(97, 24)
        Me.cmdPickPoint.TabIndex = 14
        Me.cmdPickPoint.Tag = "PICK_POINT"
        Me.cmdPickPoint.Text = "Pick point"
        Me.cmdPickPoint.UseVisualStyleBackColor = False
        '
        'txtX
        '
        Me.txtX.AcceptsReturn = True
        Me.txtX.BackColor = System.Drawing.SystemColors.Window
        Me.txtX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX.Location = New System.Drawing.Point(32, 24)
        Me.txtX.MaxLength = 0
        Me.txtX.Name = "txtX"
        Me.txtX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX.Size = New System.Drawing.Size(97, 20)
        Me.txtX.TabIndex = 11
        '
        'txtY
        '
        Me.txtY.AcceptsReturn = True
        Me.txtY.BackColor = System.Drawing.SystemColors.Window
        Me.txtY.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY.Location = New System.Drawing.Point(32, 48)
        Me.txtY.MaxLength = 0
        Me.txtY.Name = "txtY"
        Me.txtY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY.Size = New System.Drawing.Size(97, 20)
        Me.txtY.TabIndex = 10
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
        Me.lblZ1.TabIndex = 21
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
        Me.lblX1.Size = New System.Drawing.Size(17, 17)
        Me.lblX1.TabIndex = 13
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
        Me.lblY1.Size = New System.Drawing.Size(17, 17)
        Me.lblY1.TabIndex = 12
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.txtKey)
        Me.Frame2.Controls.Add(Me.PaletteButton1)
        Me.Frame2.Controls.Add(Me.PointStylesCombo)
        Me.Frame2.Controls.Add(Me.UDWidth)
        Me.Frame2.Controls.Add(Me.LayersCombo)
        Me.Frame2.Controls.Add(Me.lblKey)
        Me.Frame2.Controls.Add(Me.lblColor)
        Me.Frame2.Controls.Add(Me.lblWidth)
        Me.Frame2.Controls.Add(Me.lblPointStyle)
        Me.Frame2.Controls.Add(Me.lblLayer)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 136)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(161, 193)
        Me.Frame2.TabIndex = 0
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "OTHER_PROPS"
        Me.Frame2.Text = "Other properties"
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
        Me.txtKey.TabIndex = 22
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(80, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 1
        Me.PaletteButton1.Visible_Renamed = True
        '
        'PointStylesCombo
        '
        Me.PointStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PointStylesCombo.Location = New System.Drawing.Point(8, 96)
        Me.PointStylesCombo.Name = "PointStylesCombo"
        Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
        Me.PointStylesCombo.TabIndex = 2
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
        Me.UDWidth.TabIndex = 3
        Me.UDWidth.Tag = Nothing
        Me.UDWidth.Value = 1
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 136)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
        Me.LayersCombo.TabIndex = 4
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
        Me.lblKey.TabIndex = 23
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
        Me.lblColor.Size = New System.Drawing.Size(65, 17)
        Me.lblColor.TabIndex = 8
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
        Me.lblWidth.Size = New System.Drawing.Size(65, 17)
        Me.lblWidth.TabIndex = 7
        Me.lblWidth.Tag = "WIDTH"
        Me.lblWidth.Text = "Width:"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPointStyle
        '
        Me.lblPointStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblPointStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPointStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPointStyle.Location = New System.Drawing.Point(8, 80)
        Me.lblPointStyle.Name = "lblPointStyle"
        Me.lblPointStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPointStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblPointStyle.TabIndex = 6
        Me.lblPointStyle.Tag = "POINT_STYLE"
        Me.lblPointStyle.Text = "Point style:"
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
        Me.lblLayer.TabIndex = 5
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'PointProperties
        '
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Name = "PointProperties"
        Me.Size = New System.Drawing.Size(180, 421)
        Me.Frame5.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class

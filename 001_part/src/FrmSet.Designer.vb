<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmSet
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
        InitializeComponent()
	End Sub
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CMD_Layers As System.Windows.Forms.Button
    Public WithEvents CMD_LoadPal As System.Windows.Forms.Button
    Public WithEvents CMD_LoadLS As System.Windows.Forms.Button
    Public WithEvents CMD_LoadFnt As System.Windows.Forms.Button
    Public WithEvents TXT_Pointradius As System.Windows.Forms.TextBox
    Public WithEvents TXT_Linestylescale As System.Windows.Forms.TextBox
    Public WithEvents TXT_fontheight As System.Windows.Forms.TextBox
    Public WithEvents CMB_Layers As System.Windows.Forms.ComboBox
    Public WithEvents CMB_Width As System.Windows.Forms.ComboBox
    Public WithEvents TXT_3dElevation As System.Windows.Forms.TextBox
    Public WithEvents TXT_3dHeight As System.Windows.Forms.TextBox
    Public WithEvents CMB_Font As System.Windows.Forms.ComboBox
    Public WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
    Public WithEvents PointStylesCombo As System.Windows.Forms.ComboBox
    Public WithEvents PColor As PaletteButton
    Public WithEvents Label_Pointradius As System.Windows.Forms.Label
    Public WithEvents Label_Linestylescale As System.Windows.Forms.Label
    Public WithEvents Label_fontheight As System.Windows.Forms.Label
    Public WithEvents Label_Font As System.Windows.Forms.Label
    Public WithEvents Label_3dheight As System.Windows.Forms.Label
    Public WithEvents Label_3delevation As System.Windows.Forms.Label
    Public WithEvents Label_penwidth As System.Windows.Forms.Label
    Public WithEvents Label_pointtype As System.Windows.Forms.Label
    Public WithEvents Label_linetype As System.Windows.Forms.Label
    Public WithEvents Label_color As System.Windows.Forms.Label
    Public WithEvents Label_layer As System.Windows.Forms.Label
    Public WithEvents Lb_Colorindex As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents CMD_Close As System.Windows.Forms.Button
    Public WithEvents CMD_OK As System.Windows.Forms.Button
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.CMD_Layers = New System.Windows.Forms.Button
        Me.CMD_LoadPal = New System.Windows.Forms.Button
        Me.CMD_LoadLS = New System.Windows.Forms.Button
        Me.CMD_LoadFnt = New System.Windows.Forms.Button
        Me.TXT_Pointradius = New System.Windows.Forms.TextBox
        Me.TXT_Linestylescale = New System.Windows.Forms.TextBox
        Me.TXT_fontheight = New System.Windows.Forms.TextBox
        Me.CMB_Layers = New System.Windows.Forms.ComboBox
        Me.CMB_Width = New System.Windows.Forms.ComboBox
        Me.TXT_3dElevation = New System.Windows.Forms.TextBox
        Me.TXT_3dHeight = New System.Windows.Forms.TextBox
        Me.CMB_Font = New System.Windows.Forms.ComboBox
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox
        Me.PointStylesCombo = New System.Windows.Forms.ComboBox
        Me.PColor = New PaletteButton
        Me.Label_Pointradius = New System.Windows.Forms.Label
        Me.Label_Linestylescale = New System.Windows.Forms.Label
        Me.Label_fontheight = New System.Windows.Forms.Label
        Me.Label_Font = New System.Windows.Forms.Label
        Me.Label_3dheight = New System.Windows.Forms.Label
        Me.Label_3delevation = New System.Windows.Forms.Label
        Me.Label_penwidth = New System.Windows.Forms.Label
        Me.Label_pointtype = New System.Windows.Forms.Label
        Me.Label_linetype = New System.Windows.Forms.Label
        Me.Label_color = New System.Windows.Forms.Label
        Me.Label_layer = New System.Windows.Forms.Label
        Me.Lb_Colorindex = New System.Windows.Forms.Label
        Me.CMD_Close = New System.Windows.Forms.Button
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.CMD_Layers)
        Me.Frame1.Controls.Add(Me.CMD_LoadPal)
        Me.Frame1.Controls.Add(Me.CMD_LoadLS)
        Me.Frame1.Controls.Add(Me.CMD_LoadFnt)
        Me.Frame1.Controls.Add(Me.TXT_Pointradius)
        Me.Frame1.Controls.Add(Me.TXT_Linestylescale)
        Me.Frame1.Controls.Add(Me.TXT_fontheight)
        Me.Frame1.Controls.Add(Me.CMB_Layers)
        Me.Frame1.Controls.Add(Me.CMB_Width)
        Me.Frame1.Controls.Add(Me.TXT_3dElevation)
        Me.Frame1.Controls.Add(Me.TXT_3dHeight)
        Me.Frame1.Controls.Add(Me.CMB_Font)
        Me.Frame1.Controls.Add(Me.LineStylesCombo)
        Me.Frame1.Controls.Add(Me.PointStylesCombo)
        Me.Frame1.Controls.Add(Me.PColor)
        Me.Frame1.Controls.Add(Me.Label_Pointradius)
        Me.Frame1.Controls.Add(Me.Label_Linestylescale)
        Me.Frame1.Controls.Add(Me.Label_fontheight)
        Me.Frame1.Controls.Add(Me.Label_Font)
        Me.Frame1.Controls.Add(Me.Label_3dheight)
        Me.Frame1.Controls.Add(Me.Label_3delevation)
        Me.Frame1.Controls.Add(Me.Label_penwidth)
        Me.Frame1.Controls.Add(Me.Label_pointtype)
        Me.Frame1.Controls.Add(Me.Label_linetype)
        Me.Frame1.Controls.Add(Me.Label_color)
        Me.Frame1.Controls.Add(Me.Label_layer)
        Me.Frame1.Controls.Add(Me.Lb_Colorindex)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(425, 289)
        Me.Frame1.TabIndex = 10
        Me.Frame1.TabStop = False
        '
        'CMD_Layers
        '
        Me.CMD_Layers.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Layers.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Layers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Layers.Location = New System.Drawing.Point(400, 16)
        Me.CMD_Layers.Name = "CMD_Layers"
        Me.CMD_Layers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Layers.Size = New System.Drawing.Size(20, 20)
        Me.CMD_Layers.TabIndex = 29
        Me.CMD_Layers.Text = ".."
        Me.CMD_Layers.UseVisualStyleBackColor = False
        '
        'CMD_LoadPal
        '
        Me.CMD_LoadPal.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadPal.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadPal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadPal.Location = New System.Drawing.Point(192, 40)
        Me.CMD_LoadPal.Name = "CMD_LoadPal"
        Me.CMD_LoadPal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadPal.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadPal.TabIndex = 28
        Me.CMD_LoadPal.Text = ".."
        Me.CMD_LoadPal.UseVisualStyleBackColor = False
        '
        'CMD_LoadLS
        '
        Me.CMD_LoadLS.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadLS.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadLS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadLS.Location = New System.Drawing.Point(400, 64)
        Me.CMD_LoadLS.Name = "CMD_LoadLS"
        Me.CMD_LoadLS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadLS.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadLS.TabIndex = 27
        Me.CMD_LoadLS.Text = ".."
        Me.CMD_LoadLS.UseVisualStyleBackColor = False
        '
        'CMD_LoadFnt
        '
        Me.CMD_LoadFnt.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadFnt.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadFnt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadFnt.Location = New System.Drawing.Point(400, 184)
        Me.CMD_LoadFnt.Name = "CMD_LoadFnt"
        Me.CMD_LoadFnt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadFnt.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadFnt.TabIndex = 26
        Me.CMD_LoadFnt.Text = ".."
        Me.CMD_LoadFnt.UseVisualStyleBackColor = False
        '
        'TXT_Pointradius
        '
        Me.TXT_Pointradius.AcceptsReturn = True
        Me.TXT_Pointradius.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pointradius.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Pointradius.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Pointradius.Location = New System.Drawing.Point(168, 256)
        Me.TXT_Pointradius.MaxLength = 0
        Me.TXT_Pointradius.Name = "TXT_Pointradius"
        Me.TXT_Pointradius.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Pointradius.Size = New System.Drawing.Size(81, 19)
        Me.TXT_Pointradius.TabIndex = 24
        '
        'TXT_Linestylescale
        '
        Me.TXT_Linestylescale.AcceptsReturn = True
        Me.TXT_Linestylescale.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Linestylescale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Linestylescale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Linestylescale.Location = New System.Drawing.Point(168, 232)
        Me.TXT_Linestylescale.MaxLength = 0
        Me.TXT_Linestylescale.Name = "TXT_Linestylescale"
        Me.TXT_Linestylescale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Linestylescale.Size = New System.Drawing.Size(81, 19)
        Me.TXT_Linestylescale.TabIndex = 23
        '
        'TXT_fontheight
        '
        Me.TXT_fontheight.AcceptsReturn = True
        Me.TXT_fontheight.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_fontheight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_fontheight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_fontheight.Location = New System.Drawing.Point(168, 208)
        Me.TXT_fontheight.MaxLength = 0
        Me.TXT_fontheight.Name = "TXT_fontheight"
        Me.TXT_fontheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_fontheight.Size = New System.Drawing.Size(81, 19)
        Me.TXT_fontheight.TabIndex = 20
        '
        'CMB_Layers
        '
        Me.CMB_Layers.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Layers.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Layers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Layers.Location = New System.Drawing.Point(168, 16)
        Me.CMB_Layers.Name = "CMB_Layers"
        Me.CMB_Layers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Layers.Size = New System.Drawing.Size(225, 21)
        Me.CMB_Layers.TabIndex = 0
        '
        'CMB_Width
        '
        Me.CMB_Width.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Width.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Width.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Width.Location = New System.Drawing.Point(168, 112)
        Me.CMB_Width.Name = "CMB_Width"
        Me.CMB_Width.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Width.Size = New System.Drawing.Size(49, 21)
        Me.CMB_Width.TabIndex = 4
        '
        'TXT_3dElevation
        '
        Me.TXT_3dElevation.AcceptsReturn = True
        Me.TXT_3dElevation.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_3dElevation.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_3dElevation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_3dElevation.Location = New System.Drawing.Point(168, 136)
        Me.TXT_3dElevation.MaxLength = 0
        Me.TXT_3dElevation.Name = "TXT_3dElevation"
        Me.TXT_3dElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_3dElevation.Size = New System.Drawing.Size(81, 19)
        Me.TXT_3dElevation.TabIndex = 5
        '
        'TXT_3dHeight
        '
        Me.TXT_3dHeight.AcceptsReturn = True
        Me.TXT_3dHeight.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_3dHeight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_3dHeight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_3dHeight.Location = New System.Drawing.Point(168, 160)
        Me.TXT_3dHeight.MaxLength = 0
        Me.TXT_3dHeight.Name = "TXT_3dHeight"
        Me.TXT_3dHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_3dHeight.Size = New System.Drawing.Size(81, 19)
        Me.TXT_3dHeight.TabIndex = 6
        '
        'CMB_Font
        '
        Me.CMB_Font.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Font.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Font.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Font.Location = New System.Drawing.Point(168, 184)
        Me.CMB_Font.Name = "CMB_Font"
        Me.CMB_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Font.Size = New System.Drawing.Size(225, 21)
        Me.CMB_Font.TabIndex = 7
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Location = New System.Drawing.Point(168, 64)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(225, 21)
        Me.LineStylesCombo.TabIndex = 2
        '
        'PointStylesCombo
        '
        Me.PointStylesCombo.Location = New System.Drawing.Point(168, 88)
        Me.PointStylesCombo.Name = "PointStylesCombo"
        Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
        Me.PointStylesCombo.TabIndex = 3
        '
        'PColor
        '
        Me.PColor.Location = New System.Drawing.Point(168, 40)
        Me.PColor.Name = "PColor"
        Me.PColor.Size = New System.Drawing.Size(20, 20)
        Me.PColor.TabIndex = 1
        Me.PColor.Visible = True
        '
        'Label_Pointradius
        '
        Me.Label_Pointradius.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Pointradius.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Pointradius.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Pointradius.Location = New System.Drawing.Point(8, 256)
        Me.Label_Pointradius.Name = "Label_Pointradius"
        Me.Label_Pointradius.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Pointradius.Size = New System.Drawing.Size(153, 25)
        Me.Label_Pointradius.TabIndex = 25
        Me.Label_Pointradius.Tag = "FrmSet_Pointradius"
        Me.Label_Pointradius.Text = "Point style radius"
        '
        'Label_Linestylescale
        '
        Me.Label_Linestylescale.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Linestylescale.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Linestylescale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Linestylescale.Location = New System.Drawing.Point(8, 232)
        Me.Label_Linestylescale.Name = "Label_Linestylescale"
        Me.Label_Linestylescale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Linestylescale.Size = New System.Drawing.Size(153, 25)
        Me.Label_Linestylescale.TabIndex = 22
        Me.Label_Linestylescale.Tag = "FrmSet_Linestylescale"
        Me.Label_Linestylescale.Text = "Line style scale"
        '
        'Label_fontheight
        '
        Me.Label_fontheight.BackColor = System.Drawing.SystemColors.Control
        Me.Label_fontheight.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_fontheight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_fontheight.Location = New System.Drawing.Point(8, 208)
        Me.Label_fontheight.Name = "Label_fontheight"
        Me.Label_fontheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_fontheight.Size = New System.Drawing.Size(153, 25)
        Me.Label_fontheight.TabIndex = 21
        Me.Label_fontheight.Tag = "FrmSet_fontheight"
        Me.Label_fontheight.Text = "Font height"
        '
        'Label_Font
        '
        Me.Label_Font.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Font.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Font.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Font.Location = New System.Drawing.Point(8, 184)
        Me.Label_Font.Name = "Label_Font"
        Me.Label_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Font.Size = New System.Drawing.Size(153, 25)
        Me.Label_Font.TabIndex = 19
        Me.Label_Font.Tag = "FrmSet_font"
        Me.Label_Font.Text = "Font number"
        '
        'Label_3dheight
        '
        Me.Label_3dheight.BackColor = System.Drawing.SystemColors.Control
        Me.Label_3dheight.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_3dheight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_3dheight.Location = New System.Drawing.Point(8, 160)
        Me.Label_3dheight.Name = "Label_3dheight"
        Me.Label_3dheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_3dheight.Size = New System.Drawing.Size(153, 25)
        Me.Label_3dheight.TabIndex = 18
        Me.Label_3dheight.Tag = "FrmSet_3Dheight"
        Me.Label_3dheight.Text = "3d height"
        '
        'Label_3delevation
        '
        Me.Label_3delevation.BackColor = System.Drawing.SystemColors.Control
        Me.Label_3delevation.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_3delevation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_3delevation.Location = New System.Drawing.Point(8, 136)
        Me.Label_3delevation.Name = "Label_3delevation"
        Me.Label_3delevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_3delevation.Size = New System.Drawing.Size(153, 25)
        Me.Label_3delevation.TabIndex = 17
        Me.Label_3delevation.Tag = "FrmSet_3delevation"
        Me.Label_3delevation.Text = "3d elevation"
        '
        'Label_penwidth
        '
        Me.Label_penwidth.BackColor = System.Drawing.SystemColors.Control
        Me.Label_penwidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_penwidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_penwidth.Location = New System.Drawing.Point(8, 112)
        Me.Label_penwidth.Name = "Label_penwidth"
        Me.Label_penwidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_penwidth.Size = New System.Drawing.Size(153, 25)
        Me.Label_penwidth.TabIndex = 16
        Me.Label_penwidth.Tag = "FrmSet_penwidth"
        Me.Label_penwidth.Text = "Pen width"
        '
        'Label_pointtype
        '
        Me.Label_pointtype.BackColor = System.Drawing.SystemColors.Control
        Me.Label_pointtype.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_pointtype.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_pointtype.Location = New System.Drawing.Point(8, 88)
        Me.Label_pointtype.Name = "Label_pointtype"
        Me.Label_pointtype.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_pointtype.Size = New System.Drawing.Size(153, 25)
        Me.Label_pointtype.TabIndex = 15
        Me.Label_pointtype.Tag = "FrmSet_pointtype"
        Me.Label_pointtype.Text = "Point type"
        '
        'Label_linetype
        '
        Me.Label_linetype.BackColor = System.Drawing.SystemColors.Control
        Me.Label_linetype.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_linetype.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_linetype.Location = New System.Drawing.Point(8, 64)
        Me.Label_linetype.Name = "Label_linetype"
        Me.Label_linetype.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_linetype.Size = New System.Drawing.Size(153, 25)
        Me.Label_linetype.TabIndex = 14
        Me.Label_linetype.Tag = "FrmSet_linetype"
        Me.Label_linetype.Text = "Line type"
        '
        'Label_color
        '
        Me.Label_color.BackColor = System.Drawing.SystemColors.Control
        Me.Label_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_color.Location = New System.Drawing.Point(8, 40)
        Me.Label_color.Name = "Label_color"
        Me.Label_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_color.Size = New System.Drawing.Size(153, 25)
        Me.Label_color.TabIndex = 13
        Me.Label_color.Tag = "FrmSet_color"
        Me.Label_color.Text = "Color"
        '
        'Label_layer
        '
        Me.Label_layer.BackColor = System.Drawing.SystemColors.Control
        Me.Label_layer.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_layer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_layer.Location = New System.Drawing.Point(8, 16)
        Me.Label_layer.Name = "Label_layer"
        Me.Label_layer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_layer.Size = New System.Drawing.Size(153, 25)
        Me.Label_layer.TabIndex = 12
        Me.Label_layer.Tag = "FrmSet_layer"
        Me.Label_layer.Text = "Layer"
        '
        'Lb_Colorindex
        '
        Me.Lb_Colorindex.BackColor = System.Drawing.SystemColors.Control
        Me.Lb_Colorindex.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lb_Colorindex.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lb_Colorindex.Location = New System.Drawing.Point(216, 40)
        Me.Lb_Colorindex.Name = "Lb_Colorindex"
        Me.Lb_Colorindex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lb_Colorindex.Size = New System.Drawing.Size(201, 17)
        Me.Lb_Colorindex.TabIndex = 11
        Me.Lb_Colorindex.Tag = "FrmSet_Colorindex"
        '
        'CMD_Close
        '
        Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Close.Location = New System.Drawing.Point(368, 296)
        Me.CMD_Close.Name = "CMD_Close"
        Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
        Me.CMD_Close.TabIndex = 9
        Me.CMD_Close.Tag = "FrmSet_CMD_Close"
        Me.CMD_Close.Text = "Close"
        Me.CMD_Close.UseVisualStyleBackColor = False
        '
        'CMD_OK
        '
        Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OK.Location = New System.Drawing.Point(296, 296)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OK.Size = New System.Drawing.Size(65, 25)
        Me.CMD_OK.TabIndex = 8
        Me.CMD_OK.Tag = "FrmSet_CMD_OK"
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = False
        '
        'FrmSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(439, 325)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.CMD_Close)
        Me.Controls.Add(Me.CMD_OK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSet"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "FrmSet_Caption"
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

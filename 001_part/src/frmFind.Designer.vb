<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FRMFind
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
	Public WithEvents check_AddToSelected As System.Windows.Forms.CheckBox
	Public WithEvents CMB_OP As System.Windows.Forms.ComboBox
	Public WithEvents CMD_Find As System.Windows.Forms.Button
	Public WithEvents CMD_Close As System.Windows.Forms.Button
	Public WithEvents check_key As System.Windows.Forms.CheckBox
	Public WithEvents TXT_key As System.Windows.Forms.TextBox
	Public WithEvents check_Font As System.Windows.Forms.CheckBox
	Public WithEvents CMB_Font As System.Windows.Forms.ComboBox
	Public WithEvents TXT_3dHeight As System.Windows.Forms.TextBox
	Public WithEvents TXT_3dElevation As System.Windows.Forms.TextBox
	Public WithEvents CMB_Objects As System.Windows.Forms.ComboBox
	Public WithEvents check_Object As System.Windows.Forms.CheckBox
	Public WithEvents check_Color As System.Windows.Forms.CheckBox
	Public WithEvents CMB_Width As System.Windows.Forms.ComboBox
	Public WithEvents TXT_text As System.Windows.Forms.TextBox
	Public WithEvents CMB_Layers As System.Windows.Forms.ComboBox
	Public WithEvents check_text As System.Windows.Forms.CheckBox
	Public WithEvents check_3dheight As System.Windows.Forms.CheckBox
	Public WithEvents check_3delevation As System.Windows.Forms.CheckBox
	Public WithEvents check_penwidth As System.Windows.Forms.CheckBox
	Public WithEvents check_pointtype As System.Windows.Forms.CheckBox
	Public WithEvents check_linetype As System.Windows.Forms.CheckBox
	Public WithEvents check_layer As System.Windows.Forms.CheckBox
	Public WithEvents PColor As PaletteButton
	Public WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
	Public WithEvents PointStylesCombo As System.Windows.Forms.ComboBox
	Public WithEvents Lb_Colorindex As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRMFind))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.check_AddToSelected = New System.Windows.Forms.CheckBox
		Me.CMB_OP = New System.Windows.Forms.ComboBox
		Me.CMD_Find = New System.Windows.Forms.Button
		Me.CMD_Close = New System.Windows.Forms.Button
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.check_key = New System.Windows.Forms.CheckBox
		Me.TXT_key = New System.Windows.Forms.TextBox
		Me.check_Font = New System.Windows.Forms.CheckBox
		Me.CMB_Font = New System.Windows.Forms.ComboBox
		Me.TXT_3dHeight = New System.Windows.Forms.TextBox
		Me.TXT_3dElevation = New System.Windows.Forms.TextBox
		Me.CMB_Objects = New System.Windows.Forms.ComboBox
		Me.check_Object = New System.Windows.Forms.CheckBox
		Me.check_Color = New System.Windows.Forms.CheckBox
		Me.CMB_Width = New System.Windows.Forms.ComboBox
		Me.TXT_text = New System.Windows.Forms.TextBox
		Me.CMB_Layers = New System.Windows.Forms.ComboBox
		Me.check_text = New System.Windows.Forms.CheckBox
		Me.check_3dheight = New System.Windows.Forms.CheckBox
		Me.check_3delevation = New System.Windows.Forms.CheckBox
		Me.check_penwidth = New System.Windows.Forms.CheckBox
		Me.check_pointtype = New System.Windows.Forms.CheckBox
		Me.check_linetype = New System.Windows.Forms.CheckBox
		Me.check_layer = New System.Windows.Forms.CheckBox
		Me.PColor = New PaletteButton
		Me.LineStylesCombo = New System.Windows.Forms.ComboBox
		Me.PointStylesCombo = New System.Windows.Forms.ComboBox
		Me.Lb_Colorindex = New System.Windows.Forms.Label
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		Me.check_AddToSelected.BackColor = System.Drawing.SystemColors.Control
		Me.check_AddToSelected.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_AddToSelected.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_AddToSelected.Location = New System.Drawing.Point(24, 288)
		Me.check_AddToSelected.Name = "check_AddToSelected"
		Me.check_AddToSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_AddToSelected.Size = New System.Drawing.Size(113, 37)
		Me.check_AddToSelected.TabIndex = 21
		Me.check_AddToSelected.Tag = "FRMFind_check_AddToSelected"
		Me.check_AddToSelected.Text = "Add to the Selected"
		Me.check_AddToSelected.UseVisualStyleBackColor = False
		Me.CMB_OP.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_OP.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_OP.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_OP.Location = New System.Drawing.Point(144, 296)
		Me.CMB_OP.Name = "CMB_OP"
		Me.CMB_OP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_OP.Size = New System.Drawing.Size(73, 21)
		Me.CMB_OP.TabIndex = 22
		Me.CMD_Find.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Find.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Find.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Find.Location = New System.Drawing.Point(232, 296)
		Me.CMD_Find.Name = "CMD_Find"
		Me.CMD_Find.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Find.Size = New System.Drawing.Size(65, 25)
		Me.CMD_Find.TabIndex = 23
		Me.CMD_Find.Tag = "FRMFind_CMD_Find"
		Me.CMD_Find.Text = "Find"
		Me.CMD_Find.UseVisualStyleBackColor = False
		Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Close.Location = New System.Drawing.Point(312, 296)
		Me.CMD_Close.Name = "CMD_Close"
		Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
		Me.CMD_Close.TabIndex = 24
		Me.CMD_Close.Tag = "FRMFind_CMD_Close"
		Me.CMD_Close.Text = "Close"
		Me.CMD_Close.UseVisualStyleBackColor = False
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.check_key)
		Me.Frame1.Controls.Add(Me.TXT_key)
		Me.Frame1.Controls.Add(Me.check_Font)
		Me.Frame1.Controls.Add(Me.CMB_Font)
		Me.Frame1.Controls.Add(Me.TXT_3dHeight)
		Me.Frame1.Controls.Add(Me.TXT_3dElevation)
		Me.Frame1.Controls.Add(Me.CMB_Objects)
		Me.Frame1.Controls.Add(Me.check_Object)
		Me.Frame1.Controls.Add(Me.check_Color)
		Me.Frame1.Controls.Add(Me.CMB_Width)
		Me.Frame1.Controls.Add(Me.TXT_text)
		Me.Frame1.Controls.Add(Me.CMB_Layers)
		Me.Frame1.Controls.Add(Me.check_text)
		Me.Frame1.Controls.Add(Me.check_3dheight)
		Me.Frame1.Controls.Add(Me.check_3delevation)
		Me.Frame1.Controls.Add(Me.check_penwidth)
		Me.Frame1.Controls.Add(Me.check_pointtype)
		Me.Frame1.Controls.Add(Me.check_linetype)
		Me.Frame1.Controls.Add(Me.check_layer)
		Me.Frame1.Controls.Add(Me.PColor)
		Me.Frame1.Controls.Add(Me.LineStylesCombo)
		Me.Frame1.Controls.Add(Me.PointStylesCombo)
		Me.Frame1.Controls.Add(Me.Lb_Colorindex)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(8, 0)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(369, 289)
		Me.Frame1.TabIndex = 25
		Me.Frame1.TabStop = False
		Me.check_key.BackColor = System.Drawing.SystemColors.Control
		Me.check_key.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_key.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_key.Location = New System.Drawing.Point(16, 256)
		Me.check_key.Name = "check_key"
		Me.check_key.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_key.Size = New System.Drawing.Size(97, 17)
		Me.check_key.TabIndex = 27
		Me.check_key.Tag = "FRMFind_check_key"
		Me.check_key.Text = "Key"
		Me.check_key.UseVisualStyleBackColor = False
		Me.TXT_key.AcceptsReturn = True
		Me.TXT_key.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_key.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_key.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_key.Location = New System.Drawing.Point(136, 256)
		Me.TXT_key.MaxLength = 0
		Me.TXT_key.Name = "TXT_key"
		Me.TXT_key.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_key.Size = New System.Drawing.Size(217, 20)
		Me.TXT_key.TabIndex = 20
		Me.check_Font.BackColor = System.Drawing.SystemColors.Control
		Me.check_Font.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_Font.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_Font.Location = New System.Drawing.Point(16, 232)
		Me.check_Font.Name = "check_Font"
		Me.check_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_Font.Size = New System.Drawing.Size(105, 17)
		Me.check_Font.TabIndex = 9
		Me.check_Font.Tag = "FRMFind_check_font"
		Me.check_Font.Text = "Font number"
		Me.check_Font.UseVisualStyleBackColor = False
		Me.CMB_Font.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_Font.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_Font.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_Font.Location = New System.Drawing.Point(136, 232)
		Me.CMB_Font.Name = "CMB_Font"
		Me.CMB_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_Font.Size = New System.Drawing.Size(217, 21)
		Me.CMB_Font.TabIndex = 19
		Me.TXT_3dHeight.AcceptsReturn = True
		Me.TXT_3dHeight.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_3dHeight.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_3dHeight.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_3dHeight.Location = New System.Drawing.Point(136, 184)
		Me.TXT_3dHeight.MaxLength = 0
		Me.TXT_3dHeight.Name = "TXT_3dHeight"
		Me.TXT_3dHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_3dHeight.Size = New System.Drawing.Size(73, 20)
		Me.TXT_3dHeight.TabIndex = 17
		Me.TXT_3dElevation.AcceptsReturn = True
		Me.TXT_3dElevation.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_3dElevation.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_3dElevation.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_3dElevation.Location = New System.Drawing.Point(136, 160)
		Me.TXT_3dElevation.MaxLength = 0
		Me.TXT_3dElevation.Name = "TXT_3dElevation"
		Me.TXT_3dElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_3dElevation.Size = New System.Drawing.Size(73, 20)
		Me.TXT_3dElevation.TabIndex = 16
		Me.CMB_Objects.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_Objects.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_Objects.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_Objects.Location = New System.Drawing.Point(136, 16)
		Me.CMB_Objects.Name = "CMB_Objects"
		Me.CMB_Objects.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_Objects.Size = New System.Drawing.Size(217, 21)
		Me.CMB_Objects.TabIndex = 10
		Me.check_Object.BackColor = System.Drawing.SystemColors.Control
		Me.check_Object.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_Object.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_Object.Location = New System.Drawing.Point(16, 16)
		Me.check_Object.Name = "check_Object"
		Me.check_Object.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_Object.Size = New System.Drawing.Size(105, 17)
		Me.check_Object.TabIndex = 0
		Me.check_Object.Tag = "FRMFind_check_Object"
		Me.check_Object.Text = "Object"
		Me.check_Object.UseVisualStyleBackColor = False
		Me.check_Color.BackColor = System.Drawing.SystemColors.Control
		Me.check_Color.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_Color.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_Color.Location = New System.Drawing.Point(16, 64)
		Me.check_Color.Name = "check_Color"
		Me.check_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_Color.Size = New System.Drawing.Size(105, 17)
		Me.check_Color.TabIndex = 2
		Me.check_Color.Tag = "FRMFind_check_Color"
		Me.check_Color.Text = "Color"
		Me.check_Color.UseVisualStyleBackColor = False
		Me.CMB_Width.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_Width.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_Width.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_Width.Location = New System.Drawing.Point(136, 136)
		Me.CMB_Width.Name = "CMB_Width"
		Me.CMB_Width.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_Width.Size = New System.Drawing.Size(49, 21)
		Me.CMB_Width.TabIndex = 15
		Me.TXT_text.AcceptsReturn = True
		Me.TXT_text.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_text.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_text.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_text.Location = New System.Drawing.Point(136, 208)
		Me.TXT_text.MaxLength = 0
		Me.TXT_text.Name = "TXT_text"
		Me.TXT_text.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_text.Size = New System.Drawing.Size(217, 20)
		Me.TXT_text.TabIndex = 18
		Me.CMB_Layers.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_Layers.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_Layers.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_Layers.Location = New System.Drawing.Point(136, 40)
		Me.CMB_Layers.Name = "CMB_Layers"
		Me.CMB_Layers.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_Layers.Size = New System.Drawing.Size(217, 21)
		Me.CMB_Layers.TabIndex = 11
		Me.check_text.BackColor = System.Drawing.SystemColors.Control
		Me.check_text.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_text.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_text.Location = New System.Drawing.Point(16, 208)
		Me.check_text.Name = "check_text"
		Me.check_text.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_text.Size = New System.Drawing.Size(97, 17)
		Me.check_text.TabIndex = 8
		Me.check_text.Tag = "FRMFind_check_text"
		Me.check_text.Text = "Text"
		Me.check_text.UseVisualStyleBackColor = False
		Me.check_3dheight.BackColor = System.Drawing.SystemColors.Control
		Me.check_3dheight.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_3dheight.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_3dheight.Location = New System.Drawing.Point(16, 184)
		Me.check_3dheight.Name = "check_3dheight"
		Me.check_3dheight.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_3dheight.Size = New System.Drawing.Size(97, 17)
		Me.check_3dheight.TabIndex = 7
		Me.check_3dheight.Tag = "FRMFind_check_3dheight"
		Me.check_3dheight.Text = "3D Height"
		Me.check_3dheight.UseVisualStyleBackColor = False
		Me.check_3delevation.BackColor = System.Drawing.SystemColors.Control
		Me.check_3delevation.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_3delevation.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_3delevation.Location = New System.Drawing.Point(16, 160)
		Me.check_3delevation.Name = "check_3delevation"
		Me.check_3delevation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_3delevation.Size = New System.Drawing.Size(97, 17)
		Me.check_3delevation.TabIndex = 6
		Me.check_3delevation.Tag = "FRMFind_check_3delevation"
		Me.check_3delevation.Text = "3D Elevation"
		Me.check_3delevation.UseVisualStyleBackColor = False
		Me.check_penwidth.BackColor = System.Drawing.SystemColors.Control
		Me.check_penwidth.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_penwidth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_penwidth.Location = New System.Drawing.Point(16, 136)
		Me.check_penwidth.Name = "check_penwidth"
		Me.check_penwidth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_penwidth.Size = New System.Drawing.Size(105, 17)
		Me.check_penwidth.TabIndex = 5
		Me.check_penwidth.Tag = "FRMFind_check_penwidth"
		Me.check_penwidth.Text = "Pen width"
		Me.check_penwidth.UseVisualStyleBackColor = False
		Me.check_pointtype.BackColor = System.Drawing.SystemColors.Control
		Me.check_pointtype.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_pointtype.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_pointtype.Location = New System.Drawing.Point(16, 112)
		Me.check_pointtype.Name = "check_pointtype"
		Me.check_pointtype.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_pointtype.Size = New System.Drawing.Size(105, 17)
		Me.check_pointtype.TabIndex = 4
		Me.check_pointtype.Tag = "FRMFind_check_pointtype"
		Me.check_pointtype.Text = "Point type"
		Me.check_pointtype.UseVisualStyleBackColor = False
		Me.check_linetype.BackColor = System.Drawing.SystemColors.Control
		Me.check_linetype.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_linetype.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_linetype.Location = New System.Drawing.Point(16, 88)
		Me.check_linetype.Name = "check_linetype"
		Me.check_linetype.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_linetype.Size = New System.Drawing.Size(105, 17)
		Me.check_linetype.TabIndex = 3
		Me.check_linetype.Tag = "FRMFind_check_linetype"
		Me.check_linetype.Text = "Line type"
		Me.check_linetype.UseVisualStyleBackColor = False
		Me.check_layer.BackColor = System.Drawing.SystemColors.Control
		Me.check_layer.Cursor = System.Windows.Forms.Cursors.Default
		Me.check_layer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.check_layer.Location = New System.Drawing.Point(16, 40)
		Me.check_layer.Name = "check_layer"
		Me.check_layer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.check_layer.Size = New System.Drawing.Size(105, 17)
		Me.check_layer.TabIndex = 1
		Me.check_layer.Tag = "FRMFind_check_layer"
		Me.check_layer.Text = "Layer"
		Me.check_layer.UseVisualStyleBackColor = False
		Me.PColor.Location = New System.Drawing.Point(136, 64)
		Me.PColor.Name = "PColor"
		Me.PColor.Size = New System.Drawing.Size(20, 20)
		Me.PColor.TabIndex = 12
		Me.PColor.Visible = True
		Me.LineStylesCombo.Location = New System.Drawing.Point(136, 88)
		Me.LineStylesCombo.Name = "LineStylesCombo"
		Me.LineStylesCombo.Size = New System.Drawing.Size(217, 21)
		Me.LineStylesCombo.TabIndex = 13
		Me.PointStylesCombo.Location = New System.Drawing.Point(136, 112)
		Me.PointStylesCombo.Name = "PointStylesCombo"
		Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
		Me.PointStylesCombo.TabIndex = 14
		Me.Lb_Colorindex.BackColor = System.Drawing.SystemColors.Control
		Me.Lb_Colorindex.Cursor = System.Windows.Forms.Cursors.Default
		Me.Lb_Colorindex.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Lb_Colorindex.Location = New System.Drawing.Point(168, 64)
		Me.Lb_Colorindex.Name = "Lb_Colorindex"
		Me.Lb_Colorindex.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Lb_Colorindex.Size = New System.Drawing.Size(177, 17)
		Me.Lb_Colorindex.TabIndex = 26
		Me.Lb_Colorindex.Tag = "FRMFind_Colorindex"
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(384, 328)
		Me.Controls.Add(Me.check_AddToSelected)
		Me.Controls.Add(Me.CMB_OP)
		Me.Controls.Add(Me.CMD_Find)
		Me.Controls.Add(Me.CMD_Close)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FRMFind"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FRMFind_check_Caption"
		Me.Text = "Find"
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class

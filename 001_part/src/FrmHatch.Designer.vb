<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmHatch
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
	Public WithEvents cCyrazo1 As Cyrazo.cCyrazo
	Public WithEvents CMD_Cancel As System.Windows.Forms.Button
	Public WithEvents CMD_OK As System.Windows.Forms.Button
	Public WithEvents Combo_Angle As System.Windows.Forms.ComboBox
	Public WithEvents TXT_Mask As System.Windows.Forms.TextBox
	Public WithEvents Check_Border As System.Windows.Forms.CheckBox
	Public WithEvents Check_Inside As System.Windows.Forms.CheckBox
	Public WithEvents TXT_Distance As System.Windows.Forms.TextBox
	Public WithEvents Label_Mask As System.Windows.Forms.Label
	Public WithEvents Label_Angle As System.Windows.Forms.Label
	Public WithEvents Label_Distance As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHatch))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
Me.cCyrazo1 = New Cyrazo.cCyrazo
Me.CMD_Cancel = New System.Windows.Forms.Button
Me.CMD_OK = New System.Windows.Forms.Button
Me.Frame1 = New System.Windows.Forms.GroupBox
Me.Combo_Angle = New System.Windows.Forms.ComboBox
Me.TXT_Mask = New System.Windows.Forms.TextBox
Me.Check_Border = New System.Windows.Forms.CheckBox
Me.Check_Inside = New System.Windows.Forms.CheckBox
Me.TXT_Distance = New System.Windows.Forms.TextBox
Me.Label_Mask = New System.Windows.Forms.Label
Me.Label_Angle = New System.Windows.Forms.Label
Me.Label_Distance = New System.Windows.Forms.Label
Me.Frame1.SuspendLayout()
Me.SuspendLayout()
'
'cCyrazo1
'
Me.cCyrazo1.AutoRedraw = True
Me.cCyrazo1.BackColor = System.Drawing.Color.White
Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
Me.cCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.FixedSingle
Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.CyrazoSelect
Me.cCyrazo1.ContinueUndo = False
Me.cCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
Me.cCyrazo1.filename = Nothing
Me.cCyrazo1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
Me.cCyrazo1.FontBold = False
Me.cCyrazo1.FontCharset = 161
Me.cCyrazo1.FontItalic = False
Me.cCyrazo1.FontName = "Arial"
Me.cCyrazo1.FontSize = 8
Me.cCyrazo1.FontStrikethrough = False
Me.cCyrazo1.FontUnderline = False
Me.cCyrazo1.ForeColor = System.Drawing.Color.Black
Me.cCyrazo1.IsChanged = False
Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.CyrazoGreek
Me.cCyrazo1.Location = New System.Drawing.Point(2, 8)
Me.cCyrazo1.LockEdit = False
Me.cCyrazo1.Name = "cCyrazo1"
Me.cCyrazo1.PauseCyrazo = False
Me.cCyrazo1.PauseCyrazoEvents = False
Me.cCyrazo1.Pen3DElevetion = 0.0!
Me.cCyrazo1.Pen3DHeight = 3.1!
Me.cCyrazo1.PenColor = CType(0, Short)
Me.cCyrazo1.PenFontNumber = CType(1, Short)
Me.cCyrazo1.PenFontScale = 1.0!
Me.cCyrazo1.PenLayer = CType(0, Short)
Me.cCyrazo1.PenLineStyle = CType(0, Short)
Me.cCyrazo1.PenLineStyleScale = 1.0!
Me.cCyrazo1.PenPointRadius = 0.2!
Me.cCyrazo1.PenPointStyle = CType(0, Short)
Me.cCyrazo1.PenWidth = CType(1, Short)
Me.cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.CyrazoScrollBarsBoth
Me.cCyrazo1.Size = New System.Drawing.Size(146, 133)
Me.cCyrazo1.TabIndex = 0
Me.cCyrazo1.UndoRecorderOn = False
Me.cCyrazo1.UserName = Nothing
Me.cCyrazo1.UserSerialNumber = Nothing
'
'CMD_Cancel
'
Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
Me.CMD_Cancel.Location = New System.Drawing.Point(304, 152)
Me.CMD_Cancel.Name = "CMD_Cancel"
Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CMD_Cancel.Size = New System.Drawing.Size(73, 25)
Me.CMD_Cancel.TabIndex = 5
Me.CMD_Cancel.Tag = "FrmHatch_Cancel"
Me.CMD_Cancel.Text = "Cancel"
Me.CMD_Cancel.UseVisualStyleBackColor = False
'
'CMD_OK
'
Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
Me.CMD_OK.Location = New System.Drawing.Point(224, 152)
Me.CMD_OK.Name = "CMD_OK"
Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CMD_OK.Size = New System.Drawing.Size(73, 25)
Me.CMD_OK.TabIndex = 4
Me.CMD_OK.Tag = "FrmHatch_OK"
Me.CMD_OK.Text = "OK"
Me.CMD_OK.UseVisualStyleBackColor = False
'
'Frame1
'
Me.Frame1.BackColor = System.Drawing.SystemColors.Control
Me.Frame1.Controls.Add(Me.Combo_Angle)
Me.Frame1.Controls.Add(Me.TXT_Mask)
Me.Frame1.Controls.Add(Me.Check_Border)
Me.Frame1.Controls.Add(Me.Check_Inside)
Me.Frame1.Controls.Add(Me.TXT_Distance)
Me.Frame1.Controls.Add(Me.Label_Mask)
Me.Frame1.Controls.Add(Me.Label_Angle)
Me.Frame1.Controls.Add(Me.Label_Distance)
Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame1.Location = New System.Drawing.Point(152, 0)
Me.Frame1.Name = "Frame1"
Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame1.Size = New System.Drawing.Size(225, 145)
Me.Frame1.TabIndex = 6
Me.Frame1.TabStop = False
'
'Combo_Angle
'
Me.Combo_Angle.BackColor = System.Drawing.SystemColors.Window
Me.Combo_Angle.Cursor = System.Windows.Forms.Cursors.Default
Me.Combo_Angle.ForeColor = System.Drawing.SystemColors.WindowText
Me.Combo_Angle.Location = New System.Drawing.Point(120, 40)
Me.Combo_Angle.Name = "Combo_Angle"
Me.Combo_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Combo_Angle.Size = New System.Drawing.Size(97, 21)
Me.Combo_Angle.TabIndex = 11
'
'TXT_Mask
'
Me.TXT_Mask.AcceptsReturn = True
Me.TXT_Mask.BackColor = System.Drawing.SystemColors.Window
Me.TXT_Mask.Cursor = System.Windows.Forms.Cursors.IBeam
Me.TXT_Mask.ForeColor = System.Drawing.SystemColors.WindowText
Me.TXT_Mask.Location = New System.Drawing.Point(120, 112)
Me.TXT_Mask.MaxLength = 0
Me.TXT_Mask.Name = "TXT_Mask"
Me.TXT_Mask.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.TXT_Mask.Size = New System.Drawing.Size(97, 20)
Me.TXT_Mask.TabIndex = 3
'
'Check_Border
'
Me.Check_Border.BackColor = System.Drawing.SystemColors.Control
Me.Check_Border.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
Me.Check_Border.Cursor = System.Windows.Forms.Cursors.Default
Me.Check_Border.ForeColor = System.Drawing.SystemColors.ControlText
Me.Check_Border.Location = New System.Drawing.Point(128, 88)
Me.Check_Border.Name = "Check_Border"
Me.Check_Border.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Check_Border.Size = New System.Drawing.Size(89, 17)
Me.Check_Border.TabIndex = 2
Me.Check_Border.Tag = "FrmHatch_Border"
Me.Check_Border.Text = "Border"
Me.Check_Border.UseVisualStyleBackColor = False
'
'Check_Inside
'
Me.Check_Inside.BackColor = System.Drawing.SystemColors.Control
Me.Check_Inside.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
Me.Check_Inside.Cursor = System.Windows.Forms.Cursors.Default
Me.Check_Inside.ForeColor = System.Drawing.SystemColors.ControlText
Me.Check_Inside.Location = New System.Drawing.Point(128, 64)
Me.Check_Inside.Name = "Check_Inside"
Me.Check_Inside.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Check_Inside.Size = New System.Drawing.Size(89, 17)
Me.Check_Inside.TabIndex = 1
Me.Check_Inside.Tag = "FrmHatch_Inside"
Me.Check_Inside.Text = "Inside"
Me.Check_Inside.UseVisualStyleBackColor = False
'
'TXT_Distance
'
Me.TXT_Distance.AcceptsReturn = True
Me.TXT_Distance.BackColor = System.Drawing.SystemColors.Window
Me.TXT_Distance.Cursor = System.Windows.Forms.Cursors.IBeam
Me.TXT_Distance.ForeColor = System.Drawing.SystemColors.WindowText
Me.TXT_Distance.Location = New System.Drawing.Point(120, 16)
Me.TXT_Distance.MaxLength = 0
Me.TXT_Distance.Name = "TXT_Distance"
Me.TXT_Distance.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.TXT_Distance.Size = New System.Drawing.Size(97, 20)
Me.TXT_Distance.TabIndex = 0
'
'Label_Mask
'
Me.Label_Mask.BackColor = System.Drawing.SystemColors.Control
Me.Label_Mask.Cursor = System.Windows.Forms.Cursors.Default
Me.Label_Mask.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label_Mask.Location = New System.Drawing.Point(8, 112)
Me.Label_Mask.Name = "Label_Mask"
Me.Label_Mask.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label_Mask.Size = New System.Drawing.Size(97, 17)
Me.Label_Mask.TabIndex = 10
Me.Label_Mask.Tag = "FrmHatch_Mask"
Me.Label_Mask.Text = "Mask"
Me.Label_Mask.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'Label_Angle
'
Me.Label_Angle.BackColor = System.Drawing.SystemColors.Control
Me.Label_Angle.Cursor = System.Windows.Forms.Cursors.Default
Me.Label_Angle.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label_Angle.Location = New System.Drawing.Point(8, 40)
Me.Label_Angle.Name = "Label_Angle"
Me.Label_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label_Angle.Size = New System.Drawing.Size(97, 17)
Me.Label_Angle.TabIndex = 9
Me.Label_Angle.Tag = "FrmHatch_Angle"
Me.Label_Angle.Text = "Angle"
Me.Label_Angle.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'Label_Distance
'
Me.Label_Distance.BackColor = System.Drawing.SystemColors.Control
Me.Label_Distance.Cursor = System.Windows.Forms.Cursors.Default
Me.Label_Distance.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label_Distance.Location = New System.Drawing.Point(8, 16)
Me.Label_Distance.Name = "Label_Distance"
Me.Label_Distance.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label_Distance.Size = New System.Drawing.Size(97, 17)
Me.Label_Distance.TabIndex = 7
Me.Label_Distance.Tag = "FrmHatch_Distance"
Me.Label_Distance.Text = "Distance"
Me.Label_Distance.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'FrmHatch
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Control
Me.ClientSize = New System.Drawing.Size(383, 182)
Me.Controls.Add(Me.cCyrazo1)
Me.Controls.Add(Me.CMD_Cancel)
Me.Controls.Add(Me.CMD_OK)
Me.Controls.Add(Me.Frame1)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.KeyPreview = True
Me.Location = New System.Drawing.Point(3, 22)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "FrmHatch"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
Me.Tag = "FrmHatch_Caption"
Me.Text = "Hatch"
Me.Frame1.ResumeLayout(False)
Me.Frame1.PerformLayout()
Me.ResumeLayout(False)

End Sub
#End Region 
End Class

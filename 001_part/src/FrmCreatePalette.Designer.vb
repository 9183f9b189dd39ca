<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCreatePalette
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
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents CMD_Close As System.Windows.Forms.Button
	Public WithEvents CMD_SAVE_AS As System.Windows.Forms.Button
	Public WithEvents CMD_NEW As System.Windows.Forms.Button
	Public WithEvents CMD_OPEN As System.Windows.Forms.Button
	Public WithEvents _picColor_0 As System.Windows.Forms.PictureBox
	Public WithEvents picContainer As System.Windows.Forms.Panel
	Public WithEvents cColorPicker1 As System.Windows.Forms.ColorDialog
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public WithEvents picColor As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCreatePalette))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CMD_SAVE_AS = New System.Windows.Forms.Button
		Me.CMD_NEW = New System.Windows.Forms.Button
		Me.CMD_OPEN = New System.Windows.Forms.Button
		Me.Text1 = New System.Windows.Forms.TextBox
		Me.CMD_Close = New System.Windows.Forms.Button
		Me.picContainer = New System.Windows.Forms.Panel
		Me._picColor_0 = New System.Windows.Forms.PictureBox
		Me.cColorPicker1 = New System.Windows.Forms.ColorDialog
		Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
		Me.picColor = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(components)
		Me.picContainer.SuspendLayout()
		CType(Me._picColor_0, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picColor, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.CMD_SAVE_AS.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_SAVE_AS.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_SAVE_AS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_SAVE_AS.Image = CType(resources.GetObject("CMD_SAVE_AS.Image"), System.Drawing.Image)
		Me.CMD_SAVE_AS.Location = New System.Drawing.Point(83, 5)
		Me.CMD_SAVE_AS.Name = "CMD_SAVE_AS"
		Me.CMD_SAVE_AS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_SAVE_AS.Size = New System.Drawing.Size(32, 32)
		Me.CMD_SAVE_AS.TabIndex = 5
		Me.CMD_SAVE_AS.Tag = "FrmCreatePalette_CMD_SAVE_AS"
		Me.CMD_SAVE_AS.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.CMD_SAVE_AS, "Save As...")
		Me.CMD_SAVE_AS.UseVisualStyleBackColor = False
		Me.CMD_NEW.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_NEW.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_NEW.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_NEW.Image = CType(resources.GetObject("CMD_NEW.Image"), System.Drawing.Image)
		Me.CMD_NEW.Location = New System.Drawing.Point(8, 5)
		Me.CMD_NEW.Name = "CMD_NEW"
		Me.CMD_NEW.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_NEW.Size = New System.Drawing.Size(32, 32)
		Me.CMD_NEW.TabIndex = 4
		Me.CMD_NEW.Tag = "FrmCreatePalette_CMD_NEW"
		Me.CMD_NEW.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.CMD_NEW, "New")
		Me.CMD_NEW.UseVisualStyleBackColor = False
		Me.CMD_OPEN.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OPEN.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OPEN.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OPEN.Image = CType(resources.GetObject("CMD_OPEN.Image"), System.Drawing.Image)
		Me.CMD_OPEN.Location = New System.Drawing.Point(40, 5)
		Me.CMD_OPEN.Name = "CMD_OPEN"
		Me.CMD_OPEN.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OPEN.Size = New System.Drawing.Size(32, 32)
		Me.CMD_OPEN.TabIndex = 3
		Me.CMD_OPEN.Tag = "FrmCreatePalette_CMD_OPEN"
		Me.CMD_OPEN.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.CMD_OPEN, "Open")
		Me.CMD_OPEN.UseVisualStyleBackColor = False
		Me.Text1.AcceptsReturn = True
		Me.Text1.BackColor = System.Drawing.SystemColors.Menu
		Me.Text1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text1.Location = New System.Drawing.Point(147, 8)
		Me.Text1.MaxLength = 0
		Me.Text1.Name = "Text1"
		Me.Text1.ReadOnly = True
		Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
		Me.Text1.Size = New System.Drawing.Size(129, 13)
		Me.Text1.TabIndex = 7
		Me.Text1.WordWrap = False
		Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Close.Location = New System.Drawing.Point(7, 430)
		Me.CMD_Close.Name = "CMD_Close"
		Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
		Me.CMD_Close.TabIndex = 6
		Me.CMD_Close.Tag = "FrmCreatePalette_CMD_Close"
		Me.CMD_Close.Text = "Close"
		Me.CMD_Close.UseVisualStyleBackColor = False
		Me.picContainer.BackColor = System.Drawing.SystemColors.AppWorkspace
		Me.picContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.picContainer.Controls.Add(Me._picColor_0)
		Me.picContainer.Cursor = System.Windows.Forms.Cursors.Default
		Me.picContainer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picContainer.Location = New System.Drawing.Point(8, 40)
		Me.picContainer.Name = "picContainer"
		Me.picContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picContainer.Size = New System.Drawing.Size(384, 384)
		Me.picContainer.TabIndex = 0
		Me.picContainer.TabStop = True
		Me._picColor_0.BackColor = System.Drawing.SystemColors.Control
		Me._picColor_0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me._picColor_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._picColor_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picColor.SetIndex(Me._picColor_0, CType(0, Short))
		Me._picColor_0.Location = New System.Drawing.Point(0, 0)
		Me._picColor_0.Name = "_picColor_0"
		Me._picColor_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._picColor_0.Size = New System.Drawing.Size(24, 24)
		Me._picColor_0.TabIndex = 1
		Me._picColor_0.TabStop = False
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(400, 464)
		Me.Controls.Add(Me.Text1)
		Me.Controls.Add(Me.CMD_Close)
		Me.Controls.Add(Me.CMD_SAVE_AS)
		Me.Controls.Add(Me.CMD_NEW)
		Me.Controls.Add(Me.CMD_OPEN)
		Me.Controls.Add(Me.picContainer)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmCreatePalette"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FrmCreatePalette_Caption"
		Me.Text = "Color palettes"
		Me.picContainer.ResumeLayout(False)
		CType(Me._picColor_0, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picColor, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class

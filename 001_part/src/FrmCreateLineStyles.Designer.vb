<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCreateLineStyles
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
	Public WithEvents CMD_Apply As System.Windows.Forms.Button
	Public WithEvents cCyrazo1 As Cyrazo.cCyrazo
	Public WithEvents TXT_Style As System.Windows.Forms.TextBox
	Public WithEvents CMD_Close As System.Windows.Forms.Button
	Public WithEvents CMD_SAVE_AS As System.Windows.Forms.Button
	Public WithEvents CMD_NEW As System.Windows.Forms.Button
	Public WithEvents CMD_OPEN As System.Windows.Forms.Button
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents List1 As System.Windows.Forms.ListBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCreateLineStyles))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.CMD_SAVE_AS = New System.Windows.Forms.Button
		Me.CMD_NEW = New System.Windows.Forms.Button
		Me.CMD_OPEN = New System.Windows.Forms.Button
		Me.CMD_Apply = New System.Windows.Forms.Button
		Me.cCyrazo1 = New Cyrazo.cCyrazo
		Me.TXT_Style = New System.Windows.Forms.TextBox
		Me.CMD_Close = New System.Windows.Forms.Button
		Me.Text1 = New System.Windows.Forms.TextBox
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.List1 = New System.Windows.Forms.ListBox
		Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		Me.CMD_SAVE_AS.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_SAVE_AS.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_SAVE_AS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_SAVE_AS.Image = CType(resources.GetObject("CMD_SAVE_AS.Image"), System.Drawing.Image)
		Me.CMD_SAVE_AS.Location = New System.Drawing.Point(81, 5)
		Me.CMD_SAVE_AS.Name = "CMD_SAVE_AS"
		Me.CMD_SAVE_AS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_SAVE_AS.Size = New System.Drawing.Size(32, 32)
		Me.CMD_SAVE_AS.TabIndex = 5
		Me.CMD_SAVE_AS.Tag = "FrmCreateLineStyles_CMD_SAVE_AS"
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
		Me.CMD_NEW.Tag = "FrmCreateLineStyles_CMD_NEW"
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
		Me.CMD_OPEN.Tag = "FrmCreateLineStyles_CMD_OPEN"
		Me.CMD_OPEN.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.CMD_OPEN, "Open")
		Me.CMD_OPEN.UseVisualStyleBackColor = False
		Me.CMD_Apply.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Apply.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Apply.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Apply.Image = CType(resources.GetObject("CMD_Apply.Image"), System.Drawing.Image)
		Me.CMD_Apply.Location = New System.Drawing.Point(335, 252)
		Me.CMD_Apply.Name = "CMD_Apply"
		Me.CMD_Apply.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Apply.Size = New System.Drawing.Size(25, 25)
		Me.CMD_Apply.TabIndex = 9
		Me.CMD_Apply.UseVisualStyleBackColor = False
		Me.cCyrazo1.AutoRedraw = True
		Me.cCyrazo1.BackColor = System.Drawing.Color.White
		Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
		Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
		Me.cCyrazo1.BorderStyle = 0
		Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.ftfREDRAW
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
		Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.aLAGLisp
		Me.cCyrazo1.Location = New System.Drawing.Point(8, 281)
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
		Me.cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.afScrollBarsBoth
		Me.cCyrazo1.Size = New System.Drawing.Size(353, 81)
		Me.cCyrazo1.TabIndex = 0
		Me.cCyrazo1.UndoRecorderOn = False
		Me.cCyrazo1.UserName = Nothing
		Me.cCyrazo1.UserSerialNumber = Nothing
		Me.TXT_Style.AcceptsReturn = True
		Me.TXT_Style.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Style.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Style.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_Style.Location = New System.Drawing.Point(8, 254)
		Me.TXT_Style.MaxLength = 0
		Me.TXT_Style.Name = "TXT_Style"
		Me.TXT_Style.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Style.Size = New System.Drawing.Size(321, 20)
		Me.TXT_Style.TabIndex = 7
		Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Close.Location = New System.Drawing.Point(8, 368)
		Me.CMD_Close.Name = "CMD_Close"
		Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
		Me.CMD_Close.TabIndex = 6
		Me.CMD_Close.Tag = "FrmCreateLineStyles_CMD_Close"
		Me.CMD_Close.Text = "Close"
		Me.CMD_Close.UseVisualStyleBackColor = False
		Me.Text1.AcceptsReturn = True
		Me.Text1.BackColor = System.Drawing.SystemColors.Menu
		Me.Text1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text1.Location = New System.Drawing.Point(149, 8)
		Me.Text1.MaxLength = 0
		Me.Text1.Name = "Text1"
		Me.Text1.ReadOnly = True
		Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
		Me.Text1.Size = New System.Drawing.Size(212, 13)
		Me.Text1.TabIndex = 2
		Me.Text1.WordWrap = False
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.List1)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(8, 32)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(353, 216)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.List1.BackColor = System.Drawing.SystemColors.Window
		Me.List1.Cursor = System.Windows.Forms.Cursors.Default
		Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.List1.Location = New System.Drawing.Point(8, 11)
		Me.List1.Name = "List1"
		Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.List1.Size = New System.Drawing.Size(337, 199)
		Me.List1.TabIndex = 1
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(372, 398)
		Me.Controls.Add(Me.CMD_Apply)
		Me.Controls.Add(Me.cCyrazo1)
		Me.Controls.Add(Me.TXT_Style)
		Me.Controls.Add(Me.CMD_Close)
		Me.Controls.Add(Me.CMD_SAVE_AS)
		Me.Controls.Add(Me.CMD_NEW)
		Me.Controls.Add(Me.CMD_OPEN)
		Me.Controls.Add(Me.Text1)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmCreateLineStyles"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FrmCreateLineStyles_Caption"
		Me.Frame1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
#End Region 
End Class

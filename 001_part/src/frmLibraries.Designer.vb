<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLibraries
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
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents TXT_Scale As System.Windows.Forms.TextBox
	Public WithEvents TXT_Angle As System.Windows.Forms.TextBox
	Public WithEvents cmdFolderBrowser As System.Windows.Forms.Button
	Public WithEvents cmdZoomExtends As System.Windows.Forms.Button
	Public WithEvents cmdZoomWindow As System.Windows.Forms.Button
	Public WithEvents cmdZoomPrev As System.Windows.Forms.Button
	Public WithEvents cmdZoomAll As System.Windows.Forms.Button
	Public WithEvents tvwDirs As System.Windows.Forms.TreeView
	Public WithEvents cCyrazo1 As Cyrazo.cCyrazo
	Public WithEvents Label_Scale As System.Windows.Forms.Label
	Public WithEvents Label_Angle As System.Windows.Forms.Label
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Public FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLibraries))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TXT_Scale = New System.Windows.Forms.TextBox()
        Me.TXT_Angle = New System.Windows.Forms.TextBox()
        Me.cmdFolderBrowser = New System.Windows.Forms.Button()
        Me.cmdZoomExtends = New System.Windows.Forms.Button()
        Me.cmdZoomWindow = New System.Windows.Forms.Button()
        Me.cmdZoomPrev = New System.Windows.Forms.Button()
        Me.cmdZoomAll = New System.Windows.Forms.Button()
        Me.tvwDirs = New System.Windows.Forms.TreeView()
        Me.cCyrazo1 = New Cyrazo.cCyrazo()
        Me.Label_Scale = New System.Windows.Forms.Label()
        Me.Label_Angle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(480, 296)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(65, 25)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Tag = "FrmInsertBlock_OK"
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(552, 296)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(65, 25)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Tag = "FrmInsertBlock_Cancel"
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'TXT_Scale
        '
        Me.TXT_Scale.AcceptsReturn = True
        Me.TXT_Scale.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Scale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Scale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Scale.Location = New System.Drawing.Point(548, 64)
        Me.TXT_Scale.MaxLength = 0
        Me.TXT_Scale.Name = "TXT_Scale"
        Me.TXT_Scale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Scale.Size = New System.Drawing.Size(65, 20)
        Me.TXT_Scale.TabIndex = 9
        Me.TXT_Scale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_Angle
        '
        Me.TXT_Angle.AcceptsReturn = True
        Me.TXT_Angle.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Angle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Angle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Angle.Location = New System.Drawing.Point(548, 40)
        Me.TXT_Angle.MaxLength = 0
        Me.TXT_Angle.Name = "TXT_Angle"
        Me.TXT_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Angle.Size = New System.Drawing.Size(65, 20)
        Me.TXT_Angle.TabIndex = 8
        Me.TXT_Angle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdFolderBrowser
        '
        Me.cmdFolderBrowser.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFolderBrowser.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFolderBrowser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFolderBrowser.Image = CType(resources.GetObject("cmdFolderBrowser.Image"), System.Drawing.Image)
        Me.cmdFolderBrowser.Location = New System.Drawing.Point(8, 8)
        Me.cmdFolderBrowser.Name = "cmdFolderBrowser"
        Me.cmdFolderBrowser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFolderBrowser.Size = New System.Drawing.Size(25, 25)
        Me.cmdFolderBrowser.TabIndex = 7
        Me.cmdFolderBrowser.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdFolderBrowser.UseVisualStyleBackColor = False
        '
        'cmdZoomExtends
        '
        Me.cmdZoomExtends.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZoomExtends.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZoomExtends.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZoomExtends.Image = CType(resources.GetObject("cmdZoomExtends.Image"), System.Drawing.Image)
        Me.cmdZoomExtends.Location = New System.Drawing.Point(344, 8)
        Me.cmdZoomExtends.Name = "cmdZoomExtends"
        Me.cmdZoomExtends.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZoomExtends.Size = New System.Drawing.Size(25, 25)
        Me.cmdZoomExtends.TabIndex = 6
        Me.cmdZoomExtends.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZoomExtends.UseVisualStyleBackColor = False
        '
        'cmdZoomWindow
        '
        Me.cmdZoomWindow.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZoomWindow.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZoomWindow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZoomWindow.Image = CType(resources.GetObject("cmdZoomWindow.Image"), System.Drawing.Image)
        Me.cmdZoomWindow.Location = New System.Drawing.Point(248, 8)
        Me.cmdZoomWindow.Name = "cmdZoomWindow"
        Me.cmdZoomWindow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZoomWindow.Size = New System.Drawing.Size(25, 25)
        Me.cmdZoomWindow.TabIndex = 5
        Me.cmdZoomWindow.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZoomWindow.UseVisualStyleBackColor = False
        '
        'cmdZoomPrev
        '
        Me.cmdZoomPrev.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZoomPrev.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZoomPrev.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZoomPrev.Image = CType(resources.GetObject("cmdZoomPrev.Image"), System.Drawing.Image)
        Me.cmdZoomPrev.Location = New System.Drawing.Point(280, 8)
        Me.cmdZoomPrev.Name = "cmdZoomPrev"
        Me.cmdZoomPrev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZoomPrev.Size = New System.Drawing.Size(25, 25)
        Me.cmdZoomPrev.TabIndex = 4
        Me.cmdZoomPrev.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZoomPrev.UseVisualStyleBackColor = False
        '
        'cmdZoomAll
        '
        Me.cmdZoomAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZoomAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZoomAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZoomAll.Image = CType(resources.GetObject("cmdZoomAll.Image"), System.Drawing.Image)
        Me.cmdZoomAll.Location = New System.Drawing.Point(312, 8)
        Me.cmdZoomAll.Name = "cmdZoomAll"
        Me.cmdZoomAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZoomAll.Size = New System.Drawing.Size(25, 25)
        Me.cmdZoomAll.TabIndex = 3
        Me.cmdZoomAll.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZoomAll.UseVisualStyleBackColor = False
        '
        'tvwDirs
        '
        Me.tvwDirs.Location = New System.Drawing.Point(8, 40)
        Me.tvwDirs.Name = "tvwDirs"
        Me.tvwDirs.Size = New System.Drawing.Size(233, 241)
        Me.tvwDirs.TabIndex = 0
        '
        'cCyrazo1
        '
        Me.cCyrazo1.AutoRedraw = True
        Me.cCyrazo1.BackColor = System.Drawing.Color.White
        Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
        Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.None
        Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.Cyrazo_Suspend
        Me.cCyrazo1.ContinueUndo = False
        Me.cCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cCyrazo1.filename = Nothing
        Me.cCyrazo1.Font = New Drawing.Font("Arial", 8.0!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.cCyrazo1.FontBold = False
        Me.cCyrazo1.FontCharset = 161
        Me.cCyrazo1.FontItalic = False
        Me.cCyrazo1.FontName = "Arial"
        Me.cCyrazo1.FontSize = 8
        Me.cCyrazo1.FontStrikethrough = False
        Me.cCyrazo1.FontUnderline = False
        Me.cCyrazo1.ForeColor = System.Drawing.Color.Black
        Me.cCyrazo1.IsChanged = False
        Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.Cyrazo_English
        Me.cCyrazo1.Location = New System.Drawing.Point(248, 40)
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
        Me.cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.Both
        Me.cCyrazo1.Size = New System.Drawing.Size(242, 241)
        Me.cCyrazo1.TabIndex = 0
        Me.cCyrazo1.UndoRecorderOn = False
        Me.cCyrazo1.UserName = Nothing
        Me.cCyrazo1.UserSerialNumber = Nothing
        '
        'Label_Scale
        '
        Me.Label_Scale.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Scale.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Scale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Scale.Location = New System.Drawing.Point(496, 64)
        Me.Label_Scale.Name = "Label_Scale"
        Me.Label_Scale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Scale.Size = New System.Drawing.Size(49, 17)
        Me.Label_Scale.TabIndex = 11
        Me.Label_Scale.Tag = "FrmInsertBlock_Scale"
        Me.Label_Scale.Text = "Scale"
        Me.Label_Scale.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_Angle
        '
        Me.Label_Angle.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Angle.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Angle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Angle.Location = New System.Drawing.Point(496, 40)
        Me.Label_Angle.Name = "Label_Angle"
        Me.Label_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Angle.Size = New System.Drawing.Size(49, 17)
        Me.Label_Angle.TabIndex = 10
        Me.Label_Angle.Tag = "FrmInsertBlock_Angle"
        Me.Label_Angle.Text = "Angle"
        Me.Label_Angle.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New Drawing.Font("Tahoma", 8.25!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(8, 296)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(449, 25)
        Me.lblTitle.TabIndex = 2
        '
        'frmLibraries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(622, 330)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.TXT_Scale)
        Me.Controls.Add(Me.TXT_Angle)
        Me.Controls.Add(Me.cmdFolderBrowser)
        Me.Controls.Add(Me.cmdZoomExtends)
        Me.Controls.Add(Me.cmdZoomWindow)
        Me.Controls.Add(Me.cmdZoomPrev)
        Me.Controls.Add(Me.cmdZoomAll)
        Me.Controls.Add(Me.tvwDirs)
        Me.Controls.Add(Me.cCyrazo1)
        Me.Controls.Add(Me.Label_Scale)
        Me.Controls.Add(Me.Label_Angle)
        Me.Controls.Add(Me.lblTitle)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLibraries"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Libraries"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class

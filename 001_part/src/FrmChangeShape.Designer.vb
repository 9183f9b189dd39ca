<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmChangeShape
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
    Public WithEvents CMD_OpenFile As System.Windows.Forms.Button
    Public WithEvents TXT_Scale As System.Windows.Forms.TextBox
    Public WithEvents TXT_Angle As System.Windows.Forms.TextBox
    Public WithEvents cCyrazo1 As Cyrazo.cCyrazo
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents CMB_CyrazoShapes As System.Windows.Forms.ComboBox
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public WithEvents Label_SelectShapeFile As System.Windows.Forms.Label
    Public WithEvents Label_Scale As System.Windows.Forms.Label
    Public WithEvents Label_Angle As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChangeShape))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.CMD_OpenFile = New System.Windows.Forms.Button
		Me.TXT_Scale = New System.Windows.Forms.TextBox
		Me.TXT_Angle = New System.Windows.Forms.TextBox
        Me.cCyrazo1 = New Cyrazo.cCyrazo
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.CMB_CyrazoShapes = New System.Windows.Forms.ComboBox
		Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
		Me.Label_SelectShapeFile = New System.Windows.Forms.Label
		Me.Label_Scale = New System.Windows.Forms.Label
		Me.Label_Angle = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.CMD_OpenFile.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OpenFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OpenFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OpenFile.Location = New System.Drawing.Point(200, 192)
		Me.CMD_OpenFile.Name = "CMD_OpenFile"
		Me.CMD_OpenFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OpenFile.Size = New System.Drawing.Size(25, 25)
		Me.CMD_OpenFile.TabIndex = 8
		Me.CMD_OpenFile.Text = "..."
		Me.CMD_OpenFile.UseVisualStyleBackColor = False
		Me.TXT_Scale.AcceptsReturn = True
		Me.TXT_Scale.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Scale.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Scale.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_Scale.Location = New System.Drawing.Point(304, 32)
		Me.TXT_Scale.MaxLength = 0
		Me.TXT_Scale.Name = "TXT_Scale"
		Me.TXT_Scale.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Scale.Size = New System.Drawing.Size(65, 20)
		Me.TXT_Scale.TabIndex = 6
		Me.TXT_Scale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.TXT_Angle.AcceptsReturn = True
		Me.TXT_Angle.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Angle.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Angle.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_Angle.Location = New System.Drawing.Point(304, 8)
		Me.TXT_Angle.MaxLength = 0
		Me.TXT_Angle.Name = "TXT_Angle"
		Me.TXT_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Angle.Size = New System.Drawing.Size(65, 20)
		Me.TXT_Angle.TabIndex = 4
		Me.TXT_Angle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.cCyrazo1.AutoRedraw = True
		Me.cCyrazo1.BackColor = System.Drawing.Color.White
		Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
		Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.None
        Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.PanZoomWindowCommand
        Me.cCyrazo1.ContinueUndo = False
		Me.cCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
		Me.cCyrazo1.filename = CType(Nothing, String)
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
        Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.English
		Me.cCyrazo1.Location = New System.Drawing.Point(2, 2)
		Me.cCyrazo1.LockEdit = False
		Me.cCyrazo1.Name = "cCyrazo1"
		Me.cCyrazo1.PauseCyrazo = False
		Me.cCyrazo1.PauseCyrazoEvents = False
		Me.cCyrazo1.Pen3DElevetion = CType(0, Single)
		Me.cCyrazo1.Pen3DHeight = CType(3.1, Single)
		Me.cCyrazo1.PenColor = CType(0, Short)
		Me.cCyrazo1.PenFontNumber = CType(1, Short)
		Me.cCyrazo1.PenFontScale = CType(1, Single)
		Me.cCyrazo1.PenLayer = CType(0, Short)
		Me.cCyrazo1.PenLineStyle = CType(0, Short)
		Me.cCyrazo1.PenLineStyleScale = CType(1, Single)
		Me.cCyrazo1.PenPointRadius = CType(0.2, Single)
		Me.cCyrazo1.PenPointStyle = CType(0, Short)
		Me.cCyrazo1.PenWidth = CType(1, Short)
        Me.cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.Both
		Me.cCyrazo1.Size = New System.Drawing.Size(226, 186)
		Me.cCyrazo1.TabIndex = 0
		Me.cCyrazo1.UndoRecorderOn = False
		Me.cCyrazo1.UserName = CType(Nothing, String)
		Me.cCyrazo1.UserSerialNumber = CType(Nothing, String)
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(232, 224)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(65, 25)
		Me.cmdOK.TabIndex = 2
		Me.cmdOK.Tag = "FrmChangeShape_OK"
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(304, 224)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(65, 25)
		Me.cmdCancel.TabIndex = 1
		Me.cmdCancel.Tag = "FrmChangeShape_Cancel"
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		Me.CMB_CyrazoShapes.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_CyrazoShapes.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_CyrazoShapes.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_CyrazoShapes.Location = New System.Drawing.Point(8, 224)
		Me.CMB_CyrazoShapes.Name = "CMB_CyrazoShapes"
		Me.CMB_CyrazoShapes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_CyrazoShapes.Size = New System.Drawing.Size(217, 21)
		Me.CMB_CyrazoShapes.TabIndex = 0
		Me.Label_SelectShapeFile.BackColor = System.Drawing.SystemColors.Control
		Me.Label_SelectShapeFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_SelectShapeFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_SelectShapeFile.Location = New System.Drawing.Point(8, 200)
		Me.Label_SelectShapeFile.Name = "Label_SelectShapeFile"
		Me.Label_SelectShapeFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_SelectShapeFile.Size = New System.Drawing.Size(185, 17)
		Me.Label_SelectShapeFile.TabIndex = 9
		Me.Label_SelectShapeFile.Tag = "FrmChangeShape_SelectShapeFile"
		Me.Label_SelectShapeFile.Text = "Select shape file:"
		Me.Label_SelectShapeFile.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.Label_Scale.BackColor = System.Drawing.SystemColors.Control
		Me.Label_Scale.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_Scale.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_Scale.Location = New System.Drawing.Point(240, 32)
		Me.Label_Scale.Name = "Label_Scale"
		Me.Label_Scale.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_Scale.Size = New System.Drawing.Size(57, 17)
		Me.Label_Scale.TabIndex = 7
		Me.Label_Scale.Tag = "FrmChangeShape_Scale"
		Me.Label_Scale.Text = "Scale"
		Me.Label_Scale.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.Label_Angle.BackColor = System.Drawing.SystemColors.Control
		Me.Label_Angle.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_Angle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_Angle.Location = New System.Drawing.Point(240, 8)
		Me.Label_Angle.Name = "Label_Angle"
		Me.Label_Angle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_Angle.Size = New System.Drawing.Size(57, 17)
		Me.Label_Angle.TabIndex = 5
		Me.Label_Angle.Tag = "FrmChangeShape_Angle"
		Me.Label_Angle.Text = "Angle"
		Me.Label_Angle.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(374, 255)
        Me.Controls.Add(Me.CMD_OpenFile)
		Me.Controls.Add(Me.TXT_Scale)
		Me.Controls.Add(Me.TXT_Angle)
		Me.Controls.Add(Me.cCyrazo1)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.CMB_CyrazoShapes)
		Me.Controls.Add(Me.Label_SelectShapeFile)
		Me.Controls.Add(Me.Label_Scale)
		Me.Controls.Add(Me.Label_Angle)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmChangeShape"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FrmShape_Caption"
		Me.Text = "Change Shape"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class

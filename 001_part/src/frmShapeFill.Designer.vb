Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmShapeFill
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
  Public WithEvents CMB_CYRAZOPattern As System.Windows.Forms.ComboBox
  Public WithEvents CMB_AcadPattern As System.Windows.Forms.ComboBox
  Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
  Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
  Public WithEvents CMD_OpenFile As System.Windows.Forms.Button
  Public WithEvents CMB_Patterns As System.Windows.Forms.ComboBox
  Public WithEvents cmdCancel As System.Windows.Forms.Button
  Public WithEvents cmdOK As System.Windows.Forms.Button
  Public WithEvents CMB_FillType As System.Windows.Forms.ComboBox
  Public WithEvents PBForeColor As PaletteButton
  Public WithEvents PBBackColor As PaletteButton
  Public WithEvents UDPatternScale As UpDownControl
  Public WithEvents lblPatternScale As System.Windows.Forms.Label
  Public WithEvents lblAcadPattern As System.Windows.Forms.Label
  Public WithEvents lblSelectPatFile As System.Windows.Forms.Label
  Public WithEvents lblPattern As System.Windows.Forms.Label
  Public WithEvents lblBackColor As System.Windows.Forms.Label
  Public WithEvents lblForeColor As System.Windows.Forms.Label
  Public WithEvents lblSelectFillTyle As System.Windows.Forms.Label
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShapeFill))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
    Me.CMB_CYRAZOPattern = New System.Windows.Forms.ComboBox
    Me.CMB_AcadPattern = New System.Windows.Forms.ComboBox
    Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
    Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
    Me.CMD_OpenFile = New System.Windows.Forms.Button
    Me.CMB_Patterns = New System.Windows.Forms.ComboBox
    Me.cmdCancel = New System.Windows.Forms.Button
    Me.cmdOK = New System.Windows.Forms.Button
    Me.CMB_FillType = New System.Windows.Forms.ComboBox
    Me.cCyrazo1 = New Cyrazo.cCyrazo
    Me.PBForeColor = New PaletteButton
    Me.PBBackColor = New PaletteButton
    Me.UDPatternScale = New UpDownControl
    Me.lblPatternScale = New System.Windows.Forms.Label
    Me.lblAcadPattern = New System.Windows.Forms.Label
    Me.lblSelectPatFile = New System.Windows.Forms.Label
    Me.lblPattern = New System.Windows.Forms.Label
    Me.lblBackColor = New System.Windows.Forms.Label
    Me.lblForeColor = New System.Windows.Forms.Label
    Me.lblSelectFillTyle = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    'CMB_CYRAZOPattern
    '
    Me.CMB_CYRAZOPattern.BackColor = System.Drawing.SystemColors.Window
    Me.CMB_CYRAZOPattern.Cursor = System.Windows.Forms.Cursors.Default
    Me.CMB_CYRAZOPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CMB_CYRAZOPattern.ForeColor = System.Drawing.SystemColors.WindowText
    Me.CMB_CYRAZOPattern.Location = New System.Drawing.Point(400, 248)
    Me.CMB_CYRAZOPattern.Name = "CMB_CYRAZOPattern"
    Me.CMB_CYRAZOPattern.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.CMB_CYRAZOPattern.Size = New System.Drawing.Size(145, 21)
    Me.CMB_CYRAZOPattern.TabIndex = 17
    '
    'CMB_AcadPattern
    '
    Me.CMB_AcadPattern.BackColor = System.Drawing.SystemColors.Window
    Me.CMB_AcadPattern.Cursor = System.Windows.Forms.Cursors.Default
    Me.CMB_AcadPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CMB_AcadPattern.ForeColor = System.Drawing.SystemColors.WindowText
    Me.CMB_AcadPattern.Location = New System.Drawing.Point(400, 192)
    Me.CMB_AcadPattern.Name = "CMB_AcadPattern"
    Me.CMB_AcadPattern.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.CMB_AcadPattern.Size = New System.Drawing.Size(145, 21)
    Me.CMB_AcadPattern.TabIndex = 13
    '
    'CMD_OpenFile
    '
    Me.CMD_OpenFile.BackColor = System.Drawing.SystemColors.Control
    Me.CMD_OpenFile.Cursor = System.Windows.Forms.Cursors.Default
    Me.CMD_OpenFile.ForeColor = System.Drawing.SystemColors.ControlText
    Me.CMD_OpenFile.Location = New System.Drawing.Point(488, 144)
    Me.CMD_OpenFile.Name = "CMD_OpenFile"
    Me.CMD_OpenFile.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.CMD_OpenFile.Size = New System.Drawing.Size(25, 17)
    Me.CMD_OpenFile.TabIndex = 11
    Me.CMD_OpenFile.Text = "..."
    Me.CMD_OpenFile.UseVisualStyleBackColor = False
    '
    'CMB_Patterns
    '
    Me.CMB_Patterns.BackColor = System.Drawing.SystemColors.Window
    Me.CMB_Patterns.Cursor = System.Windows.Forms.Cursors.Default
    Me.CMB_Patterns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CMB_Patterns.ForeColor = System.Drawing.SystemColors.WindowText
    Me.CMB_Patterns.Location = New System.Drawing.Point(488, 120)
    Me.CMB_Patterns.Name = "CMB_Patterns"
    Me.CMB_Patterns.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.CMB_Patterns.Size = New System.Drawing.Size(49, 21)
    Me.CMB_Patterns.TabIndex = 10
    '
    'cmdCancel
    '
    Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
    Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdCancel.Location = New System.Drawing.Point(464, 280)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdCancel.Size = New System.Drawing.Size(89, 25)
    Me.cmdCancel.TabIndex = 4
    Me.cmdCancel.Tag = "CANCEL"
    Me.cmdCancel.Text = "Cancel"
    Me.cmdCancel.UseVisualStyleBackColor = False
    '
    'cmdOK
    '
    Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
    Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdOK.Location = New System.Drawing.Point(352, 280)
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdOK.Size = New System.Drawing.Size(89, 25)
    Me.cmdOK.TabIndex = 2
    Me.cmdOK.Text = "OK"
    Me.cmdOK.UseVisualStyleBackColor = False
    '
    'CMB_FillType
    '
    Me.CMB_FillType.BackColor = System.Drawing.SystemColors.Window
    Me.CMB_FillType.Cursor = System.Windows.Forms.Cursors.Default
    Me.CMB_FillType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CMB_FillType.ForeColor = System.Drawing.SystemColors.WindowText
    Me.CMB_FillType.Location = New System.Drawing.Point(384, 40)
    Me.CMB_FillType.Name = "CMB_FillType"
    Me.CMB_FillType.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.CMB_FillType.Size = New System.Drawing.Size(145, 21)
    Me.CMB_FillType.TabIndex = 1
    '
    'cCyrazo1
    '
    Me.cCyrazo1.AutoRedraw = True
    Me.cCyrazo1.BackColor = System.Drawing.Color.White
    Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
    Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
    Me.cCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.Opaque
    Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.[Select]
    Me.cCyrazo1.ContinueUndo = False
    Me.cCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
    Me.cCyrazo1.Dock = System.Windows.Forms.DockStyle.Left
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
    Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.Italian
    Me.cCyrazo1.Location = New System.Drawing.Point(0, 0)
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
    Me.cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.None
    Me.cCyrazo1.Size = New System.Drawing.Size(317, 311)
    Me.cCyrazo1.TabIndex = 0
    Me.cCyrazo1.UndoRecorderOn = False
    Me.cCyrazo1.UserName = Nothing
    Me.cCyrazo1.UserSerialNumber = Nothing
    '
    'PBForeColor
    '
    Me.PBForeColor.Location = New System.Drawing.Point(488, 72)
    Me.PBForeColor.Name = "PBForeColor"
    Me.PBForeColor.Size = New System.Drawing.Size(20, 20)
    Me.PBForeColor.TabIndex = 5
    Me.PBForeColor.Visible_Renamed = True
    '
    'PBBackColor
    '
    Me.PBBackColor.Location = New System.Drawing.Point(488, 96)
    Me.PBBackColor.Name = "PBBackColor"
    Me.PBBackColor.Size = New System.Drawing.Size(20, 20)
    Me.PBBackColor.TabIndex = 7
    Me.PBBackColor.Visible_Renamed = True
    '
    'UDPatternScale
    '
    Me.UDPatternScale.DecimalStep = False
    Me.UDPatternScale.Location = New System.Drawing.Point(488, 216)
    Me.UDPatternScale.MaxValue = 1000
    Me.UDPatternScale.MinValue = 0
    Me.UDPatternScale.Name = "UDPatternScale"
    Me.UDPatternScale.Repeat = False
    Me.UDPatternScale.Size = New System.Drawing.Size(57, 25)
    Me.UDPatternScale.TabIndex = 15
    Me.UDPatternScale.Tag = Nothing
    Me.UDPatternScale.Value = 1.0!
    '
    'lblPatternScale
    '
    Me.lblPatternScale.BackColor = System.Drawing.SystemColors.Control
    Me.lblPatternScale.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPatternScale.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblPatternScale.Location = New System.Drawing.Point(344, 216)
    Me.lblPatternScale.Name = "lblPatternScale"
    Me.lblPatternScale.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblPatternScale.Size = New System.Drawing.Size(137, 17)
    Me.lblPatternScale.TabIndex = 16
    Me.lblPatternScale.Tag = "PATTERN_SCALE"
    Me.lblPatternScale.Text = "Pattern scale:"
    Me.lblPatternScale.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblAcadPattern
    '
    Me.lblAcadPattern.BackColor = System.Drawing.SystemColors.Control
    Me.lblAcadPattern.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblAcadPattern.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblAcadPattern.Location = New System.Drawing.Point(400, 168)
    Me.lblAcadPattern.Name = "lblAcadPattern"
    Me.lblAcadPattern.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblAcadPattern.Size = New System.Drawing.Size(137, 17)
    Me.lblAcadPattern.TabIndex = 14
    Me.lblAcadPattern.Tag = "PATTERN"
    Me.lblAcadPattern.Text = "Pattern:"
    '
    'lblSelectPatFile
    '
    Me.lblSelectPatFile.BackColor = System.Drawing.SystemColors.Control
    Me.lblSelectPatFile.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblSelectPatFile.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblSelectPatFile.Location = New System.Drawing.Point(344, 144)
    Me.lblSelectPatFile.Name = "lblSelectPatFile"
    Me.lblSelectPatFile.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSelectPatFile.Size = New System.Drawing.Size(137, 17)
    Me.lblSelectPatFile.TabIndex = 12
    Me.lblSelectPatFile.Tag = "SELECT_PAT_FILE"
    Me.lblSelectPatFile.Text = "Select pattern file:"
    Me.lblSelectPatFile.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblPattern
    '
    Me.lblPattern.BackColor = System.Drawing.SystemColors.Control
    Me.lblPattern.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPattern.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblPattern.Location = New System.Drawing.Point(344, 120)
    Me.lblPattern.Name = "lblPattern"
    Me.lblPattern.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblPattern.Size = New System.Drawing.Size(137, 17)
    Me.lblPattern.TabIndex = 9
    Me.lblPattern.Tag = "PATTERN"
    Me.lblPattern.Text = "Pattern:"
    Me.lblPattern.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblBackColor
    '
    Me.lblBackColor.BackColor = System.Drawing.SystemColors.Control
    Me.lblBackColor.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblBackColor.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblBackColor.Location = New System.Drawing.Point(344, 96)
    Me.lblBackColor.Name = "lblBackColor"
    Me.lblBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblBackColor.Size = New System.Drawing.Size(137, 17)
    Me.lblBackColor.TabIndex = 8
    Me.lblBackColor.Tag = "BACK_COLOR"
    Me.lblBackColor.Text = "Back color:"
    Me.lblBackColor.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblForeColor
    '
    Me.lblForeColor.BackColor = System.Drawing.SystemColors.Control
    Me.lblForeColor.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblForeColor.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblForeColor.Location = New System.Drawing.Point(344, 72)
    Me.lblForeColor.Name = "lblForeColor"
    Me.lblForeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblForeColor.Size = New System.Drawing.Size(137, 17)
    Me.lblForeColor.TabIndex = 6
    Me.lblForeColor.Tag = "FORE_COLOR"
    Me.lblForeColor.Text = "Fore color:"
    Me.lblForeColor.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblSelectFillTyle
    '
    Me.lblSelectFillTyle.BackColor = System.Drawing.SystemColors.Control
    Me.lblSelectFillTyle.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblSelectFillTyle.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblSelectFillTyle.Location = New System.Drawing.Point(384, 16)
    Me.lblSelectFillTyle.Name = "lblSelectFillTyle"
    Me.lblSelectFillTyle.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSelectFillTyle.Size = New System.Drawing.Size(161, 17)
    Me.lblSelectFillTyle.TabIndex = 3
    Me.lblSelectFillTyle.Tag = "SELECT_FILL_TYPE"
    Me.lblSelectFillTyle.Text = "Select Fill Type:"
    '
    'frmShapeFill
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(561, 311)
    Me.Controls.Add(Me.CMB_CYRAZOPattern)
    Me.Controls.Add(Me.CMB_AcadPattern)
    Me.Controls.Add(Me.CMD_OpenFile)
    Me.Controls.Add(Me.CMB_Patterns)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmdOK)
    Me.Controls.Add(Me.CMB_FillType)
    Me.Controls.Add(Me.cCyrazo1)
    Me.Controls.Add(Me.PBForeColor)
    Me.Controls.Add(Me.PBBackColor)
    Me.Controls.Add(Me.UDPatternScale)
    Me.Controls.Add(Me.lblPatternScale)
    Me.Controls.Add(Me.lblAcadPattern)
    Me.Controls.Add(Me.lblSelectPatFile)
    Me.Controls.Add(Me.lblPattern)
    Me.Controls.Add(Me.lblBackColor)
    Me.Controls.Add(Me.lblForeColor)
    Me.Controls.Add(Me.lblSelectFillTyle)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(3, 22)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmShapeFill"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Tag = "SELECT_FILL_TYPE"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents cCyrazo1 As Cyrazo.cCyrazo
#End Region 
End Class

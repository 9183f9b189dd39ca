<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextProperties
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            UserControl_Terminate()
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Componente esistente nella lista
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  Non modificarla nell'editor del codice.
    Friend WithEvents UDElevation As UpDownControl
    Friend WithEvents UDHeight As UpDownControl
    Friend WithEvents lblElevation As System.Windows.Forms.Label
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PaletteButton1 As PaletteButton
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents Frame6 As System.Windows.Forms.GroupBox
    Friend WithEvents FontsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents chkStrikeOut As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnderline As System.Windows.Forms.CheckBox
    Friend WithEvents chkItalic As System.Windows.Forms.CheckBox
    Friend WithEvents chkBold As System.Windows.Forms.CheckBox
    Friend WithEvents txtFontScale As System.Windows.Forms.TextBox
    Friend WithEvents lblTextHeight As System.Windows.Forms.Label
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtAngle As System.Windows.Forms.TextBox
    Friend WithEvents lblAngle As System.Windows.Forms.Label
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtZ As System.Windows.Forms.TextBox
    Friend WithEvents cmdPickPoint As System.Windows.Forms.Button
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents lblZ1 As System.Windows.Forms.Label
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblElevation = New System.Windows.Forms.Label
        Me.lblHeight = New System.Windows.Forms.Label
        Me.Frame6 = New System.Windows.Forms.GroupBox
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.PaletteButton1 = New PaletteButton
        Me.lblKey = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.FontsCombo = New System.Windows.Forms.ComboBox
        Me.chkStrikeOut = New System.Windows.Forms.CheckBox
        Me.chkUnderline = New System.Windows.Forms.CheckBox
        Me.chkItalic = New System.Windows.Forms.CheckBox
        Me.chkBold = New System.Windows.Forms.CheckBox
        Me.txtFontScale = New System.Windows.Forms.TextBox
        Me.lblTextHeight = New System.Windows.Forms.Label
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.cmdApply = New System.Windows.Forms.Button
        Me.txtText = New System.Windows.Forms.TextBox
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.txtAngle = New System.Windows.Forms.TextBox
        Me.lblAngle = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtZ = New System.Windows.Forms.TextBox
        Me.cmdPickPoint = New System.Windows.Forms.Button
        Me.txtY = New System.Windows.Forms.TextBox
        Me.txtX = New System.Windows.Forms.TextBox
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.Frame5.SuspendLayout()
        Me.Frame6.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.Frame3.SuspendLayout()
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
        Me.Frame5.Location = New System.Drawing.Point(8, 608)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(145, 73)
        Me.Frame5.TabIndex = 24
        Me.Frame5.TabStop = False
        Me.Frame5.Text = "3D"
        '
        'UDElevation
        '
        Me.UDElevation.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDElevation.DecimalStep = False
        Me.UDElevation.Location = New System.Drawing.Point(80, 16)
        Me.UDElevation.MaxValue = 1000
        Me.UDElevation.MinValue = 0
        Me.UDElevation.Name = "UDElevation"
        Me.UDElevation.Repeat = False
        Me.UDElevation.Size = New System.Drawing.Size(57, 25)
        Me.UDElevation.TabIndex = 25
        Me.UDElevation.Tag = Nothing
        Me.UDElevation.Value = 1
        '
        'UDHeight
        '
        Me.UDHeight.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDHeight.DecimalStep = False
        Me.UDHeight.Location = New System.Drawing.Point(80, 40)
        Me.UDHeight.MaxValue = 1000
        Me.UDHeight.MinValue = 0
        Me.UDHeight.Name = "UDHeight"
        Me.UDHeight.Repeat = False
        Me.UDHeight.Size = New System.Drawing.Size(57, 25)
        Me.UDHeight.TabIndex = 26
        Me.UDHeight.Tag = Nothing
        Me.UDHeight.Value = 1
        '
        'lblElevation
        '
        Me.lblElevation.BackColor = System.Drawing.SystemColors.Control
        Me.lblElevation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblElevation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElevation.Location = New System.Drawing.Point(8, 16)
        Me.lblElevation.Name = "lblElevation"
        Me.lblElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblElevation.Size = New System.Drawing.Size(65, 17)
        Me.lblElevation.TabIndex = 28
        Me.lblElevation.Tag = "ELEVATION"
        Me.lblElevation.Text = "Elevation:"
        Me.lblElevation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblHeight
        '
        Me.lblHeight.BackColor = System.Drawing.SystemColors.Control
        Me.lblHeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHeight.Location = New System.Drawing.Point(8, 40)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHeight.Size = New System.Drawing.Size(65, 17)
        Me.lblHeight.TabIndex = 27
        Me.lblHeight.Tag = "HEIGHT"
        Me.lblHeight.Text = "Height:"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame6
        '
        Me.Frame6.BackColor = System.Drawing.SystemColors.Control
        Me.Frame6.Controls.Add(Me.txtKey)
        Me.Frame6.Controls.Add(Me.LayersCombo)
        Me.Frame6.Controls.Add(Me.PaletteButton1)
        Me.Frame6.Controls.Add(Me.lblKey)
        Me.Frame6.Controls.Add(Me.lblColor)
        Me.Frame6.Controls.Add(Me.lblLayer)
        Me.Frame6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame6.Location = New System.Drawing.Point(8, 472)
        Me.Frame6.Name = "Frame6"
        Me.Frame6.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame6.Size = New System.Drawing.Size(145, 129)
        Me.Frame6.TabIndex = 17
        Me.Frame6.TabStop = False
        Me.Frame6.Tag = "OTHER_PROPS"
        Me.Frame6.Text = "Other properties"
        '
        'txtKey
        '
        Me.txtKey.AcceptsReturn = True
        Me.txtKey.BackColor = System.Drawing.SystemColors.Window
        Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKey.Location = New System.Drawing.Point(56, 104)
        Me.txtKey.MaxLength = 0
        Me.txtKey.Name = "txtKey"
        Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtKey.Size = New System.Drawing.Size(73, 20)
        Me.txtKey.TabIndex = 32
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 72)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(121, 21)
        Me.LayersCombo.TabIndex = 18
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(80, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 21
        Me.PaletteButton1.Visible_Renamed = True
        '
        'lblKey
        '
        Me.lblKey.BackColor = System.Drawing.SystemColors.Control
        Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKey.Location = New System.Drawing.Point(8, 104)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKey.Size = New System.Drawing.Size(41, 17)
        Me.lblKey.TabIndex = 33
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
        Me.lblColor.TabIndex = 20
        Me.lblColor.Tag = "COLOR"
        Me.lblColor.Text = "Color:"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLayer
        '
        Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLayer.Location = New System.Drawing.Point(8, 56)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLayer.Size = New System.Drawing.Size(129, 17)
        Me.lblLayer.TabIndex = 19
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.FontsCombo)
        Me.Frame2.Controls.Add(Me.chkStrikeOut)
        Me.Frame2.Controls.Add(Me.chkUnderline)
        Me.Frame2.Controls.Add(Me.chkItalic)
        Me.Frame2.Controls.Add(Me.chkBold)
        Me.Frame2.Controls.Add(Me.txtFontScale)
        Me.Frame2.Controls.Add(Me.lblTextHeight)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 312)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(145, 153)
        Me.Frame2.TabIndex = 10
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "FONT"
        Me.Frame2.Text = "Font"
        '
        'FontsCombo
        '
        Me.FontsCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FontsCombo.BackColor = System.Drawing.SystemColors.Window
        Me.FontsCombo.Cursor = System.Windows.Forms.Cursors.Default
        Me.FontsCombo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FontsCombo.Location = New System.Drawing.Point(8, 16)
        Me.FontsCombo.Name = "FontsCombo"
        Me.FontsCombo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FontsCombo.Size = New System.Drawing.Size(121, 21)
        Me.FontsCombo.TabIndex = 31
        '
        'chkStrikeOut
        '
        Me.chkStrikeOut.BackColor = System.Drawing.SystemColors.Control
        Me.chkStrikeOut.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkStrikeOut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStrikeOut.Location = New System.Drawing.Point(8, 126)
        Me.chkStrikeOut.Name = "chkStrikeOut"
        Me.chkStrikeOut.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkStrikeOut.Size = New System.Drawing.Size(113, 15)
        Me.chkStrikeOut.TabIndex = 16
        Me.chkStrikeOut.Tag = "STRIKEOUT"
        Me.chkStrikeOut.Text = "Strikeout"
        Me.chkStrikeOut.UseVisualStyleBackColor = False
        '
        'chkUnderline
        '
        Me.chkUnderline.BackColor = System.Drawing.SystemColors.Control
        Me.chkUnderline.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUnderline.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUnderline.Location = New System.Drawing.Point(8, 107)
        Me.chkUnderline.Name = "chkUnderline"
        Me.chkUnderline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUnderline.Size = New System.Drawing.Size(113, 15)
        Me.chkUnderline.TabIndex = 15
        Me.chkUnderline.Tag = "UNDERLINE"
        Me.chkUnderline.Text = "Underline"
        Me.chkUnderline.UseVisualStyleBackColor = False
        '
        'chkItalic
        '
        Me.chkItalic.BackColor = System.Drawing.SystemColors.Control
        Me.chkItalic.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkItalic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkItalic.Location = New System.Drawing.Point(8, 88)
        Me.chkItalic.Name = "chkItalic"
        Me.chkItalic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkItalic.Size = New System.Drawing.Size(113, 15)
        Me.chkItalic.TabIndex = 14
        Me.chkItalic.Tag = "ITALIC"
        Me.chkItalic.Text = "Italic"
        Me.chkItalic.UseVisualStyleBackColor = False
        '
        'chkBold
        '
        Me.chkBold.BackColor = System.Drawing.SystemColors.Control
        Me.chkBold.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkBold.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkBold.Location = New System.Drawing.Point(8, 69)
        Me.chkBold.Name = "chkBold"
        Me.chkBold.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkBold.Size = New System.Drawing.Size(113, 15)
        Me.chkBold.TabIndex = 13
        Me.chkBold.Tag = "BOLD"
        Me.chkBold.Text = "Bold"
        Me.chkBold.UseVisualStyleBackColor = False
        '
        'txtFontScale
        '
        Me.txtFontScale.AcceptsReturn = True
        Me.txtFontScale.BackColor = System.Drawing.SystemColors.Window
        Me.txtFontScale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFontScale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFontScale.Location = New System.Drawing.Point(80, 44)
        Me.txtFontScale.MaxLength = 0
        Me.txtFontScale.Name = "txtFontScale"
        Me.txtFontScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFontScale.Size = New System.Drawing.Size(49, 20)
        Me.txtFontScale.TabIndex = 11
        '
        'lblTextHeight
        '
        Me.lblTextHeight.BackColor = System.Drawing.SystemColors.Control
        Me.lblTextHeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTextHeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTextHeight.Location = New System.Drawing.Point(16, 44)
        Me.lblTextHeight.Name = "lblTextHeight"
        Me.lblTextHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTextHeight.Size = New System.Drawing.Size(57, 17)
        Me.lblTextHeight.TabIndex = 12
        Me.lblTextHeight.Tag = "HEIGHT"
        Me.lblTextHeight.Text = "Height:"
        Me.lblTextHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.cmdApply)
        Me.Frame4.Controls.Add(Me.txtText)
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Location = New System.Drawing.Point(8, 200)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(145, 108)
        Me.Frame4.TabIndex = 8
        Me.Frame4.TabStop = False
        Me.Frame4.Tag = "TEXT"
        Me.Frame4.Text = "Text"
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(32, 78)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(73, 24)
        Me.cmdApply.TabIndex = 23
        Me.cmdApply.Tag = "APPLY"
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'txtText
        '
        Me.txtText.AcceptsReturn = True
        Me.txtText.BackColor = System.Drawing.SystemColors.Window
        Me.txtText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtText.Location = New System.Drawing.Point(8, 24)
        Me.txtText.MaxLength = 0
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtText.Size = New System.Drawing.Size(121, 51)
        Me.txtText.TabIndex = 9
        Me.txtText.WordWrap = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtAngle)
        Me.Frame3.Controls.Add(Me.lblAngle)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(8, 136)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(145, 57)
        Me.Frame3.TabIndex = 5
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "ROTATION"
        Me.Frame3.Text = "Rotation"
        '
        'txtAngle
        '
        Me.txtAngle.AcceptsReturn = True
        Me.txtAngle.BackColor = System.Drawing.SystemColors.Window
        Me.txtAngle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAngle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAngle.Location = New System.Drawing.Point(56, 24)
        Me.txtAngle.MaxLength = 0
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAngle.Size = New System.Drawing.Size(73, 20)
        Me.txtAngle.TabIndex = 6
        '
        'lblAngle
        '
        Me.lblAngle.BackColor = System.Drawing.SystemColors.Control
        Me.lblAngle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAngle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAngle.Location = New System.Drawing.Point(16, 24)
        Me.lblAngle.Name = "lblAngle"
        Me.lblAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAngle.Size = New System.Drawing.Size(33, 17)
        Me.lblAngle.TabIndex = 7
        Me.lblAngle.Tag = "ANGLE"
        Me.lblAngle.Text = "Angle:"
        Me.lblAngle.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtZ)
        Me.Frame1.Controls.Add(Me.cmdPickPoint)
        Me.Frame1.Controls.Add(Me.txtY)
        Me.Frame1.Controls.Add(Me.txtX)
        Me.Frame1.Controls.Add(Me.lblZ1)
        Me.Frame1.Controls.Add(Me.lblY1)
        Me.Frame1.Controls.Add(Me.lblX1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(145, 124)
        Me.Frame1.TabIndex = 0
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
        Me.txtZ.TabIndex = 29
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
        Me.cmdPickPoint.TabIndex = 22
        Me.cmdPickPoint.Tag = "PICK_POINT"
        Me.cmdPickPoint.Text = "Pick point"
        Me.cmdPickPoint.UseVisualStyleBackColor = False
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
        Me.txtY.TabIndex = 2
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
        Me.txtX.TabIndex = 1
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
        Me.lblZ1.TabIndex = 30
        Me.lblZ1.Text = "Z:"
        Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.lblY1.TabIndex = 4
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.lblX1.TabIndex = 3
        Me.lblX1.Text = "X:"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextProperties
        '
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame6)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Frame1)
        Me.Name = "TextProperties"
        Me.Size = New System.Drawing.Size(164, 685)
        Me.Frame5.ResumeLayout(False)
        Me.Frame6.ResumeLayout(False)
        Me.Frame6.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class

Partial Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGeneralOptions))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._Frame1_7 = New System.Windows.Forms.GroupBox()
        Me.Frame5 = New System.Windows.Forms.GroupBox()
        Me.chkTouchScreenOn = New System.Windows.Forms.CheckBox()
        Me.txtCircleSectors = New System.Windows.Forms.TextBox()
        Me.chkMirrorStay = New System.Windows.Forms.CheckBox()
        Me.chkScaleStay = New System.Windows.Forms.CheckBox()
        Me.chkRotateStay = New System.Windows.Forms.CheckBox()
        Me.txtCrossCircleSize = New System.Windows.Forms.TextBox()
        Me.txtSelectCursorSize = New System.Windows.Forms.TextBox()
        Me.lblCircleSectors = New System.Windows.Forms.Label()
        Me.lblSelectCursorSize = New System.Windows.Forms.Label()
        Me.lblCrossCircleSize = New System.Windows.Forms.Label()
        Me.Frame4 = New System.Windows.Forms.GroupBox()
        Me.txtHatchMask = New System.Windows.Forms.TextBox()
        Me.txtHatchAngle = New System.Windows.Forms.TextBox()
        Me.txtHatchDistance = New System.Windows.Forms.TextBox()
        Me.chkHatchBorder = New System.Windows.Forms.CheckBox()
        Me.chkHatchInside = New System.Windows.Forms.CheckBox()
        Me.lblHatchMask = New System.Windows.Forms.Label()
        Me.lblHatchDistance = New System.Windows.Forms.Label()
        Me.lblHatchAngle = New System.Windows.Forms.Label()
        Me._Frame1_6 = New System.Windows.Forms.GroupBox()
        Me.TXT_PrinterPixelWidth = New System.Windows.Forms.TextBox()
        Me.Check_PrintPrinterPixelWidth = New System.Windows.Forms.CheckBox()
        Me.cmbPaperSize = New System.Windows.Forms.ComboBox()
        Me.Picture_PrintPaperRGBColor = New System.Windows.Forms.PictureBox()
        Me.chkPrintAllBlackOn = New System.Windows.Forms.CheckBox()
        Me.txtPrintUnit_MM = New System.Windows.Forms.TextBox()
        Me.txtPrintPaperY_MM = New System.Windows.Forms.TextBox()
        Me.txtPrintPaperX_MM = New System.Windows.Forms.TextBox()
        Me.txtPrintPaperMarginXY_MM = New System.Windows.Forms.TextBox()
        Me.chkPrintLandScapeOn = New System.Windows.Forms.CheckBox()
        Me.txtPrintFactorY = New System.Windows.Forms.TextBox()
        Me.chkPrintExtendsOn = New System.Windows.Forms.CheckBox()
        Me.chkPrintAllOn = New System.Windows.Forms.CheckBox()
        Me.txtPrintFactorX = New System.Windows.Forms.TextBox()
        Me.Label_PrinterPixelWidth = New System.Windows.Forms.Label()
        Me.lblPaperSize = New System.Windows.Forms.Label()
        Me.lblPrintUnit_MM = New System.Windows.Forms.Label()
        Me.lblPrintPaperY_MM = New System.Windows.Forms.Label()
        Me.lblPrintPaperX_MM = New System.Windows.Forms.Label()
        Me.lblPrintPaperRGBColor = New System.Windows.Forms.Label()
        Me.lblPrintPaperMarginXY_MM = New System.Windows.Forms.Label()
        Me.lblPrintFactorY = New System.Windows.Forms.Label()
        Me.lblPrintFactorX = New System.Windows.Forms.Label()
        Me._Frame1_5 = New System.Windows.Forms.GroupBox()
        Me.CMB_DimFractionalTick = New System.Windows.Forms.ComboBox()
        Me.CMB_AngularUnitFormat = New System.Windows.Forms.ComboBox()
        Me.CMB_DimUnitFormat = New System.Windows.Forms.ComboBox()
        Me.CMB_Font1 = New System.Windows.Forms.ComboBox()
        Me.txtArrowSize = New System.Windows.Forms.TextBox()
        Me.txtDecimals = New System.Windows.Forms.TextBox()
        Me.txtDefText = New System.Windows.Forms.TextBox()
        Me.txtDist = New System.Windows.Forms.TextBox()
        Me.txtFactor = New System.Windows.Forms.TextBox()
        Me.txtInExtLines = New System.Windows.Forms.TextBox()
        Me.txtOutExtLines = New System.Windows.Forms.TextBox()
        Me.txtScale = New System.Windows.Forms.TextBox()
        Me.chkTextAbove = New System.Windows.Forms.CheckBox()
        Me.cCyrazo2 = New Cyrazo.cCyrazo()
        Me.chkTextHorizontal = New System.Windows.Forms.CheckBox()
        Me.txtTextScale = New System.Windows.Forms.TextBox()
        Me.chkTextVerticalToLine = New System.Windows.Forms.CheckBox()
        Me.txtTickSize = New System.Windows.Forms.TextBox()
        Me.cmbArrowType = New System.Windows.Forms.ComboBox()
        Me.Label_DimFractionalTick = New System.Windows.Forms.Label()
        Me.Label_AngularFormat = New System.Windows.Forms.Label()
        Me.Label_UnitFormat = New System.Windows.Forms.Label()
        Me.lblArrowSize = New System.Windows.Forms.Label()
        Me.lblArrowType = New System.Windows.Forms.Label()
        Me.lblDecimals = New System.Windows.Forms.Label()
        Me.lblDefText = New System.Windows.Forms.Label()
        Me.lblDist = New System.Windows.Forms.Label()
        Me.lblFactor = New System.Windows.Forms.Label()
        Me.lblInExtLines = New System.Windows.Forms.Label()
        Me.lblOutExtLines = New System.Windows.Forms.Label()
        Me.lblScale = New System.Windows.Forms.Label()
        Me.lblTextFont = New System.Windows.Forms.Label()
        Me.lblTextScale = New System.Windows.Forms.Label()
        Me.lblTickSize = New System.Windows.Forms.Label()
        Me._Frame1_4 = New System.Windows.Forms.GroupBox()
        Me.Combo_DrawingLanguage = New System.Windows.Forms.ComboBox()
        Me.Combo_Language = New System.Windows.Forms.ComboBox()
        Me.Label_DrawingLanguage = New System.Windows.Forms.Label()
        Me.Label_ProgramLanguage = New System.Windows.Forms.Label()
        Me._Frame1_3 = New System.Windows.Forms.GroupBox()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.Check_GridLinesOn = New System.Windows.Forms.CheckBox()
        Me.Check_SnapOn = New System.Windows.Forms.CheckBox()
        Me._TXT_DY_1 = New System.Windows.Forms.TextBox()
        Me._TXT_DY_0 = New System.Windows.Forms.TextBox()
        Me._TXT_DX_1 = New System.Windows.Forms.TextBox()
        Me._TXT_DX_0 = New System.Windows.Forms.TextBox()
        Me.Check_GridOn = New System.Windows.Forms.CheckBox()
        Me.Label_DY = New System.Windows.Forms.Label()
        Me.Label_DX = New System.Windows.Forms.Label()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me._CheckSnap_6 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_2 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_5 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_4 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_3 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_1 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_0 = New System.Windows.Forms.CheckBox()
        Me._CheckSnap_7 = New System.Windows.Forms.CheckBox()
        Me.Check_AutoOsnapOn = New System.Windows.Forms.CheckBox()
        Me._Frame1_2 = New System.Windows.Forms.GroupBox()
        Me.TXT_ScreenPixelWidth = New System.Windows.Forms.TextBox()
        Me.Check_DisplayScreenPixelWidth = New System.Windows.Forms.CheckBox()
        Me.CMD_LoadFnt = New System.Windows.Forms.Button()
        Me.CMD_LoadLS = New System.Windows.Forms.Button()
        Me.CMD_LoadPal = New System.Windows.Forms.Button()
        Me.CMB_Font = New System.Windows.Forms.ComboBox()
        Me.TXT_3dHeight = New System.Windows.Forms.TextBox()
        Me.TXT_3dElevation = New System.Windows.Forms.TextBox()
        Me.CMB_Width = New System.Windows.Forms.ComboBox()
        Me.CMB_Layers = New System.Windows.Forms.ComboBox()
        Me.TXT_fontheight = New System.Windows.Forms.TextBox()
        Me.TXT_Linestylescale = New System.Windows.Forms.TextBox()
        Me.TXT_Pointradius = New System.Windows.Forms.TextBox()
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox()
        Me.PointStylesCombo = New System.Windows.Forms.ComboBox()
        Me.PColor = New PaletteButton()
        Me.Label_ScreenPixelWidth = New System.Windows.Forms.Label()
        Me.Lb_Colorindex = New System.Windows.Forms.Label()
        Me.Label_layer = New System.Windows.Forms.Label()
        Me.Label_color = New System.Windows.Forms.Label()
        Me.Label_linetype = New System.Windows.Forms.Label()
        Me.Label_pointtype = New System.Windows.Forms.Label()
        Me.Label_penwidth = New System.Windows.Forms.Label()
        Me.Label_3delevation = New System.Windows.Forms.Label()
        Me.Label_3dheight = New System.Windows.Forms.Label()
        Me.Label_Font = New System.Windows.Forms.Label()
        Me.Label_fontheight = New System.Windows.Forms.Label()
        Me.Label_Linestylescale = New System.Windows.Forms.Label()
        Me.Label_Pointradius = New System.Windows.Forms.Label()
        Me.CMD_DEFAULT = New System.Windows.Forms.Button()
        Me.cColorPicker1 = New System.Windows.Forms.ColorDialog()
        Me._Frame1_1 = New System.Windows.Forms.GroupBox()
        Me.CMD_GetAVXDir = New System.Windows.Forms.Button()
        Me.TXT_AVXDir = New System.Windows.Forms.TextBox()
        Me.Picture_BMPBackColor = New System.Windows.Forms.PictureBox()
        Me.Check_FileAssociate = New System.Windows.Forms.CheckBox()
        Me.TXT_BlocksDir = New System.Windows.Forms.TextBox()
        Me.CMD_GetBlocksDir = New System.Windows.Forms.Button()
        Me.CMD_DeleteBackupFiles = New System.Windows.Forms.Button()
        Me.TXT_ExportPicturePixHeight = New System.Windows.Forms.TextBox()
        Me.TXT_ExportPicturePixWidth = New System.Windows.Forms.TextBox()
        Me.CMD_GetXMLBackupDir = New System.Windows.Forms.Button()
        Me.TXT_XMLBackupDir = New System.Windows.Forms.TextBox()
        Me.Check_AutomaticSave = New System.Windows.Forms.CheckBox()
        Me.UDMinutes = New UpDownControl()
        Me.Lab_AVXDir = New System.Windows.Forms.Label()
        Me.Label_ExportPictureBackColor = New System.Windows.Forms.Label()
        Me.Label_BlocksDir = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label_ExportPicturePixHeight = New System.Windows.Forms.Label()
        Me.Label_ExportPicturePixWidth = New System.Windows.Forms.Label()
        Me.Lab_Minutes = New System.Windows.Forms.Label()
        Me.Lab_XMLBackupDir = New System.Windows.Forms.Label()
        Me.CMD_APPLY = New System.Windows.Forms.Button()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me._Frame1_0 = New System.Windows.Forms.GroupBox()
        Me.Check_PicturesAllwaysAtBottom = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayPaper = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayAxes = New System.Windows.Forms.CheckBox()
        Me.Picture_PromptBackColor = New System.Windows.Forms.PictureBox()
        Me.Picture_PromptForeColor = New System.Windows.Forms.PictureBox()
        Me.Picture_RulerForeColor = New System.Windows.Forms.PictureBox()
        Me.Picture_RulerBackColor = New System.Windows.Forms.PictureBox()
        Me.Picture_BackColor = New System.Windows.Forms.PictureBox()
        Me.Check_DisplayIconToolbar = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayStatusBar = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayProperties = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayObjectToolbox = New System.Windows.Forms.CheckBox()
        Me.Check_Displaycommandline = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayRulers = New System.Windows.Forms.CheckBox()
        Me.Check_DisplayScrollBars = New System.Windows.Forms.CheckBox()
        Me.Label_PromptBackColor = New System.Windows.Forms.Label()
        Me.Label_PromptForeColor = New System.Windows.Forms.Label()
        Me.Label_RulerForeColor = New System.Windows.Forms.Label()
        Me.Label_RulerBackColor = New System.Windows.Forms.Label()
        Me.Label_CYRAZOBackColor = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.cCyrazo1 = New Cyrazo.cCyrazo()
        Me.CheckSnap = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.Frame1 = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
        Me.TXT_DX = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.TXT_DY = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me._Frame1_7.SuspendLayout()
        Me.Frame5.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me._Frame1_6.SuspendLayout()
        CType(Me.Picture_PrintPaperRGBColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._Frame1_5.SuspendLayout()
        Me._Frame1_4.SuspendLayout()
        Me._Frame1_3.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me._Frame1_2.SuspendLayout()
        Me._Frame1_1.SuspendLayout()
        CType(Me.Picture_BMPBackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._Frame1_0.SuspendLayout()
        CType(Me.Picture_PromptBackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture_PromptForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture_RulerForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture_RulerBackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture_BackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckSnap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Frame1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TXT_DX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TXT_DY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Frame1_7
        '
        Me._Frame1_7.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_7.Controls.Add(Me.Frame5)
        Me._Frame1_7.Controls.Add(Me.Frame4)
        Me._Frame1_7.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_7, CType(7, Short))
        Me._Frame1_7.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_7.Name = "_Frame1_7"
        Me._Frame1_7.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_7.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_7.TabIndex = 147
        Me._Frame1_7.TabStop = False
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.chkTouchScreenOn)
        Me.Frame5.Controls.Add(Me.txtCircleSectors)
        Me.Frame5.Controls.Add(Me.chkMirrorStay)
        Me.Frame5.Controls.Add(Me.chkScaleStay)
        Me.Frame5.Controls.Add(Me.chkRotateStay)
        Me.Frame5.Controls.Add(Me.txtCrossCircleSize)
        Me.Frame5.Controls.Add(Me.txtSelectCursorSize)
        Me.Frame5.Controls.Add(Me.lblCircleSectors)
        Me.Frame5.Controls.Add(Me.lblSelectCursorSize)
        Me.Frame5.Controls.Add(Me.lblCrossCircleSize)
        Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame5.Location = New System.Drawing.Point(224, 16)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(289, 177)
        Me.Frame5.TabIndex = 157
        Me.Frame5.TabStop = False
        Me.Frame5.Tag = "FrmGeneralOptions_More"
        Me.Frame5.Text = "More"
        '
        'chkTouchScreenOn
        '
        Me.chkTouchScreenOn.BackColor = System.Drawing.SystemColors.Control
        Me.chkTouchScreenOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTouchScreenOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTouchScreenOn.Location = New System.Drawing.Point(16, 152)
        Me.chkTouchScreenOn.Name = "chkTouchScreenOn"
        Me.chkTouchScreenOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTouchScreenOn.Size = New System.Drawing.Size(261, 17)
        Me.chkTouchScreenOn.TabIndex = 186
        Me.chkTouchScreenOn.Tag = "TOUCHSCREEN"
        Me.chkTouchScreenOn.Text = "TouchScreen"
        Me.chkTouchScreenOn.UseVisualStyleBackColor = False
        '
        'txtCircleSectors
        '
        Me.txtCircleSectors.AcceptsReturn = True
        Me.txtCircleSectors.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircleSectors.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircleSectors.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircleSectors.Location = New System.Drawing.Point(16, 72)
        Me.txtCircleSectors.MaxLength = 0
        Me.txtCircleSectors.Name = "txtCircleSectors"
        Me.txtCircleSectors.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircleSectors.Size = New System.Drawing.Size(73, 20)
        Me.txtCircleSectors.TabIndex = 165
        Me.txtCircleSectors.Text = "0"
        '
        'chkMirrorStay
        '
        Me.chkMirrorStay.BackColor = System.Drawing.SystemColors.Control
        Me.chkMirrorStay.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMirrorStay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMirrorStay.Location = New System.Drawing.Point(16, 96)
        Me.chkMirrorStay.Name = "chkMirrorStay"
        Me.chkMirrorStay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMirrorStay.Size = New System.Drawing.Size(261, 17)
        Me.chkMirrorStay.TabIndex = 164
        Me.chkMirrorStay.Tag = "MIRROR_STAY"
        Me.chkMirrorStay.Text = "MirrorStay"
        Me.chkMirrorStay.UseVisualStyleBackColor = False
        '
        'chkScaleStay
        '
        Me.chkScaleStay.BackColor = System.Drawing.SystemColors.Control
        Me.chkScaleStay.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkScaleStay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkScaleStay.Location = New System.Drawing.Point(16, 112)
        Me.chkScaleStay.Name = "chkScaleStay"
        Me.chkScaleStay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkScaleStay.Size = New System.Drawing.Size(261, 17)
        Me.chkScaleStay.TabIndex = 161
        Me.chkScaleStay.Tag = "SCALE_STAY"
        Me.chkScaleStay.Text = "ScaleStay"
        Me.chkScaleStay.UseVisualStyleBackColor = False
        '
        'chkRotateStay
        '
        Me.chkRotateStay.BackColor = System.Drawing.SystemColors.Control
        Me.chkRotateStay.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRotateStay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRotateStay.Location = New System.Drawing.Point(16, 128)
        Me.chkRotateStay.Name = "chkRotateStay"
        Me.chkRotateStay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRotateStay.Size = New System.Drawing.Size(261, 17)
        Me.chkRotateStay.TabIndex = 160
        Me.chkRotateStay.Tag = "ROTATE_STAY"
        Me.chkRotateStay.Text = "RotateStay"
        Me.chkRotateStay.UseVisualStyleBackColor = False
        '
        'txtCrossCircleSize
        '
        Me.txtCrossCircleSize.AcceptsReturn = True
        Me.txtCrossCircleSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtCrossCircleSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCrossCircleSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCrossCircleSize.Location = New System.Drawing.Point(16, 48)
        Me.txtCrossCircleSize.MaxLength = 0
        Me.txtCrossCircleSize.Name = "txtCrossCircleSize"
        Me.txtCrossCircleSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCrossCircleSize.Size = New System.Drawing.Size(73, 20)
        Me.txtCrossCircleSize.TabIndex = 159
        Me.txtCrossCircleSize.Text = "0"
        '
        'txtSelectCursorSize
        '
        Me.txtSelectCursorSize.AcceptsReturn = True
        Me.txtSelectCursorSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtSelectCursorSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSelectCursorSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSelectCursorSize.Location = New System.Drawing.Point(16, 24)
        Me.txtSelectCursorSize.MaxLength = 0
        Me.txtSelectCursorSize.Name = "txtSelectCursorSize"
        Me.txtSelectCursorSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSelectCursorSize.Size = New System.Drawing.Size(73, 20)
        Me.txtSelectCursorSize.TabIndex = 158
        Me.txtSelectCursorSize.Text = "0"
        '
        'lblCircleSectors
        '
        Me.lblCircleSectors.BackColor = System.Drawing.SystemColors.Control
        Me.lblCircleSectors.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCircleSectors.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCircleSectors.Location = New System.Drawing.Point(96, 72)
        Me.lblCircleSectors.Name = "lblCircleSectors"
        Me.lblCircleSectors.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCircleSectors.Size = New System.Drawing.Size(185, 17)
        Me.lblCircleSectors.TabIndex = 166
        Me.lblCircleSectors.Tag = "CIRCLE_SECTORS"
        Me.lblCircleSectors.Text = "CircleSectors"
        '
        'lblSelectCursorSize
        '
        Me.lblSelectCursorSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectCursorSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectCursorSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectCursorSize.Location = New System.Drawing.Point(96, 24)
        Me.lblSelectCursorSize.Name = "lblSelectCursorSize"
        Me.lblSelectCursorSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectCursorSize.Size = New System.Drawing.Size(185, 17)
        Me.lblSelectCursorSize.TabIndex = 163
        Me.lblSelectCursorSize.Tag = "SELECT_CURSOR_SIZE"
        Me.lblSelectCursorSize.Text = "SelectCursorSize"
        '
        'lblCrossCircleSize
        '
        Me.lblCrossCircleSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblCrossCircleSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCrossCircleSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossCircleSize.Location = New System.Drawing.Point(96, 48)
        Me.lblCrossCircleSize.Name = "lblCrossCircleSize"
        Me.lblCrossCircleSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCrossCircleSize.Size = New System.Drawing.Size(185, 17)
        Me.lblCrossCircleSize.TabIndex = 162
        Me.lblCrossCircleSize.Tag = "CROSS_CIRCLE_SIZE"
        Me.lblCrossCircleSize.Text = "CrossCircleSize"
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.txtHatchMask)
        Me.Frame4.Controls.Add(Me.txtHatchAngle)
        Me.Frame4.Controls.Add(Me.txtHatchDistance)
        Me.Frame4.Controls.Add(Me.chkHatchBorder)
        Me.Frame4.Controls.Add(Me.chkHatchInside)
        Me.Frame4.Controls.Add(Me.lblHatchMask)
        Me.Frame4.Controls.Add(Me.lblHatchDistance)
        Me.Frame4.Controls.Add(Me.lblHatchAngle)
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Location = New System.Drawing.Point(8, 16)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(209, 177)
        Me.Frame4.TabIndex = 148
        Me.Frame4.TabStop = False
        Me.Frame4.Tag = "FrmHatch_Caption"
        Me.Frame4.Text = "Hatch"
        '
        'txtHatchMask
        '
        Me.txtHatchMask.AcceptsReturn = True
        Me.txtHatchMask.BackColor = System.Drawing.SystemColors.Window
        Me.txtHatchMask.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHatchMask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHatchMask.Location = New System.Drawing.Point(16, 72)
        Me.txtHatchMask.MaxLength = 0
        Me.txtHatchMask.Name = "txtHatchMask"
        Me.txtHatchMask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHatchMask.Size = New System.Drawing.Size(73, 20)
        Me.txtHatchMask.TabIndex = 155
        Me.txtHatchMask.Text = "0"
        '
        'txtHatchAngle
        '
        Me.txtHatchAngle.AcceptsReturn = True
        Me.txtHatchAngle.BackColor = System.Drawing.SystemColors.Window
        Me.txtHatchAngle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHatchAngle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHatchAngle.Location = New System.Drawing.Point(16, 24)
        Me.txtHatchAngle.MaxLength = 0
        Me.txtHatchAngle.Name = "txtHatchAngle"
        Me.txtHatchAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHatchAngle.Size = New System.Drawing.Size(73, 20)
        Me.txtHatchAngle.TabIndex = 153
        Me.txtHatchAngle.Text = "0"
        '
        'txtHatchDistance
        '
        Me.txtHatchDistance.AcceptsReturn = True
        Me.txtHatchDistance.BackColor = System.Drawing.SystemColors.Window
        Me.txtHatchDistance.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHatchDistance.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHatchDistance.Location = New System.Drawing.Point(16, 48)
        Me.txtHatchDistance.MaxLength = 0
        Me.txtHatchDistance.Name = "txtHatchDistance"
        Me.txtHatchDistance.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHatchDistance.Size = New System.Drawing.Size(73, 20)
        Me.txtHatchDistance.TabIndex = 152
        Me.txtHatchDistance.Text = "0"
        '
        'chkHatchBorder
        '
        Me.chkHatchBorder.BackColor = System.Drawing.SystemColors.Control
        Me.chkHatchBorder.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHatchBorder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHatchBorder.Location = New System.Drawing.Point(16, 112)
        Me.chkHatchBorder.Name = "chkHatchBorder"
        Me.chkHatchBorder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHatchBorder.Size = New System.Drawing.Size(181, 17)
        Me.chkHatchBorder.TabIndex = 150
        Me.chkHatchBorder.Tag = "HATCH_BORDER"
        Me.chkHatchBorder.Text = "HatchBorder"
        Me.chkHatchBorder.UseVisualStyleBackColor = False
        '
        'chkHatchInside
        '
        Me.chkHatchInside.BackColor = System.Drawing.SystemColors.Control
        Me.chkHatchInside.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHatchInside.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHatchInside.Location = New System.Drawing.Point(16, 96)
        Me.chkHatchInside.Name = "chkHatchInside"
        Me.chkHatchInside.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHatchInside.Size = New System.Drawing.Size(181, 17)
        Me.chkHatchInside.TabIndex = 149
        Me.chkHatchInside.Tag = "HATCH_INSIDE"
        Me.chkHatchInside.Text = "HatchInside"
        Me.chkHatchInside.UseVisualStyleBackColor = False
        '
        'lblHatchMask
        '
        Me.lblHatchMask.BackColor = System.Drawing.SystemColors.Control
        Me.lblHatchMask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHatchMask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHatchMask.Location = New System.Drawing.Point(96, 72)
        Me.lblHatchMask.Name = "lblHatchMask"
        Me.lblHatchMask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHatchMask.Size = New System.Drawing.Size(105, 17)
        Me.lblHatchMask.TabIndex = 156
        Me.lblHatchMask.Tag = "HATCH_MASK"
        Me.lblHatchMask.Text = "HatchMask"
        '
        'lblHatchDistance
        '
        Me.lblHatchDistance.BackColor = System.Drawing.SystemColors.Control
        Me.lblHatchDistance.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHatchDistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHatchDistance.Location = New System.Drawing.Point(96, 48)
        Me.lblHatchDistance.Name = "lblHatchDistance"
        Me.lblHatchDistance.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHatchDistance.Size = New System.Drawing.Size(105, 17)
        Me.lblHatchDistance.TabIndex = 154
        Me.lblHatchDistance.Tag = "HATCH_DISTANCE"
        Me.lblHatchDistance.Text = "HatchDistance"
        '
        'lblHatchAngle
        '
        Me.lblHatchAngle.BackColor = System.Drawing.SystemColors.Control
        Me.lblHatchAngle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHatchAngle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHatchAngle.Location = New System.Drawing.Point(96, 24)
        Me.lblHatchAngle.Name = "lblHatchAngle"
        Me.lblHatchAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHatchAngle.Size = New System.Drawing.Size(105, 17)
        Me.lblHatchAngle.TabIndex = 151
        Me.lblHatchAngle.Tag = "HATCH_ANGLE"
        Me.lblHatchAngle.Text = "HatchAngle"
        '
        '_Frame1_6
        '
        Me._Frame1_6.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_6.Controls.Add(Me.TXT_PrinterPixelWidth)
        Me._Frame1_6.Controls.Add(Me.Check_PrintPrinterPixelWidth)
        Me._Frame1_6.Controls.Add(Me.cmbPaperSize)
        Me._Frame1_6.Controls.Add(Me.Picture_PrintPaperRGBColor)
        Me._Frame1_6.Controls.Add(Me.chkPrintAllBlackOn)
        Me._Frame1_6.Controls.Add(Me.txtPrintUnit_MM)
        Me._Frame1_6.Controls.Add(Me.txtPrintPaperY_MM)
        Me._Frame1_6.Controls.Add(Me.txtPrintPaperX_MM)
        Me._Frame1_6.Controls.Add(Me.txtPrintPaperMarginXY_MM)
        Me._Frame1_6.Controls.Add(Me.chkPrintLandScapeOn)
        Me._Frame1_6.Controls.Add(Me.txtPrintFactorY)
        Me._Frame1_6.Controls.Add(Me.chkPrintExtendsOn)
        Me._Frame1_6.Controls.Add(Me.chkPrintAllOn)
        Me._Frame1_6.Controls.Add(Me.txtPrintFactorX)
        Me._Frame1_6.Controls.Add(Me.Label_PrinterPixelWidth)
        Me._Frame1_6.Controls.Add(Me.lblPaperSize)
        Me._Frame1_6.Controls.Add(Me.lblPrintUnit_MM)
        Me._Frame1_6.Controls.Add(Me.lblPrintPaperY_MM)
        Me._Frame1_6.Controls.Add(Me.lblPrintPaperX_MM)
        Me._Frame1_6.Controls.Add(Me.lblPrintPaperRGBColor)
        Me._Frame1_6.Controls.Add(Me.lblPrintPaperMarginXY_MM)
        Me._Frame1_6.Controls.Add(Me.lblPrintFactorY)
        Me._Frame1_6.Controls.Add(Me.lblPrintFactorX)
        Me._Frame1_6.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_6, CType(6, Short))
        Me._Frame1_6.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_6.Name = "_Frame1_6"
        Me._Frame1_6.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_6.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_6.TabIndex = 128
        Me._Frame1_6.TabStop = False
        '
        'TXT_PrinterPixelWidth
        '
        Me.TXT_PrinterPixelWidth.AcceptsReturn = True
        Me.TXT_PrinterPixelWidth.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_PrinterPixelWidth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_PrinterPixelWidth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_PrinterPixelWidth.Location = New System.Drawing.Point(200, 192)
        Me.TXT_PrinterPixelWidth.MaxLength = 0
        Me.TXT_PrinterPixelWidth.Name = "TXT_PrinterPixelWidth"
        Me.TXT_PrinterPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_PrinterPixelWidth.Size = New System.Drawing.Size(81, 20)
        Me.TXT_PrinterPixelWidth.TabIndex = 178
        '
        'Check_PrintPrinterPixelWidth
        '
        Me.Check_PrintPrinterPixelWidth.BackColor = System.Drawing.SystemColors.Control
        Me.Check_PrintPrinterPixelWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_PrintPrinterPixelWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_PrintPrinterPixelWidth.Location = New System.Drawing.Point(16, 168)
        Me.Check_PrintPrinterPixelWidth.Name = "Check_PrintPrinterPixelWidth"
        Me.Check_PrintPrinterPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_PrintPrinterPixelWidth.Size = New System.Drawing.Size(257, 17)
        Me.Check_PrintPrinterPixelWidth.TabIndex = 176
        Me.Check_PrintPrinterPixelWidth.Tag = "FrmGeneralOptions_PrintPrinterPixelWidth"
        Me.Check_PrintPrinterPixelWidth.Text = "Print pixel's width"
        Me.Check_PrintPrinterPixelWidth.UseVisualStyleBackColor = False
        '
        'cmbPaperSize
        '
        Me.cmbPaperSize.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPaperSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaperSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbPaperSize.Location = New System.Drawing.Point(336, 144)
        Me.cmbPaperSize.Name = "cmbPaperSize"
        Me.cmbPaperSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbPaperSize.Size = New System.Drawing.Size(161, 21)
        Me.cmbPaperSize.TabIndex = 168
        '
        'Picture_PrintPaperRGBColor
        '
        Me.Picture_PrintPaperRGBColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_PrintPaperRGBColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_PrintPaperRGBColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_PrintPaperRGBColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_PrintPaperRGBColor.Location = New System.Drawing.Point(424, 96)
        Me.Picture_PrintPaperRGBColor.Name = "Picture_PrintPaperRGBColor"
        Me.Picture_PrintPaperRGBColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_PrintPaperRGBColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_PrintPaperRGBColor.TabIndex = 167
        Me.Picture_PrintPaperRGBColor.TabStop = False
        '
        'chkPrintAllBlackOn
        '
        Me.chkPrintAllBlackOn.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrintAllBlackOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrintAllBlackOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrintAllBlackOn.Location = New System.Drawing.Point(16, 24)
        Me.chkPrintAllBlackOn.Name = "chkPrintAllBlackOn"
        Me.chkPrintAllBlackOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrintAllBlackOn.Size = New System.Drawing.Size(197, 17)
        Me.chkPrintAllBlackOn.TabIndex = 146
        Me.chkPrintAllBlackOn.Tag = "PRINT_ALL_BLACK_ON"
        Me.chkPrintAllBlackOn.Text = "PrintAllBlackOn"
        Me.chkPrintAllBlackOn.UseVisualStyleBackColor = False
        '
        'txtPrintUnit_MM
        '
        Me.txtPrintUnit_MM.AcceptsReturn = True
        Me.txtPrintUnit_MM.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintUnit_MM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintUnit_MM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintUnit_MM.Location = New System.Drawing.Point(424, 120)
        Me.txtPrintUnit_MM.MaxLength = 0
        Me.txtPrintUnit_MM.Name = "txtPrintUnit_MM"
        Me.txtPrintUnit_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintUnit_MM.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintUnit_MM.TabIndex = 144
        Me.txtPrintUnit_MM.Text = "0"
        '
        'txtPrintPaperY_MM
        '
        Me.txtPrintPaperY_MM.AcceptsReturn = True
        Me.txtPrintPaperY_MM.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintPaperY_MM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintPaperY_MM.Enabled = False
        Me.txtPrintPaperY_MM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintPaperY_MM.Location = New System.Drawing.Point(424, 192)
        Me.txtPrintPaperY_MM.MaxLength = 0
        Me.txtPrintPaperY_MM.Name = "txtPrintPaperY_MM"
        Me.txtPrintPaperY_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintPaperY_MM.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintPaperY_MM.TabIndex = 142
        Me.txtPrintPaperY_MM.Text = "0"
        '
        'txtPrintPaperX_MM
        '
        Me.txtPrintPaperX_MM.AcceptsReturn = True
        Me.txtPrintPaperX_MM.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintPaperX_MM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintPaperX_MM.Enabled = False
        Me.txtPrintPaperX_MM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintPaperX_MM.Location = New System.Drawing.Point(424, 168)
        Me.txtPrintPaperX_MM.MaxLength = 0
        Me.txtPrintPaperX_MM.Name = "txtPrintPaperX_MM"
        Me.txtPrintPaperX_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintPaperX_MM.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintPaperX_MM.TabIndex = 140
        Me.txtPrintPaperX_MM.Text = "0"
        '
        'txtPrintPaperMarginXY_MM
        '
        Me.txtPrintPaperMarginXY_MM.AcceptsReturn = True
        Me.txtPrintPaperMarginXY_MM.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintPaperMarginXY_MM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintPaperMarginXY_MM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintPaperMarginXY_MM.Location = New System.Drawing.Point(424, 72)
        Me.txtPrintPaperMarginXY_MM.MaxLength = 0
        Me.txtPrintPaperMarginXY_MM.Name = "txtPrintPaperMarginXY_MM"
        Me.txtPrintPaperMarginXY_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintPaperMarginXY_MM.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintPaperMarginXY_MM.TabIndex = 137
        Me.txtPrintPaperMarginXY_MM.Text = "0"
        '
        'chkPrintLandScapeOn
        '
        Me.chkPrintLandScapeOn.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrintLandScapeOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrintLandScapeOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrintLandScapeOn.Location = New System.Drawing.Point(16, 96)
        Me.chkPrintLandScapeOn.Name = "chkPrintLandScapeOn"
        Me.chkPrintLandScapeOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrintLandScapeOn.Size = New System.Drawing.Size(197, 17)
        Me.chkPrintLandScapeOn.TabIndex = 136
        Me.chkPrintLandScapeOn.Tag = "PRINT_LANDSCAPE_ON"
        Me.chkPrintLandScapeOn.Text = "PrintLandScapeOn"
        Me.chkPrintLandScapeOn.UseVisualStyleBackColor = False
        '
        'txtPrintFactorY
        '
        Me.txtPrintFactorY.AcceptsReturn = True
        Me.txtPrintFactorY.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintFactorY.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintFactorY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintFactorY.Location = New System.Drawing.Point(424, 48)
        Me.txtPrintFactorY.MaxLength = 0
        Me.txtPrintFactorY.Name = "txtPrintFactorY"
        Me.txtPrintFactorY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintFactorY.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintFactorY.TabIndex = 134
        Me.txtPrintFactorY.Text = "0"
        '
        'chkPrintExtendsOn
        '
        Me.chkPrintExtendsOn.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrintExtendsOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrintExtendsOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrintExtendsOn.Location = New System.Drawing.Point(16, 72)
        Me.chkPrintExtendsOn.Name = "chkPrintExtendsOn"
        Me.chkPrintExtendsOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrintExtendsOn.Size = New System.Drawing.Size(197, 17)
        Me.chkPrintExtendsOn.TabIndex = 131
        Me.chkPrintExtendsOn.Tag = "PRINT_EXTENDS_ON"
        Me.chkPrintExtendsOn.Text = "PrintExtendsOn"
        Me.chkPrintExtendsOn.UseVisualStyleBackColor = False
        '
        'chkPrintAllOn
        '
        Me.chkPrintAllOn.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrintAllOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrintAllOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrintAllOn.Location = New System.Drawing.Point(16, 48)
        Me.chkPrintAllOn.Name = "chkPrintAllOn"
        Me.chkPrintAllOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrintAllOn.Size = New System.Drawing.Size(201, 17)
        Me.chkPrintAllOn.TabIndex = 130
        Me.chkPrintAllOn.Tag = "PRINT_ALL"
        Me.chkPrintAllOn.Text = "PrintAllOn"
        Me.chkPrintAllOn.UseVisualStyleBackColor = False
        '
        'txtPrintFactorX
        '
        Me.txtPrintFactorX.AcceptsReturn = True
        Me.txtPrintFactorX.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrintFactorX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPrintFactorX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrintFactorX.Location = New System.Drawing.Point(424, 24)
        Me.txtPrintFactorX.MaxLength = 0
        Me.txtPrintFactorX.Name = "txtPrintFactorX"
        Me.txtPrintFactorX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPrintFactorX.Size = New System.Drawing.Size(73, 20)
        Me.txtPrintFactorX.TabIndex = 129
        Me.txtPrintFactorX.Text = "0"
        '
        'Label_PrinterPixelWidth
        '
        Me.Label_PrinterPixelWidth.BackColor = System.Drawing.SystemColors.Control
        Me.Label_PrinterPixelWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_PrinterPixelWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_PrinterPixelWidth.Location = New System.Drawing.Point(8, 192)
        Me.Label_PrinterPixelWidth.Name = "Label_PrinterPixelWidth"
        Me.Label_PrinterPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_PrinterPixelWidth.Size = New System.Drawing.Size(185, 17)
        Me.Label_PrinterPixelWidth.TabIndex = 177
        Me.Label_PrinterPixelWidth.Tag = "FrmGeneralOptions_PrinterPixelWidth"
        Me.Label_PrinterPixelWidth.Text = "Printer pixel width mm"
        Me.Label_PrinterPixelWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPaperSize
        '
        Me.lblPaperSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblPaperSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPaperSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPaperSize.Location = New System.Drawing.Point(88, 144)
        Me.lblPaperSize.Name = "lblPaperSize"
        Me.lblPaperSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPaperSize.Size = New System.Drawing.Size(241, 17)
        Me.lblPaperSize.TabIndex = 169
        Me.lblPaperSize.Tag = "PRINT_PAPER_SIZE"
        Me.lblPaperSize.Text = "PaperSize"
        Me.lblPaperSize.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintUnit_MM
        '
        Me.lblPrintUnit_MM.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintUnit_MM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintUnit_MM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintUnit_MM.Location = New System.Drawing.Point(224, 120)
        Me.lblPrintUnit_MM.Name = "lblPrintUnit_MM"
        Me.lblPrintUnit_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintUnit_MM.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintUnit_MM.TabIndex = 145
        Me.lblPrintUnit_MM.Tag = "PRINT_UNIT_MM"
        Me.lblPrintUnit_MM.Text = "PrintUnit_MM:"
        Me.lblPrintUnit_MM.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintPaperY_MM
        '
        Me.lblPrintPaperY_MM.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintPaperY_MM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintPaperY_MM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintPaperY_MM.Location = New System.Drawing.Point(224, 192)
        Me.lblPrintPaperY_MM.Name = "lblPrintPaperY_MM"
        Me.lblPrintPaperY_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintPaperY_MM.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintPaperY_MM.TabIndex = 143
        Me.lblPrintPaperY_MM.Tag = "PRINT_PAPER_Y_MM"
        Me.lblPrintPaperY_MM.Text = "PrintPaperY_MM"
        Me.lblPrintPaperY_MM.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintPaperX_MM
        '
        Me.lblPrintPaperX_MM.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintPaperX_MM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintPaperX_MM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintPaperX_MM.Location = New System.Drawing.Point(224, 168)
        Me.lblPrintPaperX_MM.Name = "lblPrintPaperX_MM"
        Me.lblPrintPaperX_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintPaperX_MM.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintPaperX_MM.TabIndex = 141
        Me.lblPrintPaperX_MM.Tag = "PRINT_PAPER_X_MM"
        Me.lblPrintPaperX_MM.Text = "PrintPaperX_MM"
        Me.lblPrintPaperX_MM.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintPaperRGBColor
        '
        Me.lblPrintPaperRGBColor.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintPaperRGBColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintPaperRGBColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintPaperRGBColor.Location = New System.Drawing.Point(224, 96)
        Me.lblPrintPaperRGBColor.Name = "lblPrintPaperRGBColor"
        Me.lblPrintPaperRGBColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintPaperRGBColor.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintPaperRGBColor.TabIndex = 139
        Me.lblPrintPaperRGBColor.Tag = "PRINT_PAPER_RGBCOLOR"
        Me.lblPrintPaperRGBColor.Text = "PrintPaperRGBColor:"
        Me.lblPrintPaperRGBColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintPaperMarginXY_MM
        '
        Me.lblPrintPaperMarginXY_MM.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintPaperMarginXY_MM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintPaperMarginXY_MM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintPaperMarginXY_MM.Location = New System.Drawing.Point(224, 72)
        Me.lblPrintPaperMarginXY_MM.Name = "lblPrintPaperMarginXY_MM"
        Me.lblPrintPaperMarginXY_MM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintPaperMarginXY_MM.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintPaperMarginXY_MM.TabIndex = 138
        Me.lblPrintPaperMarginXY_MM.Tag = "PRINT_PAPER_MARGIN_XY_MM"
        Me.lblPrintPaperMarginXY_MM.Text = "PrintPaperMarginXY_MM:"
        Me.lblPrintPaperMarginXY_MM.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintFactorY
        '
        Me.lblPrintFactorY.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintFactorY.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintFactorY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintFactorY.Location = New System.Drawing.Point(224, 48)
        Me.lblPrintFactorY.Name = "lblPrintFactorY"
        Me.lblPrintFactorY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintFactorY.Size = New System.Drawing.Size(193, 17)
        Me.lblPrintFactorY.TabIndex = 135
        Me.lblPrintFactorY.Tag = "PRINT_FACTOR_Y"
        Me.lblPrintFactorY.Text = "PrintFactorY:"
        Me.lblPrintFactorY.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPrintFactorX
        '
        Me.lblPrintFactorX.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrintFactorX.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrintFactorX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrintFactorX.Location = New System.Drawing.Point(232, 24)
        Me.lblPrintFactorX.Name = "lblPrintFactorX"
        Me.lblPrintFactorX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrintFactorX.Size = New System.Drawing.Size(185, 17)
        Me.lblPrintFactorX.TabIndex = 132
        Me.lblPrintFactorX.Tag = "PRINT_FACTOR_X"
        Me.lblPrintFactorX.Text = "PrintFactorX:"
        Me.lblPrintFactorX.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_Frame1_5
        '
        Me._Frame1_5.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_5.Controls.Add(Me.CMB_DimFractionalTick)
        Me._Frame1_5.Controls.Add(Me.CMB_AngularUnitFormat)
        Me._Frame1_5.Controls.Add(Me.CMB_DimUnitFormat)
        Me._Frame1_5.Controls.Add(Me.CMB_Font1)
        Me._Frame1_5.Controls.Add(Me.txtArrowSize)
        Me._Frame1_5.Controls.Add(Me.txtDecimals)
        Me._Frame1_5.Controls.Add(Me.txtDefText)
        Me._Frame1_5.Controls.Add(Me.txtDist)
        Me._Frame1_5.Controls.Add(Me.txtFactor)
        Me._Frame1_5.Controls.Add(Me.txtInExtLines)
        Me._Frame1_5.Controls.Add(Me.txtOutExtLines)
        Me._Frame1_5.Controls.Add(Me.txtScale)
        Me._Frame1_5.Controls.Add(Me.chkTextAbove)
        Me._Frame1_5.Controls.Add(Me.cCyrazo2)
        Me._Frame1_5.Controls.Add(Me.chkTextHorizontal)
        Me._Frame1_5.Controls.Add(Me.txtTextScale)
        Me._Frame1_5.Controls.Add(Me.chkTextVerticalToLine)
        Me._Frame1_5.Controls.Add(Me.txtTickSize)
        Me._Frame1_5.Controls.Add(Me.cmbArrowType)
        Me._Frame1_5.Controls.Add(Me.Label_DimFractionalTick)
        Me._Frame1_5.Controls.Add(Me.Label_AngularFormat)
        Me._Frame1_5.Controls.Add(Me.Label_UnitFormat)
        Me._Frame1_5.Controls.Add(Me.lblArrowSize)
        Me._Frame1_5.Controls.Add(Me.lblArrowType)
        Me._Frame1_5.Controls.Add(Me.lblDecimals)
        Me._Frame1_5.Controls.Add(Me.lblDefText)
        Me._Frame1_5.Controls.Add(Me.lblDist)
        Me._Frame1_5.Controls.Add(Me.lblFactor)
        Me._Frame1_5.Controls.Add(Me.lblInExtLines)
        Me._Frame1_5.Controls.Add(Me.lblOutExtLines)
        Me._Frame1_5.Controls.Add(Me.lblScale)
        Me._Frame1_5.Controls.Add(Me.lblTextFont)
        Me._Frame1_5.Controls.Add(Me.lblTextScale)
        Me._Frame1_5.Controls.Add(Me.lblTickSize)
        Me._Frame1_5.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_5, CType(5, Short))
        Me._Frame1_5.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_5.Name = "_Frame1_5"
        Me._Frame1_5.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_5.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_5.TabIndex = 100
        Me._Frame1_5.TabStop = False
        '
        'CMB_DimFractionalTick
        '
        Me.CMB_DimFractionalTick.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_DimFractionalTick.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_DimFractionalTick.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_DimFractionalTick.Location = New System.Drawing.Point(160, 208)
        Me.CMB_DimFractionalTick.Name = "CMB_DimFractionalTick"
        Me.CMB_DimFractionalTick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_DimFractionalTick.Size = New System.Drawing.Size(65, 21)
        Me.CMB_DimFractionalTick.TabIndex = 184
        '
        'CMB_AngularUnitFormat
        '
        Me.CMB_AngularUnitFormat.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_AngularUnitFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_AngularUnitFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_AngularUnitFormat.Location = New System.Drawing.Point(376, 208)
        Me.CMB_AngularUnitFormat.Name = "CMB_AngularUnitFormat"
        Me.CMB_AngularUnitFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_AngularUnitFormat.Size = New System.Drawing.Size(145, 21)
        Me.CMB_AngularUnitFormat.TabIndex = 183
        '
        'CMB_DimUnitFormat
        '
        Me.CMB_DimUnitFormat.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_DimUnitFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_DimUnitFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_DimUnitFormat.Location = New System.Drawing.Point(104, 184)
        Me.CMB_DimUnitFormat.Name = "CMB_DimUnitFormat"
        Me.CMB_DimUnitFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_DimUnitFormat.Size = New System.Drawing.Size(121, 21)
        Me.CMB_DimUnitFormat.TabIndex = 180
        '
        'CMB_Font1
        '
        Me.CMB_Font1.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Font1.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Font1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Font1.Location = New System.Drawing.Point(376, 128)
        Me.CMB_Font1.Name = "CMB_Font1"
        Me.CMB_Font1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Font1.Size = New System.Drawing.Size(145, 21)
        Me.CMB_Font1.TabIndex = 170
        '
        'txtArrowSize
        '
        Me.txtArrowSize.AcceptsReturn = True
        Me.txtArrowSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtArrowSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtArrowSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtArrowSize.Location = New System.Drawing.Point(312, 16)
        Me.txtArrowSize.MaxLength = 0
        Me.txtArrowSize.Name = "txtArrowSize"
        Me.txtArrowSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtArrowSize.Size = New System.Drawing.Size(49, 20)
        Me.txtArrowSize.TabIndex = 114
        Me.txtArrowSize.Text = "0"
        '
        'txtDecimals
        '
        Me.txtDecimals.AcceptsReturn = True
        Me.txtDecimals.BackColor = System.Drawing.SystemColors.Window
        Me.txtDecimals.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDecimals.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDecimals.Location = New System.Drawing.Point(312, 64)
        Me.txtDecimals.MaxLength = 0
        Me.txtDecimals.Name = "txtDecimals"
        Me.txtDecimals.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDecimals.Size = New System.Drawing.Size(49, 20)
        Me.txtDecimals.TabIndex = 113
        Me.txtDecimals.Text = "0"
        '
        'txtDefText
        '
        Me.txtDefText.AcceptsReturn = True
        Me.txtDefText.BackColor = System.Drawing.SystemColors.Window
        Me.txtDefText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDefText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDefText.Location = New System.Drawing.Point(312, 88)
        Me.txtDefText.MaxLength = 0
        Me.txtDefText.Name = "txtDefText"
        Me.txtDefText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDefText.Size = New System.Drawing.Size(49, 20)
        Me.txtDefText.TabIndex = 112
        '
        'txtDist
        '
        Me.txtDist.AcceptsReturn = True
        Me.txtDist.BackColor = System.Drawing.SystemColors.Window
        Me.txtDist.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDist.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDist.Location = New System.Drawing.Point(312, 112)
        Me.txtDist.MaxLength = 0
        Me.txtDist.Name = "txtDist"
        Me.txtDist.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDist.Size = New System.Drawing.Size(49, 20)
        Me.txtDist.TabIndex = 111
        Me.txtDist.Text = "0"
        '
        'txtFactor
        '
        Me.txtFactor.AcceptsReturn = True
        Me.txtFactor.BackColor = System.Drawing.SystemColors.Window
        Me.txtFactor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFactor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFactor.Location = New System.Drawing.Point(312, 136)
        Me.txtFactor.MaxLength = 0
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFactor.Size = New System.Drawing.Size(49, 20)
        Me.txtFactor.TabIndex = 110
        Me.txtFactor.Text = "0"
        '
        'txtInExtLines
        '
        Me.txtInExtLines.AcceptsReturn = True
        Me.txtInExtLines.BackColor = System.Drawing.SystemColors.Window
        Me.txtInExtLines.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInExtLines.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInExtLines.Location = New System.Drawing.Point(312, 160)
        Me.txtInExtLines.MaxLength = 0
        Me.txtInExtLines.Name = "txtInExtLines"
        Me.txtInExtLines.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInExtLines.Size = New System.Drawing.Size(49, 20)
        Me.txtInExtLines.TabIndex = 109
        Me.txtInExtLines.Text = "0"
        '
        'txtOutExtLines
        '
        Me.txtOutExtLines.AcceptsReturn = True
        Me.txtOutExtLines.BackColor = System.Drawing.SystemColors.Window
        Me.txtOutExtLines.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtOutExtLines.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtOutExtLines.Location = New System.Drawing.Point(312, 184)
        Me.txtOutExtLines.MaxLength = 0
        Me.txtOutExtLines.Name = "txtOutExtLines"
        Me.txtOutExtLines.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtOutExtLines.Size = New System.Drawing.Size(49, 20)
        Me.txtOutExtLines.TabIndex = 108
        Me.txtOutExtLines.Text = "0"
        '
        'txtScale
        '
        Me.txtScale.AcceptsReturn = True
        Me.txtScale.BackColor = System.Drawing.SystemColors.Window
        Me.txtScale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtScale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtScale.Location = New System.Drawing.Point(472, 184)
        Me.txtScale.MaxLength = 0
        Me.txtScale.Name = "txtScale"
        Me.txtScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtScale.Size = New System.Drawing.Size(49, 20)
        Me.txtScale.TabIndex = 107
        Me.txtScale.Text = "0"
        '
        'chkTextAbove
        '
        Me.chkTextAbove.BackColor = System.Drawing.SystemColors.Control
        Me.chkTextAbove.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTextAbove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTextAbove.Location = New System.Drawing.Point(376, 16)
        Me.chkTextAbove.Name = "chkTextAbove"
        Me.chkTextAbove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTextAbove.Size = New System.Drawing.Size(141, 17)
        Me.chkTextAbove.TabIndex = 106
        Me.chkTextAbove.Tag = "DIM_TEXT_ABOVE"
        Me.chkTextAbove.Text = "Text above"
        Me.chkTextAbove.UseVisualStyleBackColor = False
        '
        'cCyrazo2
        '
        Me.cCyrazo2.AutoRedraw = True
        Me.cCyrazo2.BackColor = System.Drawing.Color.White
        Me.cCyrazo2.BackgroundImage = CType(resources.GetObject("cCyrazo2.BackgroundImage"), System.Drawing.Image)
        Me.cCyrazo2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cCyrazo2.BorderStyle = CType(0, Short)
        Me.cCyrazo2.Command = CType(31, Cyrazo.CyrazoCommand)
        Me.cCyrazo2.ContinueUndo = False
        Me.cCyrazo2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cCyrazo2.filename = Nothing
        Me.cCyrazo2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.cCyrazo2.FontBold = False
        Me.cCyrazo2.FontCharset = CType(161, Short)
        Me.cCyrazo2.FontItalic = False
        Me.cCyrazo2.FontName = "Arial"
        Me.cCyrazo2.FontSize = 8
        Me.cCyrazo2.FontStrikethrough = False
        Me.cCyrazo2.FontUnderline = False
        Me.cCyrazo2.ForeColor = System.Drawing.Color.Black
        Me.cCyrazo2.IsChanged = False
        Me.cCyrazo2.Language = CType(1, Cyrazo.CyrazoLanguage)
        Me.cCyrazo2.Location = New System.Drawing.Point(15, 16)
        Me.cCyrazo2.LockEdit = False
        Me.cCyrazo2.Name = "cCyrazo2"
        Me.cCyrazo2.PauseCyrazo = False
        Me.cCyrazo2.PauseCyrazoEvents = False
        Me.cCyrazo2.Pen3DElevetion = 0.0!
        Me.cCyrazo2.Pen3DHeight = 3.1!
        Me.cCyrazo2.PenColor = CType(0, Short)
        Me.cCyrazo2.PenFontNumber = CType(1, Short)
        Me.cCyrazo2.PenFontScale = 1.0!
        Me.cCyrazo2.PenLayer = CType(0, Short)
        Me.cCyrazo2.PenLineStyle = CType(0, Short)
        Me.cCyrazo2.PenLineStyleScale = 1.0!
        Me.cCyrazo2.PenPointRadius = 0.2!
        Me.cCyrazo2.PenPointStyle = CType(0, Short)
        Me.cCyrazo2.PenWidth = CType(1, Short)
        Me.cCyrazo2.ScrollBars = CType(3, Cyrazo.CyrazoScrollBarsStatus)
        Me.cCyrazo2.Size = New System.Drawing.Size(210, 157)
        Me.cCyrazo2.TabIndex = 185
        Me.cCyrazo2.UndoRecorderOn = False
        Me.cCyrazo2.UserName = Nothing
        Me.cCyrazo2.UserSerialNumber = Nothing
        '
        'chkTextHorizontal
        '
        Me.chkTextHorizontal.BackColor = System.Drawing.SystemColors.Control
        Me.chkTextHorizontal.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTextHorizontal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTextHorizontal.Location = New System.Drawing.Point(376, 40)
        Me.chkTextHorizontal.Name = "chkTextHorizontal"
        Me.chkTextHorizontal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTextHorizontal.Size = New System.Drawing.Size(141, 17)
        Me.chkTextHorizontal.TabIndex = 105
        Me.chkTextHorizontal.Tag = "DIM_TEXT_HOR"
        Me.chkTextHorizontal.Text = "Text horizontal"
        Me.chkTextHorizontal.UseVisualStyleBackColor = False
        '
        'txtTextScale
        '
        Me.txtTextScale.AcceptsReturn = True
        Me.txtTextScale.BackColor = System.Drawing.SystemColors.Window
        Me.txtTextScale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTextScale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTextScale.Location = New System.Drawing.Point(472, 88)
        Me.txtTextScale.MaxLength = 0
        Me.txtTextScale.Name = "txtTextScale"
        Me.txtTextScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTextScale.Size = New System.Drawing.Size(49, 20)
        Me.txtTextScale.TabIndex = 104
        Me.txtTextScale.Text = "0"
        '
        'chkTextVerticalToLine
        '
        Me.chkTextVerticalToLine.BackColor = System.Drawing.SystemColors.Control
        Me.chkTextVerticalToLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTextVerticalToLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTextVerticalToLine.Location = New System.Drawing.Point(376, 64)
        Me.chkTextVerticalToLine.Name = "chkTextVerticalToLine"
        Me.chkTextVerticalToLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTextVerticalToLine.Size = New System.Drawing.Size(141, 17)
        Me.chkTextVerticalToLine.TabIndex = 103
        Me.chkTextVerticalToLine.Tag = "DIM_TEXT_VER_LINE"
        Me.chkTextVerticalToLine.Text = "Text vertical to line"
        Me.chkTextVerticalToLine.UseVisualStyleBackColor = False
        '
        'txtTickSize
        '
        Me.txtTickSize.AcceptsReturn = True
        Me.txtTickSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtTickSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTickSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTickSize.Location = New System.Drawing.Point(472, 160)
        Me.txtTickSize.MaxLength = 0
        Me.txtTickSize.Name = "txtTickSize"
        Me.txtTickSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTickSize.Size = New System.Drawing.Size(49, 20)
        Me.txtTickSize.TabIndex = 102
        Me.txtTickSize.Text = "0"
        '
        'cmbArrowType
        '
        Me.cmbArrowType.BackColor = System.Drawing.SystemColors.Window
        Me.cmbArrowType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbArrowType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArrowType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbArrowType.Location = New System.Drawing.Point(312, 40)
        Me.cmbArrowType.Name = "cmbArrowType"
        Me.cmbArrowType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbArrowType.Size = New System.Drawing.Size(41, 21)
        Me.cmbArrowType.TabIndex = 101
        '
        'Label_DimFractionalTick
        '
        Me.Label_DimFractionalTick.BackColor = System.Drawing.SystemColors.Control
        Me.Label_DimFractionalTick.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_DimFractionalTick.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_DimFractionalTick.Location = New System.Drawing.Point(8, 208)
        Me.Label_DimFractionalTick.Name = "Label_DimFractionalTick"
        Me.Label_DimFractionalTick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_DimFractionalTick.Size = New System.Drawing.Size(137, 17)
        Me.Label_DimFractionalTick.TabIndex = 185
        Me.Label_DimFractionalTick.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_AngularFormat
        '
        Me.Label_AngularFormat.BackColor = System.Drawing.SystemColors.Control
        Me.Label_AngularFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_AngularFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_AngularFormat.Location = New System.Drawing.Point(240, 208)
        Me.Label_AngularFormat.Name = "Label_AngularFormat"
        Me.Label_AngularFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_AngularFormat.Size = New System.Drawing.Size(129, 17)
        Me.Label_AngularFormat.TabIndex = 182
        Me.Label_AngularFormat.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_UnitFormat
        '
        Me.Label_UnitFormat.BackColor = System.Drawing.SystemColors.Control
        Me.Label_UnitFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_UnitFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_UnitFormat.Location = New System.Drawing.Point(8, 176)
        Me.Label_UnitFormat.Name = "Label_UnitFormat"
        Me.Label_UnitFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_UnitFormat.Size = New System.Drawing.Size(89, 33)
        Me.Label_UnitFormat.TabIndex = 181
        Me.Label_UnitFormat.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblArrowSize
        '
        Me.lblArrowSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblArrowSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArrowSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArrowSize.Location = New System.Drawing.Point(224, 16)
        Me.lblArrowSize.Name = "lblArrowSize"
        Me.lblArrowSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblArrowSize.Size = New System.Drawing.Size(81, 17)
        Me.lblArrowSize.TabIndex = 126
        Me.lblArrowSize.Tag = "DIM_ARROW_SIZE"
        Me.lblArrowSize.Text = "Arrow size:"
        Me.lblArrowSize.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblArrowType
        '
        Me.lblArrowType.BackColor = System.Drawing.SystemColors.Control
        Me.lblArrowType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArrowType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArrowType.Location = New System.Drawing.Point(224, 40)
        Me.lblArrowType.Name = "lblArrowType"
        Me.lblArrowType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblArrowType.Size = New System.Drawing.Size(81, 17)
        Me.lblArrowType.TabIndex = 125
        Me.lblArrowType.Tag = "DIM_ARROW_TYPE"
        Me.lblArrowType.Text = "Arrow type:"
        Me.lblArrowType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDecimals
        '
        Me.lblDecimals.BackColor = System.Drawing.SystemColors.Control
        Me.lblDecimals.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDecimals.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDecimals.Location = New System.Drawing.Point(224, 64)
        Me.lblDecimals.Name = "lblDecimals"
        Me.lblDecimals.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDecimals.Size = New System.Drawing.Size(81, 17)
        Me.lblDecimals.TabIndex = 124
        Me.lblDecimals.Tag = "DIM_DECIMALS"
        Me.lblDecimals.Text = "Decimals:"
        Me.lblDecimals.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDefText
        '
        Me.lblDefText.BackColor = System.Drawing.SystemColors.Control
        Me.lblDefText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDefText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDefText.Location = New System.Drawing.Point(224, 88)
        Me.lblDefText.Name = "lblDefText"
        Me.lblDefText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDefText.Size = New System.Drawing.Size(81, 17)
        Me.lblDefText.TabIndex = 123
        Me.lblDefText.Tag = "DIM_DEF_TEXT"
        Me.lblDefText.Text = "DefText:"
        Me.lblDefText.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDist
        '
        Me.lblDist.BackColor = System.Drawing.SystemColors.Control
        Me.lblDist.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDist.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDist.Location = New System.Drawing.Point(224, 112)
        Me.lblDist.Name = "lblDist"
        Me.lblDist.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDist.Size = New System.Drawing.Size(81, 17)
        Me.lblDist.TabIndex = 122
        Me.lblDist.Tag = "DIM_DIST"
        Me.lblDist.Text = "Distance:"
        Me.lblDist.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFactor
        '
        Me.lblFactor.BackColor = System.Drawing.SystemColors.Control
        Me.lblFactor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFactor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFactor.Location = New System.Drawing.Point(224, 136)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFactor.Size = New System.Drawing.Size(81, 17)
        Me.lblFactor.TabIndex = 121
        Me.lblFactor.Tag = "DIM_FACTOR"
        Me.lblFactor.Text = "Factor:"
        Me.lblFactor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblInExtLines
        '
        Me.lblInExtLines.BackColor = System.Drawing.SystemColors.Control
        Me.lblInExtLines.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInExtLines.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInExtLines.Location = New System.Drawing.Point(224, 160)
        Me.lblInExtLines.Name = "lblInExtLines"
        Me.lblInExtLines.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInExtLines.Size = New System.Drawing.Size(81, 17)
        Me.lblInExtLines.TabIndex = 120
        Me.lblInExtLines.Tag = "DIM_INEXTLINES"
        Me.lblInExtLines.Text = "InExtLines:"
        Me.lblInExtLines.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblOutExtLines
        '
        Me.lblOutExtLines.BackColor = System.Drawing.SystemColors.Control
        Me.lblOutExtLines.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOutExtLines.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOutExtLines.Location = New System.Drawing.Point(224, 184)
        Me.lblOutExtLines.Name = "lblOutExtLines"
        Me.lblOutExtLines.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOutExtLines.Size = New System.Drawing.Size(81, 17)
        Me.lblOutExtLines.TabIndex = 119
        Me.lblOutExtLines.Tag = "DIM_OUTEXTLINES"
        Me.lblOutExtLines.Text = "OutExtLines:"
        Me.lblOutExtLines.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblScale
        '
        Me.lblScale.BackColor = System.Drawing.SystemColors.Control
        Me.lblScale.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScale.Location = New System.Drawing.Point(368, 184)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScale.Size = New System.Drawing.Size(97, 17)
        Me.lblScale.TabIndex = 118
        Me.lblScale.Tag = "DIM_SCALE"
        Me.lblScale.Text = "Scale:"
        Me.lblScale.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTextFont
        '
        Me.lblTextFont.BackColor = System.Drawing.SystemColors.Control
        Me.lblTextFont.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTextFont.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTextFont.Location = New System.Drawing.Point(368, 112)
        Me.lblTextFont.Name = "lblTextFont"
        Me.lblTextFont.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTextFont.Size = New System.Drawing.Size(145, 17)
        Me.lblTextFont.TabIndex = 117
        Me.lblTextFont.Tag = "DIM_TEXT_FONT"
        Me.lblTextFont.Text = "Text font:"
        Me.lblTextFont.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTextScale
        '
        Me.lblTextScale.BackColor = System.Drawing.SystemColors.Control
        Me.lblTextScale.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTextScale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTextScale.Location = New System.Drawing.Point(368, 88)
        Me.lblTextScale.Name = "lblTextScale"
        Me.lblTextScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTextScale.Size = New System.Drawing.Size(97, 17)
        Me.lblTextScale.TabIndex = 116
        Me.lblTextScale.Tag = "DIM_TEXT_SCALE"
        Me.lblTextScale.Text = "Text scale:"
        Me.lblTextScale.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTickSize
        '
        Me.lblTickSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblTickSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTickSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTickSize.Location = New System.Drawing.Point(368, 160)
        Me.lblTickSize.Name = "lblTickSize"
        Me.lblTickSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTickSize.Size = New System.Drawing.Size(97, 17)
        Me.lblTickSize.TabIndex = 115
        Me.lblTickSize.Tag = "DIM_TICK_SIZE"
        Me.lblTickSize.Text = "Tick size:"
        Me.lblTickSize.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_Frame1_4
        '
        Me._Frame1_4.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_4.Controls.Add(Me.Combo_DrawingLanguage)
        Me._Frame1_4.Controls.Add(Me.Combo_Language)
        Me._Frame1_4.Controls.Add(Me.Label_DrawingLanguage)
        Me._Frame1_4.Controls.Add(Me.Label_ProgramLanguage)
        Me._Frame1_4.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_4, CType(4, Short))
        Me._Frame1_4.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_4.Name = "_Frame1_4"
        Me._Frame1_4.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_4.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_4.TabIndex = 92
        Me._Frame1_4.TabStop = False
        '
        'Combo_DrawingLanguage
        '
        Me.Combo_DrawingLanguage.BackColor = System.Drawing.SystemColors.Window
        Me.Combo_DrawingLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.Combo_DrawingLanguage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Combo_DrawingLanguage.Location = New System.Drawing.Point(152, 48)
        Me.Combo_DrawingLanguage.Name = "Combo_DrawingLanguage"
        Me.Combo_DrawingLanguage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Combo_DrawingLanguage.Size = New System.Drawing.Size(273, 21)
        Me.Combo_DrawingLanguage.TabIndex = 96
        '
        'Combo_Language
        '
        Me.Combo_Language.BackColor = System.Drawing.SystemColors.Window
        Me.Combo_Language.Cursor = System.Windows.Forms.Cursors.Default
        Me.Combo_Language.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Combo_Language.Location = New System.Drawing.Point(152, 16)
        Me.Combo_Language.Name = "Combo_Language"
        Me.Combo_Language.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Combo_Language.Size = New System.Drawing.Size(273, 21)
        Me.Combo_Language.TabIndex = 93
        '
        'Label_DrawingLanguage
        '
        Me.Label_DrawingLanguage.BackColor = System.Drawing.SystemColors.Control
        Me.Label_DrawingLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_DrawingLanguage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_DrawingLanguage.Location = New System.Drawing.Point(8, 48)
        Me.Label_DrawingLanguage.Name = "Label_DrawingLanguage"
        Me.Label_DrawingLanguage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_DrawingLanguage.Size = New System.Drawing.Size(137, 25)
        Me.Label_DrawingLanguage.TabIndex = 95
        Me.Label_DrawingLanguage.Tag = "FrmGeneralOptions_DrawingLanguage"
        Me.Label_DrawingLanguage.Text = "Drawing language"
        '
        'Label_ProgramLanguage
        '
        Me.Label_ProgramLanguage.BackColor = System.Drawing.SystemColors.Control
        Me.Label_ProgramLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_ProgramLanguage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_ProgramLanguage.Location = New System.Drawing.Point(8, 16)
        Me.Label_ProgramLanguage.Name = "Label_ProgramLanguage"
        Me.Label_ProgramLanguage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_ProgramLanguage.Size = New System.Drawing.Size(137, 25)
        Me.Label_ProgramLanguage.TabIndex = 94
        Me.Label_ProgramLanguage.Tag = "FrmGeneralOptions_ProgramLanguage"
        Me.Label_ProgramLanguage.Text = "Program language"
        '
        '_Frame1_3
        '
        Me._Frame1_3.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_3.Controls.Add(Me.Frame3)
        Me._Frame1_3.Controls.Add(Me.Frame2)
        Me._Frame1_3.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_3, CType(3, Short))
        Me._Frame1_3.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_3.Name = "_Frame1_3"
        Me._Frame1_3.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_3.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_3.TabIndex = 54
        Me._Frame1_3.TabStop = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.Check_GridLinesOn)
        Me.Frame3.Controls.Add(Me.Check_SnapOn)
        Me.Frame3.Controls.Add(Me._TXT_DY_1)
        Me.Frame3.Controls.Add(Me._TXT_DY_0)
        Me.Frame3.Controls.Add(Me._TXT_DX_1)
        Me.Frame3.Controls.Add(Me._TXT_DX_0)
        Me.Frame3.Controls.Add(Me.Check_GridOn)
        Me.Frame3.Controls.Add(Me.Label_DY)
        Me.Frame3.Controls.Add(Me.Label_DX)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(256, 0)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(265, 121)
        Me.Frame3.TabIndex = 65
        Me.Frame3.TabStop = False
        '
        'Check_GridLinesOn
        '
        Me.Check_GridLinesOn.BackColor = System.Drawing.SystemColors.Control
        Me.Check_GridLinesOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_GridLinesOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_GridLinesOn.Location = New System.Drawing.Point(8, 88)
        Me.Check_GridLinesOn.Name = "Check_GridLinesOn"
        Me.Check_GridLinesOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_GridLinesOn.Size = New System.Drawing.Size(137, 17)
        Me.Check_GridLinesOn.TabIndex = 72
        Me.Check_GridLinesOn.Tag = "FrmGeneralOptions_GridLinesOn"
        Me.Check_GridLinesOn.Text = "Grid Lines On"
        Me.Check_GridLinesOn.UseVisualStyleBackColor = False
        '
        'Check_SnapOn
        '
        Me.Check_SnapOn.BackColor = System.Drawing.SystemColors.Control
        Me.Check_SnapOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_SnapOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_SnapOn.Location = New System.Drawing.Point(8, 40)
        Me.Check_SnapOn.Name = "Check_SnapOn"
        Me.Check_SnapOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_SnapOn.Size = New System.Drawing.Size(129, 17)
        Me.Check_SnapOn.TabIndex = 71
        Me.Check_SnapOn.Tag = "FrmGeneralOptions_SnapOn"
        Me.Check_SnapOn.Text = "Snap On"
        Me.Check_SnapOn.UseVisualStyleBackColor = False
        '
        '_TXT_DY_1
        '
        Me._TXT_DY_1.AcceptsReturn = True
        Me._TXT_DY_1.BackColor = System.Drawing.SystemColors.Window
        Me._TXT_DY_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._TXT_DY_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_DY.SetIndex(Me._TXT_DY_1, CType(1, Short))
        Me._TXT_DY_1.Location = New System.Drawing.Point(208, 64)
        Me._TXT_DY_1.MaxLength = 0
        Me._TXT_DY_1.Name = "_TXT_DY_1"
        Me._TXT_DY_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._TXT_DY_1.Size = New System.Drawing.Size(49, 20)
        Me._TXT_DY_1.TabIndex = 70
        '
        '_TXT_DY_0
        '
        Me._TXT_DY_0.AcceptsReturn = True
        Me._TXT_DY_0.BackColor = System.Drawing.SystemColors.Window
        Me._TXT_DY_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._TXT_DY_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_DY.SetIndex(Me._TXT_DY_0, CType(0, Short))
        Me._TXT_DY_0.Location = New System.Drawing.Point(208, 40)
        Me._TXT_DY_0.MaxLength = 0
        Me._TXT_DY_0.Name = "_TXT_DY_0"
        Me._TXT_DY_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._TXT_DY_0.Size = New System.Drawing.Size(49, 20)
        Me._TXT_DY_0.TabIndex = 69
        '
        '_TXT_DX_1
        '
        Me._TXT_DX_1.AcceptsReturn = True
        Me._TXT_DX_1.BackColor = System.Drawing.SystemColors.Window
        Me._TXT_DX_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._TXT_DX_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_DX.SetIndex(Me._TXT_DX_1, CType(1, Short))
        Me._TXT_DX_1.Location = New System.Drawing.Point(144, 64)
        Me._TXT_DX_1.MaxLength = 0
        Me._TXT_DX_1.Name = "_TXT_DX_1"
        Me._TXT_DX_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._TXT_DX_1.Size = New System.Drawing.Size(49, 20)
        Me._TXT_DX_1.TabIndex = 68
        '
        '_TXT_DX_0
        '
        Me._TXT_DX_0.AcceptsReturn = True
        Me._TXT_DX_0.BackColor = System.Drawing.SystemColors.Window
        Me._TXT_DX_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._TXT_DX_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_DX.SetIndex(Me._TXT_DX_0, CType(0, Short))
        Me._TXT_DX_0.Location = New System.Drawing.Point(144, 40)
        Me._TXT_DX_0.MaxLength = 0
        Me._TXT_DX_0.Name = "_TXT_DX_0"
        Me._TXT_DX_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._TXT_DX_0.Size = New System.Drawing.Size(49, 20)
        Me._TXT_DX_0.TabIndex = 67
        '
        'Check_GridOn
        '
        Me.Check_GridOn.BackColor = System.Drawing.SystemColors.Control
        Me.Check_GridOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_GridOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_GridOn.Location = New System.Drawing.Point(8, 64)
        Me.Check_GridOn.Name = "Check_GridOn"
        Me.Check_GridOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_GridOn.Size = New System.Drawing.Size(129, 17)
        Me.Check_GridOn.TabIndex = 66
        Me.Check_GridOn.Tag = "FrmGeneralOptions_GridOn"
        Me.Check_GridOn.Text = "Grid On"
        Me.Check_GridOn.UseVisualStyleBackColor = False
        '
        'Label_DY
        '
        Me.Label_DY.BackColor = System.Drawing.SystemColors.Control
        Me.Label_DY.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_DY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_DY.Location = New System.Drawing.Point(208, 16)
        Me.Label_DY.Name = "Label_DY"
        Me.Label_DY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_DY.Size = New System.Drawing.Size(49, 17)
        Me.Label_DY.TabIndex = 74
        Me.Label_DY.Tag = "FrmGeneralOptions_DY"
        Me.Label_DY.Text = "Dy"
        Me.Label_DY.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label_DX
        '
        Me.Label_DX.BackColor = System.Drawing.SystemColors.Control
        Me.Label_DX.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_DX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_DX.Location = New System.Drawing.Point(144, 16)
        Me.Label_DX.Name = "Label_DX"
        Me.Label_DX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_DX.Size = New System.Drawing.Size(49, 17)
        Me.Label_DX.TabIndex = 73
        Me.Label_DX.Tag = "FrmGeneralOptions_DX"
        Me.Label_DX.Text = "Dx"
        Me.Label_DX.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me._CheckSnap_6)
        Me.Frame2.Controls.Add(Me._CheckSnap_2)
        Me.Frame2.Controls.Add(Me._CheckSnap_5)
        Me.Frame2.Controls.Add(Me._CheckSnap_4)
        Me.Frame2.Controls.Add(Me._CheckSnap_3)
        Me.Frame2.Controls.Add(Me._CheckSnap_1)
        Me.Frame2.Controls.Add(Me._CheckSnap_0)
        Me.Frame2.Controls.Add(Me._CheckSnap_7)
        Me.Frame2.Controls.Add(Me.Check_AutoOsnapOn)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(0, 0)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(249, 169)
        Me.Frame2.TabIndex = 55
        Me.Frame2.TabStop = False
        '
        '_CheckSnap_6
        '
        Me._CheckSnap_6.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_6, CType(6, Short))
        Me._CheckSnap_6.Location = New System.Drawing.Point(24, 128)
        Me._CheckSnap_6.Name = "_CheckSnap_6"
        Me._CheckSnap_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_6.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_6.TabIndex = 64
        Me._CheckSnap_6.Tag = "FrmAutoOSnap_Quadrant"
        Me._CheckSnap_6.Text = "Quadrant"
        Me._CheckSnap_6.UseVisualStyleBackColor = False
        '
        '_CheckSnap_2
        '
        Me._CheckSnap_2.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_2, CType(2, Short))
        Me._CheckSnap_2.Location = New System.Drawing.Point(24, 64)
        Me._CheckSnap_2.Name = "_CheckSnap_2"
        Me._CheckSnap_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_2.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_2.TabIndex = 63
        Me._CheckSnap_2.Tag = "FrmAutoOSnap_Nearest"
        Me._CheckSnap_2.Text = "Nearest"
        Me._CheckSnap_2.UseVisualStyleBackColor = False
        '
        '_CheckSnap_5
        '
        Me._CheckSnap_5.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_5, CType(5, Short))
        Me._CheckSnap_5.Location = New System.Drawing.Point(24, 112)
        Me._CheckSnap_5.Name = "_CheckSnap_5"
        Me._CheckSnap_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_5.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_5.TabIndex = 62
        Me._CheckSnap_5.Tag = "FrmAutoOSnap_Tangent"
        Me._CheckSnap_5.Text = "Tangent"
        Me._CheckSnap_5.UseVisualStyleBackColor = False
        '
        '_CheckSnap_4
        '
        Me._CheckSnap_4.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_4, CType(4, Short))
        Me._CheckSnap_4.Location = New System.Drawing.Point(24, 96)
        Me._CheckSnap_4.Name = "_CheckSnap_4"
        Me._CheckSnap_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_4.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_4.TabIndex = 61
        Me._CheckSnap_4.Tag = "FrmAutoOSnap_Intersection"
        Me._CheckSnap_4.Text = "Intersection"
        Me._CheckSnap_4.UseVisualStyleBackColor = False
        '
        '_CheckSnap_3
        '
        Me._CheckSnap_3.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_3, CType(3, Short))
        Me._CheckSnap_3.Location = New System.Drawing.Point(24, 80)
        Me._CheckSnap_3.Name = "_CheckSnap_3"
        Me._CheckSnap_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_3.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_3.TabIndex = 60
        Me._CheckSnap_3.Tag = "FrmAutoOSnap_Perpedicular"
        Me._CheckSnap_3.Text = "Perpedicular"
        Me._CheckSnap_3.UseVisualStyleBackColor = False
        '
        '_CheckSnap_1
        '
        Me._CheckSnap_1.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_1, CType(1, Short))
        Me._CheckSnap_1.Location = New System.Drawing.Point(24, 48)
        Me._CheckSnap_1.Name = "_CheckSnap_1"
        Me._CheckSnap_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_1.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_1.TabIndex = 59
        Me._CheckSnap_1.Tag = "FrmAutoOSnap_Midpoint"
        Me._CheckSnap_1.Text = "Midpoint"
        Me._CheckSnap_1.UseVisualStyleBackColor = False
        '
        '_CheckSnap_0
        '
        Me._CheckSnap_0.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_0, CType(0, Short))
        Me._CheckSnap_0.Location = New System.Drawing.Point(24, 32)
        Me._CheckSnap_0.Name = "_CheckSnap_0"
        Me._CheckSnap_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_0.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_0.TabIndex = 58
        Me._CheckSnap_0.Tag = "FrmAutoOSnap_Endpoint"
        Me._CheckSnap_0.Text = "Endpoint"
        Me._CheckSnap_0.UseVisualStyleBackColor = False
        '
        '_CheckSnap_7
        '
        Me._CheckSnap_7.BackColor = System.Drawing.SystemColors.Control
        Me._CheckSnap_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._CheckSnap_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSnap.SetIndex(Me._CheckSnap_7, CType(7, Short))
        Me._CheckSnap_7.Location = New System.Drawing.Point(24, 144)
        Me._CheckSnap_7.Name = "_CheckSnap_7"
        Me._CheckSnap_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CheckSnap_7.Size = New System.Drawing.Size(193, 17)
        Me._CheckSnap_7.TabIndex = 57
        Me._CheckSnap_7.Tag = "FrmAutoOSnap_Node"
        Me._CheckSnap_7.Text = "Node"
        Me._CheckSnap_7.UseVisualStyleBackColor = False
        '
        'Check_AutoOsnapOn
        '
        Me.Check_AutoOsnapOn.BackColor = System.Drawing.SystemColors.Control
        Me.Check_AutoOsnapOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_AutoOsnapOn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_AutoOsnapOn.Location = New System.Drawing.Point(8, 16)
        Me.Check_AutoOsnapOn.Name = "Check_AutoOsnapOn"
        Me.Check_AutoOsnapOn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_AutoOsnapOn.Size = New System.Drawing.Size(217, 17)
        Me.Check_AutoOsnapOn.TabIndex = 56
        Me.Check_AutoOsnapOn.Tag = "FrmGeneralOptions_AutoOsnapOn"
        Me.Check_AutoOsnapOn.Text = "AutoOsnap On"
        Me.Check_AutoOsnapOn.UseVisualStyleBackColor = False
        '
        '_Frame1_2
        '
        Me._Frame1_2.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_2.Controls.Add(Me.TXT_ScreenPixelWidth)
        Me._Frame1_2.Controls.Add(Me.Check_DisplayScreenPixelWidth)
        Me._Frame1_2.Controls.Add(Me.CMD_LoadFnt)
        Me._Frame1_2.Controls.Add(Me.CMD_LoadLS)
        Me._Frame1_2.Controls.Add(Me.CMD_LoadPal)
        Me._Frame1_2.Controls.Add(Me.CMB_Font)
        Me._Frame1_2.Controls.Add(Me.TXT_3dHeight)
        Me._Frame1_2.Controls.Add(Me.TXT_3dElevation)
        Me._Frame1_2.Controls.Add(Me.CMB_Width)
        Me._Frame1_2.Controls.Add(Me.CMB_Layers)
        Me._Frame1_2.Controls.Add(Me.TXT_fontheight)
        Me._Frame1_2.Controls.Add(Me.TXT_Linestylescale)
        Me._Frame1_2.Controls.Add(Me.TXT_Pointradius)
        Me._Frame1_2.Controls.Add(Me.LineStylesCombo)
        Me._Frame1_2.Controls.Add(Me.PointStylesCombo)
        Me._Frame1_2.Controls.Add(Me.PColor)
        Me._Frame1_2.Controls.Add(Me.Label_ScreenPixelWidth)
        Me._Frame1_2.Controls.Add(Me.Lb_Colorindex)
        Me._Frame1_2.Controls.Add(Me.Label_layer)
        Me._Frame1_2.Controls.Add(Me.Label_color)
        Me._Frame1_2.Controls.Add(Me.Label_linetype)
        Me._Frame1_2.Controls.Add(Me.Label_pointtype)
        Me._Frame1_2.Controls.Add(Me.Label_penwidth)
        Me._Frame1_2.Controls.Add(Me.Label_3delevation)
        Me._Frame1_2.Controls.Add(Me.Label_3dheight)
        Me._Frame1_2.Controls.Add(Me.Label_Font)
        Me._Frame1_2.Controls.Add(Me.Label_fontheight)
        Me._Frame1_2.Controls.Add(Me.Label_Linestylescale)
        Me._Frame1_2.Controls.Add(Me.Label_Pointradius)
        Me._Frame1_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_2, CType(2, Short))
        Me._Frame1_2.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_2.Name = "_Frame1_2"
        Me._Frame1_2.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_2.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_2.TabIndex = 41
        Me._Frame1_2.TabStop = False
        '
        'TXT_ScreenPixelWidth
        '
        Me.TXT_ScreenPixelWidth.AcceptsReturn = True
        Me.TXT_ScreenPixelWidth.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_ScreenPixelWidth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_ScreenPixelWidth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_ScreenPixelWidth.Location = New System.Drawing.Point(168, 208)
        Me.TXT_ScreenPixelWidth.MaxLength = 0
        Me.TXT_ScreenPixelWidth.Name = "TXT_ScreenPixelWidth"
        Me.TXT_ScreenPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_ScreenPixelWidth.Size = New System.Drawing.Size(81, 20)
        Me.TXT_ScreenPixelWidth.TabIndex = 175
        '
        'Check_DisplayScreenPixelWidth
        '
        Me.Check_DisplayScreenPixelWidth.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayScreenPixelWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayScreenPixelWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayScreenPixelWidth.Location = New System.Drawing.Point(256, 208)
        Me.Check_DisplayScreenPixelWidth.Name = "Check_DisplayScreenPixelWidth"
        Me.Check_DisplayScreenPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayScreenPixelWidth.Size = New System.Drawing.Size(257, 17)
        Me.Check_DisplayScreenPixelWidth.TabIndex = 173
        Me.Check_DisplayScreenPixelWidth.Tag = "FrmGeneralOptions_DisplayScreenPixelWidth"
        Me.Check_DisplayScreenPixelWidth.Text = "Display pixe's width"
        Me.Check_DisplayScreenPixelWidth.UseVisualStyleBackColor = False
        '
        'CMD_LoadFnt
        '
        Me.CMD_LoadFnt.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadFnt.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadFnt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadFnt.Location = New System.Drawing.Point(392, 136)
        Me.CMD_LoadFnt.Name = "CMD_LoadFnt"
        Me.CMD_LoadFnt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadFnt.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadFnt.TabIndex = 88
        Me.CMD_LoadFnt.Text = ".."
        Me.CMD_LoadFnt.UseVisualStyleBackColor = False
        '
        'CMD_LoadLS
        '
        Me.CMD_LoadLS.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadLS.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadLS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadLS.Location = New System.Drawing.Point(392, 40)
        Me.CMD_LoadLS.Name = "CMD_LoadLS"
        Me.CMD_LoadLS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadLS.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadLS.TabIndex = 87
        Me.CMD_LoadLS.Text = ".."
        Me.CMD_LoadLS.UseVisualStyleBackColor = False
        '
        'CMD_LoadPal
        '
        Me.CMD_LoadPal.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_LoadPal.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_LoadPal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_LoadPal.Location = New System.Drawing.Point(328, 16)
        Me.CMD_LoadPal.Name = "CMD_LoadPal"
        Me.CMD_LoadPal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_LoadPal.Size = New System.Drawing.Size(20, 20)
        Me.CMD_LoadPal.TabIndex = 86
        Me.CMD_LoadPal.Text = ".."
        Me.CMD_LoadPal.UseVisualStyleBackColor = False
        '
        'CMB_Font
        '
        Me.CMB_Font.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Font.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Font.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Font.Location = New System.Drawing.Point(168, 136)
        Me.CMB_Font.Name = "CMB_Font"
        Me.CMB_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Font.Size = New System.Drawing.Size(225, 21)
        Me.CMB_Font.TabIndex = 36
        '
        'TXT_3dHeight
        '
        Me.TXT_3dHeight.AcceptsReturn = True
        Me.TXT_3dHeight.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_3dHeight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_3dHeight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_3dHeight.Location = New System.Drawing.Point(432, 184)
        Me.TXT_3dHeight.MaxLength = 0
        Me.TXT_3dHeight.Name = "TXT_3dHeight"
        Me.TXT_3dHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_3dHeight.Size = New System.Drawing.Size(81, 20)
        Me.TXT_3dHeight.TabIndex = 39
        '
        'TXT_3dElevation
        '
        Me.TXT_3dElevation.AcceptsReturn = True
        Me.TXT_3dElevation.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_3dElevation.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_3dElevation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_3dElevation.Location = New System.Drawing.Point(168, 184)
        Me.TXT_3dElevation.MaxLength = 0
        Me.TXT_3dElevation.Name = "TXT_3dElevation"
        Me.TXT_3dElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_3dElevation.Size = New System.Drawing.Size(81, 20)
        Me.TXT_3dElevation.TabIndex = 38
        '
        'CMB_Width
        '
        Me.CMB_Width.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Width.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Width.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Width.Location = New System.Drawing.Point(432, 88)
        Me.CMB_Width.Name = "CMB_Width"
        Me.CMB_Width.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Width.Size = New System.Drawing.Size(49, 21)
        Me.CMB_Width.TabIndex = 34
        '
        'CMB_Layers
        '
        Me.CMB_Layers.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_Layers.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_Layers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_Layers.Location = New System.Drawing.Point(168, 16)
        Me.CMB_Layers.Name = "CMB_Layers"
        Me.CMB_Layers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_Layers.Size = New System.Drawing.Size(41, 21)
        Me.CMB_Layers.TabIndex = 29
        '
        'TXT_fontheight
        '
        Me.TXT_fontheight.AcceptsReturn = True
        Me.TXT_fontheight.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_fontheight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_fontheight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_fontheight.Location = New System.Drawing.Point(168, 160)
        Me.TXT_fontheight.MaxLength = 0
        Me.TXT_fontheight.Name = "TXT_fontheight"
        Me.TXT_fontheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_fontheight.Size = New System.Drawing.Size(81, 20)
        Me.TXT_fontheight.TabIndex = 37
        '
        'TXT_Linestylescale
        '
        Me.TXT_Linestylescale.AcceptsReturn = True
        Me.TXT_Linestylescale.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Linestylescale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Linestylescale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Linestylescale.Location = New System.Drawing.Point(168, 64)
        Me.TXT_Linestylescale.MaxLength = 0
        Me.TXT_Linestylescale.Name = "TXT_Linestylescale"
        Me.TXT_Linestylescale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Linestylescale.Size = New System.Drawing.Size(81, 20)
        Me.TXT_Linestylescale.TabIndex = 32
        '
        'TXT_Pointradius
        '
        Me.TXT_Pointradius.AcceptsReturn = True
        Me.TXT_Pointradius.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pointradius.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Pointradius.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Pointradius.Location = New System.Drawing.Point(168, 112)
        Me.TXT_Pointradius.MaxLength = 0
        Me.TXT_Pointradius.Name = "TXT_Pointradius"
        Me.TXT_Pointradius.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Pointradius.Size = New System.Drawing.Size(81, 20)
        Me.TXT_Pointradius.TabIndex = 35
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Location = New System.Drawing.Point(168, 40)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(225, 21)
        Me.LineStylesCombo.TabIndex = 31
        '
        'PointStylesCombo
        '
        Me.PointStylesCombo.Location = New System.Drawing.Point(168, 88)
        Me.PointStylesCombo.Name = "PointStylesCombo"
        Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
        Me.PointStylesCombo.TabIndex = 33
        '
        'PColor
        '
        Me.PColor.Location = New System.Drawing.Point(304, 16)
        Me.PColor.Name = "PColor"
        Me.PColor.Size = New System.Drawing.Size(20, 20)
        Me.PColor.TabIndex = 30
        Me.PColor.Visible = True
        '
        'Label_ScreenPixelWidth
        '
        Me.Label_ScreenPixelWidth.BackColor = System.Drawing.SystemColors.Control
        Me.Label_ScreenPixelWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_ScreenPixelWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_ScreenPixelWidth.Location = New System.Drawing.Point(8, 208)
        Me.Label_ScreenPixelWidth.Name = "Label_ScreenPixelWidth"
        Me.Label_ScreenPixelWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_ScreenPixelWidth.Size = New System.Drawing.Size(153, 17)
        Me.Label_ScreenPixelWidth.TabIndex = 174
        Me.Label_ScreenPixelWidth.Tag = "FrmGeneralOptions_ScreenPixelWidth"
        Me.Label_ScreenPixelWidth.Text = "Screen pixel width mm"
        Me.Label_ScreenPixelWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Lb_Colorindex
        '
        Me.Lb_Colorindex.BackColor = System.Drawing.SystemColors.Control
        Me.Lb_Colorindex.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lb_Colorindex.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lb_Colorindex.Location = New System.Drawing.Point(352, 16)
        Me.Lb_Colorindex.Name = "Lb_Colorindex"
        Me.Lb_Colorindex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lb_Colorindex.Size = New System.Drawing.Size(153, 17)
        Me.Lb_Colorindex.TabIndex = 53
        Me.Lb_Colorindex.Tag = "FrmSet_Colorindex"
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
        Me.Label_layer.TabIndex = 52
        Me.Label_layer.Tag = "FrmSet_layer"
        Me.Label_layer.Text = "Layer"
        Me.Label_layer.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_color
        '
        Me.Label_color.BackColor = System.Drawing.SystemColors.Control
        Me.Label_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_color.Location = New System.Drawing.Point(256, 16)
        Me.Label_color.Name = "Label_color"
        Me.Label_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_color.Size = New System.Drawing.Size(41, 25)
        Me.Label_color.TabIndex = 51
        Me.Label_color.Tag = "FrmSet_color"
        Me.Label_color.Text = "Color"
        Me.Label_color.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_linetype
        '
        Me.Label_linetype.BackColor = System.Drawing.SystemColors.Control
        Me.Label_linetype.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_linetype.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_linetype.Location = New System.Drawing.Point(8, 40)
        Me.Label_linetype.Name = "Label_linetype"
        Me.Label_linetype.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_linetype.Size = New System.Drawing.Size(153, 25)
        Me.Label_linetype.TabIndex = 50
        Me.Label_linetype.Tag = "FrmSet_linetype"
        Me.Label_linetype.Text = "Line type"
        Me.Label_linetype.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.Label_pointtype.TabIndex = 49
        Me.Label_pointtype.Tag = "FrmSet_pointtype"
        Me.Label_pointtype.Text = "Point type"
        Me.Label_pointtype.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_penwidth
        '
        Me.Label_penwidth.BackColor = System.Drawing.SystemColors.Control
        Me.Label_penwidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_penwidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_penwidth.Location = New System.Drawing.Point(264, 88)
        Me.Label_penwidth.Name = "Label_penwidth"
        Me.Label_penwidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_penwidth.Size = New System.Drawing.Size(161, 25)
        Me.Label_penwidth.TabIndex = 48
        Me.Label_penwidth.Tag = "FrmSet_penwidth"
        Me.Label_penwidth.Text = "Pen width"
        Me.Label_penwidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_3delevation
        '
        Me.Label_3delevation.BackColor = System.Drawing.SystemColors.Control
        Me.Label_3delevation.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_3delevation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_3delevation.Location = New System.Drawing.Point(8, 184)
        Me.Label_3delevation.Name = "Label_3delevation"
        Me.Label_3delevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_3delevation.Size = New System.Drawing.Size(153, 25)
        Me.Label_3delevation.TabIndex = 47
        Me.Label_3delevation.Tag = "FrmSet_3delevation"
        Me.Label_3delevation.Text = "3d elevation"
        Me.Label_3delevation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_3dheight
        '
        Me.Label_3dheight.BackColor = System.Drawing.SystemColors.Control
        Me.Label_3dheight.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_3dheight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_3dheight.Location = New System.Drawing.Point(264, 184)
        Me.Label_3dheight.Name = "Label_3dheight"
        Me.Label_3dheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_3dheight.Size = New System.Drawing.Size(161, 25)
        Me.Label_3dheight.TabIndex = 46
        Me.Label_3dheight.Tag = "FrmSet_3Dheight"
        Me.Label_3dheight.Text = "3d height"
        Me.Label_3dheight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_Font
        '
        Me.Label_Font.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Font.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Font.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Font.Location = New System.Drawing.Point(8, 136)
        Me.Label_Font.Name = "Label_Font"
        Me.Label_Font.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Font.Size = New System.Drawing.Size(153, 25)
        Me.Label_Font.TabIndex = 45
        Me.Label_Font.Tag = "FrmSet_font"
        Me.Label_Font.Text = "Font number"
        Me.Label_Font.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_fontheight
        '
        Me.Label_fontheight.BackColor = System.Drawing.SystemColors.Control
        Me.Label_fontheight.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_fontheight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_fontheight.Location = New System.Drawing.Point(8, 160)
        Me.Label_fontheight.Name = "Label_fontheight"
        Me.Label_fontheight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_fontheight.Size = New System.Drawing.Size(153, 25)
        Me.Label_fontheight.TabIndex = 44
        Me.Label_fontheight.Tag = "FrmSet_fontheight"
        Me.Label_fontheight.Text = "Font height"
        Me.Label_fontheight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_Linestylescale
        '
        Me.Label_Linestylescale.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Linestylescale.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Linestylescale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Linestylescale.Location = New System.Drawing.Point(8, 64)
        Me.Label_Linestylescale.Name = "Label_Linestylescale"
        Me.Label_Linestylescale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Linestylescale.Size = New System.Drawing.Size(153, 25)
        Me.Label_Linestylescale.TabIndex = 43
        Me.Label_Linestylescale.Tag = "FrmSet_Linestylescale"
        Me.Label_Linestylescale.Text = "Line style scale"
        Me.Label_Linestylescale.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_Pointradius
        '
        Me.Label_Pointradius.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Pointradius.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Pointradius.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Pointradius.Location = New System.Drawing.Point(8, 112)
        Me.Label_Pointradius.Name = "Label_Pointradius"
        Me.Label_Pointradius.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Pointradius.Size = New System.Drawing.Size(153, 25)
        Me.Label_Pointradius.TabIndex = 42
        Me.Label_Pointradius.Tag = "FrmSet_Pointradius"
        Me.Label_Pointradius.Text = "Point style radius"
        Me.Label_Pointradius.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CMD_DEFAULT
        '
        Me.CMD_DEFAULT.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_DEFAULT.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_DEFAULT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_DEFAULT.Location = New System.Drawing.Point(5, 292)
        Me.CMD_DEFAULT.Name = "CMD_DEFAULT"
        Me.CMD_DEFAULT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_DEFAULT.Size = New System.Drawing.Size(105, 25)
        Me.CMD_DEFAULT.TabIndex = 17
        Me.CMD_DEFAULT.Tag = "FrmGeneralOptions_Default"
        Me.CMD_DEFAULT.Text = "Default"
        Me.CMD_DEFAULT.UseVisualStyleBackColor = False
        '
        '_Frame1_1
        '
        Me._Frame1_1.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_1.Controls.Add(Me.CMD_GetAVXDir)
        Me._Frame1_1.Controls.Add(Me.TXT_AVXDir)
        Me._Frame1_1.Controls.Add(Me.Picture_BMPBackColor)
        Me._Frame1_1.Controls.Add(Me.Check_FileAssociate)
        Me._Frame1_1.Controls.Add(Me.TXT_BlocksDir)
        Me._Frame1_1.Controls.Add(Me.CMD_GetBlocksDir)
        Me._Frame1_1.Controls.Add(Me.CMD_DeleteBackupFiles)
        Me._Frame1_1.Controls.Add(Me.TXT_ExportPicturePixHeight)
        Me._Frame1_1.Controls.Add(Me.TXT_ExportPicturePixWidth)
        Me._Frame1_1.Controls.Add(Me.CMD_GetXMLBackupDir)
        Me._Frame1_1.Controls.Add(Me.TXT_XMLBackupDir)
        Me._Frame1_1.Controls.Add(Me.Check_AutomaticSave)
        Me._Frame1_1.Controls.Add(Me.UDMinutes)
        Me._Frame1_1.Controls.Add(Me.Lab_AVXDir)
        Me._Frame1_1.Controls.Add(Me.Label_ExportPictureBackColor)
        Me._Frame1_1.Controls.Add(Me.Label_BlocksDir)
        Me._Frame1_1.Controls.Add(Me.Label2)
        Me._Frame1_1.Controls.Add(Me.Label1)
        Me._Frame1_1.Controls.Add(Me.Label_ExportPicturePixHeight)
        Me._Frame1_1.Controls.Add(Me.Label_ExportPicturePixWidth)
        Me._Frame1_1.Controls.Add(Me.Lab_Minutes)
        Me._Frame1_1.Controls.Add(Me.Lab_XMLBackupDir)
        Me._Frame1_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_1, CType(1, Short))
        Me._Frame1_1.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_1.Name = "_Frame1_1"
        Me._Frame1_1.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_1.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_1.TabIndex = 22
        Me._Frame1_1.TabStop = False
        '
        'CMD_GetAVXDir
        '
        Me.CMD_GetAVXDir.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_GetAVXDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_GetAVXDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_GetAVXDir.Location = New System.Drawing.Point(504, 184)
        Me.CMD_GetAVXDir.Name = "CMD_GetAVXDir"
        Me.CMD_GetAVXDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_GetAVXDir.Size = New System.Drawing.Size(17, 17)
        Me.CMD_GetAVXDir.TabIndex = 98
        Me.CMD_GetAVXDir.Text = ".."
        Me.CMD_GetAVXDir.UseVisualStyleBackColor = False
        '
        'TXT_AVXDir
        '
        Me.TXT_AVXDir.AcceptsReturn = True
        Me.TXT_AVXDir.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_AVXDir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_AVXDir.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_AVXDir.Location = New System.Drawing.Point(208, 184)
        Me.TXT_AVXDir.MaxLength = 0
        Me.TXT_AVXDir.Name = "TXT_AVXDir"
        Me.TXT_AVXDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_AVXDir.Size = New System.Drawing.Size(281, 20)
        Me.TXT_AVXDir.TabIndex = 97
        '
        'Picture_BMPBackColor
        '
        Me.Picture_BMPBackColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_BMPBackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_BMPBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_BMPBackColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_BMPBackColor.Location = New System.Drawing.Point(328, 72)
        Me.Picture_BMPBackColor.Name = "Picture_BMPBackColor"
        Me.Picture_BMPBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_BMPBackColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_BMPBackColor.TabIndex = 90
        Me.Picture_BMPBackColor.TabStop = False
        '
        'Check_FileAssociate
        '
        Me.Check_FileAssociate.BackColor = System.Drawing.SystemColors.Control
        Me.Check_FileAssociate.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_FileAssociate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_FileAssociate.Location = New System.Drawing.Point(208, 160)
        Me.Check_FileAssociate.Name = "Check_FileAssociate"
        Me.Check_FileAssociate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_FileAssociate.Size = New System.Drawing.Size(281, 17)
        Me.Check_FileAssociate.TabIndex = 89
        Me.Check_FileAssociate.Tag = "FrmGeneralOptions_FileAssociate"
        Me.Check_FileAssociate.Text = "AVX File Associate"
        Me.Check_FileAssociate.UseVisualStyleBackColor = False
        '
        'TXT_BlocksDir
        '
        Me.TXT_BlocksDir.AcceptsReturn = True
        Me.TXT_BlocksDir.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_BlocksDir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_BlocksDir.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_BlocksDir.Location = New System.Drawing.Point(208, 128)
        Me.TXT_BlocksDir.MaxLength = 0
        Me.TXT_BlocksDir.Name = "TXT_BlocksDir"
        Me.TXT_BlocksDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_BlocksDir.Size = New System.Drawing.Size(281, 20)
        Me.TXT_BlocksDir.TabIndex = 83
        '
        'CMD_GetBlocksDir
        '
        Me.CMD_GetBlocksDir.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_GetBlocksDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_GetBlocksDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_GetBlocksDir.Location = New System.Drawing.Point(504, 128)
        Me.CMD_GetBlocksDir.Name = "CMD_GetBlocksDir"
        Me.CMD_GetBlocksDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_GetBlocksDir.Size = New System.Drawing.Size(17, 17)
        Me.CMD_GetBlocksDir.TabIndex = 82
        Me.CMD_GetBlocksDir.Text = ".."
        Me.CMD_GetBlocksDir.UseVisualStyleBackColor = False
        '
        'CMD_DeleteBackupFiles
        '
        Me.CMD_DeleteBackupFiles.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_DeleteBackupFiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_DeleteBackupFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_DeleteBackupFiles.Location = New System.Drawing.Point(320, 8)
        Me.CMD_DeleteBackupFiles.Name = "CMD_DeleteBackupFiles"
        Me.CMD_DeleteBackupFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_DeleteBackupFiles.Size = New System.Drawing.Size(201, 25)
        Me.CMD_DeleteBackupFiles.TabIndex = 81
        Me.CMD_DeleteBackupFiles.Tag = "FrmGeneralOptions_DeleteBackupFiles"
        Me.CMD_DeleteBackupFiles.Text = "Delete XML Backup files"
        Me.CMD_DeleteBackupFiles.UseVisualStyleBackColor = False
        '
        'TXT_ExportPicturePixHeight
        '
        Me.TXT_ExportPicturePixHeight.AcceptsReturn = True
        Me.TXT_ExportPicturePixHeight.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_ExportPicturePixHeight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_ExportPicturePixHeight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_ExportPicturePixHeight.Location = New System.Drawing.Point(208, 96)
        Me.TXT_ExportPicturePixHeight.MaxLength = 0
        Me.TXT_ExportPicturePixHeight.Name = "TXT_ExportPicturePixHeight"
        Me.TXT_ExportPicturePixHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_ExportPicturePixHeight.Size = New System.Drawing.Size(65, 20)
        Me.TXT_ExportPicturePixHeight.TabIndex = 76
        '
        'TXT_ExportPicturePixWidth
        '
        Me.TXT_ExportPicturePixWidth.AcceptsReturn = True
        Me.TXT_ExportPicturePixWidth.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_ExportPicturePixWidth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_ExportPicturePixWidth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_ExportPicturePixWidth.Location = New System.Drawing.Point(208, 72)
        Me.TXT_ExportPicturePixWidth.MaxLength = 0
        Me.TXT_ExportPicturePixWidth.Name = "TXT_ExportPicturePixWidth"
        Me.TXT_ExportPicturePixWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_ExportPicturePixWidth.Size = New System.Drawing.Size(65, 20)
        Me.TXT_ExportPicturePixWidth.TabIndex = 75
        '
        'CMD_GetXMLBackupDir
        '
        Me.CMD_GetXMLBackupDir.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_GetXMLBackupDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_GetXMLBackupDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_GetXMLBackupDir.Location = New System.Drawing.Point(504, 40)
        Me.CMD_GetXMLBackupDir.Name = "CMD_GetXMLBackupDir"
        Me.CMD_GetXMLBackupDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_GetXMLBackupDir.Size = New System.Drawing.Size(17, 17)
        Me.CMD_GetXMLBackupDir.TabIndex = 26
        Me.CMD_GetXMLBackupDir.Text = ".."
        Me.CMD_GetXMLBackupDir.UseVisualStyleBackColor = False
        '
        'TXT_XMLBackupDir
        '
        Me.TXT_XMLBackupDir.AcceptsReturn = True
        Me.TXT_XMLBackupDir.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_XMLBackupDir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_XMLBackupDir.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_XMLBackupDir.Location = New System.Drawing.Point(208, 40)
        Me.TXT_XMLBackupDir.MaxLength = 0
        Me.TXT_XMLBackupDir.Name = "TXT_XMLBackupDir"
        Me.TXT_XMLBackupDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_XMLBackupDir.Size = New System.Drawing.Size(281, 20)
        Me.TXT_XMLBackupDir.TabIndex = 25
        '
        'Check_AutomaticSave
        '
        Me.Check_AutomaticSave.BackColor = System.Drawing.SystemColors.Control
        Me.Check_AutomaticSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_AutomaticSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_AutomaticSave.Location = New System.Drawing.Point(8, 16)
        Me.Check_AutomaticSave.Name = "Check_AutomaticSave"
        Me.Check_AutomaticSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_AutomaticSave.Size = New System.Drawing.Size(193, 17)
        Me.Check_AutomaticSave.TabIndex = 23
        Me.Check_AutomaticSave.Tag = "FrmGeneralOptions_AutomaticSave"
        Me.Check_AutomaticSave.Text = "Automatic save every"
        Me.Check_AutomaticSave.UseVisualStyleBackColor = False
        '
        'UDMinutes
        '
        Me.UDMinutes.DecimalStep = False
        Me.UDMinutes.Location = New System.Drawing.Point(208, 16)
        Me.UDMinutes.MaxValue = 1000
        Me.UDMinutes.MinValue = 0
        Me.UDMinutes.Name = "UDMinutes"
        Me.UDMinutes.Repeat = False
        Me.UDMinutes.Size = New System.Drawing.Size(57, 25)
        Me.UDMinutes.TabIndex = 24
        Me.UDMinutes.Tag = Nothing
        Me.UDMinutes.Value = 1.0!
        '
        'Lab_AVXDir
        '
        Me.Lab_AVXDir.BackColor = System.Drawing.SystemColors.Control
        Me.Lab_AVXDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lab_AVXDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lab_AVXDir.Location = New System.Drawing.Point(8, 184)
        Me.Lab_AVXDir.Name = "Lab_AVXDir"
        Me.Lab_AVXDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lab_AVXDir.Size = New System.Drawing.Size(193, 17)
        Me.Lab_AVXDir.TabIndex = 99
        Me.Lab_AVXDir.Tag = "FrmGeneralOptions_AVXDir"
        Me.Lab_AVXDir.Text = "AVX files folder"
        Me.Lab_AVXDir.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_ExportPictureBackColor
        '
        Me.Label_ExportPictureBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_ExportPictureBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_ExportPictureBackColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_ExportPictureBackColor.Location = New System.Drawing.Point(360, 72)
        Me.Label_ExportPictureBackColor.Name = "Label_ExportPictureBackColor"
        Me.Label_ExportPictureBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_ExportPictureBackColor.Size = New System.Drawing.Size(169, 41)
        Me.Label_ExportPictureBackColor.TabIndex = 91
        Me.Label_ExportPictureBackColor.Tag = "FrmGeneralOptions_ExportPictureBackColor"
        Me.Label_ExportPictureBackColor.Text = "Exported picture BackColor"
        '
        'Label_BlocksDir
        '
        Me.Label_BlocksDir.BackColor = System.Drawing.SystemColors.Control
        Me.Label_BlocksDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_BlocksDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_BlocksDir.Location = New System.Drawing.Point(8, 128)
        Me.Label_BlocksDir.Name = "Label_BlocksDir"
        Me.Label_BlocksDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_BlocksDir.Size = New System.Drawing.Size(193, 17)
        Me.Label_BlocksDir.TabIndex = 84
        Me.Label_BlocksDir.Tag = "FrmGeneralOptions_BlocksDir"
        Me.Label_BlocksDir.Text = "Blocks folder"
        Me.Label_BlocksDir.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(280, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(41, 17)
        Me.Label2.TabIndex = 80
        Me.Label2.Text = "pixel"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(280, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(41, 17)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "pixel"
        '
        'Label_ExportPicturePixHeight
        '
        Me.Label_ExportPicturePixHeight.BackColor = System.Drawing.SystemColors.Control
        Me.Label_ExportPicturePixHeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_ExportPicturePixHeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_ExportPicturePixHeight.Location = New System.Drawing.Point(8, 96)
        Me.Label_ExportPicturePixHeight.Name = "Label_ExportPicturePixHeight"
        Me.Label_ExportPicturePixHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_ExportPicturePixHeight.Size = New System.Drawing.Size(193, 17)
        Me.Label_ExportPicturePixHeight.TabIndex = 78
        Me.Label_ExportPicturePixHeight.Tag = "FrmGeneralOptions_ExportPicturePixHeight"
        Me.Label_ExportPicturePixHeight.Text = "Exported picture height"
        '
        'Label_ExportPicturePixWidth
        '
        Me.Label_ExportPicturePixWidth.BackColor = System.Drawing.SystemColors.Control
        Me.Label_ExportPicturePixWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_ExportPicturePixWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_ExportPicturePixWidth.Location = New System.Drawing.Point(8, 72)
        Me.Label_ExportPicturePixWidth.Name = "Label_ExportPicturePixWidth"
        Me.Label_ExportPicturePixWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_ExportPicturePixWidth.Size = New System.Drawing.Size(193, 17)
        Me.Label_ExportPicturePixWidth.TabIndex = 77
        Me.Label_ExportPicturePixWidth.Tag = "FrmGeneralOptions_ExportPicturePixWidth"
        Me.Label_ExportPicturePixWidth.Text = "Exported picture width"
        '
        'Lab_Minutes
        '
        Me.Lab_Minutes.BackColor = System.Drawing.SystemColors.Control
        Me.Lab_Minutes.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lab_Minutes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lab_Minutes.Location = New System.Drawing.Point(272, 16)
        Me.Lab_Minutes.Name = "Lab_Minutes"
        Me.Lab_Minutes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lab_Minutes.Size = New System.Drawing.Size(57, 17)
        Me.Lab_Minutes.TabIndex = 40
        Me.Lab_Minutes.Tag = "FrmGeneralOptions_Minutes"
        Me.Lab_Minutes.Text = "minutes"
        '
        'Lab_XMLBackupDir
        '
        Me.Lab_XMLBackupDir.BackColor = System.Drawing.SystemColors.Control
        Me.Lab_XMLBackupDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lab_XMLBackupDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lab_XMLBackupDir.Location = New System.Drawing.Point(8, 40)
        Me.Lab_XMLBackupDir.Name = "Lab_XMLBackupDir"
        Me.Lab_XMLBackupDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lab_XMLBackupDir.Size = New System.Drawing.Size(193, 17)
        Me.Lab_XMLBackupDir.TabIndex = 28
        Me.Lab_XMLBackupDir.Tag = "FrmGeneralOptions_XMLBackupDir"
        Me.Lab_XMLBackupDir.Text = "XML Backup folder"
        Me.Lab_XMLBackupDir.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CMD_APPLY
        '
        Me.CMD_APPLY.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_APPLY.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_APPLY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_APPLY.Location = New System.Drawing.Point(429, 292)
        Me.CMD_APPLY.Name = "CMD_APPLY"
        Me.CMD_APPLY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_APPLY.Size = New System.Drawing.Size(65, 25)
        Me.CMD_APPLY.TabIndex = 18
        Me.CMD_APPLY.Tag = "FrmGeneralOptions_Apply"
        Me.CMD_APPLY.Text = "Apply"
        Me.CMD_APPLY.UseVisualStyleBackColor = False
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Cancel.Location = New System.Drawing.Point(500, 292)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Cancel.Size = New System.Drawing.Size(65, 25)
        Me.CMD_Cancel.TabIndex = 19
        Me.CMD_Cancel.Tag = "FrmGeneralOptions_Cancel"
        Me.CMD_Cancel.Text = "Close"
        Me.CMD_Cancel.UseVisualStyleBackColor = False
        '
        '_Frame1_0
        '
        Me._Frame1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_0.Controls.Add(Me.Check_PicturesAllwaysAtBottom)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayPaper)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayAxes)
        Me._Frame1_0.Controls.Add(Me.Picture_PromptBackColor)
        Me._Frame1_0.Controls.Add(Me.Picture_PromptForeColor)
        Me._Frame1_0.Controls.Add(Me.Picture_RulerForeColor)
        Me._Frame1_0.Controls.Add(Me.Picture_RulerBackColor)
        Me._Frame1_0.Controls.Add(Me.Picture_BackColor)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayIconToolbar)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayStatusBar)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayProperties)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayObjectToolbox)
        Me._Frame1_0.Controls.Add(Me.Check_Displaycommandline)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayRulers)
        Me._Frame1_0.Controls.Add(Me.Check_DisplayScrollBars)
        Me._Frame1_0.Controls.Add(Me.Label_PromptBackColor)
        Me._Frame1_0.Controls.Add(Me.Label_PromptForeColor)
        Me._Frame1_0.Controls.Add(Me.Label_RulerForeColor)
        Me._Frame1_0.Controls.Add(Me.Label_RulerBackColor)
        Me._Frame1_0.Controls.Add(Me.Label_CYRAZOBackColor)
        Me._Frame1_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._Frame1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.SetIndex(Me._Frame1_0, CType(0, Short))
        Me._Frame1_0.Location = New System.Drawing.Point(3, 3)
        Me._Frame1_0.Name = "_Frame1_0"
        Me._Frame1_0.Padding = New System.Windows.Forms.Padding(0)
        Me._Frame1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_0.Size = New System.Drawing.Size(547, 239)
        Me._Frame1_0.TabIndex = 21
        Me._Frame1_0.TabStop = False
        '
        'Check_PicturesAllwaysAtBottom
        '
        Me.Check_PicturesAllwaysAtBottom.BackColor = System.Drawing.SystemColors.Control
        Me.Check_PicturesAllwaysAtBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_PicturesAllwaysAtBottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_PicturesAllwaysAtBottom.Location = New System.Drawing.Point(8, 176)
        Me.Check_PicturesAllwaysAtBottom.Name = "Check_PicturesAllwaysAtBottom"
        Me.Check_PicturesAllwaysAtBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_PicturesAllwaysAtBottom.Size = New System.Drawing.Size(265, 17)
        Me.Check_PicturesAllwaysAtBottom.TabIndex = 179
        Me.Check_PicturesAllwaysAtBottom.Tag = "FrmGeneralOptions_PicturesAllwaysAtBottom"
        Me.Check_PicturesAllwaysAtBottom.Text = "Pictures allways at bottom"
        Me.Check_PicturesAllwaysAtBottom.UseVisualStyleBackColor = False
        '
        'Check_DisplayPaper
        '
        Me.Check_DisplayPaper.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayPaper.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayPaper.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayPaper.Location = New System.Drawing.Point(8, 152)
        Me.Check_DisplayPaper.Name = "Check_DisplayPaper"
        Me.Check_DisplayPaper.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayPaper.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayPaper.TabIndex = 172
        Me.Check_DisplayPaper.Tag = "FrmGeneralOptions_DisplayPaper"
        Me.Check_DisplayPaper.Text = "Display Paper"
        Me.Check_DisplayPaper.UseVisualStyleBackColor = False
        '
        'Check_DisplayAxes
        '
        Me.Check_DisplayAxes.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayAxes.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayAxes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayAxes.Location = New System.Drawing.Point(8, 136)
        Me.Check_DisplayAxes.Name = "Check_DisplayAxes"
        Me.Check_DisplayAxes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayAxes.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayAxes.TabIndex = 171
        Me.Check_DisplayAxes.Tag = "FrmGeneralOptions_DisplayAxes"
        Me.Check_DisplayAxes.Text = "Display Axes"
        Me.Check_DisplayAxes.UseVisualStyleBackColor = False
        '
        'Picture_PromptBackColor
        '
        Me.Picture_PromptBackColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_PromptBackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_PromptBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_PromptBackColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_PromptBackColor.Location = New System.Drawing.Point(288, 136)
        Me.Picture_PromptBackColor.Name = "Picture_PromptBackColor"
        Me.Picture_PromptBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_PromptBackColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_PromptBackColor.TabIndex = 15
        Me.Picture_PromptBackColor.TabStop = False
        '
        'Picture_PromptForeColor
        '
        Me.Picture_PromptForeColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_PromptForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_PromptForeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_PromptForeColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_PromptForeColor.Location = New System.Drawing.Point(288, 176)
        Me.Picture_PromptForeColor.Name = "Picture_PromptForeColor"
        Me.Picture_PromptForeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_PromptForeColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_PromptForeColor.TabIndex = 16
        Me.Picture_PromptForeColor.TabStop = False
        '
        'Picture_RulerForeColor
        '
        Me.Picture_RulerForeColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_RulerForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_RulerForeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_RulerForeColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_RulerForeColor.Location = New System.Drawing.Point(288, 96)
        Me.Picture_RulerForeColor.Name = "Picture_RulerForeColor"
        Me.Picture_RulerForeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_RulerForeColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_RulerForeColor.TabIndex = 14
        Me.Picture_RulerForeColor.TabStop = False
        '
        'Picture_RulerBackColor
        '
        Me.Picture_RulerBackColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_RulerBackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_RulerBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_RulerBackColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_RulerBackColor.Location = New System.Drawing.Point(288, 56)
        Me.Picture_RulerBackColor.Name = "Picture_RulerBackColor"
        Me.Picture_RulerBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_RulerBackColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_RulerBackColor.TabIndex = 13
        Me.Picture_RulerBackColor.TabStop = False
        '
        'Picture_BackColor
        '
        Me.Picture_BackColor.BackColor = System.Drawing.SystemColors.Window
        Me.Picture_BackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture_BackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture_BackColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture_BackColor.Location = New System.Drawing.Point(288, 16)
        Me.Picture_BackColor.Name = "Picture_BackColor"
        Me.Picture_BackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture_BackColor.Size = New System.Drawing.Size(20, 20)
        Me.Picture_BackColor.TabIndex = 12
        Me.Picture_BackColor.TabStop = False
        '
        'Check_DisplayIconToolbar
        '
        Me.Check_DisplayIconToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayIconToolbar.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayIconToolbar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayIconToolbar.Location = New System.Drawing.Point(8, 96)
        Me.Check_DisplayIconToolbar.Name = "Check_DisplayIconToolbar"
        Me.Check_DisplayIconToolbar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayIconToolbar.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayIconToolbar.TabIndex = 11
        Me.Check_DisplayIconToolbar.Tag = "FrmGeneralOptions_DisplayIconToolbar"
        Me.Check_DisplayIconToolbar.Text = "Display Icon Toolbar"
        Me.Check_DisplayIconToolbar.UseVisualStyleBackColor = False
        '
        'Check_DisplayStatusBar
        '
        Me.Check_DisplayStatusBar.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayStatusBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayStatusBar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayStatusBar.Location = New System.Drawing.Point(8, 48)
        Me.Check_DisplayStatusBar.Name = "Check_DisplayStatusBar"
        Me.Check_DisplayStatusBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayStatusBar.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayStatusBar.TabIndex = 7
        Me.Check_DisplayStatusBar.Tag = "FrmGeneralOptions_DisplayStatusBar"
        Me.Check_DisplayStatusBar.Text = "Display Status Bar"
        Me.Check_DisplayStatusBar.UseVisualStyleBackColor = False
        '
        'Check_DisplayProperties
        '
        Me.Check_DisplayProperties.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayProperties.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayProperties.Location = New System.Drawing.Point(8, 80)
        Me.Check_DisplayProperties.Name = "Check_DisplayProperties"
        Me.Check_DisplayProperties.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayProperties.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayProperties.TabIndex = 10
        Me.Check_DisplayProperties.Tag = "FrmGeneralOptions_DisplayProperties"
        Me.Check_DisplayProperties.Text = "Display Properties"
        Me.Check_DisplayProperties.UseVisualStyleBackColor = False
        '
        'Check_DisplayObjectToolbox
        '
        Me.Check_DisplayObjectToolbox.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayObjectToolbox.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayObjectToolbox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayObjectToolbox.Location = New System.Drawing.Point(8, 195)
        Me.Check_DisplayObjectToolbox.Name = "Check_DisplayObjectToolbox"
        Me.Check_DisplayObjectToolbox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayObjectToolbox.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayObjectToolbox.TabIndex = 9
        Me.Check_DisplayObjectToolbox.Tag = "FrmGeneralOptions_DisplayObjectToolbox"
        Me.Check_DisplayObjectToolbox.Text = "Display Object Toolbox"
        Me.Check_DisplayObjectToolbox.UseVisualStyleBackColor = False
        Me.Check_DisplayObjectToolbox.Visible = False
        '
        'Check_Displaycommandline
        '
        Me.Check_Displaycommandline.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Displaycommandline.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Displaycommandline.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Displaycommandline.Location = New System.Drawing.Point(8, 64)
        Me.Check_Displaycommandline.Name = "Check_Displaycommandline"
        Me.Check_Displaycommandline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Displaycommandline.Size = New System.Drawing.Size(265, 17)
        Me.Check_Displaycommandline.TabIndex = 8
        Me.Check_Displaycommandline.Tag = "FrmGeneralOptions_Displaycommandline"
        Me.Check_Displaycommandline.Text = "Display command line"
        Me.Check_Displaycommandline.UseVisualStyleBackColor = False
        '
        'Check_DisplayRulers
        '
        Me.Check_DisplayRulers.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayRulers.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayRulers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayRulers.Location = New System.Drawing.Point(8, 32)
        Me.Check_DisplayRulers.Name = "Check_DisplayRulers"
        Me.Check_DisplayRulers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayRulers.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayRulers.TabIndex = 6
        Me.Check_DisplayRulers.Tag = "FrmGeneralOptions_DisplayRulers"
        Me.Check_DisplayRulers.Text = "Display Rulers"
        Me.Check_DisplayRulers.UseVisualStyleBackColor = False
        '
        'Check_DisplayScrollBars
        '
        Me.Check_DisplayScrollBars.BackColor = System.Drawing.SystemColors.Control
        Me.Check_DisplayScrollBars.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_DisplayScrollBars.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_DisplayScrollBars.Location = New System.Drawing.Point(8, 16)
        Me.Check_DisplayScrollBars.Name = "Check_DisplayScrollBars"
        Me.Check_DisplayScrollBars.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_DisplayScrollBars.Size = New System.Drawing.Size(265, 17)
        Me.Check_DisplayScrollBars.TabIndex = 5
        Me.Check_DisplayScrollBars.Tag = "FrmGeneralOptions_DisplayScrollBars"
        Me.Check_DisplayScrollBars.Text = "Display ScrollBars"
        Me.Check_DisplayScrollBars.UseVisualStyleBackColor = False
        '
        'Label_PromptBackColor
        '
        Me.Label_PromptBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_PromptBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_PromptBackColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_PromptBackColor.Location = New System.Drawing.Point(320, 136)
        Me.Label_PromptBackColor.Name = "Label_PromptBackColor"
        Me.Label_PromptBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_PromptBackColor.Size = New System.Drawing.Size(185, 33)
        Me.Label_PromptBackColor.TabIndex = 1
        Me.Label_PromptBackColor.Tag = "FrmGeneralOptions_PromptBackColor"
        Me.Label_PromptBackColor.Text = "Prompt BackColor"
        '
        'Label_PromptForeColor
        '
        Me.Label_PromptForeColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_PromptForeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_PromptForeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_PromptForeColor.Location = New System.Drawing.Point(320, 176)
        Me.Label_PromptForeColor.Name = "Label_PromptForeColor"
        Me.Label_PromptForeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_PromptForeColor.Size = New System.Drawing.Size(185, 33)
        Me.Label_PromptForeColor.TabIndex = 0
        Me.Label_PromptForeColor.Tag = "FrmGeneralOptions_PromptForeColor"
        Me.Label_PromptForeColor.Text = "Prompt ForeColor"
        '
        'Label_RulerForeColor
        '
        Me.Label_RulerForeColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_RulerForeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_RulerForeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_RulerForeColor.Location = New System.Drawing.Point(320, 96)
        Me.Label_RulerForeColor.Name = "Label_RulerForeColor"
        Me.Label_RulerForeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_RulerForeColor.Size = New System.Drawing.Size(185, 33)
        Me.Label_RulerForeColor.TabIndex = 2
        Me.Label_RulerForeColor.Tag = "FrmGeneralOptions_RulerForeColor"
        Me.Label_RulerForeColor.Text = "Ruler ForeColor"
        '
        'Label_RulerBackColor
        '
        Me.Label_RulerBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_RulerBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_RulerBackColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_RulerBackColor.Location = New System.Drawing.Point(320, 56)
        Me.Label_RulerBackColor.Name = "Label_RulerBackColor"
        Me.Label_RulerBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_RulerBackColor.Size = New System.Drawing.Size(185, 33)
        Me.Label_RulerBackColor.TabIndex = 3
        Me.Label_RulerBackColor.Tag = "FrmGeneralOptions_RulerBackColor"
        Me.Label_RulerBackColor.Text = "Ruler BackColor"
        '
        'Label_CYRAZOBackColor
        '
        Me.Label_CYRAZOBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.Label_CYRAZOBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_CYRAZOBackColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_CYRAZOBackColor.Location = New System.Drawing.Point(320, 16)
        Me.Label_CYRAZOBackColor.Name = "Label_CYRAZOBackColor"
        Me.Label_CYRAZOBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_CYRAZOBackColor.Size = New System.Drawing.Size(185, 33)
        Me.Label_CYRAZOBackColor.TabIndex = 4
        Me.Label_CYRAZOBackColor.Tag = "FrmGeneralOptions_CYRAZOBackColor"
        Me.Label_CYRAZOBackColor.Text = "CYRAZO BackColor"
        '
        'cCyrazo1
        '
        Me.cCyrazo1.AutoRedraw = True
        Me.cCyrazo1.BackColor = System.Drawing.Color.White
        Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
        Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cCyrazo1.BorderStyle = CType(0, Short)
        Me.cCyrazo1.Command = CType(31, Cyrazo.CyrazoCommand)
        Me.cCyrazo1.ContinueUndo = False
        Me.cCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cCyrazo1.filename = Nothing
        Me.cCyrazo1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.cCyrazo1.FontBold = False
        Me.cCyrazo1.FontCharset = CType(161, Short)
        Me.cCyrazo1.FontItalic = False
        Me.cCyrazo1.FontName = "Arial"
        Me.cCyrazo1.FontSize = 8
        Me.cCyrazo1.FontStrikethrough = False
        Me.cCyrazo1.FontUnderline = False
        Me.cCyrazo1.ForeColor = System.Drawing.Color.Black
        Me.cCyrazo1.IsChanged = False
        Me.cCyrazo1.Language = CType(1, Cyrazo.CyrazoLanguage)
        Me.cCyrazo1.Location = New System.Drawing.Point(593, 65)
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
        Me.cCyrazo1.ScrollBars = CType(3, Cyrazo.CyrazoScrollBarsStatus)
        Me.cCyrazo1.Size = New System.Drawing.Size(207, 69)
        Me.cCyrazo1.TabIndex = 0
        Me.cCyrazo1.UndoRecorderOn = False
        Me.cCyrazo1.UserName = Nothing
        Me.cCyrazo1.UserSerialNumber = Nothing
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Location = New System.Drawing.Point(5, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(561, 271)
        Me.TabControl1.TabIndex = 186
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me._Frame1_0)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(553, 245)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "FrmGeneralOptions_Display"
        Me.TabPage1.Text = "Display"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me._Frame1_1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(553, 245)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = "FrmGeneralOptions_Save"
        Me.TabPage2.Text = "Save"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me._Frame1_2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(553, 245)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Tag = "FrmGeneralOptions_Pen"
        Me.TabPage3.Text = "Pen"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me._Frame1_3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(553, 245)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Tag = "FrmGeneralOptions_Snap"
        Me.TabPage4.Text = "Snap"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me._Frame1_4)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(553, 245)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Tag = "FrmGeneralOptions_Local"
        Me.TabPage5.Text = "Local"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me._Frame1_5)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(553, 245)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Tag = "FrmGeneralOptions_Dimension"
        Me.TabPage6.Text = "Dimension"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me._Frame1_6)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(553, 245)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Tag = "FrmGeneralOptions_Print"
        Me.TabPage7.Text = "Print"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me._Frame1_7)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(553, 245)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Tag = "FrmGeneralOptions_More"
        Me.TabPage8.Text = "More"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'FrmGeneralOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(571, 332)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CMD_DEFAULT)
        Me.Controls.Add(Me.CMD_APPLY)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.Controls.Add(Me.cCyrazo1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmGeneralOptions"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "FrmGeneralOptions_Caption"
        Me.Text = "General options"
        Me._Frame1_7.ResumeLayout(False)
        Me.Frame5.ResumeLayout(False)
        Me.Frame5.PerformLayout()
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me._Frame1_6.ResumeLayout(False)
        Me._Frame1_6.PerformLayout()
        CType(Me.Picture_PrintPaperRGBColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me._Frame1_5.ResumeLayout(False)
        Me._Frame1_5.PerformLayout()
        Me._Frame1_4.ResumeLayout(False)
        Me._Frame1_3.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me._Frame1_2.ResumeLayout(False)
        Me._Frame1_2.PerformLayout()
        Me._Frame1_1.ResumeLayout(False)
        Me._Frame1_1.PerformLayout()
        CType(Me.Picture_BMPBackColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me._Frame1_0.ResumeLayout(False)
        CType(Me.Picture_PromptBackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture_PromptForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture_RulerForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture_RulerBackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture_BackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckSnap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Frame1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_DX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_DY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class

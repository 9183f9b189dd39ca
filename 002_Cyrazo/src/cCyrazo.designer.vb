Imports System.Drawing
Imports System
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.ComponentModel.Design

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Drawing.ToolboxBitmap(GetType(cCyrazo), "Cyrazo.ico")> _
<System.ComponentModel.Designer(GetType(cCyrazoDesigner))> _
Partial Class cCyrazo

   Inherits System.Windows.Forms.UserControl

   Private components As System.ComponentModel.IContainer

   Public CyrazoToolTipTextBoxMultiline As System.Windows.Forms.ToolTip

   Friend WithEvents PicTemp As System.Windows.Forms.PictureBox
   Friend WithEvents _PicControl_0 As PicControl
   Friend WithEvents Pic_Temp As System.Windows.Forms.PictureBox
   Friend WithEvents Timer1 As System.Windows.Forms.Timer
   Friend WithEvents Shape1 As Shape
   Friend WithEvents PicControl As PicControlArray
   Friend WithEvents HScroll As System.Windows.Forms.HScrollBar
   Friend WithEvents VScroll As System.Windows.Forms.VScrollBar
   Friend WithEvents ScrollsRect As System.Windows.Forms.Label
   Public WithEvents CyrazoTextBoxMultiline As System.Windows.Forms.TextBox
   Public WithEvents CyrazoTextBoxSimple As System.Windows.Forms.TextBox
   Public WithEvents CyrazoComboBox As System.Windows.Forms.ComboBox
   Public WithEvents CyrazoToolTipTextBoxSimple As System.Windows.Forms.ToolTip
   Public WithEvents CyrazoToolTipComboBox As System.Windows.Forms.ToolTip

   Private oMathC As avMath.cCyrazoMath
   Private oMouseC As cMouse
   Private oCyrazoC As cCyrazoNav
   Private oHandleC As cHandle
   Private oPropC As cCyrazoProp
   Private oDimC As cCyrazoDim
   Private oDirectC As cDirect
   Private oMemBLKC As cMemStream
   Private oMemCoordinateC As cMemStream
   Private oMemWMFC As cMemStream
   Private oMemBMPC As cMemStream
   Private oMemAnimationC As cMemStream
   Private oModSxd1C As cModSxd1
   Private oModSxd2C As cModSxd2
   Private oModSxd3C As cModSxd3
   Private oModSxdC As cModSxd
   Private oModCyrazoC As cModCyrazo
   Private oModLb1C As cModLb1
   Private oXmemC As cXmem
   Private oBmpScreenC As cBmpScreen
   Private oMarkRegionC As cAvMarkRegion
   Private oAvControlsC As cAvControls
   Private oScreenGraphC As cGraphics
   Private oPrinterGraphC As cGraphics
   Private fMouseWasMoving As Boolean
   Private fStart As Boolean
   Private fMouseIn As Boolean
   Private fNoScrollNow As Boolean
   Private fScrollAll As Boolean
   Private RefrHScroll As Boolean
   Private RefrVScroll As Boolean
   Private NowVScroll As Integer
   Private NowHScroll As Integer
   Private OldSelectStr As String
   Private fAction As Boolean
   Private m_LockEdit As Boolean
   Private m_PauseCyrazoEvents As Boolean
   Private m_ScrollBars As Short
   Private fPauseTimeEvents As Boolean
   Private fPauseNewUserItemsEvent As Boolean
   Private fPauseScrollPositions As Boolean
   Private DragPoint As Short
   Private fDragStart As Boolean
   Private DragStartX As Integer
   Private DragStartY As Integer
   Private DragEndX As Integer
   Private DragEndY As Integer
   Private RelDragX As Integer
   Private RelDragY As Integer
   Private fSelectCursor As Boolean
   Private m_Index As Integer
   Private m_hDC As Integer
   Private m_hWnd As Integer
   Private m_UserSerialNumber As String
   Private m_UserName As String
   Private m_ObjectsOnCYRAZOScreen As Integer
   Private fDemoMode As Boolean
   Private sTrialDate As String
   Private fCYRAZO_CAD As Boolean
   Private sUName As String
   Private sUSerialNumber As String
   Private oGraphNet As System.Drawing.Graphics
   Private m_hDCNet As IntPtr
   Private D_ScrollBars As Short = 3
   Private Const D_Enabled As Boolean = True
   Private Const D_LockEdit As Boolean = False
   Private Const D_BackColor As Integer = 16777215
   Private Const D_UndoRecorderOn As Boolean = False
   Private Const D_PauseCyrazoEvents As Boolean = False
   Private Const D_ForeColor As Integer = 0
   Private Const D_ScrollMax As Integer = 65536
   Private Const MM_PER_INCH As Single = 25.4F
   Private bControlEventOn As Boolean
   Private fTap As Boolean
   Private Const WM_SETREDRAW As Integer = 11
   Private bSuspend As Boolean

   Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

   <System.Diagnostics.DebuggerNonUserCode()> _
   Public Sub New()
      MyBase.New()
      InitializeComponent()
      UserControl_Initialize()
   End Sub

   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
      If Disposing Then
         UserControl_Terminate()
         If components IsNot Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(Disposing)
   End Sub

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cCyrazo))
      Me.CyrazoToolTipTextBoxMultiline = New System.Windows.Forms.ToolTip(Me.components)
      Me.PicTemp = New System.Windows.Forms.PictureBox()
      Me.Pic_Temp = New System.Windows.Forms.PictureBox()
      Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
      Me.HScroll = New System.Windows.Forms.HScrollBar()
      Me.VScroll = New System.Windows.Forms.VScrollBar()
      Me.ScrollsRect = New System.Windows.Forms.Label()
      Me.Shape1 = New Shape()
      Me._PicControl_0 = New PicControl()
      Me.PicControl = New PicControlArray(Me.components)
      Me.CyrazoTextBoxMultiline = New System.Windows.Forms.TextBox()
      Me.CyrazoTextBoxSimple = New System.Windows.Forms.TextBox()
      Me.CyrazoComboBox = New System.Windows.Forms.ComboBox()
      Me.CyrazoToolTipTextBoxSimple = New System.Windows.Forms.ToolTip(Me.components)
      Me.CyrazoToolTipComboBox = New System.Windows.Forms.ToolTip(Me.components)
      CType(Me.PicTemp, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Pic_Temp, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.PicControl, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'PicTemp
      '
      Me.PicTemp.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.PicTemp.BackColor = System.Drawing.SystemColors.ActiveCaptionText
      Me.PicTemp.Cursor = System.Windows.Forms.Cursors.Default
      Me.PicTemp.ForeColor = System.Drawing.SystemColors.ControlText
      Me.PicTemp.Location = New System.Drawing.Point(312, 8)
      Me.PicTemp.Name = "PicTemp"
      Me.PicTemp.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.PicTemp.Size = New System.Drawing.Size(65, 57)
      Me.PicTemp.TabIndex = 6
      Me.PicTemp.TabStop = False
      Me.PicTemp.Visible = False
      '
      'Pic_Temp
      '
      Me.Pic_Temp.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.Pic_Temp.BackColor = System.Drawing.SystemColors.Window
      Me.Pic_Temp.Cursor = System.Windows.Forms.Cursors.Default
      Me.Pic_Temp.ForeColor = System.Drawing.SystemColors.WindowText
      Me.Pic_Temp.Location = New System.Drawing.Point(112, 24)
      Me.Pic_Temp.Name = "Pic_Temp"
      Me.Pic_Temp.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.Pic_Temp.Size = New System.Drawing.Size(33, 25)
      Me.Pic_Temp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
      Me.Pic_Temp.TabIndex = 4
      Me.Pic_Temp.TabStop = False
      Me.Pic_Temp.Visible = False
      '
      'Timer1
      '
      Me.Timer1.Interval = 10
      '
      'HScroll
      '
      Me.HScroll.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.HScroll.Location = New System.Drawing.Point(0, 349)
      Me.HScroll.Name = "HScroll"
      Me.HScroll.Size = New System.Drawing.Size(401, 17)
      Me.HScroll.TabIndex = 8
      '
      'VScroll
      '
      Me.VScroll.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.VScroll.Location = New System.Drawing.Point(400, 0)
      Me.VScroll.Name = "VScroll"
      Me.VScroll.Size = New System.Drawing.Size(17, 351)
      Me.VScroll.TabIndex = 9
      '
      'ScrollsRect
      '
      Me.ScrollsRect.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
      Me.ScrollsRect.Location = New System.Drawing.Point(399, 349)
      Me.ScrollsRect.Name = "ScrollsRect"
      Me.ScrollsRect.Size = New System.Drawing.Size(18, 18)
      Me.ScrollsRect.TabIndex = 10
      '
      'Shape1
      '
      Me.Shape1.Enabled = False
      Me.Shape1.ForeColor = System.Drawing.Color.Black
      Me.Shape1.Location = New System.Drawing.Point(320, 104)
      Me.Shape1.Name = "Shape1"
      Me.Shape1.ps = Shape.ShapeConstants.vbShapeCircle
      Me.Shape1.ShapeBackColor = System.Drawing.Color.Empty
      Me.Shape1.ShapeBackStyle = Shape.BackStyleConstants.vbOpaque
      Me.Shape1.ShapeBorderColor = System.Drawing.Color.Black
      Me.Shape1.ShapeBorderStyle = Shape.BorderStyleConstants.vbBSSolid
      Me.Shape1.ShapeBorderWidth = 1
      Me.Shape1.ShapeFillColor = System.Drawing.Color.FromArgb(255, 255, 128)
      Me.Shape1.ShapeFillStyle = Shape.FillStyleConstants.vbFSSolid
      Me.Shape1.Size = New System.Drawing.Size(10, 10)
      Me.Shape1.TabIndex = 7
      Me.Shape1.Visible = False
      '
      '_PicControl_0
      '
      Me._PicControl_0.AlignNavBar = Cyrazo.PicControl.AlignNB.peLeft
      Me._PicControl_0.BorderStyle_Renamed = Cyrazo.PicControl.BorderStyle.peNone
      Me._PicControl_0.Cursor = System.Windows.Forms.Cursors.Default
      Me.PicControl.SetIndex(Me._PicControl_0, 0)
      Me._PicControl_0.LenzSize = Cyrazo.PicControl.LensSizeProps.peSmall
      Me._PicControl_0.Location = New System.Drawing.Point(400, 349)
      Me._PicControl_0.Magnify = Cyrazo.PicControl.MagnifyProperties.pe150
      Me._PicControl_0.MousePointer = System.Windows.Forms.Cursors.Default
      Me._PicControl_0.Name = "_PicControl_0"
      Me._PicControl_0.Picture = Nothing
      Me._PicControl_0.ScrollSpeed = 10
      Me._PicControl_0.Size = New System.Drawing.Size(17, 17)
      Me._PicControl_0.TabIndex = 5
      Me._PicControl_0.Visible = False
      '
      'CyrazoTextBoxMultiline
      '
      Me.CyrazoTextBoxMultiline.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.CyrazoTextBoxMultiline.Location = New System.Drawing.Point(280, 264)
      Me.CyrazoTextBoxMultiline.Multiline = True
      Me.CyrazoTextBoxMultiline.Name = "CyrazoTextBoxMultiline"
      Me.CyrazoTextBoxMultiline.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
      Me.CyrazoTextBoxMultiline.Size = New System.Drawing.Size(105, 25)
      Me.CyrazoTextBoxMultiline.TabIndex = 11
      Me.CyrazoTextBoxMultiline.Visible = False
      '
      'CyrazoTextBoxSimple
      '
      Me.CyrazoTextBoxSimple.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.CyrazoTextBoxSimple.Location = New System.Drawing.Point(280, 295)
      Me.CyrazoTextBoxSimple.Name = "CyrazoTextBoxSimple"
      Me.CyrazoTextBoxSimple.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
      Me.CyrazoTextBoxSimple.Size = New System.Drawing.Size(105, 20)
      Me.CyrazoTextBoxSimple.TabIndex = 12
      Me.CyrazoTextBoxSimple.Visible = False
      '
      'CyrazoComboBox
      '
      Me.CyrazoComboBox.FormattingEnabled = True
      Me.CyrazoComboBox.Location = New System.Drawing.Point(-200, 201)
      Me.CyrazoComboBox.Name = "CyrazoComboBox"
      Me.CyrazoComboBox.Size = New System.Drawing.Size(121, 21)
      Me.CyrazoComboBox.TabIndex = 13
      Me.CyrazoComboBox.Visible = False
      '
      'cCyrazo
      '
      Me.AllowDrop = True
      Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
      Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
      Me.Controls.Add(Me.CyrazoComboBox)
      Me.Controls.Add(Me.CyrazoTextBoxSimple)
      Me.Controls.Add(Me.CyrazoTextBoxMultiline)
      Me.Controls.Add(Me.ScrollsRect)
      Me.Controls.Add(Me.PicTemp)
      Me.Controls.Add(Me.Pic_Temp)
      Me.Controls.Add(Me.Shape1)
      Me.Controls.Add(Me.HScroll)
      Me.Controls.Add(Me.VScroll)
      Me.Controls.Add(Me._PicControl_0)
      Me.Name = "cCyrazo"
      Me.Size = New System.Drawing.Size(417, 366)
      CType(Me.PicTemp, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Pic_Temp, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.PicControl, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()
   End Sub

End Class

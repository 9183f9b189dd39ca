<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCyrazo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCyrazo))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.CMibeMex1 = New MibeMex.cMibeMex
        Me.CMibeMex2 = New MibeMex.cMibeMex
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.cCyrazo1 = New Cyrazo.cCyrazo
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel4 = New System.Windows.Forms.StatusBarPanel
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMibeMex1
        '
        Me.CMibeMex1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CMibeMex1.BackColor = System.Drawing.Color.Silver
        Me.CMibeMex1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CMibeMex1.DrawMode = 13
        Me.CMibeMex1.DrawStyle = 0
        Me.CMibeMex1.DrawWidth = 1
        Me.CMibeMex1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.CMibeMex1.FontBold = False
        Me.CMibeMex1.FontCharset = 161
        Me.CMibeMex1.FontItalic = False
        Me.CMibeMex1.FontName = "Arial"
        Me.CMibeMex1.FontSize = 8
        Me.CMibeMex1.FontStrikethrough = False
        Me.CMibeMex1.FontUnderline = False
        Me.CMibeMex1.ForeColor = System.Drawing.Color.Black
        Me.CMibeMex1.Location = New System.Drawing.Point(24, 0)
        Me.CMibeMex1.Name = "CMibeMex1"
        Me.CMibeMex1.Orientation = MibeMex.cMibeMex.MibeMexOrientation.HORIZONTAL
        Me.CMibeMex1.OriginTopLeft = False
        Me.CMibeMex1.ScaleFactor = 1.0!
        Me.CMibeMex1.Size = New System.Drawing.Size(462, 26)
        Me.CMibeMex1.TabIndex = 2
        '
        'CMibeMex2
        '
        Me.CMibeMex2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CMibeMex2.BackColor = System.Drawing.Color.Silver
        Me.CMibeMex2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CMibeMex2.DrawMode = 13
        Me.CMibeMex2.DrawStyle = 0
        Me.CMibeMex2.DrawWidth = 1
        Me.CMibeMex2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.CMibeMex2.FontBold = False
        Me.CMibeMex2.FontCharset = 161
        Me.CMibeMex2.FontItalic = False
        Me.CMibeMex2.FontName = "Arial"
        Me.CMibeMex2.FontSize = 8
        Me.CMibeMex2.FontStrikethrough = False
        Me.CMibeMex2.FontUnderline = False
        Me.CMibeMex2.ForeColor = System.Drawing.Color.Black
        Me.CMibeMex2.Location = New System.Drawing.Point(0, 24)
        Me.CMibeMex2.Name = "CMibeMex2"
        Me.CMibeMex2.Orientation = MibeMex.cMibeMex.MibeMexOrientation.VERTICAL
        Me.CMibeMex2.OriginTopLeft = False
        Me.CMibeMex2.ScaleFactor = 1.0!
        Me.CMibeMex2.Size = New System.Drawing.Size(25, 296)
        Me.CMibeMex2.TabIndex = 3
        '
        'cCyrazo1
        '
        Me.cCyrazo1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cCyrazo1.AutoRedraw = True
        Me.cCyrazo1.BackColor = System.Drawing.Color.White
        Me.cCyrazo1.BackgroundImage = CType(resources.GetObject("cCyrazo1.BackgroundImage"), System.Drawing.Image)
        Me.cCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.None
        Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.CYRAZO_PICTUREFILE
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
        Me.cCyrazo1.Language = Cyrazo.CyrazoLanguage.GREEK
        Me.cCyrazo1.Location = New System.Drawing.Point(25, 25)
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
        Me.cCyrazo1.Size = New System.Drawing.Size(461, 293)
        Me.cCyrazo1.TabIndex = 4
        Me.cCyrazo1.UndoRecorderOn = False
        Me.cCyrazo1.UserName = Nothing
        Me.cCyrazo1.UserSerialNumber = Nothing
        '
        'Picture1
        '
        Me.Picture1.Location = New System.Drawing.Point(620, 97)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Size = New System.Drawing.Size(64, 52)
        Me.Picture1.TabIndex = 3
        Me.Picture1.TabStop = False
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 322)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2, Me.StatusBarPanel3, Me.StatusBarPanel4})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(487, 26)
        Me.StatusBar1.TabIndex = 5
        Me.StatusBar1.Text = "StatusBar1"
        Me.StatusBar1.Visible = False
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.Name = "StatusBarPanel3"
        Me.StatusBarPanel3.Width = 200
        '
        'StatusBarPanel4
        '
        Me.StatusBarPanel4.Name = "StatusBarPanel4"
        Me.StatusBarPanel4.Width = 200
        '
        'frmCyrazo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 348)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.CMibeMex1)
        Me.Controls.Add(Me.CMibeMex2)
        Me.Controls.Add(Me.cCyrazo1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCyrazo"
        Me.Text = "frmCyrazo"
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cCyrazo1 As Cyrazo.cCyrazo
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents CMibeMex1 As MibeMex.cMibeMex
    Friend WithEvents CMibeMex2 As MibeMex.cMibeMex
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel4 As System.Windows.Forms.StatusBarPanel

    Private m_frmParentMDI As MDIFormMain
    Private m_oPrompt As Prompt
    Private m_oCol As Collection
    Private m_lPenColor As Integer
    Public PointX As Single
    Public PointY As Single
    Private m_sPromptHist As String
    Private m_sPromptLastCommand As String
    Private m_sFileToImport As String
    Private m_bImportFromLib As Boolean
    Private m_LastSelectedHandle As Integer
    Public m_C_Bold As Boolean
    Public m_C_Italic As Boolean
    Public m_C_Underline As Boolean
    Public m_C_Strike As Boolean
    Public m_C_SelectSub As Boolean
    Public m_C_AutoOsnapStatus As Integer
    Private m_sBlockFile As String
    Private CyrazoHasChanged As Boolean
    Private xV() As Single
    Private yV() As Single
    Private zV() As Single
    Private m_Angle As Single
    Private m_Scale As Single
    Private fInTimer As Boolean
    Public m_TimerMinutes As Integer
    Public m_TimerCntMinutes As Integer
    Private SVGWidthCM As Single
    Private SVGHeightCM As Single
    Private SWFWidth As Integer
    Private SWFHeight As Integer
    Private m_ArrayDx As Integer
    Private m_ArrayDy As Integer
    Private Const mcWEBSITE As Integer = -32768

    Public Event ItemSelected As ItemSelectedEventHandler
    Public Event SelectedPoints As SelectedPointsEventHandler
    Public Event SelectAddOn As SelectAddOnEventHandler
    Public Event Click_Renamed As Click_RenamedEventHandler
    Public Event Cancel As CancelEventHandler

    Private Const WS_CHILD As Integer = 1073741824
    Private Const WS_VISIBLE As Integer = 268435456
    Private Const WM_CAP_START As Integer = 1024
    Private Const WM_CAP_STOP As Integer = 1092
    Private Const WM_CAP_SINGLE_FRAME As Integer = 1096
    Private Const WM_CAP_DLG_VIDEOFORMAT As Integer = 1065
    Private Const WM_CAP_DLG_VIDEOSOURCE As Integer = 1066
    Private Const WM_CAP_DLG_VIDEODISPLAY As Integer = 1067
    Private Const WM_CAP_GET_VIDEOFORMAT As Integer = 1068
    Private Const WM_CAP_SET_VIDEOFORMAT As Integer = 1069
    Private Const WM_CAP_DLG_VIDEOCOMPRESSION As Integer = 1070
    Private Const SND_ASYNC As Integer = 1
    Private Const SND_MEMORY As Integer = 4
    Private m_ParentHandle As Integer
    Private m_Index As Integer
    Private mCapHwnd As Integer
    Private StartCap As Boolean
    Private sPICFile As String
    Private sSourcePICFile As String
    Private winState As windowStateEnum
    Public Event _NativeWindowListener_WindowMaximized As _NativeWindowListener_WindowMaximizedEventHandler
    Private m_oldBounds As Rectangle

    Private Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal dwError As Integer, ByVal lpstrBuffer As String, ByVal uLength As Integer) As Integer
    Private Declare Function capCreateCaptureWindow Lib "avicap32.dll" Alias "capCreateCaptureWindowA" (ByVal lpszWindowName As String, ByVal dwStyle As Integer, ByVal X As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hwndParent As Integer, ByVal nID As Integer) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Declare Function SendMessageAsString Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Private Declare Function SendMessageAsLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function DestroyWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySoundA" (ByVal lpszName As Integer, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
End Class

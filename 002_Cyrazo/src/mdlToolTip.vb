'***************************************************************************
' Module: mdlToolTip
' Created: Thursday, January 20, 2005
'***************************************************************************
Option Strict On
Option Explicit On 

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Shows a Windows tooltip or balloon over a window's client area while the mouse cursor stays
''' still, and removes it once the cursor moves. ShowToolTip creates the tooltip control and
''' registers one tool that spans the owner's whole client rectangle. It then applies the width,
''' colours and title, and waits in a message-pumping loop until the cursor moves, when
''' RemoveToolTip destroys the control. The tooltip handle, the registered TOOLINFO and the last
''' cursor position are shared across calls, and ShowToolTip always clears an earlier tooltip before
''' it creates a new one.
''' </summary>
Friend Module mdlToolTip

    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    ''' <summary>
    ''' Laid out to match the Win32 TOOLINFO record that the add-tool and delete-tool messages take,
    ''' with handles and the text pointer held as 32-bit integers.
    ''' </summary>
    Private Structure TOOLINFO
        Dim lSize As Integer
        Dim lFlags As Integer
        Dim lHwnd As Integer
        Dim lId As Integer
        Dim lpRect As RECT
        Dim hInst As Integer
        Dim lpStr As Integer
        Dim lPARAM As Integer
    End Structure


    Private Declare Function CreateWindowEx Lib "user32" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, _
                                    ByVal lpClassName As String, _
                                    ByVal lpWindowName As String, _
                                    ByVal dwStyle As Integer, _
                                    ByVal X As Integer, _
                                        ByVal Y As Integer, _
                                        ByVal nWidth As Integer, _
                                        ByVal nHeight As Integer, _
                                        ByVal hWndParent As Integer, _
                                        ByVal hMenu As Integer, _
                                        ByVal hInstance As Integer, _
                                        ByRef lpParam As Integer) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, _
                                    ByVal wParam As Integer, ByRef lPARAM As TOOLINFO) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, _
                                    ByVal wParam As Integer, ByRef lPARAM As Integer) As Integer
    Private Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, _
                                    ByVal wParam As Integer, ByVal lPARAM As Integer) As Integer
    Private Declare Function DestroyWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetClientRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hwnd As Integer, _
                                    ByVal hWndInsertAfter As Integer, _
                                    ByVal X As Integer, _
                                    ByVal Y As Integer, _
                                    ByVal cx As Integer, _
                                    ByVal cy As Integer, _
                                    ByVal wFlags As Integer) As Integer
    Private Declare Function GetCursorPos Lib "user32.dll" (ByRef lpPoint As POINTAPI) As Integer
    Private Declare Function OleTranslateColor Lib "OLEPRO32.DLL" (ByVal OLE_COLOR As Integer, ByVal HPALETTE As Integer, ByRef pccolorref As Integer) As Integer

    Private Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure


    ''' <summary>
    ''' Balloon adds the balloon style bit when the control is created; Normal keeps the rectangular
    ''' tooltip.
    ''' </summary>
    Public Enum CyrazoToolTipStyleEnum
        Tip_Normal = 0
        Tip_Balloon = 1
    End Enum
    ''' <summary>
    ''' The values match the icon numbers the set-title message takes: 0 no icon, 1 info, 2 warning,
    ''' 3 error.
    ''' </summary>
    Public Enum CyrazoToolTipTypeEnum
        Tip_None = 0
        Tip_Info = 1
        Tip_Warning = 2
        Tip_Error = 3
    End Enum

    Private Const WM_USER As Integer = 1024
    Private Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOSIZE As Integer = 1
    Private Const TTS_BALLOON As Integer = 64
    Private Const HWND_TOPMOST As Integer = -1
    Private Const TTF_SUBCLASS As Integer = 16
    Private Const TTS_NOPREFIX As Integer = 2
    Private Const TTM_DELTOOLW As Integer = 1075
    Private Const TTM_ADDTOOLW As Integer = 1074
    Private Const TTM_SETTITLEW As Integer = 1057
    Private Const TTM_SETMAXTIPWIDTH As Integer = 1048
    Private Const TTS_ALWAYSTIP As Integer = 1
    Private Const CW_USEDEFAULT As Integer = -2147483648
    Private Const SWP_NOACTIVATE As Integer = 16
    Private Const TOOLTIPS_CLASSA As String = "tooltips_class32"
    Private Const TTM_SETTIPBKCOLOR As Integer = 1043
    Private Const TTM_SETTIPTEXTCOLOR As Integer = 1044

    ''' <summary>
    ''' Cursor position when the last tooltip was dismissed, so a repeat call with the cursor still
    ''' at that spot is ignored.
    ''' </summary>
    Private m_MousePos As POINTAPI
    Private m_ToolTipHwnd As Integer

    ''' <summary>
    ''' Kept at module level so RemoveToolTip can send the same owner and id to delete the tool that
    ''' was added.
    ''' </summary>
    Private m_ToolTipInfo As TOOLINFO


    Public Sub ShowToolTip(ByVal hwnd As Integer, _
                            ByVal mToolTipText As String, _
                            ByVal mToolTipHead As String, _
                            Optional ByVal mToolTipStyle As CyrazoToolTipStyleEnum = CyrazoToolTipStyleEnum.Tip_Balloon, _
                            Optional ByVal mToolTipType As CyrazoToolTipTypeEnum = CyrazoToolTipTypeEnum.Tip_None, _
                            Optional ByVal mBackColor As Integer = -1, _
                            Optional ByVal mTextColor As Integer = -1)

        Dim rc As RECT
        Dim Style As Integer
        Dim pos As POINTAPI
        Dim MaxWidth As Integer

        ' Converts the screen width to twips and back, which gives pixels again, then takes a
        ' quarter. A 1920-pixel screen gives 480, and a 4000-pixel screen gives 1000, which is
        ' capped to 800.
        MaxWidth = CInt(Int(VB6.PixelsToTwipsX(CDbl(Screen.PrimaryScreen.Bounds.Width)) / VB6.TwipsPerPixelX) / 4)
        If MaxWidth > 800 Then MaxWidth = 800

        GetCursorPos(pos)
        ' Nothing is shown again until the cursor has moved away from where the previous tooltip
        ' ended.
        If m_MousePos.X = pos.X And m_MousePos.Y = pos.Y Then Exit Sub

        ' This runs before the empty-text check, so calling with empty text only clears the
        ' current tooltip.
        RemoveToolTip()

        If mToolTipText = vbNullString Then Exit Sub

        ' ALWAYSTIP shows the tip even when the owner is inactive, and NOPREFIX keeps ampersands
        ' as literal characters.
        Style = TTS_ALWAYSTIP Or TTS_NOPREFIX
        If mToolTipStyle = CyrazoToolTipStyleEnum.Tip_Balloon Then Style = Style Or TTS_BALLOON

        ' With the owner as parent and default position and size, the control places itself.
        m_ToolTipHwnd = CreateWindowEx(0, TOOLTIPS_CLASSA, vbNullString, Style, _
                            CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, _
                            hwnd, 0, VB6.GetHInstance().ToInt32(), 0)

        ' Makes the tooltip topmost without moving, sizing or activating it.
        SetWindowPos(m_ToolTipHwnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)

        ' Using the full client rectangle makes the tool cover the entire owner window. SUBCLASS
        ' lets the control watch the owner's mouse messages itself.
        GetClientRect(hwnd, rc)
        With m_ToolTipInfo
            .lSize = Len(m_ToolTipInfo)
            .lFlags = TTF_SUBCLASS
            .lHwnd = hwnd
            .lId = 0
            .hInst = VB6.GetHInstance().ToInt32()
            .lpStr = StrPtr(mToolTipText)
            .lpRect = rc
        End With

        SendMessage(m_ToolTipHwnd, TTM_ADDTOOLW, 0, m_ToolTipInfo)
        SendMessageLong(m_ToolTipHwnd, TTM_SETMAXTIPWIDTH, 0, MaxWidth)

        ' A value of -1 means the caller gave no colour, and the control's default is left in
        ' place.
        If mTextColor <> -1 Then SendMessage(m_ToolTipHwnd, TTM_SETTIPTEXTCOLOR, mTextColor, 0)
        If mBackColor <> -1 Then SendMessage(m_ToolTipHwnd, TTM_SETTIPBKCOLOR, mBackColor, 0)
        ' The title is set only when a heading is given, and the type value selects its icon.
        If mToolTipHead <> vbNullString Then SendMessageLong(m_ToolTipHwnd, TTM_SETTITLEW, CInt(mToolTipType), StrPtr(mToolTipHead))

        ' Blocks the caller until the cursor moves, saving each position so the tooltip is removed
        ' as soon as it changes. DoEvents keeps the application's messages flowing meanwhile.
        Do
            m_MousePos.X = pos.X
            m_MousePos.Y = pos.Y
            GetCursorPos(pos)
            If m_MousePos.X <> pos.X Or m_MousePos.Y <> pos.Y Then RemoveToolTip() : Exit Sub
            Application.DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' A zero handle means no tooltip exists. Resetting it to zero makes a second call do nothing.
    ''' </summary>
    Private Sub RemoveToolTip()
        If m_ToolTipHwnd = 0 Then Exit Sub
        SendMessage(m_ToolTipHwnd, TTM_DELTOOLW, 0, m_ToolTipInfo)
        DestroyWindow(m_ToolTipHwnd)
        m_ToolTipHwnd = 0
    End Sub

    ''' <summary>
    ''' Converts an OLE or system colour to a plain RGB value, returning -1 on failure, the same
    ''' value ShowToolTip treats as no colour.
    ''' </summary>
    Private Function TranslateColor(ByVal lColor As Integer) As Integer
        ' Translates lColor into a real RGB value to be used with Windows API functions.
        If OleTranslateColor(lColor, 0, TranslateColor) <> 0 Then TranslateColor = -1
    End Function


End Module

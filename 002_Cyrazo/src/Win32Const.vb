''' <summary>
''' Win32 constants the engine's bodies use that no part declares, with Windows' own values.
''' </summary>
Module Win32Const
    Public Const NULL_ As Integer = 0
    'GetAsyncKeyState virtual keys
    Public Const VK_LBUTTON As Integer = &H1
    Public Const VK_RBUTTON As Integer = &H2
    Public Const VK_MBUTTON As Integer = &H4
    Public Const VK_SHIFT As Integer = &H10
    Public Const VK_CONTROL As Integer = &H11
    Public Const VK_MENU As Integer = &H12
    'GetDeviceCaps indexes
    Public Const HORZSIZE As Integer = 4
    Public Const VERTSIZE As Integer = 6
    Public Const LOGPIXELSY As Integer = 90
    Public Const PHYSICALWIDTH As Integer = 110
    Public Const PHYSICALHEIGHT As Integer = 111
    Public Const PHYSICALOFFSETX As Integer = 112
    Public Const PHYSICALOFFSETY As Integer = 113
    'DEVMODE fields and DocumentProperties modes
    Public Const DM_ORIENTATION As Integer = &H1
    Public Const DM_PAPERSIZE As Integer = &H2
    Public Const DM_OUT_BUFFER As Integer = 2
    '_lopen and _llseek
    Public Const OF_READ As Integer = 0
    Public Const FILE_BEGIN As Integer = 0
    Public Const FILE_CURRENT As Integer = 1
    Public Const FILE_END As Integer = 2
    Public Const MM_TEXT As Integer = 1
    Public Const COLORONCOLOR As Integer = 3
    Public Const HS_DIAGCROSS As Integer = 5
    Public Const RGN_AND As Integer = 1
    Public Const SM_TABLETPC As Integer = 86
End Module

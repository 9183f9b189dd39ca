' Win32 structures in their Windows layouts, reached as Win.X (a namespace, so that BITMAP does
' not capture the name Bitmap). Handles and pointers are 32-bit Integers as in the declares.
Namespace Win

    ''' <summary>
    ''' Win32 SIZE, two 32-bit extents; as Win.Size it stays apart from System.Drawing.Size.
    ''' </summary>
    Public Structure Size
        Dim cx As Integer
        Dim cy As Integer
    End Structure

    ''' <summary>
    ''' Right and Bottom are edges, so the width is Right - Left.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' GDI maps x' = x*eM11 + y*eM21 + eDx and y' = x*eM12 + y*eM22 + eDy; eM11 = eM22 = 2 with the
    ''' rest 0 doubles every size.
    ''' </summary>
    Public Structure XFORM
        Dim eM11 As Single
        Dim eM12 As Single
        Dim eM21 As Single
        Dim eM22 As Single
        Dim eDx As Single
        Dim eDy As Single
    End Structure

    ''' <summary>
    ''' bmWidthBytes is the byte length of one row, an even number, which can exceed width times
    ''' bytes per pixel.
    ''' </summary>
    Public Structure BITMAP
        Dim bmType As Integer
        Dim bmWidth As Integer
        Dim bmHeight As Integer
        Dim bmWidthBytes As Integer
        Dim bmPlanes As Short
        Dim bmBitsPixel As Short
        Dim bmBits As Integer
    End Structure

    Public Structure BITMAPINFO
        Dim bmiHeader As LibApi.BITMAPINFOHEADER
        ''' <summary>
        ''' Space for a single colour entry; further palette entries follow it in memory.
        ''' </summary>
        Dim bmiColors As modUpgradeFunctions.RGBQUAD
    End Structure

    Public Structure LOGBRUSH
        Dim lbStyle As Integer
        ''' <summary>
        ''' A COLORREF, with red in the low byte.
        ''' </summary>
        Dim lbColor As Integer
        ''' <summary>
        ''' Read as an HS_ hatch style when lbStyle chooses a hatched brush.
        ''' </summary>
        Dim lbHatch As Integer
    End Structure

    Public Structure DEVNAMES
        ''' <summary>
        ''' Each offset counts characters from the start of the block to a zero-terminated string:
        ''' driver, device and output port.
        ''' </summary>
        Dim wDriverOffset As Short
        Dim wDeviceOffset As Short
        Dim wOutputOffset As Short
        Dim wDefault As Short
    End Structure

    ''' <summary>
    ''' Ansi marshalling makes each 32-character name 32 single bytes, as in the Ansi DEVMODE.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Public Structure DEVMODE
        <VBFixedString(32), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=32)> Dim dmDeviceName As String
        Dim dmSpecVersion As Short
        Dim dmDriverVersion As Short
        Dim dmSize As Short
        Dim dmDriverExtra As Short
        ''' <summary>
        ''' Bit flags such as DM_ORIENTATION and DM_PAPERSIZE telling which members hold valid
        ''' values.
        ''' </summary>
        Dim dmFields As Integer
        Dim dmOrientation As Short
        Dim dmPaperSize As Short
        Dim dmPaperLength As Short
        Dim dmPaperWidth As Short
        Dim dmScale As Short
        Dim dmCopies As Short
        Dim dmDefaultSource As Short
        Dim dmPrintQuality As Short
        Dim dmColor As Short
        Dim dmDuplex As Short
        Dim dmYResolution As Short
        Dim dmTTOption As Short
        Dim dmCollate As Short
        <VBFixedString(32), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=32)> Dim dmFormName As String
        Dim dmLogPixels As Short
        Dim dmBitsPerPel As Integer
        Dim dmPelsWidth As Integer
        Dim dmPelsHeight As Integer
        Dim dmDisplayFlags As Integer
        Dim dmDisplayFrequency As Integer
        Dim dmICMMethod As Integer
        Dim dmICMIntent As Integer
        Dim dmMediaType As Integer
        Dim dmDitherType As Integer
        Dim dmReserved1 As Integer
        Dim dmReserved2 As Integer
        Dim dmPanningWidth As Integer
        Dim dmPanningHeight As Integer
    End Structure

    Public Structure TPAGESETUPDLG
        ''' <summary>
        ''' Must be set to the structure's size before the dialog call.
        ''' </summary>
        Dim lStructSize As Integer
        Dim hwndOwner As Integer
        ''' <summary>
        ''' Global memory handles holding a DEVMODE and a DEVNAMES.
        ''' </summary>
        Dim hDevMode As Integer
        Dim hDevNames As Integer
        Dim Flags As Integer
        Dim ptPaperSize As modUpgradeFunctions.POINTAPI
        Dim rtMinMargin As RECT
        Dim rtMargin As RECT
        Dim hInstance As Integer
        Dim lCustData As Integer
        Dim lpfnPageSetupHook As Integer
        Dim lpfnPagePaintHook As Integer
        Dim lpPageSetupTemplateName As Integer
        Dim hPageSetupTemplate As Integer
    End Structure

    ''' <summary>
    ''' Pack 1 lets hInstance follow nCopies with no gap: 24 + 10 + 32 = 66 bytes; natural alignment
    ''' would insert 2 bytes and give 68.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
    Public Structure TPRINTDLG
        Dim lStructSize As Integer
        Dim hwndOwner As Integer
        Dim hDevMode As Integer
        Dim hDevNames As Integer
        Dim hDC As Integer
        Dim Flags As Integer
        Dim nFromPage As Short
        Dim nToPage As Short
        Dim nMinPage As Short
        Dim nMaxPage As Short
        Dim nCopies As Short
        Dim hInstance As Integer
        Dim lCustData As Integer
        Dim lpfnPrintHook As Integer
        Dim lpfnSetupHook As Integer
        Dim lpPrintTemplateName As Integer
        Dim lpSetupTemplateName As Integer
        Dim hPrintTemplate As Integer
        Dim hSetupTemplate As Integer
    End Structure

    Public Structure STARTUPINFO
        ''' <summary>
        ''' Set to the size, 68 bytes: twelve Integers, the two Shorts sharing one 4-byte slot, and
        ''' four more Integers.
        ''' </summary>
        Dim cb As Integer
        Dim lpReserved As Integer
        Dim lpDesktop As Integer
        Dim lpTitle As Integer
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        ''' <summary>
        ''' Used only when dwFlags includes STARTF_USESHOWWINDOW.
        ''' </summary>
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Integer
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    ''' <summary>
    ''' CreateProcess fills this; the two handles stay open until closed with CloseHandle.
    ''' </summary>
    Public Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessId As Integer
        Dim dwThreadId As Integer
    End Structure

End Namespace

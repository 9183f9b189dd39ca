Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
''' <summary>
''' Declare statements with String parameters marshal as ANSI by default, which matches the A entry
''' points named in the aliases.
''' </summary>
Module modGDI
    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    ''' <summary>
    ''' GDI treats rRight and rBottom as exclusive. Field order must stay left, top, right, bottom,
    ''' since the structure is passed ByRef to Win32 calls.
    ''' </summary>
    Public Structure RECT
        Dim rLeft As Integer
        Dim rTop As Integer
        Dim rRight As Integer
        Dim rBottom As Integer
    End Structure

    Public Structure SIZEAPI
        Dim cX As Integer
        Dim cY As Integer
    End Structure
    ' GetWindow
    Public Declare Function GetWindowWord Lib "user32" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Short
    Public Const GWW_HINSTANCE As Short = (-6)

    ''' <summary>
    ''' Returns the object previously selected; select it back before deleting the new object, since
    ''' an object still selected into a DC must not be deleted.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer

    'DeleteObject function deletes a logical pen, brush, font, bitmap, region, or palette, freeing all system resources associated with the object. After the object is deleted, the specified handle is no longer valid.
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' A DC from GetDC goes back through ReleaseDC, never DeleteDC.
    ''' </summary>
    Public Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Declare Function DeleteDC Lib "gdi32" (ByVal hdc As Integer) As Integer

    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer

    ''' <summary>
    ''' A new memory DC holds a 1 by 1 monochrome bitmap until another bitmap is selected into it.
    ''' </summary>
    Public Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As Integer) As Integer

    ''' <summary>
    ''' Pass the window or screen DC here; a bitmap made compatible with a fresh memory DC is
    ''' monochrome.
    ''' </summary>
    Public Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hdc As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    Public Const BITSPIXEL As Short = 12
    ''' <summary>
    ''' Pixels per logical inch: 96 at normal scaling, which makes 1440 / 96 = 15 twips per pixel.
    ''' </summary>
    Public Const LOGPIXELSX As Short = 88
    Public Const LOGPIXELSY As Short = 90

    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer
    'GetSystemMetrics retrieves various system metrics (widths and height of screen elements) and system configuration settings.
    Public Const SM_CXICON As Short = 11
    Public Const SM_CYICON As Short = 12
    Public Const SM_CXFRAME As Short = 32
    Public Const SM_CYCAPTION As Short = 4
    Public Const SM_CYFRAME As Short = 33
    Public Const SM_CYBORDER As Short = 6
    Public Const SM_CXBORDER As Short = 5
    Public Const SM_TABLETPC As Short = 86
    'PaintRgn function fills a region by using the selected brush.
    Public Declare Function PaintRgn Lib "gdi32" (ByVal hdc As Integer, ByVal hRgn As Integer) As Integer
    ''' <summary>
    ''' With FLOODFILLBORDER, crColor is the boundary colour and filling spreads until it is
    ''' reached; with FLOODFILLSURFACE, crColor is the surface colour and every connected pixel of
    ''' it is filled. Both paint with the brush selected into the DC.
    ''' </summary>
    Public Const FLOODFILLBORDER As Short = 0
    Public Const FLOODFILLSURFACE As Short = 1
    Public Declare Function ExtFloodFill Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer, ByVal wFillType As Integer) As Integer
    ' Using ExtFloodFill function to paint area:
    ' hdc is the device context you want to paint in
    ' x, y specifies the point in logical coordinates where fill starts
    ' crColor is the color used to fill the selected area
    ' wFillType is the algorithm to determine how the selected area is filled
    Public Declare Function GetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
    '    CODE:
    '
    '        GetPixel(Hdc, X, Y)
    '
    '    The parameters are:
    '
    '    * Hdc - Device context
    '    * x - Logical x-coordinate of pixel
    '    * y - Logical y-coordinate of pixel
    '
    '    If the function fails, it returns -1 (which is why it cannot get the color of a pixel having the RGB value of -1). If the device does not support getpixel, the return value is CLR_INVALID. If it succeeds, it returns the RGB value of the pixel.
    Public Declare Function CreatePen Lib "gdi32" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer

    ''' <summary>
    ''' Colours are COLORREF values with red in the low byte, so pure red is &amp;HFF; a .NET Color
    ''' needs ColorTranslator.ToWin32 rather than ToArgb.
    ''' </summary>
    Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As Integer
    ''' <summary>
    ''' CreatePen only draws the dashed and dotted styles at width 1; wider pens must use PS_SOLID
    ''' or PS_NULL.
    ''' </summary>
    Public Const PS_DASH As Short = 1 '  DASH_LINE
    Public Const PS_DASHDOT As Short = 3 '  DASHDOT_LINE
    Public Const PS_DASHDOTDOT As Short = 4   ' DASHDOTDOT_LINE
    Public Const PS_DOT As Short = 2 '   DOT_LINE
    Public Const PS_SOLID As Short = 0 '  SOLID_LINE
    Public Const PS_NULL As Short = 5

    'Can be TRANSPARENT(1) or  OPAQUE(2)
    Public Const OPAQUE As Short = 2
    Public Const TRANSPARENT As Short = 1

    ''' <summary>
    ''' Indices for GetSysColor, which returns a COLORREF laid out as &amp;H00BBGGRR.
    ''' </summary>
    Public Const COLOR_ACTIVEBORDER As Short = 10
    Public Const COLOR_ACTIVECAPTION As Short = 2
    ''' <summary>
    ''' Bounds of -100 to 100 for colour adjustment values, not system colour indices.
    ''' </summary>
    Public Const COLOR_ADJ_MAX As Short = 100
    Public Const COLOR_ADJ_MIN As Short = (-100)
    Public Const COLOR_APPWORKSPACE As Short = 12
    Public Const COLOR_BACKGROUND As Short = 1
    Public Const COLOR_BTNFACE As Short = 15
    Public Const COLOR_BTNHIGHLIGHT As Short = 20
    Public Const COLOR_BTNSHADOW As Short = 16
    Public Const COLOR_BTNTEXT As Short = 18
    Public Const COLOR_CAPTIONTEXT As Short = 9
    Public Const COLOR_GRAYTEXT As Short = 17
    Public Const COLOR_HIGHLIGHT As Short = 13
    Public Const COLOR_HIGHLIGHTTEXT As Short = 14
    Public Const COLOR_INACTIVEBORDER As Short = 11
    Public Const COLOR_INACTIVECAPTION As Short = 3
    Public Const COLOR_INACTIVECAPTIONTEXT As Short = 19
    Public Const COLOR_MENU As Short = 4
    Public Const COLOR_MENUTEXT As Short = 7
    Public Const COLOR_SCROLLBAR As Short = 0
    Public Const COLOR_WINDOW As Short = 5
    Public Const COLOR_WINDOWFRAME As Short = 6
    Public Const COLOR_WINDOWTEXT As Short = 8
    ''' <summary>
    ''' A stretch mode for SetStretchBltMode rather than a GetSysColor index; its value 3 coincides
    ''' with COLOR_INACTIVECAPTION.
    ''' </summary>
    Public Const COLORONCOLOR As Short = 3

    Public Declare Function LineTo Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer

    ''' <summary>
    ''' The previous position is written to lpPoint, so a POINTAPI variable must be passed even when
    ''' it is not needed.
    ''' </summary>
    Public Declare Function MoveToEx Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As modGDI.POINTAPI) As Integer

    Public Declare Function SetTextColor Lib "gdi32" (ByVal hdc As Integer, ByVal crColor As Integer) As Integer

    Public Declare Function SetBkColor Lib "gdi32" (ByVal hdc As Integer, ByVal crColor As Integer) As Integer

    '    CODE:
    '
    '        SetBkMode(Hdc, BackMode)
    '
    '    The parameters are:
    '
    '    * Hdc - Device context
    '    * BackMode - One of the following constants:
    '          OPAQUE(2) or TRANSPARENT(1)

    Public Declare Function SetBkMode Lib "gdi32" (ByVal hdc As Integer, ByVal nBkMode As Integer) As Integer

    Public Declare Function GetSysColor Lib "user32" (ByVal nIndex As Integer) As Integer

    '    CODE:
    '
    '        FindExecutable(FileName, Dir, Result)
    '
    '    The Parameters are:
    '
    '    * FileName - Name of file. FindExecutable cannot open the file if it is a document with an unregistered file extension.
    '
    '    * Dir - Pathname of default directory.
    '
    '    * Result - Variable to store the name of the executable file that is associated with FileName.

    Public Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer

    ''' <summary>
    ''' Returns 1 when the file is not an executable and 0 when it has no icons, so only values
    ''' above 1 are handles; each one is freed with DestroyIcon.
    ''' </summary>
    Public Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer

    '    CODE:
    '
    '        ExtractIcon(hInst, "file", iWhich)
    '
    '    The Parameters are:
    '
    '    * hInst - Instance handle
    '
    '    * IpszExeFileName - Specifies the name of a file from which an icon is extracted.
    '                        Supported file types include  .EXE, .DLL, .ICO, .CUR, .ANI
    '
    '    * iWhich - Specifies the index of the icon to extract. For example, if the value is 0, the first icon in the file is extracted; if the value is 1, the second icon in the file is extracted.
    '
    '    ExtractIcon() returns the handle (hIcon) of the icon extracted if successful, 1 if the specified file is not an executable file, or NULL if no icons were extracted.
    Public Declare Function DrawIcon Lib "user32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal hIcon As Integer) As Integer

    Public Declare Function DestroyIcon Lib "user32" (ByVal hIcon As Integer) As Integer
    Public Declare Function DrawIconEx Lib "user32" (ByVal hdc As Integer, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal hIcon As Integer, ByVal cxWidth As Integer, ByVal cyWidth As Integer, ByVal istepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer, ByVal diFlags As Integer) As Boolean

    ''' <summary>
    ''' n1 and n2 are the wanted width and height; with LR_LOADFROMFILE, lpsz is a file path. The
    ''' handle is freed with DeleteObject for a bitmap or DestroyIcon for an icon.
    ''' </summary>
    Public Declare Function LoadImage Lib "user32" Alias "LoadImageA" (ByVal hInst As Integer, ByVal lpsz As String, ByVal un1 As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As Integer) As Integer

    '   CODE:
    '
    '
    '       LoadImage(App.hInstance, "image.ico", IMAGE_ICON, 32, 32, LR_LOADFROMFILE Or LR_LOADMAP3DCOLORS)
    '
    '   The Parameters are:
    '
    '   * App.hInstance - Instance handle, px hint - "image.ico" - Name of image to be loaded

    '   * IMAGE_ICON - (This is a constant with a value of 1) Specifies the type of image (in this case, ICO

    ' PURPOSE: Copies a bitmap from a source device context (Scrud) to a
    '   destination device context (Dstdc)
    Public Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer

    ''' <summary>
    ''' Paints with the brush selected into the DC; BLACKNESS and WHITENESS ignore it.
    ''' </summary>
    Public Declare Function PatBlt Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal dwRop As Integer) As Integer

    'PURPOSE: creates a pattern brush that colors the inside of a shape
    '   based on the specified pattern
    Public Declare Function CreatePatternBrush Lib "gdi32" (ByVal hBitmap As Integer) As Integer

    '     LoadBitmap(hInstance, BitmapName)
    '
    '   Where the parameters are:
    '
    '   * hInstance - Instance handle of the module whose executable file contains the bitmap  to be loaded.
    '
    '   * BitmapName - code of the bitmap
    Public Declare Function LoadBitmapBynum Lib "user32" Alias "LoadBitmapA" (ByVal hInstance As Integer, ByVal lpBitmapName As Integer) As Integer
    'PURPOSE: returns a handle to a bitmap with pixel data specified by the
    '   passed bitmap structure
    Public Declare Function CreateBitmapIndirect Lib "gdi32" (ByRef lpBitmap As modGDI.BITMAP) As Integer
    'PURPOSE: bitmap structure that is used to create an in-memory bitmap
    Public Structure BITMAP
        ''' <summary>
        ''' Field order and sizes follow the Win32 BITMAP layout: four Integers, two Shorts and a
        ''' pointer, 24 bytes.
        ''' </summary>
        Dim bmType As Integer
        Dim bmWidth As Integer
        Dim bmHeight As Integer
        ''' <summary>
        ''' Must be even: a 13-pixel row at 1 bit per pixel needs 2 bytes.
        ''' </summary>
        Dim bmWidthBytes As Integer
        Dim bmPlanes As Short
        Dim bmBitsPixel As Short
        Dim bmBits As Integer
    End Structure

    'PURPOSE: Determines whether pointer is in specified rectangle
    Public Declare Function PtInRect Lib "user32" (ByRef lpRect As modGDI.RECT, ByVal ptX As Integer, ByVal ptY As Integer) As Integer

    'PURPOSE: manipulates text within the bounds of the RECT structure. For
    '   more sophisticated functioning use the DrawTextEx function
    Public Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hdc As Integer, ByVal lpStr As String, ByVal nCount As Integer, ByRef lpRect As modGDI.RECT, ByVal wFormat As Integer) As Integer

    'PURPOSE: Draws formatted text in given rectangle
    Public Declare Function DrawTextEx Lib "user32" Alias "DrawTextExA" (ByVal hdc As Integer, ByVal lpsz As String, ByVal n As Integer, ByRef lpRect As modGDI.RECT, ByVal un As Integer, ByRef lpDrawTextParams As modGDI.DRAWTEXTPARAMS) As Integer
    ''' <summary>
    ''' Same entry point as DrawTextEx, but the last argument is an Integer so 0 can be passed when
    ''' no DRAWTEXTPARAMS is wanted; the ByRef structure form cannot pass null.
    ''' </summary>
    Public Declare Function DrawTextExAsNull Lib "user32" Alias "DrawTextExA" (ByVal hdc As Integer, ByVal lpsz As String, ByVal n As Integer, ByRef lpRect As modGDI.RECT, ByVal un As Integer, ByVal lpDrawTextParams As Integer) As Integer
    Public Declare Function GetTextExtentPoint32 Lib "gdi32" Alias "GetTextExtentPoint32A" (ByVal hdc As Integer, ByVal lpsz As String, ByVal cbString As Integer, ByRef lpSize As modGDI.SIZEAPI) As Integer
    ''' <summary>
    ''' cbSize must hold the structure size before the call; five 4-byte fields make 20 bytes. The
    ''' margins count in average character widths.
    ''' </summary>
    Public Structure DRAWTEXTPARAMS
        'cbSize - Holds the size of the structure (16 bytes)
        'iTabLength - Holds the number of characters in each tab
        'iLeftMargin - Left margin indention
        'iRightMargin - Right margin indention - number of characters that text is indented from right side of rectangle
        'uiLengthDrawn - Holds the total number of characters drawn after call
        Dim cbSize As Integer
        Dim iTabLength As Integer
        Dim iLeftMargin As Integer
        Dim iRightMargin As Integer
        Dim uiLengthDrawn As Integer
    End Structure

    'PURPOSE: Retrieves a handle to one of the stock pens, brushes, fonts,
    '  or palettes.
    Public Declare Function GetStockObject Lib "gdi32" (ByVal nIndex As Integer) As Integer

    'PURPOSE: Fills a rectangle by using the specified brush
    Public Declare Function FillRect Lib "user32" (ByVal hdc As Integer, ByRef lpRect As modGDI.RECT, ByVal hBrush As Integer) As Integer

    'PURPOSE: draws a rectangle. Win32 SDK has a RoundRect function that
    '   enables drawing of rectangles with rounded corners
    Public Declare Function Rectangle Lib "gdi32" (ByVal hdc As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer

    'PURPOSE: draws edges of rectanlge in the style described by the specified
    '  flags. Flags are BF_ constants - see documentation for more info
    Public Declare Function DrawEdge Lib "user32" (ByVal hdc As Integer, ByRef qrc As modGDI.RECT, ByVal edge As Integer, ByVal grfFlags As Integer) As Integer
    ''' <summary>
    ''' Single-bit side flags, combined with Or for the grfFlags argument.
    ''' </summary>
    Public Const BF_LEFT As Short = 1
    Public Const BF_TOP As Short = 2
    Public Const BF_RIGHT As Short = 4
    Public Const BF_BOTTOM As Short = 8
    Public Const BF_RECT As Short = BF_LEFT Or BF_TOP Or BF_RIGHT Or BF_BOTTOM
    Public Const BF_MIDDLE As Short = &H800S             'Fill in the middle

    ''' <summary>
    ''' Or-ed together these give &amp;HA, the sunken edge passed as the edge argument of DrawEdge.
    ''' </summary>
    Public Const BDR_SUNKENINNER As Short = &H8
    Public Const BDR_SUNKENOUTER As Short = &H2

    'PURPOSE: sets the specified window's show state
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    Public Const SW_SHOWNOACTIVATE As Short = 4

    'PURPOSE: Scrolls a rectable of bits horizontally and/or vertically
    Public Declare Function ScrollDC Lib "user32" (ByVal hdc As Integer, ByVal dx As Integer, ByVal dy As Integer, ByRef lprcScroll As modGDI.RECT, ByRef lprcClip As modGDI.RECT, ByVal hrgnUpdate As Integer, ByRef lprcUpdate As modGDI.RECT) As Integer

    'PURPOSE: sets the passed handle to the window specified by phwnd
    Public Declare Function SetWindowRgn Lib "user32" (ByVal hwnd As Integer, ByVal hRgn As Integer, ByVal bRedraw As Integer) As Integer

    ' PURPOSE: selects a region as the current clipping region
    Public Declare Function SelectClipRgn Lib "gdi32" (ByVal hdc As Integer, ByVal hRgn As Integer) As Integer

    ' PURPOSE: creates a rectangular region
    Public Declare Function CreateRectRgn Lib "gdi32" (ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer


    ''' <summary>
    ''' The region covers rLeft to rRight - 1 and rTop to rBottom - 1; free it with DeleteObject
    ''' unless it is handed to SetWindowRgn, which then owns it.
    ''' </summary>
    Public Declare Function CreateRectRgnIndirect Lib "gdi32" (ByRef lpRect As modGDI.RECT) As Integer

    ' PURPOSE: creates a region consisting of a series of complex polygons.
    '   The polygons can overlap.
    Public Declare Function CreatePolyPolygonRgn Lib "gdi32" (ByRef lpPoint As modGDI.POINTAPI, ByRef lpPolyCounts As Integer, ByVal nCount As Integer, ByVal nPolyFillMode As Integer) As Integer

    ' PURPOSE: creates a polygon region
    Public Declare Function CreatePolygonRgn Lib "gdi32" (ByRef lpPoint As modGDI.POINTAPI, ByVal nCount As Integer, ByVal nPolyFillMode As Integer) As Integer

    ' PURPOSE: saves the current state of the specified device context
    Public Declare Function SaveDC Lib "gdi32" (ByVal hdc As Integer) As Integer

    'PURPOSE: restores the device context from the specified context
    Public Declare Function RestoreDC Lib "gdi32" (ByVal hdc As Integer, ByVal hSavedDC As Integer) As Integer

    ''' <summary>
    ''' The third byte of each code is the boolean operation (CC for plain copy) and the low word
    ''' the GDI encoding; pass them unchanged as dwRop.
    ''' </summary>
    Public Const SRCAND As Integer = &H8800C6
    Public Const SRCCOPY As Integer = &HCC0020
    Public Const SRCERASE As Integer = &H440328
    ''' <summary>
    ''' XOR with the destination; blitting the same source twice restores the original pixels.
    ''' </summary>
    Public Const SRCINVERT As Integer = &H660046
    Public Const SRCPAINT As Integer = &HEE0086
    Public Const BLACKNESS As Integer = &H42
    Public Const WHITENESS As Integer = &HFF0062
    'Text Formats for DrawText
    Public Const DT_BOTTOM As Integer = &H8S
    Public Const DT_CENTER As Integer = &H1S
    ''' <summary>
    ''' DT_LEFT and DT_TOP are 0, so they are the default and cannot be tested with And.
    ''' </summary>
    Public Const DT_LEFT As Integer = &H0S
    ''' <summary>
    ''' Draws nothing; DrawText instead extends rRight and rBottom to fit the text, keeping the
    ''' width when DT_WORDBREAK is set.
    ''' </summary>
    Public Const DT_CALCRECT As Integer = &H400S
    Public Const DT_WORDBREAK As Integer = &H10S
    ''' <summary>
    ''' DT_VCENTER and DT_BOTTOM only take effect together with DT_SINGLELINE.
    ''' </summary>
    Public Const DT_VCENTER As Integer = &H4S
    Public Const DT_TOP As Integer = &H0S
    Public Const DT_TABSTOP As Integer = &H80S
    Public Const DT_SINGLELINE As Integer = &H20S
    Public Const DT_RIGHT As Integer = &H2S
    Public Const DT_NOCLIP As Integer = &H100S
    Public Const DT_INTERNAL As Integer = &H1000S
    Public Const DT_EXTERNALLEADING As Integer = &H200S
    Public Const DT_EXPANDTABS As Integer = &H40S
    ''' <summary>
    ''' Same value as DT_VCENTER; in GDI it is a device technology code from GetDeviceCaps, so it
    ''' adds no separate meaning to a DrawText format.
    ''' </summary>
    Public Const DT_CHARSTREAM As Short = 4S         '  character-stream, PLP
    Public Const DT_NOPREFIX As Integer = &H800S
    Public Const DT_EDITCONTROL As Integer = &H2000S
    Public Const DT_PATH_ELLIPSIS As Integer = &H4000S
    ''' <summary>
    ''' Keep this literal without the S suffix: &amp;H8000S would be the Short -32768, which widens
    ''' to &amp;HFFFF8000 and would set many other format bits.
    ''' </summary>
    Public Const DT_END_ELLIPSIS As Integer = &H8000
    ''' <summary>
    ''' Only acts with DT_END_ELLIPSIS or DT_PATH_ELLIPSIS, and writes the shortened text back into
    ''' the string argument.
    ''' </summary>
    Public Const DT_MODIFYSTRING As Integer = &H10000
    Public Const DT_RTLREADING As Integer = &H20000
    Public Const DT_WORD_ELLIPSIS As Integer = &H40000

    ''' <summary>
    ''' Stock objects from GetStockObject are shared and are never passed to DeleteObject.
    ''' </summary>
    Public Const ANSI_FIXED_FONT As Short = 11
    Public Const ANSI_VAR_FONT As Short = 12
    Public Const SYSTEM_FONT As Short = 13
    Public Const DEFAULT_GUI_FONT As Short = 17
    Public Const LR_LOADMAP3DCOLORS As Integer = &H1000S
    Public Const LR_LOADFROMFILE As Integer = &H10S
    Public Const IMAGE_BITMAP As Short = 0
    Public Const IMAGE_ICON As Short = 1
    Public Const LR_LOADTRANSPARENT As Integer = &H20S

    'Default face of a font
    Public Const LF_FACESIZE As Short = 32
    ' A structure that defines the attributes
    '   of a logical font
    Public Structure LOGFONT
        ''' <summary>
        ''' Negative values ask for character height in logical units: 10 pt at 96 dots per inch
        ''' from LOGPIXELSY gives -MulDiv(10, 96, 72) = -13.
        ''' </summary>
        Dim lfHeight As Integer
        Dim lfWidth As Integer
        ''' <summary>
        ''' Tenths of a degree counter-clockwise, so 900 runs the text upward.
        ''' </summary>
        Dim lfEscapement As Integer
        Dim lfOrientation As Integer
        Dim lfWeight As Integer
        Dim lfItalic As Byte
        Dim lfUnderline As Byte
        Dim lfStrikeOut As Byte
        Dim lfCharSet As Byte
        Dim lfOutPrecision As Byte
        Dim lfClipPrecision As Byte
        Dim lfQuality As Byte
        Dim lfPitchAndFamily As Byte
        ''' <summary>
        ''' In a new LOGFONT this array is Nothing; call Initialize before filling the name or
        ''' passing the structure to CreateFontIndirect.
        ''' </summary>
        <VBFixedArray(LF_FACESIZE), MarshalAs(UnmanagedType.ByValArray, SizeConst:=LF_FACESIZE)> Public lfFaceName() As Byte

        ' MANUALLY ADDED - ARRAYS IN STRUCTURES NOT RESIZED AUTOMATICALLY IN VB
        Public Sub Initialize()
            ' ReDim takes the upper index, so this gives LF_FACESIZE + 1 bytes (0 to 32), the same
            ' bounds as the VBFixedArray attribute.
            ReDim lfFaceName(LF_FACESIZE)
        End Sub
    End Structure

    ' Bottom -> The baseline for the characters will be on the
    '             bottom of the rectangle
    ' Center -> Centers the character en the rectangle
    ' Left -> When using multiple lines each line starts at left
    '         of the linem, but text may be uneven on the left
    ' Right -> Same as left, but the text is even on the right
    ' Top -> The baseline starts at the top of the rectangle
    ' VCenter -> Center on the vertical plane
    'Weight and Thickness of font, usually the following three constants are used, but
    'you can use any value between 0 and 1000
    Public Const FW_NORMAL As Short = 400
    Public Const FW_BOLD As Short = 700
    'Font family
    Public Const FF_DONTCARE As Short = 0
    'Default quality
    Public Const DEFAULT_QUALITY As Short = 0
    'Default pitch
    Public Const DEFAULT_PITCH As Short = 0
    'Default character set
    Public Const DEFAULT_CHARSET As Short = 1

    'Creates a logical font that has the specified characteristics.
    ' The font can subsequently be selected as the current font
    'for any device context.
    Public Declare Function CreateFontIndirect Lib "gdi32" Alias "CreateFontIndirectA" (ByRef lpLogFont As modGDI.LOGFONT) As Integer

    ' Multiplies the first number by the second and divides the result by the third
    Public Declare Function MulDiv Lib "kernel32" (ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer

    ' *** APIs and Constants for AutoCAD AutoSnap Pointer Display ***
    ' note: see modAutoSnap for actual user-defined cursor data used.
    ' DrawFocusRect API function draws a rectangle using the specified device context.
    Public Declare Function DrawFocusRect Lib "user32" (ByVal hdc As Integer, ByRef lpRect As modGDI.RECT) As Integer

    ' *** OleTranslateColor from MSDN Visual Basic  ***
    ' ** Article, "How to Apply the Appearance and Other Properties **
    ' ** of the Ambient Object to Your Web-style User Control"       **
    Public Declare Function OleTranslateColor Lib "olepro32.dll" (ByVal OLE_COLOR As Integer, ByVal HPALETTE As Integer, ByRef pccolorref As Integer) As Integer
    ''' <summary>
    ''' The Short -1 widens to Integer -1, bit pattern &amp;HFFFFFFFF, so it compares equal to the
    ''' failure value GetPixel returns as Integer.
    ''' </summary>
    Public Const CLR_INVALID As Short = -1
End Module

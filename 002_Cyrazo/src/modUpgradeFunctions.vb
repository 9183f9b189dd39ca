' Reproduces older drawing, string-encoding, pointer and cursor behaviour on top of .NET, GDI+ and
' GDI. The PictureBox helpers draw into the box's Image bitmap, create a client-sized bitmap when
' none is set, and assign it back so the control shows the result. The pointer helpers hand
' variables to the avaxgrph native library and return 32-bit addresses. The array overloads add
' the element size times an index to the address of element 0, and callers pass those Integer
' addresses to the CopyMemory wrappers. The StrConv family uses the system ANSI code page when
' g_CurrentLCID equals the system LCID, and code page 1252 otherwise.
Option Strict Off
Option Explicit On

Imports LibApi
Imports LibMath
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Resources

Public Module modUpgradeFunctions

    '-- Raster operation and pen mode constants
    Public Const vbSrcCopy = &HCC0020                   '-- DEVICE COPY (Normal Opaque)
    Public Const vbCopyPen = 13
    Public Const vbMaskPen = 9
    Public Const vbMergePen = 15
    Public Const vbNotXorPen = 10
    Public Const vbUser = 0              ' User.
    Public Const vbCFBitmap = 2          ' Bitmap (.Bmp).
    Public Const vbCFMetafile = 3        ' Metafile (.Wmf).
    Public Const vbCustom = 99           ' Custom.

    ''' <summary>
    ''' Used only by PictureBox_DrawArc, which divides by it to turn radian angles into degrees.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979

    Public Const vbSrcAnd = &H8800C6

    '------------------------------------------------
    ' Constants
    '------------------------------------------------
    Public Const BoldChr As Short = 15S
    Public Const ExpChr As Short = 20S

    ''' <summary>
    ''' These three entry points share one signature, and each is wrapped by a public CopyMemory
    ''' sub. ByteLen is declared ByRef, so the native side receives the address of the length, not
    ''' its value.
    ''' </summary>
    Private Declare Sub avCopyMemory Lib "avaxgrph" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)
    Private Declare Sub avCopyMemory2 Lib "avaxgrph" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)
    Private Declare Sub avCopyMemory4 Lib "avaxgrph" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)
    ''' <summary>
    ''' Every overload except the last passes its argument ByRef, so the native routine receives the
    ''' variable's location. The IntPtr overload passes ByVal, so the pointer value itself is handed
    ''' over.
    ''' </summary>
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Byte) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Short) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Integer) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Single) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Double) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As METARECORD) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As IHDR) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As SAFEARRAY1D) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As RGBQUAD) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As RGBTriple) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As SAFEARRAY60D) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Win.DEVMODE) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Win.DEVNAMES) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As METAFILEHEADER) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As METAHEADER) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As WordBytes) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As WordWrapper) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As DWordBytes) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As DWordWrapper) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Win.Size) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Win.TPAGESETUPDLG) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As Win.BITMAP) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByRef pVar As COLORREF) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" (ByVal pVar As IntPtr) As Integer

    Public MBF_Format As Boolean       'Variable que indica si guarda el código en formato MBF o IEEE
    Public Latos As Single

    ''' <summary>
    ''' The numbers match the cases in pGetDrawStyle, where vbInvisible (5) and vbInsideSolid (6)
    ''' both come out as a solid pen.
    ''' </summary>
    Public Enum DrawStyleConstants
        vbDash = 1
        vbDashDot = 3
        vbDashDotDot = 4
        vbDot = 2
        vbInsideSolid = 6
        vbInvisible = 5
        vbSolid = 0
    End Enum

    ''' <summary>
    ''' The two cursor functions map these to and from Cursors. vbArrowHourglass, vbIconPointer and
    ''' vbSizePointer are never produced by GetMousePointerFromCursor.
    ''' </summary>
    Public Enum MousePointerConstants
        vbArrow = 1
        vbArrowHourglass = 13
        vbArrowQuestion = 14
        vbCrosshair = 2
        vbCustom = 99
        vbDefault = 0
        vbHourglass = 11
        vbIbeam = 3
        vbIconPointer = 4
        vbNoDrop = 12
        vbSizeAll = 15
        vbSizeNESW = 6
        vbSizeNS = 7
        vbSizeNWSE = 8
        vbSizePointer = 5
        vbSizeWE = 9
        vbUpArrow = 10
    End Enum

    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Four bytes in blue, green, red, reserved order. The RGBQUAD array overload of VarPtr steps 4
    ''' bytes per element to match this size.
    ''' </summary>
    Public Structure RGBQUAD
        Public rgbBlue As Byte
        Public rgbGreen As Byte
        Public rgbRed As Byte
        Public rgbReserved As Byte
    End Structure

    ''' <summary>
    ''' Red comes first here, the reverse of RGBQUAD's blue-first order.
    ''' </summary>
    Public Structure RGBTriple
        Public Red As Byte
        Public Green As Byte
        Public Blue As Byte
    End Structure

    Public Structure SAFEARRAYBOUND
        Public cElements As Integer
        Public lLbound As Integer
    End Structure

    ''' <summary>
    ''' A Structure's array field starts as Nothing, so Initialize must run before Bounds(0) is
    ''' indexed.
    ''' </summary>
    Public Structure SAFEARRAY1D
        Public cDims As Short
        Public fFeatures As Short
        Public cbElements As Integer
        Public cLocks As Integer
        Public pvData As Integer
        <VBFixedArray(0)> Public Bounds() As SAFEARRAYBOUND
        Public Sub Initialize()
            ReDim Bounds(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Same header as SAFEARRAY1D, but Initialize allocates 60 bounds (indices 0 to 59).
    ''' </summary>
    Public Structure SAFEARRAY60D
        Public cDims As Short
        Public fFeatures As Short
        Public cbElements As Integer
        Public cLocks As Integer
        Public pvData As Integer
        <VBFixedArray(59)> Public Bounds() As SAFEARRAYBOUND
        Public Sub Initialize()
            ReDim Bounds(59)
        End Sub
    End Structure ' SA_BOUND 59

    ''' <summary>
    ''' Three Byte fields with no padding member. The COLORREF array overload of VarPtr steps 3
    ''' bytes per element on that basis.
    ''' </summary>
    Public Structure COLORREF
        Public RED_VALUE As Byte
        Public GREEN_VALUE As Byte
        Public BLUE_VALUE As Byte
    End Structure

    ''' <summary>
    ''' Only these two values are handled by StrConv and StrConv2. Any other value makes them return
    ''' Nothing.
    ''' </summary>
    Public Enum Vb6StrConv
        vbUnicode = 64
        vbFromUnicode = 128
    End Enum

    ''' <summary>
    ''' rdParm stays Nothing until Initialize gives it two elements.
    ''' </summary>
    Public Structure METARECORD
        Public rdSize As Integer
        Public rdFunction As Short
        <VBFixedArray(1)> Public rdParm() As Short
        Public Sub Initialize()
            ReDim rdParm(1)
        End Sub
    End Structure

    Public Structure IHDR
        Public Width As Integer
        Public Height As Integer
        Public BitDepth As Byte
        Public ColorType As Byte
        Public Compression As Byte
        Public Filter As Byte
        Public Interlacing As Byte
    End Structure

    Public Structure METAFILEHEADER
        Public Key As Integer
        Public hMF As Short
        Public bbox As RECTS
        Public inch As Short
        Public Reserved As Integer
        Public checksum As Short
    End Structure

    Public Structure METAHEADER
        Public mtType As Short
        Public mtHeaderSize As Short
        Public mtVersion As Short
        Public mtSize As Integer
        Public mtNoObjects As Short
        Public mtMaxRecord As Integer
        Public mtNoParameters As Short
    End Structure

    ''' <summary>
    ''' WordBytes and WordWrapper, and likewise DWordBytes and DWordWrapper, pair a byte view with a
    ''' value view of the same width. Each has a VarPtr overload, so CopyMemory can move bytes
    ''' between the two forms.
    ''' </summary>
    Public Structure WordBytes
        Public byte1 As Byte
        Public byte2 As Byte
    End Structure

    Public Structure WordWrapper
        Public Value As Short
    End Structure

    Public Structure DWordBytes
        Public byte1 As Byte
        Public byte2 As Byte
        Public byte3 As Byte
        Public byte4 As Byte
    End Structure

    Public Structure DWordWrapper
        Public Value As Integer
    End Structure

    ''' <summary>
    ''' Draws one line with a pen built from the colour, width and dash style. Errors are shown in a
    ''' message box and not rethrown. An Image that is not a Bitmap fails the assignment to bmp and
    ''' ends up in that message box. Only the pen and Graphics are disposed, because the bitmap now
    ''' belongs to the control.
    ''' </summary>
    Public Sub PictureBox_DrawLine(ByVal PictureBox1 As PictureBox, ByVal clr As Color, ByVal drawStyle As Integer, ByVal width As Single, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        Dim g As Graphics = Nothing
        Dim bmp As Bitmap
        Dim pen As Pen = Nothing
        Try
            pen = New Pen(clr, width)
            ' pGetDrawStyle gives Solid for any number it does not list, because DashStyle's
            ' default value is Solid.
            pen.DashStyle = pGetDrawStyle(drawStyle)
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If
            g = Graphics.FromImage(bmp)
            g.DrawLine(pen, X1, Y1, X2, Y2)
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not pen Is Nothing Then pen.Dispose()
            If Not g Is Nothing Then g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Draws part of the circle of radius R centred on (X, Y), with angles given in radians. The
    ''' bounding square has side 2R and its corner at (X - R, Y - R).
    ''' </summary>
    Public Sub PictureBox_DrawArc(ByVal PictureBox1 As PictureBox, ByVal clr As Color, ByVal drawStyle As Integer, ByVal width As Single, ByVal X As Single, ByVal Y As Single, ByVal R As Single, ByVal startAngle As Single, ByVal endAngle As Single)
        Dim g As Graphics = Nothing
        Dim bmp As Bitmap
        Dim pen As Pen = Nothing
        Dim tAngle As Single
        Try
            pen = New Pen(clr, width)
            pen.DashStyle = pGetDrawStyle(drawStyle)
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If
            g = Graphics.FromImage(bmp)
            ' Degrees = radians * 180 / Pi, so a startAngle of Pi becomes 180.
            tAngle = startAngle * 180 / Pi
            startAngle = tAngle
            tAngle = endAngle * 180 / Pi
            endAngle = tAngle
            'En GDI+, los ángulos se miden en grados, sentido de las agujas del reloj y en el primer cuadrante
            'En VB6 es relativo al eje de abcisas xx, en sentido contrario el de las agujas del reloj.
            '(px - R, py - R) Ubicación de la esquina superior
            g.DrawArc(pen, X - R, Y - R, 2 * R, 2 * R, -startAngle, startAngle - endAngle)
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not pen Is Nothing Then pen.Dispose()
            If Not g Is Nothing Then g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Needs no Graphics object. SetPixel throws for coordinates outside the bitmap, and that lands
    ''' in the message box.
    ''' </summary>
    Public Sub PictureBox_PSet(ByVal PictureBox1 As PictureBox, ByVal clr As Color, ByVal X As Integer, ByVal Y As Integer)
        Try
            Dim bmp As Bitmap
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If
            bmp.SetPixel(X, Y, clr)
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' new Font(name, size) measures the size in points. (X, Y) is the top-left corner of the
    ''' text's layout box, not its baseline.
    ''' </summary>
    Public Sub PictureBox_Print(ByVal PictureBox1 As PictureBox, ByVal text As String, ByVal fontName As String, ByVal fontSize As Single, ByVal clr As Color, ByVal X As Single, ByVal Y As Single)
        Dim g As Graphics = Nothing
        Dim bmp As Bitmap
        Dim Font1 As Font = Nothing
        Dim Br As SolidBrush = Nothing
        Try
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If
            g = Graphics.FromImage(bmp)
            Font1 = New Font(fontName, fontSize)
            Br = New SolidBrush(clr)
            g.DrawString(text, Font1, Br, X, Y)
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not Font1 Is Nothing Then Font1.Dispose()
            If Not Br Is Nothing Then Br.Dispose()
            If Not g Is Nothing Then g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Measures with the same font construction as PictureBox_Print, so the widths agree with what
    ''' Print draws. After any failure the function returns 0, the default value of its result.
    ''' </summary>
    Public Function PictureBox_TextWidth(ByVal PictureBox1 As PictureBox, ByVal text As String, ByVal fontName As String, ByVal fontSize As Single) As Single
        Dim g As Graphics = Nothing
        Dim bmp As Bitmap = Nothing
        Dim Font1 As Font = Nothing
        Try
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If
            g = Graphics.FromImage(bmp)
            Font1 = New Font(fontName, fontSize)
            PictureBox_TextWidth = g.MeasureString(text, Font1).Width
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not Font1 Is Nothing Then Font1.Dispose()
            ' A temporary bitmap is disposed only when it was never handed to the control, so the
            ' box's own image survives the measurement.
            If Not bmp Is Nothing AndAlso Not bmp Is PictureBox1.Image Then bmp.Dispose()
            If Not g Is Nothing Then g.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the image with a bitmap sized to the whole control (Width and Height, not the
    ''' client area used elsewhere). It fills the bitmap with backColor and edges it in the same
    ''' colour. The pen is Width/100 thick, so a 200-pixel-wide box gives a 2-pixel pen. The caller
    ''' owns the returned Graphics and must dispose it.
    ''' </summary>
    Public Function GetGraphicsFromPictureBox(ByRef PictureBox1 As PictureBox, ByVal backColor As Color) As Graphics

        PictureBox1.Image = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim g As Graphics = Graphics.FromImage(PictureBox1.Image)

        Dim br As New SolidBrush(backColor)
        g.FillRectangle(br, New RectangleF(0, 0, PictureBox1.Width, PictureBox1.Height))
        Dim p As Pen = New Pen(backColor, PictureBox1.Width / 100)
        p.Alignment = PenAlignment.Outset
        g.DrawRectangle(p, New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height))

        br.Dispose()
        p.Dispose()
        Return g

    End Function

    ''' <summary>
    ''' Chooses the loader by extension, compared in upper case so ".ico" also matches. Other
    ''' formats are read fully into memory, so the file is not held open. Image.FromStream needs its
    ''' stream for the image's lifetime, so the decoded image is copied into a fresh Bitmap and then
    ''' disposed, leaving img independent of the MemoryStream.
    ''' </summary>
    Public Sub LoadImageFromFile(ByVal imageFile As String, ByRef img As Image)
        Dim iconImage As Icon
        Dim data As Byte()
        If Path.GetExtension(imageFile).ToUpper = ".ICO" Then
            iconImage = New Icon(imageFile)
            img = iconImage.ToBitmap
            iconImage.Dispose()
        Else
            data = pGetData(imageFile)
            Dim decoded As Image = Image.FromStream(New MemoryStream(data), True, True)
            'Esto es para hacer el código más lento, pero mejor:
            img = New Bitmap(decoded)
            decoded.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file in one call. The length is converted to Int32, so a file over
    ''' Int32.MaxValue bytes throws an OverflowException before any read.
    ''' </summary>
    Private Function pGetData(ByVal filePath As String) As Byte()
        Dim fin As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Dim rd As BinaryReader = New BinaryReader(fin)
        Dim data As Byte() = rd.ReadBytes(CType(fin.Length, Int32))
        rd.Close()
        fin.Close()
        Return data
    End Function

    'Inicializa el objeto image del picturebox
    Public Sub InitPictureboxImage(ByVal PictureBox1 As PictureBox)
        ' Any previous image is replaced but not disposed here.
        Dim bmp As Bitmap = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = bmp
    End Sub

    'Copy from one (color) device context to another
    Public Sub DrawStretchBlt(ByVal g As Graphics, ByVal bmp As Bitmap, _
                                   ByVal srcRec As Rectangle, ByVal destRec As Rectangle)
        ' Converts the bitmap to a GDI HBITMAP, optionally stretches it in an intermediate memory
        ' DC the size of destRec, then copies that to destRec on g's device. Example: a 100x50
        ' bitmap with srcRec (0,0,100,50) and destRec 200x100 at (10,10) is stretched to 200x100,
        ' then blitted to (10,10). While the HDC is held, g cannot be used for GDI+ drawing.
        Dim destHdc As IntPtr
        Dim bmpHdc As IntPtr
        Dim bmpRGBHdc As IntPtr
        Dim oldhbmBmp As IntPtr
        Dim oldhbmBmpRGB As IntPtr
        Dim hBmpRGB As IntPtr
        Dim hBmp As IntPtr
        '
        '-- Define destination Hdc
        destHdc = g.GetHdc()
        '
        hBmp = bmp.GetHbitmap()
        '
        '-- Step 3: Create source and destiny compatible Hdc's
        bmpHdc = CreateCompatibleDC(destHdc)           '-- Create a compatible DeviceContext
        bmpRGBHdc = CreateCompatibleDC(destHdc)        '-- Create a compatible DeviceContext
        '
        '-- Step 4: Create compatible bitmaps in the device context
        hBmpRGB = CreateCompatibleBitmap(destHdc, destRec.Size.Width, _
                                         destRec.Size.Height)   '-- Se asigna espacio para el bitmap en el contexto
        '
        '-- Step 5: Select the bitmap into the appropriate device context
        '
        oldhbmBmp = SelectObject(bmpHdc, hBmp)            '-- Seleccionar en el contexto compatible
        oldhbmBmpRGB = SelectObject(bmpRGBHdc, hBmpRGB)  '-- Seleccionar en el contexto compatible
        '
        If bmp.Size.Equals(destRec.Size) Then
            BitBlt(bmpRGBHdc, 0, 0, destRec.Width, destRec.Height, _
                   bmpHdc, 0, 0, vbSrcCopy)
        Else
            '-- Step 6: Stretch the source image to the destination size
            StretchBlt(bmpRGBHdc, 0, 0, destRec.Width, destRec.Height, _
                       bmpHdc, srcRec.Left, srcRec.Top, srcRec.Width, _
                       srcRec.Height, vbSrcCopy)
        End If
        '-- Step 8: Copy bitmap from intermediate context into destiny context
        BitBlt(destHdc, destRec.X, destRec.Y, destRec.Width, destRec.Height, _
               bmpRGBHdc, 0, 0, vbSrcCopy)
        '
        '-- Step 9: Unload all elements
        SelectObject(bmpHdc, oldhbmBmp)
        DeleteObject(hBmp)
        SelectObject(bmpRGBHdc, oldhbmBmpRGB)
        DeleteObject(hBmpRGB)
        DeleteDC(bmpHdc)
        DeleteDC(bmpRGBHdc)
        ' Releasing the HDC last gives g back for GDI+ drawing.
        g.ReleaseHdc(destHdc)

    End Sub

    ''' <summary>
    ''' The system ANSI code page, that of the system locale, as Windows' Encoding.Default is.
    ''' Mono's Encoding.Default is UTF-8, through which no byte above 127 round-trips alone.
    ''' </summary>
    Private Function AnsiEncoding() As Text.Encoding
        Return Text.Encoding.GetEncoding(Globalization.CultureInfo.GetCultureInfo(GetSystemDefaultLCID()).TextInfo.ANSICodePage)
    End Function

    ''' <summary>
    ''' When the LCIDs match, Conversion is ignored and the bytes are decoded as system ANSI.
    ''' Otherwise both listed cases decode through code page 1252, and any other value returns
    ''' Nothing. Example: [72,105] gives "Hi" in both branches.
    ''' </summary>
    Public Function StrConv(ByRef Str As Byte(), ByRef Conversion As Vb6StrConv) As String
        If g_CurrentLCID = GetSystemDefaultLCID() Then
            Return AnsiEncoding().GetString(Str)
        Else
            Select Case Conversion
                'Only one option is possible here
                Case Vb6StrConv.vbUnicode
                    Return Text.Encoding.GetEncoding(1252).GetString(Str)
                Case Vb6StrConv.vbFromUnicode
                    Return Text.Encoding.GetEncoding(1252).GetString(Str)
            End Select
        End If
    End Function

    ''' <summary>
    ''' This is the inverse of the overload above, with the same branch rules. "Hi" gives [72,105],
    ''' and an unlisted Conversion in the second branch returns Nothing.
    ''' </summary>
    Public Function StrConv(ByRef Str As String, ByRef Conversion As Vb6StrConv) As Byte()
        If g_CurrentLCID = GetSystemDefaultLCID() Then
            Return AnsiEncoding().GetBytes(Str)
        Else
            Select Case Conversion
                'Only one option is possible here
                Case Vb6StrConv.vbUnicode
                    Return Text.Encoding.GetEncoding(1252).GetBytes(Str)
                Case Vb6StrConv.vbFromUnicode
                    Return Text.Encoding.GetEncoding(1252).GetBytes(Str)
            End Select
        End If
    End Function

    ''' <summary>
    ''' The same-LCID branch converts between ANSI bytes and UTF-16 bytes. For example, vbUnicode
    ''' turns [65,66] into [65,0,66,0]. The other branch does the same through code page 1252. Any
    ''' other Conversion value returns Nothing.
    ''' </summary>
    Public Function StrConv2(ByRef bytes() As Byte, ByRef Conversion As Vb6StrConv) As Byte()
        If g_CurrentLCID = GetSystemDefaultLCID() Then
            Dim str As String
            Select Case Conversion
                Case Vb6StrConv.vbUnicode
                    str = AnsiEncoding().GetString(bytes)
                    Return Text.Encoding.Unicode.GetBytes(str)
                Case Vb6StrConv.vbFromUnicode
                    ' The input is read as UTF-16 little-endian pairs, so [65,0,66,0] comes back
                    ' as [65,66].
                    str = Text.Encoding.Unicode.GetString(bytes)
                    Return AnsiEncoding().GetBytes(str)
            End Select
        Else
            Select Case Conversion
                'Only one option is possible here
                Case Vb6StrConv.vbUnicode
                    Dim str As String
                    str = Text.Encoding.GetEncoding(1252).GetString(bytes)
                    Return Text.Encoding.Unicode.GetBytes(str)
                Case Vb6StrConv.vbFromUnicode
                    Dim str As String
                    str = Text.Encoding.Unicode.GetString(bytes)
                    Return Text.Encoding.GetEncoding(1252).GetBytes(str)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Converts the Integer addresses to IntPtr and forwards the call. CopyMemory2 and CopyMemory4
    ''' differ only in the native entry point they call.
    ''' </summary>
    Public Sub CopyMemory(ByVal pDst As Integer, ByVal pSrc As Integer, ByRef ByteLen As Integer)
        avCopyMemory(CType(pDst, IntPtr), CType(pSrc, IntPtr), ByteLen)
    End Sub

    Public Sub CopyMemory2(ByVal pDst As Integer, ByVal pSrc As Integer, ByRef ByteLen As Integer)
        avCopyMemory2(CType(pDst, IntPtr), CType(pSrc, IntPtr), ByteLen)
    End Sub

    Public Sub CopyMemory4(ByVal pDst As Integer, ByVal pSrc As Integer, ByRef ByteLen As Integer)
        avCopyMemory4(CType(pDst, IntPtr), CType(pSrc, IntPtr), ByteLen)
    End Sub

    ''' <summary>
    ''' Array overloads add pos times the element size to the address of element 0. Example: for a
    ''' COLORREF array, pos 2 gives base + 6. Element 0 is always indexed, so an empty array throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function VarPtr(ByRef pVar() As COLORREF, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 3 * pos
    End Function

    ''' <summary>
    ''' Scalar overloads return the variable's own address from avVarPtr.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As Byte) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar() As Byte, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + pos
    End Function

    Public Function VarPtr(ByRef pVar As Short) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    ''' <summary>
    ''' Two bytes per Short, so pos 3 gives base + 6.
    ''' </summary>
    Public Function VarPtr(ByRef pVar() As Short, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 2 * pos
    End Function

    Public Function VarPtr(ByRef pVar As Integer) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar() As Integer, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 4 * pos
    End Function

    Public Function VarPtr(ByRef pVar As Single) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar() As Single, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 4 * pos
    End Function

    Public Function VarPtr(ByRef pVar As Double) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    ''' <summary>
    ''' Eight bytes per Double, so pos 2 gives base + 16.
    ''' </summary>
    Public Function VarPtr(ByRef pVar() As Double, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 8 * pos
    End Function

    Public Function VarPtr(ByRef pVar() As RGBQUAD, ByVal pos As Integer) As Integer
        VarPtr = avVarPtr(pVar(0)) + 4 * pos
    End Function

    ''' <summary>
    ''' The structure overloads forward to the avVarPtr declaration of the same type, so each one
    ''' exists only where a matching Declare does.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As METARECORD) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As IHDR) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As SAFEARRAY1D) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As RGBQUAD) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As RGBTriple) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As SAFEARRAY60D) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As Win.DEVMODE) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As Win.DEVNAMES) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As METAFILEHEADER) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As METAHEADER) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As WordBytes) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As WordWrapper) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As DWordBytes) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As DWordWrapper) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As Win.Size) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As Win.TPAGESETUPDLG) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As Win.BITMAP) As Integer
        VarPtr = avVarPtr(pVar)
    End Function

    ''' <summary>
    ''' The handle is freed before returning, so the string is no longer pinned once this returns
    ''' and the address is only a snapshot, given as avaxgrph's 32-bit token for it.
    ''' </summary>
    Public Function StrPtr(ByRef s As String) As Integer
        Dim p As System.Runtime.InteropServices.GCHandle
        Dim i As IntPtr

        'Pin the object so GC Compact phase doesn't move it.
        p = System.Runtime.InteropServices.GCHandle.Alloc(s, System.Runtime.InteropServices.GCHandleType.Pinned)

        'Now get the address of s in memory
        i = p.AddrOfPinnedObject()

        p.Free()

        Return avVarPtr(i)
    End Function

    ''' <summary>
    ''' Searches only the top directory. Each file's failure is swallowed on its own, so one file
    ''' that cannot be deleted does not stop the rest. If sPath itself is missing,
    ''' Directory.GetFiles throws outside the Try.
    ''' </summary>
    Public Sub DeleteFiles(ByVal sPath As String, ByVal sPattern As String)
        Dim sFile As String
        For Each sFile In Directory.GetFiles(sPath, sPattern, SearchOption.TopDirectoryOnly)
            Try
                DeleteFile(sFile)
            Catch
                'Just ignore
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds a new ResourceManager on each call and looks up the key resType &amp; "_" &amp; ID.
    ''' For example, ID "101" with type "CUSTOM" reads "CUSTOM_101". GetObject returns Nothing for
    ''' an unknown key.
    ''' </summary>
    Public Function LoadResData(ByVal ID As String, ByVal resType As String) As Object
        Dim res As ResourceManager = New ResourceManager("Cyrazo.Resources", System.Reflection.Assembly.GetExecutingAssembly())
        Return res.GetObject(resType & "_" & ID)
    End Function

    ''' <summary>
    ''' Matches the standard Cursors instances. A cursor built from a file or handle matches none of
    ''' them and comes back as vbCustom. Because WaitCursor maps only to vbHourglass,
    ''' vbArrowHourglass turns into vbHourglass on a round trip.
    ''' </summary>
    Public Function GetMousePointerFromCursor(ByVal cur As Cursor) As MousePointerConstants
        Select Case cur
            Case Cursors.Arrow
                Return MousePointerConstants.vbArrow
            Case Cursors.WaitCursor
                Return MousePointerConstants.vbHourglass
            Case Cursors.Help
                Return MousePointerConstants.vbArrowQuestion
            Case Cursors.Cross
                Return MousePointerConstants.vbCrosshair
            Case Cursors.Default
                Return MousePointerConstants.vbDefault
            Case Cursors.IBeam
                Return MousePointerConstants.vbIbeam
            Case Cursors.NoMove2D
                Return MousePointerConstants.vbNoDrop
            Case Cursors.SizeAll
                Return MousePointerConstants.vbSizeAll
            Case Cursors.SizeNESW
                Return MousePointerConstants.vbSizeNESW
            Case Cursors.SizeNS
                Return MousePointerConstants.vbSizeNS
            Case Cursors.SizeNWSE
                Return MousePointerConstants.vbSizeNWSE
            Case Cursors.SizeWE
                Return MousePointerConstants.vbSizeWE
            Case Cursors.UpArrow
                Return MousePointerConstants.vbUpArrow
            Case Else
                Return MousePointerConstants.vbCustom
        End Select
    End Function

    ''' <summary>
    ''' vbIconPointer, vbSizePointer, vbCustom and any unlisted number reach no Return, so the
    ''' function yields Nothing.
    ''' </summary>
    Public Function GetCursorFromMousePointer(ByVal MousePointer As Integer) As Cursor
        Select Case MousePointer
            Case MousePointerConstants.vbArrow
                Return Cursors.Arrow
            Case MousePointerConstants.vbHourglass, MousePointerConstants.vbArrowHourglass
                Return Cursors.WaitCursor
            Case MousePointerConstants.vbArrowQuestion
                Return Cursors.Help
            Case MousePointerConstants.vbCrosshair
                Return Cursors.Cross
            Case MousePointerConstants.vbDefault
                Return Cursors.Default
            Case MousePointerConstants.vbIbeam
                Return Cursors.IBeam
            Case MousePointerConstants.vbNoDrop
                Return Cursors.NoMove2D
            Case MousePointerConstants.vbSizeAll
                Return Cursors.SizeAll
            Case MousePointerConstants.vbSizeNESW
                Return Cursors.SizeNESW
            Case MousePointerConstants.vbSizeNS
                Return Cursors.SizeNS
            Case MousePointerConstants.vbSizeNWSE
                Return Cursors.SizeNWSE
            Case MousePointerConstants.vbSizeWE
                Return Cursors.SizeWE
            Case MousePointerConstants.vbUpArrow
                Return Cursors.UpArrow
            Case MousePointerConstants.vbIconPointer, MousePointerConstants.vbSizePointer, MousePointerConstants.vbCustom
        End Select
    End Function

    ''' <summary>
    ''' Strings give UTF-16 byte counts, so "abc" gives 6. Arrays give their element count, not
    ''' bytes, so a 4-element Integer array gives 4. Nothing fails both type tests and goes to Len,
    ''' which returns 0.
    ''' </summary>
    Public Function LenB(ByVal obj As Object) As Integer
        If TypeOf obj Is String Then
            Return Text.Encoding.Unicode.GetByteCount(obj)
        ElseIf TypeOf obj Is Array Then
            Return CType(obj, Array).Length
        Else
            Return Len(obj)
        End If
    End Function

    ''' <summary>
    ''' CInt rounds Start to even, so 2.5 becomes 2 and 3.5 becomes 4. The wrappers without a
    ''' Compare argument use binary (case-sensitive) comparison. Results are 1-based, and 0 means
    ''' not found.
    ''' </summary>
    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String) As Integer
        Return Strings.InStr(CInt(Start), String1, String2, CompareMethod.Binary)
    End Function

    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String, ByVal Compare As CompareMethod) As Integer
        Return Strings.InStr(CInt(Start), String1, String2, Compare)
    End Function

    Public Function InStr(ByVal String1 As String, ByVal String2 As String) As Integer
        Return Strings.InStr(String1, String2, CompareMethod.Binary)
    End Function

    Public Function InStr(ByVal String1 As String, ByVal String2 As String, ByVal Compare As CompareMethod) As Integer
        Return Strings.InStr(String1, String2, Compare)
    End Function

    ''' <summary>
    ''' Linear search with an exact, case-sensitive string match such as "image/jpeg". Returns
    ''' Nothing when no installed encoder has that MIME type.
    ''' </summary>
    Public Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders() As ImageCodecInfo

        encoders = ImageCodecInfo.GetImageEncoders()

        For j = 0 To UBound(encoders)
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next
        Return Nothing
    End Function

    'Variables numéricas en xml, con punto decimal
    Public Function ValFromXML(ByVal sValue As String) As Double
        ' Val stops at the first character it cannot parse and ignores culture. So "1,5" becomes
        ' 1.5, while "1.234,5" becomes "1.234.5" and then 1.234.
        Return Val(Replace(sValue, ",", "."))
    End Function

    Public Function ValToXML(ByVal dValue As Single) As String
        ' Single.ToString follows the current culture, so a comma-decimal culture's "1,5" is
        ' written as "1.5".
        Return Replace(dValue.ToString, ",", ".")
    End Function

    'Para crear fuentes con el tamaño en puntos y un charset de caracteres
    Public Function GetFont(ByVal name As String, ByVal nSize As Single, ByVal bold As Boolean, ByVal italic As Boolean, ByVal underline As Boolean, ByVal strikeout As Boolean, ByVal charset As Byte) As Font
        ' Style flags are ORed onto Regular, so bold plus italic gives Bold Or Italic. The size is
        ' in points, and charset is passed to the Font as its GDI character set.
        Dim fs As FontStyle = Nothing
        fs = FontStyle.Regular
        If bold Then fs = fs Or FontStyle.Bold
        If italic Then fs = fs Or FontStyle.Italic
        If underline Then fs = fs Or FontStyle.Underline
        If strikeout Then fs = fs Or FontStyle.Strikeout
        Return New Font(name, nSize, fs, GraphicsUnit.Point, charset)
    End Function

    ''' <summary>
    ''' 0 and 6 map to Solid, and so does 5. With no Case Else, any other value returns DashStyle's
    ''' default, which is Solid.
    ''' </summary>
    Private Function pGetDrawStyle(ByVal drawStyle As Integer) As DashStyle
        Select Case drawStyle
            Case 1
                Return DashStyle.Dash
            Case 3
                Return DashStyle.DashDot
            Case 4
                Return DashStyle.DashDotDot
            Case 2
                Return DashStyle.Dot
            Case 0, 6
                Return DashStyle.Solid
            Case 5
                Return DashStyle.Solid
        End Select
    End Function

    ''' <summary>
    ''' Clamps byteLen to what remains after pos. Example: Len of "hello" is 5, so pos 2 with
    ''' byteLen 10 returns 3. A pos beyond the length gives a negative result.
    ''' </summary>
    Private Function pGetLength(ByVal obj As Object, ByVal pos As Integer, ByVal byteLen As Integer) As Integer
        If Len(obj) - pos < byteLen Then
            Return Len(obj) - pos
        Else
            Return byteLen
        End If
    End Function

End Module

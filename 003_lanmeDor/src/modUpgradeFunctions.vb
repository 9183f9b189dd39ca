' Supplies drawing, memory-address, text-encoding and cursor helpers that keep the calling shapes
' of VB6 functions such as StrConv, VarPtr and InStr. The PictureBox_ routines all work on the
' control's Image bitmap: they create one sized to the client area when none exists, draw into it
' with GDI+ and assign it back so the control shows the result. The VarPtr and CopyMemory wrappers
' exchange 32-bit addresses with a native library, so a caller takes an address with VarPtr and
' passes it to CopyMemory. The structures and enums below give those routines, and the cursor and
' dash-style mappers, their fixed layouts and numeric constant values.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices

Module modUpgradeFunctions
    ''' <summary>
    ''' Raster operation code passed to BitBlt and StretchBlt in DrawStretchBlt so that source
    ''' pixels are copied straight to the destination.
    ''' </summary>
    Public Const vbSrcCopy = &HCC0020
    Public Const vbCopyPen = 13    'Copies the pen color.
    Public Const vbMaskPen = 9     'Combination of the colors common to both the pen and the display.
    Public Const vbMergePen = 15   'Combination of the pen color and the display color.
    Public Const vbNotXorPen = 10  'Combination of the colors in the pen and in the display, but not in both.
    Public Const vbUser = 0
    Public Const vbCFBitmap = 2
    Public Const vbCFMetafile = 3
    Public Const vbCustom = 99     'Displays the icon set in the [MouseIcon Property](https://docs.microsoft.com/en-us/previous-versions/visualstudio/visual-basic-6/aa240056(v=vs.60)).

    Public Const vbSrcAnd = 8913094
    ''' <summary>
    ''' Used by PictureBox_DrawArc to convert its radian angles to the degrees GDI+ expects.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979
    Public Const BoldChr As Short = &HF
    Public Const ExpChr As Short = 20 'Exponent character Ascii 20

    Public MBF_Format As Boolean
    Public Latos As Single

#Region "REEMPLAZO DE API"

    ''' <summary>
    ''' ByteLen is declared ByRef, so the native routine receives the address of the length variable
    ''' rather than its value; the public CopyMemory wrappers keep the same ByRef parameter.
    ''' </summary>
    Private Declare Sub avCopyMemory Lib "avaxgrph" Alias _
        "avCopyMemory" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)

    Private Declare Sub avCopyMemory2 Lib "avaxgrph" Alias _
        "avCopyMemory2" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)

    Private Declare Sub avCopyMemory4 Lib "avaxgrph" Alias _
        "avCopyMemory4" (ByVal pDst As IntPtr, ByVal pSrc As IntPtr, ByRef ByteLen As Integer)

    ''' <summary>
    ''' Each avVarPtr overload passes its argument ByRef, so the native side receives the address of
    ''' the caller's own variable or array element and returns it as a 32-bit Integer; overloading
    ''' by type lets one native entry point serve every type listed here.
    ''' </summary>
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Byte) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Short) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Integer) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Single) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Double) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As METARECORD) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As IHDR) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As SAFEARRAY1D) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As RGBQUAD) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As RGBTriple) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As SAFEARRAY60D) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Win.DEVMODE) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Win.DEVNAMES) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As METAFILEHEADER) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As METAHEADER) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As WordBytes) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As WordWrapper) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As DWordBytes) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As DWordWrapper) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Win.Size) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Win.TPAGESETUPDLG) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As Win.BITMAP) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias _
        "avVarPtr" (ByRef pVar As COLORREF) As Integer
    ''' <summary>
    ''' This overload takes an IntPtr by value and has no Alias, so it binds to the same avVarPtr
    ''' entry point by name; StrPtr uses it to turn an address it already holds into the 32-bit
    ''' form.
    ''' </summary>
    Private Declare Function avVarPtr Lib "avaxgrph" (ByVal pVar As IntPtr) As Integer

#End Region
#Region "OBSOLETE APIs & structs"
    ''' <summary>
    ''' Draws one line onto the PictureBox's persistent bitmap. drawStyle is mapped to a GDI+ dash
    ''' pattern by pGetDrawStyle. Errors are shown in a critical message box and not rethrown, so
    ''' callers see no exception.
    ''' </summary>
    Public Sub PictureBox_DrawLine(ByVal PictureBox1 As System.Windows.Forms.PictureBox, ByVal clr As Color, ByVal drawStyle As Integer, ByVal width As Single, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        Dim gr As System.Drawing.Graphics
        Dim bmp As System.Drawing.Bitmap
        Dim pn As Pen

        Try
            pn = New Pen(clr, width)
            pn.DashStyle = pGetDrawStyle(drawStyle)
            ' When the control has no image yet, a bitmap the size of the client area is created;
            ' otherwise drawing accumulates on the existing image, which lets repeated calls build
            ' up a picture.
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)
            Else
                bmp = PictureBox1.Image
            End If

            ' Get a Graphics object for bmp.
            gr = Graphics.FromImage(bmp)

            ' Draw on bmp.
            gr.DrawLine(pn, X1, Y1, X2, Y2)

            ' Display the result.
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' pn and gr stay Nothing if an earlier step threw, which is why each is tested before
            ' Dispose; bmp is not disposed because it becomes the control's image.
            If Not pn Is Nothing Then pn.Dispose()
            If Not gr Is Nothing Then gr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Draws a circular arc of radius R centred on (X, Y). The angles arrive in radians, counted
    ''' counterclockwise, and are converted for GDI+, which measures degrees clockwise because its y
    ''' axis points down.
    ''' </summary>
    Public Sub PictureBox_DrawArc(ByVal PictureBox1 As System.Windows.Forms.PictureBox, _
                                 ByVal clr As Color, _
                                 ByVal drawStyle As Integer, _
                                 ByVal width As Single, _
                                 ByVal X As Single, _
                                 ByVal Y As Single, _
                                 ByVal R As Single, _
                                 ByVal startAngle As Single, _
                                 ByVal endAngle As Single)
        Dim gr As System.Drawing.Graphics
        Dim bmp As System.Drawing.Bitmap
        Dim pn As Pen
        Try
            pn = New Pen(clr, width)
            pn.DashStyle = pGetDrawStyle(drawStyle)
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)

            Else
                bmp = PictureBox1.Image
            End If

            ' Get a Graphics object for bmp.
            gr = Graphics.FromImage(bmp)

            ' Example: startAngle π/2 and endAngle π become 90 and 180, so DrawArc gets start −90
            ' and sweep 90 − 180 = −90. That is a counterclockwise arc from straight up to the
            ' left, inside the 2R square whose corner is (X − R, Y − R).
            startAngle = CSng(startAngle * 180 / Pi)
            endAngle = CSng(endAngle * 180 / Pi)

            ' Draw on bmp.
            gr.DrawArc(pn, X - R, Y - R, 2 * R, 2 * R, -startAngle, startAngle - endAngle)

            ' Display the result.
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not pn Is Nothing Then pn.Dispose()
            If Not gr Is Nothing Then gr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sets a single pixel through Bitmap.SetPixel. Coordinates outside the bitmap make SetPixel
    ''' throw; the handler turns that into a message box and the control's image is not reassigned.
    ''' </summary>
    Public Sub PictureBox_PSet(ByVal PictureBox1 As System.Windows.Forms.PictureBox, ByVal clr As Color, ByVal X As Integer, ByVal Y As Integer)
        Dim bmp As System.Drawing.Bitmap
        Try

            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)

            Else
                bmp = PictureBox1.Image
            End If

            bmp.SetPixel(X, Y, clr)
            ' Display the result.
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Renders text at (X, Y) with a font built from fontName and fontSize, in points (the Font
    ''' constructor's default unit), and a solid brush of clr. The font, brush and Graphics are
    ''' released in Finally whether or not drawing succeeded.
    ''' </summary>
    Public Sub PictureBox_Print(ByVal PictureBox1 As System.Windows.Forms.PictureBox, _
                                ByVal text As String, _
                                ByVal fontName As String, _
                                ByVal fontSize As Single, _
                                ByVal clr As Color, _
                                ByVal X As Single, _
                                ByVal Y As Single)
        Dim gr As System.Drawing.Graphics
        Dim bmp As System.Drawing.Bitmap
        Dim f As Font
        Dim b As SolidBrush
        Try

            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)

            Else
                bmp = PictureBox1.Image
            End If

            ' Get a Graphics object for bmp.
            gr = Graphics.FromImage(bmp)
            f = New Font(fontName, fontSize)
            b = New SolidBrush(clr)
            ' Draw on bmp.
            gr.DrawString(text, f, b, X, Y)
            ' Display the result.
            PictureBox1.Image = bmp
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not f Is Nothing Then f.Dispose()
            If Not b Is Nothing Then b.Dispose()
            If Not gr Is Nothing Then gr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Measures text width in the Graphics' page units. A bitmap is only needed to obtain a
    ''' Graphics, so when the control has none a temporary one is made. After an error the message
    ''' box is shown and the function returns 0, the default Single.
    ''' </summary>
    Public Function PictureBox_TextWidth(ByVal PictureBox1 As System.Windows.Forms.PictureBox, _
                                         ByVal text As String, _
                                         ByVal fontName As String, _
                                         ByVal fontSize As Single) As Single
        Dim gr As System.Drawing.Graphics
        Dim bmp As System.Drawing.Bitmap
        Dim f As Font
        Try
            If PictureBox1.Image Is Nothing Then
                bmp = New Bitmap(PictureBox1.ClientRectangle.Width, PictureBox1.ClientRectangle.Height)

            Else
                bmp = PictureBox1.Image
            End If

            ' Get a Graphics object for bmp.
            gr = Graphics.FromImage(bmp)
            f = New Font(fontName, fontSize)

            Return gr.MeasureString(text, f).Width
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not f Is Nothing Then f.Dispose()
            ' The temporary bitmap is disposed only when it is not the control's own image, so
            ' measuring never destroys what the PictureBox is showing.
            If Not bmp Is Nothing AndAlso Not bmp Is PictureBox1.Image Then bmp.Dispose()
            If Not gr Is Nothing Then gr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the control's image with a new bitmap of its full Width and Height, paints it with
    ''' backColor, and returns a Graphics on that bitmap for further drawing. The caller owns the
    ''' returned Graphics and must dispose it.
    ''' </summary>
    Public Function GetGraphicsFromPictureBox(ByRef PictureBox1 As PictureBox, ByVal backColor As System.Drawing.Color) As Drawing.Graphics
        PictureBox1.Image = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        Dim brush As New SolidBrush(backColor)
        gr.FillRectangle(brush, New RectangleF(0.0F, 0.0F, PictureBox1.Width, PictureBox1.Height))
        ' The border pen is one hundredth of the control width; for example, a 300-pixel-wide box
        ' gets a pen 3 units wide.
        Dim pen As New Pen(backColor, CSng(PictureBox1.Width / 100))
        pen.Alignment = Drawing2D.PenAlignment.Outset
        gr.DrawRectangle(pen, New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height))
        brush.Dispose()
        pen.Dispose()
        Return gr
    End Function

    ''' <summary>
    ''' Loads an image into img. Icons are detected by the .ICO extension, compared upper-cased so
    ''' ".ico" also matches, and converted with Icon.ToBitmap; every other format is decoded by
    ''' GDI+.
    ''' </summary>
    Public Sub LoadImageFromFile(ByVal imageFile As String, ByRef img As System.Drawing.Image)
        If Path.GetExtension(imageFile).ToUpper = ".ICO" Then
            Dim img1 As Icon = New Icon(imageFile)
            img = img1.ToBitmap
            img1.Dispose()
            Return
        End If
        Dim imageData() As Byte = pGetData(imageFile)
        ' Decoding from an in-memory copy means the file is already closed once pGetData returns.
        ' The two True arguments ask GDI+ to use embedded colour management and to validate the
        ' data.
        Dim img2 As System.Drawing.Image = Image.FromStream(New MemoryStream(imageData), True, True)
        ' Copying into a new Bitmap gives img pixels of its own, independent of the decoded image
        ' and its MemoryStream. A GDI+ image read from a stream otherwise needs that stream for
        ' its whole lifetime.
        img = New Bitmap(img2)
        img2.Dispose()
    End Sub

    ''' <summary>
    ''' Reads a whole file into a byte array. CInt(fs.Length) limits it to files under 2 GB; a
    ''' larger length overflows CInt and throws before anything is read.
    ''' </summary>
    Private Function pGetData(ByVal filePath As String) As Byte()
        Dim fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Try
            Dim br As New BinaryReader(fs)
            Dim data() As Byte = br.ReadBytes(CInt(fs.Length))
            br.Close()
            Return data
        Finally
            ' Closing in Finally releases the file handle even when ReadBytes throws. br.Close
            ' also closes fs, and the second Close is harmless.
            fs.Close()
        End Try
    End Function

    ''' <summary>
    ''' Gives the control a blank, transparent bitmap of its full Width and Height. Later
    ''' PictureBox_ calls then draw on that size instead of the client-area size they would
    ''' otherwise create.
    ''' </summary>
    Public Sub InitPictureboxImage(ByVal PictureBox1 As System.Windows.Forms.PictureBox)
        Dim bmp As System.Drawing.Bitmap
        bmp = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = bmp
    End Sub

    ''' <summary>
    ''' Copies srcRec of bmp onto g at destRec through GDI. bmp becomes an HBITMAP selected into one
    ''' memory DC, and a second memory DC holds a bitmap of the destination size. The picture is
    ''' first copied or scaled into that second bitmap, then blitted to the target HDC at destRec's
    ''' position.
    ''' </summary>
    Public Sub DrawStretchBlt(ByVal g As System.Drawing.Graphics, ByVal bmp As System.Drawing.Bitmap, ByVal srcRec As System.Drawing.Rectangle, ByVal destRec As System.Drawing.Rectangle)

        ' While the HDC is held, the Graphics object must not be used for GDI+ drawing; ReleaseHdc
        ' at the end hands it back.
        Dim paintDC As IntPtr = g.GetHdc()
        Dim imageDC, maskDC As IntPtr
        Dim imagePrevObj, maskPrevObj As IntPtr
        Dim hBitmap, maskBitmap As IntPtr

        hBitmap = bmp.GetHbitmap()
        imageDC = LibApi.CreateCompatibleDC(paintDC)
        maskDC = LibApi.CreateCompatibleDC(paintDC)
        maskBitmap = LibApi.CreateCompatibleBitmap(paintDC, destRec.Size.Width, destRec.Size.Height)

        imagePrevObj = LibApi.SelectObject(imageDC, hBitmap)
        maskPrevObj = LibApi.SelectObject(maskDC, maskBitmap)

        Dim err As Integer
        ' When the whole bitmap already matches the destination size, a plain 1:1 BitBlt from the
        ' origin is used and srcRec is ignored. Otherwise StretchBlt scales srcRec to destRec's
        ' width and height; for example, a 50×50 source into 100×100 is enlarged 2:1.
        If bmp.Size.Equals(destRec.Size) = True Then
            err = LibApi.BitBlt(maskDC, 0, 0, destRec.Width, destRec.Height, imageDC, 0, 0, vbSrcCopy)
        Else
            err = LibApi.StretchBlt(maskDC, 0, 0, destRec.Width, destRec.Height, imageDC, srcRec.Left, srcRec.Top, srcRec.Width, srcRec.Height, vbSrcCopy)
        End If

        LibApi.BitBlt(paintDC, destRec.X, destRec.Y, destRec.Width, destRec.Height, maskDC, 0, 0, vbSrcCopy)

        ' The previous objects are selected back before the bitmaps are deleted, because GDI does
        ' not free a bitmap while it is selected into a DC. The DCs are deleted last.
        LibApi.SelectObject(imageDC, imagePrevObj)
        LibApi.DeleteObject(hBitmap)
        LibApi.SelectObject(maskDC, maskPrevObj)
        LibApi.DeleteObject(maskBitmap)
        LibApi.DeleteDC(imageDC)
        LibApi.DeleteDC(maskDC)

        g.ReleaseHdc(paintDC)

    End Sub

#End Region

#Region "Funciones de buffer <-> Memoria y caracteres de nueva apariencia"

    ' Esta función es parecida a la función del API VB StrConv,
    ' pero se devuelve la cadena completa en vez de solo la primera letra
    ' al principio de la cadena.

    Public Function StrConv(ByRef Str() As Byte, _
                            ByRef Conversion As Vb6StrConv) As String

        ' When LibMath.g_CurrentLCID equals the system default LCID, the system ANSI code page
        ' decodes the bytes and Conversion is ignored. For any other LCID, both conversion values
        ' decode with code page 1252, the Western European page.
        If LibMath.g_CurrentLCID = LibMath.GetSystemDefaultLCID Then
            Return System.Text.Encoding.Default.GetString(Str)
        End If

        Select Case Conversion
            Case Vb6StrConv.vbUnicode
                Return System.Text.Encoding.GetEncoding(1252).GetString(Str)

            Case Vb6StrConv.vbFromUnicode
                Return System.Text.Encoding.GetEncoding(1252).GetString(Str)
        End Select

        ' A Conversion value other than the two enum members returns Nothing, but only when the
        ' LCID check above has not already returned.
        Return Nothing

    End Function
    ' Esta función es parecida a la función del API VB StrConv,
    ' pero se devuelve la cadena completa en vez de solo la primera letra
    ' al principio de la cadena.

    Public Function StrConv(ByRef Str As String, _
                            ByRef Conversion As Vb6StrConv) As Byte()

        ' Encoding counterpart of the overload above. With matching LCIDs the string is encoded
        ' with the system ANSI page; otherwise code page 1252 is used for either Conversion value.
        ' Characters that page cannot represent are handled by the encoding's fallback.
        If LibMath.g_CurrentLCID = LibMath.GetSystemDefaultLCID Then
            Return System.Text.Encoding.Default.GetBytes(Str)
        End If

        Select Case Conversion
            Case Vb6StrConv.vbUnicode
                Return System.Text.Encoding.GetEncoding(1252).GetBytes(Str)

            Case Vb6StrConv.vbFromUnicode
                Return System.Text.Encoding.GetEncoding(1252).GetBytes(Str)
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Converts a byte buffer between ANSI and UTF-16 by decoding and re-encoding. vbUnicode widens
    ''' ANSI bytes, so 65, 66 decode to "AB" and come back as 65, 0, 66, 0. vbFromUnicode reverses
    ''' it, turning 65, 0, 66, 0 into 65, 66.
    ''' </summary>
    Public Function StrConv2(ByRef bytes() As Byte, _
                            ByRef Conversion As Vb6StrConv) As Byte()

        Dim s As String

        ' With matching LCIDs the system ANSI page is used. A Conversion that is neither value
        ' drops through to the 1252 Select below, which does not match it either, so the function
        ' returns Nothing.
        If LibMath.g_CurrentLCID = LibMath.GetSystemDefaultLCID Then
            Select Case Conversion
                Case Vb6StrConv.vbUnicode
                    s = System.Text.Encoding.Default.GetString(bytes)
                    Return System.Text.Encoding.Unicode.GetBytes(s)

                Case Vb6StrConv.vbFromUnicode
                    s = System.Text.Encoding.Unicode.GetString(bytes)
                    Return System.Text.Encoding.Default.GetBytes(s)
            End Select
        End If

        ' Here code page 1252 stands for the ANSI code page, in the same two directions.
        Select Case Conversion
            Case Vb6StrConv.vbUnicode
                s = System.Text.Encoding.GetEncoding(1252).GetString(bytes)
                Return System.Text.Encoding.Unicode.GetBytes(s)

            Case Vb6StrConv.vbFromUnicode
                s = System.Text.Encoding.Unicode.GetString(bytes)
                Return System.Text.Encoding.GetEncoding(1252).GetBytes(s)
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' The values match VB6's own vbUnicode and vbFromUnicode numbers, so integer arguments
    ''' carrying those numbers select the same branch.
    ''' </summary>
    Public Enum Vb6StrConv
        vbUnicode = 64
        vbFromUnicode = 128
    End Enum

#End Region


    ''' <summary>
    ''' Three one-byte channels stored red first; unlike RGBQUAD it has no padding byte.
    ''' </summary>
    Public Structure RGBTriple
        Public Red As Byte
        Public Green As Byte
        Public Blue As Byte
    End Structure

    ''' <summary>
    ''' Header of a one-dimensional SAFEARRAY laid out sequentially, with pvData held in a 32-bit
    ''' Integer like the addresses VarPtr returns. Bounds is Nothing until Initialize runs, since VB
    ''' structures cannot allocate arrays in their declarations.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure SAFEARRAY1D
        Public cDims As Short
        Public fFeatures As Short
        Public cbElements As Integer
        Public cLocks As Integer
        Public pvData As Integer
        <VBFixedArray(0)> Public Bounds() As SAFEARRAYBOUND

        ''' <summary>
        ''' ReDim Bounds(0) gives one SAFEARRAYBOUND, matching VBFixedArray(0), whose argument is
        ''' the upper bound rather than the count.
        ''' </summary>
        Public Sub Initialize()
            ReDim Bounds(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Same header with room for 60 dimensions: Initialize's ReDim Bounds(59) allocates indices 0
    ''' to 59, which is 60 entries.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure SAFEARRAY60D
        Public cDims As Short
        Public fFeatures As Short
        Public cbElements As Integer
        Public cLocks As Integer
        Public pvData As Integer
        <VBFixedArray(59)> Public Bounds() As SAFEARRAYBOUND

        Public Sub Initialize()
            ReDim Bounds(59)
        End Sub
    End Structure

#Region "Estructuras REF a API"
    ''' <summary>
    ''' Three bytes stored red, green, blue with no padding, which is why the COLORREF array
    ''' overload of VarPtr steps 3 bytes per element.
    ''' </summary>
    Public Structure COLORREF
        Public RED_VALUE As Byte
        Public GREEN_VALUE As Byte
        Public BLUE_VALUE As Byte
    End Structure

    ''' <summary>
    ''' DWordBytes and DWordWrapper are both 4 bytes wide, and WordBytes and WordWrapper both 2, so
    ''' a number and its separate bytes can be moved between the two views with VarPtr and
    ''' CopyMemory.
    ''' </summary>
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
    ''' The fields follow the PNG IHDR header in order: width, height, bit depth, colour type,
    ''' compression, filter and interlace method.
    ''' </summary>
    Public Structure IHDR
        Public Width As Integer
        Public Height As Integer
        Public BitDepth As Byte
        Public ColorType As Byte
        Public Compression As Byte
        Public Filter As Byte
        Public Interlacing As Byte
    End Structure

    ''' <summary>
    ''' Fields of a placeable metafile header, with the bounding box held in LibApi.RECTS.
    ''' </summary>
    Public Structure METAFILEHEADER
        Public Key As Integer
        Public hMF As Short
        Public bbox As LibApi.RECTS
        Public inch As Short
        Public Reserved As Integer
        Public checksum As Short
    End Structure

    ''' <summary>
    ''' Fields of a Windows metafile header, in the order the format stores them.
    ''' </summary>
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
    ''' Byte order is blue, green, red, then a reserved byte, four bytes per entry. This matches the
    ''' 4-byte stride in the RGBQUAD array overload of VarPtr.
    ''' </summary>
    Public Structure RGBQUAD
        Public rgbBlue As Byte
        Public rgbGreen As Byte
        Public rgbRed As Byte
        Public rgbReserved As Byte
    End Structure

    ''' <summary>
    ''' rdParm holds two Shorts after Initialize (upper bound 1) and is Nothing before that call.
    ''' </summary>
    Public Structure METARECORD
        Public rdSize As Integer
        Public rdFunction As Short
        <VBFixedArray(1)> Public rdParm() As Short

        Public Sub Initialize()
            ReDim rdParm(1)
        End Sub
    End Structure

    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Bounds of one dimension; for example, a zero-based array of 10 elements has cElements 10 and
    ''' lLbound 0.
    ''' </summary>
    Public Structure SAFEARRAYBOUND
        Public cElements As Integer
        Public lLbound As Integer
    End Structure

    Public Structure WordBytes
        Public byte1 As Byte
        Public byte2 As Byte
    End Structure

    Public Structure WordWrapper
        Public Value As Short
    End Structure

    ''' <summary>
    ''' Shared by GetMousePointerFromCursor and GetCursorFromMousePointer to translate between
    ''' numeric pointer codes and WinForms cursors.
    ''' </summary>
    Public Enum MousePointerConstants
        vbDefault = 0 'Muestra el apuntador predeterminado.
        vbArrow = 1 'Muestra el apuntador como una flecha.
        vbCrosshair = 2 'Muestra el apuntador como una cruz.
        vbIbeam = 3 'Muestra el apuntador como una viga en I.
        vbIconPointer = 4 'Muestra el apuntador como un cuadrado en el interior de otro cuadrado.
        vbSizePointer = 5 'Muestra cuatro flechas que apuntan hacia el norte, sur, oeste y este.
        vbSizeNESW = 6 'Muestra el apuntador con flechas que apuntan hacia el noreste y el suroeste.
        vbSizeNS = 7 'Muestra el apuntador con flechas que apuntan hacia el norte y el sur.
        vbSizeNWSE = 8 'Muestra el apuntador con flechas que apuntan hacia el noroeste y el sureste.
        vbSizeWE = 9 'Muestra el apuntador con flechas que apuntan hacia el oeste y el este.
        vbUpArrow = 10 'Muestra el apuntador como una flecha apuntando hacia el norte.
        vbHourglass = 11 'Muestra el apuntador como un reloj de arena.
        vbNoDrop = 12 'Muestra el apuntador con un círculo y una barra transversal.
        vbArrowHourglass = 13 'Muestra el apuntador como una flecha y un reloj de arena.
        vbArrowQuestion = 14 'Muestra el apuntador como una flecha y un signo de interrogación.
        vbSizeAll = 15 'Muestra cuatro flechas de dos puntas, apuntando al norte, sur, este y oeste.
        vbCustom = 99 'Muestra el icono establecido en la propiedad MouseIcon.
    End Enum

    ''' <summary>
    ''' Converted to GDI+ dash patterns by pGetDrawStyle for the PictureBox_ line and arc routines.
    ''' </summary>
    Public Enum DrawStyleConstants
        vbSolid = 0 'Tiene el valor 0 (el predeterminado). Línea continua.
        vbDash = 1 'Tiene el valor 1. Raya corta.
        vbDot = 2 'Tiene el valor 2. Punto corto.
        vbDashDot = 3 'Tiene el valor 3. Alternativamente rayas y puntos cortos.
        vbDashDotDot = 4 'Tiene el valor 4. Alternativamente rayas y dos puntos cortos.
        vbInvisible = 5 'Tiene el valor 5. Transparente.
        vbInsideSolid = 6 'Tiene el valor 6. Interior continuo.
    End Enum
#End Region

#Region "funciones punteros"

    ''' <summary>
    ''' Each CopyMemory variant widens its 32-bit addresses to IntPtr and forwards them, with
    ''' ByteLen by reference, to the matching native routine.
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
    ''' Array overloads return the address of element 0 plus pos times the element size, so pos is
    ''' zero-based. For COLORREF the size is 3, so pos 2 gives base + 6. An empty array throws
    ''' IndexOutOfRangeException when pVar(0) is read.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As COLORREF(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + 3 * pos)
    End Function

    Public Function VarPtr(ByRef pVar As Byte) As Integer
        Return (avVarPtr(pVar))
    End Function

    ''' <summary>
    ''' Byte arrays need no multiplier because each element is one byte.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As Byte(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + pos)
    End Function

    Public Function VarPtr(ByRef pVar As Short) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Short(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + 2 * pos)
    End Function

    Public Function VarPtr(ByRef pVar As Integer) As Integer
        Return (avVarPtr(pVar))
    End Function

    ''' <summary>
    ''' Integers are 4 bytes, so pos 5 gives an address 20 bytes past element 0.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As Integer(), ByVal pos As Integer) As Integer
        Dim vp As Integer = (avVarPtr(pVar(0)))
        Return (vp + 4 * pos)
    End Function

    Public Function VarPtr(ByRef pVar As Single) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Single(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + 4 * pos)
    End Function

    Public Function VarPtr(ByRef pVar As Double) As Integer
        Return avVarPtr(pVar)
    End Function

    ''' <summary>
    ''' Doubles are 8 bytes, so pos 3 lands 24 bytes past element 0.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As Double(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + 8 * pos)
    End Function

    ''' <summary>
    ''' The 4-byte stride matches RGBQUAD's layout, so pos 10 is 40 bytes in.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As modUpgradeFunctions.RGBQUAD(), ByVal pos As Integer) As Integer
        Return (avVarPtr(pVar(0)) + 4 * pos)
    End Function

    ''' <summary>
    ''' Scalar overloads pass the variable itself by reference, so the result is the address of the
    ''' caller's variable or structure, not of a copy made by the wrapper.
    ''' </summary>
    Public Function VarPtr(ByRef pVar As METARECORD) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As IHDR) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As SAFEARRAY1D) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As RGBQUAD) As Integer
        Return avVarPtr(pVar)
    End Function

    Public Function VarPtr(ByRef pVar As RGBTriple) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As SAFEARRAY60D) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Win.DEVMODE) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Win.DEVNAMES) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As METAFILEHEADER) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As METAHEADER) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As WordBytes) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As WordWrapper) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As DWordBytes) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As DWordWrapper) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Win.Size) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Win.TPAGESETUPDLG) As Integer
        Return (avVarPtr(pVar))
    End Function

    Public Function VarPtr(ByRef pVar As Win.BITMAP) As Integer
        Return (avVarPtr(pVar))
    End Function

    ''' <summary>
    ''' The returned value is avaxgrph's 32-bit token for the address.
    ''' </summary>
    Public Function StrPtr(ByRef s As String) As Integer
        ' Pins the string, reads the address of its first character and frees the handle, then
        ' passes that address to the IntPtr overload of avVarPtr for conversion to the 32-bit
        ' value.
        Dim gch As System.Runtime.InteropServices.GCHandle
        Dim ptr As IntPtr
        gch = System.Runtime.InteropServices.GCHandle.Alloc(s, _
        System.Runtime.InteropServices.GCHandleType.Pinned)

        ptr = gch.AddrOfPinnedObject

        gch.Free()

        Return avVarPtr(ptr)
    End Function

#End Region

    ''' <summary>
    ''' Deletes the files in sPath whose names match sPattern, such as "*.tmp", without descending
    ''' into subfolders. Directory.GetFiles throws if sPath does not exist, and that exception
    ''' reaches the caller.
    ''' </summary>
    Public Sub DeleteFiles(ByVal sPath As String, ByVal sPattern As String)
        Dim saFileNames() As String = System.IO.Directory.GetFiles(sPath, _
            sPattern, IO.SearchOption.TopDirectoryOnly)

        For Each sFileName As String In saFileNames
            Try

                ' Each deletion's error is swallowed, so a locked or read-only file is skipped and
                ' the rest of the list is still processed.
                System.IO.File.Delete(sFileName)
            Catch
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Looks up a resource by the key resType &amp; "_" &amp; ID; for example, resType "CUSTOM" and
    ''' ID "101" give "CUSTOM_101". ResourceManager.GetObject returns Nothing when no resource has
    ''' that key. A new ResourceManager is built on every call.
    ''' </summary>
    Public Function LoadResData(ByVal ID As String, ByVal resType As String) As Object
        Dim _resM As System.Resources.ResourceManager
        _resM = New System.Resources.ResourceManager("Cyrazo.Resources", Reflection.Assembly.GetExecutingAssembly())
        Return _resM.GetObject(resType & "_" & ID)
    End Function


    ''' <summary>
    ''' Select Case compares with Cursor's = operator, which matches cursors by handle against the
    ''' stock Cursors instances. A cursor matching none of them, such as Cursors.Hand or a custom
    ''' cursor, is reported as vbCustom.
    ''' </summary>
    Public Function GetMousePointerFromCursor(ByVal cur As System.Windows.Forms.Cursor) As MousePointerConstants

        Select Case (cur)
            Case System.Windows.Forms.Cursors.Arrow
                Return MousePointerConstants.vbArrow
            Case System.Windows.Forms.Cursors.WaitCursor
                Return MousePointerConstants.vbHourglass
            Case System.Windows.Forms.Cursors.Help
                Return MousePointerConstants.vbArrowQuestion
            Case System.Windows.Forms.Cursors.Cross
                Return MousePointerConstants.vbCrosshair
            Case System.Windows.Forms.Cursors.Default
                Return MousePointerConstants.vbDefault
            Case System.Windows.Forms.Cursors.IBeam
                Return MousePointerConstants.vbIbeam
            Case System.Windows.Forms.Cursors.NoMove2D
                Return MousePointerConstants.vbNoDrop
            Case System.Windows.Forms.Cursors.SizeAll
                Return MousePointerConstants.vbSizeAll
            Case System.Windows.Forms.Cursors.SizeNESW
                Return MousePointerConstants.vbSizeNESW
            Case System.Windows.Forms.Cursors.SizeNS
                Return MousePointerConstants.vbSizeNS
            Case System.Windows.Forms.Cursors.SizeNWSE
                Return MousePointerConstants.vbSizeNWSE
            Case System.Windows.Forms.Cursors.SizeWE
                Return MousePointerConstants.vbSizeWE
            Case System.Windows.Forms.Cursors.UpArrow
                Return MousePointerConstants.vbUpArrow
            Case Else
                Return MousePointerConstants.vbCustom
        End Select

    End Function
    ''' <summary>
    ''' Reverse mapping. vbHourglass and vbArrowHourglass both give WaitCursor, so vbArrowHourglass
    ''' passed through both functions comes back as vbHourglass.
    ''' </summary>
    Public Function GetCursorFromMousePointer(ByVal MousePointer As Integer) As System.Windows.Forms.Cursor

        Select Case (MousePointer)
            Case MousePointerConstants.vbArrow
                Return System.Windows.Forms.Cursors.Arrow
            Case MousePointerConstants.vbHourglass, MousePointerConstants.vbArrowHourglass
                Return System.Windows.Forms.Cursors.WaitCursor
            Case MousePointerConstants.vbArrowQuestion
                Return System.Windows.Forms.Cursors.Help
            Case MousePointerConstants.vbCrosshair
                Return System.Windows.Forms.Cursors.Cross
            ' VB cases do not fall through, so vbCustom, vbIconPointer and vbSizePointer leave the
            ' Select and return Nothing, as does any number outside the enum. Callers must be
            ' ready for a Nothing cursor.
            Case MousePointerConstants.vbCustom
            Case MousePointerConstants.vbDefault
                Return System.Windows.Forms.Cursors.Default
            Case MousePointerConstants.vbIbeam
                Return System.Windows.Forms.Cursors.IBeam
            Case MousePointerConstants.vbIconPointer
            Case MousePointerConstants.vbNoDrop
                Return System.Windows.Forms.Cursors.NoMove2D
            Case MousePointerConstants.vbSizeAll
                Return System.Windows.Forms.Cursors.SizeAll
            Case MousePointerConstants.vbSizeNESW
                Return System.Windows.Forms.Cursors.SizeNESW
            Case MousePointerConstants.vbSizeNS
                Return System.Windows.Forms.Cursors.SizeNS
            Case MousePointerConstants.vbSizeNWSE
                Return System.Windows.Forms.Cursors.SizeNWSE
            Case MousePointerConstants.vbSizePointer
            Case MousePointerConstants.vbSizeWE
                Return System.Windows.Forms.Cursors.SizeWE
            Case MousePointerConstants.vbUpArrow
                Return System.Windows.Forms.Cursors.UpArrow
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Maps DrawStyleConstants to DashStyle; vbSolid, vbInsideSolid and vbInvisible all give Solid.
    ''' A number outside 0–6 reaches End Function without a Return, so the function yields the
    ''' default DashStyle value 0, which is Solid.
    ''' </summary>
    Private Function pGetDrawStyle(ByVal drawStyle As Integer) As System.Drawing.Drawing2D.DashStyle
        Select Case drawStyle
            Case DrawStyleConstants.vbDash
                Return System.Drawing.Drawing2D.DashStyle.Dash
            Case DrawStyleConstants.vbDashDot
                Return System.Drawing.Drawing2D.DashStyle.DashDot
            Case DrawStyleConstants.vbDashDotDot
                Return System.Drawing.Drawing2D.DashStyle.DashDotDot
            Case DrawStyleConstants.vbDot
                Return System.Drawing.Drawing2D.DashStyle.Dot
            Case DrawStyleConstants.vbSolid, DrawStyleConstants.vbInsideSolid
                Return System.Drawing.Drawing2D.DashStyle.Solid
            Case DrawStyleConstants.vbInvisible
                Return System.Drawing.Drawing2D.DashStyle.Solid
        End Select
    End Function

    ''' <summary>
    ''' Clamps a requested byte count to what remains after pos. With Len(obj) 10, pos 7 and byteLen
    ''' 5 it returns 3; when byteLen fits, it is returned unchanged.
    ''' </summary>
    Private Function pGetLength(ByVal obj As Object, ByVal pos As Integer, ByVal byteLen As Integer) As Integer
        If (Len(obj) - pos) < byteLen Then
            Return (Len(obj) - pos)
        End If
        Return byteLen
    End Function

    ''' <summary>
    ''' Strings are counted as UTF-16 bytes, so "abc" gives 6. Arrays return their element count,
    ''' which equals the byte count only for Byte arrays; anything else falls back to Len.
    ''' </summary>
    Public Function LenB(ByVal obj As Object) As Integer
        If (TypeOf obj Is System.String) Then
            Return System.Text.Encoding.Unicode.GetByteCount(obj)
        End If
        If (TypeOf obj Is System.Array) Then
            Return (CType(obj, System.Array).Length)
        End If
        Return Len(obj)
    End Function

    ''' <summary>
    ''' Start is a Single converted with CInt, which rounds halves to even: 2.5 starts the search at
    ''' 2 and 3.5 at 4. The result is a 1-based position, or 0 when String2 is not found.
    ''' </summary>
    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String) As Integer
        Return Strings.InStr(CInt(Start), String1, String2, CompareMethod.Binary)
    End Function

    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String, ByVal Compare As Microsoft.VisualBasic.CompareMethod) As Integer
        Return Strings.InStr(CInt(Start), String1, String2, Compare)
    End Function

    ''' <summary>
    ''' These overloads default to binary, case-sensitive comparison, so "A" is not found in "abc"
    ''' unless CompareMethod.Text is passed.
    ''' </summary>
    Public Function InStr(ByVal String1 As String, ByVal String2 As String) As Integer
        Return Strings.InStr(String1, String2, CompareMethod.Binary)
    End Function

    Public Function InStr(ByVal String1 As String, ByVal String2 As String, ByVal Compare As Microsoft.VisualBasic.CompareMethod) As Integer
        Return Strings.InStr(String1, String2, Compare)
    End Function

    ''' <summary>
    ''' Returns the first installed GDI+ encoder whose MimeType equals mimeType, for example
    ''' "image/png", or Nothing when none matches.
    ''' </summary>
    Public Function GetEncoderInfo(ByVal mimeType As String) As System.Drawing.Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders() As System.Drawing.Imaging.ImageCodecInfo
        encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then Return encoders(j)
        Next j
        Return Nothing
    End Function


    ''' <summary>
    ''' Accepts either decimal separator: "3,75" becomes "3.75" and Val returns 3.75. Val always
    ''' uses a period whatever the culture and stops at the first character it cannot parse, so
    ''' "1,234.5" becomes "1.234.5" and yields 1.234.
    ''' </summary>
    Public Function ValFromXML(ByVal sValue As String) As Double
        Return Val(Replace(sValue, ",", "."))
    End Function

    ''' <summary>
    ''' Single.ToString follows the current culture, so under a comma-decimal culture 3.75 prints as
    ''' "3,75" and is rewritten to "3.75", which ValFromXML reads back.
    ''' </summary>
    Public Function ValToXML(ByVal dValue As Single) As String
        Return (Replace(dValue.ToString, ",", "."))
    End Function

    ''' <summary>
    ''' Builds the style by OR-ing flags onto Regular (0); for example, bold and italic give Bold Or
    ''' Italic, value 3. The size is in points and charset is passed as the GDI character set.
    ''' </summary>
    Public Function GetFont(ByVal name As String, _
                            ByVal nSize As Single, _
                            ByVal bold As Boolean, _
                            ByVal italic As Boolean, _
                            ByVal underline As Boolean, _
                            ByVal strikeout As Boolean, _
                            ByVal charset As Byte) As System.Drawing.Font
        Dim f As System.Drawing.Font
        Dim fs As System.Drawing.FontStyle
        fs = New FontStyle
        fs = FontStyle.Regular
        If bold Then fs = (fs Or FontStyle.Bold)
        If italic Then fs = (fs Or FontStyle.Italic)
        If underline Then fs = (fs Or FontStyle.Underline)
        If strikeout Then fs = (fs Or FontStyle.Strikeout)
        f = New Font(name, nSize, fs, GraphicsUnit.Point, charset)
        Return f
    End Function

End Module

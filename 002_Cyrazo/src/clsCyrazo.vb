''' <summary>
''' Reads an image file's header to find its format, pixel size and bit depth, and draws antialiased
''' ellipses, arcs and lines on a device context. In clsImage, ReadImageInfo loads the whole file
''' into bBuf and runs signature tests for PNG, GIF, BMP, PCX and both TIFF byte orders. It scans
''' for JPEG markers only if none of those matched, reads multi-byte values through four byte-order
''' helpers, and leaves its results in fields behind read-only properties. In cLineGS, each public
''' drawing call stores the device context and colour in shared fields, and SetRGBComponents splits
''' the colour into the Red, Green and Blue fields that the blend code reads. Pixels are blended by
''' reading them with GetPixel and writing a weighted mix back with SetPixelV.
''' </summary>
Friend Class clsImage

    Private Const TIFF_WIDTH As Short = 256
    Private Const TIFF_HEIGHT As Short = 257
    Private Const TIFF_BITSPERSAMPLE As Short = 258
    Private Const TIFF_BYTE As Short = 1
    Private Const TIFF_WORD As Short = 3
    Private Const TIFF_DWORD As Short = 4

    ''' <summary>
    ''' Holds the entire file read by ReadImageInfo; the LEWord, BEWord, LEDWord and BEDWord helpers
    ''' index into it by zero-based offset, and it is shrunk to a single element at proc_exit.
    ''' </summary>
    Private bBuf() As Byte

    ''' <summary>
    ''' Format codes reported by ImageType; itUNKNOWN is the reset value and the result whenever no
    ''' test accepts the header.
    ''' </summary>
    Public Enum eImageType
        itUNKNOWN
        itGIF
        itJPEG
        itPNG
        itBMP
        itPCX
        itTIFF
    End Enum

    'Local variable(s) to hold property value(s)
    Private m_Width As Integer 'local copy
    Private m_Height As Integer 'local copy
    Private m_Depth As Byte 'local copy
    Private m_ImageType As eImageType 'local copy
    Private m_FileSize As Integer 'local copy

    Public ReadOnly Property Width() As Integer
        Get
            Width = m_Width
        End Get
    End Property
    Public ReadOnly Property Height() As Integer
        Get
            Height = m_Height
        End Get
    End Property
    Public ReadOnly Property Depth() As Byte
        Get
            Depth = m_Depth
        End Get
    End Property
    Public ReadOnly Property ImageType() As eImageType
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ImageType
            ImageType = m_ImageType
        End Get
    End Property
    Public ReadOnly Property FileSize() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FileSize
            FileSize = m_FileSize
        End Get
    End Property
    ''' <summary>
    ''' Each signature test below runs in turn regardless of earlier matches, so a later matching
    ''' test overwrites an earlier result; the JPEG scan runs only if the type is still unknown at
    ''' the end. With On Error GoTo proc_error, any runtime error resumes at the statement after the
    ''' failing one, so parsing carries on with whatever fields were already set.
    ''' </summary>
    Public Sub ReadImageInfo(ByRef sFileName As String)
        'reads the header from <sFileName> and tries to extract the image
        'format and size, dimensions, pixel depth and such

        On Error GoTo proc_error
        Dim w1 As Integer
        Dim w2 As Integer
        Dim w3 As Integer
        Dim w4 As Integer

        m_Width = 0
        m_Height = 0
        m_Depth = 0
        m_FileSize = 0
        m_ImageType = eImageType.itUNKNOWN

        ' A missing file returns after the fields are reset, so it reads as unknown.
        If LibFileIO.IsFile(sFileName) = False Then Exit Sub
        ' FreeFile picks an unused file number; the file is read as raw bytes and closed on both
        ' the short-file path and the normal path before any parsing.
        Dim nFile As Short = CShort(FreeFile())
        FileOpen(nFile, sFileName, OpenMode.Binary)
        m_FileSize = CInt(LOF(nFile))
        ' Requiring at least three bytes keeps bBuf(0) to bBuf(2) valid for the signature tests
        ' below.
        If m_FileSize < 3 Then
            LibFileIO.FileClose(CInt(nFile))
            Exit Sub
        End If
        ' The upper bound m_FileSize leaves room for every byte, and FileGet at position 1 fills
        ' the array from the start of the file, so bBuf(0) is the first file byte.
        ReDim bBuf(m_FileSize)
        FileGet(nFile, bBuf, 1)
        LibFileIO.FileClose(CInt(nFile))

        Dim i As Integer
        Dim j As Integer

        ' Bytes 24 and 25 are the bit depth and colour type of the PNG header chunk. The colour
        ' type sets the number of samples per pixel, e.g. type 2 with bit depth 8 gives 8 × 3 =
        ' 24, and palette type 3 is always reported as 8. An unlisted colour type leaves the file
        ' unknown, which lets the JPEG scan run later.
        If bBuf(0) = 137 And bBuf(1) = 80 And bBuf(2) = 78 Then
            'file is a PNG-file
            m_ImageType = eImageType.itPNG
            'get image-depth
            Select Case bBuf(25)
                Case 0
                    m_Depth = bBuf(24)
                Case 2
                    m_Depth = CByte(CInt(bBuf(24)) * 3)
                Case 3
                    m_Depth = 8
                Case 4
                    m_Depth = CByte(CInt(bBuf(24)) * 2)
                Case 6
                    m_Depth = CByte(CInt(bBuf(24)) * 4)
                Case Else
                    m_ImageType = eImageType.itUNKNOWN
            End Select
            If m_ImageType <> eImageType.itUNKNOWN Then
                'get image dimensions
                m_Width = BEWord(18)
                m_Height = BEWord(22)
            End If
        End If


        ' The GIF screen width and height are little-endian words at offsets 6 and 8, and the low
        ' three bits of the packed byte at 10 hold bits per colour minus one, e.g. a packed value
        ' of 247 gives 7 + 1 = 8.
        If bBuf(0) = 71 And bBuf(1) = 73 And bBuf(2) = 70 Then
            'file is a GIF-file
            m_ImageType = eImageType.itGIF
            'get image dimensions
            m_Width = LEWord(6)
            m_Height = LEWord(8)
            'get image-depth
            m_Depth = CByte(CInt(bBuf(10) And 7S) + 1)
        End If

        ' Only the first two bytes are tested here; width and height are read as the low words of
        ' the little-endian fields at 18 and 22, and the bit count is taken from the single byte
        ' at 28.
        If bBuf(0) = 66 And bBuf(1) = 77 Then
            'file is a BMP-file
            m_ImageType = eImageType.itBMP
            'get image dimensions
            m_Width = LEWord(18)
            m_Height = LEWord(22)
            'get image-depth
            m_Depth = bBuf(28)
        End If

        ' The PCX window is four little-endian words (left, top, right, bottom) at 4 to 10 and
        ' includes both edges, hence the + 1; e.g. 0, 0, 639, 479 gives 640 × 480. Depth is colour
        ' planes (byte 65) times bits per plane (byte 3), e.g. 3 × 8 = 24.
        If bBuf(0) = 10 Then
            'file is a PCX-file
            m_ImageType = eImageType.itPCX
            'get image dimensions
            w1 = LEWord(4)
            w2 = LEWord(6)
            w3 = LEWord(8)
            w4 = LEWord(10)
            m_Width = w3 - w1 + 1
            m_Height = w4 - w2 + 1
            'get image-depth
            m_Depth = CByte(CInt(bBuf(65)) * CInt(bBuf(3)))
        End If

        If bBuf(0) = 73 And bBuf(1) = 73 And bBuf(2) = 42 Then
            'possible TIFF-file in Little-Endian Bytes (8086-Processor)
            i = LEDWord(4)
            j = LEWord(i)
            For w1 = 0 To j - 1
                w2 = i + 2 + (12 * w1)
                If LEWord(w2) = TIFF_WIDTH Then
                    'get width
                    Select Case LEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Width = CInt(bBuf(w2 + 8))
                        Case TIFF_WORD
                            m_Width = LEWord(w2 + 8)
                        Case TIFF_DWORD
                            m_Width = LEDWord(w2 + 8)
                        Case Else
                            m_Width = 0
                    End Select
                End If
                If LEWord(w2) = TIFF_HEIGHT Then
                    'get height
                    Select Case LEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Height = CInt(bBuf(w2 + 8))
                        Case TIFF_WORD
                            m_Height = LEWord(w2 + 8)
                        Case TIFF_DWORD
                            m_Height = LEDWord(w2 + 8)
                        Case Else
                            m_Height = 0
                    End Select
                End If
                If LEWord(w2) = TIFF_BITSPERSAMPLE Then
                    'get depth
                    Select Case LEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Depth = bBuf(w2 + 8)
                        Case TIFF_WORD
                            ' For word-typed BitsPerSample with more than two values, the value
                            ' field is an offset to the list, so the first sample size is read
                            ' there and multiplied by the count, e.g. three samples of 8 give 24;
                            ' with one or two values the first is stored inline at offset 8 of the
                            ' entry.
                            If LEDWord(w2 + 4) > 2 Then
                                m_Depth = CByte(LEWord(LEDWord(w2 + 8)) * LEDWord(w2 + 4))
                            Else
                                m_Depth = CByte(LEWord(w2 + 8))
                            End If
                        Case TIFF_DWORD
                            m_Depth = CByte(LEDWord(w2 + 8))
                        Case Else
                            m_Depth = 0
                    End Select
                End If
            Next w1
            ' The file counts as TIFF only if all three fields came out positive; otherwise every
            ' result is reset, so the JPEG scan below can still try.
            If m_Width > 0 And m_Height > 0 And m_Depth > 0 Then
                'success: its the expected TIFF
                m_ImageType = eImageType.itTIFF
            Else
                m_ImageType = eImageType.itUNKNOWN
                m_Width = 0
                m_Height = 0
                m_Depth = 0
            End If
        End If

        ' Same directory walk in big-endian order; the value 42 is stored high byte first, so its
        ' non-zero byte sits at offset 3 rather than 2.
        If bBuf(0) = 77 And bBuf(1) = 77 And bBuf(3) = 42 Then
            'possible TIFF-file in Motorola Bytes
            i = BEDWord(4)
            j = BEWord(i)
            For w1 = 0 To j - 1
                w2 = i + 2 + (12 * w1)
                If BEWord(w2) = TIFF_WIDTH Then
                    'get width
                    Select Case BEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Width = CInt(bBuf(w2 + 8))
                        Case TIFF_WORD
                            m_Width = BEWord(w2 + 8)
                        Case TIFF_DWORD
                            m_Width = BEDWord(w2 + 8)
                        Case Else
                            m_Width = 0
                    End Select
                End If
                If BEWord(w2) = TIFF_HEIGHT Then
                    'get height
                    Select Case BEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Height = CInt(bBuf(w2 + 8))
                        Case TIFF_WORD
                            m_Height = BEWord(w2 + 8)
                        Case TIFF_DWORD
                            m_Height = BEDWord(w2 + 8)
                        Case Else
                            m_Height = 0
                    End Select
                End If
                If BEWord(w2) = TIFF_BITSPERSAMPLE Then
                    'get depth
                    Select Case BEWord(w2 + 2)
                        Case TIFF_BYTE
                            m_Depth = bBuf(w2 + 8)
                        Case TIFF_WORD
                            If BEDWord(w2 + 4) > 2 Then
                                m_Depth = CByte(BEWord(BEDWord(w2 + 8)) * BEDWord(w2 + 4))
                            Else
                                m_Depth = CByte(BEWord(w2 + 8))
                            End If
                        Case TIFF_DWORD
                            m_Depth = CByte(BEDWord(w2 + 8))
                        Case Else
                            m_Depth = 0
                    End Select
                End If
            Next w1
            If m_Width > 0 And m_Height > 0 And m_Depth > 0 Then
                'success: its the expected TIFF
                m_ImageType = eImageType.itTIFF
            Else
                m_ImageType = eImageType.itUNKNOWN
                m_Width = 0
                m_Height = 0
                m_Depth = 0
            End If
        End If


        If m_ImageType = eImageType.itUNKNOWN Then
            'look for other image formats with SIGNATURE patterns
            i = 0
            Do While (bBuf(i) <> &HFF Or bBuf(i + 1) <> &HD8 Or bBuf(i + 2) <> &HFF) And i < (m_FileSize - 10)
                i = i + 1
            Loop
            i = i + 2
            If i >= (m_FileSize - 10) Then Exit Sub
            'jpeg-structure, find the baseline 'start of frame-segment'
            Do While True
                ' A byte that is not the prefix, or a prefix followed by another prefix, is
                ' skipped one byte at a time.
                If bBuf(i) <> &HFF Or bBuf(i + 1) = &HFF Then
                    i = i + 1
                    If i >= (m_FileSize - 10) Then Exit Sub
                    Continue Do
                End If
                ' After stepping onto the marker code, codes &HC0 to &HC3 are taken as the
                ' start-of-frame segment. Any other segment is skipped by its big-endian length,
                ' which counts its own two length bytes, so i lands on the last byte of that
                ' segment and the skip branch above moves on to the next prefix.
                i = i + 1
                If bBuf(i) >= &HC0 And bBuf(i) <= &HC3 Then Exit Do
                j = i
                i = j + BEWord(i + 1)
                If i >= (m_FileSize - 10) Then Exit Sub
            Loop
            m_ImageType = eImageType.itJPEG
            ' In the frame segment the precision byte is at i + 3, height and width are big-endian
            ' words at i + 4 and i + 6, and the component count is at i + 8; depth assumes 8 bits
            ' per component, e.g. 3 components give 24.
            m_Height = BEWord(i + 4)
            m_Width = BEWord(i + 6)
            m_Depth = CByte(bBuf(i + 8) * 8)
        End If


proc_exit:
        ' Shrinking the buffer here means the file contents are not held between calls; the Exit
        ' Sub statements inside the JPEG scan return without reaching this point.
        ReDim bBuf(0)
        Exit Sub


proc_error:

        ' Resume Next continues after the failing statement, so an error never aborts the parse
        ' and the fields keep whatever was set before it.
        Resume Next

    End Sub

    ''' <summary>
    ''' Puts the byte at position in the low half and the next byte in the high half of a two-byte
    ''' structure, then copies those bytes into a WordWrapper with CopyMemory to read them as one
    ''' number; e.g. &amp;H34, &amp;H12 gives &amp;H1234. This relies on the little-endian memory
    ''' layout of the platform.
    ''' </summary>
    Private Function LEWord(ByRef position As Integer) As Integer
        'retrieve a little-endian word (16bit)

        Dim u As WordBytes
        u.byte1 = bBuf(position)
        u.byte2 = bBuf(position + 1)
        Dim v As WordWrapper
        Call CopyMemory(VarPtr(v), VarPtr(u), 2)
        LEWord = v.Value
    End Function
    ''' <summary>
    ''' Same as LEWord with the two bytes swapped, so &amp;H12, &amp;H34 at position gives
    ''' &amp;H1234.
    ''' </summary>
    Private Function BEWord(ByRef position As Integer) As Integer
        'retrieve a big-endian word (16bit)

        Dim u As WordBytes
        u.byte1 = bBuf(position + 1)
        u.byte2 = bBuf(position)
        Dim v As WordWrapper
        Call CopyMemory(VarPtr(v), VarPtr(u), 2)
        BEWord = v.Value
    End Function
    ''' <summary>
    ''' Four-byte form: bytes at position to position + 3 run from least to most significant, e.g.
    ''' 08 00 00 00 gives 8.
    ''' </summary>
    Private Function LEDWord(ByRef position As Integer) As Integer
        'retrieve a little-endian double word (32bit)

        Dim u As DWordBytes
        u.byte1 = bBuf(position)
        u.byte2 = bBuf(position + 1)
        u.byte3 = bBuf(position + 2)
        u.byte4 = bBuf(position + 3)
        Dim v As DWordWrapper
        Call CopyMemory(VarPtr(v), VarPtr(u), 4)
        LEDWord = v.Value
    End Function
    ''' <summary>
    ''' Reverses the four bytes before the copy, so 00 00 00 08 gives 8.
    ''' </summary>
    Private Function BEDWord(ByRef position As Integer) As Integer
        'retrieve a big-endian double word (32bit)

        Dim u As DWordBytes
        u.byte1 = bBuf(position + 3)
        u.byte2 = bBuf(position + 2)
        u.byte3 = bBuf(position + 1)
        u.byte4 = bBuf(position)
        Dim v As DWordWrapper
        Call CopyMemory(VarPtr(v), VarPtr(u), 4)
        BEDWord = v.Value
    End Function

End Class

''' <summary>
''' m_hDC, m_Color and the Red, Green and Blue fields are set by each public drawing call and read
''' by PutPixelGP and the blend loops, so each call's context and colour replace those of the
''' previous call.
''' </summary>
Public Class cLineGS
    ''' <summary>
    ''' When the drawing colour equals this value, PutPixelGP writes solid pixels instead of
    ''' blending.
    ''' </summary>
    Public m_Backcolor As Integer
    Public m_Width, m_Height As Long
    Private Const Pi As Single = 3.141592
    Private Const HalfPi As Single = 1.570796
    Public Enum cThickness
        Thin
        Thick
    End Enum
    Private Const cThin As Single = 1.0681413F
    Private Const cThick As Single = 0.5340707F
    ''' <summary>
    ''' Degrees-to-radians factor, about π / 180, used by ArcGP.
    ''' </summary>
    Private Const Rads As Single = 0.017453289F
    Private Red As Integer
    Private Green As Integer
    Private Blue As Integer
    Private m_Color As Integer
    Private m_hDC As Integer

    ''' <summary>
    ''' OleTranslateColor turns an OLE colour, including system colours, into a plain RGB COLORREF
    ''' and returns zero on success.
    ''' </summary>
    Private Declare Function OleTranslateColor Lib "OLEPRO32.DLL" (ByVal OLE_COLOR As Integer, ByVal HPALETTE As Integer, ByRef pccolorref As Integer) As Integer

    ''' <summary>
    ''' GetPixel and SetPixelV read and write one pixel as a COLORREF with red in the low byte,
    ''' green in the next byte and blue in the third.
    ''' </summary>
    Private Declare Function GetPixel Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer

    Private Declare Function SetPixelV Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer) As Integer

    ''' <summary>
    ''' Converts clr to its OLE value and resolves it with OleTranslateColor; a non-zero result code
    ''' is treated as failure, and black is returned instead.
    ''' </summary>
    Private Function TranslateColour(ByVal clr As Color, Optional ByRef hPal As Integer = 0) As Integer
        Dim OleTranslateColor2 As Integer

        If OleTranslateColor(System.Drawing.ColorTranslator.ToOle(clr), hPal, OleTranslateColor2) Then
            TranslateColour = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
        Else
            TranslateColour = OleTranslateColor2
        End If
    End Function

    ''' <summary>
    ''' Computes points of a quarter ellipse for angles 0 to π/2 and mirrors each point into four
    ''' quadrants about (x1, y1), with radiusX and radiusY as half-axes in pixels. A selected shape
    ''' uses the Thin base, which is the larger angle step; an unselected one uses Thick, the denser
    ''' step. Always returns 1.
    ''' </summary>
    Public Function EllipseGP(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal radiusX As Integer, ByVal radiusY As Integer, ByVal Color As Color, ByVal fIsSel As Boolean) As Integer
        Dim Red2 As Byte
        Dim Green2 As Byte
        Dim Blue2 As Byte
        Dim r(0 To 4) As Byte
        Dim Bluex As Integer
        Dim OldColor As Integer
        Dim A As Integer
        Dim Greenx As Integer
        Dim Colork As Integer
        Dim M As Integer
        Dim i As Integer
        Dim MaxRadius As Integer
        Dim Redx As Integer
        Dim LowX As Integer
        Dim HighX As Integer
        Dim LowY As Integer
        Dim HighY As Integer
        Dim xa(0 To 4) As Integer
        Dim ya(0 To 4) As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim NewColor As Integer
        Dim TrueX As Single
        Dim TrueY As Single
        Dim NextY As Single
        Dim LowRemainder As Single
        Dim LowWeight As Single
        Dim HighWeight As Single
        Dim HighRemainder As Single
        Dim Theta As Single
        Dim Spacing As Single
        Dim TempX As Single
        Dim CenterX As Single
        Dim TempY As Single
        Dim Thickness As cThickness

        ' Idees du site de Dobbs:
        '
        'Dr. Dobbs Journal, 14 Sep 2000
        '
        'Calcule l'ellipse de 0 à 90 degrés le reste ce fait par symétrie
        On Error Resume Next
        m_hDC = hDC

        If Not fIsSel Then
            Thickness = cThickness.Thick
        Else
            Thickness = cThickness.Thin
        End If

        SetRGBComponents(Color)

        ' The step angle is based on the larger radius, so the longer axis still gets points close
        ' together; e.g. radius 100 with Thick gives 0.534 / 100 ≈ 0.0053 radians, about 294
        ' points per quadrant.
        MaxRadius = radiusX
        If radiusY > radiusX Then MaxRadius = radiusY

        Spacing = GetPointSpacing(MaxRadius, Thickness)

        For Theta = 0 To HalfPi Step Spacing
            TempX = radiusX * Math.Cos(CDbl(Theta))
            TempY = radiusY * Math.Sin(CDbl(Theta))

            ' A whole-number coordinate would, after the - 0.5 below, sit exactly halfway between
            ' pixels, where CInt rounds to even; the small nudge keeps the rounding consistent.
            If TempX = Int(TempX) Then TempX = TempX + 0.001
            If TempY = Int(TempY) Then TempY = TempY + 0.001

            ' The four cases apply the offsets (+x, −y), (+x, +y), (−x, +y) and (−x, −y) from the
            ' centre.
            For i = 0 To 3
                Select Case i
                    Case 0
                        TrueX = TempX + x1 - 0.5
                        TrueY = -TempY + y1 - 0.5
                    Case 1
                        TrueX = TempX + x1 - 0.5
                        TrueY = TempY + y1 - 0.5
                    Case 2
                        TrueX = -TempX + x1 - 0.5
                        TrueY = TempY + y1 - 0.5
                    Case 3
                        TrueX = -TempX + x1 - 0.5
                        TrueY = -TempY + y1 - 0.5
                End Select

                ' Each point is spread over a 2 × 2 pixel block. LowWeight simplifies to 255 ×
                ' (CenterX − TrueX), the share of the left column, and the two remainders give the
                ' shares of the two rows; e.g. TrueX = 10.3 gives LowX 10, CenterX 10.5, LowWeight
                ' 51 and HighWeight 204.
                NextY = TrueY + 1
                LowX = CInt(TrueX)
                HighX = LowX + 1
                CenterX = LowX + 0.5
                LowY = CInt(TrueY)
                HighY = CInt(NextY)
                LowRemainder = LowY + 0.5 - TrueY
                LowWeight = 256 * (CenterX - TrueX) - CenterX + TrueX
                HighWeight = 255 - LowWeight
                HighRemainder = NextY - HighY + 0.5
                xa(1) = LowX
                ya(1) = LowY
                xa(2) = HighX
                ya(2) = LowY
                ya(3) = HighY
                xa(3) = LowX
                ya(4) = HighY
                xa(4) = HighX
                ' Each intensity is a row share between 0 and 1 times a column weight between 0
                ' and 255, so it fits in a byte.
                r(1) = CByte(LowRemainder * LowWeight)
                r(2) = CByte(LowRemainder * HighWeight)
                r(3) = CByte(HighRemainder * LowWeight)
                r(4) = CByte(HighRemainder * HighWeight)
                For A = 1 To 4
                    Colork = r(A)
                    X = xa(A)
                    Y = ya(A)
                    ' An intensity above 252 draws the pure colour. Otherwise the existing pixel
                    ' is blended per channel as (old × (255 − k) + colour × k) \ 256, e.g. k = 128
                    ' over black with red 255 gives 127.
                    If Colork > 252 Then
                        SetPixelV(m_hDC, X, Y, m_Color)
                    Else
                        OldColor = GetPixel(m_hDC, X, Y)
                        If OldColor <> 0 Then
                            Red2 = OldColor And 255
                            Green2 = (OldColor And 65280) \ &H100
                            Blue2 = (OldColor And &HFF0000) \ &H10000
                        Else
                            Red2 = 0
                            Green2 = 0
                            Blue2 = 0
                        End If
                        M = 255 - Colork
                        Redx = (M * Red2) + (Colork * Red)
                        Greenx = (M * Green2) + (Colork * Green)
                        Bluex = (M * Blue2) + (Colork * Blue)
                        NewColor = RGB(Redx \ &H100, Greenx \ &H100, Bluex \ &H100)
                        SetPixelV(m_hDC, X, Y, NewColor)
                    End If
                Next A
            Next i
        Next Theta
        EllipseGP = 1
    End Function
    ''' <summary>
    ''' Draws one arc of the ellipse around (x1, y1) between two angles in degrees, using the same 2
    ''' × 2 blending as EllipseGP but without mirroring. Selection doubles the step, giving sparser
    ''' points, and Thickness defaults to Thick. Always returns 1.
    ''' </summary>
    Public Function ArcGP(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal radiusX As Integer, ByVal radiusY As Integer, ByVal StartAngle As Single, ByVal StopAngle As Single, ByVal Color As Color, ByVal fIsSel As Boolean, Optional ByVal Thickness As cThickness = cThickness.Thick) As Integer
        Dim r(0 To 4) As Byte
        Dim xa(0 To 4) As Integer
        Dim ya(0 To 4) As Integer
        Dim NewColor As Integer
        Dim Green2 As Byte
        Dim Blue2 As Byte
        Dim Red2 As Byte
        Dim OldColor As Integer
        Dim A As Integer
        Dim Redx As Integer
        Dim Greenx As Integer
        Dim Bluex As Integer
        Dim M As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Colork As Integer
        Dim TrueX As Single
        Dim TrueY As Single
        Dim NextY As Single
        Dim LowX As Integer
        Dim HighX As Integer
        Dim LowY As Integer
        Dim HighY As Integer
        Dim CenterX As Single
        Dim LowRemainder As Single
        Dim HighRemainder As Single
        Dim LowWeight As Single
        Dim HighWeight As Single
        Dim MaxRadius As Integer
        Dim Spacing As Single
        Dim Temp As Single
        Dim TempY As Single
        Dim Theta As Single

        Dim SelectedPenFactor As Single

        If fIsSel Then
            SelectedPenFactor = 2
        Else
            SelectedPenFactor = 1
        End If

        m_hDC = hDC
        SetRGBComponents(Color)


        MaxRadius = radiusX
        If radiusY > radiusX Then MaxRadius = radiusY

        Spacing = GetPointSpacing(MaxRadius, Thickness) * SelectedPenFactor

        ' An arc that wraps past 0 degrees has its stop angle raised by 360, e.g. 300 to 60
        ' becomes 300 to 420.
        If StartAngle > StopAngle Then
            StopAngle = StopAngle + 360
        End If

        ' Put angles in standard range.
        StartAngle = 360 - StartAngle
        StopAngle = 360 - StopAngle
        LibMath.Swap(StopAngle, StartAngle)
        StartAngle = StartAngle * Rads
        StopAngle = StopAngle * Rads

        For Theta = StartAngle To StopAngle Step Spacing
            Temp = (radiusX) * Math.Cos(CDbl(Theta))
            TempY = (radiusY) * Math.Sin(CDbl(Theta))

            If Temp = Int(Temp) Then Temp = Temp + 0.001
            If TempY = Int(TempY) Then TempY = TempY + 0.001

            TrueX = Temp + x1 - 0.5
            TrueY = TempY + y1 - 0.5
            ' Draw the antialiased pixels around this point. The
            ' relative intensities of the four possible pixels
            ' depend on the fractional part of x and y.
            NextY = TrueY + 1
            LowX = CInt(TrueX)
            HighX = LowX + 1
            CenterX = LowX + 0.5
            LowY = CInt(TrueY)
            HighY = CInt(NextY)
            LowRemainder = LowY + 0.5 - TrueY
            LowWeight = 256 * (CenterX - TrueX) - CenterX + TrueX
            HighWeight = 255 - LowWeight
            HighRemainder = NextY - HighY + 0.5
            xa(1) = LowX
            ya(1) = LowY
            xa(2) = HighX
            ya(2) = LowY
            ya(3) = HighY
            xa(3) = LowX
            ya(4) = HighY
            xa(4) = HighX
            r(1) = CByte(LowRemainder * LowWeight)
            r(2) = CByte(LowRemainder * HighWeight)
            r(3) = CByte(HighRemainder * LowWeight)
            r(4) = CByte(HighRemainder * HighWeight)
            For A = 1 To 4
                Colork = r(A)
                X = xa(A)
                Y = ya(A)
                If Colork > 252 Then
                    SetPixelV(m_hDC, X, Y, m_Color)
                Else
                    OldColor = GetPixel(m_hDC, X, Y)
                    If OldColor <> 0 Then
                        Red2 = OldColor And 255
                        Green2 = (OldColor And 65280) \ &H100
                        Blue2 = (OldColor And &HFF0000) \ &H10000
                    Else
                        Red2 = 0
                        Green2 = 0
                        Blue2 = 0
                    End If
                    M = 255 - Colork
                    Redx = (M * Red2) + (Colork * Red)
                    Greenx = (M * Green2) + (Colork * Green)
                    Bluex = (M * Blue2) + (Colork * Blue)
                    NewColor = RGB(Redx \ &H100, Greenx \ &H100, Bluex \ &H100)
                    SetPixelV(m_hDC, X, Y, NewColor)
                End If
            Next A
        Next Theta
        ArcGP = 1
    End Function
    ''' <summary>
    ''' Returns the angle step between plotted points: the base value divided by the absolute
    ''' radius, or the base value itself for radius 0; e.g. Thin with radius 50 gives 1.068 / 50 ≈
    ''' 0.0214 radians. The Thick base is half the Thin one, so Thick plots twice as many points.
    ''' </summary>
    Private Function GetPointSpacing(ByRef Radius As Integer, ByRef Thickness As cThickness) As Single
        Dim TabVal As Single, Spacing As Single

        If Thickness = cThickness.Thick Then
            TabVal = 0.5340707F
        Else
            TabVal = 1.0681413F
        End If

        If Radius = 0 Then
            Spacing = TabVal
        Else
            If Radius < 0 Then
                Spacing = TabVal / (-Radius)
            Else 'Radius > 0
                Spacing = TabVal / Radius
            End If
        End If

        GetPointSpacing = Spacing
    End Function
    ''' <summary>
    ''' Resolves the colour through TranslateColour, keeps it in m_Color for solid pixels, and
    ''' splits it into the Red, Green and Blue fields used by the blend formulas, so it must run
    ''' before any blending in a drawing call. Black (0) gives zero components on either branch.
    ''' </summary>
    Public Sub SetRGBComponents(ByVal Color As Color)
        Color = System.Drawing.ColorTranslator.FromOle(TranslateColour(Color))
        m_Color = System.Drawing.ColorTranslator.ToOle(Color)

        If System.Drawing.ColorTranslator.ToOle(Color) Then
            Red = System.Drawing.ColorTranslator.ToOle(Color) And 255
            Green = (System.Drawing.ColorTranslator.ToOle(Color) \ &H100) And 255
            Blue = System.Drawing.ColorTranslator.ToOle(Color) \ &H10000
        Else
            Red = 0
            Green = 0
            Blue = 0
        End If
    End Sub
    ''' <summary>
    ''' Steps along the major axis with an error term, plotting the line pixel solid and shading the
    ''' two neighbours across the minor axis by how close the true line lies to each. A zero-length
    ''' line returns early with the default 0. Selection sets PenWidth to 2, which advances two
    ''' pixels per step on both axes.
    ''' </summary>
    Public Function LineGP(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal Color As Color, ByRef fIsSel As Boolean) As Integer
        Dim i As Integer
        Dim slope As Integer
        Dim dX As Integer
        Dim dY As Integer
        Dim ix As Integer
        Dim iy As Integer
        Dim remainder As Integer
        Dim ColorAlt As Integer
        Dim PenWidth As Integer

        On Error Resume Next
        If fIsSel Then
            PenWidth = 2
        Else
            PenWidth = 1
        End If

        m_hDC = hDC
        ' This value is replaced by SetRGBComponents below with the translated colour.
        m_Color = System.Drawing.ColorTranslator.ToOle(Color)

        dX = x2 - x1
        dY = y2 - y1

        ' ix and iy become the step directions, while dX and dY become absolute lengths.
        If dX < 0 Then
            dX = Math.Abs(dX)
            ix = -1
        Else
            ix = 1
        End If

        If dY < 0 Then
            dY = Math.Abs(dY)
            iy = -1
        Else
            iy = 1
        End If

        If dX + dY = 0 Then Exit Function

        SetRGBComponents(Color)

        ' For x-major lines, the pixels just before the start and just past the end are capped,
        ' straight ahead at 127 and diagonally at slope = 85 × dY \ dX, e.g. (0, 0) to (10, 4)
        ' gives 34.
        If dX > dY Then
            slope = 85 * dY \ dX
            PutPixelGP(x1 - ix, y1 - iy, slope)
            PutPixelGP(x1 - ix, y1, 127)
            PutPixelGP(x2 + ix, y2 + iy, slope)
            PutPixelGP(x2 + ix, y2, 127)
            ' remainder starts at half of dX, and ColorAlt is its share of 255, e.g. 5 of 10 gives
            ' 127. The neighbour toward the next row gets ColorAlt and the opposite one gets 255
            ' minus it; once remainder reaches dX the line moves to that row and the error is
            ' reduced by dX.
            remainder = dX \ 2
            For i = 0 To dX Step PenWidth
                SetPixelV(m_hDC, x1, y1, m_Color)
                ColorAlt = remainder * 255 \ dX
                PutPixelGP(x1, y1 - iy, 255 - ColorAlt)
                PutPixelGP(x1, y1 + iy, ColorAlt)
                remainder = remainder + dY
                If remainder >= dX Then
                    remainder = remainder - dX
                    y1 = y1 + PenWidth * iy
                End If
                x1 = x1 + PenWidth * ix
            Next i
        Else
            ' Same scheme with x and y exchanged, for lines where dY is at least dX.
            slope = 85 * dX \ dY
            PutPixelGP(x1 - ix, y1 - iy, slope)
            PutPixelGP(x1, y1 - iy, 127)
            PutPixelGP(x2 + ix, y2 + iy, slope)
            PutPixelGP(x2, y2 + iy, 127)
            remainder = dY \ 2
            For i = 0 To dY Step PenWidth
                SetPixelV(m_hDC, x1, y1, m_Color)
                ColorAlt = remainder * 255 \ dY
                PutPixelGP(x1 - ix, y1, 255 - ColorAlt)
                PutPixelGP(x1 + ix, y1, ColorAlt)
                remainder = remainder + dX
                If remainder >= dY Then
                    remainder = remainder - dY
                    x1 = x1 + PenWidth * ix
                End If
                y1 = y1 + PenWidth * iy
            Next i
        End If

        LineGP = 1
    End Function
    'ajoitus huom. (15 mai 2007) : oli Pen pComp d'inscrire dans Color.
    'La fonction PenToColorRef convertissait Pen en Comp. Pen n'est plus necessaire.
    '
    Private Sub PutPixelGP(ByVal X As Integer, ByVal Y As Integer, ByVal Strength As Integer)
        If Strength > 252 Or m_Color = m_Backcolor Then
            SetPixelV(m_hDC, X, Y, m_Color)
            Exit Sub
        End If

        Dim NewColor As Integer
        Dim OldColor As Integer
        Dim NewRed As Integer
        Dim NewGreen As Integer
        Dim NewBlue As Integer
        Dim OldRed As Integer
        Dim OldGreen As Integer
        Dim OldBlue As Integer

        OldColor = GetPixel(m_hDC, X, Y)
        If OldColor <> 0 Then
            OldRed = OldColor And 255
            OldGreen = (OldColor And 65280) \ &H100
            OldBlue = (OldColor And &HFF0000) \ &H10000
        End If

        Dim Background As Integer
        Background = 255 - Strength
        NewRed = (Background * OldRed) + (Strength * Red)
        NewGreen = (Background * OldGreen) + (Strength * Green)
        NewBlue = (Background * OldBlue) + (Strength * Blue)

        NewColor = RGB(NewRed \ &H100, NewGreen \ &H100, NewBlue \ &H100)
        SetPixelV(m_hDC, X, Y, NewColor)
    End Sub
End Class

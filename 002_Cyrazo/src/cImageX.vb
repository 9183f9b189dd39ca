' Converts BMP and WMF images to JPEG, PNG, GIF or TIFF files, and decodes PCX files into a
' PictureBox. The converters hand the source to LoadImageFromFile using the picture box image of a
' temporary FrmImageX and then save that image through GDI+. Each converter reports success only
' by whether the output file exists afterwards. PCX2BMP reads the 128-byte header with fGetWord as
' little-endian words and validates it. It then RLE-decodes the pixels into an ImageFile1 with
' DWORD-aligned rows, and RefreshPicture and DrawImage paint the result with StretchDIBits. The
' class-level bmi structure is rewritten by each DrawImage call and carries over between calls.
Option Strict Off
Option Explicit On

Imports System.Drawing.Graphics
Imports System.Drawing.Imaging
Imports VB = Microsoft.VisualBasic
Imports System.IO

Friend Class cImageX
	
	' Const for return values
	Const okey As Short = 0
	Const InputFileMissing As Short = - 1
	Const OutputFileAlreadyExists As Short = - 2
	''' <summary>
	''' Passed as the wUsage argument of StretchDIBits, telling GDI that the colour table in bmi
	''' holds literal RGB values rather than palette indices.
	''' </summary>
	Const DIB_RGB_COLORS As Short = 0 '  color table in RGBs
	
	' General stuff
	Dim strSource As String
	Dim strSource2 As String
	Dim strDestination As String
	
	' Private to the class
    Dim Img As ImageFile1
    ''' <summary>
    ''' Shared header and 256-entry colour table for StretchDIBits; DrawImage overwrites the header
    ''' fields it sets and every colour slot before each draw, while fields it never sets keep
    ''' whatever they held before.
    ''' </summary>
    Dim bmi As LibApi.BITMAPINFO_8
	
	' Const for PCX specific stuff
	Const PCXHeader1Length As Short = 128
	
	' PCX Structure only used internally
    Private Structure PCXHeader1
        Dim PCXFlag As Byte
        Dim PCXVersion As Byte
        Dim RunLengthEncode As Byte
        Dim BitsPerPixel As Byte
        Dim xStart As Short
        Dim yStart As Short
        Dim xEnd As Short
        Dim yEnd As Short
        Dim HorResolution As Short
        Dim VerResolution As Short
        ''' <summary>
        ''' Sixteen three-byte entries (indices 0 to 15), 48 bytes in all; PCX2BMP reads them to
        ''' advance through the header but decodes colours only from the trailing 256-entry palette.
        ''' </summary>
        <VBFixedArray(15)> Dim ColorMap() As IMyRGB1
        Dim Reserved As Byte
        ''' <summary>
        ''' Only 1 (8 bits per pixel with a palette) and 3 (24-bit colour) are accepted by PCX2BMP.
        ''' </summary>
        Dim NumPlanes As Byte
        ''' <summary>
        ''' Bytes per plane per scan line; it may exceed the image width, and the extra padding
        ''' bytes are decoded but never copied into the pixel buffer.
        ''' </summary>
        Dim BytesPerLine As Short
        Dim PaletteInterp As Short
        <VBFixedArray(57)> Dim AlsoReserved() As Byte

        ''' <summary>
        ''' The two arrays exist only after this ReDim, and their sizes fix how many bytes FileGet
        ''' consumes for them, so both IsPCX and PCX2BMP call this before reading.
        ''' </summary>
        Public Sub Initialize()
            ReDim ColorMap(15)
            ReDim AlsoReserved(57)
        End Sub
    End Structure
	
	' Private to the class
	Private Structure BITMAPFILEHEADER1
		Dim bfType As Short
		Dim bfSize As Integer
		Dim bfReserved1 As Short
		Dim bfReserved2 As Short
		Dim bfOffBits As Integer
	End Structure


    Private Structure BITMAPINFOHEADER1
        Dim biSize As Integer
        Dim biWidth As Integer
        Dim biHeight As Integer
        Dim biPlanes As Short
        Dim biBitCount As Short
        Dim biCompression As Integer
        Dim biSizeImage As Integer
        Dim biXPelsPerMeter As Integer
        Dim biYPelsPerMeter As Integer
        Dim biClrUsed As Integer
        Dim biClrImportant As Integer
    End Structure

    ''' <summary>
    ''' One entry of the header colour map, three bytes in red, green, blue order.
    ''' </summary>
    Private Structure IMyRGB1
        Dim r As Byte
        Dim G As Byte
        Dim b As Byte
    End Structure
	
		
	''' <summary>
	''' Decoded image handed from PCX2BMP to RefreshPicture: ImageBPP is 8 or 24, ImagePalette has
	''' 256 entries for 8-bit images and is Nothing for 24-bit ones, and ImageData rows start at
	''' index 1, each DibStride bytes apart.
	''' </summary>
	Private Structure ImageFile1
		Dim ImageWidth As Integer
		Dim ImageHeight As Integer
		Dim ImageBPP As Byte
        Dim ImagePalette() As modUpgradeFunctions.RGBQUAD
		Dim ImageData() As Byte
	End Structure

    ''' <summary>
    ''' lpBits is ByRef Byte, so passing one array element hands GDI the address of that element as
    ''' the start of the pixel block; DrawImage passes ImageData(1) for this reason.
    ''' </summary>
    Private Declare Function StretchDIBits Lib "gdi32" _
        (ByVal hdc As IntPtr, ByVal x As Integer, ByVal Y As Integer, ByVal dx As Integer, _
    ByVal dy As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal wSrcWidth As Integer, _
    ByVal wSrcHeight As Integer, ByRef lpBits As Byte, ByRef lpBitsInfo As LibApi.BITMAPINFO_8, _
    ByVal wUsage As Integer, ByVal dwRop As Integer) As Integer

    ''' <summary>
    ''' Returns False without doing anything when the source file is missing or the output name is
    ''' empty; otherwise the result is True only if the JPEG file exists once pSaveImage has
    ''' finished.
    ''' </summary>
    Public Function BMP2JPG(ByRef BMPFilename As String, ByRef JPGFilename As String, ByRef mIndex As Integer) As Boolean

        ' Converts a BMP image into a JPG image
        If (LibFileIO.IsFile(BMPFilename) = False) Or (Len(JPGFilename) = 0) Then
            Exit Function
        End If

        ' Quality comes from the settings entry at mIndex and is clamped to 0..100, so a stored
        ' 120 becomes 100 and -5 becomes 0.
        Dim JPGCompressQuality As Integer = oProp.Item(mIndex).JPGCompressQuality

        If JPGCompressQuality < 0 Then
            JPGCompressQuality = 0
        ElseIf JPGCompressQuality > 100 Then
            JPGCompressQuality = 100
        End If


        ' A single quality parameter is packed into EncoderParameters and applied when the image
        ' is saved with the codec returned for the MIME type image/jpeg.
        Dim myQualityParam As New EncoderParameter(Encoder.Quality, JPGCompressQuality)
        Dim myImageCodecInfo As ImageCodecInfo
        Dim myEncoderParameters As EncoderParameters
        myImageCodecInfo = GetEncoderInfo("image/jpeg")
        myEncoderParameters = New EncoderParameters(1)
        myEncoderParameters.Param(0) = myQualityParam

        ' pSaveImage catches and only prints its own exceptions, so the existence check below is
        ' the only way a failure reaches the caller.
        pSaveImage(BMPFilename, JPGFilename, myImageCodecInfo, myEncoderParameters)

        BMP2JPG = LibFileIO.IsFile(JPGFilename)


    End Function

    ''' <summary>
    ''' Same path as BMP2JPG, including the quality lookup and clamping; only the source file type
    ''' differs, and the loading is left to LoadImageFromFile.
    ''' </summary>
    Public Function WMF2JPG(ByRef WMFFilename As String, ByRef JPGFilename As String, ByRef mIndex As Integer) As Boolean

        ' Converts a WMF image into a JPG image
        If (LibFileIO.IsFile(WMFFilename) = False) Or (Len(JPGFilename) = 0) Then
            Exit Function
        End If

        Dim JPGCompressQuality As Integer = oProp.Item(mIndex).JPGCompressQuality

        If JPGCompressQuality < 0 Then
            JPGCompressQuality = 0
        ElseIf JPGCompressQuality > 100 Then
            JPGCompressQuality = 100
        End If


        Dim myQualityParam As New EncoderParameter(Encoder.Quality, JPGCompressQuality)
        Dim myImageCodecInfo As ImageCodecInfo
        Dim myEncoderParameters As EncoderParameters
        myImageCodecInfo = GetEncoderInfo("image/jpeg")
        myEncoderParameters = New EncoderParameters(1)
        myEncoderParameters.Param(0) = myQualityParam

        ' Any error during loading or encoding is swallowed inside pSaveImage and shows up here
        ' only as a False return.
        pSaveImage(WMFFilename, JPGFilename, myImageCodecInfo, myEncoderParameters)

        WMF2JPG = LibFileIO.IsFile(JPGFilename)


    End Function
    ''' <summary>
    ''' Loads the source into a hidden FrmImageX, clears the target path and saves with an explicit
    ''' codec and parameters; exceptions are written to the console rather than thrown, and the
    ''' Finally block disposes the image and the form on every path.
    ''' </summary>
    Private Sub pSaveImage(ByVal sBmpFile As String, ByVal sImageFile As String, ByVal imgCodec As ImageCodecInfo, ByVal encoderParams As EncoderParameters)

        Dim myImage As FrmImageX = Nothing
        Try

            myImage = New FrmImageX
            ' AutoSize lets the box adopt the size of the image LoadImageFromFile puts into it; 10
            ' by 10 is only the starting size.
            myImage.Picture1.AutoSize = True
            myImage.Picture1.Width = 10
            myImage.Picture1.Height = 10
            LoadImageFromFile(sBmpFile, myImage.Picture1.Image)
            ' The target is cleared before saving so that a file left from an earlier run is not
            ' counted as a new result by the caller's existence check.
            LibFileIO.DeleteFile(sImageFile)
            ' Backslashes are turned into the platform separator character before saving; only
            ' this overload rewrites the path.
            myImage.Picture1.Image.Save(sImageFile.Replace("\"c, IO.Path.DirectorySeparatorChar), imgCodec, encoderParams)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            ' The image is disposed separately from the form so that the bitmap loaded from the
            ' source file is released even when Save failed.
            If Not myImage Is Nothing Then
                If Not myImage.Picture1.Image Is Nothing Then
                    myImage.Picture1.Image.Dispose()
                End If
                myImage.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same lifecycle as the codec overload, but it saves with the default encoder for the given
    ''' format, passes no encoder parameters and uses the path exactly as given.
    ''' </summary>
    Private Sub pSaveImage(ByVal sBmpFile As String, ByVal sImageFile As String, ByVal imgFormat As ImageFormat)
        Dim myImage As FrmImageX = Nothing
        Try

            myImage = New FrmImageX
            myImage.Picture1.AutoSize = True
            myImage.Picture1.Width = 10
            myImage.Picture1.Height = 10
            LoadImageFromFile(sBmpFile, myImage.Picture1.Image)
            LibFileIO.DeleteFile(sImageFile)

            myImage.Picture1.Image.Save(sImageFile, imgFormat)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            If Not myImage Is Nothing Then
                If Not myImage.Picture1.Image Is Nothing Then
                    myImage.Picture1.Image.Dispose()
                End If
                myImage.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns False at once for a missing source or an empty output name; otherwise True only if
    ''' the PNG file exists after the save.
    ''' </summary>
    Public Function BMP2PNG(ByRef BMPFilename As String, ByRef PNGFilename As String) As Boolean

        ' Converts a BMP image into a PNG image
        If (LibFileIO.IsFile(BMPFilename) = False) Or (Len(PNGFilename) = 0) Then
            Exit Function
        End If

        pSaveImage(BMPFilename, PNGFilename, System.Drawing.Imaging.ImageFormat.Png)

        BMP2PNG = LibFileIO.IsFile(PNGFilename)


    End Function
    ''' <summary>
    ''' Returns False at once for a missing source or an empty output name; otherwise True only if
    ''' the GIF file exists after the save.
    ''' </summary>
    Public Function BMP2GIF(ByRef BMPFilename As String, ByRef GIFFilename As String) As Boolean

        ' Converts a BMP image into a GIF image
        If (LibFileIO.IsFile(BMPFilename) = False) Or (Len(GIFFilename) = 0) Then
            Exit Function
        End If

        pSaveImage(BMPFilename, GIFFilename, System.Drawing.Imaging.ImageFormat.Gif)

        BMP2GIF = LibFileIO.IsFile(GIFFilename)


    End Function
	
	''' <summary>
	''' Returns False at once for a missing source or an empty output name; otherwise True only if
	''' the TIFF file exists after the save.
	''' </summary>
	Public Function BMP2TIF(ByRef BMPFilename As String, ByRef TIFFilename As String) As Boolean
        ' Converts a BMP image into a TIFF image
        If (LibFileIO.IsFile(BMPFilename) = False) Or (Len(TIFFilename) = 0) Then
            Exit Function
        End If

        pSaveImage(BMPFilename, TIFFilename, System.Drawing.Imaging.ImageFormat.Tiff)

        BMP2TIF = LibFileIO.IsFile(TIFFilename)


    End Function
	
	''' <summary>
	''' Reads only the first two bytes with shared read access and returns True when the first one
	''' is 10; the version byte is read but not tested, so a version-3 file passes here even though
	''' PCX2BMP refuses it, and a missing file gives False.
	''' </summary>
	Public Function IsPCX(ByRef PcxFilename As String) As Boolean
		
		Dim PcxH As PCXHeader1
		Dim PCXNumber As Short
		
		If LibFileIO.IsFile(PcxFilename) = False Then
			Exit Function
		End If
		
        ' FreeFile supplies an unused file number, and the Finally block closes it even if a read
        ' fails.
        PCXNumber = FreeFile()
		FileOpen(PCXNumber, PcxFilename, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        PcxH.Initialize()
		Try
			FileGet(PCXNumber, PcxH.PCXFlag)
			FileGet(PCXNumber, PcxH.PCXVersion)
		Finally
			LibFileIO.FileClose(PCXNumber)
		End Try
		
		' It's not a PCX file so return false
		If PcxH.PCXFlag <> 10 Then
			IsPCX = False
		Else
			IsPCX = True
		End If
		
	End Function
    ''' <summary>
    ''' Decodes the file into Pic and returns True only after drawing; the output name must be
    ''' non-empty but only Pic receives pixels, and any runtime error, such as an index or overflow
    ''' error, jumps to PCXError, which closes the file if still open and returns False.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000")> _
        Public Function PCX2BMP(ByRef PcxFilename As String, ByRef BMPFilename As String, ByRef Pic As PictureBox) As Boolean
		Dim PcxH As PCXHeader1
		Dim counter As Integer
		Dim i As Integer
		Dim j As Integer
		Dim RowBytes As Integer
		Dim Palflag(768) As Byte
		Dim Idx As Integer
		Dim mData() As Byte
		Dim mPal() As Byte
		Dim PcxFile1 As ImageFile1
		Dim wmPCXNumber As Short
        Dim Rep As Integer
        Dim OutIdx As Integer
		Dim i_Repeat As Integer
		Dim PixIdx As Integer
		' Declared Long so that the stride-times-height product in the size check below cannot
		' overflow before it is compared.
		Dim DibStride As Long
		
		On Error GoTo PCXError
		
		PcxH.Initialize()
		If LibFileIO.IsFile(PcxFilename) = False Or Len(BMPFilename) = 0 Then
			Exit Function
		End If
		
		' Get the specific PCX information
		wmPCXNumber = FreeFile()
		FileOpen(wmPCXNumber, PcxFilename, OpenMode.Binary, OpenAccess.Read)
		FileGet(wmPCXNumber, PcxH.PCXFlag)
		FileGet(wmPCXNumber, PcxH.PCXVersion)
		FileGet(wmPCXNumber, PcxH.RunLengthEncode)
		FileGet(wmPCXNumber, PcxH.BitsPerPixel)
		' A word above 32767 does not fit these Short fields; the conversion error goes to
		' PCXError and the function returns False.
		PcxH.xStart = fGetWord(wmPCXNumber, True)
		PcxH.yStart = fGetWord(wmPCXNumber, True)
		PcxH.xEnd = fGetWord(wmPCXNumber, True)
		PcxH.yEnd = fGetWord(wmPCXNumber, True)
		PcxH.HorResolution = fGetWord(wmPCXNumber, True)
		PcxH.VerResolution = fGetWord(wmPCXNumber, True)
		FileGet(wmPCXNumber, PcxH.ColorMap)
		FileGet(wmPCXNumber, PcxH.Reserved)
		FileGet(wmPCXNumber, PcxH.NumPlanes)
		PcxH.BytesPerLine = fGetWord(wmPCXNumber, True)
		PcxH.PaletteInterp = fGetWord(wmPCXNumber, True)
		FileGet(wmPCXNumber, PcxH.AlsoReserved)
		
		' Only a first byte of 10 is accepted, and version 3 files are refused here.
		If PcxH.PCXFlag <> 10 Or PcxH.PCXVersion = 3 Then
			LibFileIO.FileClose(wmPCXNumber)
			Exit Function
		End If
		
		' Window bounds are inclusive, so xStart 0 and xEnd 639 give a width of 640.
		PcxFile1.ImageWidth = (PcxH.xEnd - PcxH.xStart) + 1
		PcxFile1.ImageHeight = (PcxH.yEnd - PcxH.yStart) + 1
		' One plane gives 8 and three planes give 24; a NumPlanes value above 31 makes the product
		' exceed a Byte, which raises an overflow caught by PCXError before the plane check below.
		PcxFile1.ImageBPP = CByte(PcxH.NumPlanes * 8)
        PcxFile1.ImagePalette = Nothing
		
		' Rejects empty or inverted windows, plane counts other than 1 or 3, lines too short for
		' the width, files holding no data after the header, and data too large for an
		' Integer-indexed buffer.
		If PcxFile1.ImageWidth <= 0 Or PcxFile1.ImageHeight <= 0 Or (PcxH.NumPlanes <> 1 And PcxH.NumPlanes <> 3) _
		    Or PcxH.BytesPerLine < PcxFile1.ImageWidth Or LOF(wmPCXNumber) <= PCXHeader1Length _
		    Or LOF(wmPCXNumber) - PCXHeader1Length > Integer.MaxValue Then
			LibFileIO.FileClose(wmPCXNumber)
			Exit Function
		End If
		
		' Rows handed to StretchDIBits are DWORD aligned
		DibStride = ((CLng(PcxFile1.ImageWidth) * PcxH.NumPlanes + 3) \ 4) * 4
		' The pixel buffer is indexed with Integer, so an image whose padded size reaches
		' Integer.MaxValue is refused.
		If DibStride * PcxFile1.ImageHeight >= Integer.MaxValue Then
			LibFileIO.FileClose(wmPCXNumber)
			Exit Function
		End If
		
		' Dim the array and read the whole bloody thing in
        ReDim mData(CInt(LOF(wmPCXNumber) - 128 - 1))
        FileGet(wmPCXNumber, mData)

        If PcxFile1.ImageBPP = 8 Then
            ' File positions are 1-based, so seeking to LOF - 768 and reading the 769-element
            ' Palflag takes the last 769 bytes: the marker byte followed by 768 palette bytes.
            Seek(wmPCXNumber, LOF(wmPCXNumber) - 768)
            FileGet(wmPCXNumber, Palflag)
            ' Without the marker value 12 the file is refused with no image drawn.
            If Palflag(0) <> 12 Then
                LibFileIO.FileClose(wmPCXNumber)
                Exit Function
            Else
                ReDim PcxFile1.ImagePalette(255)
                For counter = 0 To 255
                    ' Entry n takes its three colour bytes from Palflag(3n + 1) to Palflag(3n +
                    ' 3), so entry 1 comes from bytes 4, 5 and 6, just past the marker.
                    PcxFile1.ImagePalette(counter).rgbRed = Palflag(counter * 3 + 1)
                    PcxFile1.ImagePalette(counter).rgbGreen = Palflag(counter * 3 + 2)
                    PcxFile1.ImagePalette(counter).rgbBlue = Palflag(counter * 3 + 3)
                Next counter
            End If
        End If

        LibFileIO.FileClose(wmPCXNumber)
        ' Zero tells the PCXError handler that the file is already closed.
        wmPCXNumber = 0
		
		' Encoded bytes per scan line across all planes, for example 3 planes of 320 bytes give
		' 960.
		RowBytes = PcxH.NumPlanes * PcxH.BytesPerLine
		If PcxFile1.ImageBPP = 8 Then
            ' One element larger than the padded image because every write is offset by one;
            ' element 0 is never written, and DrawImage starts the bits at ImageData(1).
            ReDim PcxFile1.ImageData(CInt(DibStride * PcxFile1.ImageHeight))
            ' j (position within the line) and Idx (position in mData) both start at their default
            ' of 0; Idx carries across rows because the encoded stream is continuous, while j
            ' restarts for each row.
            For i = 0 To PcxFile1.ImageHeight - 1
                ' While this line is on this row 
                While (j < RowBytes) And (Idx <= UBound(mData))
                    ' Is the next two pixels the same ?
                    If (mData(Idx) And &HC0) = &HC0 Then
                        ' A byte with both top bits set starts a run whose length is its low six
                        ' bits and whose value is the next byte, so &HC3 followed by &H07 yields
                        ' three pixels of value 7.
                        i_Repeat = (mData(Idx) And &H3F)
                        ' A run is cut at the end of the line, so at j = 318 in a 320-byte line a
                        ' count of 5 becomes 2.
                        If (i_Repeat + j > RowBytes) Then
                            i_Repeat = (RowBytes - j)
                        End If
                        For counter = 0 To (i_Repeat - 1)
                            ' Columns at or beyond the image width are line padding and are
                            ' skipped instead of stored.
                            If (j + counter) < PcxFile1.ImageWidth Then PcxFile1.ImageData(i * DibStride + (j + counter) + 1) = mData(Idx + 1)
                        Next counter
                        ' After the For loop, counter equals i_Repeat, so j advances by the run
                        ' length; a count of 0 leaves j unchanged but still consumes both bytes.
                        j += counter
                        Idx += 2
                    Else
                        ' Any byte below &HC0 is a single literal pixel.
                        If j < PcxFile1.ImageWidth Then PcxFile1.ImageData(i * DibStride + j + 1) = mData(Idx)
                        j = j + 1
                        Idx = Idx + 1
                    End If
                End While
                j = 0
            Next i
        Else
            ' The 24-bit path first expands the whole stream into mPal without regard to rows,
            ' then rearranges the planes into interleaved pixels.
            OutIdx = 0
            ReDim PcxFile1.ImageData(CInt(DibStride * PcxFile1.ImageHeight))
            ' RowBytes times height plus one elements; a stream that expands past this raises an
            ' index error, which lands at PCXError and gives False.
            ReDim mPal(RowBytes * PcxFile1.ImageHeight)
            For counter = 0 To UBound(mData)
                If (mData(counter) And &HC0) = &HC0 Then
                    ' Same run encoding as the 8-bit path: low six bits are the count and the
                    ' following byte is the value.
                    i_Repeat = (mData(counter) And &H3F)
                    For Rep = 0 To i_Repeat - 1
                        mPal(OutIdx + Rep) = mData(counter + 1)
                    Next Rep
                    ' Skips the value byte here, and the For loop's own step then moves past it to
                    ' the next code byte.
                    counter = counter + 1
                    OutIdx = OutIdx + i_Repeat
                Else
                    mPal(OutIdx) = mData(counter)
                    OutIdx = OutIdx + 1
                End If
            Next counter
            PixIdx = 1
            For i = 0 To PcxFile1.ImageHeight - 1
                ' Each output row starts at its stride multiple plus the one-element offset used
                ' throughout ImageData.
                PixIdx = i * DibStride + 1
                For counter = 0 To PcxFile1.ImageWidth - 1
                    ' Each decoded line holds a red plane, then a green plane, then a blue plane,
                    ' each BytesPerLine long, and Idx points at the red sample; with BytesPerLine
                    ' 100, row 2 and column 5, red is at 605, green at 705 and blue at 805.
                    Idx = i * PcxH.BytesPerLine * 3 + counter
                    ' 24-bit DIB pixels are stored blue, green, red, so the blue plane is written
                    ' first.
                    PcxFile1.ImageData(PixIdx) = mPal(Idx + PcxH.BytesPerLine * 2)
                    PcxFile1.ImageData(PixIdx + 1) = mPal(Idx + PcxH.BytesPerLine)
                    PcxFile1.ImageData(PixIdx + 2) = mPal(Idx)
                    PixIdx = PixIdx + 3
                Next counter
            Next i
            mPal = Nothing
        End If
	 
		' The encoded data is no longer needed once ImageData is complete.
		mData = Nothing
		
        ' Replaces whatever image Pic showed with the decoded one.
        RefreshPicture(Pic, PcxFile1)
		
		PCX2BMP = True
		Exit Function
' Reached from any runtime error after On Error; wmPCXNumber is still nonzero only when the file
' was open at the time of the error.
PCXError: 
		If wmPCXNumber <> 0 Then LibFileIO.FileClose(wmPCXNumber)
		PCX2BMP = False
		
	End Function
	
    ''' <summary>
    ''' Disposes Pic's old image, sizes the box and a new bitmap to the decoded image, and gets a
    ''' GDI device context on that bitmap. DrawImage paints through that context, then the context
    ''' is released and the Graphics disposed.
    ''' </summary>
    Private Sub RefreshPicture(ByRef Pic As PictureBox, ByRef pImage As ImageFile1)

        If (Pic.Image IsNot Nothing) Then Pic.Image.Dispose()

        Pic.Width = pImage.ImageWidth
        Pic.Height = pImage.ImageHeight
        ' The bitmap gets the default GDI+ pixel format, and StretchDIBits converts the 8- or
        ' 24-bit source into it.
        Pic.Image = New Bitmap(pImage.ImageWidth, pImage.ImageHeight)
        Dim picGraphics As Graphics = Graphics.FromImage(Pic.Image)
        Dim hDC As IntPtr = picGraphics.GetHdc()

        DrawImage(hDC, pImage)

        Pic.Refresh()

        picGraphics.ReleaseHdc()
        picGraphics.Dispose()
    End Sub

    ''' <summary>
    ''' Fills bmi from the image and calls StretchDIBits once at the origin; exceptions are shown in
    ''' a message box and not rethrown, so PCX2BMP still reports True after a drawing failure.
    ''' </summary>
    Private Sub DrawImage(ByRef hDC As Integer, ByRef pImage As ImageFile1)
        Try
            ' 40 is the byte size of a BITMAPINFOHEADER, which GDI uses to recognise the header
            ' layout.
            bmi.bmiHeader.biSize = 40
            bmi.bmiHeader.biWidth = pImage.ImageWidth
            ' A negative height marks a top-down DIB, so the first row in ImageData is drawn at
            ' the top, matching PCX row order; a positive value would flip the picture vertically.
            bmi.bmiHeader.biHeight = -pImage.ImageHeight
            bmi.bmiHeader.biPlanes = 1
            bmi.bmiHeader.biBitCount = pImage.ImageBPP
            ' Zero means uncompressed RGB, whose rows GDI expects to be padded to four bytes,
            ' which is why PCX2BMP lays rows out with DibStride.
            bmi.bmiHeader.biCompression = 0

            ' Starts all zero, so 24-bit images, whose ImagePalette is Nothing, get an all-zero
            ' table.
            Dim pal(255) As modUpgradeFunctions.RGBQUAD

            If pImage.ImageBPP = 8 Then
                ' 1024 bytes is 256 entries of four bytes each, copying the whole ImagePalette
                ' into pal in one block.
                CopyMemory(VarPtr(pal, 0), VarPtr(pImage.ImagePalette, 0), 1024)
            End If

            ' BITMAPINFO_8 exposes its colour table as 256 separately named fields, so each index
            ' has to be routed to its own field through the Select Case.
            For x As Integer = 0 To 255
                Select Case x
                    Case 0 : bmi.bmiColors0 = pal(0)
                    Case 1 : bmi.bmiColors1 = pal(1)
                    Case 2 : bmi.bmiColors2 = pal(2)
                    Case 3 : bmi.bmiColors3 = pal(3)
                    Case 4 : bmi.bmiColors4 = pal(4)
                    Case 5 : bmi.bmiColors5 = pal(5)
                    Case 6 : bmi.bmiColors6 = pal(6)
                    Case 7 : bmi.bmiColors7 = pal(7)
                    Case 8 : bmi.bmiColors8 = pal(8)
                    Case 9 : bmi.bmiColors9 = pal(9)
                    Case 10 : bmi.bmiColors10 = pal(10)
                    Case 11 : bmi.bmiColors11 = pal(11)
                    Case 12 : bmi.bmiColors12 = pal(12)
                    Case 13 : bmi.bmiColors13 = pal(13)
                    Case 14 : bmi.bmiColors14 = pal(14)
                    Case 15 : bmi.bmiColors15 = pal(15)
                    Case 16 : bmi.bmiColors16 = pal(16)
                    Case 17 : bmi.bmiColors17 = pal(17)
                    Case 18 : bmi.bmiColors18 = pal(18)
                    Case 19 : bmi.bmiColors19 = pal(19)
                    Case 20 : bmi.bmiColors20 = pal(20)
                    Case 21 : bmi.bmiColors21 = pal(21)
                    Case 22 : bmi.bmiColors22 = pal(22)
                    Case 23 : bmi.bmiColors23 = pal(23)
                    Case 24 : bmi.bmiColors24 = pal(24)
                    Case 25 : bmi.bmiColors25 = pal(25)
                    Case 26 : bmi.bmiColors26 = pal(26)
                    Case 27 : bmi.bmiColors27 = pal(27)
                    Case 28 : bmi.bmiColors28 = pal(28)
                    Case 29 : bmi.bmiColors29 = pal(29)
                    Case 30 : bmi.bmiColors30 = pal(30)
                    Case 31 : bmi.bmiColors31 = pal(31)
                    Case 32 : bmi.bmiColors32 = pal(32)
                    Case 33 : bmi.bmiColors33 = pal(33)
                    Case 34 : bmi.bmiColors34 = pal(34)
                    Case 35 : bmi.bmiColors35 = pal(35)
                    Case 36 : bmi.bmiColors36 = pal(36)
                    Case 37 : bmi.bmiColors37 = pal(37)
                    Case 38 : bmi.bmiColors38 = pal(38)
                    Case 39 : bmi.bmiColors39 = pal(39)
                    Case 40 : bmi.bmiColors40 = pal(40)
                    Case 41 : bmi.bmiColors41 = pal(41)
                    Case 42 : bmi.bmiColors42 = pal(42)
                    Case 43 : bmi.bmiColors43 = pal(43)
                    Case 44 : bmi.bmiColors44 = pal(44)
                    Case 45 : bmi.bmiColors45 = pal(45)
                    Case 46 : bmi.bmiColors46 = pal(46)
                    Case 47 : bmi.bmiColors47 = pal(47)
                    Case 48 : bmi.bmiColors48 = pal(48)
                    Case 49 : bmi.bmiColors49 = pal(49)
                    Case 50 : bmi.bmiColors50 = pal(50)
                    Case 51 : bmi.bmiColors51 = pal(51)
                    Case 52 : bmi.bmiColors52 = pal(52)
                    Case 53 : bmi.bmiColors53 = pal(53)
                    Case 54 : bmi.bmiColors54 = pal(54)
                    Case 55 : bmi.bmiColors55 = pal(55)
                    Case 56 : bmi.bmiColors56 = pal(56)
                    Case 57 : bmi.bmiColors57 = pal(57)
                    Case 58 : bmi.bmiColors58 = pal(58)
                    Case 59 : bmi.bmiColors59 = pal(59)
                    Case 60 : bmi.bmiColors60 = pal(60)
                    Case 61 : bmi.bmiColors61 = pal(61)
                    Case 62 : bmi.bmiColors62 = pal(62)
                    Case 63 : bmi.bmiColors63 = pal(63)
                    Case 64 : bmi.bmiColors64 = pal(64)
                    Case 65 : bmi.bmiColors65 = pal(65)
                    Case 66 : bmi.bmiColors66 = pal(66)
                    Case 67 : bmi.bmiColors67 = pal(67)
                    Case 68 : bmi.bmiColors68 = pal(68)
                    Case 69 : bmi.bmiColors69 = pal(69)
                    Case 70 : bmi.bmiColors70 = pal(70)
                    Case 71 : bmi.bmiColors71 = pal(71)
                    Case 72 : bmi.bmiColors72 = pal(72)
                    Case 73 : bmi.bmiColors73 = pal(73)
                    Case 74 : bmi.bmiColors74 = pal(74)
                    Case 75 : bmi.bmiColors75 = pal(75)
                    Case 76 : bmi.bmiColors76 = pal(76)
                    Case 77 : bmi.bmiColors77 = pal(77)
                    Case 78 : bmi.bmiColors78 = pal(78)
                    Case 79 : bmi.bmiColors79 = pal(79)
                    Case 80 : bmi.bmiColors80 = pal(80)
                    Case 81 : bmi.bmiColors81 = pal(81)
                    Case 82 : bmi.bmiColors82 = pal(82)
                    Case 83 : bmi.bmiColors83 = pal(83)
                    Case 84 : bmi.bmiColors84 = pal(84)
                    Case 85 : bmi.bmiColors85 = pal(85)
                    Case 86 : bmi.bmiColors86 = pal(86)
                    Case 87 : bmi.bmiColors87 = pal(87)
                    Case 88 : bmi.bmiColors88 = pal(88)
                    Case 89 : bmi.bmiColors89 = pal(89)
                    Case 90 : bmi.bmiColors90 = pal(90)
                    Case 91 : bmi.bmiColors91 = pal(91)
                    Case 92 : bmi.bmiColors92 = pal(92)
                    Case 93 : bmi.bmiColors93 = pal(93)
                    Case 94 : bmi.bmiColors94 = pal(94)
                    Case 95 : bmi.bmiColors95 = pal(95)
                    Case 96 : bmi.bmiColors96 = pal(96)
                    Case 97 : bmi.bmiColors97 = pal(97)
                    Case 98 : bmi.bmiColors98 = pal(98)
                    Case 99 : bmi.bmiColors99 = pal(99)
                    Case 100 : bmi.bmiColors100 = pal(100)
                    Case 101 : bmi.bmiColors101 = pal(101)
                    Case 102 : bmi.bmiColors102 = pal(102)
                    Case 103 : bmi.bmiColors103 = pal(103)
                    Case 104 : bmi.bmiColors104 = pal(104)
                    Case 105 : bmi.bmiColors105 = pal(105)
                    Case 106 : bmi.bmiColors106 = pal(106)
                    Case 107 : bmi.bmiColors107 = pal(107)
                    Case 108 : bmi.bmiColors108 = pal(108)
                    Case 109 : bmi.bmiColors109 = pal(109)
                    Case 110 : bmi.bmiColors110 = pal(110)
                    Case 111 : bmi.bmiColors111 = pal(111)
                    Case 112 : bmi.bmiColors112 = pal(112)
                    Case 113 : bmi.bmiColors113 = pal(113)
                    Case 114 : bmi.bmiColors114 = pal(114)
                    Case 115 : bmi.bmiColors115 = pal(115)
                    Case 116 : bmi.bmiColors116 = pal(116)
                    Case 117 : bmi.bmiColors117 = pal(117)
                    Case 118 : bmi.bmiColors118 = pal(118)
                    Case 119 : bmi.bmiColors119 = pal(119)
                    Case 120 : bmi.bmiColors120 = pal(120)
                    Case 121 : bmi.bmiColors121 = pal(121)
                    Case 122 : bmi.bmiColors122 = pal(122)
                    Case 123 : bmi.bmiColors123 = pal(123)
                    Case 124 : bmi.bmiColors124 = pal(124)
                    Case 125 : bmi.bmiColors125 = pal(125)
                    Case 126 : bmi.bmiColors126 = pal(126)
                    Case 127 : bmi.bmiColors127 = pal(127)
                    Case 128 : bmi.bmiColors128 = pal(128)
                    Case 129 : bmi.bmiColors129 = pal(129)
                    Case 130 : bmi.bmiColors130 = pal(130)
                    Case 131 : bmi.bmiColors131 = pal(131)
                    Case 132 : bmi.bmiColors132 = pal(132)
                    Case 133 : bmi.bmiColors133 = pal(133)
                    Case 134 : bmi.bmiColors134 = pal(134)
                    Case 135 : bmi.bmiColors135 = pal(135)
                    Case 136 : bmi.bmiColors136 = pal(136)
                    Case 137 : bmi.bmiColors137 = pal(137)
                    Case 138 : bmi.bmiColors138 = pal(138)
                    Case 139 : bmi.bmiColors139 = pal(139)
                    Case 140 : bmi.bmiColors140 = pal(140)
                    Case 141 : bmi.bmiColors141 = pal(141)
                    Case 142 : bmi.bmiColors142 = pal(142)
                    Case 143 : bmi.bmiColors143 = pal(143)
                    Case 144 : bmi.bmiColors144 = pal(144)
                    Case 145 : bmi.bmiColors145 = pal(145)
                    Case 146 : bmi.bmiColors146 = pal(146)
                    Case 147 : bmi.bmiColors147 = pal(147)
                    Case 148 : bmi.bmiColors148 = pal(148)
                    Case 149 : bmi.bmiColors149 = pal(149)
                    Case 150 : bmi.bmiColors150 = pal(150)
                    Case 151 : bmi.bmiColors151 = pal(151)
                    Case 152 : bmi.bmiColors152 = pal(152)
                    Case 153 : bmi.bmiColors153 = pal(153)
                    Case 154 : bmi.bmiColors154 = pal(154)
                    Case 155 : bmi.bmiColors155 = pal(155)
                    Case 156 : bmi.bmiColors156 = pal(156)
                    Case 157 : bmi.bmiColors157 = pal(157)
                    Case 158 : bmi.bmiColors158 = pal(158)
                    Case 159 : bmi.bmiColors159 = pal(159)
                    Case 160 : bmi.bmiColors160 = pal(160)
                    Case 161 : bmi.bmiColors161 = pal(161)
                    Case 162 : bmi.bmiColors162 = pal(162)
                    Case 163 : bmi.bmiColors163 = pal(163)
                    Case 164 : bmi.bmiColors164 = pal(164)
                    Case 165 : bmi.bmiColors165 = pal(165)
                    Case 166 : bmi.bmiColors166 = pal(166)
                    Case 167 : bmi.bmiColors167 = pal(167)
                    Case 168 : bmi.bmiColors168 = pal(168)
                    Case 169 : bmi.bmiColors169 = pal(169)
                    Case 170 : bmi.bmiColors170 = pal(170)
                    Case 171 : bmi.bmiColors171 = pal(171)
                    Case 172 : bmi.bmiColors172 = pal(172)
                    Case 173 : bmi.bmiColors173 = pal(173)
                    Case 174 : bmi.bmiColors174 = pal(174)
                    Case 175 : bmi.bmiColors175 = pal(175)
                    Case 176 : bmi.bmiColors176 = pal(176)
                    Case 177 : bmi.bmiColors177 = pal(177)
                    Case 178 : bmi.bmiColors178 = pal(178)
                    Case 179 : bmi.bmiColors179 = pal(179)
                    Case 180 : bmi.bmiColors180 = pal(180)
                    Case 181 : bmi.bmiColors181 = pal(181)
                    Case 182 : bmi.bmiColors182 = pal(182)
                    Case 183 : bmi.bmiColors183 = pal(183)
                    Case 184 : bmi.bmiColors184 = pal(184)
                    Case 185 : bmi.bmiColors185 = pal(185)
                    Case 186 : bmi.bmiColors186 = pal(186)
                    Case 187 : bmi.bmiColors187 = pal(187)
                    Case 188 : bmi.bmiColors188 = pal(188)
                    Case 189 : bmi.bmiColors189 = pal(189)
                    Case 190 : bmi.bmiColors190 = pal(190)
                    Case 191 : bmi.bmiColors191 = pal(191)
                    Case 192 : bmi.bmiColors192 = pal(192)
                    Case 193 : bmi.bmiColors193 = pal(193)
                    Case 194 : bmi.bmiColors194 = pal(194)
                    Case 195 : bmi.bmiColors195 = pal(195)
                    Case 196 : bmi.bmiColors196 = pal(196)
                    Case 197 : bmi.bmiColors197 = pal(197)
                    Case 198 : bmi.bmiColors198 = pal(198)
                    Case 199 : bmi.bmiColors199 = pal(199)
                    Case 200 : bmi.bmiColors200 = pal(200)
                    Case 201 : bmi.bmiColors201 = pal(201)
                    Case 202 : bmi.bmiColors202 = pal(202)
                    Case 203 : bmi.bmiColors203 = pal(203)
                    Case 204 : bmi.bmiColors204 = pal(204)
                    Case 205 : bmi.bmiColors205 = pal(205)
                    Case 206 : bmi.bmiColors206 = pal(206)
                    Case 207 : bmi.bmiColors207 = pal(207)
                    Case 208 : bmi.bmiColors208 = pal(208)
                    Case 209 : bmi.bmiColors209 = pal(209)
                    Case 210 : bmi.bmiColors210 = pal(210)
                    Case 211 : bmi.bmiColors211 = pal(211)
                    Case 212 : bmi.bmiColors212 = pal(212)
                    Case 213 : bmi.bmiColors213 = pal(213)
                    Case 214 : bmi.bmiColors214 = pal(214)
                    Case 215 : bmi.bmiColors215 = pal(215)
                    Case 216 : bmi.bmiColors216 = pal(216)
                    Case 217 : bmi.bmiColors217 = pal(217)
                    Case 218 : bmi.bmiColors218 = pal(218)
                    Case 219 : bmi.bmiColors219 = pal(219)
                    Case 220 : bmi.bmiColors220 = pal(220)
                    Case 221 : bmi.bmiColors221 = pal(221)
                    Case 222 : bmi.bmiColors222 = pal(222)
                    Case 223 : bmi.bmiColors223 = pal(223)
                    Case 224 : bmi.bmiColors224 = pal(224)
                    Case 225 : bmi.bmiColors225 = pal(225)
                    Case 226 : bmi.bmiColors226 = pal(226)
                    Case 227 : bmi.bmiColors227 = pal(227)
                    Case 228 : bmi.bmiColors228 = pal(228)
                    Case 229 : bmi.bmiColors229 = pal(229)
                    Case 230 : bmi.bmiColors230 = pal(230)
                    Case 231 : bmi.bmiColors231 = pal(231)
                    Case 232 : bmi.bmiColors232 = pal(232)
                    Case 233 : bmi.bmiColors233 = pal(233)
                    Case 234 : bmi.bmiColors234 = pal(234)
                    Case 235 : bmi.bmiColors235 = pal(235)
                    Case 236 : bmi.bmiColors236 = pal(236)
                    Case 237 : bmi.bmiColors237 = pal(237)
                    Case 238 : bmi.bmiColors238 = pal(238)
                    Case 239 : bmi.bmiColors239 = pal(239)
                    Case 240 : bmi.bmiColors240 = pal(240)
                    Case 241 : bmi.bmiColors241 = pal(241)
                    Case 242 : bmi.bmiColors242 = pal(242)
                    Case 243 : bmi.bmiColors243 = pal(243)
                    Case 244 : bmi.bmiColors244 = pal(244)
                    Case 245 : bmi.bmiColors245 = pal(245)
                    Case 246 : bmi.bmiColors246 = pal(246)
                    Case 247 : bmi.bmiColors247 = pal(247)
                    Case 248 : bmi.bmiColors248 = pal(248)
                    Case 249 : bmi.bmiColors249 = pal(249)
                    Case 250 : bmi.bmiColors250 = pal(250)
                    Case 251 : bmi.bmiColors251 = pal(251)
                    Case 252 : bmi.bmiColors252 = pal(252)
                    Case 253 : bmi.bmiColors253 = pal(253)
                    Case 254 : bmi.bmiColors254 = pal(254)
                    Case 255 : bmi.bmiColors255 = pal(255)
                End Select
            Next x

            ' Source and destination rectangles are the same size, so the image is drawn 1:1
            ' without scaling, reading pixels from ImageData(1) onward.
            StretchDIBits(hDC, 0, 0, pImage.ImageWidth, pImage.ImageHeight, 0, 0, pImage.ImageWidth, _
            pImage.ImageHeight, pImage.ImageData(1), bmi, DIB_RGB_COLORS, SRCCOPY)
        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Critical, "DrawImage")

        End Try
    End Sub

    ''' <summary>
    ''' Multiplies by a power of two, so lShift(18, 8) = 18 * 256 = 4608; the ^ result is a Double
    ''' converted back to Integer, and a result outside Integer range raises an overflow.
    ''' </summary>
    Private Function lShift(ByVal lValue As Integer, ByVal lNumberOfBitsToShift As Integer) As Integer
        'VB equivalent to C language << SHIFT operator
        '** If carry, you have big problems
        lShift = lValue * 2 ^ lNumberOfBitsToShift
    End Function

    ''' <summary>
    ''' Integer-divides by a power of two, discarding the remainder, so RShift(4660, 8) = 18.
    ''' </summary>
    Private Function RShift(ByVal lValue As Integer, ByVal lNumberOfBitsToShift As Integer) As Integer
        'VB equivalent to C language >> SHIFT operator
        RShift = CInt(lValue \ 2 ^ lNumberOfBitsToShift)
    End Function


    ''' <summary>
    ''' Reads two bytes from the current file position; with Intel True the first byte is low, so
    ''' &amp;H80 then &amp;H02 gives 640, and with Intel False the same bytes give &amp;H8002 =
    ''' 32770.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000")> _
        Private Function fGetWord(ByRef fNumber As Short, ByRef Intel As Boolean) As Integer

        Dim lngReturn As Integer

        ' Get the two bytes:
        ' lngA = Low order byte, lngB = High order
        ' for both Intel and 68000 (swapped) processors
        Dim lngA As Integer
        Dim lngB As Integer

        Dim bytLow As Byte
        Dim bytHigh As Byte

        FileGet(fNumber, bytLow)
        FileGet(fNumber, bytHigh)

        lngA = CInt(bytLow And &HFFS)
        lngB = CInt(bytHigh And &HFFS)

        ' Build the return number dependant
        ' on the processor type
        If Intel Then
            lngReturn = lngA + lShift(lngB, 8)
        Else
            lngReturn = lShift(lngA, 8) + lngB
        End If

        fGetWord = lngReturn


    End Function
    ''' <summary>
    ''' Reads four bytes; with Intel True the first byte is least significant, so 01 02 03 04 gives
    ''' &amp;H04030201, and with Intel False the first byte is most significant, giving
    ''' &amp;H01020304. A most significant byte of 128 or more pushes lShift beyond Integer range
    ''' and raises an overflow.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000")> _
        Private Function fGetLong(ByRef fNumber As Short, ByRef Intel As Boolean) As Integer

        Dim lngReturn As Integer

        ' Get the four bytes
        Dim lngA As Integer
        Dim lngB As Integer
        Dim lngC As Integer
        Dim lngD As Integer
        Dim bytLow As Byte
        Dim bytHigh As Byte
        Dim bytLow2 As Byte
        Dim bytHigh2 As Byte

        FileGet(fNumber, bytHigh)
        FileGet(fNumber, bytHigh2)
        FileGet(fNumber, bytLow)
        FileGet(fNumber, bytLow2)
        lngC = bytHigh And &HFFS
        lngD = bytHigh2 And &HFFS
        lngB = bytLow And &HFFS
        lngA = bytLow2 And &HFFS

        ' Build the return number dependant
        ' on the processor type
        If Intel Then
            lngReturn = lngC + lShift(lngD, 8) + lShift(lngB, 16) + lShift(lngA, 24)
        Else
            lngReturn = lngA + lShift(lngB, 8) + lShift(lngD, 16) + lShift(lngC, 24)
        End If

        fGetLong = lngReturn


    End Function
	
End Class

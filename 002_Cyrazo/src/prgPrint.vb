Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module prgPrint
    '-----------------------------------------------------------------------
    '   MetaFile conversions
    '-----------------------------------------------------------------------
    '
    '   ConvertAplFile:
    '       Process to convert APL data file in ROM bitmap formatted for
    '       printing purposes
    '   RTFMetafileBytes:
    '       Converts metafile into RTF bytes
    '
    'About conversions:
    '
    'Input APL file contains binary records, each record has
    'the AplData structure.

    '===================================================================================
    '   ConvertAplFile
    '   ConvType:       Conversion type
    '               0=convert to MetaFile, nMapMode applies
    '               1=convert to standard MetaFile, PowerPoint and WMF compatible
    '               2=convert to RTF file with metafile, MS Word compliant
    '               3=export to pcx, unsupported
    '               4=export to bmp, unsupported
    '   sAplFile:       Input APL to convert
    '   ScaleCm:        Scale factor (0.1=1/10)
    '   sExpFile:       File to save output data
    '   nMapMode:       Required mapping mode
    '   sTmpDir:        Optional temp dir
    '===================================================================================
    Public Function ConvertAplFile(ByRef ConvType As Short, ByRef sAplFile As String, ByRef ScaleCm As Single, ByRef sExpFile As String, Optional ByRef nMapMode As Integer = 8, Optional ByRef sTmpDir As String = Nothing) As Boolean
        Dim fIn As Short
        Dim iRecLen, iRec, NoRec As Integer
        Dim oFL As AplData, sTmpf As String
        Dim oX1, oY1, oX2, oY2, dX1, dY1, dX2, dY2, Boost As Single
        Dim oClr, oPaX As Short
        Dim iSave, iClrSave As Short
        Dim PenStyle, PenWidth As Integer
        Dim MFH, nWidth, nHeight, fr As Integer
        Dim TmpDC As Integer, TextE As Integer
        Dim PicWidth, PicHeight, PicExt As Single
        Dim ptrName As String
        Dim RtfScale As Single
        Dim SizeThings As Win.Size
        Dim hFileRead As Integer
        Dim StartPixelXcm, StartPixelYcm As Single
        Dim StartPixelYtwips, StartPixelX, StartPixelY, StartPixelXtwips As Single
        Dim hFile, cBytesRead As Integer
        Dim hGlobal, ptrGlobal As Integer
        Dim Res0 As Integer, FN2 As Short, fRes As Boolean
        Dim lScale As Single, TmpDir As String

        On Error GoTo ErrHandler

        If Not LibFileIO.IsFile(sAplFile) Or Len(sAplFile) = 0 Then Exit Function

        'Set temp directory
        If Len(sTmpDir) <> 0 Then
            TmpDir = LibFileIO.DeNormalizePath(sTmpDir)
        Else
            TmpDir = Nothing
        End If

        'Set scale default value
        If ScaleCm <= 0 Then ScaleCm = 1
        '--------------------
        ' Open file
        '--------------------
        fIn = FreeFile()
        FileOpen(fIn, sAplFile, OpenMode.Binary)
        iRecLen = Len(oFL)
        ' The file is read as whole AplData records of four Singles and two Shorts, 20 bytes
        ' each. CInt rounds, so a partial trailing record can still be counted.
        NoRec = CInt(LOF(fIn) / iRecLen)
        ' A file holding only the boundary record has nothing to draw. It returns False, as
        ' every early exit in this function does.
        If NoRec <= 1 Then
            LibFileIO.FileClose(fIn)
            Exit Function
        End If

        PenStyle = 0        'solid black
        iSave = 1
        iClrSave = 0
        '--------------------------
        '
        ' repeat for each record
        ' First record must be boundary of entire drawing
        '
        For iRec = 1 To NoRec
            ' FileGet positions are 1-based byte offsets, so record 3 starts at byte 41.
            FileGet(fIn, oFL, (iRec - 1) * iRecLen + 1)
            dX1 = oFL.ax1 : dY1 = oFL.ay1
            dX2 = oFL.ax2 : dY2 = oFL.ay2
            oClr = oFL.aClr : oPaX = oFL.aPax

            If iRec = 1 Then
                'Boundary record
                oX1 = dX1 : oY1 = dY1
                oX2 = dX2 : oY2 = dY2

                SwapSingle(oX1, oY1, oX2, oY2)

                ' Zero-width or zero-height bounds are widened by 1 so the divisions below
                ' never divide by zero.
                If oX1 = oX2 Then oX2 = oX1 + 1
                If oY1 = oY2 Then oY2 = oY1 + 1

                'Output data dimension
                PicWidth = Int(ScaleCm * (oX2 - oX1) * TwipsPerCm)
                If PicWidth = 0 Then PicWidth = 1
                PicHeight = Int(ScaleCm * (oY2 - oY1) * TwipsPerCm)
                If PicHeight = 0 Then PicHeight = 1

                RtfScale = ScaleCm * TwipsPerCm
                If RtfScale = 0 Then RtfScale = 1

                ' The ratio of the truncated width to the exact width is at most 1, so the
                ' extents below shrink to match the whole-twip picture. For example, a span of
                ' 10.0005 cm at scale 1 gives 5670.28 twips, PicWidth 5670 and a ratio of
                ' about 0.99995.
                Boost = PicWidth / ((oX2 - oX1) * RtfScale)
                lScale = PicHeight / ((oY2 - oY1) * RtfScale)

                ' Both extents are rescaled before the second SwapSingle, so the origin
                ' computed below lines up with the truncated picture size.
                PicExt = (oY2 - oY1) * lScale
                oY2 = oY1 + PicExt

                PicExt = (oX2 - oX1) * Boost
                oX2 = oX1 + PicExt

                SwapSingle(oX1, oY1, oX2, oY2)

                '--------------------------------------------------------------
                ' Create MetaFile
                '--------------------------------------------------------------
                StartPixelXcm = oX1 * RtfScale
                ' The origin is taken at the top edge, oY2, because the picture's y axis grows
                ' downward. Drawing Y values are flipped against this origin below.
                StartPixelYcm = oY2 * RtfScale

                ptrName = Nothing
                ' A Nothing file name makes a memory metafile, which is later read back with
                ' GetMetaFileBitsEx.
                MFH = LibApi.CreateMetaFile(ptrName)
                ' The default of 8 is MM_ANISOTROPIC, which lets the window extent set below
                ' define the logical size.
                LibApi.SetMapMode(MFH, nMapMode)
                nWidth = CInt(PicWidth)
                nHeight = CInt(PicHeight)
                '
                ' set size in x and y
                LibApi.SetWindowExtEx(MFH, nWidth, nHeight, SizeThings)
                '
                ' set up pens to draw lines
                PenWidth = 1
                TmpDC = 0
                TextE = LibApi.CreatePen(PenStyle, PenWidth, TmpDC)
                Res0 = LibApi.SelectObject(MFH, TextE)
                LibApi.DeleteObject(TextE)
            Else
                ' Record 2 always builds a pen, whatever the saved values, so the first line
                ' drawn uses this record's colour and width rather than the initial black pen.
                If (iSave <> oPaX) Or (iClrSave <> oClr) Or (iRec = 2) Then
                    ' A width of 0 is drawn as 1. The comparison above uses the raw value, so
                    ' a record width of 0 still counts as a change while iSave is 1.
                    If oPaX = 0 Then oPaX = 1
                    iClrSave = oClr : iSave = oPaX
                    ' if pen attributes change, make a new pen
                    PenWidth = oPaX
                    ' The palette entry resolved here is passed to CreatePen as the pen
                    ' colour.
                    TmpDC = oProp(o_index).GetPalColorHdc(iClrSave)
                    TextE = LibApi.CreatePen(PenStyle, PenWidth, TmpDC)
                    Res0 = LibApi.SelectObject(MFH, TextE)
                    LibApi.DeleteObject(TextE)
                End If

                StartPixelX = dX1 * RtfScale - StartPixelXcm
                ' Coordinates are converted to twips relative to the picture origin. With
                ' scale 1 and origin x 2 cm, a point at x 5 cm lands at 5*567-2*567 = 1701
                ' twips.
                StartPixelY = StartPixelYcm - dY1 * RtfScale
                StartPixelXtwips = dX2 * RtfScale - StartPixelXcm
                StartPixelYtwips = StartPixelYcm - dY2 * RtfScale

                LibApi.MoveToEx(MFH, CInt(StartPixelX), CInt(StartPixelY), 0)
                LibApi.LineTo(MFH, CInt(StartPixelXtwips), CInt(StartPixelYtwips))
            End If
        Next iRec
        '--------------------
        LibFileIO.FileClose(fIn)
        '
        ' close metafile work area
        hFileRead = LibApi.CloseMetaFile(MFH)
        ' Called with a zero buffer, this returns the byte size of the metafile bits. The same
        ' size sizes the buffer below.
        cBytesRead = LibApi.GetMetaFileBitsEx(hFileRead, 0, 0)
        If cBytesRead = 0 Then Exit Function

        '--------------------------------------------------------------------
        ' MetaFile conversion
        '--------------------------------------------------------------------
        Select Case ConvType
            Case 0      'MetaFile (standard only)
                ' This branch never uses sExpFile.
                Return MetafileCopy(hFileRead, nWidth, nHeight, nMapMode, 0)
            Case 1      'MetaFile (standard only) PowerPoint
                If Len(sExpFile) = 0 Then Exit Function
                ' The old file is deleted first so that IsFile reports only this run's output.
                LibFileIO.DeleteFile(sExpFile)
                SaveTheMetafile(sExpFile, hFileRead, nWidth, nHeight, 8)
                Return LibFileIO.IsFile(sExpFile)
            Case 2      'Cheap RTF
                If Len(sExpFile) = 0 Then Exit Function
                '--------------------
                ' Save the metafile
                '--------------------
                ' Get temporary file
                ptrName = "~gv"
                sTmpf = LibGen.GetTempFile(ptrName, TmpDir)
                LibFileIO.DeleteFile(sTmpf)
                '--------------------
                ' Save the metafile
                fr = LibApi.lcreat(sTmpf, 0)
                hFile = LibApi.lopen(sTmpf, 2)
                If hFile <= 0 Then Exit Function
                ' &H42 requests movable, zero-initialised memory of exactly that size.
                hGlobal = LibApi.GlobalAlloc(&H42, cBytesRead)
                ptrGlobal = LibApi.GlobalLock(hGlobal)
                ' read the bits into the buffer
                LibApi.GetMetaFileBitsEx(hFileRead, cBytesRead, ptrGlobal)
                ' write the buffer to the file
                LibApi.hwrite(hFile, ptrGlobal, cBytesRead)
                LibApi.lclose(hFile)
                LibApi.lclose(fr)
                LibApi.GlobalUnlock(hGlobal)
                LibApi.GlobalFree(hGlobal)
                LibApi.DeleteMetaFile(hFileRead)
                '--------------------
                ' Convert metafile to rtf format
                LibFileIO.DeleteFile(sExpFile)
                FN2 = FreeFile()
                FileOpen(FN2, sExpFile, OpenMode.Binary)
                ' Only the picture group is written, with no RTF document header. PicWidth and
                ' PicHeight are already in twips.
                fRes = RtfMetafileBytes(FN2, sTmpf, PicWidth, PicHeight)
                FilePut(FN2, "\par")
                LibFileIO.FileClose(FN2)
                '
                LibFileIO.DeleteFile(sTmpf)
                ' If the conversion fails, the output is removed so the function returns
                ' False.
                If Not fRes Then LibFileIO.DeleteFile(sExpFile)
                '
                Return LibFileIO.IsFile(sExpFile)
            Case Else
                Exit Function
        End Select
' Any error lands here and returns False. The conversion has no partial success.
ErrHandler:
        If hFileRead = 0 Then
            LibFileIO.FileClose(fIn)
            If MFH <> 0 Then LibApi.DeleteMetaFile(LibApi.CloseMetaFile(MFH))
        End If
        Exit Function   '   do nothing
    End Function
    '===================================================================
    '   SavePictureToRTF
    '   sRTFFile:   Output RTF file name
    '   hPicDC:     DC of Metafile
    '   nWidth:     Width in pixels
    '   nHeight:    Height in pixels
    '   fRTFHeader: True to add complete RTF header
    '   fIsMetafile:True if bitmap is a metafile
    '   mIndex:     Font index
    '===================================================================
    Public Function SavePictureToRTF(ByRef sRTFFile As String, ByRef hPicDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByRef fRTFHeader As Boolean, ByRef fIsMetafile As Boolean, ByRef mIndex As Integer) As Boolean
        Dim rc, nWidthToInch, nHeightToInch, hMetaFile, hMetaFileScaled As Integer
        Dim PointWidth As Single, PointHeight As Single  'Width and height in twips
        Dim nBytes As Integer, MetaFileBits() As Byte, TempFile As String, TempFile2 As String
        Dim FNbytes As Short, FN2 As Short, fFailed As Boolean
        Dim strRTFPre As String, strRTFPre2 As String, strRTFPost As String
        Dim TempString As String, TempString2 As String
        Dim ASCIIMinute As String, ASCIIHour As String
        Dim ASCIIDay As String, ASCIIMonth As String, ASCIIYear As String

        On Error GoTo ErrHandler
        '----------------------------------------------------------------
        ' Convert to RTF
        '----------------------------------------------------------------
        ' Convert width and height to twips
        PointWidth = nWidth * TwipsPerPoint
        PointHeight = nHeight * TwipsPerPoint

        'Get temporary file
        TempFile2 = "~gv"
        TempFile = LibGen.GetTempFile(TempFile2, Nothing)
        LibFileIO.DeleteFile(TempFile)
        '
        ' Create the scaled metafile
        hMetaFileScaled = LibApi.CreateMetaFile(Nothing)
        rc = LibApi.SetMapMode(hMetaFileScaled, MM_ANISOTROPIC)
        '
        ' Convert width and height from inches to 8-TIPs
        nWidthToInch = CInt(PointWidth)
        nHeightToInch = CInt(PointHeight)
        '
        ' if the metafile came from the clipboard we're done. Set MM_ANISO mode
        ' and stretch blt it, setting width, height to 1" in 8-TIPs units.
        If Not fIsMetafile Then
            rc = LibApi.SetStretchBltMode(hMetaFileScaled, COLORONCOLOR)
            ' The bitmap is stretched from its pixel size to the twip-based size.
            rc = LibApi.StretchBlt(hMetaFileScaled, 0, 0, nWidthToInch, nHeightToInch, hPicDC, 0, 0, nWidth, nHeight, SRCCOPY)
        Else
            rc = LibApi.PlayMetaFile(hMetaFileScaled, hPicDC)
        End If
        hMetaFile = LibApi.CloseMetaFile(hMetaFileScaled)
        '
        ' Save the metafile bits in MetaFileBits() and get the header info
        nBytes = LibApi.GetMetaFileBitsEx(hMetaFile, 0, 0)
        '
        ' if we don't get back a buffer or can not get the bits, this routine is up the creek
        '
        If nBytes = 0 Or rc = 0 Then
            LibApi.DeleteMetaFile(hMetaFile)
            Exit Function
        End If
        ' The array is sized to exactly the byte count reported by the sizing call above.
        ReDim MetaFileBits(nBytes - 1)
        '
        ' This gets bits from the metafile
        '
        rc = LibApi.GetMetaFileBitsEx(hMetaFile, nBytes, VarPtr(MetaFileBits, 0))
        FNbytes = FreeFile()   'Used to save metafile
        '
        ' Save the metafile to disk
        '
        FileOpen(FNbytes, TempFile, OpenMode.Binary)
        FilePut(FNbytes, MetaFileBits)
        LibFileIO.FileClose(FNbytes)
        '
        ' free the metafile handle
        LibApi.DeleteMetaFile(hMetaFile)
        '----------------------------------------------------------------
        'Create RTF file
        FN2 = FreeFile()
        ' Deleting first avoids leaving stale bytes after the end of a shorter new file, since
        ' Binary mode writes over an existing file.
        LibFileIO.DeleteFile(sRTFFile)
        ' Open the file as a binary. The opening '{' goes first
        FileOpen(FN2, sRTFFile, OpenMode.Binary)
        'Write header
        If fRTFHeader Then
            'Set Font
            strRTFPre2 = VB6.Format(oProp(mIndex).FontCharset) : strRTFPre = "\fcharset" & strRTFPre2 & " "
            TempString = oProp(mIndex).FontName
            ASCIIHour = VB6.Format(Hour(TimeOfDay))
            ASCIIMinute = VB6.Format(Minute(TimeOfDay))
            ASCIIYear = VB6.Format(Year(Today))
            ASCIIMonth = VB6.Format(Month(Today))
            ASCIIDay = VB6.Format(DateAndTime.Day(Today))
            ' Creation and revision times are both stamped with the current local time.
            strRTFPost = "\yr" & ASCIIYear & "\mo" & ASCIIMonth & "\dy" & ASCIIDay & "\hr" & ASCIIHour & "\min" & ASCIIMinute
            TempString2 = "{\rtf1\ansi \deff0{\fonttbl{\f0\fmodern" & strRTFPre & TempString & ";}}"
            TempString2 = TempString2 & "{\colortbl;\red0\green0\blue0;\red0\green0\blue255;\red0\green255\blue255;"
            TempString2 = TempString2 & "\red0\green255\blue0;\red255\green0\blue255;\red255\green0\blue0;\red255\green255\blue0;\red255\green255\blue255;}"
            TempString2 = TempString2 & "{\stylesheet{\fs18 \snext0 Normal;}}{\info{\author R T}{\operator Cyrazo-software Cyrazo.DLL}"
            TempString2 = TempString2 & "{\creatim" & strRTFPost & "}"
            TempString2 = TempString2 & "{\revtim" & strRTFPost & "}{\version2}{\edmins7}"
            ' The page is A4 in twips: 11907 x 16840 is 210 x 297 mm at 567 twips per cm.
            ' Margins of 1134 and 1417 are 2 cm and 2.5 cm.
            TempString2 = TempString2 & "{\nofpages1}{\nofwords0}{\nofchars0}{\vern8351}}\paperw11907\paperh16840\margl1134\margr1134\margt1417\margb1134"
            ' \fs18 is a size of 9 points, because RTF font sizes are given in half points.
            TempString2 = TempString2 & "\widowctrl\ftnbj \sectd \linex0\headery709\footery709\colsx709\endnhere\pard\plain\qj\f0\fs18 \par"
            ' Save header
            FilePut(FN2, TempString2 & vbCrLf)
            '
        End If
        ' A failed conversion counts as a failed step.
        If Not RtfMetafileBytes(FN2, TempFile, PointWidth, PointHeight) Then fFailed = True
        ' The closing brace is written only when the header opened the document group.
        If fRTFHeader Then FilePut(FN2, "\par}")
        LibFileIO.FileClose(FN2)
        '
        'Delete temp files if any
        If fFailed Then LibFileIO.DeleteFile(sRTFFile)
        SavePictureToRTF = LibFileIO.IsFile(sRTFFile)
        LibFileIO.DeleteFile(TempFile)
        '
        Exit Function
' Resume Next carries on past any failing step, so later steps can run on missing temp files. The
' result is then False, and the partial RTF file is removed.
ErrHandler:
        fFailed = True
        Resume Next     'Do nothing
    End Function
    '==============================================================================
    '   RtfMetafileBytes
    '   fr2:    File to which write metafile to RTF format
    '==============================================================================
    Public Function RtfMetafileBytes(ByRef fr2 As Short, ByRef tmpMetaf As String, ByRef PrXTwips As Single, ByRef PrYTwips As Single) As Boolean
        Dim fr3 As Short, BytesToWrite As Integer, MtfB1 As String, iLoop As Integer
        Dim TotByToWrite As Integer, BytesWrite As Integer
        Dim xTwips As Single, yTwips As Single
        Dim sInput() As Byte, sOutput() As Byte
        Const cTTtwips As Single = 1.76  'Deve fare \picwgoal = oltre a picwgoal=
        ' min(Screen.Tw, Screen.TwH)/2
        'Valore = 1.76 per ottenere buona corrispondenza

        On Error GoTo ErrorRtfMetafileBytes

        If Len(tmpMetaf) = 0 Then Exit Function
        If Not LibFileIO.IsFile(tmpMetaf) Then Exit Function

        'Metafiles are required Or PrinterDc w/ Win95/98
        yTwips = CInt(PrYTwips) : If yTwips = 0 Then yTwips = 1
        xTwips = CInt(PrXTwips) : If xTwips = 0 Then xTwips = 1

        'Create RTF bytes code of metafile
        'RTF codes
        MtfB1 = Nothing
        ' \wmetafile8 declares mapping mode 8. \picw and \pich give the size in twips.
        MtfB1 = MtfB1 & "{\pict\wmetafile8"
        MtfB1 = MtfB1 & "\picscalex100"
        MtfB1 = MtfB1 & "\picscaley100"
        MtfB1 = MtfB1 & "\picw" & Fnst(xTwips)
        MtfB1 = MtfB1 & "\pich" & Fnst(yTwips)
        ' The goal size is the twip size divided by 1.76 and truncated. 5670 twips gives 3221.
        MtfB1 = MtfB1 & "\picwgoal" & Fnst(Int(xTwips / cTTtwips))
        MtfB1 = MtfB1 & "\pichgoal" & Fnst(Int(yTwips / cTTtwips))
        MtfB1 = MtfB1 & "\picbpp1 " & vbCrLf
        FilePut(fr2, MtfB1)
        '
        'Convert metafile to RTF bytes
        fr3 = FreeFile()
        FileOpen(fr3, tmpMetaf, OpenMode.Binary)
        BytesToWrite = LOF(fr3)
        ' The metafile is copied in blocks of at most 15000 bytes. A 40000-byte file is
        ' written as 15000, 15000 and 10000 bytes, each followed by CRLF.
        BytesWrite = 15000
        iLoop = 1
        While BytesToWrite > 0
            If BytesToWrite > BytesWrite Then
                TotByToWrite = BytesWrite
            Else
                TotByToWrite = BytesToWrite
            End If
            ' The output holds two hex characters per input byte, so it is twice the block
            ' size.
            ReDim sInput(TotByToWrite - 1), sOutput(2 * TotByToWrite - 1)
            ' iLoop is the 1-based byte position of the next block in the temp file.
            FileGet(fr3, sInput, iLoop)
            '
            'Convert binary metafile To RTF
            BinToRtfHexBytes(sInput, sOutput, TotByToWrite)
            'Write data
            FilePut(fr2, sOutput)
            FilePut(fr2, vbCrLf)
            'Initialize vars
            iLoop = iLoop + TotByToWrite
            BytesToWrite = BytesToWrite - TotByToWrite
        End While
        Erase sInput
        LibFileIO.FileClose(fr3)
        'Add RTF closing characters
        MtfB1 = "}"
        ' This closes the \pict group opened above.
        FilePut(fr2, MtfB1)
        MtfB1 = Nothing
        Return True

' Any error returns False, and callers use that to discard the output.
ErrorRtfMetafileBytes:
        LibFileIO.FileClose(fr3)
        Return False
    End Function
    '==============================================================================
    '   PrintPLT 'HP PLT files
    '==============================================================================
    Public Sub PrintPlt(ByVal strFileName As String, ByVal strPrtName As String)
        Dim iFH1 As Short 'File handle
        Dim iFH2 As Short 'Output Handle
        Dim FileSize As Integer
        Dim iBlockCount As Short
        Dim iRemainder As Short
        Dim i As Short
        Dim IX As Short
        Dim iBufferSize As Short
        Dim sBuffer As String

        On Error GoTo ErrHandler

        'First get the file length
        iFH1 = FreeFile()
        FileOpen(iFH1, strFileName, OpenMode.Binary)
        FileSize = LOF(iFH1)

        'Next open the output file
        iFH2 = FreeFile()
        ' The output is written byte for byte to whatever path or port name is given.
        FileOpen(iFH2, strPrtName, OpenMode.Binary)

        'Loop Through output in 10000 byte blocks, then 1000 byte blocks.. down to single bytes
        iBufferSize = 10000
        For i = 1 To 5
            If i = 1 Then
                ' iBlockCount is a Short, so files over about 327 MB overflow here. The error
                ' handler closes the files and passes the error to the caller.
                iBlockCount = FileSize \ iBufferSize
                iRemainder = FileSize Mod iBufferSize
            Else
                iBlockCount = iRemainder \ iBufferSize
                iRemainder = iRemainder Mod iBufferSize
            End If
            'Print as many blocks as we can of this buffer size
            If iBufferSize > 1 Then
                For IX = 1 To iBlockCount
                    ' we can initialize sBuffer w/ a string space of length iBufferSize
                    ' 'new' saves runtime string operations
                    sBuffer = New String(" "c, iBufferSize)
                    FileGet(iFH1, sBuffer)
                    FilePut(iFH2, sBuffer)
                Next IX
            Else
                For IX = 1 To iBlockCount
                    sBuffer = New String(" "c, iBufferSize)
                    FileGet(iFH1, sBuffer)
                    FilePut(iFH2, sBuffer)
                Next IX
            End If
            iBufferSize = iBufferSize \ 10
        Next i

        'Close the files
        LibFileIO.FileClose(iFH1)
        LibFileIO.FileClose(iFH2)
        Exit Sub

ErrHandler:
        If iFH1 <> 0 Then LibFileIO.FileClose(iFH1)
        If iFH2 <> 0 Then LibFileIO.FileClose(iFH2)
        Throw Err.GetException()
    End Sub
    '------------------------------------------------------------------------------
    '   GetCyrazoPaperSize
    '           Give description/dimensions of a standard paper size
    '------------------------------------------------------------------------------
    Public Function GetCyrazoPaperSize(ByRef PaperSize As CyrazoPaperSize, ByRef pWidthMM As Single, ByRef pHeightMM As Single, ByRef pDescription As String) As Boolean
        ' Sizes are in millimetres, with inch-based sizes converted at 25.4 mm per inch.
        ' Letter is 8.5 in = 215.9 mm. An unknown value returns False and leaves the outputs
        ' unchanged.
        Select Case PaperSize
            Case CyrazoPaperSize.epsLetter
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Letter"
            Case CyrazoPaperSize.epsLetterSmall
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Letter Small"
            Case CyrazoPaperSize.epsTabloid
                pWidthMM = 279.4
                pHeightMM = 431.8
                pDescription = "Tabloid"
            ' Ledger is stored landscape, with width greater than height.
            Case CyrazoPaperSize.epsLedger
                pWidthMM = 431.8
                pHeightMM = 279.4
                pDescription = "Ledger"
            Case CyrazoPaperSize.epsLegal
                pWidthMM = 215.9
                pHeightMM = 355.6
                pDescription = "Legal"
            Case CyrazoPaperSize.epsStatement
                pWidthMM = 139.7
                pHeightMM = 215.9
                pDescription = "Statement"
            Case CyrazoPaperSize.epsExecutive
                pWidthMM = 190.5
                pHeightMM = 266.7
                pDescription = "Executive"
            Case CyrazoPaperSize.epsA3
                pWidthMM = 297
                pHeightMM = 420
                pDescription = "A3"
            Case CyrazoPaperSize.epsA4
                pWidthMM = 210
                pHeightMM = 297
                pDescription = "A4"
            Case CyrazoPaperSize.epsA4Small
                pWidthMM = 210
                pHeightMM = 297
                pDescription = "A4 Small"
            Case CyrazoPaperSize.epsA5
                pWidthMM = 148
                pHeightMM = 210
                pDescription = "A5"
            Case CyrazoPaperSize.epsB4
                pWidthMM = 250
                pHeightMM = 354
                pDescription = "B4"
            Case CyrazoPaperSize.epsB5
                pWidthMM = 182
                pHeightMM = 257
                pDescription = "B5"
            Case CyrazoPaperSize.epsFolio
                pWidthMM = 215.9
                pHeightMM = 330.2
                pDescription = "Folio"
            Case CyrazoPaperSize.epsQuarto
                pWidthMM = 215
                pHeightMM = 275
                pDescription = "Quarto"
            Case CyrazoPaperSize.eps10x14
                pWidthMM = 254
                pHeightMM = 355.6
                pDescription = "10 in. x 14 in."
            Case CyrazoPaperSize.eps11x17
                pWidthMM = 279.4
                pHeightMM = 431.8
                pDescription = "11 in. x 17 in."
            Case CyrazoPaperSize.epsNote
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Note"
            Case CyrazoPaperSize.epsEnv9
                pWidthMM = 98.425
                pHeightMM = 225.425
                pDescription = "Envelope #9"
            Case CyrazoPaperSize.epsEnv10
                pWidthMM = 104.775
                pHeightMM = 241.3
                pDescription = "Envelope #10"
            Case CyrazoPaperSize.epsEnv11
                pWidthMM = 114.3
                pHeightMM = 263.525
                pDescription = "Envelope #11"
            Case CyrazoPaperSize.epsEnv12
                pWidthMM = 114.3
                pHeightMM = 279.4
                pDescription = "Envelope #12"
            Case CyrazoPaperSize.epsEnv14
                pWidthMM = 127
                pHeightMM = 292.1
                pDescription = "Envelope #14"
            Case CyrazoPaperSize.epsCSheet
                pWidthMM = 431
                pHeightMM = 558
                pDescription = "C size sheet"
            Case CyrazoPaperSize.epsDSheet
                pWidthMM = 558
                pHeightMM = 863
                pDescription = "D size sheet"
            Case CyrazoPaperSize.epsESheet
                pWidthMM = 863
                pHeightMM = 1117
                pDescription = "E size sheet"
            Case CyrazoPaperSize.epsEnvDL
                pWidthMM = 110
                pHeightMM = 220
                pDescription = "Envelope DL"
            Case CyrazoPaperSize.epsEnvC3
                pWidthMM = 324
                pHeightMM = 458
                pDescription = "Envelope C3"
            Case CyrazoPaperSize.epsEnvC4
                pWidthMM = 229
                pHeightMM = 324
                pDescription = "Envelope C4"
            Case CyrazoPaperSize.epsEnvC5
                pWidthMM = 162
                pHeightMM = 229
                pDescription = "Envelope C5"
            Case CyrazoPaperSize.epsEnvC6
                pWidthMM = 114
                pHeightMM = 162
                pDescription = "Envelope C6"
            Case CyrazoPaperSize.epsEnvC65
                pWidthMM = 114
                pHeightMM = 229
                pDescription = "Envelope C65"
            Case CyrazoPaperSize.epsEnvB4
                pWidthMM = 250
                pHeightMM = 353
                pDescription = "Envelope B4"
            Case CyrazoPaperSize.epsEnvB5
                pWidthMM = 176
                pHeightMM = 250
                pDescription = "Envelope B5"
            ' Envelope B6 is stored landscape, with width greater than height.
            Case CyrazoPaperSize.epsEnvB6
                pWidthMM = 176
                pHeightMM = 125
                pDescription = "Envelope B6"
            Case CyrazoPaperSize.epsEnvItaly
                pWidthMM = 110
                pHeightMM = 230
                pDescription = "Envelope"
            Case CyrazoPaperSize.epsenvmonarch
                pWidthMM = 98.425
                pHeightMM = 190.5
                pDescription = "Envelope Monarch"
            Case CyrazoPaperSize.epsEnvPersonal
                pWidthMM = 92.075
                pHeightMM = 165.1
                pDescription = "Envelope"
            Case CyrazoPaperSize.epsFanfoldUS
                pWidthMM = 377.825
                pHeightMM = 279.4
                pDescription = "U.S. Standard Fanfold"
            Case CyrazoPaperSize.epsFanfoldStdGerman
                pWidthMM = 215.9
                pHeightMM = 304.8
                pDescription = "German Standard Fanfold"
            Case CyrazoPaperSize.epsFanfoldLglGerman
                pWidthMM = 215.9
                pHeightMM = 330.2
                pDescription = "German Legal Fanfold"
            Case CyrazoPaperSize.epsA0
                pWidthMM = 841
                pHeightMM = 1189
                pDescription = "841 mm x 1189 mm"
            Case CyrazoPaperSize.epsA1
                pWidthMM = 594
                pHeightMM = 841
                pDescription = "594 mm x 841 mm"
            Case CyrazoPaperSize.epsA2
                pWidthMM = 420
                pHeightMM = 594
                pDescription = "420 mm x 594 mm"
            ' A user-defined size returns True with zero dimensions, so callers must supply
            ' their own size.
            Case CyrazoPaperSize.epsUser
                pWidthMM = 0
                pHeightMM = 0
                pDescription = "User-defined"
            Case Else
                Exit Function
        End Select
        Return True
    End Function

    '=================================================================
    '   APL 'Advanced Plot Language data
    '=================================================================
    Private Structure AplData
        Dim ax1 As Single
        Dim ay1 As Single
        Dim ax2 As Single
        Dim ay2 As Single
        Dim aClr As Short
        Dim aPax As Short
    End Structure
    Private Structure BITMAP

        Dim bmType As Integer
        Dim bmWidth As Integer
        Dim bmHeight As Integer
        Dim bmWidthBytes As Integer
        Dim bmPlanes As Short
        Dim bmBitsPixel As Short
        Dim bmBits As Integer

    End Structure
    Private Structure BITMAPINFOHEADER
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
    Private Structure RGBQUAD
        Dim rgbBlue As Byte
        Dim rgbGreen As Byte
        Dim rgbRed As Byte
        Dim rgbReserved As Byte
    End Structure

    Private Const CBM_INIT As Integer = &H4
    Private Const DIB_RGB_COLORS As Short = 0       'color table in RGBs
    Private Const DIB_PAL_COLORS As Short = 1       'color table in palette indices
    Private Const TwipsPerPoint As Integer = 20
    Private Const TwipsPerInch As Integer = 1440
    ''' <summary>
    ''' 1440 / 2.54 is 566.93, so 567 is rounded. A 100 cm span comes out about 7 twips large.
    ''' </summary>
    Private Const TwipsPerCm As Integer = 567
    Public Const MMPerInch As Single = 25.4

End Module

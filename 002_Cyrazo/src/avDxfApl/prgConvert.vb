Option Explicit On
Option Strict Off
Imports System.Math
Imports Microsoft.VisualBasic
Imports Cyrazo.avDrawObjects
Imports Cyrazo.avMath
Imports Cyrazo.avGenUtilities
Imports Cyrazo.avGraphics
#If WITH_LABEL_NOTES_PACKAGE <> 1 Then
Namespace avDxfApl
'**********************************************************************
'       CODE : CONVERSIONS
'***********
Friend Module prgConvert
    Private Const TwipsPerPoint As Short = 20
    Private Const TwipsPerInch As Short = 1440
    ''' <summary>
    ''' 1440 twips per inch over 2.54 cm is 566.9, rounded to 567.
    ''' </summary>
    Private Const TwipsPerCm As Short = 567
    '*** TYPES

    Private Structure AplData
        ''' <summary>
        ''' Four Singles and two Shorts, 20 bytes; Len of this structure is the record stride, so
        ''' order and sizes must match PlotRecWrite.
        ''' </summary>
        Dim aX1 As Single
        Dim aY1 As Single
        Dim aX2 As Single
        Dim aY2 As Single
        Dim aClr As Short
        Dim aPax As Short
    End Structure

    Private Structure METARECORD
        Dim rdSize As Integer
        Dim rdFunction As Short
        <VBFixedArray(1)> Dim rdParm() As Short 'Starts at 0

        Public Sub Initialize()
            ReDim rdParm(1)
        End Sub
    End Structure

    Private Structure METAFILEPICT
        Dim mm As Integer
        Dim xExt As Integer
        Dim yExt As Integer
        Dim hMF As Integer
    End Structure

    Private Structure METAHEADER
        Dim mtType As Short
        Dim mtHeaderSize As Short
        Dim mtVersion As Short
        Dim mtSize As Integer
        Dim mtNoObjects As Short
        Dim mtMaxRecord As Integer
        Dim mtNoParameters As Short
    End Structure

    ''' <summary>
    ''' Orders each axis on its own, x1 with x2 and y1 with y2, so the min corner comes first.
    ''' </summary>
    Private Sub SwapSingle(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
        Dim z As Single
        If x1 > x2 Then
            z = x2
            x2 = x1
            x1 = z
        End If
        If y1 > y2 Then
            z = y2
            y2 = y1
            y1 = z
        End If
    End Sub
    ''' <summary>
    ''' Record 1 holds the drawing extent and only sets the window; lines are drawn from record 2
    ''' on. A UnitCm of zero or less becomes 1, in the caller's variable too since it is ByRef.
    ''' </summary>
    Public Function fConvertAplToWMF(ByRef sAplFile As String, ByRef sWMFFile As String, ByRef UnitCm As Single) As Boolean
        If sAplFile = CStr(Nothing) Then Exit Function
        If FnExist(sAplFile) = 1 Then Exit Function
        If UnitCm <= 0 Then UnitCm = 1
        '***** BUFFER DATA
        Dim mfhnd As Integer
        Dim ws As Win.Size
        Dim op As POINTAPI
        Dim nFile As Short
        nFile = FreeFile()
        FileOpen(nFile, sAplFile, OpenMode.Binary)
        Dim iRecLen As Integer
        Dim iRecNum As Integer
        Dim iData As Integer
        Dim aplrec As AplData
        Dim iPointsToTwipsScaleFactor As Single
        Dim xOffset As Single, yOffset As Single
        Dim xExtent As Integer, yExtent As Integer
        iRecLen = Len(aplrec)
        iRecNum = CInt(LOF(nFile) / iRecLen)
        If iRecNum <= 0 Then FileClose(nFile) : Exit Function
        ' From here a failed read or GDI call does not stop the conversion.
        On Error Resume Next
        Dim nWidth As Short
        Dim nStyle As Integer
        Dim nPenWidth As Short
        Dim nColor As Short

        ' Pen width in twips is (width - 1) * 15; width 3 gives 30, and width 1 gives 0, which GDI
        ' draws one pixel wide.
        nWidth = 15
        nStyle = 0 'BS_SOLID
        nPenWidth = 1
        nColor = 0

        For iData = 1 To iRecNum
            FileGet(nFile, aplrec, ((iData - 1) * iRecLen) + 1)
            Dim y2 As Single, y1 As Single, x2 As Single, x1 As Single
            Dim nColorFile As Short, nWidthFile As Short
            x1 = aplrec.aX1
            y1 = aplrec.aY1
            x2 = aplrec.aX2
            y2 = aplrec.aY2
            nColorFile = aplrec.aClr
            nWidthFile = aplrec.aPax

            If iData = 1 Then

                '     ******* DEFINE WINDOW AND VIEWPORT OF THE METAFILE ********
                Dim xwnd1 As Single, ywnd1 As Single
                Dim xwnd2 As Single, ywnd2 As Single
                Dim xvwprt As Single, yvwprt As Single
                Dim for1 As Single, for2 As Single
                xwnd1 = x1
                ywnd1 = y1
                xwnd2 = x2
                ywnd2 = y2
                SwapSingle(xwnd1, ywnd1, xwnd2, ywnd2)
                xwnd1 = xwnd1 - 1
                ywnd1 = ywnd1 - 1
                xwnd2 = xwnd2 + 1
                ywnd2 = ywnd2 + 1
                If xwnd1 = xwnd2 Then xwnd2 = xwnd1 + 1
                If ywnd1 = ywnd2 Then ywnd2 = ywnd1 + 1

                ' Example: UnitCm 1 and a padded span of 12 units gives Int(12 * 567) + 1 = 6805
                ' twips.
                xvwprt = Int(UnitCm * (xwnd2 - xwnd1) * TwipsPerCm) + 1
                yvwprt = Int(UnitCm * (ywnd2 - ywnd1) * TwipsPerCm) + 1

                '     ****************************************************************
                for1 = xvwprt
                for2 = yvwprt

                '     **************************************
                '     MULTIPLY TO CONVERT TO POINTS UNITS
                '     *******************************************

                'new scaling factor to use to convert points to twips
                Dim xdel As Single, ydel As Single
                Dim xscale As Single
                Dim yscale As Single
                Dim xdiv As Single
                Dim ydiv As Single
                Dim xvwprt1 As Single
                Dim yvwprt1 As Single

                iPointsToTwipsScaleFactor = (UnitCm * TwipsPerCm)
                'if points to twips scale factor = 0
                If iPointsToTwipsScaleFactor = 0 Then iPointsToTwipsScaleFactor = 1
                xdel = xwnd2 - xwnd1
                ydel = ywnd2 - ywnd1
                xscale = for1
                yscale = for2
                ' The +1 above makes xdiv slightly over 1, so the window right edge moves to match
                ' the viewport: 6805 / 567 = 12.0018 units instead of 12.
                xdiv = xscale / (xdel * iPointsToTwipsScaleFactor)
                ydiv = yscale / (ydel * iPointsToTwipsScaleFactor)
                yvwprt1 = ydel * ydiv
                ywnd2 = ywnd1 + yvwprt1
                xvwprt1 = xdel * xdiv
                xwnd2 = xwnd1 + xvwprt1
                'swap values so that x1 and y1 are the smaller ones
                SwapSingle(xwnd1, ywnd1, xwnd2, ywnd2)

                '   ****************************************************
                '   INITIALIZE THE METAFILE AND SET ITS MAP MODE
                '-----------------------------------------------------------

                '   SET_UP THE SCALE BETWEEN WINDOW UNITS AND TWIPS
                xOffset = xwnd1 * iPointsToTwipsScaleFactor
                ' Offsets use the left and top edges and Y is subtracted, so the top-left window
                ' corner maps to 0,0 and Y values grow downward.
                yOffset = ywnd2 * iPointsToTwipsScaleFactor
                mfhnd = CreateMetaFile(CStr(Nothing))
                ' Under MM_ANISOTROPIC the window extent set next governs scaling on both axes.
                SetMapMode(mfhnd, MM_ANISOTROPIC)

                '   SET THE WINDOW EXTENT OF THE METAFILE
                xExtent = CInt(xvwprt)
                yExtent = CInt(yvwprt)
                SetWindowExtEx(mfhnd, xExtent, yExtent, ws)
                '-------------------------------------------------------------------
                Dim ipw1 As Integer
                ipw1 = (nPenWidth - 1) * nWidth
                Dim ipen1 As Integer
                ipen1 = CreatePen(nStyle, ipw1, QBColor(nColor))
                Dim idummy As Integer
                idummy = SelectObject(mfhnd, ipen1)
                DeleteObject(ipen1)
            Else
                '   ONLY CHANGE PEN STYLE AND WIDTH AS REQUIRED
                '------------------------------------------------------------------
                If nPenWidth <> nWidthFile Or nColor <> nColorFile Then
                    If nWidthFile = 0 Then
                        nWidthFile = 1
                    End If
                    nColor = nColorFile
                    nPenWidth = nWidthFile
                    Dim idth As Integer
                    idth = (nPenWidth - 1) * nWidth
                    Dim ipen As Integer
                    ipen = CreatePen(nStyle, idth, QBColor(nColor))
                    'the idummy is a dummy variable
                    Dim idummy1 As Integer
                    idummy1 = SelectObject(mfhnd, ipen)
                    DeleteObject(ipen)
                End If
                Dim y1toWMFcoords As Integer, x1toWMFcoords As Integer
                Dim x2toWMFcoords As Integer, y2toWMFcoords As Integer
                'points are converted to twips
                x1toWMFcoords = CInt((x1 * iPointsToTwipsScaleFactor) - xOffset)
                y1toWMFcoords = CInt(yOffset - (y1 * iPointsToTwipsScaleFactor))
                x2toWMFcoords = CInt((x2 * iPointsToTwipsScaleFactor) - xOffset)
                y2toWMFcoords = CInt(yOffset - (y2 * iPointsToTwipsScaleFactor))
                MoveToEx(mfhnd, x1toWMFcoords, y1toWMFcoords, op)
                LineTo(mfhnd, x2toWMFcoords, y2toWMFcoords)
            End If
        Next
        FileClose(nFile)
        Dim mfh As Integer
        'close metafile
        mfh = CloseMetaFile(mfhnd)
        DeleteFile(sWMFFile)
        fConvertAplToWMF = SaveTheMetafile(sWMFFile, mfh, xExtent, yExtent, 8)
        DeleteMetaFile(mfh)
        fConvertAplToWMF = IsFile(sWMFFile)
    End Function
    ''' <summary>
    ''' Writes the placeable header, then the metafile replayed into a new memory metafile with
    ''' nMapMode and the given extent. On any error the file is deleted and False is returned.
    ''' </summary>
    Public Function SaveTheMetafile(ByRef sFilename As String, ByVal mfhnd As Integer, ByVal xExt As Integer, ByVal yExt As Integer, Optional ByRef nMapMode As Integer = 8) As Boolean

        Dim rc As Integer
        Dim Reclen As Integer
        Dim mfhAfterCopy As Integer
        Dim mfhAemf As Integer
        Dim bResult As Boolean
        Dim mh As METAFILEHEADER
        Dim ws As Win.Size
        Dim nFile As Short

        On Error GoTo cleanup1
        DeleteFile(sFilename)

        nFile = FreeFile()
        FileOpen(nFile, sFilename, OpenMode.Binary)

        '   *****************************************************
        'WRITE THE RECORD THAT IDENTIFIES IT AS A PLACEABLE METAFILE
        'ALL UNITS ARE SPECIFIED IN TWIPS

        '   **********************************************************************************
        '   WRITE A POPULATED METAFILEHEADER STRUCTURE AND CALCULATE ITS CHECKSUM
        '   **********************************************************************************
        mh.Key = &H9AC6CDD7  'KEY IDENTIFYING THE FILE AS A PLACEABLE METAFILE
        ' Handle, only 0 is an acceptable value in placeable metafiles
        mh.hMF = 0
        mh.bbox.Left = 0
        mh.bbox.Top = 0
        ' The bounding box fields are 16-bit, so extents above 32767 twips are clamped.
        If xExt >= &H7FFF Then
            mh.bbox.Right = &H7FFF
        Else
            mh.bbox.Right = CShort(xExt + 1)
        End If
        If yExt >= &H7FFF Then
            mh.bbox.Bottom = &H7FFF
        Else
            mh.bbox.Bottom = CShort(yExt + 1)
        End If

        ' 1440 units per inch makes each metafile unit one twip, so 567 units print as 1 cm.
        mh.inch = 1440

        ' Reserved
        mh.Reserved = 0

        ' Even XOR all the other fields in the file and assign
        ' this to the checksum
        mh.checksum = &H5711
        mh.checksum = mh.checksum Xor mh.bbox.Right
        mh.checksum = mh.checksum Xor mh.bbox.Bottom
        mh.checksum = mh.checksum Xor mh.inch

        FilePut(nFile, mh) 'write place abel record

        '
        '***********************************************************************************
        '   Create a memory metafile to copy the raw metafile bits into
        '***********************************************************************************

        mfhAemf = CreateMetaFile(CStr(Nothing))
        ' MapMode for the aemf--MapMode affects coordinate mapping
        SetMapMode(mfhAemf, nMapMode)

        '   **********************************************************************
        '   specify an extent for the WMF in the aemf coordinate system
        '   REPLAY THE GDI COMMANDS IN THE MEMORY WMF INTO THE aemf
        '   RETRIEVE THE ASSOCIATED BITS FROM THE aemf AND WRITE THEM TO THE
        '   PLACEABLE METAFILE
        '   **********************************************************************

        '   SET THE aemf's  METAFILE EXTENT
        rc = SetWindowExtEx(mfhAemf, xExt, yExt, ws)
        ' Play the WMF into the Aemf
        PlayMetaFile(mfhAemf, mfhnd)
        mfhAfterCopy = CloseMetaFile(mfhAemf)
        ' A size of 0 means the bits could not be read; the file is then deleted.
        Reclen = GetMetaFileBitsEx(mfhAfterCopy, 0, 0) ' Returns record length
        If Reclen = 0 Then
            bResult = True
        Else
            Dim buf(Reclen - 1) As Byte
            ' Returns bytes copied if successful
            rc = GetMetaFileBitsEx(mfhAfterCopy, Reclen, buf(0))
            If Reclen <> rc Then
                bResult = True
            Else
                FilePut(nFile, buf)
            End If
        End If
        FileClose(nFile)

        If (Not bResult) Then
            SaveTheMetafile = IsFile(sFilename)
        Else
            DeleteFile(sFilename)
        End If

        'ensure that all file handles are closed and deleted
        DeleteMetaFile(mfhAfterCopy)
        Exit Function
cleanup1:
        bResult = True
        Resume Next
    End Function
End Module
End Namespace
#End If

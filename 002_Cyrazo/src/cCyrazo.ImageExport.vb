' Implements the control's shapefile import, raster export, measurement, text-attribute lookup,
' block creation and copy methods. Add_SHP reads vertex data through avShpIO and turns it into
' points, polylines or filled shapes, with redraw, sxd translation and undo capture held back
' until all items exist. Each PrintToTIF, PrintToGIF, PrintToPNG and PrintToJPG renders through
' PrintTohDC into the Pic_Temp picture box, saves it as a temporary BMP and has cImageX convert it
' to the target format. GetPerimeter and GetArea read an item's vertex attributes through
' GetProperties and compute from their 1-based layout. Add_SHP and CopyItems report new items by
' comparing oHandleC.Handle before and after the work.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Returns False without changing any state when the control is not started, is disabled, or
    ''' either the .shp file or its .shx companion is missing, because those checks come before
    ''' BeforeAdd and the other flag changes. vItemProperties is used only if it holds a String
    ''' array; otherwise Nothing is passed as the properties of every new item. On success
    ''' vRetHandles receives an array whose slots 1..n hold the new handles in ascending order, with
    ''' slot 0 unused.
    ''' </summary>
    Public Function Add_SHP(ByRef sSHPFile As String, ByRef X As Single, ByRef Y As Single, ByRef Z As Single, ByRef vItemProperties As Object, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef vRetHandles As Object) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim sXFile As String

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If Not LibFileIO.IsFile(sSHPFile) Then Exit Function

        ' The .shx companion is found by replacing the extension of the .shp path, so both files
        ' must share a base name and folder.
        sXFile = LibFileIO.sTrimExt3(sSHPFile) & ".shx"
        If Not LibFileIO.IsFile(sXFile) Then Exit Function

        prgSxd4.CheckColorEtc(iClr, iWidth, iStyle, 0, iLayer, avIndex)

        Dim tFill As CyrazoFill_t
        tFill.iType = Fill_iType
        tFill.lHatchIndex = Fill_lHatchIndex
        tFill.iInForeColor = Fill_iInForeColor
        tFill.iInBackColor = Fill_iInBackColor
        tFill.sPattern = Fill_sPattern
        tFill.zOrder = Fill_zOrder
        tFill.lFlags = Fill_lFlags

        Dim tShpType As CyrazoShapeType
        tShpType = CyrazoShapeType.Any_s

        ' set up handle
        Dim lStartHandle As Integer
        Dim lEndHandle As Integer
        Dim lHandles() As Integer
        ' Snapshot of the handle counter before anything is added; every value above it up to the
        ' counter after the adds is treated as a new item.
        lStartHandle = oHandleC.Handle() ' these are two differnt handles

        fPauseNewUserItemsEvent = True
        Dim vProps() As String

        'This overrides vItemProperties
        If Not IsNothing(vItemProperties) Then
            ' VarType of a String array is the Array flag plus the String type code, so any other
            ' variant content leaves vProps unset.
            If VarType(vItemProperties) = VariantType.Array + VariantType.String Then
                vProps = vItemProperties
            End If
        End If

        ' BeforeAdd is matched by the AfterAdd at the end; every return path after this point
        ' reaches that call.
        BeforeAdd()

        Dim OldCursor As System.Windows.Forms.Cursor

        OldCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim oA As New avShpIO.cShpIO

        Dim nShpType As Short
        Dim vVerts As Object
        ' AddShapeFile fills vVerts with a flat Single array and nShpType with a type code; only
        ' codes 1 to 4 produce items below, and any other code makes the result False.
        fRet = oA.AddShapeFile(sSHPFile, X, Y, vVerts, nShpType)

        Dim fAutoRedraw As Boolean
        ' AutoRedraw is saved here and restored near the end so the many individual adds do not
        ' each trigger a redraw.
        fAutoRedraw = oPropC.AutoRedraw

        oPropC.AutoRedraw = False

        ' Pause translation of previous command to sxd
        oDimC.WriteTohDC = False

        ' Pause adding redo stuff until after undos and redos are lost.
        ' Clear out undone stuff.. return to top of undo stack
        oDimC.UndoPause = True


        If fRet Then

            ' For codes 1 and 2 the array holds one count n at index 0 followed by n x,y pairs,
            ' and each pair becomes a separate point at the caller's Z. For example [2, 1,1, 5,5]
            ' adds points (1,1) and (5,5).
            If nShpType = 1 Or nShpType = 2 Then

                Dim vCrds() As Single
                Dim nCrdIndex As Integer
                vCrds = vVerts
                nCrdIndex = 0
                Dim n As Integer
                n = vCrds(nCrdIndex)
                Dim fX() As Single
                ReDim fX(n)
                Dim fY() As Single
                ReDim fY(n)
                Dim fZ() As Single
                ReDim fZ(n)
                For j As Integer = 1 To n
                    nCrdIndex = nCrdIndex + 1
                    fX(j) = vCrds(nCrdIndex)
                    nCrdIndex = nCrdIndex + 1
                    fY(j) = vCrds(nCrdIndex)
                    oCyrazoC.Add_Point(fX(j), fY(j), Z, iClr, iWidth, iStyle, iLayer, vProps)
                    ' MainExplodeStr runs after each point so sxd entities exist for it before the
                    ' next add.
                    oModSxdC.MainExplodeStr()
                Next

            ElseIf nShpType = 3 Or nShpType = 4 Then

                Dim vCrds() As Single
                Dim nCrdIndex As Integer
                vCrds = vVerts
                nCrdIndex = 0

                Dim fX() As Single
                Dim fY() As Single
                Dim fZ() As Single
                ' For codes 3 and 4 the array is a run of blocks, each a count followed by that
                ' many x,y pairs, ended by a zero count. For [2, 0,0, 4,0, 0] the block reads
                ' indices 1 to 4, the index then steps to 5, finds 0 and the loop stops. A part
                ' with a zero count ends the run at that point.
                Do While vCrds(nCrdIndex) <> 0
                    Dim n As Integer
                    n = vCrds(nCrdIndex)
                    ' Arrays are re-dimensioned per part and filled from index 1, so slot 0 stays
                    ' zero and the adders see exactly n vertices in slots 1..n.
                    ReDim fX(n)
                    ReDim fY(n)
                    ReDim fZ(n)
                    For j As Integer = 1 To n
                        nCrdIndex = nCrdIndex + 1
                        fX(j) = vCrds(nCrdIndex)
                        nCrdIndex = nCrdIndex + 1
                        fY(j) = vCrds(nCrdIndex)
                        fZ(j) = Z
                    Next

                    If nShpType = 3 Then
                        oCyrazoC.Add_PolyLine(fX, fY, fZ, iClr, iWidth, iStyle, iLayer, vProps)
                    ElseIf nShpType = 4 Then
                        Dim lRet As Integer
                        ' Code 4 parts are tried as filled shapes using the fill built from the
                        ' Fill_ parameters and the Any_s shape type.
                        lRet = oCyrazoC.Add_Shape(fX, fY, fZ, tFill, vProps, _
                           iClr, iWidth, iStyle, iLayer, tShpType)

                        ' If we fail, create a polyline
                        If lRet = 0 Then
                            oCyrazoC.Add_PolyLine(fX, fY, fZ, iClr, iWidth, iStyle, iLayer, vProps)
                        End If
                    End If

                    ' make entities for sxd syncing
                    oModSxdC.MainExplodeStr()

                    ' Skips past the last y value so the index lands on the next part's count.
                    nCrdIndex = nCrdIndex + 1
                Loop


            Else
                ' shape is either a Point, MultiPoint (no vertices)
                ' or a PolyLineM or PolyLineZ with M or Z coords beyond 2D.
                ' In any case, forget it
                fRet = False
            End If
        End If


        ' Translation and undo recording are switched back on before PushToUndoLastObjects so the
        ' items added above are posted together.
        oDimC.WriteTohDC = True

        oDimC.UndoPause = False

        'Post the last items added to the undo stack
        oModSxdC.PushToUndoLastObjects()


        Cursor.Current = OldCursor

        If fRet Then

            lEndHandle = oHandleC.Handle()

            ' If the counter did not move, no item was created and the result is False even when
            ' the file was read. Example: start 10 and end 13 give an array of size 3; the loop
            ' writes 13 to slot 3, 12 to slot 2 and 11 to slot 1.
            If lEndHandle > lStartHandle Then
                ReDim lHandles(lEndHandle - lStartHandle)
                Dim i As Integer
                i = 0
                Dim j As Integer
                For j = lEndHandle - lStartHandle To 1 Step -1
                    i = i + 1
                    lHandles(j) = lEndHandle - i + 1
                Next j
                fRet = True
                ' VB6.CopyArray hands back a separate array, so later changes to lHandles do not
                ' reach the caller.
                vRetHandles = VB6.CopyArray(lHandles)

            Else
                fRet = False
            End If

        End If

        Add_SHP = fRet

        oPropC.AutoRedraw = fAutoRedraw

        AfterAdd()

        Exit Function

    End Function
    ''' <summary>
    ''' Exports the whole drawing path with no selection, zero extents and scale 1, forwarding to
    ''' the full overload.
    ''' </summary>
    Public Function PrintToTIF(ByRef sTIFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Dim fRet As Boolean
        Dim fSelected As Boolean
        Dim xMin, yMin As Single
        Dim xMax, yMax As Single
        Dim sScale As Single

        fSelected = False
        xMin = 0
        yMin = 0
        xMax = 0
        yMax = 0
        sScale = 1

        fRet = PrintToTIF(sTIFFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale)

        PrintToTIF = fRet

    End Function
    ''' <summary>
    ''' Renders the drawing at lWidth by lHeight into a temporary BMP and converts it to TIF,
    ''' returning the converter's result. The result is False when the control is not started, is
    ''' disabled, the path is empty, both sizes are zero, or PrintTohDC fails. fSelected, the
    ''' extents and sScale are passed by reference to PrintTohDC.
    ''' </summary>
    Public Function PrintToTIF(ByRef sTIFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim xOffset, yOffset As Integer
        ' The handler resumes at the statement after any failing one, so the hdc release, cursor
        ' restore and ClearTempPic further down still run after a runtime error.
        On Error GoTo PrintToTIF_Error
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If Len(sTIFFile) = 0 Then Exit Function

        'Make sure we don't exceed Screen limits
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)

        ' Don't let them start with 0
        If lWidth = 0 And lHeight = 0 Then Exit Function

        EraseZoomFiles()

        Dim sBMPFile As String


        Dim oIX As cImageX



        ' set temp pic box back color
        Pic_Temp.BackColor = BackColor
        ' set width and height
        Pic_Temp.Width = lWidth + 1
        ' The picture box is one pixel larger than the requested size in each direction, so 800 by
        ' 600 gives an 801 by 601 surface.
        Pic_Temp.Height = lHeight + 1

        ' Create the device context
        Dim newGraphics As System.Drawing.Graphics = GetGraphicsFromPictureBox(Me.Pic_Temp, BackColor)
        Dim hdcTemp As Integer = newGraphics.GetHdc.ToInt32

        Dim lBackColor As Integer
        ' The background fill uses the colour the control's own hdc maps BackColor to, so the
        ' image matches what the screen shows.
        lBackColor = prgSxd4.GethDCNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(BackColor))
        PrgRest.ColorCls(hdcTemp, Pic_Temp.Width, Pic_Temp.Height, lBackColor)

        ' BLOCK IMAGE CURSOR
        oDimC.NoCursorOn = True

        If PrintTohDC(hdcTemp, lWidth, lHeight, fSelected, xOffset, yOffset, xMin, yMin, xMax, yMax, sScale) Then

            ' Create tif file
            LibFileIO.DeleteFile(sTIFFile)


            ' Create bmp file
            sBMPFile = LibGen.GetTempFile("~gv", oDimC.sWorkDir)

            ' The hdc from GetHdc is released and the Graphics disposed on both branches, so each
            ' GetHdc is matched by one ReleaseHdc before the picture box's image is saved or
            ' reused.
            newGraphics.ReleaseHdc()
            newGraphics.Dispose()

            ' Backslashes in the temporary path are swapped for the platform separator before
            ' saving.
            Pic_Temp.Image.Save(sBMPFile.Replace("\"c, IO.Path.DirectorySeparatorChar))

            oIX = New cImageX
            fRet = oIX.BMP2TIF(sBMPFile, sTIFFile)
            oIX = Nothing

            ' remove bmp
            LibFileIO.DeleteFile(sBMPFile)
        Else
            newGraphics.ReleaseHdc()
            newGraphics.Dispose()
        End If

        oDimC.NoCursorOn = False

        ClearTempPic()

        PrintToTIF = fRet
        Exit Function
PrintToTIF_Error:
        Resume Next

    End Function
    ''' <summary>
    ''' Exports the whole drawing path with no selection, zero extents and scale 1, forwarding to
    ''' the full overload.
    ''' </summary>
    Public Function PrintToGIF(ByRef sGIFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Dim fRet As Boolean
        Dim fSelected As Boolean
        Dim xMin, yMin As Single
        Dim xMax, yMax As Single
        Dim sScale As Single

        fSelected = False
        xMin = 0
        yMin = 0
        xMax = 0
        yMax = 0
        sScale = 1

        fRet = PrintToGIF(sGIFFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale)

        PrintToGIF = fRet

    End Function
    ''' <summary>
    ''' Same render-to-BMP steps as PrintToTIF, finished by BMP2GIF; the target file is deleted only
    ''' after PrintTohDC succeeds, so a failed render leaves an existing GIF in place.
    ''' </summary>
    Public Function PrintToGIF(ByRef sGIFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim xOffset, yOffset As Integer
        On Error GoTo PrintToGIF_Error

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If Len(sGIFFile) = 0 Then Exit Function

        'Make sure we don't exceed Screen limits
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)

        ' Don't let them start with 0
        If lWidth = 0 And lHeight = 0 Then Exit Function

        EraseZoomFiles()

        Dim sBMPFile As String
        Dim oIX As cImageX

        ' set temp pic box back color
        Pic_Temp.BackColor = Me.BackColor
        ' set width and height
        Pic_Temp.Width = lWidth + 1
        Pic_Temp.Height = lHeight + 1

        ' Create the device context
        Dim newGraphics As System.Drawing.Graphics = GetGraphicsFromPictureBox(Me.Pic_Temp, Me.BackColor)
        Dim hdcTemp As Integer = newGraphics.GetHdc.ToInt32

        Dim lBackColor As Integer
        lBackColor = prgSxd4.GethDCNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(Me.BackColor))
        PrgRest.ColorCls(hdcTemp, Pic_Temp.Width, Pic_Temp.Height, lBackColor)

        ' BLOCK IMAGE CURSOR
        oDimC.NoCursorOn = True


        If PrintTohDC(hdcTemp, lWidth, lHeight, fSelected, xOffset, yOffset, _
           xMin, yMin, xMax, yMax, sScale) Then

            LibFileIO.DeleteFile(sGIFFile)


            ' Create bmp file
            sBMPFile = LibGen.GetTempFile("~gv", oDimC.sWorkDir)

            newGraphics.ReleaseHdc()
            newGraphics.Dispose()

            Pic_Temp.Image.Save(sBMPFile.Replace("\"c, IO.Path.DirectorySeparatorChar))

            oIX = New cImageX
            ' fRet, and so the function's result, comes only from the GIF conversion; a failed BMP
            ' save leaves it False because the error handler resumes past it.
            fRet = oIX.BMP2GIF(sBMPFile, sGIFFile)
            oIX = Nothing

            ' remove bmp
            LibFileIO.DeleteFile(sBMPFile)
        Else
            newGraphics.ReleaseHdc()
            newGraphics.Dispose()
        End If

        oDimC.NoCursorOn = False

        ClearTempPic()

        PrintToGIF = fRet
        Exit Function
PrintToGIF_Error:
        Resume Next

    End Function
    ''' <summary>
    ''' Exports the whole drawing path, opaque, with no selection, zero extents and scale 1,
    ''' forwarding to the full overload.
    ''' </summary>
    Public Function PrintToPNG(ByRef sPNGFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Dim fRet As Boolean
        Dim fSelected As Boolean
        Dim xMin, yMin As Single
        Dim xMax, yMax As Single
        Dim sScale As Single
        Dim bTransparent As Boolean

        fSelected = False
        xMin = 0
        yMin = 0
        xMax = 0
        yMax = 0
        sScale = 1
        bTransparent = False

        fRet = PrintToPNG(sPNGFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale, bTransparent)

        PrintToPNG = fRet

    End Function
    ''' <summary>
    ''' Returns False for an empty path or a missing file; otherwise it returns whether the file
    ''' exists after the rewrite. Pixels exactly equal to BackColor become fully transparent, and
    ''' the file is overwritten in PNG format.
    ''' </summary>
    Private Function ConvertToTransparentPNG(ByVal sPNGFile As String, ByVal BackColor As System.Drawing.Color) As Boolean

        On Error Resume Next

        If sPNGFile = "" Then Exit Function
        If Not System.IO.File.Exists(sPNGFile) Then Exit Function

        ' work on a copy so the file is not locked while saving
        Dim source As New System.Drawing.Bitmap(sPNGFile)
        ' The Bitmap constructor that takes an image makes an independent copy, which is what
        ' allows the source to be disposed before saving to the same path.
        Dim image = New System.Drawing.Bitmap(source)
        source.Dispose()
        image.MakeTransparent(BackColor)
        image.Save(sPNGFile, System.Drawing.Imaging.ImageFormat.Png)
        image.Dispose()

        ConvertToTransparentPNG = System.IO.File.Exists(sPNGFile)

    End Function
    ''' <summary>
    ''' Same render-to-BMP steps as PrintToTIF, finished by BMP2PNG. When bTransparent is True and
    ''' the conversion succeeded, the PNG is rewritten so background pixels become transparent, and
    ''' the result then reflects that second step.
    ''' </summary>
    Public Function PrintToPNG(ByRef sPNGFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single, ByVal bTransparent As Boolean) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim xOffset, yOffset As Integer
        ' This local shadows the control's BackColor property for the rest of the method; it is
        ' copied from Me.BackColor just after the size checks.
        Dim BackColor As System.Drawing.Color
        On Error GoTo PrintToPNG_Error

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If Len(sPNGFile) = 0 Then Exit Function

        'Make sure we don't exceed Screen limits
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)


        ' Don't let them start with 0
        If lWidth = 0 And lHeight = 0 Then Exit Function

        BackColor = Me.BackColor

        EraseZoomFiles()

        Dim sBMPFile As String
        Dim oIX As cImageX

        ' set temp pic box back color
        Pic_Temp.BackColor = BackColor
        ' set width and height
        Pic_Temp.Width = lWidth + 1
        Pic_Temp.Height = lHeight + 1

        ' Create the device context
        Dim newGraphics As System.Drawing.Graphics = GetGraphicsFromPictureBox(Me.Pic_Temp, BackColor)
        Dim hdcTemp As Integer = newGraphics.GetHdc.ToInt32

        Dim lBackColor As Integer
        lBackColor = prgSxd4.GethDCNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(BackColor))
        PrgRest.ColorCls(hdcTemp, Pic_Temp.Width, Pic_Temp.Height, lBackColor)

        ' BLOCK IMAGE CURSOR
        oDimC.NoCursorOn = True


        If PrintTohDC(hdcTemp, lWidth, lHeight, fSelected, xOffset, yOffset, _
           xMin, yMin, xMax, yMax, sScale) Then

            LibFileIO.DeleteFile(sPNGFile)


            ' Create bmp file
            sBMPFile = LibGen.GetTempFile("~gv", oDimC.sWorkDir)

            newGraphics.ReleaseHdc()
            newGraphics.Dispose()

            Pic_Temp.Image.Save(sBMPFile.Replace("\"c, IO.Path.DirectorySeparatorChar))

            oIX = New cImageX
            fRet = oIX.BMP2PNG(sBMPFile, sPNGFile)
            oIX = Nothing

            ' remove bmp
            LibFileIO.DeleteFile(sBMPFile)
        Else
            newGraphics.ReleaseHdc()
            newGraphics.Dispose()
        End If

        oDimC.NoCursorOn = False

        ClearTempPic()

        ' Runs after ClearTempPic, on the finished file, keyed on Me.BackColor rather than the
        ' nearest-colour value used to clear the picture.
        If bTransparent And fRet Then
            fRet = ConvertToTransparentPNG(sPNGFile, Me.BackColor)
        End If

        PrintToPNG = fRet
        Exit Function
PrintToPNG_Error:
        Resume Next

    End Function
    ''' <summary>
    ''' Exports the whole drawing path with no selection, zero extents and scale 1, forwarding to
    ''' the full overload.
    ''' </summary>
    Public Function PrintToJPG(ByRef sJPGFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Dim fRet As Boolean
        Dim fSelected As Boolean
        Dim xMin, yMin As Single
        Dim xMax, yMax As Single
        Dim sScale As Single

        fSelected = False
        xMin = 0
        yMin = 0
        xMax = 0
        yMax = 0
        sScale = 1

        fRet = PrintToJPG(sJPGFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale)

        PrintToJPG = fRet

    End Function
    ''' <summary>
    ''' Same render-to-BMP steps as PrintToTIF, finished by BMP2JPG, which also receives avIndex.
    ''' </summary>
    Public Function PrintToJPG(ByRef sJPGFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim xOffset, yOffset As Integer
        On Error GoTo PrintToJPG_Error

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If Len(sJPGFile) = 0 Then Exit Function

        'Make sure we don't exceed Screen limits
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)

        ' Don't let them start with 0
        If lWidth = 0 And lHeight = 0 Then Exit Function

        EraseZoomFiles()

        Dim sBMPFile As String
        Dim oIX As cImageX

        ' set temp pic box back color
        Pic_Temp.BackColor = BackColor
        ' set width and height
        Pic_Temp.Width = lWidth + 1
        Pic_Temp.Height = lHeight + 1

        ' Create the device context
        Dim newGraphics As System.Drawing.Graphics = GetGraphicsFromPictureBox(Me.Pic_Temp, BackColor)
        Dim hdcTemp As Integer = newGraphics.GetHdc.ToInt32

        Dim lBackColor As Integer
        lBackColor = prgSxd4.GethDCNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(BackColor))
        PrgRest.ColorCls(hdcTemp, Pic_Temp.Width, Pic_Temp.Height, lBackColor)

        ' BLOCK IMAGE CURSOR
        oDimC.NoCursorOn = True

        If PrintTohDC(hdcTemp, lWidth, lHeight, fSelected, xOffset, yOffset, _
           xMin, yMin, xMax, yMax, sScale) Then

            LibFileIO.DeleteFile(sJPGFile)


            ' Create bmp file
            sBMPFile = LibGen.GetTempFile("~gv", oDimC.sWorkDir)

            newGraphics.ReleaseHdc()
            newGraphics.Dispose()

            Pic_Temp.Image.Save(sBMPFile.Replace("\"c, IO.Path.DirectorySeparatorChar))

            oIX = New cImageX
            ' fRet, and so the result, is the outcome of BMP2JPG; the temporary BMP is deleted
            ' after it either way.
            fRet = oIX.BMP2JPG(sBMPFile, sJPGFile, avIndex)
            oIX = Nothing

            ' remove bmp
            LibFileIO.DeleteFile(sBMPFile)
        Else
            newGraphics.ReleaseHdc()
            newGraphics.Dispose()
        End If

        'BLOCK IMAGE CURSOR
        oDimC.NoCursorOn = False

        ClearTempPic()

        PrintToJPG = fRet
        Exit Function
PrintToJPG_Error:
        Resume Next

    End Function
    ''' <summary>
    ''' Returns 0 for a non-positive handle, a stopped or disabled control, a failed property
    ''' lookup, and for blocks and text. Vertices come from vAttr(1) in a 1-based layout of three
    ''' values per point, x, y and z, which is why end points are read at offsets 4 and 5.
    ''' </summary>
    Function GetPerimeter(ByRef lCyrazoHandle As Integer) As Single

        '********************************************************************
        'PURPOSE: This function returns the perimeter of the item.

        'Parameters: lCyrazoHandle - The handle of the object.

        'Returns: The perimeter, and if lCyrazoHandle is invalid,
        'or object type does not support this method, then return nothing.

        ' Created 1/29/2002
        ' modified 8/12/02 to handle the following items
        ' block, text, hidden objects
        ' modified 7/11/2005 to do ellipses and all 2D lines (excluding blocks). Implemented Ramanujan's approximation
        ' for perimeter of an ellipse inside OK and Saveas dialogs in GetQty. Also implemented GetArea method.
        '********************************************************************
        SetIndex()

        Dim fRet As Single

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        ' Any runtime error jumps to the exit label and returns whatever perimeter had been
        ' computed so far, which is 0 unless the case had already stored it.
        On Error GoTo GetPerimeter_Exit

        If lCyrazoHandle <= 0 Then Exit Function

        Dim oMath As New avMath.cCyrazoMath
        Dim lHandles(1) As Integer
        Dim tTypes() As CyrazoItemType
        Dim vVals() As Object
        Dim vAttr() As Object
        lHandles(1) = lCyrazoHandle
        Dim p, sumP, F, x1, y1 As Single

        If GetProperties(lHandles, tTypes, vVals, vAttr) Then

            Dim n As Integer
            Dim dVerts() As Single
            Select Case tTypes(1)
                Case CyrazoItemType.Block_i
                    'do nothing
                Case CyrazoItemType.Text_i
                    'do nothing
                Case CyrazoItemType.Line_i
                    dVerts = vAttr(1)
                    oMath.Distance(dVerts(1), dVerts(2), dVerts(4), dVerts(5), p)
                    fRet = p
                Case CyrazoItemType.Ellipse_i
                    Dim Xradius, YRadius, h As Single
                    dVerts = vAttr(1)
                    ' The radii are half the x and y spans between the two stored corner points.
                    Xradius = (dVerts(4) - dVerts(1)) / 2
                    YRadius = (dVerts(5) - dVerts(2)) / 2
                    x1 = dVerts(1)
                    y1 = dVerts(2)

                    ' A circle uses 2πr directly; other ellipses use the series below after
                    ' putting the larger radius first.
                    If Xradius = YRadius Then
                        p = 2 * 3.1415927F * Xradius
                    Else
                        If Xradius < YRadius Then
                            p = Xradius
                            Xradius = YRadius
                            YRadius = p
                        End If

                        ' The series terms use h squared: 1 + h²/4 + h⁴/64 + h⁶/256 + 25h⁸/16384.
                        ' 2^2^4 evaluates left to right as (2^2)^4 = 256. Example: corners (0,0)
                        ' and (10,4) give radii 5 and 2, h = 3/7, F ≈ 1.0465 and p ≈ π·7·1.0465 ≈
                        ' 23.01.
                        h = (Xradius - YRadius) / (Xradius + YRadius)
                        F = 1 + (1 / 4) * ((h) ^ 2)
                        F = F + (1 / 2 ^ 6) * ((h) ^ 4)
                        F = F + (1 / 2 ^ 2 ^ 4) * ((h) ^ 6)
                        F = F + (25 / 2 ^ 14) * ((h) ^ 8)


                        ' Ramanujan's approximation
                        ' For an ellipse the accuracy is twice that of Kepler's formula for n=1
                        ' For x<=1, the error is lesser than 10^-20
                        p = 3.1415927F * (Xradius + YRadius) * F 'use Ramanujan's approximation instead of Kepler's
                    End If

                    fRet = p
                Case CyrazoItemType.Polyline_i
                    dVerts = vAttr(1)
                    ' A polyline is stored as segments of six values, start x,y,z then end x,y,z,
                    ' so each step measures one segment from offsets n,n+1 to n+3,n+4.
                    For n = 1 To UBound(dVerts) Step 6
                        ' get length of polyline segment
                        oMath.Distance(dVerts(n), dVerts(n + 1), dVerts(n + 3), dVerts(n + 4), p)

                        ' accumulate polyline string length
                        sumP = sumP + p
                    Next

                    fRet = sumP

                Case CyrazoItemType.Shape_i
                    ' Solid Fills don't have vertices to work with
                    dVerts = vAttr(1)
                    Dim dXA() As Single
                    Dim dYA() As Single
                    Dim dZA() As Single
                    ' The shape's vertices are unpacked into 1-based coordinate arrays; if that
                    ' fails the function leaves with 0.
                    If Not oMath.GetCyrazoShapeVertices(dVerts, dXA, dYA, dZA, True) Then
                        Exit Function
                    End If
                    'mark sum perim of line segments
                    Dim u As Integer
                    ' Sums the distance between each pair of consecutive unpacked points, so the
                    ' closing edge counts only if the vertex list repeats the first point at the
                    ' end.
                    For u = 2 To UBound(dXA)
                        'get length of polyline segment
                        oMath.Distance(dXA(u - 1), dYA(u - 1), dXA(u), dYA(u), p)
                        'accumulate polyline length
                        sumP = sumP + p
                    Next

                    fRet = sumP

                Case CyrazoItemType.Curve_i
                    dVerts = vAttr(1)
                    ' Curve perimeters come entirely from prgCurves.GetCurvePerimeter using the
                    ' same vertex array.
                    fRet = prgCurves.GetCurvePerimeter(dVerts, avIndex)
            End Select
        End If

GetPerimeter_Exit:

        oMath = Nothing
        GetPerimeter = fRet
        Exit Function

    End Function

    ''' <summary>
    ''' Returns 0 for a non-positive handle, a stopped or disabled control, a failed property
    ''' lookup, blocks, text and any line type; otherwise it computes by item kind, with errors
    ''' jumping to the exit label and returning the value reached so far.
    ''' </summary>
    Function GetArea(ByRef lCyrazoHandle As Integer) As Single

        '********************************************************************
        'PURPOSE: This function returns the area of the item.

        'Parameters: lCyrazoHandle - The handle of the object.

        'Returns: The area.
        '********************************************************************

        Dim fRet As Single

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        On Error GoTo GetArea_Exit

        If lCyrazoHandle <= 0 Then Exit Function

        Dim oMath As New avMath.cCyrazoMath
        Dim lHandles(1) As Integer
        Dim tTypes() As CyrazoItemType
        Dim vVals() As Object
        Dim vAttr() As Object
        lHandles(1) = lCyrazoHandle
        Dim tmpV, area As Single

        If GetProperties(lHandles, tTypes, vVals, vAttr) Then

            Dim n As Integer
            Dim dVerts() As Single
            Dim Xradius, YRadius As Single
            Dim dXA() As Single
            Dim dYA() As Single
            Dim dZA() As Single
            Dim pCount As Integer
            Dim i As Integer
            Dim xTmp, yTmp As Single
            Dim xorg, yorg As Single

            Select Case tTypes(1)
                Case CyrazoItemType.Block_i
                    'do nothing
                Case CyrazoItemType.Text_i
                    'do nothing

                Case CyrazoItemType.Ellipse_i

                    dVerts = vAttr(1)
                    Xradius = (dVerts(4) - dVerts(1)) / 2
                    YRadius = (dVerts(5) - dVerts(2)) / 2
                    xorg = dVerts(1)
                    yorg = dVerts(2)
                    ' π times the two half-spans; corners (0,0) and (10,4) give π·5·2 ≈ 31.42.
                    area = 3.1415927F * Xradius * YRadius
                    fRet = area

                Case CyrazoItemType.Polyline_i
                    dVerts = vAttr(1)

                    ' One entry per six-value segment; 24 values give 4 segments. The arrays are
                    ' grown later with ReDim Preserve.
                    pCount = UBound(dVerts) / 6
                    ReDim dXA(pCount)
                    ReDim dYA(pCount)
                    ReDim dZA(pCount)

                    n = 0

                    For i = 1 To UBound(dVerts) Step 6


                        n = n + 1

                        ' check for closed polyline - pts match up properly
                        If n > 1 Then
                            ' Each segment must start exactly where the previous one ended; any
                            ' gap returns 0.
                            If dVerts(i) <> xTmp Or dVerts(i + 1) <> yTmp Then
                                'Not closed ... exit
                                Exit Function
                            End If
                        End If

                        dXA(n) = dVerts(i)
                        dYA(n) = dVerts(i + 1)
                        xTmp = dVerts(i + 3)
                        yTmp = dVerts(i + 4)
                    Next


                    ' After the loop the arrays hold every segment start; the last segment's end
                    ' is appended so the final point is included.
                    n = n + 1
                    ReDim Preserve dXA(n)
                    ReDim Preserve dYA(n)
                    ReDim Preserve dZA(n)
                    dXA(n) = xTmp
                    dYA(n) = yTmp

                    ' Appends the first point again when the chain does not already return to it.
                    ' Example: segments A→B and B→C give A,B,C, then A is added, making four
                    ' entries, which passes the check below.
                    If dXA(1) <> dXA(UBound(dXA)) Or dYA(1) <> dYA(UBound(dYA)) Then
                        n = n + 1
                        ReDim Preserve dXA(n)
                        ReDim Preserve dYA(n)
                        ReDim Preserve dZA(n)
                        dXA(n) = dXA(1)
                        dYA(n) = dYA(1)
                    End If

                    ' polyline requires at least 4 points for a closed figure
                    If UBound(dXA) < 4 Then Exit Function

                    ' Check for crossover and exit if found
                    If oMath.CrossVertices(dXA, dYA) Then Exit Function

                    ' compute area
                    If Not oMath.VerticesArea(dXA, dYA, tmpV) Then
                        Exit Function
                    Else
                        fRet = tmpV
                    End If

                ' Unlike polylines, a shape must already list its first point again at the end;
                ' shapes are not closed here.
                Case CyrazoItemType.Shape_i
                    'call to solid fill information chunk

                    dVerts = vAttr(1)

                    ' pts come back ok
                    If Not oMath.GetCyrazoShapeVertices(dVerts, dXA, dYA, dZA, True) Then
                        Exit Function
                    End If

                    ' polyline requires at least 4 points for a closed figure
                    If UBound(dXA) < 4 Then Exit Function
                    ' exit if the shape is not closed
                    If dXA(1) <> dXA(UBound(dXA)) Or dYA(1) <> dYA(UBound(dYA)) Then Exit Function

                    ' Check for crossover and exit if found
                    If oMath.CrossVertices(dXA, dYA) Then Exit Function

                    ' compute area
                    If Not oMath.VerticesArea(dXA, dYA, tmpV) Then
                        Exit Function
                    Else
                        fRet = tmpV
                    End If
                Case CyrazoItemType.Curve_i
                    dVerts = vAttr(1)
                    ' Curve areas come entirely from prgCurves.GetCurveArea using the same vertex
                    ' array.
                    area = prgCurves.GetCurveArea(dVerts, avIndex)
                    fRet = area
            End Select
        End If

GetArea_Exit:
        oMath = Nothing
        GetArea = fRet
        Exit Function
    End Function

    ''' <summary>
    ''' Returns only the text; the font and style outputs of the full overload are discarded.
    ''' </summary>
    Function GetTextAttributes(ByRef hTextItem As Integer) As String

        Dim sFontName As String
        Dim fBold, fItalic, fUnderline, fStrikeOut As Boolean
        Dim lCharSet As Integer

        Return GetTextAttributes(hTextItem, sFontName, fBold, fItalic, fUnderline, fStrikeOut, lCharSet)
    End Function

    ''' <summary>
    ''' Returns the text of a text item and fills the font name, character set and style flags by
    ''' reference. For a zero handle, a stopped or disabled control, a failed lookup or a non-text
    ''' item the result is empty and the outputs keep the values the caller passed in.
    ''' </summary>
    Function GetTextAttributes(ByRef hTextItem As Integer, ByRef sFontName As String, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer) As String

        SetIndex()

        Dim sRet As String

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If hTextItem = 0 Then Exit Function

        Dim lHandles(1) As Integer
        Dim tAttr() As CyrazoAttributes_t
        ReDim tAttr(1)
        lHandles(1) = hTextItem
        Dim fRet As Boolean
        fRet = oCyrazoC.GetAttributes(lHandles, tAttr)
        If fRet Then
            If tAttr(1).Type_a = CyrazoItemType.Text_i Then
                sRet = tAttr(1).Text_a.Text_t
                ' The item stores a font number; the name and character set are resolved from it
                ' through oPropC.
                oPropC.GetFontName(tAttr(1).Text_a.FontNumber_t, sFontName, lCharSet)
                fBold = tAttr(1).Text_a.fBold_t
                fItalic = tAttr(1).Text_a.fItalic_t
                fUnderline = tAttr(1).Text_a.fUnderline_t
                fStrikeOut = tAttr(1).Text_a.fStrikeOut_t
            End If
        End If

        ' Reached whenever the method gets past the zero-handle check, including when the item is
        ' not text.
        SetEvents()

        GetTextAttributes = sRet

    End Function

    Public Function CreateBlock(ByRef lHandles() As Integer, ByRef sBlockName As String, ByRef xIns As Single, ByRef yIns As Single) As Integer

        SetIndex()

        Dim lRet As Integer

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        ' Returns what oCyrazoC.CreateBlock returns. The result is 0 when the control is not
        ' started or is disabled.
        lRet = oCyrazoC.CreateBlock(lHandles, sBlockName, xIns, yIns)

        ' The mouse pointer and aspect events are reset after the block call, whatever it
        ' returned.
        SetMousePointer()

        ' set aspect events
        SetEventsNear()

        CreateBlock = lRet

    End Function
    ''' <summary>
    ''' Copies without returning the new handles; only the Boolean result is kept.
    ''' </summary>
    Public Function CopyItems(ByRef avMyHandles() As Integer, ByRef xDist As Single, ByRef yDist As Single) As Boolean

        Dim vRet As Object

        CopyItems = CopyItems(avMyHandles, xDist, yDist, vRet)

    End Function

    ''' <summary>
    ''' Copies the items by the given offset through DoCyrazoAction and returns True only when the
    ''' handle counter advanced. An empty handle list, a stopped or disabled control, or a failed
    ''' action returns False. New handles are reported in vRetHandles in ascending order from slot
    ''' 1, in the same way as Add_SHP.
    ''' </summary>
    Public Function CopyItems(ByRef avMyHandles() As Integer, ByRef xDist As Single, ByRef yDist As Single, ByRef vRetHandles As Object) As Boolean

        SetIndex()

        Dim fRet As Boolean
        Dim lEndHandle As Integer
        Dim lStartHandle As Integer
        Dim copyHandle() As Integer

        Dim moveCmd As CyrazoMove_t
        Dim fRedrawEx As Boolean
        Dim fromMenu As Object
        Dim lNewHandles() As Integer
        Dim onCommand As Integer

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If LibGen.UboundLngX(avMyHandles) = 0 Then Exit Function

        ' When CheckActionHandles reports a match among the handles, the control is hidden before
        ' the action runs.
        If oAvControlsC.CheckActionHandles(avMyHandles) Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()
        fPauseNewUserItemsEvent = True
        lStartHandle = oHandleC.Handle
        With moveCmd
            .xDist = xDist
            .yDist = yDist
        End With
        fRedrawEx = False

        ' The move structure carries only the x and y offsets; redraw is not requested from the
        ' action itself.
        fRet = DoCyrazoAction(avMyHandles, moveCmd, CyrazoCommand.Copy_c, fRedrawEx, lNewHandles, fromMenu, onCommand)

        If fRet Then
            lEndHandle = oHandleC.Handle
            ' A successful action that created no new handles still leaves the result False.
            If lEndHandle > lStartHandle Then
                CopyItems = True
                ReDim copyHandle(lEndHandle - lStartHandle)
                Dim i As Integer
                i = 0
                Dim j As Integer
                For j = lEndHandle - lStartHandle To 1 Step -1
                    i = i + 1
                    copyHandle(j) = lEndHandle - i + 1
                Next j
                vRetHandles = VB6.CopyArray(copyHandle)
                ' Text among the copies is redrawn only when new handles were produced.
                oModSxdC.RedrawNewText()
            End If
        End If

        ' Called on every path past the initial checks, whether or not the copy succeeded.
        AfterAdd()

    End Function
End Class

' Exports the drawing to SVG, PLT, PIC and BMP files and to the clipboard, pastes clipboard
' metafiles or images as new items, and reads or rewrites item attributes, fill data, z-order,
' text and properties by delegating to oCyrazoC and related objects. Most public methods first
' call SetIndex and return their default value (False, 0 or Nothing) unless fStart and Enabled are
' both set. Methods that export or change the drawing call EraseZoomFiles before doing any work.
' Short overloads supply zero bounds, unit scale or default flags and forward to the full
' overload. ConvertToShape chains GetAttributes, GetProperties and the private coordinate helpers
' to rebuild a point, line, polyline, shape or ellipse as a filled shape.
Imports AVX_LIB_NO_AUTO_CAD

Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Imports Cyrazo.avGdi.avApi
Imports Cyrazo.prgGlobals
Imports Cyrazo.modUpgradeFunctions

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    Public Function PrintToSVG _
   (ByRef sSVGFile As String, _
    ByVal WidthCm As Single, ByVal HeightCm As Single, _
    ByRef fSelected As Boolean, _
    ByRef xMin As Single, ByRef yMin As Single, _
    ByRef xMax As Single, ByRef yMax As Single) As Boolean

        ' The back-colour check property is switched off for the export and put back afterwards,
        ' so the SVG is produced without that check.
        Const Prop = CyrazoProp.CheckBackColorOn_p

        SetIndex()

        ' These exits come before the property is changed, so nothing needs restoring on them.
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        EraseZoomFiles()

        ' The current value is saved here so it can be restored after the export, whether the
        ' export succeeds or fails.
        Dim CheckBackColor As Boolean = GetCyrazoProperty(Prop)
        SetCyrazoProperty(Prop, False)

        If oCyrazoC.PrintToSVG(sSVGFile, WidthCm, HeightCm, fSelected, _
        xMin, yMin, xMax, yMax) = True Then

            ' FixSVG post-processes the file only when the engine reports success, using the same
            ' centimetre size that was requested.
            FixSVG(sSVGFile, WidthCm, HeightCm)

            ' Success is judged by whether the file now exists, not by the engine's return value
            ' alone.
            PrintToSVG = IsFile(sSVGFile)

        End If

        ' Restoring here runs on both the success and failure paths because no branch leaves the
        ' function before it.
        SetCyrazoProperty(Prop, CheckBackColor)

    End Function

    ''' <summary>
    ''' Passes zero bounds to the full overload; because the bounds are ByRef, any values written
    ''' back into them are dropped here.
    ''' </summary>
    Public Function PrintToPLT(ByRef sPLTFile As String) As Boolean

        Dim xMin As Single = 0
        Dim yMin As Single = 0
        Dim xMax As Single = 0
        Dim yMax As Single = 0

        PrintToPLT = PrintToPLT(sPLTFile, xMin, yMin, xMax, yMax)

    End Function

    ''' <summary>
    ''' Writes the drawing as a PLT file through the engine's shared PrintToFile routine, with the
    ''' format chosen by the "PLT" tag.
    ''' </summary>
    Public Function PrintToPLT(ByRef sPLTFile As String, ByRef xMin As Single, _
    ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        EraseZoomFiles()

        PrintToPLT = oCyrazoC.PrintToFile(sPLTFile, "PLT", xMin, yMin, xMax, yMax)

    End Function

    ''' <summary>
    ''' Passes zero bounds to the full overload, the same way the PLT wrapper does.
    ''' </summary>
    Public Function PrintToPIC(ByRef sPICFile As String) As Boolean

        Dim xMin As Single = 0
        Dim yMin As Single = 0
        Dim xMax As Single = 0
        Dim yMax As Single = 0

        PrintToPIC = PrintToPIC(sPICFile, xMin, yMin, xMax, yMax)

    End Function

    ''' <summary>
    ''' Same path as the PLT export, except that the "PIC" tag is passed to PrintToFile.
    ''' </summary>
    Public Function PrintToPIC(ByRef sPICFile As String, ByRef xMin As Single, _
    ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        EraseZoomFiles()

        PrintToPIC = oCyrazoC.PrintToFile(sPICFile, "PIC", xMin, yMin, xMax, yMax)

    End Function

    ''' <summary>
    ''' Renders the whole drawing, not just the selection, at a scale of 1 with zero bounds.
    ''' </summary>
    Public Function PrintToBMP(ByRef sBmpFile As String, _
    ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Dim fSelected As Boolean = False
        Dim xMin As Single = 0
        Dim yMin As Single = 0
        Dim xMax As Single = 0
        Dim yMax As Single = 0
        Dim sScale As Single = 1

        PrintToBMP = PrintToBMP(sBmpFile, _
        lWidth, lHeight, _
        fSelected, _
        xMin, yMin, xMax, yMax, sScale)

    End Function

    ''' <summary>
    ''' Renders the drawing into the Pic_Temp picture box through a GDI device context and saves
    ''' that picture box's image as a bitmap file; returns True only when the file exists
    ''' afterwards.
    ''' </summary>
    Public Function PrintToBMP(ByRef sBmpFile As String, _
    ByVal lWidth As Integer, ByVal lHeight As Integer, _
    ByRef fSelected As Boolean, _
    ByRef xMin As Single, ByRef yMin As Single, _
    ByRef xMax As Single, ByRef yMax As Single, _
    ByRef sScale As Single) As Boolean

        SetIndex()

        ' With Resume Next at errExit, any runtime error skips only the failing statement, so the
        ' cursor flags below are still restored and ClearTempPic still runs.
        On Error GoTo errExit

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        ' An empty file name is rejected before any sizing or rendering work is done.
        If Len(sBmpFile) = 0 Then Exit Function

        ' The size is validated by the engine first; the function then gives up only if both
        ' dimensions are zero, so a single zero dimension is still passed on.
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)

        If lWidth = 0 And lHeight = 0 Then Exit Function

        EraseZoomFiles()

        Pic_Temp.BackColor = BackColor
        ' The picture box is made one pixel larger than the render size in each direction.
        Pic_Temp.Width = lWidth + 1
        Pic_Temp.Height = lHeight + 1

        Dim hPicDC As Integer

        With GetGraphicsFromPictureBox(Pic_Temp, Me.BackColor)
            hPicDC = .GetHdc()
            ' The whole surface is filled with the GDI colour nearest to the control's back
            ' colour, as resolved against the control's own DC, before anything is drawn.
            ColorCls(hPicDC, Pic_Temp.Width, Pic_Temp.Height, GethDCNearestColor(Me.hdc, System.Drawing.ColorTranslator.ToOle(Me.BackColor)))

            ' Both cursor flags are switched on during the render so that cursors do not appear in
            ' the bitmap; the previous selection-cursor value is kept in PropValue for restoring.
            oDimC.NoCursorOn = True

            Dim PropValue As Boolean = oPropC.SelectCursorHideOn
            oPropC.SelectCursorHideOn = True

            ' Drawing starts at offset 0,0 on the temporary DC and may write back the bounds and
            ' scale through the ByRef arguments.
            If PrintTohDC(hPicDC, lWidth, lHeight, fSelected, _
            0, 0, xMin, yMin, xMax, yMax, sScale) = True Then

                ' Any existing file is removed first, so IsFile below reflects only this save.
                DeleteFile(sBmpFile)

                ' The DC is released and the Graphics disposed before the image is saved, because
                ' a Graphics object's HDC must be released before the underlying image is used
                ' again.
                .ReleaseHdc()
                .Dispose()

                ' Backslashes are converted to the platform's directory separator before saving in
                ' BMP format.
                Pic_Temp.Image.Save(sBmpFile.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Bmp)

                PrintToBMP = IsFile(sBmpFile)
            Else
                ' On a failed render the DC is still released and disposed; the result stays
                ' False.
                .ReleaseHdc()
                .Dispose()
            End If

            ' These restores run on both branches so the control's cursor state is not left
            ' changed.
            oPropC.SelectCursorHideOn = PropValue
            oDimC.NoCursorOn = False

        End With

        ClearTempPic()

        Exit Function

errExit:
        'General error label
        Resume Next
    End Function

    ''' <summary>
    ''' Copies the whole drawing at a scale of 1 with zero bounds; the constants are passed to ByRef
    ''' parameters, so any write-back is discarded.
    ''' </summary>
    Public Function CopyToClipboard _
   (ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        Const bUseSelected = False
        Const xMin As Single = 0
        Const yMin As Single = 0
        Const xMax As Single = 0
        Const yMax As Single = 0
        Const sScale = 1

        CopyToClipboard = CopyToClipboard _
           (lWidth, lHeight, bUseSelected, _
            xMin, yMin, xMax, yMax, sScale)

    End Function

    ''' <summary>
    ''' Validates the requested pixel size with the engine, then lets the engine place the drawing
    ''' on the clipboard.
    ''' </summary>
    Public Function CopyToClipboard _
   (ByVal lWidth As Integer, ByVal lHeight As Integer, _
    ByRef fSelected As Boolean, _
    ByRef xMin As Single, ByRef yMin As Single, _
    ByRef xMax As Single, ByRef yMax As Single, _
    ByRef sScale As Single) As Boolean

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)

        CopyToClipboard = oCyrazoC.CopyToClipboard _
          (lWidth, lHeight, fSelected, _
         xMin, yMin, xMax, yMax, sScale)

    End Function

    ''' <summary>
    ''' Forwards no item properties and passes the two constants positionally as the iLayer and
    ''' nMapMode arguments of the full overload.
    ''' </summary>
    Public Function _
    PasteFromClipboard _
   (ByRef xBase As Single, ByRef yBase As Single, _
    ByVal dx As Single, ByVal dy As Single, _
    ByRef zOrder As Integer) As Integer

        Const CLIP_AUTO = -1
        Const CB_ALL = 8

        PasteFromClipboard = PasteFromClipboard _
           (xBase, yBase, dx, dy, zOrder, Nothing, _
            CLIP_AUTO, CB_ALL)

    End Function

    ''' <summary>
    ''' Pastes clipboard content as a new item spanning xBase,yBase to xBase+dx,yBase+dy and returns
    ''' the value from Add_WMF or Add_Picture, or 0 when the clipboard holds neither a metafile nor
    ''' an image. The content always goes through a temporary file, which is deleted at the end.
    ''' </summary>
    Public Function _
    PasteFromClipboard _
   (ByRef xBase As Single, ByRef yBase As Single, _
    ByVal dx As Single, ByVal dy As Single, _
    ByRef zOrder As Integer, _
    ByRef vItemProperties As Object, _
    ByRef iLayer As Short, _
    ByRef nMapMode As Integer) As Integer

        Const CF_METAFILEPICT As Integer = 3

        ' Stays Nothing unless vItemProperties is a string array, so the add routines receive
        ' Nothing in every other case.
        Dim sItemProperties() As String
        Dim sClipBoardFile As String
        Dim liPic As Integer
        ' Receives the four 32-bit fields of the Win32 METAFILEPICT structure: mapping mode, x
        ' extent, y extent and metafile handle, in that order.
        Dim li(3) As Integer
        Dim isMetafile As Boolean

        ' Index 0 is left empty; the add routines receive the file name in slot 1.
        Dim sFiles(1) As String

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        ' Magnify mode is ended before pasting so that the new item is added in the normal view.
        If oDimC.MagnifyOn Then EndMagnify()

        EraseZoomFiles()

        On Error GoTo errExit

        If Not IsNothing(vItemProperties) _
        Then If VarType(vItemProperties) _
        = vbArray + vbString _
        Then sItemProperties = vItemProperties

        Dim x1 As Single = xBase
        Dim y1 As Single = yBase
        Dim x2 As Single = xBase + dx
        Dim y2 As Single = yBase + dy

        Dim xPictureMM As Single
        Dim yPictureMM As Single

        'Paste Metafile
        If My.Computer.Clipboard.ContainsData(DataFormats.MetafilePict) OrElse _
        My.Computer.Clipboard.ContainsData(DataFormats.EnhancedMetafile) Then

            ' Set as soon as a metafile format is detected, so the metafile add path is chosen
            ' even if reading it later fails; in that case the empty file name prevents any add.
            isMetafile = True

            liPic = OpenClipboard(Me.hwnd)

            ' The Win32 clipboard is opened on the control's window and asked for the old-style
            ' metafile picture format.
            liPic = GetClipboardData(CF_METAFILEPICT)

            If liPic Then

                ' Copies 16 bytes, the size of METAFILEPICT, into li so that li(3) holds the
                ' metafile handle, li(1) and li(2) the extents and li(0) the mapping mode.
                CopyMemory4(VarPtr(li, 0), liPic, 16)

                ' A zero metafile handle means there is nothing to save, and sClipBoardFile stays
                ' empty.
                If li(3) Then

                    sClipBoardFile = GetTempFile("~gv", oDimC.sWorkDir)

                    DeleteFile(sClipBoardFile)

                    ' If saving fails the name is cleared, so the Len check below skips adding the
                    ' item and the final DeleteFile is given an empty name.
                    If SaveTheMetafile(sClipBoardFile, li(3), li(1), li(2), li(0)) = False Then _
                    sClipBoardFile = vbNullString

                End If

            End If

            GetClipboardOwner()

            ' The clipboard is closed on every metafile path, whether or not a handle was read.
            liPic = CloseClipboard()

        ElseIf My.Computer.Clipboard.ContainsImage Then

            ' A bitmap on the clipboard is loaded into Pic_Temp and written to a temporary file so
            ' that Add_Picture can read it from disk.
            Pic_Temp.Image = My.Computer.Clipboard.GetImage

            sClipBoardFile = GetTempFile("~gv", oDimC.sWorkDir)
            DeleteFile(sClipBoardFile)
            Pic_Temp.Image.Save(sClipBoardFile)

            ClearTempPic()

        Else
            ' Returns before the error handler or the temporary file is involved, because nothing
            ' was created.
            PasteFromClipboard = 0
            Exit Function
        End If

        If Len(sClipBoardFile) <> 0 Then

            sFiles(1) = sClipBoardFile

            If IsFile(sClipBoardFile) = True Then

                ' When no size is given, the item takes the picture's physical size: millimetres
                ' divided by PrintUnit_MM, or by 10 when that unit is not positive; for example a
                ' 50 mm wide picture with a unit of 10 gives dx = 5.
                If (dx = 0 And dy = 0) Then

                    If GetPictureSizeMM(sClipBoardFile, xPictureMM, yPictureMM) _
                    Then

                        Dim unit As Single = oPropC.PrintUnit_MM

                        If unit <= 0 Then _
                        unit = 10

                        ' If GetPictureSizeMM fails, dx and dy stay zero and the item is added
                        ' with x2 = x1 and y2 = y1.
                        dx = xPictureMM / unit
                        dy = yPictureMM / unit

                        x2 = xBase + dx
                        y2 = yBase + dy

                    End If

                End If

                ' Metafiles go to Add_WMF and bitmaps to Add_Picture; both get the same corners,
                ' z-order, properties, layer and map mode.
                If isMetafile Then

                    PasteFromClipboard = Add_WMF(sFiles, _
                x1, y1, x2, y2, zOrder, sItemProperties, iLayer, nMapMode)

                Else

                    PasteFromClipboard = Add_Picture(sFiles, _
                x1, y1, x2, y2, zOrder, sItemProperties, iLayer, nMapMode)

                End If

            End If

        End If

        sFiles = Nothing

        ' The temporary file is removed after the add call, so the add routines must finish
        ' reading it before they return.
        DeleteFile(sClipBoardFile)

        Exit Function

errExit:
        'General error label
        Resume Next
    End Function

    ''' <summary>
    ''' Fills parallel per-item attribute arrays for the handles in h from the engine's attribute
    ''' records; returns False, leaving the arrays untouched, when the control is not started or
    ''' enabled.
    ''' </summary>
    Public Function GetAttributes _
   (ByRef h() As Integer, ByRef iType() As CyrazoItemType, _
    ByRef iColor() As Short, ByRef iWidth() As Short, _
    ByRef iStyle() As Short, ByRef iLayer() As Short, _
    ByRef Elevation3D() As Single, ByRef Height3D() As Single) As Boolean

        Dim iv As Integer
        Dim i As Integer

        Dim Attributes_t() As CyrazoAttributes_t

        Dim v As Boolean

        SetIndex()

        If fStart = True Then

            If Enabled = True Then

                v = oCyrazoC.GetAttributes(h, Attributes_t)

                If v = True Then

                    ' iv is the upper bound reported by UboundLngX, and it also sets the size of
                    ' every output array.
                    iv = UboundLngX(h)

                    ReDim iType(iv)
                    ReDim iColor(iv)
                    ReDim iWidth(iv)
                    ReDim iStyle(iv)
                    ReDim iLayer(iv)
                    ReDim Elevation3D(iv)
                    ReDim Height3D(iv)

                    ' The output arrays are sized to the upper bound of h and filled from index 1,
                    ' with index 0 left at its default. When oCyrazoC.GetAttributes fails they
                    ' are not resized.
                    For i = 1 To iv
                        iType(i) = Attributes_t(i).Type_a
                        iColor(i) = Attributes_t(i).Color_a
                        iWidth(i) = Attributes_t(i).Width_a
                        iStyle(i) = Attributes_t(i).Style_a
                        iLayer(i) = Attributes_t(i).Layer_a
                        Elevation3D(i) = Attributes_t(i).Elevation3D_a
                        Height3D(i) = Attributes_t(i).Height3D_a
                    Next i

                End If

                GetAttributes = v

            End If

        End If

    End Function

    ''' <summary>
    ''' Reads only the z-order out of the shape's fill data; returns 0 when the control is not
    ''' active or the fill data cannot be read.
    ''' </summary>
    Public Function GetShapezOrder(ByRef hShape As Integer) As Integer

        Dim Fill_iType As Byte
        Dim Fill_lHatchIndex As Integer
        Dim Fill_iInForeColor As Short
        Dim Fill_iInBackColor As Short
        Dim Fill_sPattern As String
        Dim Fill_zOrder As Integer
        Dim Fill_lFlags As Integer

        SetIndex()

        If fStart = True Then

            If Enabled = True Then

                If oCyrazoC.GetShapeFillData _
                (hShape, _
                Fill_iType, _
                Fill_lHatchIndex, _
                Fill_iInForeColor, _
                Fill_iInBackColor, _
                Fill_sPattern, _
                Fill_zOrder, _
                Fill_lFlags) _
                Then

                    GetShapezOrder = Fill_zOrder

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Changes only the z-order: the current fill data is read, its zOrder field replaced, and
    ''' everything else written back unchanged with scale 1,1 and the final flag False. Unlike
    ''' ChangeShapeFill, no handle swap follows, and the engine's result is returned as is.
    ''' </summary>
    Public Function ChangeShapezOrder(ByRef hShape As Integer, ByRef zOrder As Integer) As Integer

        Dim Fill_iType As Byte
        Dim Fill_lHatchIndex As Integer
        Dim Fill_iInForeColor As Short
        Dim Fill_iInBackColor As Short
        Dim Fill_sPattern As String
        Dim Fill_zOrder As Integer
        Dim Fill_lFlags As Integer

        SetIndex()

        If fStart = True Then

            If Enabled = True Then

                If oDimC.MagnifyOn = True Then EndMagnify()

                EraseZoomFiles()

                ' New-item notifications are paused for this change; the flag is not cleared again
                ' in this method.
                fPauseNewUserItemsEvent = True

                If oCyrazoC.GetShapeFillData _
                (hShape, _
                Fill_iType, _
                Fill_lHatchIndex, _
                Fill_iInForeColor, _
                Fill_iInBackColor, _
                Fill_sPattern, _
                Fill_zOrder, _
                Fill_lFlags) _
                Then

                    ' Only this field differs between the read and the write, so hatch, colours,
                    ' pattern and flags are preserved.
                    Fill_zOrder = zOrder

                    ChangeShapezOrder = oCyrazoC.ChangeShapeFillData _
                    (hShape, _
                    Fill_iType, _
                    Fill_lHatchIndex, _
                    Fill_iInForeColor, _
                    Fill_iInBackColor, _
                    Fill_sPattern, _
                    Fill_zOrder, _
                    Fill_lFlags, 1, 1, False)

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns Any_i instead of querying the engine when the control is not started or not enabled.
    ''' </summary>
    Public Function GetCyrazoItemType(ByRef hCyrazo As Integer) As CyrazoItemType

        SetIndex()

        If Not fStart Then

            GetCyrazoItemType = CyrazoItemType.Any_i

        ElseIf Not Enabled Then

            GetCyrazoItemType = CyrazoItemType.Any_i

        Else

            GetCyrazoItemType = oCyrazoC.GetCyrazoItemType(hCyrazo)

        End If

    End Function

    ''' <summary>
    ''' Decides whether segment endpoints are stored back to front by comparing the end point of the
    ''' first 6-value segment (indices 4 and 5) with the start point of the second (indices 7 and
    ''' 8). For segments 0,0,0-1,0,0 and 1,0,0-2,0,0 the values match, so the result is False. Only
    ''' x and y are compared.
    ''' </summary>
    Private Function _
    IsPolylineReversed(ByVal xyz() As Single) As Boolean

        Dim n As Integer

        n = aLen(xyz)

        ' Only arrays for which aLen returns more than 6 are tested; shorter ones count as not
        ' reversed.
        If n > 6 Then

            If xyz(4) = xyz(7) And xyz(5) = xyz(8) Then

                IsPolylineReversed = False

            Else

                IsPolylineReversed = True

            End If

        Else

            IsPolylineReversed = False

        End If

    End Function

    ''' <summary>
    ''' Swaps the start and end point of every segment while keeping the segments in their original
    ''' order; the 1-based layout is six values per segment, and index 0 of the new array stays
    ''' zero.
    ''' </summary>
    Private Sub _
    ReversePolyline(ByRef xyz() As Single)

        Dim m As Short
        Dim xyz2() As Single

        ReDim xyz2(UBound(xyz))

        ' For an upper bound of 12 the loop runs for m = 0 and 1, covering the two segments at
        ' indices 1 to 6 and 7 to 12.
        For m = 0 To (UBound(xyz) / 6) - 1
            xyz2(6 * m + 4) = xyz(6 * m + 1)
            xyz2(6 * m + 5) = xyz(6 * m + 2)
            xyz2(6 * m + 6) = xyz(6 * m + 3)
            xyz2(6 * m + 1) = xyz(6 * m + 4)
            xyz2(6 * m + 2) = xyz(6 * m + 5)
            xyz2(6 * m + 3) = xyz(6 * m + 6)
        Next m

        ' Rebinding to a new array means a ByVal caller's own array is never altered.
        xyz = xyz2

    End Sub

    ''' <summary>
    ''' Splits a flat 1-based x,y,z array into separate 1-based vertex arrays; for an upper bound of
    ''' 9, kMax is 3 and entries 1 to 3 are filled, while index 0 stays zero.
    ''' </summary>
    Private Sub _
    GetShapeCoordinates(ByVal xyz() As Single, _
    ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef zV() As Single)

        Dim w As Short
        Dim kMax As Short

        kMax = UBound(xyz) / 3

        ReDim xV(kMax)
        ReDim yV(kMax)
        ReDim zV(kMax)

        For w = 0 To kMax - 1
            xV(w + 1) = xyz(3 * w + 1)
            yV(w + 1) = xyz(3 * w + 2)
            zV(w + 1) = xyz(3 * w + 3)
        Next w

    End Sub

    ''' <summary>
    ''' Turns a segment list (six values per segment) into a vertex list made of every segment's
    ''' start point plus the last segment's end point, after correcting reversed storage. bIsClosed
    ''' is only ever set to True, so the caller's initial value remains when the ends differ.
    ''' </summary>
    Private Sub _
    GetPolylineCoordinates(ByVal xyz() As Single, _
    ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef zV() As Single, _
    Optional ByRef bIsClosed As Boolean = False)

        Dim v As Short
        Dim kMax As Short

        ' Reversal affects only this method's local copy of xyz, because ReversePolyline rebinds
        ' the parameter to a new array.
        If IsPolylineReversed(xyz) = True Then _
        ReversePolyline(xyz)

        ' kMax is the index of the last segment; an upper bound of 12 gives kMax = 1, two segments
        ' and three vertices in xV(1) to xV(3).
        kMax = UBound(xyz) / 6 - 1

        ReDim xV(kMax + 2)
        ReDim yV(kMax + 2)
        ReDim zV(kMax + 2)

        For v = 0 To kMax

            xV(v + 1) = xyz(6 * v + 1)
            yV(v + 1) = xyz(6 * v + 2)
            zV(v + 1) = xyz(6 * v + 3)

            If v = kMax Then
                xV(v + 2) = xyz(6 * v + 4)
                yV(v + 2) = xyz(6 * v + 5)
                zV(v + 2) = xyz(6 * v + 6)
            End If

        Next v

        ' The shape is marked closed when FnSamePoint reports the first and last vertices as the
        ' same point (return value 1).
        If FnSamePoint(xV(1), yV(1), _
        xV(UBound(xV)), yV(UBound(xV))) = 1 Then

            bIsClosed = True

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the item hCyrazo as a shape with the given fill and the item's original colour,
    ''' width, style and layer, copies the old item's handle key to the new one, and deletes the old
    ''' item when bDelete is True. Returns the new handle, or 0 for an item type without a case
    ''' below.
    ''' </summary>
    Public Function ConvertToShape _
    (ByVal hCyrazo As Integer, _
    ByRef Fill_iType As Byte, _
    ByRef Fill_lHatchIndex As Integer, _
    ByRef Fill_iInForeColor As Short, _
    ByRef Fill_iInBackColor As Short, _
    ByRef Fill_sPattern As String, _
    ByRef Fill_zOrder As Integer, _
    ByRef Fill_lFlags As Integer, _
    ByVal bDelete As Boolean, _
    Optional ByVal fireNewItemsEvent As Boolean = True) _
    As Integer

        Dim iType() As CyrazoItemType
        Dim iColor() As Short
        Dim iWidth() As Short
        Dim iStyle() As Short
        Dim iLayer() As Short
        Dim Elevation3D() As Single
        Dim Height3D() As Single

        Dim Properties_sz() As Object
        Dim Properties_xyz() As Object

        Dim hDelete() As Integer
        ' Index 0 is unused; the attribute and property helpers are fed the single handle in slot
        ' 1.
        Dim h(1) As Integer

        h(1) = hCyrazo

        GetAttributes(h, iType, iColor, iWidth, iStyle, iLayer, Elevation3D, Height3D)
        GetProperties(h, iType, Properties_sz, Properties_xyz)

        Dim n As Short

        ReDim hDelete(1)

        ' The loop body handles one item only; n is always 1.
        For n = 1 To 1

            Dim zOrder As Integer
            Dim xV(), yV(), zV() As Single
            Dim sHandleKey As String

            ' Every case except the ellipse uses the original item's z-order read here instead of
            ' the Fill_zOrder argument.
            zOrder = GetShapezOrder(h(n))

            ' RotateItems takes an array of handles, so the ellipse's new handle is placed in slot
            ' 1 of this array.
            Dim hShape(0 To 1) As Integer
            hShape(1) = h(n)

            Select Case iType(n)

                Case CyrazoItemType.Point_i

                    ' A point becomes a one-vertex shape built from the first three coordinates.
                    Dim xyz() As Single = Properties_xyz(n)

                    ReDim xV(1)
                    ReDim yV(1)
                    ReDim zV(1)

                    xV(1) = xyz(1)
                    yV(1) = xyz(2)
                    zV(1) = xyz(3)

                    ' The old handle is remembered before h(n) is overwritten, both for deleting
                    ' the old item and for reading its handle key.
                    hDelete(n) = h(n)

                    h(n) = _
                    Add_Shape _
                    (xV, yV, zV, Properties_sz, _
                    Fill_iType, Fill_lHatchIndex, _
                    Fill_iInForeColor, _
                    Fill_iInBackColor, _
                    Fill_sPattern, _
                    zOrder, Fill_lFlags, _
                    iColor(n), iWidth(n), iStyle(n), iLayer(n), _
                    CyrazoPolylineType.Polyline_pt, fireNewItemsEvent)

                    ' The new item inherits the old item's handle key, so lookups by key find the
                    ' replacement.
                    sHandleKey = GetHandleKey(hDelete(n))

                    SetHandleKey(h(n), sHandleKey)

                Case CyrazoItemType.Line_i

                    ' A line becomes a two-vertex shape from its start and end coordinates at
                    ' indices 1 to 3 and 4 to 6.
                    Dim xyz() As Single = Properties_xyz(n)

                    ReDim xV(2)
                    ReDim yV(2)
                    ReDim zV(2)

                    xV(1) = xyz(1)
                    yV(1) = xyz(2)
                    zV(1) = xyz(3)

                    xV(2) = xyz(4)
                    yV(2) = xyz(5)
                    zV(2) = xyz(6)

                    hDelete(n) = h(n)

                    h(n) = _
                      Add_Shape(xV, yV, zV, Properties_sz, _
                      Fill_iType, Fill_lHatchIndex, _
                      Fill_iInForeColor, _
                      Fill_iInBackColor, _
                      Fill_sPattern, _
                      zOrder, Fill_lFlags, _
                      iColor(n), iWidth(n), iStyle(n), iLayer(n), _
                      CyrazoPolylineType.Polyline_pt, fireNewItemsEvent)

                    sHandleKey = GetHandleKey(hDelete(n))

                    SetHandleKey(h(n), sHandleKey)

                Case CyrazoItemType.Polyline_i

                    Dim xyz() As Single = Properties_xyz(n)
                    Dim bIsClosed As Boolean

                    ' The segment list is reduced to vertices and reversed storage is corrected
                    ' first; bIsClosed is filled but not passed on.
                    GetPolylineCoordinates(xyz, xV, yV, zV, bIsClosed)

                    hDelete(n) = h(n)

                    h(n) = _
                    Add_Shape _
                       (xV, yV, zV, Properties_sz, _
                                Fill_iType, Fill_lHatchIndex, _
                                Fill_iInForeColor, _
                                Fill_iInBackColor, _
                                Fill_sPattern, zOrder, Fill_lFlags, _
                                iColor(n), iWidth(n), iStyle(n), iLayer(n), _
                                CyrazoPolylineType.Polyline_pt, fireNewItemsEvent)

                    sHandleKey = GetHandleKey(hDelete(n))

                    SetHandleKey(h(n), sHandleKey)

                Case CyrazoItemType.Shape_i

                    Dim xyz() As Single = Properties_xyz(n)

                    ' An existing shape's flat x,y,z list is split directly into vertices.
                    GetShapeCoordinates(xyz, xV, yV, zV)

                    hDelete(n) = h(n)

                    h(n) = _
                    Add_Shape(xV, yV, zV, Properties_sz, _
                              Fill_iType, Fill_lHatchIndex, _
                              Fill_iInForeColor, _
                              Fill_iInBackColor, _
                              Fill_sPattern, _
                              zOrder, _
                              Fill_lFlags, iColor(n), iWidth(n), iStyle(n), iLayer(n), _
                              CyrazoPolylineType.Polyline_pt, fireNewItemsEvent)

                    sHandleKey = GetHandleKey(hDelete(n))

                    SetHandleKey(h(n), sHandleKey)

                Case CyrazoItemType.Ellipse_i

                    Dim cx As Single
                    Dim cy As Single
                    Dim aR As Single
                    Dim bR As Single
                    Dim dAngle As Single

                    ' Centre, semi-axes and rotation angle are read from the original item before
                    ' it is replaced.
                    GetEllipseGeometry(h(n), cx, cy, aR, bR, dAngle)

                    Properties_sz(n) = CyrazoItemType.Ellipse_i
                    hDelete(n) = h(n)

                    hShape(1) = Add_ShapeEllipse _
                       (cx, cy, aR, bR, Properties_sz, _
                        Fill_iType, Fill_lHatchIndex, _
                        Fill_iInForeColor, _
                        Fill_iInBackColor, _
                        Fill_sPattern, _
                        Fill_zOrder, _
                        Fill_lFlags, -1, iColor(n), iWidth(n), iStyle(n), iLayer(n), fireNewItemsEvent)

                    h(n) = hShape(1)

                    ' The ellipse is added unrotated and then turned by dAngle about (cx, cy), only
                    ' when dAngle is not zero.
                    If dAngle Then

                        RotateItems(hShape, cx, cy, dAngle)

                    End If

                    sHandleKey = GetHandleKey(hDelete(n))

                    SetHandleKey(h(n), sHandleKey)

                Case Else

                    ' Unsupported types return 0 at once, so the original item is never deleted
                    ' for them.
                    Exit Function

            End Select

        Next n

        ' Deletion runs after the new item has been created and its handle key copied.
        If bDelete = True Then _
        DeleteItems(hDelete)

        ConvertToShape = h(1)

    End Function

    ''' <summary>
    ''' Returns only the text and discards the font details reported by the full overload.
    ''' </summary>
    Public Function GetShapeText(ByRef hTextShape As Integer) As String
        Dim sFontName As String = Nothing
        Dim fBold As Boolean = False
        Dim fItalic As Boolean = False
        Dim fUnderline As Boolean = False
        Dim fStrikeOut As Boolean = False
        Dim lCharSet As Integer = 0
        Dim TxtHeight As Single
        Dim TxtWidth As Single

        Return GetShapeText(hTextShape, sFontName, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, TxtHeight, TxtWidth)
    End Function

    ''' <summary>
    ''' Reads the text stored in a text shape's pattern string, together with its font name, style
    ''' flags, character set and size; returns Nothing unless the shape's fill type is Pattern_i and
    ''' the pattern string can be parsed.
    ''' </summary>
    Public Function GetShapeText _
   (ByRef hTextShape As Integer, _
    ByRef sFontName As String, _
    ByRef fBold As Boolean, _
    ByRef fItalic As Boolean, _
    ByRef fUnderline As Boolean, _
    ByRef fStrikeOut As Boolean, _
    ByRef lCharSet As Integer, _
    ByRef TxtHeight As Single, _
    ByRef TxtWidth As Single) As String

        Dim Fill_iType As Byte
        Dim Fill_lHatchIndex As Integer
        Dim Fill_iInForeColor As Short
        Dim Fill_iInBackColor As Short
        Dim Fill_sPattern As String
        Dim Fill_zOrder As Integer
        Dim Fill_lFlags As Integer
        Dim lWeight As Integer

        Dim s As String

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If oCyrazoC.GetShapeFillData _
           (hTextShape, _
            Fill_iType, _
            Fill_lHatchIndex, _
            Fill_iInForeColor, _
            Fill_iInBackColor, _
            Fill_sPattern, _
            Fill_lFlags, _
            Fill_zOrder) = False Then

            Exit Function
        End If

        ' Only pattern-filled shapes carry text in Fill_sPattern; for any other fill type the
        ' function exits.
        If Not Fill_iType = CyrazoFillType.Pattern_i Then _
        Exit Function

        If oModSxd2C.GetPatternStringTextData _
       (Fill_sPattern, s, sFontName, lCharSet, _
        lWeight, _
        fItalic, fUnderline, fStrikeOut, _
        TxtHeight, TxtWidth) = True Then

            ' Only a weight of exactly 800 sets fBold; for any other weight fBold keeps the value
            ' passed in.
            If lWeight = 800 Then _
            fBold = True

            GetShapeText = s

        End If

    End Function

    ''' <summary>
    ''' Reads the text, text height, width, height and angle of a document shape whose fill type is
    ''' Future_i; the data comes from the fill pattern string, with the angle corrected from the
    ''' shape's vertices when they can be read.
    ''' </summary>
    Public Function GetShapeDocumentText _
   (ByRef hDocumentShape As Integer, _
   ByRef DocumentTextHeight As Single, _
   ByRef TextWidth As Single, _
   ByRef DocumentWidth As Single, _
   ByRef DocumentHeight As Single, _
   ByRef Angle As Single) _
   As String

        Dim Fill_iType As Byte
        Dim Fill_lHatchIndex As Integer
        Dim Fill_iInForeColor As Short
        Dim Fill_iInBackColor As Short
        Dim Fill_sPattern As String
        Dim Fill_zOrder As Integer
        Dim Fill_lFlags As Integer

        Dim s As String
        Dim sCyrazo As String
        Dim h() As Integer

        Dim iType() As CyrazoItemType
        Dim Properties_sz() As Object
        Dim Properties_xyz() As Object

        Dim cMath As avMath.cCyrazoMath
        Dim xV() As Single
        Dim yV() As Single
        Dim zV() As Single

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        ' h is sized before the zero-handle check, so GetProperties later receives a one-slot
        ' array.
        ReDim h(1)

        If hDocumentShape = 0 Then Exit Function

        If oCyrazoC.GetShapeFillData _
           (hDocumentShape, _
            Fill_iType, _
            Fill_lHatchIndex, _
            Fill_iInForeColor, _
            Fill_iInBackColor, _
            Fill_sPattern, _
            Fill_lFlags, _
            Fill_zOrder) = False Then

            Exit Function

        End If

        ' Only Future_i fills hold document data; for any other fill type the function exits.
        If Not Fill_iType = CyrazoFillType.Future_i Then _
        Exit Function

        cMath = New avMath.cCyrazoMath

        h(1) = hDocumentShape

        If GetProperties(h, iType, Properties_sz, Properties_xyz) = True Then

            If iType(1) = CyrazoItemType.Shape_i Then

                Dim xyz() As Single

                xyz = Properties_xyz(1)

                ' Vertices are fetched only when the item is a Shape_i; otherwise xV stays Nothing
                ' and the stored angle is kept.
                cMath.GetCyrazoShapeVertices _
                (xyz, xV, yV, zV, True)

            End If

        End If

        cMath = Nothing

        ' The fill pattern string is the source of the document data parsed below.
        sCyrazo = Fill_sPattern

        If prgSxd4.GetShapeDocumentData _
       (sCyrazo, s, _
        DocumentTextHeight, _
        DocumentWidth, _
        Angle) = True Then

            If Not xV Is Nothing Then

                ' The angle read from the pattern is replaced by the inclination of the edge from
                ' vertex 4 to vertex 1, so the result follows the shape's actual orientation.
                oMath(avIndex).LineInclination _
                (xV(4), yV(4), xV(1), yV(1), Angle)

            End If

            ' TextWidth and DocumentHeight come from the document border routine rather than from
            ' the parsed data.
            GetDocumentBorder(sCyrazo, TextWidth, DocumentHeight, avIndex)

            GetShapeDocumentText = s

        End If

    End Function

    ''' <summary>
    ''' Returns the engine's raw fill data for the shape; all outputs keep their incoming values
    ''' when the control is inactive.
    ''' </summary>
    Public Function GetShapeFill _
   (ByRef hShape As Integer, _
    ByRef Fill_iType As Byte, _
    ByRef Fill_lHatchIndex As Integer, _
    ByRef Fill_iInForeColor As Short, _
    ByRef Fill_iInBackColor As Short, _
    ByRef Fill_sPattern As String, _
    ByRef Fill_zOrder As Integer, _
    ByRef Fill_lFlags As Integer) _
    As Boolean

        SetIndex()

        If fStart = True Then

            If Enabled = True Then

                GetShapeFill = oCyrazoC.GetShapeFillData _
                   (hShape, _
                    Fill_iType, _
                    Fill_lHatchIndex, _
                    Fill_iInForeColor, _
                    Fill_iInBackColor, _
                    Fill_sPattern, _
                    Fill_zOrder, _
                    Fill_lFlags)

            End If

        End If

    End Function

    ''' <summary>
    ''' Writes new fill data with optional scaling. The engine returns a new item handle; when it is
    ''' nonzero, SwapHandles and SmallCancel are run on hShape and that handle and True is returned.
    ''' </summary>
    Public Function ChangeShapeFill _
   (ByRef hShape As Integer, _
    ByRef Fill_iType As Byte, _
    ByRef Fill_lHatchIndex As Integer, _
    ByRef Fill_iInForeColor As Short, _
    ByRef Fill_iInBackColor As Short, _
    ByRef Fill_sPattern As String, _
    ByRef Fill_zOrder As Integer, _
    ByRef Fill_lFlags As Integer, _
    Optional ByRef sScaleX As Single = 1, _
    Optional ByRef sScaleY As Single = 1) _
    As Boolean

        Dim hNewShape As Integer

        SetIndex()

        If fStart = True Then

            If Enabled = True Then

                EraseZoomFiles()

                fPauseNewUserItemsEvent = True

                ' The final True flag differs from the False used by ChangeShapezOrder, and here
                ' the result is treated as a new handle.
                hNewShape = oCyrazoC.ChangeShapeFillData _
                (hShape, _
                 Fill_iType, _
                 Fill_lHatchIndex, _
                 Fill_iInForeColor, _
                 Fill_iInBackColor, _
                 Fill_sPattern, _
                 Fill_zOrder, _
                 Fill_lFlags, sScaleX, sScaleY, True)

                If hNewShape Then

                    ' ContinueUndo is forced on only for the swap and cancel calls, then restored
                    ' to the caller's value.
                    Dim UndoStatus As Boolean = ContinueUndo
                    ContinueUndo = True

                    oCyrazoC.SwapHandles(hShape, hNewShape)
                    oCyrazoC.SmallCancel()

                    ChangeShapeFill = True
                    ContinueUndo = UndoStatus

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Replaces the string properties and coordinates of one item. It reads the item's current
    ''' properties, replaces slot 1 with copies of sProp and xyz, writes them back, and then swaps
    ''' avHandle with h(1) as it stands after SetProperties.
    ''' </summary>
    Public Function _
    ChangeProperties(ByRef avHandle As Integer, ByRef sProp() As String, ByRef xyz() As Single) As Boolean

        Dim h(1) As Integer
        Dim iType() As CyrazoItemType
        Dim Properties_sz() As Object
        Dim Properties_xyz() As Object

        SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        On Error GoTo errExit

        EraseZoomFiles()

        h(1) = avHandle

        If GetProperties(h, iType, Properties_sz, Properties_xyz) = True Then

            ' CopyArray stores independent copies, so later changes to the caller's arrays do not
            ' affect the stored properties.
            Properties_sz(1) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(sProp)
            Properties_xyz(1) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(xyz)

            If SetProperties(h, iType, Properties_sz, Properties_xyz) _
            = True Then

                ' The same ContinueUndo save, force and restore pattern as in ChangeShapeFill
                ' surrounds the swap and cancel.
                Dim UndoStatus As Boolean = ContinueUndo
                ContinueUndo = True

                oCyrazoC.SwapHandles(avHandle, h(1))
                oCyrazoC.SmallCancel()

                ChangeProperties = True

                ContinueUndo = UndoStatus

            End If

        End If

        Exit Function

errExit:
        'General error label
        Resume Next
    End Function

    ''' <summary>
    ''' Changes only the text: the font name is Nothing, the style flags are False, and -1 is passed
    ''' for the character set and both position arguments of the full overload.
    ''' </summary>
    Public Function ChangeShapeText(ByRef hTextShape As Integer, ByRef sNewText As String) As Integer

        Dim sFontName As String = Nothing
        Dim fBold As Boolean = False
        Dim fItalic As Boolean = False
        Dim fUnderline As Boolean = False
        Dim fStroke As Boolean = False
        Dim lCharSet As Integer = -1
        Dim x As Short = -1
        Dim y As Short = -1
        Dim TxtHeight As Single
        Dim TxtWidth As Single

        ' New-item notifications are paused before delegating, because the change may create a
        ' replacement item.
        fPauseNewUserItemsEvent = True

        Return ChangeShapeText(hTextShape, sNewText, sFontName, _
        fBold, fItalic, fUnderline, fStroke, lCharSet, x, y, TxtHeight, TxtWidth)

    End Function

End Class

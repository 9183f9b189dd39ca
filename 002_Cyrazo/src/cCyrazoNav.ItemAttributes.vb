' Handles output and attribute editing for one drawing instance: painting to a device context,
' exporting PLT/PIC plotter files and DXF/DWG, reading and changing item attributes by handle,
' rebuilding shapes with new fill data, and running memory analysis passes. Every method works
' through per-instance objects indexed by avIndex. The output methods save state such as bounds,
' scale sizes, AutoRedraw or vector flags, push temporary values, trigger the work by assigning
' the Command property, and then restore what they saved. Attribute edits use oDirect as a
' one-shot channel: Set_DirectChange, a Change_*_c command applied to the current selection, then
' Erase_DirectChange. Because commands act on the selection, the code selects items before issuing
' them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Cyrazo.avCore
Imports Cyrazo.avMath
Imports Cyrazo.avShapes
Imports Cyrazo.avFiles


Partial Friend Class cCyrazoNav
	'//Interface Class for Embedding Cyrazo ActiveX into another Application
	'

	'//storage for drawing bounds data
	'//zoom

    Function PrintTohDC(ByVal hDCToPrint As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer, ByRef fSelected As Boolean, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef xMin1 As Single, ByRef yMin1 As Single, ByRef xMax1 As Single, ByRef yMax1 As Single, ByRef sScale As Single) As Boolean
        ' Paints the whole drawing, or only the selected items when fSelected is True, onto
        ' hDCToPrint at lWidth x lHeight device units. The bounds, the scale and the resolved
        ' values are ByRef, so the caller gets back the bounds and scale that were actually used.
        ' Returns True only when drawing took place.
        Dim iSavDC As Integer
        Dim sText4InputString As String
        Dim lWidthS As Integer
        Dim lHeightS As Integer
        Dim sXMinAvx, sYMinAvx, sXMaxAvx, sYMaxAvx As Single
        Dim sXMinZoom, sXMaxZoom, sYMinZoom, sYMaxZoom As Single
        Dim xMinS, xMaxS, yMinS, yMaxS As Single
        Dim zx1, zy1 As Single
        Dim iUnit As Integer
        Dim iSxScale As Short
        Dim fToSetBounds As Boolean
        Dim lZ1 As Integer
        Dim lZ2 As Integer
        Dim lZ3 As Integer
        Dim lZ4 As Integer
        Dim lZ5 As Integer
        Dim SelBasePointX, SelBasePointY As Single
        Dim bSelMoveX As Single
        Dim bSelBasePointX, bSelBasePointY As Single
        Dim sSelScale As Single
        Dim vDrawScale As Short
        ' Stays False when fSelected is set but nothing is selected, when hDCToPrint is zero, or
        ' when the bounds or size checks below reject the request.
        PrintTohDC = False
        If Not fSelected OrElse isSelected() Then
            If hDCToPrint Then
                ' A zero or negative scale becomes 1, and the caller's variable is updated too.
                If sScale <= 0 Then
                    sScale = 1
                End If

                'save actual size
                GetDrawingCyrazoBounds()
                ' Saves the m_*Avx fields that GetDrawingCyrazoBounds fills. They are written back
                ' at the end of every path inside the hDC check, so a print leaves them as it
                ' found them.
                sXMinAvx = m_xMinAvx
                sYMinAvx = m_yMinAvx
                sXMaxAvx = m_xMaxAvx
                sYMaxAvx = m_yMaxAvx
                'GET DEFAULT BOUNDS ?
                If xMin1 = 0 And xMax1 = 0 And yMin1 = 0 And yMax1 = 0 Then
                    'no bounds were given set default bounds
                    BoundsDrawing_Calc()
                    ' All-zero bounds mean the drawing extents. BoundsDrawing_Calc is called
                    ' before GetDrawingBounds, and m_xMin..m_yMax are then copied into the ByRef
                    ' arguments.
                    GetDrawingBounds()
                    xMin1 = m_xMin
                    xMax1 = m_xMax
                    yMin1 = m_yMin
                    yMax1 = m_yMax
                ElseIf xMin1 = -1 And xMax1 = -1 And yMin1 = -1 And yMax1 = -1 Then
                    ' All four bounds equal to -1 mean the current zoom window. Any other
                    ' combination is used as given, and fToSetBounds then skips SetPrintBounds
                    ' below.
                    GetDrawingZoomBounds()
                    xMin1 = m_xMinZoom
                    xMax1 = m_xMaxZoom
                    yMin1 = m_yMinZoom
                    yMax1 = m_yMaxZoom
                Else
                    'bounds determined by the caller outside this function
                    fToSetBounds = True
                End If

                'AVOID ZERO DRAWING SCALE ERROR
                'to save time check for max/min size of ctl
                If Not (xMin1 = xMax1 Or yMin1 = yMax1) AndAlso Not (lWidth > 32767 Or lHeight > 32767) AndAlso Not (lWidth <= 0 Or lHeight <= 0) Then

                    ' Reached only when both extents are non-zero and width and height are in
                    ' 1..32767. For example, lWidth 40000 or xMin1 = xMax1 = 5 skips drawing and
                    ' returns False, though the Avx fields and margins are still reset.
                    If Not fToSetBounds Then
                        'need to set new limit bounds
                        oModSxd(avIndex).SetPrintBounds(xMin1, xMax1, yMin1, yMax1)
                    End If

                    ' Metafile DCs are not saved. The same test after drawing decides whether
                    ' RestoreDC runs, so a save and its restore always pair up.
                    If Not LibMetafile.IshDCMetafile(hDCToPrint) Then
                        iSavDC = LibApi.SaveDC(hDCToPrint)
                    End If

                    'get some data to restore later
                    oModSxd(avIndex).GeZoomPoint(vDrawScale)
                    ' Snapshots the zoom point, the instance bounds, the zoom bounds and the
                    ' selection base data. Each one has a matching Set after drawing, so the print
                    ' does not change the on-screen view.
                    oModSxd(avIndex).GetCyrazoBounds(xMinS, xMaxS, yMinS, yMaxS, zx1, zy1)
                    oModSxd(avIndex).GetZoomBounds(sXMinZoom, sXMaxZoom, sYMinZoom, sYMaxZoom)
                    oModSxd(avIndex).GetBounds(SelBasePointX, SelBasePointY, sSelScale, bSelBasePointX, bSelBasePointY, bSelMoveX)

                    'save the ctl width/height
                    lWidthS = ScaleWidth
                    ' The control's scale size is swapped for the device size during the redraw
                    ' and put back right after it.
                    lHeightS = ScaleHeight
                    'give ctl width/height of printer DC
                    ScaleWidth = lWidth
                    ScaleHeight = lHeight

                    'finally set cyrazo bounds for printer
                    oModSxd(avIndex).SetCyrazoBounds(xMin1, xMax1, yMin1, yMax1, zx1, zy1)
                    ' The requested bounds become both the instance bounds and the zoom bounds for
                    ' the print. The zoom bounds are set with True here and restored with False.
                    oModSxd(avIndex).SetZoomBounds(xMin1, xMax1, yMin1, yMax1, True)

                    'avoid mem animation print overflow
                    oMemAnimation(avIndex).DeleteAllData()


                    'set printing params
                    PrintDevice = hDCToPrint
                    ' PrintDevice, the print size and PrintFactor route the redraw to the device.
                    ' PrintDevice is cleared to Nothing once drawing ends.
                    PrintWidth = lWidth
                    PrintHeight = lHeight
                    oPrinterGraph(avIndex).ScaleWidth = lWidth
                    oPrinterGraph(avIndex).ScaleHeight = lHeight
                    PrintFactor = sScale

                    'set color manipulation
                    oDim(avIndex).MyColorAndStyle = True
                    ' MyColorAndStyle stays True only for the redraw, with the printer pen taken
                    ' from DrawStyle, pWidth and ForeColor.
                    oPrinterGraph(avIndex).SetCurrentPen(DrawStyle, pWidth, ForeColor)

                    'take care of printable device starting point
                    oPrinterGraph(avIndex).LeftMargin = lLeft
                    ' The margins offset drawing to the device's printable origin. They are reset
                    ' to 0 at the end, even when the guard rejected the request.
                    oPrinterGraph(avIndex).TopMargin = lTop

                    ' m_NoApiCircle is True only for the duration of the redraw.
                    m_NoApiCircle = True

                    oProp(avIndex).PrepareColors()

                    ' A full redraw goes through the Redraw_c command, while the selected-only
                    ' mode redraws just the selected items.
                    If Not fSelected Then
                        Command = CyrazoCommand.Redraw_c
                    Else
                        ReDrawSelectedItems(Me.avIndex)
                    End If

                    m_NoApiCircle = False

                    'reset color manipulation
                    oDim(avIndex).MyColorAndStyle = False

                    'restore the ctl width/height
                    ScaleWidth = lWidthS
                    ScaleHeight = lHeightS
                    'restore cyrazo bounds
                    oModSxd(avIndex).SetCyrazoBounds(xMinS, xMaxS, yMinS, yMaxS, zx1, zy1)
                    oModSxd(avIndex).SetZoomBounds(sXMinZoom, sXMaxZoom, sYMinZoom, sYMaxZoom, False)
                    oModSxd(avIndex).SetBounds(SelBasePointX, SelBasePointY, sSelScale, bSelBasePointX, bSelBasePointY, bSelMoveX)
                    ' The restores use the snapshots taken before drawing, so the order of the Get
                    ' and Set pairs does not matter as long as every pair is restored.
                    oModSxd(avIndex).SeZoomPoint(vDrawScale)

                    iSxScale = 0
                    ' In demo mode, D_DemoMSG is stamped in device units near the bottom. For
                    ' example, lHeight 800 gives iUnit 20, and text of size 20 is placed at y =
                    ' 800 - 40 = 760. An empty font name falls back to Arial, and nothing is
                    ' stamped while the zoom bitmap is being created.
                    If oDim(avIndex).fDemoMode Then
                        iUnit = lHeight / 40
                        sText4InputString = oProp(avIndex).FontName
                        If Len(sText4InputString) = 0 Then sText4InputString = "Arial"
                        If Not oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap Then
                            oPrinterGraph(avIndex).mText(D_DemoMSG, sText4InputString, iUnit, lHeight - 2 * iUnit, iUnit, 0, 0, 100, False, False, False, 0, 0, iSxScale, False, lZ3, lZ2, lZ4, lZ1, lZ5)
                        End If
                    End If

                    ' PrintDevice is cleared before success is reported, so later redraws go to
                    ' the screen again.
                    PrintDevice = Nothing
                    PrintTohDC = True

                    ' Restores the DC state saved before drawing, only for non-metafile DCs.
                    If Not LibMetafile.IshDCMetafile(hDCToPrint) Then
                        LibApi.RestoreDC(hDCToPrint, iSavDC)
                    End If
                End If
                ' Puts back the Avx bounds saved at the start, whether or not drawing happened.
                m_xMinAvx = sXMinAvx
                m_yMinAvx = sYMinAvx
                m_xMaxAvx = sXMaxAvx
                m_yMaxAvx = sYMaxAvx
                oPrinterGraph(avIndex).LeftMargin = 0
                oPrinterGraph(avIndex).TopMargin = 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Exports to a plotter file of type "PLT" or "PIC", compared case-insensitively. Bounds follow
    ''' the same rules as PrintTohDC: all zero means the extents and all -1 means the zoom window.
    ''' Returns False for an empty path or a zero extent. Any other file type issues no command, and
    ''' success depends only on whether the file exists afterwards.
    ''' </summary>
    Function PrintToFile(ByRef sPrintFile As String, ByRef sFileType As String, ByRef xMin1 As Single, ByRef yMin1 As Single, ByRef xMax1 As Single, ByRef yMax1 As Single) As Boolean
        Dim fOldAutoRedraw As Boolean
        Dim hList() As Integer 'memory list of shapes to redraw
        If VB.Len(sPrintFile) = 0 Then Exit Function
        ' Any existing file is deleted first, so the IsFile test at the end reflects only this
        ' export.
        DeleteFile(sPrintFile)

        'get cyrazo bounds
        GetDrawingCyrazoBounds()

        'GET DEFAULT BOUNDS ?
        If xMin1 = 0 And xMax1 = 0 And yMin1 = 0 And yMax1 = 0 Then
            'no bounds were given set default bounds
            BoundsDrawing_Calc()
            'GETING DRAWING BOUNDS
            GetDrawingBounds()
            xMin1 = m_xMin
            xMax1 = m_xMax
            yMin1 = m_yMin
            yMax1 = m_yMax
        ElseIf xMin1 = -1 And xMax1 = -1 And yMin1 = -1 And yMax1 = -1 Then
            GetDrawingZoomBounds()
            xMin1 = m_xMinZoom
            xMax1 = m_xMaxZoom
            yMin1 = m_yMinZoom
            yMax1 = m_yMaxZoom
        End If

        'AVOID ZERO DRAWING SCALE ERROR
        If xMin1 = xMax1 Or yMin1 = yMax1 Then Exit Function

        ' AutoRedraw is turned off for the export and restored at the end. Cancel runs before the
        ' area data is set.
        fOldAutoRedraw = oProp(avIndex).AutoRedraw
        oProp(avIndex).AutoRedraw = False

        Cancel()

        'new call to get area motion data - objects leaves the screen
        oDirect(avIndex).Set_AreaData(xMin1, yMin1, xMax1, yMax1)

        ' sPlotFile carries the target path to the output command. It is cleared again together
        ' with the area data after the command.
        oDim(avIndex).sPlotFile = sPrintFile

        Dim bKeepOldVectors As Boolean
        ' OldVectors is forced True for both file types and put back from this saved value
        ' afterwards.
        bKeepOldVectors = oDim(avIndex).OldVectors

        Select Case UCase(sFileType)
            Case "PLT"
                oDim(avIndex).OldVectors = True
                Dim sPrintPaperX_MM As Single
                Dim sPrintPaperY_MM As Single
                Dim sPrintPaperMarginXY_MM As Single
                sPrintPaperX_MM = oProp(avIndex).PrintPaperX_MM
                sPrintPaperY_MM = oProp(avIndex).PrintPaperY_MM
                sPrintPaperMarginXY_MM = oProp(avIndex).PrintPaperMarginXY_MM
                ' The paper size is set to the bounds extent with no margin, at one millimetre a
                ' drawing unit (the plotter units a PLT import reads back), and X and Y are
                ' swapped in landscape. For example, bounds 0..210 by 0..297 give paper 210 x 297
                ' in portrait and 297 x 210 in landscape. The saved values are put back after the
                ' command.
                Dim sPrintUnit_MM As Single = oProp(avIndex).PrintUnit_MM
                oProp(avIndex).PrintUnit_MM = 1
                oProp(avIndex).PrintPaperMarginXY_MM = 0
                If Not oProp(avIndex).PrintLandScapeOn Then
                    ' Math.Abs accepts reversed bounds. For example, xMin1 100 and xMax1 0 still
                    ' give a paper width of 100.
                    If Math.Abs(xMax1 - xMin1) > 0 Then
                        oProp(avIndex).PrintPaperX_MM = Math.Abs(xMax1 - xMin1)
                    End If
                    If Math.Abs(yMax1 - yMin1) > 0 Then
                        oProp(avIndex).PrintPaperY_MM = Math.Abs(yMax1 - yMin1)
                    End If
                Else
                    If Math.Abs(yMax1 - yMin1) > 0 Then
                        oProp(avIndex).PrintPaperX_MM = Math.Abs(yMax1 - yMin1)
                    End If
                    If Math.Abs(xMax1 - xMin1) > 0 Then
                        oProp(avIndex).PrintPaperY_MM = Math.Abs(xMax1 - xMin1)
                    End If
                End If
                ' SetPrintProperties runs after the overrides, so the PLT command uses the
                ' bounds-sized paper. The saved paper values are then restored.
                oModLb1(avIndex).SetPrintProperties()
                Command = CyrazoCommand.PLT_Out_c 'Set_PlotOut_Window
                oProp(avIndex).PrintPaperX_MM = sPrintPaperX_MM
                oProp(avIndex).PrintPaperY_MM = sPrintPaperY_MM
                oProp(avIndex).PrintPaperMarginXY_MM = sPrintPaperMarginXY_MM
                oProp(avIndex).PrintUnit_MM = sPrintUnit_MM
            ' PIC output uses the current print properties without changing the paper.
            Case "PIC"
                oDim(avIndex).OldVectors = True
                oModLb1(avIndex).SetPrintProperties()
                Command = CyrazoCommand.PIC_Out_c 'Set_PicOut_Window
        End Select

        'erase area data
        oDirect(avIndex).Erase_AreaData()
        oDim(avIndex).sPlotFile = Nothing

        ' Restores the vector flag before the redraw that follows.
        oDim(avIndex).OldVectors = bKeepOldVectors
        'redraw items mem
        RedrawItems(hList, -1, CyrazoItemType.Text_i)
        oProp(avIndex).AutoRedraw = fOldAutoRedraw

        ' Success is judged only by the file existing.
        If IsFile(sPrintFile) Then PrintToFile = True

    End Function
    ''' <summary>
    ''' Exports the selected items, or all items after Select_All when fSelected is False, as DXF
    ''' when iType is 0 and as DWG otherwise. The reference point given to the exporter is the
    ''' selection's minimum corner plus the base. For example, a minimum of (10,20,0) with base
    ''' (5,5,0) gives (15,25,0).
    ''' </summary>
    Function PrintToDXF(ByRef sDxfFile As String, ByRef fSelected As Boolean, ByRef xBase As Single, ByRef yBase As Single, ByRef zBase As Single, ByRef iType As Short) As Boolean
        Dim xMin1, xMax1, yMin1, yMax1, zMin1, zMax1 As Single
        Dim fOldAutoRedraw As Boolean
        If isSelected() = False And fSelected = True Then Exit Function
        DeleteFile(sDxfFile)
        'hopefully AutoRedraw is = True
        'if so we don't need to Redraw at every stage
        'and since it takes lot of time we turn it off for this operation
        fOldAutoRedraw = oProp(avIndex).AutoRedraw
        oProp(avIndex).AutoRedraw = False

        If Not fSelected Then
            Command = CyrazoCommand.Select_All_c 'Select_All
        End If

        ' Selection bounds are read after Select_All, so they cover exactly what is exported.
        oModSxd(avIndex).GetSelectBounds(xMin1, yMin1, zMin1, xMax1, yMax1, zMax1)
        oDirect(avIndex).Set_DxfOutData(sDxfFile, (xMin1 + xBase), (yMin1 + yBase), zMin1 + zBase)

        If iType = 0 Then
            Command = CyrazoCommand.Dxf_Out_c 'Set_DxfOut_Window
        Else
            Command = CyrazoCommand.Dwg_Out_c 'Set_DwgOut_Window
        End If

        oDirect(avIndex).Erase_DxfOutData()
        ' Cancel runs only after the export data is erased.
        Cancel()

        oProp(avIndex).AutoRedraw = fOldAutoRedraw

        ' As with PrintToFile, success is judged only by whether the output file exists.
        If IsFile(sDxfFile) Then PrintToDXF = True
    End Function

    ''' <summary>
    ''' Returns the extra string stored for the handle in oExtraData.
    ''' </summary>
    Function GetHandleExtraData(ByRef lHandle As Integer) As String
        GetHandleExtraData = oHandle(avIndex).oExtraData.GetHandleKey(lHandle)
    End Function
    ''' <summary>
    ''' The drawing is marked changed only when the store accepts the value.
    ''' </summary>
    Function SetHandleExtraData(ByRef lHandle As Integer, ByRef sExtraData As String) As Boolean
        If oHandle(avIndex).oExtraData.SetHandleKey(lHandle, sExtraData) Then
            SetHandleExtraData = True
            oDim(avIndex).IsChanged = True
        End If
    End Function

    ''' <summary>
    ''' Delegates to oModSxd. Callers index both arrays from 1, as the single-handle wrappers below
    ''' do with h(1) and iAttrArr(1).
    ''' </summary>
    Function GetAttributes(ByRef h() As Integer, ByRef avAttr() As CyrazoAttributes_t) As Boolean
        GetAttributes = oModSxd(avIndex).GetSxdAttributes(h, avAttr)
    End Function
    ''' <summary>
    ''' Applies one attribute to the handles in h, from index 1. The change commands work on the
    ''' current selection, so the selection is rebuilt unless it already matches h exactly. A value
    ''' of -1 means the current default property, and out-of-range values are replaced by a
    ''' fallback. Unknown attribute types do nothing but still return True.
    ''' </summary>
    Function SetAttributes(ByRef h() As Integer, ByRef iAttrType As Short, ByRef vVal As Object) As Boolean
        Dim hListMem() As Integer 'memory list of shapes to redraw
        Dim hListMemCnt As Integer 'memory list of shapes to redraw size
        Dim iCol As Short
        Dim sWidth As Single
        Dim fSelectStatusChange As Boolean
        Dim s As String
        Dim i As Integer
        Dim iH1 As Integer
        Dim iH2 As Integer
        ' Records the handle counter before any command runs. It is compared afterwards to find
        ' the handles created by the change.
        iH1 = oHandle(avIndex).Handle
        fSelectStatusChange = False
        Dim sChanged As Short

        If ActionInProgress() Then
            fSelectStatusChange = True
        Else
            'check if this ssx is the same as current selection
            hListMemCnt = oModSxd(avIndex).GetAllHandles(hListMem, 1, False)
            ' The comparison is element by element in order, so the same handles in a different
            ' order also force a reselect. hListMemCnt stays 0 when an action is in progress.
            If hListMemCnt > 0 Then
                If UboundLngX(hListMem) <> UboundLngX(h) Then
                    fSelectStatusChange = True
                Else
                    For i = 1 To hListMemCnt
                        If h(i) <> hListMem(i) Then
                            fSelectStatusChange = True
                            Exit For
                        End If
                    Next i
                End If
            Else
                fSelectStatusChange = True
            End If
        End If
        ' Font and text changes always reselect, even when the selection already matches.
        If iAttrType = CyrazoAttributes_a.FontNumberShape_a Or iAttrType = CyrazoAttributes_a.StringShape_a Then
            'if setting font, it sure changes state of selection
            'if setting shapename, it sure changes state of selection
            fSelectStatusChange = True
        End If
        If fSelectStatusChange Then
            ' SmallCancel clears the state before SelectItems. If selection fails, the function
            ' returns False without changing anything.
            SmallCancel()
            If Not SelectItems(h, CyrazoItemType.Any_i) Then Exit Function
        End If


        Select Case iAttrType
            Case Is = CyrazoAttributes_a.ColorShape_a
                ' -1 takes ColorPenIndex, and anything outside 0..255 becomes 0. For example, 300
                ' gives 0.
                iCol = CShort(vVal)
                If iCol = -1 Then iCol = oProp(avIndex).ColorPenIndex
                If iCol < 0 Or iCol > 255 Then iCol = 0
                oDirect(avIndex).Set_DirectChange(iCol)
                Command = CyrazoCommand.Change_Color_c 'Normal_Color pen change
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.WidthShape_a
                ' CShort rounds, so 2.5 becomes 2. -1 takes WidthPen, and 0 or anything above 255
                ' becomes 1.
                sChanged = CShort(vVal)
                If sChanged = -1 Then sChanged = oProp(avIndex).WidthPen
                If sChanged <= 0 Or sChanged > 255 Then sChanged = 1
                oDirect(avIndex).Set_DirectChange(sChanged)
                Command = CyrazoCommand.Change_Width_c 'Normal_Width ptwd
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.LinetypeShape_a
                sChanged = CShort(vVal)
                ' -1 takes LineStyle, and anything outside 0..255 becomes 0.
                If sChanged = -1 Then sChanged = oProp(avIndex).LineStyle
                If sChanged < 0 Or sChanged > 255 Then sChanged = 0
                oDirect(avIndex).Set_DirectChange(sChanged)
                Command = CyrazoCommand.Change_Ltype_c 'Normal_Ltype plnst
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.LevelShape_a
                sChanged = CShort(vVal)
                ' -1 takes LayerPen, and anything outside 0..255 becomes 0.
                If sChanged = -1 Then sChanged = oProp(avIndex).LayerPen
                If sChanged < 0 Or sChanged > 255 Then sChanged = 0
                oDirect(avIndex).Set_DirectChange(sChanged)
                Command = CyrazoCommand.Change_Layer_c
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.ElevationShape_a
                ' Elevation and height are passed as Single with no range check.
                sWidth = CSng(vVal)
                oDirect(avIndex).Set_DirectChange(sWidth)
                Command = CyrazoCommand.Change_z_c 'Normal_Rdz
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.HeightShape_a
                sWidth = CSng(vVal)
                oDirect(avIndex).Set_DirectChange(sWidth)
                Command = CyrazoCommand.Change_h_c
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.PointstyleShape_a
                sChanged = CShort(vVal)
                If sChanged = -1 Then sChanged = oProp(avIndex).PointStyle
                If sChanged < 0 Or sChanged > 255 Then sChanged = 0
                oDirect(avIndex).Set_DirectChange(sChanged)
                Command = CyrazoCommand.Change_Ptype_c 'Normal_Pnt Ptype
                oDirect(avIndex).Erase_DirectChange()
            Case Is = CyrazoAttributes_a.FontNumberShape_a
                sChanged = CShort(vVal)
                ' The font range is 0..247, and -1 takes FontNumber. After the change, m_SelText
                ' is cleared. When nothing was selected before the call (hListMemCnt is 0),
                ' Unselect drops the selection made here.
                If sChanged = -1 Then sChanged = oProp(avIndex).FontNumber
                If sChanged < 0 Or sChanged > 247 Then sChanged = 0
                oDirect(avIndex).Set_DirectChange(sChanged)
                Command = CyrazoCommand.Change_Font_c
                oDirect(avIndex).Erase_DirectChange()
                oDirect(avIndex).m_SelText = Nothing
                If hListMemCnt = 0 Then Command = CyrazoCommand.Unselect_c
            ' Text changes clear m_SelText and unselect in the same way as font changes.
            Case Is = CyrazoAttributes_a.StringShape_a
                s = CStr(vVal)
                oDirect(avIndex).Set_DirectChange(s)
                Command = CyrazoCommand.Change_Text_c
                oDirect(avIndex).Erase_DirectChange()
                oDirect(avIndex).m_SelText = Nothing
                If hListMemCnt = 0 Then Command = CyrazoCommand.Unselect_c
            Case Else
        End Select
        SetAttributes = True
        'complete handle command buffer data
        iH2 = oHandle(avIndex).Handle
        If iH1 < iH2 Then
            ReDim h(iH2 - iH1)
            For i = (iH1 + 1) To iH2
                h(i - iH1) = i
            Next i
        End If
    End Function
    ''' <summary>
    ''' Wraps the single handle in a 1-based array and returns Any_i when the lookup fails.
    ''' </summary>
    Function GetCyrazoItemType(ByRef hCyrazo As Integer) As CyrazoItemType
        Dim iAttrArr() As CyrazoAttributes_t
        Dim h() As Integer
        ReDim h(1)
        h(1) = hCyrazo
        If GetAttributes(h, iAttrArr) Then
            GetCyrazoItemType = iAttrArr(1).Type_a
        Else
            GetCyrazoItemType = CyrazoItemType.Any_i
        End If
    End Function
    ''' <summary>
    ''' Returns the stored fill for Shape_i items. For other item types, it builds fill type 2 with
    ''' the item's colour as the fore colour. When the lookup fails it returns False and leaves the
    ''' outputs untouched.
    ''' </summary>
    Function GetShapeFillData(ByRef hShape As Integer, Optional ByRef Fill_iType As Byte = 0, Optional ByRef Fill_lHatchIndex As Integer = 0, Optional ByRef Fill_iInForeColor As Short = 0, Optional ByRef Fill_iInBackColor As Short = 0, Optional ByRef Fill_sPattern As String = Nothing, Optional ByRef Fill_zOrder As Integer = 0, Optional ByRef Fill_lFlags As Integer = 0) As Boolean
        Dim iAttrArr() As CyrazoAttributes_t
        Dim h() As Integer
        ReDim h(1)
        h(1) = hShape
        If GetAttributes(h, iAttrArr) Then
            If iAttrArr(1).Type_a = CyrazoItemType.Shape_i Then
                Fill_iType = iAttrArr(1).Fill_a.iType
                Fill_lHatchIndex = iAttrArr(1).Fill_a.lHatchIndex
                Fill_iInForeColor = iAttrArr(1).Fill_a.iInForeColor
                Fill_iInBackColor = iAttrArr(1).Fill_a.iInBackColor
                Fill_sPattern = iAttrArr(1).Fill_a.sPattern
                Fill_zOrder = iAttrArr(1).Fill_a.zOrder
                Fill_lFlags = iAttrArr(1).Fill_a.lFlags
            Else
                ' Non-shape items report a fill built from their pen colour, with the other fill
                ' fields zeroed.
                Fill_iType = 2
                Fill_lHatchIndex = 0
                Fill_iInForeColor = iAttrArr(1).Color_a
                Fill_iInBackColor = 0
                Fill_zOrder = 0
                Fill_sPattern = Nothing
                Fill_lFlags = 0
            End If
            GetShapeFillData = True
        End If
    End Function
    ''' <summary>
    ''' Requires two distinct, non-zero handles and returns False otherwise.
    ''' </summary>
    Function SwapHandles(ByRef h1 As Integer, ByRef h2 As Integer) As Boolean
        If h1 <> h2 And h1 <> 0 And h2 <> 0 Then
            oDirect(avIndex).SwapHandleCnt = 0
            oDirect(avIndex).SwapHandle1 = h1
            oDirect(avIndex).SwapHandle2 = h2
            ' The pair is passed to Analyze(4) through oDirect fields. SwapHandleCnt is zeroed
            ' before and after, and the result is converted to Boolean.
            SwapHandles = CBool(oModSxd(avIndex).Analyze(4))
            oDirect(avIndex).SwapHandleCnt = 0
        End If
    End Function
    ''' <summary>
    ''' Replaces a shape, polyline or ellipse with a new shape that carries the given fill. The new
    ''' shape keeps the old colour, width, style, layer, shape type and symbol strings. The original
    ''' is deleted first, then the new shape is added. Returns the new handle, or 0 when any step
    ''' fails.
    ''' </summary>
    Function ChangeShapeFillData(ByRef hShape As Integer, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, Optional ByRef sScaleX As Single = 1, Optional ByRef sScaleY As Single = 1, Optional ByVal useForeColor As Boolean = True) As Integer
        Dim iAttrArr() As CyrazoAttributes_t
        Dim h(1) As Integer
        Dim h2(1) As Integer
        Dim sUNDO As String
        Dim hNew As Integer
        Dim fil As CyrazoFill_t
        Dim sKeyArr As String()
        Dim bValue As Short
        Dim sValue As Short
        Dim iShapeType As CyrazoShapeType
        Dim VerticesX() As Single
        Dim oRet1 As Short
        Dim iValue As Short
        Dim sTransF2(,) As Single
        Dim aiTypeArr(1) As CyrazoItemType
        Dim avPropArr(1) As Object
        Dim avParamArr(1) As Object
        Dim symbols As String()
        Dim iKeyExist As Boolean
        Dim xo() As Single
        Dim yo() As Single
        Dim zo() As Single
        h(1) = hShape
        ' GetProperties supplies the item type, the property strings and the parameter array (the
        ' vertex data) for the single handle.
        If GetProperties(h, aiTypeArr, avPropArr, avParamArr) Then
            'copy the obj
            hNew = 0
            If GetAttributes(h, iAttrArr) Then
                bValue = iAttrArr(1).Color_a
                sValue = iAttrArr(1).Width_a
                iValue = iAttrArr(1).Style_a
                oRet1 = iAttrArr(1).Layer_a

                iShapeType = iAttrArr(1).ShapeType_a
                ' For text shapes with useForeColor set, the fill fore colour replaces the pen
                ' colour.
                If iShapeType = CyrazoShapeType.Text_s And useForeColor Then
                    bValue = Fill_iInForeColor
                End If
            End If

            'fill attributes
            fil.iType = Fill_iType
            fil.lHatchIndex = Fill_lHatchIndex
            fil.iInForeColor = Fill_iInForeColor
            fil.iInBackColor = Fill_iInBackColor
            fil.sPattern = Fill_sPattern
            fil.zOrder = Fill_zOrder
            fil.lFlags = Fill_lFlags

            'READ STRING ARRAY
            'IF IT EXISTS
            If HasProperties(avPropArr(1)) Then
                'READ STRING ARRAY
                symbols = avPropArr(1)
            End If

            ' The vertex data is unpacked into xo, yo and zo before deletion. The handle's keys
            ' are read first so they can be moved to the new handle.
            If aiTypeArr(1) = CyrazoItemType.Shape_i Or aiTypeArr(1) = CyrazoItemType.Polyline_i Then
                'return array for 3d shape
                VerticesX = avParamArr(1)
                If prgGlobals.oMath(avIndex).GetCyrazoShapeVertices(VerticesX, xo, yo, zo, False) Then
                    iKeyExist = prgGlobals.oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(h, sKeyArr)
                    If DeleteItems(h) Then
                        ReDim sTransF2(3, 3)
                        ' Scaling happens only when a factor differs from 1. The matrix is built
                        ' from sScaleX, sScaleY and the first vertex, then applied with
                        ' TransformVertices.
                        If Not sScaleX = 1 Or Not sScaleY = 1 Then
                            oMath(avIndex).Scale2dMat(sScaleX, sScaleY, xo(1), yo(1), CShort(0), sTransF2)
                            oMath(avIndex).TransformVertices(sTransF2, xo, yo)
                        End If
                        ' Fill types 8 and 11 get extra vertex correction through prgSxd4. Type 11
                        ' is given an identity matrix from MATidn.
                        If Fill_iType = 8 Then
                            prgSxd4.CorrectTextShape(xo, yo, fil, avIndex)
                        ElseIf Fill_iType = 11 Then
                            oMath(avIndex).MATidn(sTransF2)
                            prgSxd4.CorrectDocumentShape(xo, yo, zo, fil, sTransF2, avIndex)
                        End If
                        ' Add_Shape gets the original attributes and shape type, so only the fill
                        ' and the geometry change.
                        hNew = Add_Shape(xo, yo, zo, fil, symbols, bValue, sValue, iValue, oRet1, iShapeType)
                    End If
                End If

            ElseIf aiTypeArr(1) = CyrazoItemType.Ellipse_i Then
                VerticesX = avParamArr(1)
                Dim sX As Single
                Dim sY As Single
                Dim xm As Single
                Dim ym As Single
                ' Entries 1, 2 and 4, 5 of the parameter array are used as opposite corners. For
                ' example, (0,0) and (10,6) give half sizes 5 and 3 and centre (5,3), which is
                ' turned into a 72-point polygon.
                sX = (VerticesX(4) - VerticesX(1)) / 2
                sY = (VerticesX(5) - VerticesX(2)) / 2
                xm = VerticesX(1) + sX
                ym = VerticesX(2) + sY
                'return ARRAY for 3d shape
                If oMath(avIndex).GetEllipseVertices(xm, ym, sX, sY, 72, xo, yo, zo) Then
                    iKeyExist = prgGlobals.oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(h, sKeyArr)
                    If DeleteItems(h) Then
                        'TRANSFORM VERTICES
                        If Not sScaleX = 1 Or Not sScaleY = 1 Then
                            'transform the shape
                            ReDim sTransF2(3, 3)
                            oMath(avIndex).Scale2dMat(sScaleX, sScaleY, xo(1), yo(1), CShort(0), sTransF2)
                            oMath(avIndex).TransformVertices(sTransF2, xo, yo)
                        End If

                        hNew = Add_Shape(xo, yo, zo, fil, symbols, bValue, sValue, iValue, oRet1, iShapeType)
                    End If
                End If
            End If
            ' On failure the result stays 0. Once DeleteItems has succeeded, the original is
            ' already gone.
            If Not hNew = 0 Then
                ChangeShapeFillData = hNew
                ' Unless undo is paused, the latest undo entry is read with UndoBuffer(2). Its
                ' first two characters are replaced by MKI(-3), and it is stored again with
                ' UndoBuffer(1). An empty entry is left alone.
                If Not oDim(avIndex).UndoPause Then
                    'undo the old shape
                    Call oModSxd1(avIndex).UndoBuffer(2, sUNDO)
                    If sUNDO <> Nothing Then
                        sUNDO = MKI(-3) & Mid(sUNDO, 3, VB.Len(sUNDO) - 2)
                        oModSxd1(avIndex).UndoBuffer(1, sUNDO)
                    End If
                End If
                'SECURE ZORDER
                If iKeyExist Then
                    ' Only the first key of the original handle is reassigned to the new handle.
                    h(1) = hNew
                    prgGlobals.oHandle(avIndex).oKeys.SetHandleKey(h(1), sKeyArr(1))
                End If

            End If
        End If
    End Function
    ''' <summary>
    ''' Combines the options into one Integer, one bit each: 32768 stretch X, 16384 stretch Y, 8192
    ''' background, 4096 border off, 2048 polyline. For example, stretch X plus border off gives
    ''' 36864.
    ''' </summary>
    Function CreatePatternFlags(Optional ByRef fStretchXOn As Boolean = False, Optional ByRef fStretchYOn As Boolean = False, Optional ByRef fBackgroundOn As Boolean = False, Optional ByRef fBorderOff As Boolean = False, Optional ByRef fPolylineOn As Boolean = False) As Integer
        Dim retVal As Integer
        If fStretchXOn Then retVal = retVal Or 32768
        If fStretchYOn Then retVal = retVal Or 16384
        If fBackgroundOn Then retVal = retVal Or 8192
        If fBorderOff Then retVal = retVal Or 4096
        If fPolylineOn Then retVal = retVal Or 2048
        CreatePatternFlags = retVal
    End Function
    ''' <summary>
    ''' Runs a cAnalyze pass with action 2, limited to the window zx1..zy2, over sxdarr transformed
    ''' by mat3x3. AnalyzeMemory must run between BeginAnalyze and EndAnalyze. The function always
    ''' returns True.
    ''' </summary>
    Function RedrawMemory(ByRef sxdarr() As Short, ByRef mat3x3(,) As Single, ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single) As Boolean

        Dim myAnalyze As cAnalyze
        Dim action As Integer = 2


        myAnalyze = New cAnalyze

        myAnalyze.m_Index = avIndex
        myAnalyze.m_Action = action
        myAnalyze.x_Min = zx1
        myAnalyze.y_Min = zy1
        myAnalyze.x_Max = zx2
        myAnalyze.y_Max = zy2
        myAnalyze.BeginAnalyze()

        myAnalyze.AnalyzeMemory(sxdarr, mat3x3)
        myAnalyze.EndAnalyze()

        Return True
    End Function


    ''' <summary>
    ''' Runs a cAnalyze pass with action 5 and no window over sxdarr and mat3x3. It always returns
    ''' True.
    ''' </summary>
    Function GetMemoryBorder(ByRef sxdarr() As Short, ByRef mat3x3(,) As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Dim myAnalyze As cAnalyze
        Dim action As Integer = 5

        myAnalyze = New cAnalyze
        myAnalyze.m_Index = avIndex
        myAnalyze.m_Action = action

        myAnalyze.BeginAnalyze()
        'flat arrays
        myAnalyze.AnalyzeMemory(sxdarr, mat3x3)
        myAnalyze.EndAnalyze()



        ' The extents are read from the analyzer only after EndAnalyze.
        xMin = myAnalyze.x_Min
        yMin = myAnalyze.y_Min
        zMin = myAnalyze.z_Min

        xMax = myAnalyze.x_Max
        yMax = myAnalyze.y_Max
        zMax = myAnalyze.z_Max
        myAnalyze = Nothing

        Return True

    End Function
End Class

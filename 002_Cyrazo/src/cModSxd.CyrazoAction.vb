Option Strict Off
Option Explicit On
Partial Friend Class cModSxd

    ' 1 makes the next ShowObjects pass enable the selected records again, -1 disable them (undo
    ' and redo of erase and of new items); 0 otherwise.
    Private m_EnableSel As Short

    ''' <summary>
    ''' The engine's dispatcher. iProgram 0 starts the session; 1 (plain action) and 2 (click)
    ''' run the command GetActionID hands out, or follow keys and mouse when none is set. It
    ''' comes back as -1 when the session is to end (TelosExe).
    ''' </summary>
    Public Sub CyrazoAction(ByRef iProgram As Short)
        If iProgram = 0 Then
            CyrazoAction_Start()
            Exit Sub
        End If
        energty = 0
        oModCyrazo(avIndex).GetActionID(energty)
        If energty = 0 Then
            CyrazoAction_Idle(iProgram)
        Else
            CyrazoAction_Command(iProgram)
        End If
    End Sub

    Private Sub CyrazoAction_Start()
        Dim sxdmnf, butfil, pullfil, gselect As String
        Dim viewcl As Short, charw As Short, charh As Integer, llnff As Short
        oModCyrazo(avIndex).GetStartSxd(sxdmnf, butfil, pullfil, viewcl, horind, gselect, AllSp, ScrW, charh, charw, m_BufMin, m_BufMax, llnff, tx1, tx2, ty1, ty2, xminv, yminv, xmaxv, ymaxv, upycmnd, scrwx, scrwy, minscrx, minscry, nowin, cmndline, msgline)
        RefreshProprerties()
        RefreshPenProperties()
        RefreshStyle()
        ResetSxdData()
        OpenSxdFiles()
        maxzoom = 20
        ReDim zoomxy(maxzoom, 4)
        zoompoint = 0
        stauroson = 1
        ResetMousePos()
        ' Without limits from the host the drawing limits start as the screen area in units.
        If wdmaxx = wdminx Or wdmaxy = wdminy Then
            wdminx = 0 : wdminy = 0 : wdminz = 0
            wdmaxx = scrwx : wdmaxy = scrwy : wdmaxz = 0
        End If
        Equal4Single(zx1, zy1, zx2, zy2, wdminx, wdminy, wdmaxx, wdmaxy)
        ZoomRange(zx1, zy1, zx2, zy2)
        AddToZoomStack(zx1, zy1, zx2, zy2)
        If Len(oCyrazo(avIndex).filename) Then
            energty = CyrazoCommand.Load_c
            CyrazoAction_Command(0)
        End If
    End Sub

    ' No command: keys, crosshair and clicks of the mode that is on. A point typed at the command
    ' line (cCyrazo.SetCoordinate) counts as a click at that point.
    Private Sub CyrazoAction_Idle(ByRef iProgram As Short)
        Dim cs As String
        Dim xms, yms As Short
        Dim X, Y, Z, vav As Single
        Dim noshst As Short, LineCnt As Short
        Dim fSelPointsDone As Boolean
        Dim tVertexSel As String
        Dim sProperties() As String
        Dim fTyped As Boolean
        oModCyrazo(avIndex).WinKeyStroke(cs)
        If Len(cs) Then
            If cs = LibMath.Chr(27) Then
                energty = CyrazoCommand.Cancel_c
                CyrazoAction_Command(iProgram)
                Exit Sub
            End If
            sxdkleidi(cs)
        End If
        oModCyrazo(avIndex).MousePosition(xms, yms)
        ' Where the left button went down (cCyrazo_MouseDown), for a drag window.
        If oModCyrazo(avIndex).EventMouseDown And Not m_Down Then m_PressX = xms : m_PressY = yms
        m_Down = oModCyrazo(avIndex).EventMouseDown
        If xms <> oldxm Or yms <> oldym Then
            ' The crosshair is drawn in XOR: once over the old place to take it off, once at the
            ' new one.
            If oldxm >= 0 Then CrossHair(oldxm, oldym, oldstauros, oldselecton)
            oldxm = xms : oldym = yms
            oldstauros = stauroson : oldselecton = selecton
            oDim(avIndex).AvMouseX = xms
            oDim(avIndex).AvMouseY = yms
            CrossHair(oldxm, oldym, oldstauros, oldselecton)
        End If
        With oDirect(avIndex)
            If .SetCoordinate Then
                .SetCoordinate = False
                X = .Direct_X : Y = .Direct_Y : Z = .Direct_Z
                fTyped = True
            End If
        End With
        If iProgram <> 2 And Not fTyped Then Exit Sub
        If Not fTyped Then
            SxdMouseXY(xms, yms, X, Y, vav)
            Z = GrSthZ1
        End If
        If zoomon <> 0 Then
            ' Zoom window: the first point is one corner, the second the other.
            If firstsec = 0 Then
                FirstX = X : FirstY = Y : firstsec = 1
            Else
                zoomon = 0 : firstsec = 0
                CyrazoAction_Zoom(System.Math.Min(FirstX, X), System.Math.Min(FirstY, Y), System.Math.Max(FirstX, X), System.Math.Max(FirstY, Y))
                AddToZoomStack(zx1, zy1, zx2, zy2)
            End If
        ElseIf SelectV = 1 Then
            Dim okaddv As Short
            fSelPointsDone = oModCyrazo(avIndex).NearSlV2(VertexSel, VertRec, BakRnd, X, Y, m_BufMin, m_BufMax, okaddv, OrthoOn, SnapOn, GridMdx, GridMdy, sProperties)
            CyrazoAction_EndLineOn(avIndex, noshst, fSelPointsDone, LineCnt, tVertexSel, sProperties)
        ElseIf pointOn <> 0 Then
            Direct_SxdPoint(X, Y, Z, GrClr, GrPax, GrPtype, LayerNo, sProperties)
            oDim(avIndex).IsChanged = True
        ElseIf m_EditCmd <> 0 Then
            CyrazoAction_EditPoint(X, Y, Z)
        ElseIf lineon <> 0 Then
            If firstsec = 0 Then
                FirstX = X : FirstY = Y : FirstZ = Z
                firstsec = 1
            Else
                ' The segment drawn while the line goes on is no repaint of the drawing (which would
                ' end the line, cCyrazo.SetEvents), as the engine's own rubber band keeps it.
                Dim fPauseRep As Boolean = oDim(avIndex).PauseRepainted
                oDim(avIndex).PauseRepainted = True
                Direct_SxdLine(FirstX, FirstY, FirstZ, X, Y, Z, GrClr, GrPax, GrStyle, LayerNo, sProperties)
                oDim(avIndex).PauseRepainted = fPauseRep
                FirstX = X : FirstY = Y : FirstZ = Z
                oDim(avIndex).IsChanged = True
            End If
            noshst = 1
            CyrazoAction_EndLineOn(avIndex, noshst, fSelPointsDone, LineCnt, tVertexSel, sProperties)
        ElseIf Not fTyped Then
            CyrazoAction_PickAt(xms, yms)
        End If
        If Not fTyped Then m_PressX = -1
    End Sub

    ' Buffer limits GetStartSxd gives for the select strings.
    Private m_BufMin, m_BufMax As Single

    ' A click with no drawing mode on selects what lies under the select box at the cursor, or
    ' what a drag window from the press to the release crosses.
    Private m_PressX As Short = -1, m_PressY As Short, m_Down As Boolean
    Private Sub CyrazoAction_PickAt(ByVal xms As Short, ByVal yms As Short)
        Dim bx1, by1, bx2, by2 As Single
        Dim cx1, cy1, cx2, cy2 As Single
        Dim vav As Single
        Dim lHandles() As Integer, lOld() As Integer
        Dim i, n As Integer
        If m_PressX >= 0 And (System.Math.Abs(m_PressX - xms) > selectw Or System.Math.Abs(m_PressY - yms) > selectw) Then
            SxdMouseXY(System.Math.Min(m_PressX, xms), System.Math.Max(m_PressY, yms), bx1, by1, vav)
            SxdMouseXY(System.Math.Max(m_PressX, xms), System.Math.Min(m_PressY, yms), bx2, by2, vav)
        Else
            SxdMouseXY(xms - selectw, yms + selectw, bx1, by1, vav)
            SxdMouseXY(xms + selectw, yms - selectw, bx2, by2, vav)
        End If
        GetSelectBoxBounds(cx1, cy1, cx2, cy2)
        EraseClipHandlesArr()
        oDim(avIndex).fExitAction = True
        oDim(avIndex).GetClipHandles = True
        SetSelectBoxBounds(bx1, by1, bx2, by2)
        ShowObjects(0)
        oDim(avIndex).GetClipHandles = False
        SetSelectBoxBounds(cx1, cy1, cx2, cy2)
        oDim(avIndex).fExitAction = False
        n = UboundLngX(ClipHandles)
        ' With seladd, SelectContinuousOn or a held Shift or Ctrl (lShift) the picked items are
        ' added to the selection.
        Dim fAdd As Boolean = seladd <> 0 Or oProp(avIndex).SelectContinuousOn Or oModCyrazo(avIndex).lShift() <> 0
        If n = 0 Then
            If Not fAdd Then CyrazoAction_Unselect()
            Exit Sub
        End If
        If fAdd AndAlso GetAllHandles(lOld, 1, False) > 0 Then
            i = UboundLngX(lOld)
            ReDim Preserve lOld(i + n)
            For n = 1 To UboundLngX(ClipHandles)
                lOld(i + n) = ClipHandles(n)
            Next n
            lHandles = lOld
        Else
            If Len(SelectStr) Then CyrazoAction_Unselect()
            lHandles = CType(ClipHandles.Clone(), Integer())
        End If
        MakeHandleSelectStr(lHandles)
        CyrazoAction_ShowSel()
    End Sub

    Private Sub CyrazoAction_Command(ByRef iProgram As Short)
        Dim okSv As Short, boxans As Short, viewcl As Short
        Dim undostr As String
        Select Case energty
            Case CyrazoCommand.None_c, CyrazoCommand.NoneCommand_c, CyrazoCommand.RedrawHandles_i
                ' RedrawHandles_i: the caller runs the handle pass through ShowObjects itself.
            Case CyrazoCommand.Exit_c
                CyrazoAction_Cancel(False)
                iProgram = -1
            Case CyrazoCommand.Cancel_c
                CyrazoAction_Cancel(False)
            Case CyrazoCommand.Cancel_Keep_Select_c, CyrazoCommand.Action_CancelCmd_c, CyrazoCommand.PickSingle_c
                CyrazoAction_Cancel(True)
            Case CyrazoCommand.Unselect_c
                CyrazoAction_Unselect()
            Case CyrazoCommand.Select_All_c
                SetAllSelectStr()
                CyrazoAction_ShowSel()
            Case CyrazoCommand.Redraw_c, CyrazoCommand.RePaint_c
                CyrazoAction_Redraw()
            Case CyrazoCommand.KMemWantsRePaint_c
                ' The control repaints from its bitmap next; only the screen mapping is renewed.
                ResetScreen()
                ZoomRange(zx1, zy1, zx2, zy2)
            Case CyrazoCommand.Resize_c
                ResetScreen()
                ZoomRange(zx1, zy1, zx2, zy2)
                CyrazoAction_Redraw()
            Case CyrazoCommand.CalcBounds_c
                CalcBoundsDrawing()
            Case CyrazoCommand.AutoLimits_c
                ' The limits become the drawing extents, and the view shows them.
                CalcBoundsDrawing()
                If dmaxx > dminx And dmaxy > dminy Then SetCyrazoBounds(dminx, dmaxx, dminy, dmaxy, dminz, dmaxz)
                CyrazoAction_Zoom(wdminx, wdminy, wdmaxx, wdmaxy)
            Case CyrazoCommand.All_c
                CyrazoAction_Zoom(wdminx, wdminy, wdmaxx, wdmaxy)
            Case CyrazoCommand.CyrazoZoomExtents
                FindSxdMaxMinXYZ()
                If dmaxx > dminx And dmaxy > dminy Then CyrazoAction_Zoom(dminx, dminy, dmaxx, dmaxy)
            Case CyrazoCommand.ZoomPrevious_c, CyrazoCommand.Previous_c
                If zoompoint > 1 Then
                    zoompoint = zoompoint - 1
                    Equal4Single(zx1, zy1, zx2, zy2, zoomxy(zoompoint, 1), zoomxy(zoompoint, 2), zoomxy(zoompoint, 3), zoomxy(zoompoint, 4))
                    ZoomRange(zx1, zy1, zx2, zy2)
                    CyrazoAction_Redraw()
                End If
            Case CyrazoCommand.NewDrawing_c
                CloseSxdFiles()
                ResetSxdData()
                OpenSxdFiles()
                EraseSelStr()
                nowfile = vbNullString
                oDim(avIndex).IsChanged = False
                CyrazoAction_Redraw()
            Case CyrazoCommand.Load_c
                ' SwapSxdDrawFiles closes only a named drawing before it opens the work files.
                If Len(nowfile) = 0 And wasopen <> 0 Then CloseSxdFiles()
                oModSxd1(avIndex).SwapSxdDrawFiles(nowfile)
                If objpoi = 0 Then ResetSxdData()
                CyrazoAction_Zoom(wdminx, wdminy, wdmaxx, wdmaxy)
            Case CyrazoCommand.Save_c, CyrazoCommand.Save_Load_c
                If Len(oDim(avIndex).sCyrazoFile) = 0 Then oDim(avIndex).sCyrazoFile = oCyrazo(avIndex).filename
                SAVEsxdFile(oDim(avIndex).sCyrazoFile, okSv)
            Case CyrazoCommand.Save_As_c
                oModSxd1(avIndex).SaveAsFile(viewcl, boxans, nowfile)
            Case CyrazoCommand.Insert_Avx_c
                CyrazoAction_InsertAvx()
            Case CyrazoCommand.Erase_c
                If HasSelectStr() Then
                    ShowObjects_putundostr(1, avIndex, 0, 0)
                    eraseon = 1
                    ShowObjects(0)
                    eraseon = 0
                    EraseSelStr()
                    oDim(avIndex).IsChanged = True
                    CyrazoAction_Redraw()
                End If
            Case CyrazoCommand.Undo_c
                ' A record stored with a negative kind continues the one before it, so both go.
                m_Redo = New Collection
                Do
                    undostr = vbNullString
                    oModSxd1(avIndex).UndoBuffer(2, undostr)
                    If Not CyrazoAction_Undo(undostr, False) Then Exit Do
                    m_Redo.Add(undostr)
                    If LibMath.cvi(Left(undostr, 2)) >= 0 Then Exit Do
                Loop
            Case CyrazoCommand.Redo_c
                ' The records the last undo took back are applied again, oldest first, and
                ' recorded again for undo.
                If Not m_Redo Is Nothing Then
                    Dim i As Integer
                    For i = m_Redo.Count To 1 Step -1
                        undostr = m_Redo(i)
                        CyrazoAction_Undo(undostr, True)
                        oModSxd1(avIndex).UndoBuffer(1, undostr)
                    Next i
                    m_Redo = Nothing
                End If
            Case CyrazoCommand.Move_c, CyrazoCommand.Copy_c, CyrazoCommand.Rotate_c, CyrazoCommand.Mirror_c, CyrazoCommand.Scale_c, CyrazoCommand.Scale_3d
                ' The API gives the Set*Data values (AutoAction); a user's command asks for its points.
                If oDim(avIndex).AutoAction Or energty = CyrazoCommand.Scale_3d Then CyrazoAction_Transform() Else CyrazoAction_AskPoints()
            Case CyrazoCommand.Dim_c
                CyrazoAction_AskPoints()
            Case CyrazoCommand.FreehandPolyline_c
                CyrazoAction_Cancel(True)
                lineon = 1
                FreehandLineOn = 1
            Case CyrazoCommand.dLine
                ' The default mode of the program: clicks and typed points draw lines.
                CyrazoAction_Cancel(True)
                lineon = 1
            Case CyrazoCommand.Select
                CyrazoAction_Cancel(True)
            Case CyrazoCommand.cAddPoint
                CyrazoAction_Cancel(True)
                pointOn = 1
            Case CyrazoCommand.SelectPoints_c, CyrazoCommand.Nearest_c
                ' cCyrazo.SelectPoints sets the count and id after this; each click adds a point
                ' (NearSlV2) and the last one raises SelectedPoints. Nearest_c continues the
                ' picking Break_c started. Line mode stays on while the points are picked (the
                ' last point's CancelLine ends it), so that typed points count too.
                If energty = CyrazoCommand.SelectPoints_c Then
                    CyrazoAction_Cancel(True)
                    VertRec = 8
                    VertexSel = vbNullString
                    lineon = 1
                End If
                oDim(avIndex).SelectPoints = True
                SelectV = 1
            Case CyrazoCommand.ZOOM_AREA, CyrazoCommand.PanZoomWindowCommand, CyrazoCommand.SmartZoomCommand
                CyrazoAction_Cancel(True)
                zoomon = 1
            Case CyrazoCommand.PgPan_c
                ' The control's drag hands the step in PanX/PanY (drawing units).
                With oDim(avIndex)
                    CyrazoAction_Zoom(zx1 + .PanX, zy1 + .PanY, zx2 + .PanX, zy2 + .PanY)
                End With
            Case CyrazoCommand.PgDynamic_c
                ' Dynamic zoom about the drag centre: a drag upwards zooms in.
                With oDim(avIndex)
                    Dim f As Single = 1 + .PanY / System.Math.Max(zy2 - zy1, 0.000001)
                    If f > 0 Then CyrazoAction_Zoom(.DragCenterX - (.DragCenterX - zx1) * f, .DragCenterY - (.DragCenterY - zy1) * f, .DragCenterX + (zx2 - .DragCenterX) * f, .DragCenterY + (zy2 - .DragCenterY) * f)
                End With
            Case CyrazoCommand.ZoomMagnify_c, CyrazoCommand.Magnify_c
                ' The lens (cCyrazo.StartMagnify) draws from the screen as it stands; the mode
                ' in progress goes on.
            Case CyrazoCommand.avito
                ' After an import or paste: the new items are shown.
                CyrazoAction_Redraw()
            Case CyrazoCommand.aviat
                CyrazoAction_ShowSel()
            Case CyrazoCommand.dWBlock, CyrazoCommand.AVX_AUTO_SAVE
                ' The named drawing is written under its own name.
                If Len(oDim(avIndex).sCyrazoFile) = 0 Then oDim(avIndex).sCyrazoFile = oCyrazo(avIndex).filename
                SAVEsxdFile(oDim(avIndex).sCyrazoFile, okSv)
            Case CyrazoCommand.Block_Done
                CyrazoAction_Cancel(False)
                CyrazoAction_Redraw()
            Case CyrazoCommand.Change_Color_c, CyrazoCommand.Change_Width_c, CyrazoCommand.Change_Ltype_c, CyrazoCommand.Change_Layer_c, CyrazoCommand.Change_Ptype_c
                CyrazoAction_Change()
            Case CyrazoCommand.Block_c
                CyrazoAction_Block()
            Case CyrazoCommand.Change_z_c, CyrazoCommand.Change_h_c
                CyrazoAction_Change()
            Case CyrazoCommand.Change_Text_c
                CyrazoAction_ChangeText()
            Case CyrazoCommand.Dxf_In_c, CyrazoCommand.Dwg_In_c
                CyrazoAction_DxfIn()
            Case CyrazoCommand.Dxf_Out_c, CyrazoCommand.Dwg_Out_c
                CyrazoAction_DxfOut()
            Case CyrazoCommand.PLT_Out_c, CyrazoCommand.PIC_Out_c
                CyrazoAction_PlotOut()
            Case CyrazoCommand.Snap_c
                ' SetSnapDxy hands the new step in NewGridMdx/NewGridMdy with AutoAction set.
                If oDim(avIndex).AutoAction Then GridMdx = NewGridMdx : GridMdy = NewGridMdy
                SnapOn = 1
            Case CyrazoCommand.GRID
                GridOn = If(GridOn = 1, 0, 1)
                CyrazoAction_Redraw()
            Case CyrazoCommand.SNAP
                ' As NearSnapGridEtc: snap on is switched off, off is switched on.
                SnapOn = If(SnapOn = 0, 1, 0)
            Case Else
                ' A command with no routine here ends the one in progress and keeps the selection.
                CyrazoAction_Cancel(True)
        End Select
        energty = 0
    End Sub

    Private Sub CyrazoAction_Cancel(ByVal fKeepSelect As Boolean)
        Dim LineCnt As Short
        Dim delcmnd As Short
        CloseFreeHandPolyline()
        oModSxd1(avIndex).CancelLine(lineon, lineoff, firstsec, points3On, pointOn, ArcOn, LineCnt)
        oModSxd1(avIndex).CancelTransformation(moveon, scaleon, rotateon, TransformOn, mirroron, scaleequ, transdone, ExplodeOn, PeditOn, RangeSel, UndofsStr, StretchOn, TransFormArr)
        oModSxd1(avIndex).CancelAfterShow(drawchange, delcmnd, refreshz, zoomon, inwinsel, noselected, redoon, eraseon, ExplodeOn, PeditOn, RangeSel, DivideOn, DivideCount)
        Dim sNoProps() As String
        oModSxd1(avIndex).CancelVertexSel(VertexSel, VertRec, BakRnd, SelectV, sNoProps)
        oDim(avIndex).CancelSelectPoints()
        m_EditCmd = 0 : DimOn = 0
        If Not fKeepSelect Then CyrazoAction_Unselect()
    End Sub

    Private Sub CyrazoAction_Unselect()
        If Len(SelectStr) = 0 Then Exit Sub
        Dim sOld As String = SelectStr
        oModSxd1(avIndex).CancelSelectStr(SelectStr, drawchange, flcnt, refreshz)
        ' The items lose the select colour by being drawn again as they are.
        RedrawLastObjects(sOld)
    End Sub

    ' Draws the selected items in the select colour.
    Private Sub CyrazoAction_ShowSel()
        If Len(SelectStr) = 0 Then Exit Sub
        m_LastClr = SelClr
        RedrawLast = 1
        ShowObjects(0)
        RedrawLast = 0
        m_LastClr = -1
    End Sub

    ' Colour the RedrawLast pass draws in; -1 keeps each item's own.
    Private m_LastClr As Short = -1

    Private Sub CyrazoAction_Redraw()
        oDim(avIndex).RePaintOn = True
        oCyrazo(avIndex).Cls()
        oDim(avIndex).RePaintOn = False
        ExecShowObjects(energty)
        RefreshGrid()
        CyrazoAction_ShowSel()
    End Sub

    Private Sub CyrazoAction_Zoom(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        If x1 = x2 Or y1 = y2 Then Exit Sub
        SetZoomBounds(x1, x2, y1, y2, False)
        oDim(avIndex).fScrollchange = True
        oDim(avIndex).ZoomChange = True
        CyrazoAction_Redraw()
    End Sub

    ' Move, copy, rotate, mirror, scale and matrix transform of the selection with the data the
    ' Set*Data routines stored, through the engine's 2D matrices. Copies keep the originals.
    Private Sub CyrazoAction_Transform()
        Dim mat(3, 3) As Single
        Dim dnr As Short
        If energty = CyrazoCommand.Copy_c AndAlso oDim(avIndex).CopyCYRAZO <> 0 Then CyrazoAction_Clipboard() : Exit Sub
        If Not HasSelectStr() Then Exit Sub
        Select Case energty
            Case CyrazoCommand.Move_c, CyrazoCommand.Copy_c
                oMath(avIndex).Move2dMat(x1dist, y1dist, dnr, mat)
            Case CyrazoCommand.Rotate_c
                oMath(avIndex).Rot2dMat(theta, RotX, RotY, dnr, mat)
            Case CyrazoCommand.Mirror_c
                oMath(avIndex).Mirror2dMat(mirX1, mirY1, mirX2, mirY2, dnr, mat)
            Case CyrazoCommand.Scale_c
                oMath(avIndex).Scale2dMat(ScaleX, ScaleY, RotX, RotY, dnr, mat)
            Case CyrazoCommand.Scale_3d
                If UboundSngX(TransFormArr) = 0 Then Exit Sub
                mat = CType(TransFormArr.Clone(), Single(,))
        End Select
        If energty = CyrazoCommand.Copy_c And Not oDim(avIndex).SetProperty Then StayOld = 1
        m_TransMat = mat
        TransformOn = 1
        ShowObjects(0)
        TransformOn = 0
        m_TransMat = Nothing
        StayOld = 0
        oDim(avIndex).IsChanged = True
        CyrazoAction_Redraw()
    End Sub

    ' The command (Move_c ... Dim_c) the next points typed or clicked are for; 0 when none.
    Private m_EditCmd As Short

    ' A user's Move, Copy, Rotate, Mirror, Scale or Dim: line mode takes the points, so that
    ' typed, relative and polar points count and the rubber band runs from the first one; the
    ' command's own flag tells GetCyrazoStatus (and the prompt's # angle) what they are for.
    Private Sub CyrazoAction_AskPoints()
        If energty <> CyrazoCommand.Dim_c And Not HasSelectStr() Then Exit Sub
        CyrazoAction_Cancel(True)
        m_EditCmd = energty
        lineon = 1
        Select Case energty
            Case CyrazoCommand.Move_c, CyrazoCommand.Copy_c
                moveon = 1
            Case CyrazoCommand.Rotate_c
                rotateon = 1
            Case CyrazoCommand.Mirror_c
                mirroron = 1
            Case CyrazoCommand.Scale_c
                scaleon = 1 : scaleequ = 1
            Case CyrazoCommand.Dim_c
                DimOn = 1
        End Select
    End Sub

    ' A point for CyrazoAction_AskPoints' command. The first is the base point: the centre of a
    ' rotation or scale, the first end of a mirror axis or dimension. The second is where the
    ' base point goes (NearStauros3: the offsets from the base), whose direction about the centre
    ' is the angle and whose distance the scale (NearOnlySelect), the axis' other end, or the
    ' dimension's other end; a dimension's third point picks its side (PutDimension).
    Private Sub CyrazoAction_EditPoint(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Dim cmd As Short = m_EditCmd
        Dim sProperties() As String
        Dim RetHandles() As Integer
        If firstsec = 0 Then
            FirstX = X : FirstY = Y : FirstZ = Z
            firstsec = 1
            Exit Sub
        ElseIf firstsec = 1 And cmd = CyrazoCommand.Dim_c Then
            Secndx = X : Secndy = Y
            firstsec = 2
            Exit Sub
        End If
        oModSxd1(avIndex).NearStauros3(onlyselect, RotX, FirstX, RotY, FirstY, x1dist, X, y1dist, Y)
        onlyselect = 0
        mirX1 = FirstX : mirY1 = FirstY : mirX2 = X : mirY2 = Y
        oModSxd1(avIndex).NearOnlySelect(OrthoOn, scaleon, scaleequ, rotateon, RotX, RotY, x1dist, y1dist, ScaleX, ScaleY, theta)
        m_EditCmd = 0
        CyrazoAction_Cancel(True)
        DimOn = 0
        energty = cmd
        If cmd = CyrazoCommand.Dim_c Then
            If Direct_SxdDim(mirX1, mirY1, Secndx, Secndy, oProp(avIndex).DimDist, mirX2, mirY2, GrClr, GrPax, GrStyle, LayerNo, sProperties, RetHandles) Then oDim(avIndex).IsChanged = True
        Else
            CyrazoAction_Transform()
        End If
    End Sub

    ' Undo records the last Undo_c took back, for Redo_c.
    Private m_Redo As Collection

    ' Applies an undo record of kind 1 (erased items come back), 3 (new items go), 14/15 and 18/19
    ' (their block and range forms, SeeKindUndo), 16/17 (the view before a zoom) or 30 (two
    ' swapped handles); fRedo works the other way. True when the record was of such a kind.
    Private Function CyrazoAction_Undo(ByRef undostr As String, ByVal fRedo As Boolean) As Boolean
        Dim kind As Short
        Dim blokl As Short
        If Len(undostr) < 5 Then Exit Function
        kind = System.Math.Abs(LibMath.cvi(Left(undostr, 2)))
        If (kind = 16 Or kind = 17) And Not fRedo Then
            Dim x1, y1, x2, y2 As Single
            oModSxd1(avIndex).Kind1617Undo(undostr, x1, y1, x2, y2)
            CyrazoAction_Zoom(x1, y1, x2, y2)
            Return True
        End If
        If kind = 30 Then
            ' Two handles swapped (SwapHandles): swapping them again takes it back either way.
            ' The record that swap writes is taken off again.
            Dim sDrop As String
            With oDirect(avIndex)
                .SwapHandle1 = LibMath.cvl(Mid(undostr, 3, 4))
                .SwapHandle2 = LibMath.cvl(Mid(undostr, 7, 4))
                .SwapHandleCnt = 0
                If Analyze(4) Then oModSxd1(avIndex).UndoBuffer(2, sDrop)
                .SwapHandleCnt = 0
            End With
            oDim(avIndex).IsChanged = True
            Return True
        End If
        oModSxd1(avIndex).SeeKindUndo(kind, RangeSel, blokl, noselected)
        If kind <> 1 And kind <> 2 Then Exit Function
        ' A block record (blokl) carries the block data after its one select entry.
        If blokl Then SelectStr = Mid(undostr, 3, 3) Else SelectStr = Mid(undostr, 3)
        m_EnableSel = If(kind = 1, 1, -1)
        If fRedo Then m_EnableSel = -m_EnableSel
        ShowObjects(0)
        m_EnableSel = 0
        EraseSelStr()
        RangeSel = 0
        oDim(avIndex).IsChanged = True
        CyrazoAction_Redraw()
        Return True
    End Function

    Private Sub CyrazoAction_InsertAvx()
        Dim sAvxFile, sBlockName, sBlkFile As String
        Dim X, Y, z, sScale, sAngle As Single
        Dim sProperties() As String
        Dim problem, newblk, BlockLib, iTrns As Short
        Dim t2(3, 3) As Single
        oDirect(avIndex).Get_AvxInData(sAvxFile, sBlockName, X, Y, z, sScale, sAngle, sProperties)
        If Len(sBlockName) = 0 Then sBlockName = LibFileIO.sTrimFileName(sAvxFile)
        ' A block name holds at most 8 characters (NearInsertBLOCK pads it to 8): a longer one
        ' inserts nothing.
        If Len(sBlockName) > 8 Then Exit Sub
        sBlkFile = sAvxFile
        BlockLib = 2
        ' A block named without a file is the one in the library folder (DirsSet), as
        ' GiveMeBlock finds it with SetBlockLib 1.
        If Len(sAvxFile) = 0 Then BlockLib = 1 : oModSxd1(avIndex).SetBlockLib(BlockLib)
        oModCyrazo(avIndex).InsertBlockMeth(BFKill, sBlockName, sBlkFile, problem, newblk, BlockLib)
        If problem <> 0 Then oModSxd1(avIndex).SetBlockLib(0) : Exit Sub
        If sScale = 0 Then sScale = 1
        If prgSxd4.CreateMat2d(sAngle, sScale, t2, avIndex) Then iTrns = 1
        If InsertBlock(newblk, sBlockName, X, Y, z, iTrns, t2, sProperties) Then
            oDim(avIndex).IsChanged = True
            RedrawLastObjects(LastRec)
        End If
        oModSxd1(avIndex).SetBlockLib(0)
    End Sub

    ' Colour, width, line or point style, or layer of the selected items: the value SetAttributes
    ' left in oDirect goes into the byte of each record that holds it.
    Private m_ChangeCmd As Short
    Private m_ChangeVal As Short
    ' The 3D elevation or height of Change_z_c and Change_h_c.
    Private m_ChangeSng As Single

    ' Change_Text_c: the selected text is written again, where it stands, with the text
    ' SetAttributes left in oDirect.
    Private m_NewText As String

    Private Sub CyrazoAction_ChangeText()
        Dim v As Object
        Dim mat(3, 3) As Single
        If Not HasSelectStr() OrElse Not oDirect(avIndex).Get_DirectChange(v) OrElse Len(CStr(v)) = 0 Then Exit Sub
        m_NewText = CStr(v)
        If Right(m_NewText, 1) <> LibMath.Chr(13) Then m_NewText = m_NewText & LibMath.Chr(13)
        LibMath.MATidn(mat)
        m_TransMat = mat
        TransformOn = 1
        ShowObjects(0)
        TransformOn = 0
        m_TransMat = Nothing
        m_NewText = Nothing
        oDim(avIndex).IsChanged = True
        CyrazoAction_Redraw()
    End Sub

    ' Copy Cyrazo (CopyCYRAZO 1): the selected records go into the clipboard bytes through
    ' NearOnlySelectMth, each as a length and the record between its two marks. Paste (2): they
    ' come back through PasteCYRAZOClip, and are moved so that their lower left corner lies at
    ' the distance Copy_c was given.
    Private m_ClipFile As Short
    Private m_ClipPos As Integer

    Private Sub CyrazoAction_Clipboard()
        Dim xMn, yMn, zMn, xMx, yMx, zMx As Single
        Dim tmpfl, sBuf As String
        Dim erkod As Short
        If oDim(avIndex).CopyCYRAZO = 1 Then
            If Not HasSelectStr() Then Exit Sub
            tmpfl = LibGen.GetTempFile("~gv", oDim(avIndex).sWorkDir)
            LibFileIO.Openf(0, 2, tmpfl, m_ClipFile, erkod, 0, False)
            If erkod <> 0 Then Exit Sub
            m_ClipPos = 0
            m_ChangeCmd = CyrazoCommand.Copy_c
            ShowObjects(0)
            m_ChangeCmd = 0
            oModCyrazo(avIndex).NearOnlySelectMth(2, m_ClipFile, m_ClipPos, erkod, 0, StayOld, sBuf, oObjStr, SelectStr, AllSp, 3, tmpfl, MultiOn, LastRec, LastObjs, InHandles, lExistXpolylineIDs)
            Exit Sub
        End If
        If Not oModCyrazo(avIndex).PasteCYRAZOClip(oObjStr, SelectStr, AllSp, 3, LastRec) Then Exit Sub
        oDim(avIndex).IsChanged = True
        If GetSelectBounds(xMn, yMn, zMn, xMx, yMx, zMx) AndAlso (x1dist <> xMn Or y1dist <> yMn) Then
            x1dist = x1dist - xMn : y1dist = y1dist - yMn
            energty = CyrazoCommand.Move_c
            CyrazoAction_Transform()
        Else
            CyrazoAction_Redraw()
        End If
    End Sub

    Private Sub CyrazoAction_Change()
        Dim v As Object
        If Not HasSelectStr() OrElse Not oDirect(avIndex).Get_DirectChange(v) Then Exit Sub
        If energty = CyrazoCommand.Change_z_c Or energty = CyrazoCommand.Change_h_c Then m_ChangeSng = CSng(v) Else m_ChangeVal = CShort(v)
        m_ChangeCmd = energty
        ShowObjects(0)
        m_ChangeCmd = 0
        EraseAllZoomFiles()
        oDim(avIndex).IsChanged = True
        CyrazoAction_Redraw()
    End Sub

    ' Block_c: the selection becomes a block file (the name SetBlockName gave, else asked for)
    ' about the base point SetCordXY gave, and is replaced by one insert of it at that point.
    Private m_SaveSel As Boolean

    Private Sub CyrazoAction_Block()
        Dim sName, sTmp, sBlk, sLib As String
        Dim viewcl, boxans, problem, newblk, iTrns As Short
        Dim BlockLib As Short = 2
        Dim t2(3, 3) As Single
        Dim sProperties() As String
        Dim b(11) As Single
        Dim xBase, yBase As Single
        If Not HasSelectStr() Then Exit Sub
        oModCyrazo(avIndex).BlockDialogBox(viewcl, boxans, sName)
        If m_Cord Then xBase = m_x1 : yBase = m_y1
        m_Cord = False
        If boxans = 0 Or Len(sName) = 0 Then Exit Sub
        ' The file where InsertBlockMeth looks for the block (its name in capitals), and a copy
        ' in the library folder under the same name, where Insert Block lists *.BLK.
        LibGen.mikra(sName)
        sLib = oDim(avIndex).sLibDir & sName & ".BLK"
        oModSxd1(avIndex).GiveMeBlock(sName, sBlk)
        sTmp = oDim(avIndex).sWorkDir & "~block.AVX"
        ' The selected records alone, written as SAVEsxdFile writes a drawing, with the
        ' selection's extents in the header and limits from the base point, which
        ' GetBlocksRange gives an insert as the point it places.
        b(0) = dminx : b(1) = dminy : b(2) = dminz : b(3) = dmaxx : b(4) = dmaxy : b(5) = dmaxz
        b(6) = wdminx : b(7) = wdminy : b(8) = wdminz : b(9) = wdmaxx : b(10) = wdmaxy : b(11) = wdmaxz
        GetSelectBounds(dminx, dminy, dminz, dmaxx, dmaxy, dmaxz)
        wdminx = xBase : wdminy = yBase : wdminz = 0 : wdmaxx = dmaxx : wdmaxy = dmaxy : wdmaxz = dmaxz
        GetAllHandles(lExistHandles, 1, False)
        savefile = sTmp
        m_SaveSel = True
        onlyselect = 3
        ShowObjects(0)
        m_SaveSel = False
        savefile = vbNullString
        Erase lExistHandles
        dminx = b(0) : dminy = b(1) : dminz = b(2) : dmaxx = b(3) : dmaxy = b(4) : dmaxz = b(5)
        wdminx = b(6) : wdminy = b(7) : wdminz = b(8) : wdmaxx = b(9) : wdmaxy = b(10) : wdmaxz = b(11)
        LibFileIO.DeleteFile(sBlk)
        If Not oModCyrazo(avIndex).CopyAndConvertToBlockFile(sTmp, sBlk, True) Then Exit Sub
        LibFileIO.DeleteFile(sTmp)
        If sLib <> sBlk Then
            LibFileIO.MakeDirectory(oDim(avIndex).sLibDir)
            LibFileIO.BinCopyFiles(sBlk, sLib)
        End If
        oModCyrazo(avIndex).InsertBlockMeth(BFKill, sName, sBlk, problem, newblk, BlockLib)
        If problem <> 0 Then Exit Sub
        ShowObjects_putundostr(1, avIndex, 0, 0)
        eraseon = 1
        ShowObjects(0)
        eraseon = 0
        EraseSelStr()
        ' The insert's matrix, through which NearInsertBLOCK takes the block's box, starts as the
        ' identity.
        LibMath.MATidn(t2)
        InsertBlock(newblk, sName, xBase, yBase, 0, iTrns, t2, sProperties)
        oDim(avIndex).IsChanged = True
        CyrazoAction_Redraw()
    End Sub

    ' DXF (or DWG) file given by Add_DXF, read in at its base point through the engine's reader.
    Private Sub CyrazoAction_DxfIn()
        Dim sFile, sLayers As String
        Dim X, Y, z As Single
        Dim sProperties() As String
        Dim fNoText, fNoBlock, fNoDimension As Boolean
        Dim oAcad As New cAcad
        oDirect(avIndex).Get_DxfInData(sFile, sLayers, X, Y, z, sProperties, fNoText, fNoBlock, fNoDimension)
        If oAcad.ImportACADFile(sFile, X, Y, z, sLayers, sProperties, fNoText, fNoBlock, fNoDimension, avIndex) Then
            oDim(avIndex).IsChanged = True
            CyrazoAction_Redraw()
        End If
    End Sub

    ' The drawing plotted to the file PrintToFile names (sPlotFile): each line segment goes to the
    ' plot's .TPL file, which PlotExec hands to avPlot to write the PLT or PIC file.
    Private Sub CyrazoAction_PlotOut()
        Dim h() As Integer, t() As CyrazoItemType, sProps() As Object, vData() As Object
        Dim xyz() As Single
        Dim i, j As Integer
        Dim ern, boxans As Short
        ' CheckOverPltFiles takes the file type from the command (PLT or PIC) for PlotExec.
        oModLb1(avIndex).CheckOverPltFiles(oDim(avIndex).sPlotFile, boxans, energty, True)
        If boxans = 0 Then Exit Sub
        oModCyrazo(avIndex).OpenPrintFile()
        If GetAllHandles(h, 0, False) > 0 AndAlso GetSxdProperties(h, t, sProps, vData) Then
            For i = 1 To UBound(vData)
                If TypeOf vData(i) Is Single() Then
                    xyz = vData(i)
                    For j = 1 To UBound(xyz) - 5 Step 6
                        oModCyrazo(avIndex).PushPlotLine(xyz(j), xyz(j + 1), xyz(j + 3), xyz(j + 4), 1, 0, 1)
                    Next j
                End If
            Next i
        End If
        oModCyrazo(avIndex).ClosePrintFile()
        oModLb1(avIndex).PlotExec(ern)
    End Sub

    ' The selection written to the DXF file PrintToDXF names, with its base point; lines,
    ' polylines, points, circles, texts and shape outlines go out as DXF entities.
    Private Sub CyrazoAction_DxfOut()
        Dim sFile As String
        Dim X, Y, z As Single
        Dim xMn, yMn, zMn, xMx, yMx, zMx As Single
        oDirect(avIndex).Get_DxfOutData(sFile, X, Y, z)
        If Len(sFile) = 0 Or Not HasSelectStr() Then Exit Sub
        GetSelectBounds(xMn, yMn, zMn, xMx, yMx, zMx)
        oModCyrazo(avIndex).OpenDxf(sFile, X, Y, z, xMn, yMn, zMn, xMx, yMx, zMx)
        DxfOutOn = 1
        ShowObjects(0)
        DxfOutOn = 0
        oModCyrazo(avIndex).CloseDxf(xMn, yMn, xMx, yMx)
    End Sub

    Private Function ShowObjects_XDxf(ByVal idx As Short, ByVal kindline As Short, ByRef xyz() As Single) As Boolean
        Dim vX() As Object = ShowObjects_XPolyData(idx, kindline)
        If vX Is Nothing Then Return False
        xyz = ShowObjects_XSegments(vX, kindline)
        Return True
    End Function

    ' DXF entities for a record: each segment of a line, polyline or X polyline, a point, a whole circle, a
    ' text at its insertion point, or a shape's outline.
    Private Sub ShowObjects_DxfRecord(ByVal p As Single, ByVal reclen As Single, ByVal idx As Short, ByVal kindline As Short, ByVal DrawLay As Short, ByVal DrawClr As Short, ByVal DrawStyle1 As Short)
        Dim xyz() As Single, sProps() As String
        Dim i As Integer
        Dim cclr As Short
        Dim isBlock As Short
        Dim v() As Single, sText As String, TStyle, fTrans As Short, mat(,) As Single
        Dim ShapeT As CyrazoFill_t, ShapeType As CyrazoShapeType
        Dim xV(), yV(), zV() As Single
        oModCyrazo(avIndex).SetDxfLayer(DrawLay)
        oModCyrazo(avIndex).SetDxfColor(DrawClr)
        oModCyrazo(avIndex).SetDxfStyle(DrawStyle1)
        If ShowObjects_ArcData(p, kindline, v, sText, TStyle, mat, fTrans) Then
            If kindline = CyrazoItemType.Text_i Then
                oModCyrazo(avIndex).DxfTEXT(v(1), v(2), v(3), v(8), 0, vbNullString, oModSxd2(avIndex).GetCyrazoText(sText, TStyle).Text_t)
            ElseIf v(4) = v(5) AndAlso LibMath.fSamePoint(v(7), v(8), v(1) - v(4), v(2) - v(5)) Then
                oModCyrazo(avIndex).dxfCIRCLE(v(1), v(2), v(3), v(4))
            End If
        ElseIf ShowObjects_ShapeData(p, kindline, ShapeT, xV, yV, zV, ShapeType) > 0 Then
            oModCyrazo(avIndex).DxfPolygon(xV, yV, zV)
        ElseIf (ShowObjects_IsLineKind(kindline) AndAlso ShowObjects_RecData(p, reclen, kindline, xyz, sProps)) OrElse ShowObjects_XDxf(idx, kindline, xyz) Then
            If kindline = CyrazoItemType.Point_i Then
                oModCyrazo(avIndex).DxfPOINT(xyz(1), xyz(2), xyz(3))
                Exit Sub
            End If
            For i = 1 To UBound(xyz) - 5 Step 6
                cclr = DrawClr
                oModCyrazo(avIndex).NearDXFline(DrawLay, isBlock, xyz(i), xyz(i + 1), xyz(i + 2), xyz(i + 3), xyz(i + 4), xyz(i + 5), cclr, DrawClr, DrawStyle1)
            Next i
        End If
    End Sub

    ' True when a line, polyline, X polyline or point record at p crosses the select box (the
    ' engine's clipping test); other kinds answer with their bounds.
    Private Function ShowObjects_HitBox(ByVal p As Single, ByVal reclen As Single, ByVal idx As Short, ByVal kindline As Short, ByVal xMn As Single, ByVal yMn As Single, ByVal xMx As Single, ByVal yMx As Single) As Boolean
        Dim xyz() As Single, sProps() As String
        Dim vX() As Object
        Dim i As Integer
        Dim b1, b2, b3, b4, bc1, bc2, sOn As Single
        vX = ShowObjects_XPolyData(idx, kindline)
        If vX Is Nothing AndAlso (Not ShowObjects_IsLineKind(kindline) OrElse Not ShowObjects_RecData(p, reclen, kindline, xyz, sProps)) Then
            Return xMn <= selx2m AndAlso xMx >= selx1m AndAlso yMn <= sely2m AndAlso yMx >= sely1m
        End If
        If kindline = CyrazoItemType.Point_i Then
            Return xyz(1) >= selx1m AndAlso xyz(1) <= selx2m AndAlso xyz(2) >= sely1m AndAlso xyz(2) <= sely2m
        End If
        If Not vX Is Nothing Then xyz = ShowObjects_XSegments(vX, kindline)
        ' SxdSelectLine also moves the select centre; the box and centre are kept as they were.
        b1 = selx1m : b2 = sely1m : b3 = selx2m : b4 = sely2m : bc1 = selxc : bc2 = selyc : sOn = selecton
        selecton = 0
        For i = 1 To UBound(xyz) - 5 Step 6
            If SxdSelectLine(xyz(i), xyz(i + 1), xyz(i + 3), xyz(i + 4)) Then ShowObjects_HitBox = True : Exit For
        Next i
        selx1m = b1 : sely1m = b2 : selx2m = b3 : sely2m = b4 : selxc = bc1 : selyc = bc2 : selecton = sOn
    End Function

#Region "ShowObjects"
    ' Transform the TransformOn pass applies to the selection, and the items it collects; they
    ' are written after the walk, when the last buffer is back in sxdarr.
    Private m_TransMat(,) As Single
    Private m_TransItems As Collection

    ''' <summary>
    ''' Walks every live record of the drawing (all buffers, in order) and does what the flags
    ''' ask: handle passes (GetAvxHandles, CntHandles, CheckHandle, GetAttr, GetProperty,
    ''' GetSelectBorder, GetClipHandles, RedrawHandles), extents (noshow), save (onlyselect 3),
    ''' erase, undo enable, transform of the selection, or a plain draw (with RedrawLast or
    ''' RefreshText only the selection).
    ''' </summary>
    Public Sub ShowObjects(ByRef iSpeedup As Short)
        Dim nowi As Short
        Dim curindex As Single
        Dim p, reclen As Single
        Dim apo, rlen, flag1, idx, okap, maxre, enb As Short
        Dim ssegkm, soff0 As Short
        Dim enblpos, zpos, selcpos, kindpos, LayerPos, ColorPos, PaxPos, StylePos As Short
        Dim kindline, DrawLay, DrawClr, DrawPax1, DrawStyle1, Bk As Short
        Dim DrawHandle As Integer
        Dim AllSel As Short, RangeI1, RangeI2 As Short, RangeR1, RangeR2 As Single
        Dim fDraw, fChanged As Boolean
        Dim cnt, k As Integer
        Dim newClip As Integer
        Dim sNewSel As String
        Dim thandle, erkod As Short
        Dim tposit As Integer
        Dim km As String
        Dim Tmat(3, 3) As Single
        Dim xMn, yMn, zMn, xMx, yMx, zMx As Single
        Dim IsShape As Short
        Dim ShapeT As CyrazoFill_t
        Dim xyz() As Single
        Dim sProps() As String
        Dim e0 As Single
        Dim xS(), yS(), zS(), xyS() As Single
        Dim ShapeType As CyrazoShapeType
        Dim sText As String
        Dim TStyle, fTrans As Short
        Dim aMat(,) As Single

        If aasxdar = 0 Or objpoi = 0 Then
            If oDim(avIndex).GetAvxHandles = 1 Then oDim(avIndex).GetAvxHandles = 0
            If onlyselect = 3 Then onlyselect = 0
            Exit Sub
        End If
        oDim(avIndex).fHandlesJob = False
        prgSxd4.SetSomeFlags1(avIndex)
        LibMath.MATidn(Tmat)
        ' Which records count as selected: the range form AllSp & start & end, or 3-character
        ' entries Chr(buffer) & Mki(position).
        maxre = Len(SelectStr) \ 3
        If Len(SelectStr) = 9 AndAlso Left(SelectStr, 3) = AllSp Then
            AllSel = 1
            RangeI1 = LibMath.Asc(Mid(SelectStr, 4, 1)) : RangeR1 = LibMath.Fnr(LibMath.cvi(Mid(SelectStr, 5, 2)))
            RangeI2 = LibMath.Asc(Mid(SelectStr, 7, 1)) : RangeR2 = LibMath.Fnr(LibMath.cvi(Mid(SelectStr, 8, 2)))
        End If
        fDraw = Not (oDim(avIndex).fHandlesJob Or noshow = 1 Or onlyselect = 3 Or eraseon = 1 Or m_EnableSel <> 0 Or TransformOn = 1 Or DxfOutOn = 1 Or m_ChangeCmd <> 0)
        If noshow = 1 Then
            e0 = e_BigNumber
            PrgRest.SetDrawMaxMin(dmaxx, dminx, dmaxy, dminy, dmaxz, dminz, e0)
        End If
        If oDim(avIndex).GetSelectBorder Then
            e0 = e_BigNumber
            PrgRest.SetDrawMaxMin(xMaxSel, xMinSel, yMaxSel, yMinSel, zMaxSel, zMinSel, e0)
        End If
        If onlyselect = 3 Then
            LibFileIO.Openf(0, 2, savefile, thandle, erkod, 0, False)
            If erkod <> 0 Then onlyselect = 0 : Exit Sub
            oModCyrazo(avIndex).SxdFileHeader(km, filelabel, dmaxx, dminx, dmaxy, dminy, dmaxz, dminz, wdmaxx, wdminx, wdmaxy, wdminy, wdmaxz, wdminz)
            tposit = 0
            LibFileIO.PrintStreamX(thandle, tposit, km)
            ' A drawing keeps all its pictures (an empty list saves every one).
            prgSxd4.SaveExtraFileData(thandle, tposit, lExistHandles, lExistXpolylineIDs, 0, True, vbNullString, avIndex)
        End If
        If TransformOn = 1 Then
            m_TransItems = New Collection
            ' Moved originals are erased; the undo record brings them back.
            If StayOld = 0 Then ShowObjects_putundostr(1, avIndex, ssegkm, soff0)
        End If

        curindex = aasxdar
        SaveSxddata(curindex, sxdarr)
        For nowi = 1 To LibMath.Fni(aasxdar)
            If nowi <> curindex Then
                curindex = nowi
                LoadSxddata(curindex, sxdarr)
            End If
            fChanged = False
            If fDraw AndAlso RedrawLast = 0 AndAlso RefreshText = 0 Then
                oCyrazo(avIndex).RedrawMemory(sxdarr, Tmat, zx1, zy1, zx2, zy2)
            End If
            p = 1
            Do
                LibMemory.SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
                apo = LibMath.Fni(p)
                LibMemory.WordGetMidArr(ssegkm, soff0, apo, rlen)
                reclen = LibMath.Fnr(rlen)
                If reclen = 0 Then Exit Do
                idx = LibMath.Fni(p + 2)
                enb = LibMath.Fni(p + 3)
                LibMemory.ByteGetMidArr(ssegkm, soff0, enb, flag1)
                okap = 0
                If AllSel = 1 Then
                    ShowObjects_IsSelect(AllSel, SelectStr, maxre, nowi, apo, okap, RangeI1, RangeI2, RangeR1, RangeR2)
                ElseIf maxre > 0 Then
                    prgNew1.FindStrRecordVB(SelectStr, maxre, nowi, apo, okap)
                End If
                If flag1 = 0 Then
                    ' A dead record only matters to an undo that brings it back.
                    If m_EnableSel = 1 And okap <> 0 Then
                        LibMemory.BytePutMidArr(ssegkm, soff0, enb, 1)
                        fChanged = True
                    End If
                    GoTo NextRecord
                End If
                LibApi.AsmSxdVal(idx, enblpos, zpos, selcpos, kindpos, LayerPos, ColorPos, PaxPos, StylePos)
                Bk = 300
                prgNew1.AsmAscGetDrawVals(Bk, ssegkm, soff0, kindpos, kindline, DrawLay, DrawClr, DrawPax1, DrawStyle1, DrawHandle)
                With oDim(avIndex)
                    If .GetAvxHandles <> 0 AndAlso (.GetAvxHandlesType <> 1 Or okap <> 0) Then
                        cnt = cnt + 1
                        If .GetAvxHandles = 2 AndAlso cnt <= UboundLngX(CountHandles) Then
                            CountHandles(cnt) = DrawHandle
                            If fIsSaving AndAlso (kindline = XPolyline_i Or kindline = XBlockPolyline_i) Then
                                lExistXpolylineIDs(cnt) = ShowObjects_DataId(idx)
                            End If
                        End If
                    End If
                    If .CntHandles AndAlso ShowObjects_HandleIndex(DrawHandle) <> 0 Then
                        sNewSel = sNewSel & LibMath.Chr(nowi) & LibMath.Mki(apo)
                    End If
                    If .CheckHandle > 0 AndAlso DrawHandle = .CheckHandle AndAlso okap <> 0 Then .CheckHandle = -1
                    If .GetAttr Or .GetProperty Then k = ShowObjects_HandleIndex(DrawHandle) Else k = 0
                    If k <> 0 AndAlso .GetAttr Then
                        Dim AvCoord(3) As Single, lsim As Short
                        vAttr(k).Type_a = kindline
                        vAttr(k).Layer_a = DrawLay
                        vAttr(k).Color_a = DrawClr
                        vAttr(k).Width_a = DrawPax1
                        vAttr(k).Style_a = DrawStyle1
                        oModCyrazo(avIndex).Zet3d(ssegkm, soff0, idx, 22, 12, 1, AvCoord, lsim)
                        vAttr(k).Elevation3D_a = AvCoord(1)
                        vAttr(k).Height3D_a = AvCoord(2)
                        If ShowObjects_ArcData(p, kindline, xyS, sText, TStyle, aMat, fTrans) AndAlso kindline = CyrazoItemType.Text_i Then
                            vAttr(k).Text_a = oModSxd2(avIndex).GetCyrazoText(sText, TStyle)
                        End If
                        If ShowObjects_ShapeData(p, kindline, ShapeT, xS, yS, zS, ShapeType) > 0 Then
                            vAttr(k).Fill_a = ShapeT
                            vAttr(k).ShapeType_a = ShapeType
                        End If
                    End If
                    If k <> 0 AndAlso .GetProperty Then
                        iPropType(k) = kindline
                        If ShowObjects_RecData(p, reclen, kindline, xyz, sProps) Then
                            If ShowObjects_ShapeData(p, kindline, ShapeT, xS, yS, zS, ShapeType) > 0 Then oMath(avIndex).SetCyrazoShapeVertices(xS, yS, zS, xyz)
                            ' A text or ellipse as GetTextGeometry/GetEllipseGeometry read it: its
                            ' data at 7 to 18 (point or centre first), its matrix at 19 to 27.
                            If ShowObjects_ArcData(p, kindline, xyS, sText, TStyle, aMat, fTrans) Then
                                ReDim Preserve xyz(27)
                                For j As Integer = 0 To 11 : xyz(7 + j) = xyS(1 + j) : Next
                                For j As Integer = 0 To 8 : xyz(19 + j) = aMat(1 + j \ 3, 1 + j Mod 3) : Next
                                ' A text's height, angle and width at 9, 10 and 12, measured as
                                ' cAnalyze measures them; its point at 7 and 8 as drawn.
                                If kindline = CyrazoItemType.Text_i Then oModSxd2(avIndex).GetTextGeometry(sText, TStyle, 0, 0, 0, 0, xyS(1), xyS(2), xyS(4), xyS(5), 0, 0, fTrans, aMat, xyz(7), xyz(8), xyz(9), xyz(10), xyz(12))
                            End If
                            vPropArr(k) = sProps
                            vPropData(k) = xyz
                        End If
                    End If
                    If (.GetSelectBorder And okap <> 0) Or .GetClipHandles Or noshow = 1 Then
                        If ShowObjects_Border(p, reclen, xMn, yMn, zMn, xMx, yMx, zMx) Then
                            If .GetSelectBorder And okap <> 0 Then
                                PrgRest.LineMinMaxXYZ(xMinSel, xMaxSel, yMinSel, yMaxSel, zMinSel, zMaxSel, xMn, yMn, zMn, xMx, yMx, zMx)
                            End If
                            If noshow = 1 Then
                                PrgRest.LineMinMaxXYZ(dminx, dmaxx, dminy, dmaxy, dminz, dmaxz, xMn, yMn, zMn, xMx, yMx, zMx)
                            End If
                            If .GetClipHandles AndAlso ShowObjects_HitBox(p, reclen, idx, kindline, xMn, yMn, xMx, yMx) Then
                                IsShape = If(ShowObjects_ShapeData(p, kindline, ShapeT, xS, yS, zS, ShapeType) > 0, 1, 0)
                                ShowObjects_AddClipHandle(avIndex, 1, newClip, IsShape, ShapeT, DrawHandle)
                            End If
                        End If
                    End If
                    If .RedrawHandles AndAlso (.RedrawAllItems OrElse ShowObjects_HandleIndex(DrawHandle) <> 0) Then
                        If .ItemType = CyrazoItemType.Any_i Or .ItemType = kindline Then
                            ShowObjects_DrawRecord(p, reclen, ColorPos, .ShowClr)
                        End If
                    End If
                End With
                If onlyselect = 3 AndAlso m_SaveSel AndAlso okap = 0 Then
                    ' A block file takes the selected records only.
                ElseIf onlyselect = 3 Then
                    ' Each live record is written as its length token followed by its bytes, the
                    ' layout LOADsxdFile reads back after \ENDHEADER.
                    Dim sRec As String
                    LibMemory.ApoArrString(sxdarr, p, reclen, sRec)
                    LibFileIO.PrintStreamX(thandle, tposit, LibMath.Mki(rlen))
                    LibFileIO.PrintStringInFileX(thandle, tposit, sRec)
                ElseIf okap <> 0 Then
                    If DxfOutOn = 1 Then
                        ShowObjects_DxfRecord(p, reclen, idx, kindline, DrawLay, DrawClr, DrawStyle1)
                    ElseIf m_ChangeCmd = CyrazoCommand.Copy_c Then
                        Dim sClip As String
                        LibMemory.ApoArrString(sxdarr, p + 3, reclen - 4, sClip)
                        LibFileIO.PrintStreamX(m_ClipFile, m_ClipPos, LibMath.Mki(LibMath.Fni(reclen - 4)) & sClip)
                    ElseIf m_ChangeCmd = CyrazoCommand.Change_z_c Or m_ChangeCmd = CyrazoCommand.Change_h_c Then
                        ' Settings 5 and 6 of ChangeObjectSet: the elevation and the height.
                        oModCyrazo(avIndex).ChangeObjectSet(ssegkm, soff0, kindpos, DrawLay, DrawClr, DrawPax1, DrawStyle1, If(m_ChangeCmd = CyrazoCommand.Change_z_c, 5S, 6S), m_ChangeSng, drawtrans, 0, kindline, 0)
                        fChanged = True
                    ElseIf m_ChangeCmd <> 0 Then
                        Select Case m_ChangeCmd
                            Case CyrazoCommand.Change_Color_c : k = ColorPos
                            Case CyrazoCommand.Change_Width_c : k = PaxPos
                            Case CyrazoCommand.Change_Layer_c : k = LayerPos
                            Case Else : k = StylePos
                        End Select
                        ' A point style applies to points only, a line style to the rest.
                        If (m_ChangeCmd = CyrazoCommand.Change_Ptype_c) = (kindline = CyrazoItemType.Point_i) Or (m_ChangeCmd <> CyrazoCommand.Change_Ptype_c And m_ChangeCmd <> CyrazoCommand.Change_Ltype_c) Then
                            LibMemory.BytePutMidArr(ssegkm, soff0, k, m_ChangeVal)
                            fChanged = True
                        End If
                    ElseIf eraseon = 1 Or m_EnableSel = -1 Then
                        ShowObjects_DisAble(ssegkm, soff0, flag1, enb)
                        fChanged = True
                    ElseIf TransformOn = 1 Then
                        ' SetProperty replaces only the listed items, with the data the caller gave.
                        If oDim(avIndex).SetProperty Then k = ShowObjects_HandleIndex(DrawHandle) Else k = -1
                        Dim vItem As Object = Nothing
                        If k <> 0 AndAlso ShowObjects_RecData(p, reclen, kindline, xyz, sProps) Then
                            If ShowObjects_ArcData(p, kindline, xyS, sText, TStyle, aMat, fTrans) Then
                                vItem = New Object() {xyS, sText, TStyle, aMat}
                            ElseIf ShowObjects_ShapeData(p, kindline, ShapeT, xS, yS, zS, ShapeType) > 0 Then
                                vItem = New Object() {xS, yS, zS, ShapeT, ShapeType}
                            ElseIf kindline = XPolyline_i Or kindline = XBlockPolyline_i Then
                                vItem = ShowObjects_XPolyData(idx, kindline)
                            ElseIf kindline = CyrazoItemType.Block_i Then
                                vItem = ShowObjects_BlockData(p, xyz)
                            ElseIf ShowObjects_IsLineKind(kindline) Then
                                vItem = xyz
                            End If
                        End If
                        If Not vItem Is Nothing Then
                            If k > 0 Then ShowObjects_NewData(k, xyz, sProps)
                            If k > 0 AndAlso ShowObjects_IsLineKind(kindline) Then vItem = xyz
                            If k > 0 AndAlso kindline = CyrazoItemType.Block_i Then vItem(3) = xyz
                            If k > 0 AndAlso kindline = CyrazoItemType.Shape_i AndAlso oMath(avIndex).GetCyrazoShapeVertices(xyz, xS, yS, zS, False) Then vItem = New Object() {xS, yS, zS, ShapeT, ShapeType}
                            ' A text or ellipse from the data as GetProperties hands it: an ellipse's at 7
                            ' to 18, a text's Z at 15 (its 7 to 12 are measured), the matrix at 19 to 27.
                            If k > 0 AndAlso UBound(xyz) >= 27 AndAlso (kindline = CyrazoItemType.Text_i Or kindline = CyrazoItemType.Ellipse_i) Then
                                If kindline = CyrazoItemType.Text_i Then xyS(3) = xyz(15) Else Array.Copy(xyz, 7, xyS, 1, 12)
                                For j As Integer = 0 To 8 : aMat(1 + j \ 3, 1 + j Mod 3) = xyz(19 + j) : Next
                            End If
                            m_TransItems.Add(New Object() {kindline, vItem, sProps, DrawLay, DrawClr, DrawPax1, DrawStyle1})
                            If StayOld = 0 Then
                                ShowObjects_DisAble(ssegkm, soff0, flag1, enb)
                                fChanged = True
                            End If
                        End If
                    ElseIf fDraw AndAlso RedrawLast = 1 Then
                        ShowObjects_DrawRecord(p, reclen, ColorPos, m_LastClr)
                    End If
                ElseIf fDraw AndAlso RefreshText = 1 AndAlso LibMath.Chr(nowi) & LibMath.Mki(apo) = LastRec Then
                    ' RedrawNewText: only the record written last.
                    ShowObjects_DrawRecord(p, reclen, ColorPos, -1)
                End If
NextRecord:
                p = p + reclen
            Loop
            If fChanged Then SaveSxddata(curindex, sxdarr)
        Next nowi
        If curindex <> aasxdar Then LoadSxddata(aasxdar, sxdarr)

        With oDim(avIndex)
            If .GetAvxHandles = 1 Then .GetAvxHandles = cnt
            If .CntHandles Then SelectStr = sNewSel
            .fHandlesJob = False
        End With
        If noshow = 1 AndAlso dmaxx < dminx Then
            e0 = 0
            PrgRest.SetDrawMaxMin(dmaxx, dminx, dmaxy, dminy, dmaxz, dminz, e0)
        End If
        If onlyselect = 3 Then
            LibFileIO.Closef(thandle, erkod)
            onlyselect = 0
        End If
        If TransformOn = 1 Then
            ' The writers draw each new item through RedrawLastObjects, a plain pass.
            TransformOn = 0
            ShowObjects_WriteTransformed()
            TransformOn = 1
        End If
    End Sub

    ' Writes the items the transform pass collected, moved by m_TransMat, as new items; they
    ' become the selection and are recorded as new for undo.
    Private Sub ShowObjects_WriteTransformed()
        Dim item() As Object
        Dim xyz() As Single, sProps() As String
        Dim kind, iLayer, iClr, iWidth, iStyle As Short
        Dim i, n, nV As Integer
        Dim sNew As String
        ' The writers' own undo records are paused: the new items are recorded once, below.
        Dim fPause As Boolean = oDim(avIndex).UndoPause
        oDim(avIndex).UndoPause = True
        For Each item In m_TransItems
            kind = item(0) : sProps = item(2)
            iLayer = item(3) : iClr = item(4) : iWidth = item(5) : iStyle = item(6)
            If kind = CyrazoItemType.Text_i Or kind = CyrazoItemType.Ellipse_i Then
                ShowObjects_WriteArc(kind, item(1), iClr, iWidth, iStyle, iLayer, sProps)
            ElseIf kind = CyrazoItemType.Block_i Then
                ShowObjects_WriteBlock(item(1), iClr, iWidth, iStyle, iLayer, sProps)
            ElseIf kind = CyrazoItemType.Shape_i Then
                Dim xS() As Single = item(1)(0), yS() As Single = item(1)(1), zS() As Single = item(1)(2)
                Dim ShapeT As CyrazoFill_t = item(1)(3)
                Dim ShapeType As CyrazoShapeType = item(1)(4)
                For i = 1 To UBound(xS)
                    LibMath.Transform2xy(xS(i), yS(i), m_TransMat)
                Next i
                Direct_SxdShape(xS, yS, zS, iClr, iWidth, iStyle, iLayer, sProps, ShapeT, ShapeType)
            ElseIf kind = XPolyline_i Or kind = XBlockPolyline_i Then
                Dim vX() As Object = item(1)
                Dim j As Integer
                For j = 0 To UBound(vX) Step 3
                    Dim xA() As Single = vX(j), yA() As Single = vX(j + 1)
                    For i = 1 To UBound(xA)
                        LibMath.Transform2xy(xA(i), yA(i), m_TransMat)
                    Next i
                Next j
                Dim x1() As Single = vX(0), y1() As Single = vX(1), z1() As Single = vX(2)
                If kind = XPolyline_i Then
                    Direct_SxdXPolyLine(x1, y1, z1, iClr, iWidth, iStyle, iLayer, sProps)
                Else
                    Dim x2() As Single = vX(3), y2() As Single = vX(4), z2() As Single = vX(5)
                    Direct_SxdXBlockPolyLine(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, sProps)
                End If
            Else
                xyz = item(1)
                n = UBound(xyz)
                For i = 1 To n Step 3
                    LibMath.Transform2xy(xyz(i), xyz(i + 1), m_TransMat)
                Next i
                If kind = CyrazoItemType.Polyline_i Then
                    ' Segments run start to end, so the vertices are each start and the last end.
                    nV = n \ 6 + 1
                    Dim xV(nV), yV(nV), zV(nV) As Single
                    For i = 1 To nV - 1
                        xV(i) = xyz((i - 1) * 6 + 1) : yV(i) = xyz((i - 1) * 6 + 2) : zV(i) = xyz((i - 1) * 6 + 3)
                    Next i
                    xV(nV) = xyz(n - 2) : yV(nV) = xyz(n - 1) : zV(nV) = xyz(n)
                    Direct_SxdPolyLine(xV, yV, zV, iClr, iWidth, iStyle, iLayer, sProps)
                ElseIf kind = CyrazoItemType.Point_i Then
                    Direct_SxdPoint(xyz(1), xyz(2), xyz(3), iClr, iWidth, iStyle, iLayer, sProps)
                Else
                    Direct_SxdLine(xyz(1), xyz(2), xyz(3), xyz(4), xyz(5), xyz(6), iClr, iWidth, iStyle, iLayer, sProps)
                End If
            End If
            sNew = sNew & LastRec
        Next item
        oDim(avIndex).UndoPause = fPause
        m_TransItems = Nothing
        If Len(sNew) Then
            SelectStr = sNew
            ' With the originals erased, the record continues their kind 1 record.
            Dim ukind As Short = If(StayOld = 0, -3, 3)
            oModSxd1(avIndex).PutNowUndoString(ukind, SelectStr)
            If oDim(avIndex).SetProperty Then EraseSelStr()
        ElseIf StayOld = 0 Then
            EraseSelStr()
        End If
    End Sub

    ' A text or ellipse written again under m_TransMat. A text's matrix works on the drawn text
    ' itself, so the text keeps its insertion point and scale and its matrix takes the transform.
    ' An ellipse is drawn through its own matrix, a turn about its centre: its centre moves, its
    ' radii take the transform's scale, and its matrix becomes its turn times the transform's
    ' turn (the transform's linear part over the scale), about the new centre, so it stands where
    ' the transform puts the drawn ellipse. A mirror's turn is made one by the ellipse's own
    ' mirror about its first axis, which flips its arc ends and swaps them; corners of a whole
    ' ellipse are made again about the new centre.
    Private Sub ShowObjects_WriteArc(ByVal kind As Short, ByVal vItem() As Object, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByRef sProps() As String)
        Dim v() As Single = CType(vItem(0), Single()).Clone()
        Dim tMat(,) As Single
        Dim done, iTrns, TStyle As Short
        Dim fDet, fScale, fSign, x0, y0, xc, yc As Single
        Dim fCorners As Boolean
        If kind = CyrazoItemType.Text_i Then
            tMat = CType(vItem(3), Single(,)).Clone()
            TStyle = vItem(2)
            LibMath.MATmul(tMat, m_TransMat, done)
            LibMath.MATputres(tMat, done)
            If prgSxd4.ArrayHasTrans(tMat) Then iTrns = 1
            Direct_SxdText(If(m_NewText, oModSxd2(avIndex).GetCyrazoText(CStr(vItem(1)), TStyle).Text_t), v(1), v(2), v(3), v(4), v(5), iTrns, tMat, TStyle, iClr, iWidth, iStyle, iLayer, sProps)
            Exit Sub
        End If
        fDet = m_TransMat(1, 1) * m_TransMat(2, 2) - m_TransMat(1, 2) * m_TransMat(2, 1)
        fScale = CSng(System.Math.Sqrt(System.Math.Abs(fDet)))
        fSign = If(fDet < 0, -1, 1)
        fCorners = LibMath.fSamePoint(v(7), v(8), v(1) - v(4), v(2) - v(5)) And LibMath.fSamePoint(v(10), v(11), v(1) + v(4), v(2) + v(5))
        ' The drawn centre, under its own matrix and the transform.
        tMat = CType(vItem(3), Single(,)).Clone()
        xc = v(1) : yc = v(2) : x0 = v(1) : y0 = v(2)
        LibMath.Transform2xy(xc, yc, tMat)
        LibMath.Transform2xy(xc, yc, m_TransMat)
        tMat(3, 1) = 0 : tMat(3, 2) = 0
        LibMath.MATmul(tMat, m_TransMat, done)
        LibMath.MATputres(tMat, done)
        For j As Integer = 1 To 2
            tMat(1, j) = tMat(1, j) / fScale : tMat(2, j) = tMat(2, j) * fSign / fScale
        Next j
        LibMath.Transform2xy(v(1), v(2), m_TransMat)
        tMat(3, 1) = xc - v(1) * tMat(1, 1) - v(2) * tMat(2, 1)
        tMat(3, 2) = yc - v(1) * tMat(1, 2) - v(2) * tMat(2, 2)
        v(4) = v(4) * fScale : v(5) = v(5) * fScale
        If fCorners Then
            v(7) = v(1) - v(4) : v(8) = v(2) - v(5) : v(10) = v(1) + v(4) : v(11) = v(2) + v(5)
        Else
            v(7) = v(1) + (v(7) - x0) * fScale : v(8) = v(2) + (v(8) - y0) * fScale * fSign
            v(10) = v(1) + (v(10) - x0) * fScale : v(11) = v(2) + (v(11) - y0) * fScale * fSign
            If fDet < 0 Then
                Dim t As Single
                t = v(7) : v(7) = v(10) : v(10) = t
                t = v(8) : v(8) = v(11) : v(11) = t
            End If
        End If
        Direct_SxdEllipse(v(7), v(8), v(9), v(10), v(11), v(12), v(1), v(2), v(3), v(4), v(5), v(6), iClr, iWidth, iStyle, iLayer, sProps, If(prgSxd4.ArrayHasTrans(tMat), tMat, Nothing))
    End Sub

    ' A block insert written again under m_TransMat: its matrix takes the transform, after a move
    ' by the change of its box's first corner where SetProperties gave it new data. InsertBlock
    ' takes the block's base point moved by the matrix's translation, and the z that puts the
    ' box's lowest z at the data's.
    Private Sub ShowObjects_WriteBlock(ByVal vItem() As Object, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByRef sProps() As String)
        Dim tMat(,) As Single = CType(vItem(1), Single(,)).Clone()
        Dim d0() As Single = vItem(2), d() As Single = vItem(3)
        Dim sName As String = vItem(0), sBlk As String
        Dim mxx, mnx, mxy, mny, mxz, mnz, bsX, bsY, bsZ As Single
        Dim done, iTrns As Short
        tMat(3, 1) = tMat(3, 1) + d(1) - d0(1) : tMat(3, 2) = tMat(3, 2) + d(2) - d0(2)
        LibMath.MATmul(tMat, m_TransMat, done)
        LibMath.MATputres(tMat, done)
        If prgSxd4.ArrayHasTrans(tMat) Then iTrns = 1
        oModSxd1(avIndex).GiveMeBlock(sName, sBlk)
        oModSxd1(avIndex).GetBlocksRange(sBlk, mxx, mnx, mxy, mny, mxz, mnz, bsX, bsY, bsZ)
        oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
        InsertBlock(0, sName, tMat(3, 1) + bsX, tMat(3, 2) + bsY, d(3) - mnz + bsZ, iTrns, tMat, sProps)
        oDim(avIndex).sMySets = vbNullString
    End Sub

    ' Geometry and properties SetSxdProperties gave for item k: a Single array of xyz triples,
    ' and a String array or a comma separated String.
    Private Sub ShowObjects_NewData(ByVal k As Integer, ByRef xyz() As Single, ByRef sProps() As String)
        If TypeOf vPropData(k) Is Single() Then xyz = CType(vPropData(k), Single())
        If TypeOf vPropArr(k) Is String() Then
            sProps = CType(vPropArr(k), String())
        ElseIf TypeOf vPropArr(k) Is String Then
            sProps = Split("," & CStr(vPropArr(k)), ",")
        End If
    End Sub

    ' Index (1 based) of a handle in InHandles, 0 when it is not there.
    Private Function ShowObjects_HandleIndex(ByVal lHandle As Integer) As Integer
        Dim i As Integer
        For i = 1 To UboundLngX(InHandles)
            If InHandles(i) = lHandle Then Return i
        Next i
        Return 0
    End Function

    ' Key of the coordinate data of an X polyline record: a 2-byte length and the text, 46 bytes
    ' past the record data start idx (as cAnalyze reads it).
    Private Function ShowObjects_DataId(ByVal idx As Short) As String
        Dim ssegkm, soff0, iLen, idxDataId As Short
        Dim lStrPos, lStrLen As Single
        Dim DataId As String
        LibMemory.SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
        idxDataId = LibMath.Fni(LibMath.Fnr(idx) + 46)
        LibMemory.WordGetMidArr(ssegkm, soff0, idxDataId, iLen)
        lStrLen = LibMath.Fnr(iLen)
        lStrPos = LibMath.Fnr(idxDataId) + 2
        LibMemory.ApoArrString(sxdarr, lStrPos, lStrLen, DataId)
        Return DataId
    End Function

    ''' <summary>
    ''' Coordinates (six Singles per segment, from index 1) and properties of a record at p, read
    ''' as cAnalyze reads them: the data from 24 bytes past the record start up to the property
    ''' chain, which is read backwards from the record end. A polyline gives all its segments,
    ''' any other kind its first block (a line's ends, a text's or ellipse's box corners).
    ''' </summary>
    Private Function ShowObjects_RecData(ByVal p As Single, ByVal reclen As Single, ByVal kindline As Short, ByRef xyz() As Single, ByRef sProps() As String) As Boolean
        Dim ssegkm, soff0, iCount As Short
        Dim sym, propPos, propLen, nBytes As Single
        Dim n, i, nLinks As Integer
        Dim s As String
        sym = p + reclen - 1
        ReDim sProps(0)
        If oDim(avIndex).Properties_On Then
            sym = sym - 2
            LibMemory.SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
            Do
                LibMemory.WordGetMidArr(ssegkm, soff0, LibMath.Fni(sym), iCount)
                If iCount <= 0 Then Exit Do
                n = n + 1
                ReDim Preserve sProps(n)
                propPos = sym - iCount + 1
                propLen = iCount - 1
                LibMemory.ApoArrString(sxdarr, propPos, propLen, sProps(n))
                sym = sym - iCount - 2
            Loop
        End If
        If kindline = CyrazoItemType.Polyline_i Then nLinks = Int((sym - p - 24) / 24) Else nLinks = 1
        If nLinks <= 0 Then Return False
        nBytes = nLinks * 24
        LibMemory.ApoArrString(sxdarr, p + 24, nBytes, s)
        ReDim xyz(nLinks * 6)
        For i = 1 To nLinks * 6
            xyz(i) = LibMath.cvs(Mid(s, (i - 1) * 4 + 1, 4))
        Next i
        Return True
    End Function

    Private Function ShowObjects_IsLineKind(ByVal kindline As Short) As Boolean
        Return kindline = CyrazoItemType.Line_i Or kindline = CyrazoItemType.Point_i Or kindline = CyrazoItemType.Polyline_i
    End Function

    ''' <summary>
    ''' Text and ellipse records as cAnalyze reads them: v(1..3) the insertion point or centre,
    ''' v(4..6) the text scale or the radii, v(7..12) an arc's two ends; the text and its font
    ''' (TStyle), and the item's own matrix (fTrans 1 when it transforms).
    ''' </summary>
    Private Function ShowObjects_ArcData(ByVal p As Single, ByVal kindline As Short, ByRef v() As Single, ByRef sText As String, ByRef TStyle As Short, ByRef mat(,) As Single, ByRef fTrans As Short) As Boolean
        Dim ssegkm, soff0, pos, iLen, iDim3 As Short
        Dim iParamLen As Short = 68
        Dim sPos, sLen As Single
        Dim s, sDetect, sParam As String
        Dim i As Integer
        If kindline <> CyrazoItemType.Text_i And kindline <> CyrazoItemType.Ellipse_i Then Return False
        LibMemory.ApoArrString(sxdarr, p + 48, 48, s)
        ReDim v(12)
        For i = 1 To 12
            v(i) = LibMath.cvs(Mid(s, (i - 1) * 4 + 1, 4))
        Next i
        sText = vbNullString
        If kindline = CyrazoItemType.Text_i Then
            ' A 2-byte length and the text 130 bytes past the record data start; the parameter
            ' block follows one byte after the text.
            LibMemory.SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
            pos = LibMath.Fni(p + 132)
            LibMemory.WordGetMidArr(ssegkm, soff0, pos, iLen)
            sLen = LibMath.Fnr(iLen)
            sPos = LibMath.Fnr(pos) + 2
            LibMemory.ApoArrString(sxdarr, sPos, sLen, sText)
            sPos = sPos + sLen + 1
        Else
            sPos = p + 97
        End If
        ReDim mat(3, 3)
        oModSxd2(avIndex).GetBlocksParam(sxdarr, sPos, sDetect, sParam, mat, iDim3, fTrans, iParamLen)
        If fTrans = 0 Then LibMath.MATidn(mat)
        TStyle = LibMath.cvi(Mid(sDetect, 1, 2))
        Return True
    End Function

    ' Vertices of an X polyline (x, y and z Single arrays, from index 1) or of an X block
    ' polyline (two such sets), kept in oMemCoordinate under the key the record holds, as
    ' cAnalyze reads them; Nothing for other kinds.
    Private Function ShowObjects_XPolyData(ByVal idx As Short, ByVal kindline As Short) As Object()
        Dim nSets, n, i As Integer
        Dim lLen As Integer
        Dim buf As Object
        Dim sId As String
        If kindline = XPolyline_i Then
            nSets = 3
        ElseIf kindline = XBlockPolyline_i Then
            nSets = 6
        Else
            Return Nothing
        End If
        sId = ShowObjects_DataId(idx)
        If Not oMemCoordinate(avIndex).ExistData(sId, lLen) OrElse Not oMemCoordinate(avIndex).PopData(sId, buf) Then Return Nothing
        n = lLen \ 4 \ nSets
        If n < 2 Then Return Nothing
        Dim v(nSets - 1) As Object
        For i = 0 To nSets - 1
            Dim a(n - 1) As Single
            System.Buffer.BlockCopy(CType(buf, Byte()), i * n * 4, a, 0, n * 4)
            v(i) = a
        Next i
        Return v
    End Function

    ' An X polyline's segments as x1 y1 z1 x2 y2 z2 from index 1: vertex to vertex, or for an X
    ' block polyline each vertex of the first set to the same one of the second.
    Private Function ShowObjects_XSegments(ByVal vX() As Object, ByVal kindline As Short) As Single()
        Dim i, j, n, o As Integer
        n = UBound(CType(vX(0), Single()))
        o = If(kindline = XPolyline_i, 1, 0)
        Dim xyz((n - o) * 6) As Single
        For i = 1 To n - o
            For j = 0 To 2
                xyz(i * 6 - 5 + j) = CType(vX(j), Single())(i)
                xyz(i * 6 - 2 + j) = If(o = 1, CType(vX(j), Single())(i + 1), CType(vX(j + 3), Single())(i))
            Next j
        Next i
        Return xyz
    End Function

    ' A block insert as cAnalyze reads it: its name and matrix 49 bytes past the record start,
    ' after its box xyz; the box twice, the second for the data SetProperties gives.
    Private Function ShowObjects_BlockData(ByVal p As Single, ByVal xyz() As Single) As Object()
        Dim sName, sParam As String
        Dim iDim3, fTrans As Short
        Dim mat(3, 3) As Single
        oModSxd2(avIndex).GetBlocksParam(sxdarr, p + 49, sName, sParam, mat, iDim3, fTrans, 68)
        Return New Object() {Trim(sName), mat, xyz, xyz}
    End Function

    ' Fill and vertices of a shape record (GetShapeData); the vertex count, 0 for other kinds.
    Private Function ShowObjects_ShapeData(ByVal p As Single, ByVal kindline As Short, ByRef ShapeT As CyrazoFill_t, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef ShapeType As CyrazoShapeType) As Integer
        If kindline <> CyrazoItemType.Shape_i Then Return 0
        Return prgSxd4.GetShapeData(sxdarr, LibMath.Fni(p + 23), ShapeT, xV, yV, zV, ShapeType)
    End Function

    ' Copies one record into a store of its own, closed by a zero length, for the cAnalyze
    ' passes of a single item.
    Private Sub ShowObjects_OneRecord(ByVal p As Single, ByVal reclen As Single, ByRef rec() As Short)
        Dim sRec As String
        Dim one As Single = 1
        LibMemory.ApoArrString(sxdarr, p, reclen, sRec)
        ReDim rec(Int(reclen / 2) + 2)
        LibMemory.StoArrString(rec, one, reclen, sRec)
    End Sub

    Private Function ShowObjects_Border(ByVal p As Single, ByVal reclen As Single, ByRef xMn As Single, ByRef yMn As Single, ByRef zMn As Single, ByRef xMx As Single, ByRef yMx As Single, ByRef zMx As Single) As Boolean
        Dim rec() As Short
        Dim Tmat(3, 3) As Single
        LibMath.MATidn(Tmat)
        ShowObjects_OneRecord(p, reclen, rec)
        oCyrazo(avIndex).GetMemoryBorder(rec, Tmat, xMn, yMn, zMn, xMx, yMx, zMx)
        ' An item the measure does not know leaves all six at zero.
        Return Not (xMn = 0 And yMn = 0 And xMx = 0 And yMx = 0)
    End Function

    ' Draws one record; a colour of -1 keeps its own, any other is drawn instead.
    Private Sub ShowObjects_DrawRecord(ByVal p As Single, ByVal reclen As Single, ByVal ColorPos As Short, ByVal iColor As Short)
        Dim rec() As Short
        Dim Tmat(3, 3) As Single
        Dim s, o As Short
        LibMath.MATidn(Tmat)
        ShowObjects_OneRecord(p, reclen, rec)
        If iColor >= 0 Then
            ' ColorPos counts from the buffer start; in the copy the record starts at byte 1.
            LibMemory.SegofDynar(VarPtr(rec, 0), s, o)
            LibMemory.BytePutMidArr(s, o, LibMath.Fni(LibMath.Fnr(ColorPos) - p + 1), iColor)
        End If
        oCyrazo(avIndex).RedrawMemory(rec, Tmat, zx1, zy1, zx2, zy2)
    End Sub
#End Region

    ''' <summary>
    ''' Measures the drawing's extents into the bounds GetBounds and GetBoundsDrawing report.
    ''' </summary>
    Public Sub CalcBoundsDrawing()
        noshow = 1
        ProgressType = CyrazoProgress.FindMinMax_p
        ShowObjects(0)
        noshow = 0
    End Sub

    ''' <summary>
    ''' The drawing's extents from the last CalcBoundsDrawing, in the control's order. False while
    ''' no extent has been measured.
    ''' </summary>
    Public Function GetBoundsDrawing(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        xMin = dminx : yMin = dminy : zMin = dminz
        xMax = dmaxx : yMax = dmaxy : zMax = dmaxz
        Return dmaxx > dminx Or dmaxy > dminy
    End Function

    ''' <summary>
    ''' Vertices of all items, as the control's GetAllNodes gives them.
    ''' </summary>
    Public Function GetAllNodes(ByRef X() As Single, ByRef Y() As Single) As Boolean
        Return oCyrazo(avIndex).GetAllNodes(X, Y)
    End Function

End Class

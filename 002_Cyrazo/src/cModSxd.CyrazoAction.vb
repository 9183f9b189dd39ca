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
        Dim bufmin, bufmax As Single
        oModCyrazo(avIndex).GetStartSxd(sxdmnf, butfil, pullfil, viewcl, horind, gselect, AllSp, ScrW, charh, charw, bufmin, bufmax, llnff, tx1, tx2, ty1, ty2, xminv, yminv, xmaxv, ymaxv, upycmnd, scrwx, scrwy, minscrx, minscry, nowin, cmndline, msgline)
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

    ' No command: keys, crosshair and clicks of the mode that is on.
    Private Sub CyrazoAction_Idle(ByRef iProgram As Short)
        Dim cs As String
        Dim xms, yms As Short
        Dim X, Y, vav As Single
        Dim noshst As Short, LineCnt As Short
        Dim fSelPointsDone As Boolean
        Dim tVertexSel As String
        Dim sProperties() As String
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
        If iProgram <> 2 Then Exit Sub
        SxdMouseXY(xms, yms, X, Y, vav)
        If lineon <> 0 Then
            If firstsec = 0 Then
                FirstX = X : FirstY = Y : FirstZ = GrSthZ1
                firstsec = 1
            Else
                Direct_SxdLine(FirstX, FirstY, FirstZ, X, Y, GrSthZ1, GrClr, GrPax, GrStyle, LayerNo, sProperties)
                FirstX = X : FirstY = Y
                oDim(avIndex).IsChanged = True
            End If
            noshst = 1
            CyrazoAction_EndLineOn(avIndex, noshst, fSelPointsDone, LineCnt, tVertexSel, sProperties)
        Else
            CyrazoAction_PickAt(xms, yms)
        End If
    End Sub

    ' A click with no drawing mode on selects what lies under the select box at the cursor.
    Private Sub CyrazoAction_PickAt(ByVal xms As Short, ByVal yms As Short)
        Dim bx1, by1, bx2, by2 As Single
        Dim cx1, cy1, cx2, cy2 As Single
        Dim vav As Single
        Dim lHandles() As Integer, lOld() As Integer
        Dim i, n As Integer
        SxdMouseXY(xms - selectw, yms + selectw, bx1, by1, vav)
        SxdMouseXY(xms + selectw, yms - selectw, bx2, by2, vav)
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
        If n = 0 Then
            If seladd = 0 Then CyrazoAction_Unselect()
            Exit Sub
        End If
        ' With seladd the picked items are added to the selection.
        If seladd <> 0 AndAlso GetAllHandles(lOld, 1, False) > 0 Then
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
                CalcBoundsDrawing()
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
                CyrazoAction_Transform()
            Case CyrazoCommand.FreehandPolyline_c
                CyrazoAction_Cancel(True)
                lineon = 1
                FreehandLineOn = 1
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
        CyrazoAction_Redraw()
    End Sub

    ' Move, copy, rotate, mirror, scale and matrix transform of the selection with the data the
    ' Set*Data routines stored, through the engine's 2D matrices. Copies keep the originals.
    Private Sub CyrazoAction_Transform()
        Dim mat(3, 3) As Single
        Dim dnr As Short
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

    ' Undo records the last Undo_c took back, for Redo_c.
    Private m_Redo As Collection

    ' Applies an undo record of kind 1 (erased items come back), 3 (new items go) or 16/17 (the
    ' view before a zoom); fRedo works the other way. True when the record was of such a kind.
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
        If Len(sBlockName) = 0 Then sBlockName = LibFileIO.sTrimExt3(prgSxd4.sTrimFName(sAvxFile))
        sBlkFile = sAvxFile
        BlockLib = 2
        oModCyrazo(avIndex).InsertBlockMeth(BFKill, sBlockName, sBlkFile, problem, newblk, BlockLib)
        If problem <> 0 Then Exit Sub
        If sScale = 0 Then sScale = 1
        If prgSxd4.CreateMat2d(sAngle, sScale, t2, avIndex) Then iTrns = 1
        If InsertBlock(newblk, sBlockName, X, Y, z, iTrns, t2, sProperties) Then
            oDim(avIndex).IsChanged = True
            RedrawLastObjects(LastRec)
        End If
    End Sub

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
        fDraw = Not (oDim(avIndex).fHandlesJob Or noshow = 1 Or onlyselect = 3 Or eraseon = 1 Or m_EnableSel <> 0 Or TransformOn = 1)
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
                    End If
                    If k <> 0 AndAlso .GetProperty Then
                        iPropType(k) = kindline
                        If ShowObjects_RecData(p, reclen, kindline, xyz, sProps) Then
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
                            ' An item counts under the select box when their bounds overlap.
                            If .GetClipHandles AndAlso xMn <= selx2m AndAlso xMx >= selx1m AndAlso yMn <= sely2m AndAlso yMx >= sely1m Then
                                IsShape = 0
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
                If onlyselect = 3 Then
                    ' Each live record is written as its length token followed by its bytes, the
                    ' layout LOADsxdFile reads back after \ENDHEADER.
                    Dim sRec As String
                    LibMemory.ApoArrString(sxdarr, p, reclen, sRec)
                    LibFileIO.PrintStreamX(thandle, tposit, LibMath.Mki(rlen))
                    LibFileIO.PrintStringInFileX(thandle, tposit, sRec)
                ElseIf okap <> 0 Then
                    If eraseon = 1 Or m_EnableSel = -1 Then
                        ShowObjects_DisAble(ssegkm, soff0, flag1, enb)
                        fChanged = True
                    ElseIf TransformOn = 1 Then
                        ' SetProperty replaces only the listed items, with the data the caller gave.
                        If oDim(avIndex).SetProperty Then k = ShowObjects_HandleIndex(DrawHandle) Else k = -1
                        If k <> 0 AndAlso ShowObjects_RecData(p, reclen, kindline, xyz, sProps) Then
                            If k > 0 Then ShowObjects_NewData(k, xyz, sProps)
                            m_TransItems.Add(New Object() {kindline, xyz, sProps, DrawLay, DrawClr, DrawPax1, DrawStyle1})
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
        If TransformOn = 1 Then ShowObjects_WriteTransformed()
    End Sub

    ' Writes the items the transform pass collected, moved by m_TransMat, as new items; they
    ' become the selection and are recorded as new for undo.
    Private Sub ShowObjects_WriteTransformed()
        Dim item() As Object
        Dim xyz() As Single, sProps() As String
        Dim kind, iLayer, iClr, iWidth, iStyle As Short
        Dim i, n, nV As Integer
        Dim sNew As String
        For Each item In m_TransItems
            kind = item(0) : xyz = item(1) : sProps = item(2)
            iLayer = item(3) : iClr = item(4) : iWidth = item(5) : iStyle = item(6)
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
            sNew = sNew & LastRec
        Next item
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
    ''' Coordinates (six Singles per segment, from index 1) and properties of a line, point or
    ''' polyline record at p, read as cAnalyze reads them: the data from 24 bytes past the record
    ''' start up to the property chain, which is read backwards from the record end. False for
    ''' other kinds.
    ''' </summary>
    Private Function ShowObjects_RecData(ByVal p As Single, ByVal reclen As Single, ByVal kindline As Short, ByRef xyz() As Single, ByRef sProps() As String) As Boolean
        Dim ssegkm, soff0, iCount As Short
        Dim sym, propPos, propLen, nBytes As Single
        Dim n, i, nLinks As Integer
        Dim s As String
        If kindline <> CyrazoItemType.Line_i And kindline <> CyrazoItemType.Point_i And kindline <> CyrazoItemType.Polyline_i Then Return False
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

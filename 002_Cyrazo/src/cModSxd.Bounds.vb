' Reads and changes the drawing's stored extents, zoom window, print window and selection box, all
' kept in shared class fields, and handles undo/redo strings and the write-back of edited object
' data. Several queries run a special pass. Each sets a mode flag on oDim(avIndex), calls
' ShowObjects(0), reads what that pass left in shared fields or arrays, and then clears the flag.
' Analyze and RedrawMemory visit every stored segment from 1 to aasxdar. They first save the
' working buffer sxdarr and then load each other segment into it in turn. The zoom setters call
' CalcSxdScreen before CheckZoomBounds and ZoomRange, so the screen fields are current when the
' window is clamped and applied.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cModSxd

    ''' <summary>
    ''' Writes one edited object back into the buffer, then redraws and records undo. The whole body
    ''' runs only when NewBlRange is not -1. It chooses exactly one update path from the flags,
    ''' checked in this order: curve, shape, x-polyline, block x-polyline, document, and otherwise
    ''' the generic EnimerosiXYZ update.
    ''' </summary>
    Private Sub ShowObjects_enhmXYZ(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef IsShape As Short, ByRef shpos As Short, ByRef ShapeT As CyrazoFill_t, _
                                      ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeType As CyrazoShapeType, _
                                      ByRef IsXPolyLine As Short, ByRef IsXBlockPolyLine As Short, ByRef v() As Byte, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, _
                                      ByRef zV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef zV2() As Single, ByRef lMaxXPolyline As Integer, ByRef sPolylineId As String, ByRef mIndex As Integer, ByRef ena As Short, ByRef tria As Short, _
                                      ByRef tesera As Short, ByRef pente As Short, ByRef eji As Short, ByRef epta As Short, ByRef okto As Short, ByRef ennea As Short, ByRef xyz1() As Single, ByRef xyzC() As Single, ByRef xyzR() As Single, ByRef xyzE1() As Single, _
                                      ByRef xyzE2() As Single, ByRef xyzE3() As Single, ByRef xyzE4() As Single, ByRef xyzE5() As Single, ByRef IsArc As Short, ByRef IsText As Short, ByRef zom As Short, ByRef zpos As Short, ByRef firstdr As Short, _
                                      ByRef IsCurve As Short, ByRef CurvePos As Single, ByRef sCurveData As String, ByRef IsDocument As Short, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef DocumentMat(,) As Single, ByRef TStyle As Short)
        ' A value of 2 is turned into -1 here, so it allows this one write-back. The next call
        ' then does nothing unless NewBlRange is set again.
        If NewBlRange <> -1 Then
            If NewBlRange = 2 Then
                NewBlRange = -1
            End If
            ptr86(ssegkm, soff0, VarPtr(sxdarr, 0))
            EraseAllZoomFiles()
            ' The first flag that equals 1 wins. A record with both IsCurve and IsShape set to 1
            ' takes only the curve path.
            If IsCurve = 1 Then
                StoArrString(sxdarr, CurvePos, Len(sCurveData), sCurveData)
                oModSxd2(mIndex).putsxdXYZpoints2(ssegkm, soff0, ena, xyz1)
            Else
                If IsShape = 1 Then
                    prgSxd4.ChangeShapeData(ssegkm, soff0, shpos, ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType)
                ElseIf IsXPolyLine = 1 Then
                    ' The raw byte buffer v holds consecutive Single arrays of lMaxXPolyline+1
                    ' values, 4 bytes each. With lMaxXPolyline = 9, x fills bytes 0..39, y fills
                    ' 40..79 and z fills 80..119, so v needs at least 120 bytes.
                    Call CopyMemory4(VarPtr(v, 0), VarPtr(xV, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, (lMaxXPolyline + 1) * 4), VarPtr(yV, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, ((lMaxXPolyline + 1) * 4) * 2), VarPtr(zV, 0), (lMaxXPolyline + 1) * 4)
                    oMemCoordinate(mIndex).ReplaceData(sPolylineId, v)
                    oModSxd1(mIndex).EnimerosiXYZ(ssegkm, soff0, ena, tria, tesera, pente, eji, epta, okto, ennea, xyz1, xyzC, xyzR, xyzE1, xyzE2, xyzE3, xyzE4, xyzE5, IsArc, IsText)
                ElseIf IsXBlockPolyLine = 1 Then
                    ' The block variant writes six arrays in the order x1, y1, z1, x2, y2, z2.
                    ' With lMaxXPolyline = 9, zV2 starts at byte 200 and ends at 239, so v needs
                    ' 240 bytes and each source array needs at least 10 elements.
                    Call CopyMemory4(VarPtr(v, 0), VarPtr(xV1, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, (lMaxXPolyline + 1) * 4), VarPtr(yV1, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, ((lMaxXPolyline + 1) * 4) * 2), VarPtr(zV1, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, ((lMaxXPolyline + 1) * 4) * 3), VarPtr(xV2, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, ((lMaxXPolyline + 1) * 4) * 4), VarPtr(yV2, 0), (lMaxXPolyline + 1) * 4)
                    Call CopyMemory4(VarPtr(v, ((lMaxXPolyline + 1) * 4) * 5), VarPtr(zV2, 0), (lMaxXPolyline + 1) * 4)
                    oMemCoordinate(mIndex).ReplaceData(sPolylineId, v)
                    oModSxd1(mIndex).EnimerosiXYZ(ssegkm, soff0, ena, tria, tesera, pente, eji, epta, okto, ennea, xyz1, xyzC, xyzR, xyzE1, xyzE2, xyzE3, xyzE4, xyzE5, IsArc, IsText)
                ElseIf IsDocument = 1 Then
                    ' Only elements 1 to 3 of xyzE1 are passed, so xyzE1 must have an upper bound
                    ' of at least 3.
                    prgSxd4.ChangeDocumentData(sxdarr, ena, xyz1, xyzE1(1), xyzE1(2), xyzE1(3), DocumentMat, DocumentBoxPageWidth, DocumentFontSize, TStyle, mIndex)
                Else
                    oModSxd1(mIndex).EnimerosiXYZ(ssegkm, soff0, ena, tria, tesera, pente, eji, epta, okto, ennea, xyz1, xyzC, xyzR, xyzE1, xyzE2, xyzE3, xyzE4, xyzE5, IsArc, IsText)
                End If
            End If
            ' zom is forced to 1 and passed ByRef, so the caller sees 1 afterwards. WriteInSxd
            ' gets drawtrans as it was before this call, and drawtrans becomes 1 only after the
            ' write.
            zom = 1
            prgNew1.WriteInSxd(drawtrans, ssegkm, soff0, zpos, zom)
            drawtrans = 1
            ' An undo transformation is built from the current rotate, mirror, scale and move
            ' state only on a first draw, and only when redo, extend, refrxyz and stretch are all
            ' off.
            If firstdr = 1 And redoon = 0 And extendon = 0 And refrxyz = 0 And StretchOn = 0 Then
                oModSxd1(mIndex).MakeUndoStrTranformation(SelectStr, rotateon, theta, RotX, RotY, mirroron, mirX1, mirY1, mirX2, mirY2, scaleon, ScaleX, ScaleY, moveon, StayOld, TransformOn, TransFormArr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs a cAnalyze pass over every segment, and lAnalyzeAction picks the return value. 1 stores
    ''' XMLExport into XMLDoc and returns True. 2 returns True. 3 or 6 return m_MaxItem. 4 may push
    ''' a handle-swap undo entry. 5 returns the extents. Any other code returns Nothing.
    ''' </summary>
    Public Function Analyze(ByRef lAnalyzeAction As Integer) As Object
        If lAnalyzeAction = 1 Then
            ' For action 1, any earlier XMLDoc is dropped before the analysis starts.
            If Not oProp(avIndex).XMLDoc Is Nothing Then
                oProp(avIndex).XMLDoc = Nothing
            End If
        End If
        Dim i As Single
        Dim oAnalyze As New cAnalyze
        oAnalyze.m_Index = avIndex
        oAnalyze.m_Action = lAnalyzeAction
        oAnalyze.BeginAnalyze()
        Dim curindex As Single
        ' The working buffer is treated as belonging to the last segment, so it is saved before
        ' the loop reloads sxdarr. A segment is loaded only when it differs from the one already
        ' in the buffer. With aasxdar = 3, segment 3 is saved, then 1, 2 and 3 are loaded. The
        ' loop ends with segment aasxdar in the buffer, and with aasxdar = 0 it does not run.
        curindex = aasxdar
        SaveSxddata(curindex, sxdarr)
        For i = 1 To aasxdar
            If i <> curindex Then
                LoadSxddata(i, sxdarr)
                curindex = i
            End If
            ' Each segment is analysed with a fresh identity matrix, so no transform carries over
            ' from one segment to the next.
            Dim Tmat(3, 3) As Single
            LibMath.MATidn(Tmat)
            oAnalyze.AnalyzeMemory(sxdarr, Tmat)
            ' For action 4 with SwapHandleCnt set, whatever sxdarr holds after AnalyzeMemory is
            ' stored back under that segment's index.
            If lAnalyzeAction = 4 Then
                If oDirect(avIndex).SwapHandleCnt Then
                    SaveSxddata(i, sxdarr)
                End If
            End If
        Next i
        oAnalyze.EndAnalyze()
        If lAnalyzeAction = 1 Then
            oProp(avIndex).XMLDoc = oAnalyze.XMLExport
            Analyze = True
        ElseIf lAnalyzeAction = 2 Then
            Analyze = True
        ElseIf lAnalyzeAction = 3 Or lAnalyzeAction = 6 Then
            Analyze = oAnalyze.m_MaxItem
        ElseIf lAnalyzeAction = 4 Then
            ' The undo entry is code 30 followed by the two swap handles packed with Mkl. Under
            ' ContinueUndo the code becomes -30 and ContRedo is set to 1. When SwapHandleCnt is
            ' false, action 4 returns Nothing.
            If oDirect(avIndex).SwapHandleCnt Then
                Dim lLen As Short
                Dim sStrUndo As String
                lLen = 30
                If oCyrazo(avIndex).ContinueUndo Then
                    lLen = -lLen
                    ContRedo = 1
                End If
                sStrUndo = LibMath.Mkl(oDirect(avIndex).SwapHandle1)
                sStrUndo = sStrUndo & LibMath.Mkl(oDirect(avIndex).SwapHandle2)
                oModSxd1(avIndex).PutUndoString(lLen, sStrUndo, ContRedo)
                Analyze = True
            End If
        ElseIf lAnalyzeAction = 5 Then
            ' Element 0 is a fixed 0, followed by min x, y, z and then max x, y, z. The array
            ' comes back as an Object copy.
            Analyze = VB6.CopyArray(New Single() {0, oAnalyze.x_Min, oAnalyze.y_Min, oAnalyze.z_Min, oAnalyze.x_Max, oAnalyze.y_Max, oAnalyze.z_Max})
        End If
        oAnalyze = Nothing
    End Function

    ''' <summary>
    ''' Chooses the redo string in priority order. ContRedo = 1 gives RedoStr1. Otherwise, an empty
    ''' redostr with RedoPush set gives PushRedoStr. Otherwise redostr is returned. The first
    ''' assignment is always replaced by one of the branches.
    ''' </summary>
    Public Function GetRedoStr() As String
        GetRedoStr = RedoStr1
        If ContRedo = 1 Then
            GetRedoStr = RedoStr1
        ElseIf Len(redostr) = 0 And RedoPush Then
            GetRedoStr = oDim(avIndex).PushRedoStr
        Else
            GetRedoStr = redostr
        End If
    End Function

    ''' <summary>
    ''' RedoStr1 is cleared only when ContUndo is 0. If ContUndo is set, it is reset instead, so the
    ''' first call after a continued undo keeps RedoStr1 and the next call clears it.
    ''' </summary>
    Public Sub EraseRedoStr()
        oModCyrazo(avIndex).KillRedoStr(redostr, RedoPush)
        If ContUndo = 0 Then
            RedoStr1 = vbNullString
        Else
            ContUndo = 0
        End If
    End Sub

    Public Function GetLineStartPoint(ByRef X As Single, ByRef Y As Single, ByRef z As Single) As Boolean
        ' Returns False and leaves X, Y and Z untouched unless both lineon and firstsec are
        ' nonzero.
        If lineon = 0 Or firstsec = 0 Then Exit Function
        X = FirstX
        Y = FirstY
        z = FirstZ
        GetLineStartPoint = True
    End Function

    Public Sub GetBlocksTransform()
        Dim th As Single
        Dim bdm As Single
        th = 3
        bdm = 3
        ' Tmat2d is re-created as 4x4 (indexes 0..3), discarding its old contents, before
        ' GetBlocksTransformInside fills it from the block transform fields.
        ReDim Tmat2d(th, bdm)
        oModSxd1(avIndex).GetBlocksTransformInside(th, bdm, BLKT2, BLKdim3, BLKtrans, BLKlen, Tmat2d, btrns)
    End Sub

    Public Sub GetShowBlockNear(ByRef arxcc1 As Short, ByRef telch1 As Short, ByRef drawtrans1 As Short, ByRef FastTextOn1 As Short, ByRef NoTextOn1 As Short, ByRef DxfOutOn1 As Short, ByRef ExplodeOn1 As Short, ByRef OnlyBlock1 As Short, ByRef OnlyPointOn1 As Short, ByRef OnlyCircleOn1 As Short, ByRef StartPos1 As Short, ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single, ByRef selecton1 As Short, ByRef intersecon1 As Short, ByRef intersecoff1 As Short, ByRef endpoint1 As Short, ByRef inwinsel1 As Short, ByRef where1 As Short)
        ' Equal4Single gives its first four arguments the values of its last four, as in the
        ' Get/SetSelectBoxBounds pair. The parameters here shadow the class's dmaxx, dminx, dmaxy
        ' and dminy fields, so the values come from the *1 extent fields.
        Equal4Single(dmaxx, dminx, dmaxy, dminy, dmaxx1, dminx1, dmaxy1, dminy1)
        dmaxz = dmaxz1
        dminz = dminz1
        arxcc1 = arxcc
        telch1 = telch
        drawtrans1 = drawtrans
        FastTextOn1 = FastTextOn
        NoTextOn1 = NoTextOn
        DxfOutOn1 = DxfOutOn
        ExplodeOn1 = ExplodeOn
        OnlyBlock1 = OnlyBlock
        OnlyPointOn1 = OnlyPointOn
        OnlyCircleOn1 = OnlyCircleOn
        StartPos1 = StartPos
        selecton1 = selecton
        intersecon1 = intersecon
        intersecoff1 = intersecoff
        ' The caller's endpoint1 receives the field endpointon.
        endpoint1 = endpointon
        inwinsel1 = inwinsel
        where1 = where
    End Sub

    Public Sub ShowBlocks(ByRef bdwb() As Short, ByRef tbytes As Short, ByRef cclrb As Short, ByRef BlockRf As Short, ByRef apb1 As Short, ByRef ap1endb As Short, ByRef sProperties() As String, ByRef OnlyLines As Short, ByRef BlockVer As Single, ByRef fBeginFile As Boolean, ByRef sKey As String, ByVal fDocumentBorderChanged As Boolean)
        ' Nothing is drawn or measured while SkipDraw is set, so the extent fields keep their
        ' previous values.
        If oDim(avIndex).SkipDraw Then Exit Sub
        oModSxd2(avIndex).ShowBlockNear(bdwb, tbytes, cclrb, BLKT2, BLKdim3, BLKtrans, BLKlen, NewBlRange, RestBlock, ParentBL, Tmat2d, btrns, oObjStr, asisobj, ShowFather, ExpodeFlag, ExplodeStr, LastRec, Rnm, Rest, Stathm, BlockRf, apb1, ap1endb, mselect, sProperties, OnlyLines, BlockVer, fBeginFile, sKey, mirroron, fDocumentBorderChanged)
        Dim selx1m2 As Single, sely1m2 As Single, selx2m2 As Single, sely2m2 As Single
        Dim arxcc2 As Short
        ' GetMinXYZ1near refreshes the dmaxx1..dminz1 fields read by GetShowBlockNear, and also
        ' returns a candidate selection rectangle and a flag.
        oModSxd2(avIndex).GetMinXYZ1near(dmaxx1, dminx1, dmaxy1, dminy1, dmaxz1, dminz1, intersecoff, selx1m2, sely1m2, selx2m2, sely2m2, arxcc2)
        ' When intersecon and intersecoff are both 1, only the first corner is taken. If arxcc2 is
        ' also 1, all four corners are copied afterwards and overwrite it.
        If intersecon = 1 And intersecoff = 1 Then
            selx1m = selx1m2
            sely1m = sely1m2
        End If
        If arxcc2 = 1 Then
            Equal4Single(selx1m, sely1m, selx2m, sely2m, selx1m2, sely1m2, selx2m2, sely2m2)
            arxcc2 = 0
        End If
    End Sub

    ''' <summary>
    ''' Forwards to NearEnableOnoma together with the current text, ortho, grid, snap and plane
    ''' flags.
    ''' </summary>
    Public Sub EnableOnoma(ByRef plhct As Short, ByRef onoma As String)
        oModCyrazo(avIndex).NearEnableOnoma(plhct, onoma, FastTextOn, OrthoOn, GridOn, SnapOn, PlaneOn)
    End Sub

    Public Sub SetSxdCancel()
        ' SxdCancel is 1 only when NewBlRange, ExplodeOn, LShow and noshow are all zero. A
        ' NewBlRange of -1 counts as set, so it also gives 0.
        If NewBlRange Then
            SxdCancel = 0
            Exit Sub
        ElseIf ExplodeOn Then
            SxdCancel = 0
            Exit Sub
        ElseIf LShow Then
            SxdCancel = 0
            Exit Sub
        ElseIf noshow Then
            SxdCancel = 0
            Exit Sub
        Else
            SxdCancel = 1
        End If

    End Sub

    Public Function HasSelectStr() As Boolean
        ' Any nonzero length of SelectStr gives True. An empty string leaves the default False.
        If Len(SelectStr) Then HasSelectStr = True
    End Function

    Public Function CurrentSelectStr() As String
        CurrentSelectStr = SelectStr
    End Function

    Public Function LastSelectStrHandle() As Integer
        ' With no selection this returns 0, whatever LastSelectHandle still holds.
        If Len(SelectStr) = 0 Then
            LastSelectStrHandle = 0
        Else
            LastSelectStrHandle = oDim(avIndex).LastSelectHandle
        End If
    End Function

    ''' <summary>
    ''' Counting mode: GetAvxHandles = 1 makes the ShowObjects pass leave a count in GetAvxHandles,
    ''' which is read and then reset to 0. fExitAction is forced True for the pass and restored
    ''' afterwards.
    ''' </summary>
    Public Function GetMaxHandles() As Integer
        oDim(avIndex).GetAvxHandles = 1
        Dim fhThread As Boolean
        fhThread = oDim(avIndex).fExitAction
        oDim(avIndex).fExitAction = True
        ShowObjects(0)
        GetMaxHandles = oDim(avIndex).GetAvxHandles
        oDim(avIndex).GetAvxHandles = 0
        oDim(avIndex).fExitAction = fhThread
    End Function

    ''' <summary>
    ''' Two passes. The first counts handles and sizes avHandles to 0..count. The second, in mode 2,
    ''' fills CountHandles and ClipzOrder. The type filter is set before the count, so both passes
    ''' see it. With On Error Resume Next, an error does not skip the mode resets at the end.
    ''' fExitAction ends as False whatever it was on entry.
    ''' </summary>
    Public Function GetAllHandles(ByRef avHandles() As Integer, ByRef iType As Short, ByRef fzSort As Boolean) As Integer
        On Error Resume Next
        oDim(avIndex).fExitAction = True
        Dim maxhandlecnt As Integer
        oDim(avIndex).GetAvxHandlesType = iType
        maxhandlecnt = GetMaxHandles()
        ReDim avHandles(maxhandlecnt)
        ' With a count of 0, avHandles has just the element 0 and the shared arrays are left
        ' alone.
        If maxhandlecnt = 0 Then
            GetAllHandles = maxhandlecnt
        Else
            ReDim CountHandles(maxhandlecnt)
            ReDim ClipzOrder(maxhandlecnt)
            ' lExistXpolylineIDs is sized for the pass only while saving.
            If fIsSaving Then
                'Xpolyline simple Ids
                ReDim lExistXpolylineIDs(maxhandlecnt)
            End If
            ' z-order collection is turned off when there is a single handle, because ordering one
            ' item has no effect.
            If maxhandlecnt > 1 Then
                fDozOrder = fzSort
            Else
                fDozOrder = False
            End If
            oDim(avIndex).GetAvxHandles = 2
            ShowObjects(0)
            fDozOrder = False
            ' ShortLongArray runs on CountHandles and ClipzOrder only when z sorting was requested
            ' and there are at least two handles.
            If fzSort And maxhandlecnt > 1 Then
                prgSxd4.ShortLongArray(CountHandles, ClipzOrder)
            End If
            ' The caller gets a copy, and the shared arrays are erased so the next call starts
            ' empty.
            avHandles = VB6.CopyArray(CountHandles)
            Erase CountHandles
            Erase ClipzOrder
            GetAllHandles = maxhandlecnt
        End If
        oDim(avIndex).GetAvxHandles = 0
        oDim(avIndex).GetAvxHandlesType = 0
        oDim(avIndex).fExitAction = False
    End Function

    ''' <summary>
    ''' Builds SelectStr from a list of handles. When UboundLngX gives 0, no state changes and False
    ''' is returned. Otherwise InHandles and OutHandles receive copies, the ShowObjects pass runs in
    ''' CntHandles mode, and success means SelectStr came back non-empty.
    ''' </summary>
    Public Function MakeHandleSelectStr(ByRef myHandle() As Integer) As Boolean
        Dim LastIndex As Single
        LastIndex = UboundLngX(myHandle)
        If LastIndex <> 0 Then
            oDim(avIndex).fExitAction = True
            oDim(avIndex).CntHandles = True
            ReDim InHandles(LastIndex)
            ReDim OutHandles(LastIndex)
            InHandles = VB6.CopyArray(myHandle)
            OutHandles = VB6.CopyArray(myHandle)
            ShowObjects(0)
            oDim(avIndex).CntHandles = False
            If Len(SelectStr) Then
                MakeHandleSelectStr = True
                ' The last element of the input becomes LastSelectHandle, which
                ' LastSelectStrHandle later returns.
                oDim(avIndex).LastSelectHandle = myHandle(LastIndex)
            Else
                oDim(avIndex).LastSelectHandle = 0
            End If
            oDim(avIndex).fExitAction = False
        End If
    End Function

    Public Sub GetBounds(ByRef bdminx1 As Single, ByRef bdmaxx1 As Single, ByRef bdminy1 As Single, ByRef bdmaxy1 As Single, ByRef bdminz1 As Single, ByRef bdmaxz1 As Single)
        bdminx1 = dminx : bdmaxx1 = dmaxx
        bdminy1 = dminy : bdmaxy1 = dmaxy
        bdminz1 = dminz : bdmaxz1 = dmaxz
    End Sub

    Public Sub SetBounds(ByRef bdminx1 As Single, ByRef bdmaxx1 As Single, ByRef bdminy1 As Single, ByRef bdmaxy1 As Single, ByRef bdminz1 As Single, ByRef bdmaxz1 As Single)
        ' A box with zero width or height is ignored and the old extents stay. Equal z limits are
        ' accepted, and the order of min and max is not checked.
        If bdmaxx1 = bdminx1 Or bdmaxy1 = bdminy1 Then Exit Sub
        dminx = bdminx1 : dmaxx = bdmaxx1
        dminy = bdminy1 : dmaxy = bdmaxy1
        dminz = bdminz1 : dmaxz = bdmaxz1
    End Sub

    Public Sub GetCyrazoBounds(ByRef bdminx1 As Single, ByRef bdmaxx1 As Single, ByRef bdminy1 As Single, ByRef bdmaxy1 As Single, ByRef bdminz1 As Single, ByRef bdmaxz1 As Single)
        bdmaxx1 = wdmaxx : bdminx1 = wdminx
        bdmaxy1 = wdmaxy : bdminy1 = wdminy
        bdmaxz1 = wdmaxz : bdminz1 = wdminz
    End Sub

    Public Sub SetCyrazoBounds(ByRef bdminx1 As Single, ByRef bdmaxx1 As Single, ByRef bdminy1 As Single, ByRef bdmaxy1 As Single, ByRef bdminz1 As Single, ByRef bdmaxz1 As Single)
        ' Zero width or height is rejected. The screen fields are recalculated before the new
        ' world extents are stored. The current zoom window is then applied again through
        ' ZoomRange, with fZmAllChange set.
        If bdmaxx1 = bdminx1 Or bdmaxy1 = bdminy1 Then Exit Sub
        oModCyrazo(avIndex).CalcSxdScreen(tx1, ty1, tx2, ty2, horind, xminv, yminv, xmaxv, ymaxv, scrwx, scrwy, minscrx, minscry)
        wdmaxx = bdmaxx1 : wdminx = bdminx1
        wdmaxy = bdmaxy1 : wdminy = bdminy1
        wdmaxz = bdmaxz1 : wdminz = bdminz1
        oDim(avIndex).fZmAllChange = True
        ZoomRange(zx1, zy1, zx2, zy2)
    End Sub
    ''' <summary>
    ''' The parameter order is min x, max x, min y, max y, while the fields hold (zx1, zy1) as the
    ''' minimum corner and (zx2, zy2) as the maximum corner.
    ''' </summary>
    Public Sub GetZoomBounds(ByRef xMinZoom As Single, ByRef xMaxZoom As Single, _
                            ByRef yMinZoom As Single, ByRef yMaxZoom As Single)
        xMinZoom = zx1
        yMinZoom = zy1
        xMaxZoom = zx2
        yMaxZoom = zy2
    End Sub
    Public Sub SetZoomBounds(ByRef xMinZoom As Single, ByRef xMaxZoom As Single, _
                            ByRef yMinZoom As Single, ByRef yMaxZoom As Single, _
                            ByRef fPrintZm As Boolean)
        If xMinZoom = xMaxZoom Or yMinZoom = yMaxZoom Then Exit Sub
        oModCyrazo(avIndex).CalcSxdScreen(tx1, ty1, tx2, ty2, _
                                  horind, xminv, yminv, xmaxv, ymaxv, _
                                  scrwx, scrwy, minscrx, minscry)
        ' The stored window is whatever the ByRef parameters hold after CheckZoomBounds, which is
        ' also given the world extents and screen size.
        prgSxd4.CheckZoomBounds(xMinZoom, yMinZoom, _
                            xMaxZoom, yMaxZoom, wdminx, wdminy, _
                            wdmaxx, wdmaxy, scrwx, scrwy)
        zx1 = xMinZoom
        zy1 = yMinZoom
        zx2 = xMaxZoom
        zy2 = yMaxZoom
        oDim(avIndex).fZmAllChange = True
        ZoomRange(zx1, zy1, zx2, zy2)
        ' Each accepted window is pushed on the zoom stack. fPrintZm is stored only on this path,
        ' never by SetNewZoomBounds.
        AddToZoomStack(zx1, zy1, zx2, zy2)
        fPrintZoom = fPrintZm
    End Sub
    Public Sub SetNewZoomBounds(ByRef xMinZoom As Single, ByRef xMaxZoom As Single, _
                            ByRef yMinZoom As Single, ByRef yMaxZoom As Single)

        If xMinZoom = xMaxZoom Or yMinZoom = yMaxZoom Then Exit Sub
        oModCyrazo(avIndex).CalcSxdScreen(tx1, ty1, tx2, ty2, _
                                  horind, xminv, yminv, xmaxv, ymaxv, _
                                  scrwx, scrwy, minscrx, minscry)
        prgSxd4.CheckZoomBounds(xMinZoom, yMinZoom, _
                            xMaxZoom, yMaxZoom, wdminx, wdminy, _
                            wdmaxx, wdmaxy, scrwx, scrwy)
        zx1 = xMinZoom
        zy1 = yMinZoom
        zx2 = xMaxZoom
        zy2 = yMaxZoom
        oDim(avIndex).fZmAllChange = True
        ZoomRange(zx1, zy1, zx2, zy2)
        AddToZoomStack(zx1, zy1, zx2, zy2)
        ' Unlike SetZoomBounds, this also repaints. The view is cleared while RePaintOn is True,
        ' then redrawn with refreshz = 1 and RePaintOn False, and ZoomChange is flagged for
        ' readers.
        oDim(avIndex).RePaintOn = True
        oCyrazo(avIndex).Cls()
        refreshz = 1
        oDim(avIndex).RePaintOn = False
        ExecShowObjects(0)
        refreshz = 0
        oDim(avIndex).RePaintOn = False
        oDim(avIndex).ZoomChange = True
    End Sub

    Public Sub SetPrintBounds(ByRef xMinZoom As Single, ByRef xMaxZoom As Single, _
                           ByRef yMinZoom As Single, ByRef yMaxZoom As Single)
        ' These values are stored unchecked and have no effect on their own. fPrintZoom is set
        ' only by SetZoomBounds.
        xMinPrintZoom = xMinZoom
        yMinPrintZoom = yMinZoom
        xMaxPrintZoom = xMaxZoom
        yMaxPrintZoom = yMaxZoom
    End Sub

    Public Sub ErasePrintBounds()
        ' Only the flag is cleared. The print window values stay until SetPrintBounds is called
        ' again.
        fPrintZoom = False
    End Sub
    Public Function GetSelectBounds(ByRef xMin As Single, ByRef yMin As Single, _
                                 ByRef zMin As Single, ByRef xMax As Single, _
                                 ByRef yMax As Single, ByRef zMax As Single) As Boolean
        ' With no selection this returns False and leaves the outputs untouched.
        If Not HasSelectStr() Then Exit Function
        Dim NewDpMax1 As Single
        ' The six selection extent fields are handed to SetDrawMaxMin before the GetSelectBorder
        ' pass, which leaves them holding the selection's extent.
        Call SetDrawMaxMin(xMaxSel, xMinSel, yMaxSel, yMinSel, zMaxSel, zMinSel, NewDpMax1)
        oDim(avIndex).fExitAction = True
        oDim(avIndex).GetSelectBorder = True
        ShowObjects(0)
        oDim(avIndex).GetSelectBorder = False
        oDim(avIndex).fExitAction = False
        xMax = xMaxSel
        xMin = xMinSel
        ' Each axis is put in order. xMaxSel = 2 with xMinSel = 5 gives xMin = 2 and xMax = 5. The
        ' ordered values are also copied to oDim.
        If xMax < xMin Then
            Swap(xMax, xMin)
        End If
        yMax = yMaxSel
        yMin = yMinSel
        If yMax < yMin Then
            Swap(yMax, yMin)
        End If
        zMax = zMaxSel
        zMin = zMinSel
        If zMax < zMin Then
            Swap(zMax, zMin)
        End If
        oDim(avIndex).xMinSel = xMin
        oDim(avIndex).yMinSel = yMin
        oDim(avIndex).zMinSel = zMin
        oDim(avIndex).xMaxSel = xMax
        oDim(avIndex).yMaxSel = yMax
        oDim(avIndex).zMaxSel = zMax
        GetSelectBounds = True
    End Function
    Public Sub GetSelectBoxBounds(ByRef selx1m1 As Single, ByRef sely1m1 As Single, _
                                 ByRef selx2m1 As Single, ByRef sely2m1 As Single)
        Equal4Single(selx1m1, sely1m1, selx2m1, sely2m1, selx1m, sely1m, selx2m, sely2m)
    End Sub
    Public Sub SetSelectBoxBounds(ByRef selx1m1 As Single, ByRef sely1m1 As Single, _
                                 ByRef selx2m1 As Single, ByRef sely2m1 As Single)
        Equal4Single(selx1m, sely1m, selx2m, sely2m, selx1m1, sely1m1, selx2m1, sely2m1)
        ' The corners are stored, passed through SwapSingle and then sent to passelxym in the
        ' order x1, x2, y1, y2.
        SwapSingle(selx1m, sely1m, selx2m, sely2m)
        oModSxd2(avIndex).passelxym(selx1m, selx2m, sely1m, sely2m, 0)
    End Sub

    Public Sub ResetScreen()
        ' Only the screen mapping fields are recalculated. Extents and zoom window are not
        ' changed.
        oModCyrazo(avIndex).CalcSxdScreen(tx1, ty1, tx2, ty2, horind, xminv, yminv, xmaxv, ymaxv, scrwx, scrwy, minscrx, minscry)
    End Sub
    Public Sub GetSelectBoxData(ByRef xminv1 As Integer, ByRef yminv1 As Integer, _
                                ByRef xmaxv1 As Integer, ByRef ymaxv1 As Integer, _
                                ByRef stclr1 As Short, ByRef mselect1 As Short, _
                                ByRef selectw1 As Short, _
                                ByRef selecton1 As Short, ByRef horind1 As Single)
        xminv1 = xminv
        yminv1 = yminv
        xmaxv1 = xmaxv
        ymaxv1 = ymaxv
        stclr1 = Stclr
        mselect1 = mselect
        selectw1 = selectw
        selecton1 = selecton
        horind1 = horind
    End Sub
    Public Sub SetAllSelectStr()
        ' SelectStr becomes the GetAllSp() result, then Chr(1), Mki(1), the segment count as one
        ' character, and Mki of Fni(objpoi - 1).
        SelectStr = GetAllSp() & Chr(1) & Mki(1) & Chr(aasxdar) & Mki(Fni(objpoi - 1))
    End Sub

    Public Function GetExplodeStr() As String
        GetExplodeStr = ExplodeStr
    End Function

    ''' <summary>
    ''' A call with no argument sets ExplodeStr to Nothing.
    ''' </summary>
    Public Sub SetExplodeStr(Optional ByRef myExplodeStr As String = Nothing)
        ExplodeStr = myExplodeStr
    End Sub

    ''' <summary>
    ''' Redraws from memory when drawchange = 1 and sxdheader is non-empty. Otherwise it falls back
    ''' to ShowObjects.
    ''' </summary>
    Public Sub RedrawMemory()
        Dim i, curindex As Single
        Dim YminZm As Single, XminZm As Single, iRefr As Short
        If drawchange = 1 And Len(sxdheader) Then
            Dim Tmat(3, 3) As Single
            oMath(avIndex).MATidn(Tmat)
            ' A zoom window with zero width or height is reset to the world extents first.
            If zx1 = zx2 Or zy1 = zy2 Then
                Equal4Single(zx1, zy1, zx2, zy2, wdminx, wdminy, wdmaxx, wdmaxy)
                ZoomRange(zx1, zy1, zx2, zy2)
            End If
            oModCyrazo(avIndex).NearZoomRefresh(zx1, zy1, zx2, zy2, wdminx, wdminy, wdmaxx, wdmaxy, refreshz, iRefr, ZoomBox, YminZm, XminZm)
            curindex = aasxdar
            SaveSxddata(curindex, sxdarr)
            ' This walks the segments with the same save-then-load scheme as Analyze, giving each
            ' one an identity matrix and the current zoom window.
            For i = 1 To aasxdar
                If i <> curindex Then
                    LoadSxddata(i, sxdarr)
                    curindex = i
                End If
                oCyrazo(avIndex).RedrawMemory(sxdarr, Tmat, zx1, zy1, zx2, zy2)
            Next i
            ' Makes sure segment aasxdar is left in the working buffer for later edits.
            If curindex <> aasxdar Then
                LoadSxddata(aasxdar, sxdarr)
                curindex = aasxdar
            End If
        Else
            Dim lShowSpeedup As Short
            ' lShowSpeedup is a new local, so ShowObjects receives 0.
            ShowObjects(lShowSpeedup)
        End If
    End Sub
    Public Sub RefreshStyle()
        ' Copies the current pen, layer, point, text and 3D elevation and height settings from
        ' oProp into the Gr* fields used for new objects.
        GrPax = oProp(avIndex).WidthPen
        GrClr = oProp(avIndex).ColorPenIndex
        GrStyle = oProp(avIndex).LineStyle
        GrPtype = oProp(avIndex).PointStyle
        LayerNo = oProp(avIndex).LayerPen
        GrtxtScl = oProp(avIndex).TextScale
        GrTxtSt = oProp(avIndex).FontNumber
        GrSthZ1 = oProp(avIndex).Elevation3D
        GrSthZ2 = oProp(avIndex).Height3D
    End Sub
End Class

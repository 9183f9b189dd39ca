' Helpers for an object-display routine, sharing class-level state: the sxdarr data buffer,
' SelectStr, oObjStr, the clip-handle arrays and flags such as drawtrans and CopyDone. sxdarr
' holds one numbered block at a time, which LoadSxddata brings in and SaveSxddata writes back.
' Most helpers first take the segment and offset of sxdarr(0) with SegofDynar. After changing the
' buffer they pass that pair and the current address to LibMemory.ptr86. ResetCurrentZoomPos walks
' every block: it loads each one, refreshes its zoom data with the routine chosen by MBF_Format,
' and saves it back.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cModSxd

    'background for ZOOM working
    Public Sub ResetCurrentZoomPos()
        ' With aasxdar at zero there are no blocks, so nothing is saved or refreshed.
        If aasxdar = 0 Then Exit Sub
        ' In VB.NET each name without its own As takes the type of the next As, so BaseBox,
        ' OrtCoord and BincCoord are all Short; only aI is Single.
        Dim aI As Single, BaseBox, OrtCoord, BincCoord As Short
        Dim TempIntFromSAsc, oseg1, oseg2 As Short
        Dim llnnf As Short
        Dim sh, TmpArxcc, MaxByteCoord As Short
        Dim nTmpIntFromInt As Single
        Dim TmpStrFromSAdd As String

        BaseBox = 1
        TempIntFromSAsc = 2

        ' nTmpIntFromInt tracks which block index sits in sxdarr; the buffer is first saved under
        ' index aasxdar so that loading other blocks does not lose it.
        nTmpIntFromInt = aasxdar
        SaveSxddata(nTmpIntFromInt, sxdarr)

        TmpStrFromSAdd = LibMath.FnMks4(Minx, Maxx, Miny, Maxy)

        ' TmpArxcc is a fresh local, so this always runs and sets it to the character code of "]",
        ' which is 93.
        If TmpArxcc = 0 Then
            Dim cStrg As String
            cStrg = "]" 'This is built from 93 , happen always
            TmpArxcc = LibMath.Asc(cStrg)
        End If

        If StartPos = 0 Then StartPos = 22 'new file
        For aI = 1 To aasxdar
            ' A block is loaded only when it is not already in the buffer; with aasxdar = 1 the
            ' first pass reuses the buffer as saved above.
            If aI <> nTmpIntFromInt Then LoadSxddata(aI, sxdarr) : nTmpIntFromInt = aI
            ' The per-block counters are reset on every pass, so one block's refresh never carries
            ' state into the next.
            llnnf = 0 : OrtCoord = 0 : BincCoord = 1 : MaxByteCoord = LibMath.Fni(MaxBytes)
            ' The address is taken after the load, so it refers to the block now in sxdarr.
            Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr(0)), oseg1, oseg2)
            If MBF_Format = False Then
                Call prgSxd4.RefreshZoomVB(sh, OrtCoord, refreshz, llnnf, BaseBox, BincCoord, MaxByteCoord, oseg1, oseg2, TempIntFromSAsc, StartPos, LayerOff, LayerLock, LayerNonPrintable, Minx, Miny, Maxx, Maxy, False, xMinPage, yMinPage, xMaxPage, yMaxPage, PageObjectsCount, PageHasBorder, aI, MaxBytes, avIndex)
            Else
                Call prgNew1.RefreshZoom(sh, OrtCoord, refreshz, llnnf, BaseBox, BincCoord, MaxByteCoord, oseg1, oseg2, TempIntFromSAsc, StartPos, TmpArxcc, TmpStrFromSAdd)
            End If
            TmpStrFromSAdd = Nothing
            ' Each block is written back after its refresh, so every stored block keeps its
            ' updated zoom data.
            SaveSxddata(aI, sxdarr)
        Next
        If nTmpIntFromInt <> aasxdar Then LoadSxddata(aasxdar, sxdarr)
    End Sub

    ''' <summary>
    ''' newClip counts the stored handles, and slot 0 is never filled because the count is raised
    ''' before use. The first call sizes both arrays to maxClip, and later calls grow them one slot
    ''' at a time past it; with maxClip = 5, the sixth handle resizes them to 6.
    ''' </summary>
    Private Sub ShowObjects_AddClipHandle(ByRef mIndex As Integer, ByVal maxClip As Integer, ByRef newClip As Integer, ByRef IsShape As Short, ByRef ShapeT As CyrazoFill_t, ByRef DrawHandle As Int32)
        If oDim(mIndex).GetClipHandles Then
            If newClip = 0 Then
                ReDim Preserve ClipHandles(maxClip), ClipzOrder(maxClip)
            End If
            newClip = newClip + 1
            If newClip > maxClip Then
                ReDim Preserve ClipHandles(newClip), ClipzOrder(newClip)
            End If
            ' Only shapes carry a zOrder here; any other object is stored with zOrder 0.
            If IsShape = 1 Then
                ClipzOrder(newClip) = ShapeT.zOrder
            Else
                ClipzOrder(newClip) = 0
            End If
            ClipHandles(newClip) = DrawHandle
        End If
    End Sub

    ''' <summary>
    ''' drawtrans is class-level, so a nonzero value set elsewhere also triggers the save. It is
    ''' always cleared at the end, so the flag never carries over to the next object.
    ''' </summary>
    Private Sub ShowObjects_enhmchange(ByRef slemaz As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef clippos As Short, ByRef I As Single)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' slemaz = 1 resets the draw position and sets drawtrans, which forces the save below.
        If slemaz = 1 Then
            Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
            Call LibMemory.ResetDrawPos(ssegkm, soff0, clippos, arxcc)
            drawtrans = 1
        End If
        If drawtrans <> 0 And ZoomBox = 0 Then
            SaveSxddata(I, sxdarr) : Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
        End If
        drawtrans = 0
    End Sub

    Private Sub ShowObjects_FindSelectRange(ByRef maxre As Short, ByRef llnff As Short, ByRef AllSel As Short, ByRef nowi As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef mIndex As Integer, ByRef RangeI1 As Short, ByRef RangeI2 As Short, ByRef RangeR1 As Single, ByRef RangeR2 As Single)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' maxre is the number of whole llnff-sized records in SelectStr; a 50-character string
        ' with llnff = 12 gives Int(4.17) = 4.
        maxre = Int(Len(SelectStr) / llnff)
        ' AllSel = 0 scans the selection string against the buffer; any other value takes the
        ' range from the object's basic start/end search.
        If AllSel = 0 Then
            Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
            Call prgNew1.FindStartEndContSelectVB(nowi, ap1, ap1end, ssegkm, soff0, maxre, SelectStr)
        Else
            oModSxd1(mIndex).FindBasicStartEndContSelect(nowi, ap1, ap1end, RangeI1, RangeR1, RangeI2, RangeR2)
        End If
    End Sub

    Private Sub ShowObjects_MakeSelStr(ByRef epilogi As Short, ByRef mIndex As Integer, ByRef scnrt As Short, ByRef llnff As Short, ByRef clippos As Short, ByRef selpos As Short, ByRef nowi As Short, ByRef bncnrt As Short, ByRef maxselect As Short, ByRef bufmin As Single, ByRef bufmax As Single, ByRef ssegkm As Short, ByRef soff0 As Short)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' SelectStr is rebuilt only when epilogi is 1 and mselect is not -1. MakeSelectString
        ' receives sxdarr, so ptr86 is called afterwards with the refreshed address.
        If epilogi = 1 Then
            If mselect <> -1 Then
                ' demand epilogi
                Call oModSxd1(mIndex).MakeSelectString(scnrt, llnff, sxdarr, SelectStr, selecton, clippos, selpos, nowi, seladd, bncnrt, maxselect, selectcnt, bufmin, bufmax)
                Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
            End If
        End If
    End Sub

    Private Sub ShowObjects_PushDraw(ByRef mIndex As Integer, ByRef kindpos As Short, ByRef ObjIdent As String, ByRef IsShape As Short, ByRef kindline As Short, ByRef selcpos As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeT As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef IsXPolyLine As Short, ByRef IsXBlockPolyLine As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef zV2() As Single, ByRef IsArc As Short, ByRef IsText As Short, ByRef fNoStretch As Boolean, ByRef HasTrans As Short, ByRef xyz1() As Single, ByRef xyzC() As Single, ByRef xyzR() As Single, ByRef xyzE1() As Single, ByRef xyzE2() As Single, ByRef xyzE3() As Single, ByRef xyzE4() As Single, ByRef xyzE5() As Single, ByRef vCount As Short, ByRef ap As Short, ByRef gbsize As Single, ByRef apoblock As Single, ByRef mhden As Short, ByRef IsLine As Short, ByRef isBlock As Short, ByRef cclr As Short, ByRef sProperties() As String, ByRef objct As String, ByRef cclrb As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef dmthd As Short, ByRef bufferstr As String, ByRef IsCurve As Short, ByRef sCurveData As String, ByRef IsDocument As Short, ByRef nowi As Short)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' The address is refreshed before this early exit, so the caller's ssegkm/soff0 are
        ' current even when nothing is pushed.
        If oDim(mIndex).RePaintOn = True Or (oDim(mIndex).fHandlesJob = True And oDim(mIndex).SetProperty = False) Then Exit Sub
        ' Zoom files are erased and CopyDone is raised before any push; the shape branch receives
        ' CopyDone.
        Call EraseAllZoomFiles()
        CopyDone = CopyDone + 1
        If DimOn = 0 Then
            Call oModSxd1(mIndex).GetObjSet(kindpos, sxdarr, ObjIdent)
            ' Exactly one push routine runs, tested in this order: curve, shape, document,
            ' XPolyLine, XBlockPolyLine, stretchable non-text arc with SetProperty on, and
            ' otherwise the generic PushDrawForCopy.
            If IsCurve = 1 Then
                Call prgCurves.PushCurveForCopy(oObjStr, ObjIdent, kindline, selcpos, sxdarr, x1dist, y1dist, drawtrans, sCurveData, mIndex)
            ElseIf IsShape = 1 Then
                Call prgSxd4.PushShapeForCopy(oObjStr, ObjIdent, kindline, selcpos, sxdarr, x1dist, y1dist, drawtrans, ShapeX, ShapeY, ShapeZ, ShapeT, ShapeType, CopyDone, mIndex)
            ElseIf IsDocument = 1 Then
                oDim(mIndex).KillDocumentFile(nowi, vCount)
                Call prgSxd4.PushDocumentForCopy(oObjStr, vCount, ap, ObjIdent, kindline, selcpos, sxdarr, xyzE1(1), xyzE1(2), xyzE1(3), xyz1(1), xyz1(2), xyz1(3), xyz1(4), xyz1(5), xyz1(6), x1dist, y1dist, drawtrans, mIndex)
            ElseIf IsXPolyLine = 1 Then
                Call prgSxd4.PushXPolylineForCopy(oObjStr, ObjIdent, kindline, selcpos, sxdarr, x1dist, y1dist, drawtrans, xV, yV, zV, mIndex)
                oDim(mIndex).DocumentChanged = True
            ElseIf IsXBlockPolyLine = 1 Then
                Call prgSxd4.PushXBlockPolylineForCopy(oObjStr, ObjIdent, kindline, selcpos, sxdarr, x1dist, y1dist, drawtrans, xV1, yV1, zV1, xV2, yV2, zV2, mIndex)
            ElseIf IsArc = 1 And IsText = 0 And oDim(mIndex).SetProperty = True And fNoStretch = False Then
                ' HasTrans is ByRef, so the caller also sees it forced to 1 on the ellipse path.
                HasTrans = 1
                Call prgSxd4.PushEllipseForCopy(oObjStr, ObjIdent, kindline, telch, dim3, HasTrans, xyz1, xyzC, xyzR, xyzE1, xyzE2, BLKT2, mIndex)
            Else
                Call oModSxd1(mIndex).PushDrawForCopy(OffsetOn, OffsetD, oObjStr, ObjIdent, sxdarr, vCount, ap, StartPos, apoblock, x1dist, y1dist, kindline, drawtrans, mhden, selcpos, xyz1, xyzE2, xyzE3, xyzE4, xyzE5, IsLine, isBlock, IsArc, IsText, BLKlen, cclr, StayOld, sProperties)
            End If
            ObjIdent = Nothing
            ' The block record is shown only when mirroring is off, StayOld is 0 and kindline is
            ' not 4. An oObjStr of length 30 gives a prefix encoding 30 + 2 + 4 = 36.
            If isBlock = 1 And mirroron = 0 And StayOld = 0 And kindline <> 4 Then
                'beginsel = length of the string + length of ZOrder + color + pointer to position.
                objct = LibMath.Mki(oObjStr.Length + 2 + 4) & LibMath.Chr(arxcc) & oObjStr.CurString & LibMath.Chr(telch)
                Call oModSxd2(mIndex).BlockColor(cclrb, BakRnd, SelPoi, SelClr)
                Call oModSxd1(mIndex).ShowSxdRecord(objct, cclrb, True, sProperties)
            End If
        Else
            ' In dimension mode, blocks and shapes are skipped, but ptr86 still gets the address
            ' before returning.
            If isBlock = 1 Or IsShape = 1 Then
                Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0)) : Exit Sub
            End If
            ' ObjInFile is 1 only for the duration of PutOneDim. dmthd is cleared, and oObjStr
            ' starts a new add afterwards.
            ObjInFile = 1
            dmthd = 0
            Call oModCyrazo(mIndex).PutOneDim(VertexSel, bufferstr, xyz1(1), xyz1(2), xyz1(4), xyz1(5), cclr, OffsetD, x1dist, y1dist, sProperties)
            ObjInFile = 0
            Call oObjStr.BeginAdd()
        End If
        Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))

    End Sub

    Private Sub ShowObjects_SetNewCopy(ByRef mIndex As Integer, ByRef sProp() As String, ByRef sNewProperties() As String, ByRef sCopyProperties() As String, ByRef bufferstr As String, ByRef bufmin As Single, ByRef bufmax As Single, ByRef thandle As Short, ByRef tposit As Integer, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef kindline As Short)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' A copy is set only when onlyselect is 2, no repaint is running, oObjStr is non-empty,
        ' and either no move is active or StayOld is 1.
        If onlyselect = 2 And oDim(mIndex).RePaintOn = False Then 'does not show the same 3 times in the dialog box.
            If oObjStr.Length <> 0 And (moveon = 0 Or StayOld = 1) Then
                ' SetProperty decides whether the copy carries the new properties or the copied
                ' ones; sProp receives a separate copy of the chosen array.
                If oDim(mIndex).SetProperty Then
                    ReDim sProp(LibGen.UboundStrX(sNewProperties))
                    sProp = CType(VB6.CopyArray(sNewProperties), String())
                Else
                    ReDim sProp(LibGen.UboundStrX(sCopyProperties))
                    sProp = CType(VB6.CopyArray(sCopyProperties), String())
                End If
                oModSxd1(mIndex).SetNewDrawCopy(StartPos, oObjStr, bufferstr, bufmin, bufmax, thandle, tposit, sProp, kindline)
                Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order is: erase the all-select marks, pass the address to ptr86, restore colour, pax and
    ''' style from the Gr values, then disable.
    ''' </summary>
    Private Sub ShowObjects_UnAbleThis(ByRef AllSel As Short, ByRef erfrstr As Short, ByRef Eadd As Short, ByRef mIndex As Integer, ByRef nowi As Short, ByRef vCount As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef enable1 As Short, ByRef enblpos As Short, ByRef cclr As Short)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        Call ShowObjects_AllSelectErase(AllSel, erfrstr, Eadd, mIndex, nowi, vCount)
        Call LibMemory.ptr86(ssegkm, soff0, modUpgradeFunctions.VarPtr(sxdarr, 0))
        cclr = GrClr
        DrawPax = GrPax
        DrawStyle = GrStyle
        Call ShowObjects_DisAble(ssegkm, soff0, enable1, enblpos)
    End Sub

    Private Sub ShowObjects_AllSelectErase(ByRef AllSel As Short, ByRef erfrstr As Short, ByRef Eadd As Short, ByRef mIndex As Integer, ByRef nowi As Short, ByRef vCount As Short)
        ' Only AllSel = 2 erases. Each such call raises erfrstr by one and sets Eadd to 1 before
        ' AddDelEraseSel.
        If AllSel = 2 Then
            erfrstr = erfrstr + 1
            Eadd = 1
            Call oModCyrazo(mIndex).AddDelEraseSel(Eadd, SelectAllPoi, erfrstr, nowi, vCount)
        End If
    End Sub

    Private Sub ShowObjects_DelObject(ByRef v_kind As Short, ByRef mIndex As Integer, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef enable1 As Short, ByRef enblpos As Short)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), ssegkm, soff0)
        ' v_kind is fixed at 1 before the undo string is built and is returned to the caller
        ' through ByRef.
        v_kind = 1
        Call ShowObjects_putundostr(v_kind, mIndex, ssegkm, soff0)
        Call ShowObjects_DisAble(ssegkm, soff0, enable1, enblpos)
    End Sub

End Class

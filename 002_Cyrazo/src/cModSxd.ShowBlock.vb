' Draws one stored drawing object (an arc or ellipse, a text, or a block reference with any nested
' blocks) and provides small helpers for the fast line cache, selection tests, palette switching,
' entity flags, undo strings and the temporary rest file. ShowObjects_ShowBlk records where sxdarr
' lives as a segment/offset pair and lets MemoryManag adjust it. It then tries to replay cached
' lines, and otherwise either draws an arc or text through the parent block's transform or reads
' block records from an in-memory copy or from disk and passes each one to ShowBlocks. After the
' top-level block, nested blocks queued two bytes at a time in RestBlock are read from the Rnm
' file and drawn by jumping back to LL22. Every path ends at LL20, which refills sxdarr when
' needed, recomputes the pointer pair and writes back new arc, text or block ranges.
Partial Class cModSxd

#Region "Methods"

    ''' <summary>
    ''' Almost every argument is ByRef, so ranges, flags, handles and buffers changed here reach the
    ''' caller; cclrb is a colour or one of the values -1 and -2, which the branches below handle
    ''' separately.
    ''' </summary>
    Private Sub ShowObjects_ShowBlk(ByRef oldwhere As Short, ByRef mIndex As Integer, ByRef IsArc As Short, ByRef nowfr As Single, ByRef perkd As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef pou As Short, ByRef phndl As Integer, ByRef pbyts As Short, ByRef pdiast1 As Single, ByRef meker As Short, ByRef OkDiskMemLines As Short, ByRef IsText As Short, ByRef matchange As Short, ByRef cclrb As Short, ByVal ClrIndex As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef DoTrns As Short, ByRef FatherBl As String, ByRef xyz1() As Single, ByRef ArcRange As Short, ByRef FromBlock As Short, ByRef matrch As Short, ByRef Text As String, ByRef xyzC() As Single, ByRef xyzR() As Single, ByRef xyzE1() As Single, ByRef xyzE2() As Single, ByRef TStyle As Short, ByRef TextDrawStyle As Short, ByRef sKey As String, _
                                            ByRef nownewArc As Short, ByRef DivideArc As Short, ByRef oldcclrb As Short, ByRef kolddr As Short, ByRef sProperties() As String, ByRef dNVrt As String, ByRef DrawLay As Short, ByRef DrawLay2 As Short, ByRef DrawClr As Short, ByRef DrawClr2 As Short, ByRef DrawPax2 As Short, ByRef blkfl As String, ByRef Fblkfl As String, ByRef bplais As Short, ByRef oldwr As Short, ByRef BoxOn1 As Short, ByRef ekind1 As Short, ByRef gxe1 As Single, ByRef gye1 As Single, ByRef gxe2 As Single, ByRef gye2 As Single, ByRef Rvt1 As Single, ByRef nmVrt1 As Single, ByRef BlockRecCnt As Short, ByRef NoShowBlock As Short, ByRef BlockRf As Short, ByRef bsize As Single, ByRef bfh As Short, ByRef fSuper As Boolean, ByRef sId As String, ByRef llen As Integer, ByRef myByte() As Byte, ByRef kind As Single, ByRef oldfile As Single, ByRef prosbasi As Single, ByRef bhandle As Short, ByRef erkod As Short, ByRef DrawHandle As Integer, ByRef tbposit As Single, ByRef hcount As Single, ByRef baa As String, _
                                            ByRef Offset0 As Integer, ByRef BlockVer As Single, ByRef pEndH As Integer, ByRef tbytes As Short, ByRef bdiast As Single, ByRef bdwb() As Short, ByRef apb1 As Short, ByRef ap1endb As Short, ByRef CancOn As Short, ByRef bksegm As Short, ByRef bksoff As Short, ByRef clippos As Short, ByRef epos As Short, ByRef one As Short, ByRef OnlyLines As Short, ByRef fBeginFile As Boolean, ByRef IsShape As Short, ByRef shpos As Short, ByRef ShapeT As CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeType As CyrazoShapeType, ByRef IsXPolyLine As Short, ByRef IsXBlockPolyLine As Short, ByRef v() As Byte, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef zV2() As Single, ByRef lMaxXPolyline As Integer, ByRef sPolylineId As String _
                                            , ByRef ena As Short, ByRef tria As Short, ByRef tesera As Short, ByRef pente As Short, ByRef eji As Short, ByRef epta As Short, ByRef okto As Short, ByRef ennea As Short, ByRef xyzE3() As Single, ByRef xyzE4() As Single, ByRef xyzE5() As Single, ByRef zom As Short, ByRef zpos As Short, ByRef firstdr As Short, ByRef BlckNmm As String, ByRef tmprest As String, ByRef Rrec As Short, ByRef mvrec As Integer, ByRef aRest As String, ByRef Zstath As Single, ByRef Zstathm() As Single, ByRef NowPlane As Short, ByRef bbytes As Single, ByRef apb As Single, ByRef objend2 As Short, ByRef three As Short, ByRef TwoXyzw As Short, ByRef apoblock2 As Single, ByRef transBl As String, ByRef blflt As String, ByRef gbsize As Single, ByRef IsCurve As Short, ByRef CurvePos As Single, ByRef sCurveData As String, ByRef IsDocument As Short, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef DocumentMat(,) As Single, ByRef fDocumentBorderChanged As Boolean)

        ' Starts at 0 and grows only in the plain ShowBlocks path, so the first block drawn there
        ' is never wrapped in SVG BeginBlock/EndBlock.
        Dim lBlockCount As Integer
        Dim lCentity As Integer
        ' The address of sxdarr's first element is split into ssegkm/soff0, the pair passed to
        ' MemoryManag and later to the range routines.
        lCentity = VarPtr(sxdarr, 0)
        SegofDynar(lCentity, ssegkm, soff0)

        ' Kept so the where = 3 cache pass closed at LL25 can give the caller back its original
        ' mode.
        oldwhere = where

        oModSxd2.Item(mIndex).MemoryManag(IsArc, nowfr, perkd, ExplodeOn, DivideOn, sxdarr, ssegkm, soff0, pou, phndl, pbyts, pdiast1, meker)
        ' When meker reports an error, sxdarr is dropped and meker cleared so the flag does not
        ' carry into the next call; the array is rebuilt at LL20 only when perkd is 0 and nowfr is
        ' 1.
        If meker = 1 Then sxdarr = Nothing : meker = 0    'Error Control

        ' The cached lines are used only when every condition in ShowObjects_OkDiskLines holds.
        ShowObjects_OkDiskLines(OkDiskMemLines, mIndex)
        If OkDiskMemLines = 1 Then
            If IsArc = 1 And IsText = 0 Then GoTo LL14 'Τα τόξα που αλλάζουν σκάλα δεν φαίνονται στους δίσκους
            ' A block operation, a forced text or arc refresh, or a change to a real colour
            ' (neither the background nor -1) discards this record's cached lines, identified by
            ' nowi and vCount.
            If BlockOn <> 0 Or RefrTxtArc = 1 Or (matchange <> 0 And cclrb <> BakRnd And cclrb <> -1) Then
                'Close link with disk
                oModSxd2.Item(mIndex).KillFastLines(nowi, vCount)
            End If

            ' Cached lines are replayed only outside block mode, and not for a text while texts
            ' are hidden or drawn fast.
            If BlockOn = 0 And Not (IsText = 1 And (NoTextOn = 1 Or FastTextOn = 1)) Then
                DoTrns = 0

                ' With cclrb -1 the selection window selx1m..sely2m is passed in place of the full
                ' extents Minx..Maxy.
                If cclrb = -1 Then
                    oModSxd2.Item(mIndex).ShowFastLines(where, nowi, vCount, selx1m, selx2m, sely1m, sely2m, cclrb, SelPoi, SelClr, BakRnd, DoTrns, Tmat2d, horind, minscrx, minscry, _
                    synt, sProperties)
                    ' When ShowFastLines has changed cclrb to -2 and clip handles are requested,
                    ' control jumps straight to the closing step at LL25; otherwise both calls
                    ' meet at the where test at LL15.
                    If cclrb = -2 And oDim(mIndex).GetClipHandles Then
                        'den bazei to teleutaio grammikhs
                        GoTo LL25
                    Else : GoTo LL15
                    End If
                Else
                    oModSxd2.Item(mIndex).ShowFastLines(where, nowi, vCount, Minx, Maxx, Miny, Maxy, cclrb, SelPoi, SelClr, BakRnd, DoTrns, Tmat2d, horind, minscrx, minscry, _
                    synt, sProperties)
LL15:
                    ' where back at 0 means the cache handled the object, so drawing is skipped
                    ' via LL20; a -2 result is first set back to -1 and mselect cleared, while a
                    ' text still goes to LL14 to be drawn.
                    If where = 0 Then
                        If cclrb = -2 Then
                            cclrb = -1
                            If IsText = 1 Then GoTo LL14
                            mselect = 0
                        End If
                        GoTo LL20
                    ElseIf where = 3 And cclrb = -1 Then
                        oModSxd2.Item(mIndex).CloseFastLines()
                        oModSxd2.Item(mIndex).KillFastLines(nowi, vCount)
                        where = 0
                    End If
                End If
            End If
        End If

' LL14 can be reached a second time by the jump taken while ArcRange is still 1, so the arc or
' text is drawn again with ArcRange 0.
LL14:
        ' Gives the second module the current selection window before selection-mode drawing.
        If cclrb = -1 Then oModSxd2.Item(mIndex).passelxym(selx1m, selx2m, sely1m, sely2m, OnlyCircleOn)
        If IsArc = 1 Then
            ' GetBlockTrans fills BLKT2, BLKdim3, BLKtrans and BLKlen for the parent named in
            ' ParentBL; if the lookup fails nothing is drawn for the arc or text.
            ParentBL = FatherBl

            If oModSxd2.Item(mIndex).GetBlockTrans(ParentBL, BLKT2, BLKdim3, BLKtrans, BLKlen) Then
                ' Only parents with BLKdim3 = 0 are drawn in this branch.
                If BLKdim3 = 0 Then
                    If IsText = 1 Then
                        ' And binds tighter than Or here: the text counts as new (NowNewText 2,
                        ' ArcRange 1) when xyz1(1) equals -10000000 outside a repaint, or when a
                        ' text refresh meets NowNewText 1.
                        If xyz1(1) = -10000000.0# And Not oDim(mIndex).RePaintOn Or RefreshText = 1 And NowNewText = 1 Then NowNewText = 2 : ArcRange = 1
                        ' It also counts as new when it is the last record, matched by comparing
                        ' Chr(nowi) & Mki(vCount) with LastRec, or when RedrawLast is 1.
                        If NowNewText = 1 And (LastRec = Chr(nowi) & Mki(vCount) Or RedrawLast = 1) Then NowNewText = 2 : ArcRange = 1

                        ' For a new text the range slots are set to inverted extremes, 1 and 2
                        ' high and 4 and 5 low, before the text is drawn with ArcRange 1.
                        If ArcRange = 1 And NowNewText = 2 Then
                            xyz1(1) = 10000000.0#
                            xyz1(2) = 10000000.0#
                            xyz1(4) = -10000000.0#
                            xyz1(5) = -10000000.0#
                        End If

                        ' The text is drawn when texts are shown, or when its range is needed
                        ' although texts are hidden.
                        If NoTextOn = 0 Or ArcRange = 1 Then
                            FromBlock = 0
                            ' With matrch 1 a first SxdTextX call passes a fixed 1 in place of
                            ' ArcRange and sets NowNewText to 2, so the text range is written at
                            ' LL20; the usual call then follows.
                            If matrch = 1 Then
                                oModSxd2.Item(mIndex).SxdTextX(where, nowi, vCount, BakRnd, SelPoi, DxfOutOn, Text, xyz1(1), xyz1(2), xyz1(4), xyz1(5), xyzC(1), xyzC(2), xyzR(1), xyzR(2), xyzE1(1), xyzE1(2), cclrb, ClrIndex, TStyle, BLKtrans, BLKT2, 1, FastTextOn, FromBlock, _
                                TextDrawStyle, sKey)
                                NowNewText = 2
                            End If
                            oModSxd2.Item(mIndex).SxdTextX(where, nowi, vCount, BakRnd, SelPoi, DxfOutOn, Text, xyz1(1), xyz1(2), xyz1(4), xyz1(5), xyzC(1), xyzC(2), xyzR(1), xyzR(2), xyzE1(1), xyzE1(2), cclrb, ClrIndex, TStyle, BLKtrans, BLKT2, ArcRange, FastTextOn, FromBlock, _
                            TextDrawStyle, sKey)
                        End If
                    Else
                        ' nownewArc 1 marks an arc whose stored range is still -10000000 outside a
                        ' repaint; it is drawn first with ArcRange 1 and nownewArc becomes 2 for
                        ' the range update at LL20.
                        nownewArc = 0
                        If xyz1(1) = -10000000.0# And Not oDim(mIndex).RePaintOn Then nownewArc = 1 : ArcRange = 1
                        DivideArc = 0
                        ' In divide mode the arc is first drawn with DivideCount divisions in the
                        ' grid colour, pen and DivGrStyle; the real colour and style are held in
                        ' oldcclrb and kolddr for the next pass.
                        If DivideOn = 1 Then DivideArc = DivideCount : oldcclrb = cclrb : cclrb = GrClr : DrawPax = GrPax : DrawStyle = GrStyle : kolddr = DrawStyle : DrawStyle = DivGrStyle
' SxdEllipse runs at most three times: once with ArcRange 1 for a new arc, again with ArcRange 0,
' and once more for a divided arc with DivideArc 0 and the colour and style restored.
LL16:
                        oModSxd2.Item(mIndex).SxdEllipse(xyzC(1), xyzC(2), xyzC(3), xyzR(1), xyzR(2), xyzE1(1), xyzE1(2), xyzE2(1), xyzE2(2), cclrb, DrawPax, DrawStyle, xyz1(1), xyz1(2), xyz1(4), xyz1(5), BLKtrans, BLKT2, ArcRange, DivideArc, DxfOutOn, sProperties, sKey)
                        If nownewArc = 1 And ArcRange = 1 Then
                            ArcRange = 0 : nownewArc = 2
                            GoTo LL16
                        ElseIf DivideOn = 1 And DivideArc <> 0 Then
                            'for divided arcs
                            DivideArc = 0 : cclrb = oldcclrb : DrawStyle = kolddr
                            GoTo LL16
                        End If
                        'epistrofi toy emvaδoy elleiptikoy toξoy
                        If MakeVertOn = 3 Then
                            ' MakeVertOn 3 puts the ellipse area into VertexSel.
                            oModSxd2.Item(mIndex).GetAreaEllipse(EllpseArea, VertexSel)
                        End If
                        ' In measure mode the area goes through dNVrt, which is then cleared, and
                        ' is added to MeasureD (12.5 plus an area of 3 gives 15.5); MakeVertOn is
                        ' set to 0 so the area is added only once.
                        If MakeVertOn = 4 And MeasureOn = 1 Then
                            oModSxd2.Item(mIndex).GetAreaEllipse(EllpseArea, dNVrt)
                            dNVrt = vbNullString
                            MeasureD = MeasureD + EllpseArea
                            MakeVertOn = 0
                        End If
                    End If
                    ' An ArcRange still at 1, for example after a text drawn with ranges on, is
                    ' cleared and the object drawn again from LL14.
                    If ArcRange = 1 Then ArcRange = 0 : GoTo LL14
                    ' A -2 result without clip handles ends selection: mselect goes to 0, cclrb
                    ' back to -1, and for a text its string, font, layer, colour and pen are
                    ' copied into the change-text state.
                    If cclrb = -2 AndAlso Not oDim(mIndex).GetClipHandles Then
                        mselect = 0
                        cclrb = -1
                        ShowObjects_GetChangeText(IsText, Text, TStyle, DrawLay, DrawLay2, DrawClr, DrawClr2, DrawPax2)
                    End If
                End If
            End If

        Else
            ' The block file to draw comes from Fblkfl; nested blocks taken from RestBlock later
            ' replace it.
            blkfl = Fblkfl

            ParentBL = FatherBl

            ' ShowFather stays 1 for the top-level block and is set to 0 once a RestBlock entry is
            ' processed.
            ShowFather = 1
            If oModSxd2.Item(mIndex).GetBlockTrans(ParentBL, BLKT2, BLKdim3, BLKtrans, BLKlen) Then
                ' noshow 2 forces a new block range to be collected.
                If noshow = 2 Then NewBlRange = 1
                'an kanei stylo to plaisio
                If bplais = 1 Then
                    ' The frame is drawn once as a polygon from gxe1, gye1, gxe2 and gye2, with
                    ' where 3 changed to 0 for that call and restored afterwards; bplais is
                    ' cleared so a later pass skips it.
                    oldwr = where
                    If where = 3 Then where = 0
                    bplais = 0
                    BoxOn1 = 1
                    ekind1 = 0
                    oModSxd2.Item(mIndex).MakeShowPolygon(BoxOn1, ekind1, gxe1, gye1, gxe2, gye2, Rvt1, nmVrt1, BakRnd, sProperties, sKey)
                    where = oldwr
                End If

                ' Counts the records that go through range collection, so the range is reset only
                ' for the first of them.
                BlockRecCnt = 0
LL22:
                ' LL22 starts every block, both top-level and nested; nothing more is drawn once
                ' blocks are hidden and LShow is 0.
                If NoShowBlock = 1 And LShow = 0 Then Exit Sub
                BlockRf = 0
                ' bsize, bfh and BlockRf are passed ByRef to NearBlock1; bsize is the read limit
                ' when the block is read from disk.
                oModSxd1.Item(mIndex).NearBlock1(cclrb, BakRnd, SelPoi, SelClr, blkfl, bsize, LShow, bfh, BlockRf)

                GetBlocksTransform()

                'use memory
                fSuper = False
                ' Block bytes are cached in oMemBLK by block id: an existing entry is popped into
                ' myByte sized to llen; otherwise the file is read and pushed, and ExistData is
                ' checked again so fSuper is true only when the entry is in memory and llen holds
                ' its length.
                sId = prgSxd4.sBlockId(blkfl)
                fSuper = oMemBLK.Item(mIndex).ExistData(sId, llen)
                If fSuper Then
                    ReDim myByte(llen - 1)
                    fSuper = oMemBLK.Item(mIndex).PopData(sId, myByte)
                Else
                    If InputAllFileBytes(blkfl, myByte) Then
                        fSuper = oMemBLK.Item(mIndex).PushData(sId, myByte)
                    End If
                    fSuper = oMemBLK.Item(mIndex).ExistData(sId, llen)
                End If
                ' Without an in-memory copy the block file is opened and read as a stream through
                ' bhandle.
                If Not fSuper Then
                    kind = 0 : prosbasi = 2 : oldfile = 1
                    Openf(kind, prosbasi, blkfl, bhandle, erkod, oldfile, False)
                Else
                    ' The in-memory length becomes the read limit; if the block file is missing on
                    ' disk it is written back from myByte and passed to GetExternalData.
                    bsize = llen
                    'use disk
                    If Not IsFile(blkfl) Then
                        oModSxd1.Item(mIndex).MakeBlockDirectory()
                        PrintAllFileBytes(blkfl, myByte)
                        oModCyrazo.Item(mIndex).GetExternalData(blkfl, DrawHandle, True)
                    End If
                End If
                ' tbposit is the read position and hcount the record number; record 1 is the
                ' header and is not drawn.
                tbposit = 0 : hcount = 0
                Do While tbposit < bsize

                    If Not fSuper Then
                        InputStream(bhandle, tbposit, baa)
                    Else
                        ' InputByteStream moves Offset0 forward, and tbposit is copied back from
                        ' it so the loop tracks the bytes consumed.
                        Offset0 = tbposit
                        InputByteStream(myByte, Offset0, baa)
                        tbposit = Offset0
                    End If
                    hcount = hcount + 1
                    If hcount = 1 Then
                        ' The header gives the block version; version 1 ends reading at LL10
                        ' unless MBF_Format is set. For in-memory data the position moves to the
                        ' header end when FindEndHeader returns non-zero.
                        BlockVer = prgSxd4.sxdVer(baa)
                        If Not MBF_Format And BlockVer = 1 Then GoTo LL10
                        If fSuper Then
                            pEndH = prgSxd4.FindEndHeader(myByte)

                            If pEndH <> 0 Then
                                tbposit = pEndH
                            End If
                        End If
                    Else
                        ' Each later record starts with a 2-byte length; any other result gives
                        ' length 0 and the record is not drawn.
                        If Len(baa) <> 0 And Len(baa) = 2 Then
                            tbytes = cvi(baa)
                        Else
                            tbytes = 0
                        End If
                        If Fnr(tbytes) > 0 Then
                            ' bdwb holds Shorts with a margin: for Fnr(tbytes) = 100 bytes,
                            ' Int(100 / 2) + 6 = 56, so ReDim gives elements 0 to 56.
                            bdiast = Int(Fnr(tbytes) / 2) + 6

                            'kai twra ftaxnw ton pinaka gia na diavasw prakt blok
                            ReDim bdwb(CInt(bdiast))

                            If Not fSuper Then
                                InputArrayStream(bhandle, tbposit, bdwb, tbytes)
                            Else
                                Offset0 = tbposit
                                InputByteArrayStream(myByte, Offset0, bdwb, CInt(Fnr(tbytes)))
                                tbposit = Offset0
                            End If
                            apb1 = 1 : ap1endb = tbytes
                            ' A pending cancel stops this block: NoShowBlock is set, so later LL22
                            ' passes exit while LShow is 0, and LL10 closes the file and drops
                            ' RestBlock.
                            oModSxd1.Item(mIndex).SeeForCancel(CancOn)
                            If SxdCancel = 1 Then
                                NoShowBlock = 1
                                bdwb = Nothing
                                GoTo LL10
                            End If
                            ' The record buffer's segment/offset is taken and both draw positions,
                            ' clippos and epos, are reset to its start before ShowBlocks walks it.
                            lCentity = VarPtr(bdwb, 0)
                            SegofDynar(lCentity, bksegm, bksoff)
                            ResetDrawPos(bksegm, bksoff, clippos, arxcc)
                            ResetDrawPos(bksegm, bksoff, epos, one)
                            OnlyLines = 0

                            ' When nonew or RedrawLast is 1 or handles are being placed, the
                            ' block's extents are collected: the first such record starts from
                            ' inverted extremes, later ones go through Equal4Single with xyz1's
                            ' range slots, and the result is written back while NewBlRange stays
                            ' 1.
                            If nonew = 1 Or RedrawLast = 1 Or oDim(mIndex).PutHandles Then
                                BlockRecCnt += 1
                                NewBlRange = 1
                                If BlockRecCnt = 1 Then
                                    dmaxx1 = -10000000.0# : dminx1 = 10000000.0# : dmaxy1 = -10000000.0# : dminy1 = 10000000.0#
                                Else
                                    Equal4Single(dminx1, dminy1, dmaxx1, dmaxy1, xyz1(1), xyz1(2), xyz1(4), xyz1(5))
                                End If
                                ShowBlocks(bdwb, tbytes, cclrb, BlockRf, apb1, ap1endb, sProperties, OnlyLines, BlockVer, fBeginFile, sKey, False)
                                If NewBlRange = 1 Then
                                    oModSxd1.Item(mIndex).SetNewblockrange(xyz1, dminx1, dminy1, dmaxx1, dmaxy1, _
                                    10000000.0#, NewBlRange)
                                    ShowObjects_enhmXYZ(ssegkm, soff0, IsShape, shpos, ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType, IsXPolyLine, IsXBlockPolyLine, _
                                    v, xV, yV, zV, _
                                    xV1, yV1, zV1, xV2, yV2, zV2, lMaxXPolyline, sPolylineId, mIndex, ena, tria, tesera, pente, eji, epta, okto, ennea, xyz1, _
                                    xyzC, xyzR, xyzE1, xyzE2, xyzE3, xyzE4, xyzE5, IsArc, IsText, zom, zpos, firstdr, IsCurve, CurvePos, sCurveData, _
                                    IsDocument, DocumentBoxPageWidth, DocumentFontSize, DocumentMat, TStyle)
                                End If
                            Else
                                ' For SVG output, each non-arc, non-text block after the first in
                                ' this call is wrapped in BeginBlock/EndBlock keyed by sKey.
                                If oDim(avIndex).WriteToSVG And IsArc = 0 And IsText = 0 And lBlockCount <> 0 Then
                                    oCyrazo.Item(avIndex).oSVG.BeginBlock(sKey)
                                End If
                                ShowBlocks(bdwb, tbytes, cclrb, BlockRf, apb1, ap1endb, sProperties, OnlyLines, BlockVer, fBeginFile, sKey, fDocumentBorderChanged)
                                If oDim(avIndex).WriteToSVG And IsArc = 0 And IsText = 0 And lBlockCount <> 0 Then
                                    oCyrazo.Item(avIndex).oSVG.EndBlock()
                                End If
                                lBlockCount += 1
                            End If

                            bdwb = Nothing
                            ' When cclrb is -1 and mselect has fallen to 0, the block name is
                            ' stored in BlockFN and reading stops through LL10.
                            If cclrb = -1 And mselect = 0 Then
                                BlockFN = BlckNmm
                                GoTo LL10
                            End If
                        End If
                    End If
                Loop
                baa = vbNullString
                ' Only a disk read holds a handle to close; the in-memory copy needs none.
                If Not fSuper Then
                    Closef(bhandle, erkod)
                End If

                ' Each 2-byte RestBlock entry is a record number in file Rnm, whose records are
                ' Rest followed by Stathm; record r starts at (r - 1) * (Len(Rest) + Len(Stathm))
                ' + 1, so r = 3 with 40 + 4 bytes starts at 89.
                Do While Len(RestBlock) <> 0
                    Rrec = cvi(Mid(RestBlock, 1, 2))
                    mvrec = Len(Rest) + Len(Stathm)
                    FileGet((Rnm), Rest, (Rrec - 1) * mvrec + 1)
                    FileGet((Rnm), Stathm)
                    aRest = Rest
                    ' Stathm is converted with cvs and applied to the 3D state before the nested
                    ' block is read.
                    Zstath = cvs(Stathm)
                    oModSxd2.Item(mIndex).Set3dStatus(dim3, Zstath, Zstathm(2), NowPlane)
                    ShowFather = 0
                    bbytes = Len(aRest)
                    tbytes = Fni(bbytes)
                    ' The record string is copied into bdwb with a smaller margin: 30 bytes give
                    ' Int(30 / 2) + 4 = 19.
                    bdiast = Int(bbytes / 2) + 4
                    ReDim bdwb(CInt(bdiast))
                    apb = 1
                    StoArrString(bdwb, apb, bbytes, aRest)
                    aRest = vbNullString
                    objend2 = three + TwoXyzw
                    ' Block parameters are read from just past the three + TwoXyzw part, giving
                    ' the nested block file, the parent name and the transform.
                    apoblock2 = Fnr(objend2) + 1
                    oModSxd2.Item(mIndex).GetBlocksParam(bdwb, apoblock2, blkfl, transBl, BLKT2, BLKdim3, BLKtrans, BLKlen)
                    ' The name is passed through DejikenaMikra and GiveMeBlock; when BlockLibExist
                    ' reports size 0 the name is emptied and that entry is not drawn.
                    DejikenaMikra(blkfl)
                    If Len(blkfl) <> 0 Then
                        oModSxd1.Item(mIndex).GiveMeBlock(blkfl, blflt)
                        blkfl = blflt
                        blflt = vbNullString
                    End If
                    oModCyrazo.Item(mIndex).BlockLibExist(blkfl, gbsize)
                    If gbsize = 0 Then blkfl = vbNullString
                    ParentBL = transBl
                    ' The used entry is removed from the front; the last one instead goes to
                    ' ShowObjects_DelRest, which closes Rnm and deletes the temp file.
                    If Len(RestBlock) = 2 Then
                        ShowObjects_DelRest(mIndex, tmprest)
                    Else
                        RestBlock = Mid(RestBlock, 3, Len(RestBlock) - 2) 'reconstrust
                    End If
                    bdwb = Nothing
                    ' A usable nested block restarts at LL22 with its own blkfl and ParentBL; the
                    ' Do While is entered again afterwards until RestBlock is empty.
                    If Len(blkfl) <> 0 Then
                        GoTo LL22
                    End If
                Loop
                GoTo LL25

LL10:
                ' Early exit from the read loop: closes the disk handle and discards any nested
                ' blocks still queued.
                If Not fSuper Then
                    Closef(bhandle, erkod)
                End If
                If Len(RestBlock) <> 0 Then
                    ShowObjects_DelRest(mIndex, tmprest)
                End If
            End If
        End If

LL25:
        ' Ends a fast-line pass started in where 3 and restores the mode saved on entry.
        If where = 3 Then
            oModSxd2.Item(mIndex).CloseFastLines()
            where = oldwhere
        End If

        If IsArc = 0 Then
            Tmat2d = Nothing
            baa = vbNullString
        End If

LL20:
        ' LL20 is reached by every path; when perkd is 0 and nowfr is 1, sxdarr is resized to
        ' pdiast1 and refilled from oXmem.
        If perkd = 0 And nowfr = 1 Then
            ReDim sxdarr(pdiast1)
            oXmem.Item(mIndex).PopArray(sxdarr, pou, phndl, pbyts, perkd)

        End If
        ' The pointer is set again from sxdarr's current address, since the array may have been
        ' recreated above.
        ptr86(ssegkm, soff0, VarPtr(sxdarr, 0))

        ' After the second pass of a new arc, its real ellipse range and stored arc range are
        ' computed and drawtrans set; a new text gets the same through MakeNowTextRange.
        If IsArc = 1 And IsText = 0 And nownewArc = 2 Then
            oModSxd1.Item(mIndex).MakeRealEllipseRange(xyzC(1), xyzC(2), xyzR(1), xyzR(2), xyzE1(1), xyzE1(2), xyzE2(1), xyzE2(2))
            oModSxd1.Item(mIndex).MakeNowArcRange(ssegkm, soff0, ena, pente, eji, xyz1, xyzE1, xyzE2)
            drawtrans = 1
            nownewArc = 0

        ElseIf IsText = 1 And NowNewText = 2 Then
            oModSxd1.Item(mIndex).MakeNowTextRange(ssegkm, soff0, ena, eji, epta, okto, ennea, _
            xyz1, xyzE2, xyzE3, xyzE4, xyzE5)
            drawtrans = 1 : NowNewText = 0
        End If

        ' Writes the collected block range for paths that did not do it inside the read loop.
        If NewBlRange = 1 And IsArc = 0 Then
            oModSxd1.Item(mIndex).SetNewblockrange(xyz1, dminx1, dminy1, dmaxx1, dmaxy1, _
            10000000.0#, NewBlRange)
            ShowObjects_enhmXYZ(ssegkm, soff0, IsShape, shpos, ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType, IsXPolyLine, IsXBlockPolyLine, _
            v, xV, yV, zV, _
            xV1, yV1, zV1, xV2, yV2, zV2, lMaxXPolyline, sPolylineId, mIndex, ena, tria, tesera, pente, eji, epta, okto, ennea, xyz1, _
            xyzC, xyzR, xyzE1, xyzE2, xyzE3, xyzE4, xyzE5, IsArc, IsText, zom, zpos, firstdr, IsCurve, CurvePos, sCurveData, _
            IsDocument, DocumentBoxPageWidth, DocumentFontSize, DocumentMat, TStyle)
        End If

    End Sub

    ''' <summary>
    ''' noexist is 1 whenever the cache is unusable or a new text is pending; otherwise
    ''' ExistFastLines decides for record nowi.
    ''' </summary>
    Private Sub ShowObjects_CheckExistDiskLines(ByRef OkDiskMemLines As Short, ByRef mIndex As Integer, ByRef nowi As Short, ByRef ap As Short, ByRef noexist As Short)
        ShowObjects_OkDiskLines(OkDiskMemLines, mIndex)
        If OkDiskMemLines = 1 And NowNewText = 0 Then
            oModSxd2.Item(mIndex).ExistFastLines(mselect, nowi, ap, noexist)
        Else : noexist = 1
        End If
    End Sub

    ''' <summary>
    ''' With AllSel 0 the record is looked up in SelectStr; otherwise it is tested against
    ''' RangeI1..RangeI2, and okap stays unchanged when nowi is outside that range.
    ''' </summary>
    Private Sub ShowObjects_IsSelect(ByRef AllSel As Short, ByRef SelectStr As String, ByRef maxre As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef okap As Short, ByRef RangeI1 As Short, ByRef RangeI2 As Short, ByRef RangeR1 As Single, ByRef RangeR2 As Single)
        If AllSel = 0 Then
            prgNew1.FindStrRecord(SelectStr, maxre, nowi, vCount, okap)
        Else
            If nowi >= RangeI1 And nowi <= RangeI2 Then
                ' At the end records the vCount value bounds the test: with RangeI1 2 and RangeR1
                ' 5, nowi 2 with Fnr(vCount) 3 gives okap 0.
                If (nowi = RangeI1 And Fnr(vCount) < RangeR1) Or (nowi = RangeI2 And Fnr(vCount) > RangeR2) Then
                    okap = 0
                Else : okap = 1
                End If
            End If
        End If
    End Sub

    Private Sub ShowObjects_GetNewPalette(ByRef LayerNo1 As Short, ByRef GrClr1 As Short, ByRef GrPax1 As Short, ByRef GrStyle1 As Short, ByRef GrSthZ1a As Single, ByRef GrSthZ2a As Single, ByRef GrPnt1 As Short, ByRef GrPtype1 As Short, ByRef DrawPax1 As Short, ByRef DrawStyle1 As Short, ByRef DrawLay As Short, ByRef DrawClr As Short, ByRef Zstathm() As Single)
        ' Reads the palette for LayerNo1, then applies the draw layer and colour with the Z bounds
        ' from Zstathm(1) and Zstathm(2).
        GetPalette1(LayerNo1, GrClr1, GrPax1, GrStyle1, GrSthZ1a, GrSthZ2a, GrPnt1, GrPtype1, DrawPax1, DrawStyle1)
        SetPalette1(DrawLay, DrawClr, DrawPax, DrawStyle, Zstathm(1), Zstathm(2), GrPnt1, GrPtype1, DrawPax, DrawStyle)
    End Sub

    Private Sub ShowObjects_DisAble(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef enable1 As Short, ByRef enblpos As Short)
        ' sxdarr is pointed to again before WriteInSxd writes enable1 = 0 at enblpos.
        ptr86(ssegkm, soff0, VarPtr(sxdarr, 0))
        enable1 = 0
        prgNew1.WriteInSxd(drawtrans, ssegkm, soff0, enblpos, enable1)
    End Sub

    Private Sub ShowObjects_putundostr(ByRef v_kind As Short, ByRef mIndex As Integer, ByRef ssegkm As Short, ByRef soff0 As Short)
        ' The pointer pair is taken before PutUndoString and set again from sxdarr afterwards.
        SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
        oModSxd1.Item(mIndex).PutUndoString(v_kind, SelectStr, ContRedo)
        ptr86(ssegkm, soff0, VarPtr(sxdarr, 0))
    End Sub

    Private Sub ShowObjects_DelRest(ByRef mIndex As Integer, ByRef tmprest As String)
        ' Clears the nested-block queue, closes Rnm, deletes ~rest.tmp in the work directory and
        ' empties the Rest and Stathm buffers.
        RestBlock = vbNullString
        FileClose(Rnm)
        tmprest = oDim(mIndex).sWorkDir & "~rest.tmp"
        DeleteFile(tmprest)
        tmprest = vbNullString
        Rest = vbNullString
        Stathm = vbNullString
    End Sub

    Private Sub ShowObjects_GetChangeText(ByRef IsText As Short, ByRef Text As String, ByRef TStyle As Short, ByRef DrawLay As Short, ByRef DrawLay2 As Short, ByRef DrawClr As Short, ByRef DrawClr2 As Short, ByRef DrawPax2 As Short)
        ' Copies the text, font, layer, colour and pen only while ChangeText is 0.
        If IsText = 1 And ChangeText = 0 Then
            If SelText <> Text Then SelText = Text
            ChTFont = TStyle
            DrawLay2 = DrawLay
            DrawClr2 = DrawClr
            DrawPax2 = DrawPax
        End If
    End Sub

    Private Sub ShowObjects_OkDiskLines(ByRef OkDiskMemLines As Short, ByRef mIndex As Integer)
        ' The cache is allowed only for direct drawing (where 0) with fast lines on, and with no
        ' DXF output, explode, 3D, intersection, SVG, block-key or text-refresh mode, and
        ' endpointon not 9.
        OkDiskMemLines = 0
        If oDim(mIndex).FastLinesOn And where = 0 And DxfOutOn = 0 And ExplodeOn = 0 And dim3 = 0 And intersecon = 0 And Not oDim(mIndex).WriteToSVG And Not oDim(mIndex).GetKeysInBlocks And RefreshText = 0 And endpointon <> 9 Then
            OkDiskMemLines = 1
        End If
    End Sub

#End Region

End Class

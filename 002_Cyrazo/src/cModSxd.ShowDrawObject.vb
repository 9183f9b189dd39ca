' Draws one decoded drawing object for the view at index mIndex, choosing a renderer from the
' object's flags. Block objects go whole to ShowObjects_ShowBlk. Shapes are filled through
' oCyrazo(mIndex).mFillPolygon, with colours picked from cclr. External lines, curves, rich-text
' documents, polylines and single lines go to prgSxd4, the document recorder, oModSxd2 or
' SxdLine/SxdLineEx. Almost every parameter is ByRef, so this routine shares one pool of scratch
' state with its caller and with the block renderer, and any value changed here (cclrb, iPolyCnt,
' okap, iCnt) stays visible to them. The branches are tested in a fixed order, and each ends the
' call once it has drawn.
Partial Friend Class cModSxd

    ''' <summary>
    ''' Only ClrIndex is passed ByVal; every other argument is read from or written back to the
    ''' caller's variables, so a value set in one branch carries into later calls. The long list
    ''' exists so the block path can forward all of it unchanged.
    ''' </summary>
    Private Sub ShowObjects_ShowDrawObject(
                             ByRef oldwhere As Short,
                             ByRef mIndex As Integer,
                             ByRef IsArc As Short,
                             ByRef nowfr As Single,
                             ByRef perkd As Short,
                             ByRef ssegkm As Short,
                             ByRef soff0 As Short,
                             ByRef pou As Short,
                             ByRef phndl As Integer,
                             ByRef pbyts As Short,
                             ByRef pdiast1 As Single,
                             ByRef meker As Short,
                             ByRef OkDiskMemLines As Short,
                             ByRef IsText As Short,
                             ByRef matchange As Short,
                             ByRef cclrb As Short,
                             ByVal ClrIndex As Short,
                             ByRef nowi As Short,
                             ByRef vCount As Short,
                             ByRef DoTrns As Short,
                             ByRef FatherBl As String,
                             ByRef xyz1() As Single,
                             ByRef ArcRange As Short,
                             ByRef FromBlock As Short,
                             ByRef matrch As Short,
                             ByRef Text As String,
                             ByRef xyzC() As Single,
                             ByRef xyzR() As Single,
                             ByRef xyzE1() As Single,
                             ByRef xyzE2() As Single,
                             ByRef TStyle As Short,
                             ByRef TextDrawStyle As Short,
                             ByRef sKey As String,
                             ByRef nownewArc As Short,
                             ByRef DivideArc As Short,
                             ByRef oldcclrb As Short,
                             ByRef kolddr As Short,
                             ByRef sProperties() As String,
                             ByRef dNVrt As String,
                             ByRef DrawLay As Short,
                             ByRef DrawLay2 As Short,
                             ByRef DrawClr As Short,
                             ByRef DrawClr2 As Short,
                             ByRef DrawPax2 As Short,
                             ByRef blkfl As String,
                             ByRef Fblkfl As String,
                             ByRef bplais As Short,
                             ByRef oldwr As Short,
                             ByRef BoxOn1 As Short,
                             ByRef ekind1 As Short,
                             ByRef gxe1 As Single,
                             ByRef gye1 As Single,
                             ByRef gxe2 As Single,
                             ByRef gye2 As Single,
                             ByRef Rvt1 As Single,
                             ByRef nmVrt1 As Single,
                             ByRef BlockRecCnt As Short,
                             ByRef NoShowBlock As Short,
                             ByRef BlockRf As Short,
                             ByRef bsize As Single,
                             ByRef kindline As Short,
                             ByRef isBlock As Short,
                             ByRef cclr As Short,
                             ByRef IsShape As Short,
                             ByRef ShapeT As CyrazoFill_t,
                             ByRef ShapeType As CyrazoShapeType,
                             ByRef iShapeCnt As Short,
                             ByRef fOldShRec As Boolean,
                             ByRef iOldHatch As Short,
                             ByRef oldsp As Short,
                             ByRef fIsSel As Boolean,
                             ByRef shpLxrv As Short,
                             ByRef shBrdClr As Short,
                             ByRef fToDel As Boolean,
                             ByRef fOkSh As Boolean,
                             ByRef lBrdWidth As Int32,
                             ByRef IsExternal As Short,
                             ByRef IsCurve As Short,
                             ByRef eClr As Short,
                             ByRef ux1() As Single,
                             ByRef uy1() As Single,
                             ByRef uz1() As Single,
                             ByRef ux2() As Single,
                             ByRef uy2() As Single,
                             ByRef uz2() As Single,
                             ByRef IsXPolyLine As Short,
                             ByRef IsXBlockPolyLine As Short,
                             ByRef iCnt As Int32,
                             ByRef lMaxXPolyline As Int32,
                             ByRef xV() As Single,
                             ByRef yV() As Single,
                             ByRef zV() As Single,
                             ByRef xV1() As Single,
                             ByRef yV1() As Single,
                             ByRef zV1() As Single,
                             ByRef xV2() As Single,
                             ByRef yV2() As Single,
                             ByRef zV2() As Single,
                             ByRef PolyOn As Short,
                             ByRef okap As Short,
                             ByRef Nofast As Short,
                             ByRef AllSel As Short,
                             ByRef maxre As Short,
                             ByRef RangeI1 As Short,
                             ByRef RangeI2 As Short,
                             ByRef RangeR1 As Single,
                             ByRef RangeR2 As Single,
                             ByRef iPolyCnt As Short,
                             ByRef bfh As Short,
                             ByRef fSuper As Boolean,
                             ByRef sId As String,
                             ByRef llen As Int32,
                             ByRef myByte() As Byte,
                             ByRef kind As Single,
                             ByRef oldfile As Single,
                             ByRef prosbasi As Single,
                             ByRef bhandle As Short,
                             ByRef erkod As Short,
                             ByRef DrawHandle As Int32,
                             ByRef tbposit As Single,
                             ByRef hcount As Single,
                             ByRef baa As String,
                             ByRef Offset0 As Int32,
                             ByRef BlockVer As Single,
                             ByRef pEndH As Int32,
                             ByRef tbytes As Short,
                             ByRef bdiast As Single,
                             ByRef bdwb() As Short,
                             ByRef apb1 As Short,
                             ByRef ap1endb As Short,
                             ByRef CancOn As Short,
                             ByRef bksegm As Short,
                             ByRef bksoff As Short,
                             ByRef clippos As Short,
                             ByRef epos As Short,
                             ByRef one As Short,
                             ByRef OnlyLines As Short,
                             ByRef fBeginFile As Boolean,
                             ByRef shpos As Short,
                             ByRef ShapeX() As Single,
                             ByRef ShapeY() As Single,
                             ByRef ShapeZ() As Single,
                             ByRef v() As Byte,
                             ByRef sPolylineId As String,
                             ByRef ena As Short,
                             ByRef tria As Short,
                             ByRef tesera As Short,
                             ByRef pente As Short,
                             ByRef eji As Short,
                             ByRef epta As Short,
                             ByRef okto As Short,
                             ByRef ennea As Short,
                             ByRef xyzE3() As Single,
                             ByRef xyzE4() As Single,
                             ByRef xyzE5() As Single,
                             ByRef zom As Short,
                             ByRef zpos As Short,
                             ByRef firstdr As Short,
                             ByRef BlckNmm As String,
                             ByRef tmprest As String,
                             ByRef Rrec As Short,
                             ByRef mvrec As Int32,
                             ByRef aRest As String,
                             ByRef Zstath As Single,
                             ByRef Zstathm() As Single,
                             ByRef NowPlane As Short,
                             ByRef bbytes As Single,
                             ByRef apb As Single,
                             ByRef objend2 As Short,
                             ByRef three As Short,
                             ByRef TwoXyzw As Short,
                             ByRef apoblock2 As Single,
                             ByRef transBl As String,
                             ByRef blflt As String,
                             ByRef gbsize As Single,
                             ByRef CurvePos As Short,
                             ByRef sCurveData As String,
                             ByRef IsDocument As Short,
                             ByRef DocumentBoxPageWidth As Single,
                             ByRef DocumentFontSize As Single,
                             ByRef DocumentMat(,) As Single,
                             ByRef fDocumentBorderChanged As Boolean,
                             ByRef oDocument As cRichText,
                             ByRef CurveType As Short
                             )

        ' Called with the address of the first element of sxdarr and with ssegkm and soff0 ByRef,
        ' before any branch runs, so whatever it leaves in those two is what ShowObjects_ShowBlk
        ' receives.
        SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)

        ' When kindline is 9, nothing is drawn and the routine just returns.
        If kindline <> 9 Then

            ' A block is drawn entirely by ShowObjects_ShowBlk; cclrb is loaded from cclr first,
            ' so the block renderer starts from the current object's colour, and the routine ends
            ' right after.
            If isBlock = 1 Then
                cclrb = cclr
                ShowObjects_ShowBlk(oldwhere, mIndex, IsArc, nowfr, perkd, ssegkm, soff0, pou, phndl, pbyts, pdiast1, meker, OkDiskMemLines, IsText, matchange, cclrb, ClrIndex, nowi, vCount, DoTrns, FatherBl, xyz1, ArcRange, FromBlock, matrch, Text, xyzC, xyzR, xyzE1, xyzE2, TStyle, TextDrawStyle, sKey, nownewArc, DivideArc, oldcclrb, kolddr, sProperties, dNVrt, DrawLay, DrawLay2, DrawClr, DrawClr2, DrawPax2, blkfl, Fblkfl, bplais, oldwr, BoxOn1, ekind1, gxe1, gye1, gxe2, gye2, Rvt1, nmVrt1, BlockRecCnt, NoShowBlock, BlockRf, bsize, bfh, fSuper, sId, llen, myByte, kind, oldfile, prosbasi, bhandle, erkod, DrawHandle, tbposit, hcount, baa, Offset0, BlockVer, pEndH, tbytes, bdiast, bdwb, apb1, ap1endb, CancOn, bksegm, bksoff, clippos, epos, one, OnlyLines, fBeginFile, IsShape, shpos, ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType, IsXPolyLine, IsXBlockPolyLine, v, xV, yV, zV, xV1, yV1, zV1, xV2, yV2, zV2, lMaxXPolyline, sPolylineId, ena, tria, tesera, pente, eji, epta, okto, ennea, xyzE3, xyzE4, xyzE5, zom, zpos, firstdr, BlckNmm, tmprest, Rrec, mvrec, aRest, Zstath, Zstathm, NowPlane, bbytes, apb, objend2, three, TwoXyzw, apoblock2, transBl, blflt, gbsize, IsCurve, CurvePos, sCurveData, IsDocument, DocumentBoxPageWidth, DocumentFontSize, DocumentMat, fDocumentBorderChanged)
                Exit Sub

            End If

            ' The shape branch and the line branches below never both run; the shape path has no
            ' early exit and simply falls to the end.
            If IsShape = 1 Then

                ' The double negation reduces to ShapeInZoom(...) Or where = 2: a shape outside
                ' the Minx/Miny/Maxx/Maxy window is still processed when where is 2, and is
                ' skipped otherwise.
                If Not (Not prgSxd4.ShapeInZoom(ShapeT, ShapeType, Minx, Miny, Maxx, Maxy, iShapeCnt, ShapeX, ShapeY, mIndex) And Not (where = 2)) Then
                    ' ShapeRecorderOn, the hatch type and the fill colour are saved because the
                    ' erase case below changes them and mFillPolygon is given the modified ShapeT;
                    ' all three are put back after the fill so the caller's ShapeT, which is
                    ' ByRef, comes back unchanged.
                    fOldShRec = prgGlobals.oDim(mIndex).ShapeRecorderOn
                    iOldHatch = ShapeT.iType
                    oldsp = ShapeT.iInForeColor

                    fIsSel = False
                    ' A shape on a layer whose LayerLock entry is 1 is drawn in its normal colour
                    ' even when cclr asks for the selection colour, so it falls into the first
                    ' case below and fIsSel stays False.
                    If LayerLock(DrawLay) = 1 And cclr = SelPoi Then
                        cclr = DrawClr
                    End If


                    ' Picks the fill colour (shpLxrv) and border colour (shBrdClr) from cclr. In
                    ' normal drawing the shape keeps its own fill and uses DrawClr for the border.
                    ' In selection, both take SelClr only when the view's SelectionColorOn is set.
                    ' In erase, both become BakRnd.
                    If cclr = DrawClr Then
                        shpLxrv = ShapeT.iInForeColor
                        shBrdClr = DrawClr
                    ElseIf cclr = SelPoi Then
                        If prgGlobals.oDim(mIndex).SelectionColorOn Then
                            shpLxrv = SelClr
                            shBrdClr = SelClr
                        Else
                            shpLxrv = ShapeT.iInForeColor
                            shBrdClr = DrawClr
                        End If
                        ' fIsSel is set for any selected shape, whether or not the selection
                        ' colour was applied, and it is passed on to mFillPolygon.
                        fIsSel = True
                    ElseIf cclr = BakRnd Then
                        ' Erasing turns the shape recorder off for the fill call only (it is
                        ' restored below), while ShapeWasSelected is set and left True.
                        prgGlobals.oDim(mIndex).ShapeRecorderOn = False
                        prgGlobals.oDim(mIndex).ShapeWasSelected = True
                        shpLxrv = BakRnd
                        shBrdClr = BakRnd
                        fToDel = True
                        ' For a filled hatch area being erased, hatch type 7 is replaced by 253
                        ' and every other type except 9 by 0; for example, type 3 is filled as
                        ' type 0 and type 9 is left as is. The original type is restored after the
                        ' fill.
                        If prgSxd4.IsFilledHatchArea(ShapeT) Then
                            If ShapeT.iType = 7 Then
                                ShapeT.iType = 253
                            ElseIf ShapeT.iType <> 9 Then
                                ShapeT.iType = 0
                            End If
                        End If
                    End If

                    ' The chosen fill colour is written into ShapeT only for the duration of the
                    ' mFillPolygon call.
                    ShapeT.iInForeColor = shpLxrv

                    ' fOkSh records whether the fill succeeded; a False result makes the border be
                    ' drawn below.
                    fOkSh = prgGlobals.oCyrazo(mIndex).mFillPolygon(ShapeX, ShapeY, iShapeCnt, ShapeT, ShapeType, shBrdClr, lBrdWidth, DrawStyle, fIsSel, fToDel, Nothing, sProperties)

                    ' Restoring here, before the border test, means the test on iType below sees
                    ' the shape's own hatch type, not the 253 or 0 used for erasing.
                    prgGlobals.oDim(mIndex).ShapeRecorderOn = fOldShRec
                    ShapeT.iInForeColor = oldsp
                    ShapeT.iType = iOldHatch
                    ' The border is drawn separately when where is 2 and the hatch type is not
                    ' 255, when erasing (shBrdClr is BakRnd), or when the fill reported failure.
                    ' For example, a normal redraw with where = 1 and a successful fill draws no
                    ' extra border.
                    If (((where = 2) And Not (ShapeT.iType = 255)) Or (shBrdClr = BakRnd)) Or Not fOkSh Then
                        prgSxd4.ShowShapeBorder(ShapeT, ShapeType, ShapeX, ShapeY, iShapeCnt, shBrdClr, lBrdWidth, DrawStyle, sProperties, mIndex)
                    End If
                End If
            Else

                ' External objects are drawn from the ux/uy/uz segment arrays and end the call.
                If IsExternal = 1 Then
                    prgSxd4.DrawExternalLines(ux1, uy1, uz1, ux2, uy2, uz2, cclr, DrawPax, DrawStyle, sProperties, mIndex)
                    Exit Sub
                End If

                ' A curve is drawn from sCurveData according to CurveType; when DrawCurve returns
                ' False, its segment arrays are drawn as external lines instead. Either way the
                ' routine ends here.
                If IsCurve = 1 Then
                    If prgSxd4.DrawCurve(CurveType, sCurveData, cclr, DrawPax, DrawStyle, mIndex) = False Then
                        prgSxd4.DrawExternalLines(ux1, uy1, uz1, ux2, uy2, uz2, cclr, DrawPax, DrawStyle, sProperties, mIndex)
                        Exit Sub
                    End If
                    'transferred curves
                    Exit Sub
                End If
                ' Documents are drawn through a recorder. If PlayDocument returns True, the
                ' routine ends at once. Otherwise the text is drawn once while the recorder is
                ' running, and playback is tried again. Only if that second playback also returns
                ' False is the text drawn a further time directly.
                If IsDocument = 1 Then

                    ' The last two arguments tell PlayDocument whether this call is erasing (cclr
                    ' = BakRnd) or drawing the selection (cclr = SelPoi).
                    If prgGlobals.oDim(mIndex).PlayDocument(nowi, vCount, Minx, Maxx, Miny, Maxy, cclr = BakRnd, cclr = SelPoi) Then
                        Exit Sub
                    End If
                    prgGlobals.oDim(mIndex).StartDocumentRecorder(nowi, vCount)
                    oDocument.bDraw = True
                    ' TextHandle is set only before the recorded draw; the direct draw below
                    ' reuses the same handle because oDocument keeps it.
                    oDocument.TextHandle = DrawHandle
                    oDocument.DrawTheText(DocumentFontSize, DocumentBoxPageWidth, sKey)
                    prgGlobals.oDim(mIndex).FinishDocumentRecorder(nowi, vCount)
                    If prgGlobals.oDim(mIndex).PlayDocument(nowi, vCount, Minx, Maxx, Miny, Maxy, cclr = BakRnd, cclr = SelPoi) Then
                        Exit Sub
                    End If
                    oDocument.bDraw = True
                    oDocument.DrawTheText(DocumentFontSize, DocumentBoxPageWidth, sKey)
                    Exit Sub
                End If
                If IsXPolyLine = 1 Then
                    ' With no line style, or with a complex line style, each pair of neighbouring
                    ' vertices is joined by its own segment. For example, lMaxXPolyline = 4 gives
                    ' segments 1-2, 2-3 and 3-4, and a value of 1 or less draws nothing. iCnt is
                    ' ByRef, so the caller sees its final loop value.
                    If (DrawStyle = 0) Or prgGlobals.oProp(mIndex).IsComplexLineStyle(DrawStyle) Then
                        For iCnt = 1 To lMaxXPolyline - 1
                            'no need reversing the endpoints
                            SxdLineEx(xV(iCnt), yV(iCnt), xV(iCnt + 1), yV(iCnt + 1), cclr, DrawPax, DrawStyle)
                        Next
                        Exit Sub
                    End If
                    ' Tmat2d is recreated as a 4 by 4 array (indices 0 to 3) before it is handed
                    ' to DrawStyleShape, which draws the whole styled polyline from xV/yV in one
                    ' call.
                    ReDim Tmat2d(3, 3)
                    prgGlobals.oModSxd2(mIndex).DrawStyleShape(xV, yV, cclr, DrawPax, DrawStyle, 0, Tmat2d, False, False)
                    Exit Sub
                End If
                If IsXBlockPolyLine = 1 Then
                    ' Unlike the polyline above, each index here is a separate segment from (xV1,
                    ' yV1) to (xV2, yV2), so lMaxXPolyline segments are drawn and the z arrays are
                    ' not read.
                    For iCnt = 1 To lMaxXPolyline
                        'no need reversing the endpoints
                        SxdLineEx(xV1(iCnt), yV1(iCnt), xV2(iCnt), yV2(iCnt), cclr, DrawPax, DrawStyle)
                    Next
                    Exit Sub
                End If

                ' A single styled line is batched instead of being drawn at once only while PolyOn
                ' is 1, DXF output is off, SVG writing is off for this view and the line has a
                ' non-zero DrawStyle.
                If DrawStyle <> 0 And PolyOn = 1 And DxfOutOn = 0 And Not prgGlobals.oDim(mIndex).WriteToSVG And IsXPolyLine = 0 And IsXBlockPolyLine = 0 And IsDocument = 0 Then
                    ' okap is cleared for every such line, and only ShowObjects_IsSelect can set
                    ' it again, and only when Nofast is 1. With Nofast at any other value the line
                    ' is always batched while selectoff is 0.
                    okap = 0

                    If Nofast = 1 Then
                        ShowObjects_IsSelect(AllSel, SelectStr, maxre, nowi, vCount, okap, RangeI1, RangeI2, RangeR1, RangeR2)

                    End If

                    ' A line that is not flagged by the selection test is added to the poly-line
                    ' buffer under the next iPolyCnt. It uses DrawClr rather than cclr, with
                    ' xyz1(1..3) as the start point and xyz1(4..6) as the end point.
                    If okap = 0 And selectoff = 0 Then
                        iPolyCnt = iPolyCnt + 1
                        prgGlobals.oModCyrazo(mIndex).PushPolyLineVertices(iPolyCnt, xyz1(1), xyz1(2), xyz1(3), xyz1(4), xyz1(5), xyz1(6), DrawClr, DrawPax, DrawStyle)
                        Exit Sub
                    End If 'okap = 0 And selectoff = 0 Then
                End If 'DrawStyle <> 0 And PolyOn = 1 And DxfOutOn = 0 And Not prgGlobals.oDim(mIndex).WriteToSVG

                ' Fallback for every single line not batched above: the segment from (xyz1(1),
                ' xyz1(2)) to (xyz1(4), xyz1(5)) in colour cclr, with no line style and no z
                ' values.
                SxdLine(xyz1(1), xyz1(2), xyz1(4), xyz1(5), cclr)

            End If  'IsShape = 1 Then
        End If

    End Sub
End Class

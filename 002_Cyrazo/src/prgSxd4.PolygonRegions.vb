' Geometry helpers for drawing items: they snap a stretched box through SnapStrogXY, take bounding
' boxes of vertex arrays, classify how two polygons relate, build GDI polygon regions, and mark
' which records of a packed item block meet a view window. Polygon comparison runs from cheap
' tests to costly ones: identical vertices first, then bounding-box separation, then GDI regions
' from CreateRegionFromSingle probed per vertex with CheckPointInRegionEx, with each region
' deleted after use. RefreshZoomVB walks the byte block record by record and hands each hit to
' EnimZoom, which writes flag bytes and keeps the running count and byte span in the caller's
' variables. Most routines use myIndex to pick per-instance objects from prgGlobals, and vertex
' arrays are read from index 1.
Partial Module prgSxd4


#Region "XD4 ================== Math  dop. PROC"
    '=========================================================
    'XD4 ================== Math  dop. PROC
    '=========================================================


    '!!! tip IZ modGen
    '+
    Function SnapStrogRegion(ByRef StretchParam As CyrazoStretch_t, ByRef myIndex As Integer) As Boolean
        ' dx0/dy0 receive the new min corner and dx08/dy08 the new max corner, each then snapped;
        ' the StretchParam fields are overwritten only by the branches below.
        Dim dx0 As Single, dy0 As Single, dx08 As Single, dy08 As Single
        Dim dx As Single, dy As Single
        Dim lx2 As Single, ly2 As Single
        Dim bNeedSnap As Boolean

        ' With snapping off the function returns False and leaves StretchParam unchanged.
        If Not (prgGlobals.oProp(myIndex).SnapOn) Then Exit Function

        LibMath.Equal4Single(dx0, dy0, dx08, dy08, StretchParam.xNewMin, StretchParam.yNewMin, StretchParam.xNewMax, StretchParam.yNewMax)
        ' Both corners are snapped up front, so each branch below only chooses which snapped edge
        ' to use.
        SnapStrogXY(dx0, dy0, myIndex)
        SnapStrogXY(dx08, dy08, myIndex)

        ' Equal old and new width and height, by Fnzero, mean the box was moved rather than
        ' resized. In that case only the leading edge is snapped and the other edge keeps the old
        ' size, so a move never changes the box's dimensions.
        If LibMath.Fnzero(StretchParam.xNewMax - StretchParam.xNewMin _
                        - StretchParam.xOldMax + StretchParam.xOldMin) = 1 _
        And LibMath.Fnzero(StretchParam.yNewMax - StretchParam.yNewMin _
                         - StretchParam.yOldMax + StretchParam.yOldMin) = 1 Then

            dx = StretchParam.xNewMin - StretchParam.xOldMin
            dy = StretchParam.yNewMin - StretchParam.yOldMin
            lx2 = StretchParam.xOldMax - StretchParam.xOldMin
            ly2 = StretchParam.yOldMax - StretchParam.yOldMin

            ' Example: old x 10..30 and new x 7..27 give dx = -3; if SnapStrogXY moves 7 to 5, the
            ' result is 5..25 and the width is still 20. A move right snaps the max edge instead,
            ' and dx = 0 leaves x untouched.
            If dx < 0 Then
                StretchParam.xNewMin = dx0
                StretchParam.xNewMax = dx0 + System.Math.Abs(lx2)
                bNeedSnap = True
            ElseIf dx > 0 Then
                StretchParam.xNewMax = dx08
                StretchParam.xNewMin = dx08 - System.Math.Abs(lx2)
                bNeedSnap = True
            End If
            If dy < 0 Then
                StretchParam.yNewMin = dy0
                StretchParam.yNewMax = dy0 + System.Math.Abs(ly2)
                bNeedSnap = True
            ElseIf dy > 0 Then
                StretchParam.yNewMax = dy08
                StretchParam.yNewMin = dy08 - System.Math.Abs(ly2)
                bNeedSnap = True
            End If
        Else

            ' On a resize, each edge that changed is replaced by its own snapped value, so an edge
            ' that was not dragged stays exactly where it was.
            If StretchParam.xOldMin <> StretchParam.xNewMin Then StretchParam.xNewMin = dx0 : bNeedSnap = True
            If StretchParam.yOldMin <> StretchParam.yNewMin Then StretchParam.yNewMin = dy0 : bNeedSnap = True
            If StretchParam.xOldMax <> StretchParam.xNewMax Then StretchParam.xNewMax = dx08 : bNeedSnap = True
            If StretchParam.yOldMax <> StretchParam.yNewMax Then StretchParam.yNewMax = dy08 : bNeedSnap = True

        End If
        ' The four new bounds go through SwapSingle only after a snap, and the result tells the
        ' caller whether StretchParam was altered.
        If bNeedSnap = True Then LibMath.SwapSingle(StretchParam.xNewMin, StretchParam.yNewMin, StretchParam.xNewMax, StretchParam.yNewMax)

        SnapStrogRegion = bNeedSnap
    End Function

    '+
    Function FindVertexMinMaxArr(ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef mnx As Single, _
    ByRef mny As Single, _
    ByRef mxx As Single, _
    ByRef mxy As Single _
    ) As Boolean
        Dim nV, I As Integer

        ' An empty array skips the block, returns False and leaves all four outputs untouched, so
        ' callers must test the result before using the bounds.
        nV = LibGen.UboundSngX(xV)
        If nV Then
            ' Seeding with vertex 1 rather than a large constant keeps the bounds valid for any
            ' coordinate range.
            mxx = xV(1)
            mnx = xV(1)
            mxy = yV(1)
            mny = yV(1)
            For I = 1 To nV
                ' FindMaxMinXY takes max before min for each axis, unlike this function's own
                ' min-first parameter order.
                FindMaxMinXY(xV(I), yV(I), mxx, mnx, mxy, mny)
            Next I
            SwapSingle(mnx, mny, mxx, mxy)
            FindVertexMinMaxArr = True
        End If
    End Function

    '+ oTst
    Function PolygonsAreOutOfBorders(ByRef xMain() As Single, ByRef yMain() As Single, _
    ByRef xV() As Single, ByRef yV() As Single) As Boolean

        Dim xMin As Single, yMin As Single, xMax As Single, yMax As Single
        Dim xMin1 As Single, yMin1 As Single, xMax1 As Single, yMax1 As Single

        ' Returns False when either array is empty, because FindVertexMinMaxArr then fails and
        ' AndAlso skips the test.
        If FindVertexMinMaxArr(xMain, yMain, xMin, yMin, xMax, yMax) _
        AndAlso FindVertexMinMaxArr(xV, yV, xMin1, yMin1, xMax1, yMax1) Then

            ' The boxes are apart when one lies wholly past the other on some axis by more than
            ' the Fnzero tolerance, so touching or overlapping boxes are not out. Example: main x
            ' 0..10 and other x 12..20 give xMin1 12 > xMax 10 with a non-zero gap, so True. And
            ' binds tighter than Or, so each pair of tests forms one clause.
            If xMin > xMax1 And Fnzero(xMin - xMax1) = 0 _
            Or yMin > yMax1 And Fnzero(yMin - yMax1) = 0 _
            Or xMin1 > xMax And Fnzero(xMin1 - xMax) = 0 _
            Or yMin1 > yMax And Fnzero(yMin1 - yMax) = 0 Then

                PolygonsAreOutOfBorders = True

            End If
        End If

    End Function

    '+ oTst
    Function PolygonsAreSame(ByRef xMain() As Single, ByRef yMain() As Single, _
    ByRef xV() As Single, ByRef yV() As Single) As Boolean
        Dim I, nV, ni1 As Integer

        nV = LibGen.UboundSngX(xMain)
        ni1 = LibGen.UboundSngX(xV)
        ' Polygons match only with equal vertex counts and the same vertices in the same order,
        ' compared pointwise by FnSamePoint. The same ring started at another vertex, or traced
        ' the other way, returns False. Two empty arrays both count 0, skip the loop and return
        ' True.
        If nV = ni1 Then

            For I = 1 To nV
                If LibMath.FnSamePoint(xMain(I), yMain(I), xV(I), yV(I)) = 0 Then
                    Exit Function
                End If
            Next I

            PolygonsAreSame = True

        End If

    End Function


    '=========================================================
    'XD3 ======================= Math PROC
    '=========================================================

    '+
    Function CheckOutMinMax(ByRef X As Single, _
    ByRef Y As Single, _
    ByRef xMin As Single, _
    ByRef yMin As Single, _
    ByRef xMax As Single, _
    ByRef yMax As Single _
    ) As Boolean

        ' A point is outside only when it is past an edge by more than the Fnzero tolerance, so
        ' vertices lying on the box edge still get the region test in ApiComparePolygons.
        If (X < xMin) And Fnzero(X - xMin) = 0 _
        Or (X > xMax) And Fnzero(X - xMax) = 0 _
        Or (Y < yMin) And Fnzero(Y - yMin) = 0 _
        Or (Y > yMax) And Fnzero(Y - yMax) = 0 Then

            CheckOutMinMax = True

        End If
    End Function

    '+
    Function CheckPointInRegionEx( _
    ByRef hRgn1 As Integer, _
    ByRef xPos As Integer, ByRef yPos As Integer _
    ) As Boolean
        Dim nf As Integer
        Dim iy, ix As Integer

        ' Tests the pixel itself and then its eight neighbours row by row (above, same row,
        ' below), returning True on the first hit. A vertex that rounds onto or just beside a
        ' polygon region's boundary, which PtInRegion may leave out, therefore still counts as
        ' inside. A miss costs nine PtInRegion calls.
        nf = LibApi.PtInRegion(hRgn1, xPos, yPos)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If


        iy = yPos - 1
        ix = xPos - 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If
        ix = xPos
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If
        ix = xPos + 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If

        iy = yPos
        ix = xPos - 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If
        ix = xPos + 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If


        iy = yPos + 1
        ix = xPos - 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If
        ix = xPos
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If
        ix = xPos + 1
        nf = LibApi.PtInRegion(hRgn1, ix, iy)
        If nf Then
            CheckPointInRegionEx = True
            Exit Function
        End If


    End Function

    '+
    Function ApiComparePolygons(ByRef xMain() As Single, _
    ByRef yMain() As Single, _
    ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef iAns As CyrazoPolygonsComp, _
    ByRef myIndex As Integer _
    ) As Boolean


        Dim nV, I, nf As Integer
        Dim ix, iy As Integer
        Dim x1, y1, x2, y2 As Single


        ' Identical vertex lists are reported as In_p before any other test, whichever comparison
        ' mode is set.
        If PolygonsAreSame(xMain, yMain, xV, yV) Then
            iAns = CyrazoPolygonsComp.In_p
            ApiComparePolygons = True
            Exit Function
        End If


        ' With CyrazoSynt below 1, comparison is done by the oMath object instead of GDI
        ' regions.
        If prgGlobals.oDim(myIndex).CyrazoSynt < 1 Then
            ' oMath fills iAns itself, and its Boolean is passed back unchanged.
            ApiComparePolygons = prgGlobals.oMath(myIndex).ComparePolygons(xMain, yMain, xV, yV, iAns)
            Exit Function
        End If


        Dim hRgn1, hRgn2, hRgn3, hRgnTmp, nResult As Integer
        Dim xMin As Single, yMin As Single, xMax As Single, yMax As Single
        Dim nVext, nVC As Integer

        nV = LibGen.UboundSngX(xMain)
        ' An empty main or other polygon returns False with iAns untouched.
        If nV = 0 Then Exit Function
        nVC = LibGen.UboundSngX(xV)
        If nVC = 0 Then Exit Function

        ' Separated bounding boxes settle Out_p without building any GDI region.
        If PolygonsAreOutOfBorders(xMain, yMain, xV, yV) Then
            iAns = CyrazoPolygonsComp.Out_p
            ApiComparePolygons = True
            Exit Function
        End If

        ' Regions use the integer coordinates that SxdLngPoint yields for oModSxd(myIndex), and
        ' the vertex probes below go through the same conversion so both match.
        hRgn1 = CreateRegionFromSingle(xMain, yMain, myIndex)

        If hRgn1 Then
            ' nVext counts vertices of xV found in the main region. If the region could not be
            ' made, nVext stays 0 and the no-points branch runs.
            nVext = 0
            FindVertexMinMaxArr(xMain, yMain, xMin, yMin, xMax, yMax)

            For I = 1 To nVC
                ' Vertices clearly outside the main bounding box are skipped without a PtInRegion
                ' call.
                If CheckOutMinMax(xV(I), yV(I), xMin, yMin, xMax, yMax) Then
                    Continue For
                End If

                prgGlobals.oModSxd(myIndex).SxdLngPoint(xV(I), yV(I), ix, iy)

                If CheckPointInRegionEx(hRgn1, ix, iy) Then
                    nVext = nVext + 1
                End If
            Next I

            ' The main region is freed here; hRgn1 then holds other regions below.
            LibApi.DeleteObject(hRgn1)

        End If

        If nVext = nVC Then 'all points of xV() in region
            iAns = CyrazoPolygonsComp.In_p
        ElseIf nVext Then
            ' With some but not all vertices inside, an exact edge match between the two bounding
            ' boxes is reported first as ExtContact_p. Example: main x 0..10 and other x 10..20
            ' give xMax = x1 = 10.
            If FindVertexMinMaxArr(xV, yV, x1, y1, x2, y2) _
            AndAlso (xMax = x1 Or yMax = y1 Or xMin = x2 Or yMin = y2) Then
                iAns = CyrazoPolygonsComp.ExtContact_p
                ApiComparePolygons = True
                Exit Function
            End If
            ' Otherwise the main vertices are probed in the other polygon's region. The first one
            ' outside gives Cross_p; if every main vertex is inside, iAns stays Out_p.
            hRgn1 = CreateRegionFromSingle(xV, yV, myIndex)
            iAns = CyrazoPolygonsComp.Out_p
            For I = 1 To nV
                prgGlobals.oModSxd(myIndex).SxdLngPoint(xMain(I), yMain(I), ix, iy)
                If Not CheckPointInRegionEx(hRgn1, ix, iy) Then
                    iAns = CyrazoPolygonsComp.Cross_p
                    Exit For
                End If
            Next I
            LibApi.DeleteObject(hRgn1)
        Else ' here no points of xV() in xMain()

            ' No vertex of xV lies in the main region. Out_p stands unless a bounding-box edge
            ' match or the region intersection below changes it.
            iAns = CyrazoPolygonsComp.Out_p
            If FindVertexMinMaxArr(xV, yV, x1, y1, x2, y2) _
            AndAlso (xMax = x1 Or yMax = y1 Or xMin = x2 Or yMin = y2) Then
                iAns = CyrazoPolygonsComp.ExtContact_p
                ApiComparePolygons = True
                Exit Function
            End If

            hRgn1 = CreateRegionFromSingle(xV, yV, myIndex)
            hRgn2 = CreateRegionFromSingle(xMain, yMain, myIndex)
            ' CombineRgn writes into an existing region, so an empty rectangle region is made as
            ' its destination.
            hRgnTmp = LibApi.CreateRectRgn(0, 0, 0, 0)
            nResult = RGN_AND


            If hRgn1 <> 0 And hRgn2 <> 0 Then 'get cross region
                ' nf holds CombineRgn's region type, which is zero only on failure, so an empty
                ' intersection does not clear it; the count of main vertices inside xV's region
                ' decides instead.
                nf = LibApi.CombineRgn(hRgnTmp, hRgn1, hRgn2, nResult)
                If nf Then
                    hRgn3 = CreateRegionFromSingle(xV, yV, myIndex)
                    nVext = 0
                    For I = 1 To nV
                        prgGlobals.oModSxd(myIndex).SxdLngPoint(xMain(I), yMain(I), ix, iy)
                        If CheckPointInRegionEx(hRgn3, ix, iy) Then
                            nVext = nVext + 1
                        End If
                    Next I
                    LibApi.DeleteObject(hRgn3)
                    ' When every main vertex lies in xV's region, nf is cleared and the pair stays
                    ' Out_p; otherwise a successful combine gives Cross_p.
                    If nVext = nV Then nf = 0 ' cross region created on base hRgn3 !!!
                End If
            Else
                nf = 0
            End If

            ' All three handles are released on every path through this branch, including when a
            ' region failed to build.
            LibApi.DeleteObject(hRgn1)
            LibApi.DeleteObject(hRgn2)
            LibApi.DeleteObject(hRgnTmp)

            If nf Then iAns = CyrazoPolygonsComp.Cross_p

        End If

        ApiComparePolygons = True

    End Function

    '+ oModGen (-)
    Function CreateRegionFromSingle(ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef myIndex As Integer _
    ) As Integer

        Dim I, nV, ix, iy As Integer
        Dim pnt() As POINTAPI

        nV = LibGen.UboundSngX(xV)
        ' Fewer than two vertices returns 0, which callers treat as no region.
        If nV <= 1 Then Exit Function


        ' The POINTAPI array is 0-based while the vertex arrays start at 1, hence the I - 1 index.
        ReDim pnt(nV - 1)
        For I = 1 To nV
            prgGlobals.oModSxd(myIndex).SxdLngPoint(xV(I), yV(I), ix, iy)
            pnt(I - 1).X = ix
            pnt(I - 1).Y = iy
        Next I

        ' Fill mode 2 is WINDING in GDI, so the overlapping parts of self-crossing rings count as
        ' filled. The caller owns the returned handle and must pass it to DeleteObject.
        CreateRegionFromSingle = LibApi.CreatePolygonRgn(pnt(0), nV, 2)

    End Function

    '+ oModGen
    Sub GetCyrazoBorder(ByRef tx1 As Integer, _
    ByRef ty1 As Integer, _
    ByRef tx2 As Integer, _
    ByRef ty2 As Integer, _
    ByRef xminv As Integer, _
    ByRef yminv As Integer, _
    ByRef xmaxv As Integer, _
    ByRef ymaxv As Integer, _
    ByRef myIndex As Integer _
    )
        Dim dShX, dShY As Integer

        dShX = 8 : dShY = 8           'window border
        xminv = 0 : yminv = 0
        xmaxv = prgGlobals.oCyrazo(myIndex).ScaleWidth : ymaxv = prgGlobals.oCyrazo(myIndex).ScaleHeight
        tx1 = 0 : ty1 = 0
        ' The view spans 0 to ScaleWidth and ScaleHeight of oCyrazo(myIndex), and tx2, ty2 are an
        ' eighth of that. Example: ScaleWidth 800 gives tx2 = 100. The quotient is stored in an
        ' Integer and rounds to even, so 804 / 8 = 100.5 also gives 100.
        tx2 = xmaxv / dShX : ty2 = ymaxv / dShY ' Window Offsets
    End Sub

    '+
    Sub RefreshZoomVB( _
    ByRef scnrt As Short, _
    ByRef inwinsel As Short, ByRef refrez As Short, _
    ByRef clippos As Short, _
    ByRef epos As Short, _
    ByRef ap1 As Short, _
    ByRef ap1end As Short, _
    ByRef ssegkm As Short, ByRef soff0 As Short, _
    ByRef zompos As Short, _
    ByRef StartPos As Short, _
    ByRef LayerOff() As Short, ByRef LayerLock() As Short, ByRef LayerNonPrintable() As Short, _
    ByRef x1m As Single, _
    ByRef y1m As Single, _
    ByRef x2m As Single, _
    ByRef y2m As Single, _
    ByRef fSelectOn As Boolean, _
    ByRef xMinPage() As Single, _
    ByRef yMinPage() As Single, _
    ByRef xMaxPage() As Single, _
    ByRef yMaxPage() As Single, _
    ByRef PageObjectsCount() As Integer, _
    ByRef PageHasBorder() As Boolean, _
    ByRef CurrentPage As Single, _
    ByRef MaxBytes As Single, _
    ByRef myIndex As Integer _
    )

        ' Walks the item block at ssegkm/soff0 record by record and marks, through EnimZoom, each
        ' record whose geometry meets the window x1m..y2m. It leaves the marked count in scnrt and
        ' the marked byte span in ap1..ap1end. While the current page has no border, it also grows
        ' that page's extents and object count from every item read, so later calls can take the
        ' page shortcut at the top.
        Dim ic2 As Short
        Dim icm As Short
        Dim ntyp As Short
        Dim curClip As Short
        Dim curZoom As Short
        Dim cont As Boolean
        Dim nmax As Short
        Dim nloc As Short
        Dim nl As Short
        Dim ncop As Short
        Dim icnvert As Short
        Dim nlcops As Short
        Dim nj2 As Short
        Dim xyz(6) As Single
        Dim inda As Short
        Dim indb As Short
        Dim swhere As Boolean
        Dim jt As Short
        Dim itypdo As CyrazoItemType
        Dim nvp As Short
        Dim nll As Short
        Dim nin As Short
        Dim offs As Short
        Dim nprop As Short
        Dim icur As Short
        Dim vflag As Short
        Dim xseg As Short
        Dim xoff As Short
        Dim xc1 As Short
        Dim jnlay As Short
        Dim ilayoff As Short
        Dim ilaypnt As Short
        Dim lstblock As Short
        Dim LineOut As Boolean
        Dim pageNameTextBoxMaxSet As Boolean

        On Error GoTo errRefreshZoom

        ' inwinsel = 1 turns on swhere mode, which is passed to LineInBox and drives the
        ' whole-polyline test below.
        If inwinsel = 1 Then swhere = True Else swhere = False

        LineOut = Not PageHasBorder(CurrentPage)


        'Do not set borders if zoom to page
        If Not LineOut Then
            ' The page shortcut is skipped, and the full scan runs, when any page extent has
            ' magnitude 10000000.
            If Not (System.Math.Abs(xMinPage(CurrentPage)) = 10000000.0F Or System.Math.Abs(yMinPage(CurrentPage)) = 10000000.0F Or _
                    System.Math.Abs(xMaxPage(CurrentPage)) = 10000000.0F Or System.Math.Abs(yMaxPage(CurrentPage)) = 10000000.0F) Then
                ' The page box's diagonal is tested against the window. On a miss, nothing on the
                ' page is drawn: draw positions are reset with flag 0, the span is cleared and the
                ' sub returns. A selection window lying wholly inside the page box falls through
                ' to the full scan instead.
                If prgGlobals.oMath(myIndex).LineInBox(x1m, y1m, x2m, y2m, xMinPage(CurrentPage), yMinPage(CurrentPage), xMaxPage(CurrentPage), yMaxPage(CurrentPage), False) = False Then
                    If fSelectOn And (xMinPage(CurrentPage) <= x1m And xMaxPage(CurrentPage) >= x2m And yMinPage(CurrentPage) <= y1m And yMaxPage(CurrentPage) >= y2m) Then
                    Else
                        LibMemory.ResetDrawPos(ssegkm, soff0, 2, 0)
                        ap1 = 0
                        ap1end = 0
                        Exit Sub
                    End If
                Else
                    ' A page box wholly inside the window needs no per-item test. Everything is
                    ' flagged through ResetDrawPos with 1 (also at clippos under refrez 3), the
                    ' page's object count is added to scnrt, and the span covers byte 1 to
                    ' MaxBytes.
                    If xMinPage(CurrentPage) >= x1m And xMinPage(CurrentPage) <= x2m And xMaxPage(CurrentPage) >= x1m And xMaxPage(CurrentPage) <= x2m _
                        And yMinPage(CurrentPage) >= y1m And yMinPage(CurrentPage) <= y2m And yMaxPage(CurrentPage) >= y1m And yMaxPage(CurrentPage) <= y2m Then
                        LibMemory.ResetDrawPos(ssegkm, soff0, 2, 1)
                        If refrez = 3 Then
                            LibMemory.ResetDrawPos(ssegkm, soff0, clippos, 1)
                        End If
                        scnrt = scnrt + PageObjectsCount(CurrentPage)
                        ap1 = 1
                        ap1end = Fni(MaxBytes)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ap1end = 0

        'get data from Rec Head ===========================

        ncop = 24
        nloc = StartPos + 2  'ipntrangtxy
        nl = 5 ' ibegtxy
        nlcops = 6 ' npointhead
        nll = 9  ' icolornamehead

        xc1 = 1  ' inumrec
        ' scnrt restarts at 0 here, so the first EnimZoom call sets ap1.
        scnrt = 0
        ' nmax is seeded non-zero to enter the loop. Each record begins with a word holding its
        ' length, and a length of 0 ends the block.
        nmax = 1
        ''Locate First Record in Block
        Do While nmax <> 0
            LibMemory.WordGetMidArr(ssegkm, soff0, xc1, nmax)

            If nmax <> 0 Then
                'get layer id of item from block
                'block->layer->type

                LibApi.AddInteger(icm, xc1, 2)

                ' Field positions are offsets from icm, two bytes past the record's length word;
                ' vertex data starts at xc1 + StartPos + 2.
                LibApi.AddInteger(jnlay, icm, clippos)  'jnopg
                LibApi.AddInteger(jt, icm, epos)   ' jt  inumzoompict
                LibApi.AddInteger(ilayoff, icm, zompos)  'ikoor
                LibApi.AddInteger(nin, icm, nl)          'nin - ibegtxy
                LibApi.AddInteger(nvp, icm, nlcops)
                LibApi.AddInteger(nj2, icm, nll)
                'get end position of item's vertices  ---------------------------------------------
                LibApi.AddInteger(ic2, xc1, nloc)    'nloc ipntrangtxy

                'checking layer Off
                LibMemory.ByteGetMidArr(ssegkm, soff0, jt, curClip)   ' layerid
                ' The byte at nvp indexes LayerOff and LayerLock, and lstblock is the line style
                ' checked for complex-line selection.
                LibMemory.ByteGetMidArr(ssegkm, soff0, nvp, curZoom)  '
                LibMemory.ByteGetMidArr(ssegkm, soff0, nj2, lstblock) '

                ' An item is skipped when the byte at jt is 0, when its layer is off, or when its
                ' layer is locked during selection; locked layers still count when fSelectOn is
                ' False.
                If curClip <> 0 And LayerOff(curZoom) = 0 And (LayerLock(curZoom) = 0 Or fSelectOn = False) Then
                    'begin type item checking ==============================================
                    LibMemory.ByteGetMidArr(ssegkm, soff0, nin, ntyp)
                    itypdo = ntyp
                    'text, line, curve, ellipse, point, polyline

                    If itypdo = CyrazoItemType.Polyline_i Then '!!!----------------ptline--
                        ' For polylines, icnvert becomes the number of 24-byte segments between
                        ' ic2 and offs. Example: ic2 = 40 and offs = 112 give (112 - 40) / 24 = 3.
                        ilaypnt = 0
                        If prgGlobals.oDim(myIndex).Properties_On = True Then
                            ' With properties on, the record tail holds property blocks, each
                            ' marked by a word giving its size. Stepping back size + 2 bytes per
                            ' block until a zero word leaves offs at the end of the vertex data.
                            LibApi.AddInteger(offs, xc1, LibMath.Fni(LibMath.Fnr(nmax) - 3))
                            nprop = 1
                            Do While nprop > 0
                                LibMemory.WordGetMidArr(ssegkm, soff0, offs, nprop)
                                If nprop > 0 Then
                                    offs = LibMath.Fni(LibMath.Fnr(offs) - LibMath.Fnr(nprop) - 2)
                                End If
                            Loop
                        Else
                            LibApi.AddInteger(offs, xc1, LibMath.Fni(LibMath.Fnr(nmax) - 1))
                        End If
                        'get number of xy pairs
                        icnvert = LibMath.Fni(LibMath.Fnr(offs) - LibMath.Fnr(ic2)) / ncop
                    End If

                    'get Point item coord from block
                    LibMemory.ptr86(xseg, xoff, VarPtr(xyz, 1))
                    ' Each pass copies one 24-byte segment, six Single values, into xyz(1..6),
                    ' with the x and y of the two ends at 1, 2 and 4, 5. Non-polyline items are
                    ' read once.
                    Do
                        LibApi.AddInteger(icur, ic2, -1)
                        LibMemory.AddToOffset(ssegkm, soff0, icur, inda, indb)
                        LibMemory.MoveBytes(ncop, inda, indb, xseg, xoff, 0)

                        ' A NaN start x ends the item without marking it.
                        If System.Single.IsNaN(xyz(1)) Then

                            Exit Do
                        End If
                        'if not in window - can be selected under item point with fSelectOn point # set
                        cont = prgGlobals.oMath(myIndex).LineInBox(x1m, y1m, x2m, y2m, xyz(1), xyz(2), xyz(4), xyz(5), swhere)

                        'min max on page===============================
                        If LineOut Then
                            ' The first item read seeds the page box from its start point and
                            ' zeroes the count, so earlier extents are discarded.
                            If Not pageNameTextBoxMaxSet Then
                                xMinPage(CurrentPage) = xyz(1) : yMinPage(CurrentPage) = xyz(2) : xMaxPage(CurrentPage) = xyz(1) : yMaxPage(CurrentPage) = xyz(2)
                                PageObjectsCount(CurrentPage) = 0 : pageNameTextBoxMaxSet = True
                            End If
                            FindMaxMinXY(xyz(1), xyz(2), xMaxPage(CurrentPage), xMinPage(CurrentPage), yMaxPage(CurrentPage), yMinPage(CurrentPage))
                            FindMaxMinXY(xyz(4), xyz(5), xMaxPage(CurrentPage), xMinPage(CurrentPage), yMaxPage(CurrentPage), yMinPage(CurrentPage))
                            PageObjectsCount(CurrentPage) = PageObjectsCount(CurrentPage) + 1
                        End If

                        If itypdo = CyrazoItemType.Polyline_i Then
                            ilaypnt = ilaypnt + 1
                            ' Under refrez 3 in swhere mode, a polyline is marked only if every
                            ' segment is in the box; the first miss leaves the loop unmarked.
                            If refrez = 3 And swhere Then
                                If Not cont Then Exit Do
                            ElseIf cont And Not swhere Then
                                EnimZoom(refrez, ssegkm, soff0, jnlay, ilayoff, scnrt, ap1, ap1end, xc1, nmax)
                                If Not LineOut Then Exit Do
                            End If
                            ' ic2 moves to the next segment, and Continue Do repeats until ilaypnt
                            ' reaches icnvert.
                            LibApi.IncInteger(ic2, ncop)
                            LibApi.AddInteger(icur, ic2, 2)
                            LibMemory.ByteGetMidArr(ssegkm, soff0, icur, vflag)
                            If ilaypnt < icnvert Then Continue Do
                            If swhere Then
                                EnimZoom(refrez, ssegkm, soff0, jnlay, ilayoff, scnrt, ap1, ap1end, xc1, nmax)
                            End If
                        ElseIf itypdo = CyrazoItemType.Line_i Or itypdo = CyrazoItemType.Point_i Then

                            ' A line that fails the plain box test can still be picked during
                            ' selection if its style is complex, via SxdSelectComplexLine.
                            If Not cont And itypdo = CyrazoItemType.Line_i And fSelectOn Then
                                If prgGlobals.oProp(myIndex).IsComplexLineStyle(lstblock) Then
                                    cont = prgGlobals.oModSxd(myIndex).SxdSelectComplexLine(xyz(1), xyz(2), xyz(4), xyz(5), lstblock, 0)
                                End If
                            End If

                            If cont Then
                                EnimZoom(refrez, ssegkm, soff0, jnlay, ilayoff, scnrt, ap1, ap1end, xc1, nmax) '++
                            End If
                        ElseIf (itypdo = CyrazoItemType.Text_i Or itypdo = CyrazoItemType.Ellipse_i Or itypdo = CyrazoItemType.Curve_i) And refrez <> 0 Then
                            ' Text, ellipse and curve items are marked unless both stored corners
                            ' lie past the same window edge, or the start x has magnitude
                            ' 10000000. With refrez 0 this branch is not taken, and they fall
                            ' through to the unconditional mark below.
                            If Not (xyz(1) < x1m And xyz(4) < x1m Or xyz(2) < y1m And xyz(5) < y1m Or xyz(1) > x2m _
                                And xyz(4) > x2m Or xyz(2) > y2m And xyz(5) > y2m) Or System.Math.Abs(xyz(1)) = 10000000.0F Then
                                EnimZoom(refrez, ssegkm, soff0, jnlay, ilayoff, scnrt, ap1, ap1end, xc1, nmax)
                            End If
                        ElseIf itypdo <> CyrazoItemType.Data_i Then
                            ' Every other type except Data_i is marked without a position test.
                            EnimZoom(refrez, ssegkm, soff0, jnlay, ilayoff, scnrt, ap1, ap1end, xc1, nmax)
                        End If

                        ' Ends the single-pass loop; only Continue Do above repeats it.
                        Exit Do
                    Loop

                End If

                ' xc1 advances by the record length to the next record.
                LibApi.IncInteger(xc1, nmax)
            End If
        Loop

        'set min max
        If LineOut Then
            ' A page that gained extents is flagged as bordered so later calls take the shortcut;
            ' if no item was read, its count is reset to 0.
            If pageNameTextBoxMaxSet Then
                PageHasBorder(CurrentPage) = True
            Else
                PageObjectsCount(CurrentPage) = 0
            End If
        End If

        Exit Sub
errRefreshZoom:
        Resume Next
    End Sub

    '+
    Sub EnimZoom(ByRef refrez As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef curClip As Short, _
    ByRef curZoom As Short, ByRef scnrt As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef cntp As Short, ByRef dX As Short)
        ' Flags are written as byte 1 at the given offsets: under refrez 3 at both curClip and
        ' curZoom, otherwise only at curZoom. RefreshZoomVB passes its jnlay and ilayoff offsets
        ' into these.
        If refrez = 3 Then
            LibMemory.BytePutMidArr(ssegkm, soff0, curClip, 1)  ' 1 => + item
            LibMemory.BytePutMidArr(ssegkm, soff0, curZoom, 1)  ' 1 => + item
        Else '<> 3 
            LibMemory.BytePutMidArr(ssegkm, soff0, curZoom, 1)  ' 1 => + item
        End If

        LibApi.IncInteger(scnrt, 1)

        ' ap1 keeps the start of the first marked record, and ap1end the end of the latest one.
        ' Example: records at 1 (length 40) and 41 (length 30), both marked, give ap1 = 1 and
        ' ap1end = 71.
        If scnrt = 1 Then ap1 = cntp


        LibApi.AddInteger(ap1end, cntp, dX)

    End Sub

    '+ oTst 
    Function WallWidth3points(ByRef x1 As Single, ByRef y1 As Single, _
    ByRef x2 As Single, ByRef y2 As Single, _
    ByRef x3 As Single, ByRef y3 As Single, _
    ByRef mIndex As Integer _
    ) As Single
        Dim xv1, yv1, dist As Single

        ' The result is the distance from point 3 to the point VertFromPointToLine gives for it
        ' against the line through points 1 and 2; oMath(mIndex) does both steps and fills xv1,
        ' yv1 and dist ByRef.
        prgGlobals.oMath(mIndex).VertFromPointToLine(x3, y3, x1, y1, x2, y2, xv1, yv1)
        prgGlobals.oMath(mIndex).Distance(xv1, yv1, x3, y3, dist)

        WallWidth3points = dist
    End Function

    '+
    Function GetCyrazoPolyLineVertices(ByRef xyz() As Single, _
    ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef zV() As Single _
    ) As Boolean
        Dim nV, I, ic As Integer

        ' xyz holds segments of six values from index 1, with x, y, z for each end. nV is the
        ' segment count, and the Integer assignment rounds a length that is not a multiple of 6.
        nV = LibGen.UboundSngX(xyz)
        nV = nV / 6

        If nV = 0 Then Exit Function
        ' One segment becomes a closed three-vertex ring (start, end, start); a zero-length
        ' segment returns False.
        If nV = 1 Then

            If LibMath.FnSamePoint(xyz(1), xyz(2), xyz(4), xyz(5)) = 1 Then Exit Function
            ReDim xV(3), yV(3), zV(3)
            xV(1) = xyz(1) : yV(1) = xyz(2) : zV(1) = xyz(3)
            xV(2) = xyz(4) : yV(2) = xyz(5) : zV(2) = xyz(6)
            xV(3) = xyz(1) : yV(3) = xyz(2) : zV(3) = xyz(3)

        Else

            ReDim xV(nV), yV(nV), zV(nV)
            For I = 1 To nV
                ic = (I - 1) * 6
                xV(I) = xyz(ic + 1) : yV(I) = xyz(ic + 2) : zV(I) = xyz(ic + 3)
                If I > 1 Then
                    ' Each segment must start where the previous one ended, whose end x, y sit at
                    ' ic - 2 and ic - 1. A gap returns False with xV partly filled.
                    If LibMath.FnSamePoint(xV(I), yV(I), xyz(ic - 2), xyz(ic - 1)) = 0 Then Exit Function
                End If
            Next I
            ' Only segment starts are stored, so the ring is closed by repeating vertex 1 when the
            ' last start differs from it. Example: A to B, B to C, C to A gives A, B, C, then A
            ' again.
            If LibMath.FnSamePoint(xV(1), yV(1), xV(nV), yV(nV)) = 0 Then
                I = nV + 1
                ReDim Preserve xV(I), yV(I), zV(I)
                xV(I) = xV(1) : yV(I) = yV(1) : zV(I) = zV(1)
            End If


        End If

        GetCyrazoPolyLineVertices = True
    End Function

    '+
    Function GetCyrazoPolyLineVerticesX(ByVal xyz() As Single, _
    ByRef xV() As Single, _
    ByRef yV() As Single, _
    ByRef zV() As Single _
    ) As Boolean
        Dim nV, i, j, ic As Integer

        ' The input layout is the same as GetCyrazoPolyLineVertices, but the result is an open
        ' path ending at the last segment's end rather than a closed ring.
        j = LibGen.UboundSngX(xyz)                'how many xyz
        nV = j / 6

        If nV = 0 Then Exit Function
        If nV = 1 Then

            ' One segment gives just its two end points; a zero-length segment returns False.
            If LibMath.FnSamePoint(xyz(1), xyz(2), xyz(4), xyz(5)) = 1 Then Exit Function
            ReDim xV(2), yV(2), zV(2)
            xV(1) = xyz(1) : yV(1) = xyz(2) : zV(1) = xyz(3)
            xV(2) = xyz(4) : yV(2) = xyz(5) : zV(2) = xyz(6)

        Else

            ReDim xV(nV + 1), yV(nV + 1), zV(nV + 1)
            For i = 1 To nV
                ic = (i - 1) * 6
                xV(i) = xyz(ic + 1) : yV(i) = xyz(ic + 2) : zV(i) = xyz(ic + 3)
                If i > 1 Then
                    If LibMath.FnSamePoint(xV(i), yV(i), xyz(ic - 2), xyz(ic - 1)) = 0 Then Exit Function
                End If
            Next i
            ' The final vertex comes from the last three values of xyz, the end of the last
            ' segment. Example: A to B, B to C gives A, B, C.
            xV(nV + 1) = xyz(j - 2) : yV(nV + 1) = xyz(j - 1) : zV(nV + 1) = xyz(j)

        End If

        GetCyrazoPolyLineVerticesX = True
    End Function

#End Region 'XD4

End Module

' Prepares shapes, ellipses, documents and polylines for copying, tests whether a shape can be
' seen in the zoom window, draws shape outlines, packs shape pattern data and snaps coordinates to
' the grid. Most copy routines start a record on a cAddString builder with a header of control
' bytes, the line kind and the identifier. When SetProperty is off they also call WriteInSxd. They
' shift x and y by the copy distance and then append packed bounds and data. The polyline variants
' store their coordinate planes under a generated block name through oMemCoordinate. The shape
' routines first drop one trailing vertex for iType 7 and two for iType 9. The snap routines read
' grid steps from oProp and turn snapping off when a step is zero.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module prgSxd4


    ''' <summary>
    ''' Returns True when the shape may show in the zoom rectangle (zoomx1m, zoomy1m)-(zoomx2m,
    ''' zoomy2m). It tries cheap accepts first, then a bounding-box reject, then edge clipping, then
    ''' lines from the centre, then a GDI region intersection. The last fallback asks whether the
    ''' window centre lies inside the shape. iShapeCnt is ByVal, so the count trimming below does
    ''' not reach the caller.
    ''' </summary>
    Public Function ShapeInZoom(ByRef ShapeT As Cyrazo.CyrazoFill_t, _
                    ByRef ShapeType As Cyrazo.CyrazoShapeType, _
                    ByRef zoomx1m As Single, ByRef zoomy1m As Single, _
                    ByRef zoomx2m As Single, ByRef zoomy2m As Single, _
                    ByVal iShapeCnt As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef myIndex As Integer) As Boolean

        'Just tests whether shape AS WHOLE is in display window.
        Dim xc As Single
        Dim yc As Single
        Dim xE As Single
        Dim yE As Single
        Dim iCnt As Short
        Dim xV1(5), yV1(5) As Single

        ' In erase mode every shape except iType 9 is accepted without any geometry test.
        If oModSxd(myIndex).GetEraseOn() Then
            If ShapeT.iType <> 9 Then
                'Basic test passed
                ShapeInZoom = True
                Exit Function
            End If
        End If

        ' An all-zero zoom rectangle means no zoom is set, so everything is visible.
        If (zoomx1m = 0 And zoomy1m = 0 And zoomx2m = 0 And zoomy2m = 0) Then
            ShapeInZoom = True : Exit Function
        End If
        If oDim(myIndex).BitmapHandle Then ShapeInZoom = True : Exit Function

        ' Types 7 and 9 carry one and two trailing entries that are not outline vertices, so they
        ' are excluded from the count.
        If ShapeT.iType = 7 Then
            iShapeCnt = iShapeCnt - 1
        ElseIf ShapeT.iType = 9 Then
            iShapeCnt = iShapeCnt - 2
        End If

        ' A point needs at least one vertex and any other shape needs at least two; below that the
        ' shape is accepted rather than tested.
        If (ShapeType = CyrazoShapeType.Point_s) Then
            If iShapeCnt <= 0 Then
                ShapeInZoom = True : Exit Function
            End If
        ElseIf iShapeCnt <= 1 Then
            ShapeInZoom = True : Exit Function
        End If

        If (iShapeCnt = 1) Then
            ' A single vertex is passed as both ends of a zero-length segment, so ClipLine decides
            ' whether that point is in the window.
            xc = xV(1) : yc = yV(1) : xE = xV(1) : yE = yV(1)
            ShapeInZoom = oMath(myIndex).ClipLine(zoomx1m, zoomy1m, zoomx2m, zoomy2m, xc, yc, xE, yE, False)
        ElseIf (iShapeCnt = 2) Then
            xc = xV(1) : yc = yV(1) : xE = xV(2) : yE = yV(2)
            ShapeInZoom = oMath(myIndex).ClipLine(zoomx1m, zoomy1m, zoomx2m, zoomy2m, xc, yc, xE, yE, False)
        Else
            ' The later comparisons treat xV1(1..4) as min x, min y, max x and max y. A shape
            ' whose box lies wholly past any window edge, by more than Fnzero ignores, is
            ' rejected. Example: window 0..10 with shape min x 12 gives 12 > 10, so the function
            ' returns False.
            Call FindVertexMinMaxArr(xV, yV, xV1(1), xV1(2), xV1(3), xV1(4))
            If ((xV1(1) > zoomx2m And LibMath.Fnzero(xV1(1) - zoomx2m) = False) Or _
                (xV1(2) > zoomy2m And LibMath.Fnzero(xV1(2) - zoomy2m) = False) Or _
                (zoomx1m > xV1(3) And LibMath.Fnzero(zoomx1m - xV1(3)) = False) Or _
                (zoomy1m > xV1(4) And LibMath.Fnzero(zoomy1m - xV1(4)) = False)) Then
                Exit Function
            End If

            ' Each edge is clipped against the window, and the last vertex wraps to the first to
            ' close the outline; any visible edge is enough.
            For iCnt = 1 To iShapeCnt

                xc = xV(iCnt) : yc = yV(iCnt)
                If (iCnt = iShapeCnt) Then
                    xE = xV(1) : yE = yV(1)
                Else
                    xE = xV(iCnt + 1) : yE = yV(iCnt + 1)
                End If

                If oMath(myIndex).ClipLine(zoomx1m, zoomy1m, zoomx2m, zoomy2m, xc, yc, xE, yE, False) Then
                    ShapeInZoom = True : Exit Function
                End If
            Next iCnt
            'Didn't get out because shape is done wit lines.
            Dim xV2() As Single
            Dim yV2() As Single
            ReDim xV2(iShapeCnt)
            ReDim yV2(iShapeCnt)
            ' Working copies are used so that closing the outline below does not change the
            ' caller's arrays.
            xV2 = CType(CopyArray(xV), Single())
            yV2 = CType(CopyArray(yV), Single())
            ' If the outline is open, the first vertex is appended so the copy forms a closed ring
            ' for the centre and region tests.
            If Not oMath(myIndex).IsSamePoint(xV(1), yV(1), xV(iShapeCnt), yV(iShapeCnt)) Then
                ReDim Preserve xV2(iShapeCnt + 1)
                ReDim Preserve yV2(iShapeCnt + 1)
                xV2(iShapeCnt + 1) = xV(1)
                yV2(iShapeCnt + 1) = yV(1)
            End If
            ' xV1/yV1 are reused as the window rectangle, a closed five-point ring that starts and
            ' ends at the lower-left corner.
            xV1(1) = zoomx1m : yV1(1) = zoomy1m
            xV1(2) = zoomx1m : yV1(2) = zoomy2m
            xV1(3) = zoomx2m : yV1(3) = zoomy2m
            xV1(4) = zoomx2m : yV1(4) = zoomy1m
            xV1(5) = zoomx1m : yV1(5) = zoomy1m
            ' If the shape's centre is inside the window, or a line from that centre to any vertex
            ' crosses the window, part of the shape is visible.
            If oMath(myIndex).VerticesCenter(xV2, yV2, xc, yc) Then
                'Now this, density line may be too short. 
                'How do we test for line not in shape?
                If oMath(myIndex).PointInVertices(xc, yc, xV1, yV1) Then
                    ShapeInZoom = True : Exit Function
                End If
                For iCnt = 1 To iShapeCnt
                    If oMath(myIndex).ClipLine(zoomx1m, zoomy1m, zoomx2m, zoomy2m, xc, yc, xV2(iCnt), yV2(iCnt), False) Then
                        ShapeInZoom = True : Exit Function
                    End If
                Next iCnt
            End If
            'OK. Is shape in one of the 2 zoom windows, or both overlapping?
            Dim hRge As Integer

            ' Both rings become GDI regions and are intersected with mode 1 (RGN_AND). CombineRgn
            ' returns 2 or 3 for a non-empty result, 1 for an empty one and 0 on error, so only a
            ' result above 1 counts as overlap.
            hRge = CreateRegionFromSingle(xV2, yV2, myIndex)
            Dim hRge2 As Integer = CreateRegionFromSingle(xV1, yV1, myIndex)
            Dim iDest As Integer = LibApi.CreateRectRgn(0, 0, 0, 0)
            Dim iMode As Integer = 1
            Dim iRes As Integer

            If hRge <> 0 And hRge2 <> 0 Then
                'do return now to see the result.
                iRes = LibApi.CombineRgn(iDest, hRge, hRge2, iMode)
            Else
                iRes = 0
            End If
            ' All three regions are deleted on every path; the result value alone is kept.
            LibApi.DeleteObject(hRge)
            LibApi.DeleteObject(hRge2)
            LibApi.DeleteObject(iDest)
            If iRes > 1 Then
                ShapeInZoom = True
            Else
                ' With no overlap found, the centre of the window diagonal is tested against the
                ' shape. This catches a window that lies entirely inside a large shape whose edges
                ' are all off-screen.
                Call oMath(myIndex).LineCenter(zoomx1m, zoomy1m, zoomx2m, zoomy2m, xc, yc)
                ' is point IN shape?
                If oMath(myIndex).PointInVertices(xc, yc, xV2, yV2) Then
                    ShapeInZoom = True
                End If
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Writes an ellipse record for copying. The header's third byte is fixed at 0 here, instead of
    ''' following SetProperty. Three groups of six singles follow: xyz1(1..6), then the centre with
    ''' the radii, then the two end points. The transform string from sBinaryTrans comes last. No
    ''' copy offset is applied in this routine.
    ''' </summary>
    Public Sub PushEllipseForCopy(ByRef sObjStr As cAddString, _
                                  ByRef ObjIdent As String, _
                                  ByRef kindline As Short, _
                                  ByRef telch As Short, _
                                  ByRef dim3 As Short, _
                                  ByRef HasTrans As Short, _
                                  ByRef xyz1() As Single, _
                                  ByRef xyzC() As Single, _
                                  ByRef xyzR() As Single, _
                                  ByRef xyzE1() As Single, _
                                  ByRef xyzE2() As Single, _
                                  ByRef t2(,) As Single, ByRef myIndex As Integer)

        sObjStr.BeginAdd()
        sObjStr.Add6Strings(LibMath.Chr(1), LibMath.Chr(1), LibMath.Chr(0), LibMath.Chr(1), LibMath.Chr(kindline), ObjIdent)
        sObjStr.AddString(LibMath.FnMks6(xyz1(1), xyz1(2), xyz1(3), xyz1(4), xyz1(5), xyz1(6)))
        sObjStr.AddString(LibMath.FnMks6(xyzC(1), xyzC(2), xyzC(3), xyzR(1), xyzR(2), xyzR(3)))
        sObjStr.AddString(LibMath.FnMks6(xyzE1(1), xyzE1(2), xyzE1(3), xyzE2(1), xyzE2(2), xyzE2(3)))
        sObjStr.AddString(oModCyrazo(myIndex).sBinaryTrans(dim3, HasTrans, telch, t2, Space(8)))
    End Sub

    ''' <summary>
    ''' Builds a document record from the existing object record and writes it to the builder. The
    ''' header, bounds and insertion point are patched in place. Always returns True.
    ''' </summary>
    Public Function PushDocumentForCopy(ByRef sObjStr As cAddString, _
                                        ByRef vCount As Short, _
                                        ByRef ap As Short, _
                                        ByRef ObjIdent As String, _
                                        ByRef kindline As Short, _
                                        ByRef selcpos As Short, _
                                        ByRef sxdarr() As Short, _
                                        ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                                        ByRef pMinx As Single, ByRef pMiny As Single, ByRef pMinz As Single, _
                                        ByRef pMaxx As Single, ByRef pMaxy As Single, ByRef pMaxz As Single, _
                                        ByRef x1dist As Single, ByRef y1dist As Single, _
                                        ByRef drawtrans As Short, _
                                        ByRef mIndex As Integer) As Boolean

        Dim g, FILL As String
        Dim sHead As String
        Dim link3, link4 As Short
        Dim z As Short

        z = 0
        oModSxd1(mIndex).ObjectRecord(sxdarr, vCount, ap, g)
        ' Drops the first three characters and the last one. Example: a 100-character record keeps
        ' characters 4 to 99, which is 96 characters.
        g = Mid(g, 4, Len(g) - 4)

        If oDim(mIndex).SetProperty Then
            FILL = LibMath.Chr(0) 'False
        Else
            FILL = LibMath.Chr(1) 'True
        End If

        sHead = LibMath.Chr(1) & LibMath.Chr(1) & FILL & LibMath.Chr(1) & LibMath.Chr(kindline) & ObjIdent
        ' The Mid statement overwrites in place without changing the length, so the new header
        ' replaces the record's leading bytes.
        Mid(g, 1, Len(sHead)) = sHead

        If Not oDim(mIndex).SetProperty Then
            ' Only when SetProperty is off are the segment links of sxdarr found and passed to
            ' WriteInSxd, together with the transform flag and the selection position.
            LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr(0)), link3, link4)
            WriteInSxd(drawtrans, link3, link4, selcpos, z)
        End If

        ' Characters 22 to 45 hold six packed singles (min xyz, max xyz). Only x and y are shifted
        ' by the copy distance; z is kept.
        Mid(g, 22, 24) = LibMath.FnMks6(pMinx + x1dist, pMiny + y1dist, pMinz, pMaxx + x1dist, pMaxy + y1dist, pMaxz)
        ' Characters 46 to 53 hold the insertion point as two packed singles, shifted the same
        ' way.
        Mid(g, 46, 8) = LibMath.Mks(x1 + x1dist) & LibMath.Mks(y1 + y1dist)
        sObjStr.BeginAdd()
        sObjStr.AddString(g)
        PushDocumentForCopy = True

    End Function

    ''' <summary>
    ''' Writes an extended polyline record. The header, the shifted bounds and a length-prefixed
    ''' block name go to the builder. The x, y and z vertex planes are stored separately under that
    ''' name, and the function returns the result of PushNewData.
    ''' </summary>
    Public Function PushXPolylineForCopy(ByRef sObjStr As cAddString, ByRef ObjIdent As String, ByRef kindline As Short, _
                                     ByRef selcpos As Short, ByRef sxdarr() As Short, _
                                   ByRef x1dist As Single, ByRef y1dist As Single, _
                                   ByRef drawtrans As Short, ByRef xV() As Single, _
                                   ByRef yV() As Single, ByRef zV() As Single, _
                                            ByRef mIndex As Integer) As Boolean

        Dim FILL As String
        Dim link3, link4 As Short
        Dim z As Short
        Dim BlockData() As Byte
        Dim BlockName As String

        ' The copies are shifted, so the caller's vertex arrays keep their original positions.
        Dim xVc() As Single = CType(CopyArray(xV), Single())
        Dim yVc() As Single = CType(CopyArray(yV), Single())
        Dim zVc() As Single = CType(CopyArray(zV), Single())

        If oDim(mIndex).SetProperty Then
            FILL = LibMath.Chr(0) 'False
        Else
            FILL = LibMath.Chr(1) 'True
        End If

        sObjStr.BeginAdd()
        sObjStr.Add6Strings(LibMath.Chr(1), LibMath.Chr(1), FILL, LibMath.Chr(1), LibMath.Chr(kindline), ObjIdent)
        If Not oDim(mIndex).SetProperty Then
            LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), link3, link4)
            WriteInSxd(drawtrans, link3, link4, selcpos, z)
        End If

        Call MoveShape(xVc, yVc, x1dist, y1dist)

        Dim MinZ, MaxZ, minY, MaxY, minX, MaxX As Single
        Call PrgRest.FindXYZMinMax(xVc, yVc, zVc, minX, minY, MinZ, MaxX, MaxY, MaxZ)

        sObjStr.AddString(LibMath.FnMks6(minX, minY, MinZ, MaxX, MaxY, MaxZ))
        Dim iCnt As Integer = LibGen.UboundSngX(xVc)

        ' The name joins "XPL", the packed Timer value rounded to hundredths and a new GUID, so
        ' repeated copies get distinct block keys.
        BlockName = "XPL" & LibMath.Mkd(System.Math.Round(DateAndTime.Timer, 2)) & LibApi.CreateGUID(True, True)
        sObjStr.Add2Strings(LibMath.Mki(Len(BlockName)), BlockName)

        ' Three planes of 4-byte singles are laid out back to back from index 0. Example: an upper
        ' bound of 4 gives 5 values per plane, 20 bytes each: x at offset 0, y at 20, z at 40, 60
        ' bytes in total.
        ReDim BlockData((iCnt + 1) * 3 * 4 - 1)
        CopyMemory4(VarPtr(BlockData, 0), VarPtr(xVc, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4), VarPtr(yVc, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4 * 2), VarPtr(zVc, 0), (iCnt + 1) * 4)
        PushXPolylineForCopy = oMemCoordinate(mIndex).PushNewData(BlockName, BlockData)

    End Function

    ''' <summary>
    ''' Same layout as PushXPolylineForCopy, but for a pair of lines. Both are shifted and their
    ''' bounds are merged. Six planes are stored under an "XBL" block name.
    ''' </summary>
    Public Function PushXBlockPolylineForCopy(ByRef sObjStr As cAddString, ByRef ObjIdent As String, ByRef kindline As Short, _
                                         ByRef selcpos As Short, ByRef sxdarr() As Short, _
                                       ByRef x1dist As Single, ByRef y1dist As Single, _
                                       ByRef drawtrans As Short, ByRef xV1() As Single, _
                                       ByRef yV1() As Single, ByRef zV1() As Single, _
                                       ByRef xV2() As Single, ByRef yV2() As Single, _
                                       ByRef zV2() As Single, ByRef mIndex As Integer) As Boolean

        Dim FILL As String
        Dim link3, link4 As Short
        Dim z As Short
        Dim BlockData() As Byte
        Dim BlockName As String

        Dim xC1() As Single = CType(CopyArray(xV1), Single())
        Dim yC1() As Single = CType(CopyArray(yV1), Single())
        Dim zC1() As Single = CType(CopyArray(zV1), Single())

        Dim xC2() As Single = CType(CopyArray(xV2), Single())
        Dim yC2() As Single = CType(CopyArray(yV2), Single())
        Dim zC2() As Single = CType(CopyArray(zV2), Single())

        If oDim(mIndex).SetProperty Then
            FILL = LibMath.Chr(0) 'False
        Else
            FILL = LibMath.Chr(1) 'True
        End If

        sObjStr.BeginAdd()
        sObjStr.Add6Strings(LibMath.Chr(1), LibMath.Chr(1), FILL, LibMath.Chr(1), LibMath.Chr(kindline), ObjIdent)
        If Not oDim(mIndex).SetProperty Then
            LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), link3, link4)
            WriteInSxd(drawtrans, link3, link4, selcpos, z)
        End If

        Call MoveShape(xC1, yC1, x1dist, y1dist)
        Call MoveShape(xC2, yC2, x1dist, y1dist)

        Dim MinZ1, MaxZ1, minY1, MaxY1, minX1, MaxX1 As Single
        Call PrgRest.FindXYZMinMax(xC1, yC1, zC1, minX1, minY1, MinZ1, MaxX1, MaxY1, MaxZ1)
        Dim MinZ2, MaxZ2, minY2, MaxY2, minX2, MaxX2 As Single
        Call PrgRest.FindXYZMinMax(xC2, yC2, zC2, minX2, minY2, MinZ2, MaxX2, MaxY2, MaxZ2)

        'Find minumum XYZ and maximum XYZ for both lines.
        Call PrgRest.LineMinMaxXYZ(minX2, MaxX2, minY2, MaxY2, MinZ2, MaxZ2, _
                                   minX1, MaxX1, minY1, MaxY1, MinZ1, MaxZ1)

        sObjStr.AddString(LibMath.FnMks6(minX2, minY2, MinZ2, MaxX2, MaxY2, MaxZ2))

        ' The plane length comes from the first line only. Each of the six copies moves iCnt+1
        ' values, so both lines are expected to have the same vertex count.
        Dim iCnt As Integer = LibGen.UboundSngX(xC1)

        BlockName = "XBL" & LibMath.Mkd(System.Math.Round(DateAndTime.Timer, 2)) & LibApi.CreateGUID(True, True)
        sObjStr.Add2Strings(LibMath.Mki(Len(BlockName)), BlockName)

        ' Six planes of singles. Example: upper bound 3 gives 4 values, 16 bytes per plane and 96
        ' bytes in total, with the second line's x starting at offset 48.
        ReDim BlockData((iCnt + 1) * 6 * 4 - 1)
        CopyMemory4(VarPtr(BlockData, 0), VarPtr(xC1, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4), VarPtr(yC1, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4 * 2), VarPtr(zC1, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4 * 3), VarPtr(xC2, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4 * 4), VarPtr(yC2, 0), (iCnt + 1) * 4)
        CopyMemory4(VarPtr(BlockData, (iCnt + 1) * 4 * 5), VarPtr(zC2, 0), (iCnt + 1) * 4)
        PushXBlockPolylineForCopy = oMemCoordinate(mIndex).PushNewData(BlockName, BlockData)

    End Function

    ''' <summary>
    ''' Writes a shape record: the header, then the shifted outline encoded by ShapeDataString. The
    ''' result comes from MoveShape and is forced to False when the encoded data is empty.
    ''' </summary>
    Public Function PushShapeForCopy(ByRef sObjStr As cAddString, _
                                     ByRef ObjIdent As String, _
                                     ByRef kindline As Short, _
                                   ByRef selcpos As Short, _
                                   ByRef sxdarr() As Short, _
                                   ByRef x1dist As Single, ByRef y1dist As Single, _
                                   ByRef drawtrans As Short, _
                                   ByRef ShapeX() As Single, _
                                   ByRef ShapeY() As Single, _
                                   ByRef ShapeZ() As Single, _
                                   ByRef ShapeT As Cyrazo.CyrazoFill_t, _
                                   ByRef ShapeType As Cyrazo.CyrazoShapeType, _
                                   ByRef CopyCnt As Short, _
                                   ByRef myIndex As Integer) As Boolean

    'True is data is OK, if False delete this object from Cyrazo document.

        Dim FILL As String
        Dim link3, link4 As Short
        Dim z As Short
        Dim sData As String

        Dim mShapeX() As Single = CType(CopyArray(ShapeX), Single())
        Dim mShapeY() As Single = CType(CopyArray(ShapeY), Single())
        Dim mShapeZ() As Single = CType(CopyArray(ShapeZ), Single())

        If oDim(myIndex).SetProperty Then
            FILL = LibMath.Chr(0) 'False
        Else
            FILL = LibMath.Chr(1) 'True
        End If
        sObjStr.BeginAdd()
        sObjStr.Add6Strings(LibMath.Chr(1), LibMath.Chr(1), FILL, LibMath.Chr(1), LibMath.Chr(kindline), ObjIdent)
        If Not oDim(myIndex).SetProperty Then
            LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(sxdarr, 0), link3, link4)
            WriteInSxd(drawtrans, link3, link4, selcpos, z)
        End If
        PushShapeForCopy = MoveShape(mShapeX, mShapeY, x1dist, y1dist)
        ' For iType 9 the flags are set to the current handle plus the copy counter. ShapeT is
        ' ByRef, so the caller's descriptor changes as well.
        If ShapeT.iType = 9 Then
            ShapeT.lFlags = oHandle(myIndex).Handle + CopyCnt
        End If

        sData = ShapeDataString(ShapeT, mShapeX, mShapeY, mShapeZ, ShapeType)

        sObjStr.AddString(sData)
        If Len(sData) = 0 Then PushShapeForCopy = False

    End Function

    ''' <summary>
    ''' Draws a shape outline with the given colour, width and style. It exits when drawing is
    ''' suppressed or too few vertices remain after trimming.
    ''' </summary>
    Public Sub ShowShapeBorder(ByRef ShapeT As Cyrazo.CyrazoFill_t, _
                               ByRef ShapeType As Cyrazo.CyrazoShapeType, _
                               ByRef ShapeX() As Single, _
                               ByRef ShapeY() As Single, _
                               ByVal nShapeCnt As Integer, _
                               ByRef iClr As Short, _
                               ByRef iWidth As Short, _
                               ByRef iStyle As Short, _
                               ByRef sProperties() As String, _
                               ByRef myIndex As Integer)

        If oDim(myIndex).SkipDraw Then Exit Sub
        'Paints shape border.

        If ShapeT.iType = 7 Then
            nShapeCnt = nShapeCnt - 1
        ElseIf ShapeT.iType = 9 Then
            nShapeCnt = nShapeCnt - 2
        End If

        If (ShapeType = CyrazoShapeType.Point_s) Then
            If (nShapeCnt <= 0) Then Exit Sub
        ElseIf nShapeCnt <= 1 Then
            Exit Sub
        End If
        ' A closed outline repeats its first vertex at the end; dropping it keeps the loop from
        ' drawing a zero-length closing edge. Example: a square stored as 5 points becomes 4
        ' edges.
        If (ShapeType <> CyrazoShapeType.Point_s) Then
            If oMath(myIndex).IsSamePoint(ShapeX(1), ShapeY(1), ShapeX(nShapeCnt), ShapeY(nShapeCnt)) Then
                nShapeCnt = nShapeCnt - 1
            End If
        End If

        Dim x1, y1, x2, y2 As Single
        ' The y1 and x1 names are swapped in both the assignment and the call, so the arguments
        ' still arrive as ShapeX then ShapeY; a single vertex is drawn as a zero-length line.
        If nShapeCnt = 1 Then
            'point shape
            y1 = ShapeX(1) : x1 = ShapeY(1) : x2 = ShapeX(1) : y2 = ShapeY(1)
            oModSxd(myIndex).SxdLineEx(y1, x1, x2, y2, iClr, iWidth, iStyle)
            Exit Sub
        End If

        If (nShapeCnt = 2) Then
            'only one line is used for drawing
            y1 = ShapeX(1) : x1 = ShapeY(1) : x2 = ShapeX(2) : y2 = ShapeY(2)
            oModSxd(myIndex).SxdLineEx(y1, x1, x2, y2, iClr, iWidth, iStyle)
            Exit Sub
        End If

        Dim i As Integer
        ' Each vertex connects to the next and the last wraps back to the first, closing the
        ' polygon.
        For i = 1 To nShapeCnt
            x1 = ShapeX(i) : y1 = ShapeY(i)
            If i = nShapeCnt Then
                x2 = ShapeX(1) : y2 = ShapeY(1)
            Else
                x2 = ShapeX(i + 1) : y2 = ShapeY(i + 1)
            End If
            oModSxd(myIndex).SxdLineEx(x1, y1, x2, y2, iClr, iWidth, iStyle)
        Next i
    End Sub

    ''' <summary>
    ''' Splits pattern data into a 2-D transform and metafile bytes. The first 24 characters are six
    ''' 4-byte singles in XFORM order (eM11, eM12, eM21, eM22, eDx, eDy) and the rest is the
    ''' metafile. Data of 24 characters or fewer returns False with an empty metafile and leaves
    ''' Trans unchanged.
    ''' </summary>
    Public Function GetShapePatternData(ByRef sPattern As String, ByRef sMetaFile As String, ByRef Trans As Win.XFORM) As Boolean
        If Len(sPattern) > 24 Then
            '24 bytes - new, latest version of Region ioentification.
            sMetaFile = Right(sPattern, (Len(sPattern) - 24))
            Trans.eM11 = LibMath.cvs(Mid(sPattern, 1, 4))
            Trans.eM12 = LibMath.cvs(Mid(sPattern, 5, 4))
            Trans.eM21 = LibMath.cvs(Mid(sPattern, 9, 4))
            Trans.eM22 = LibMath.cvs(Mid(sPattern, 13, 4))
            Trans.eDx = LibMath.cvs(Mid(sPattern, 17, 4))
            Trans.eDy = LibMath.cvs(Mid(sPattern, 21, 4))
            GetShapePatternData = True
        Else
            sMetaFile = vbNullString
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetShapePatternData: the six transform values are packed into 24 characters and
    ''' placed in front of the metafile.
    ''' </summary>
    Public Function SetShapePatternData(ByRef sMetaFile As String, ByRef Trans As Win.XFORM) As String
        SetShapePatternData = LibMath.FnMks6(Trans.eM11, Trans.eM12, Trans.eM21, Trans.eM22, Trans.eDx, Trans.eDy) + sMetaFile
    End Function

    ''' <summary>
    ''' Draws the outline shifted by the drag distance, as a move preview. Zoom bitmap drawing is
    ''' paused around the lines and its previous pause state is put back afterwards.
    ''' </summary>
    Public Sub ShowMoveShapeBorder(ByRef ShapeT As Cyrazo.CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, _
                                   ByVal nShapeCnt As Integer, ByRef iClr As Short, ByRef sProperties() As String, _
                                   ByRef xDist As Single, ByRef yDist As Single, ByRef myIndex As Integer)

        Dim SetItOn As Boolean
        Dim x1, y1, x2, y2 As Single
        Dim i As Integer
        Dim mx1() As Single
        mx1 = CType(CopyArray(ShapeX), Single())
        Dim my1() As Single
        my1 = CType(CopyArray(ShapeY), Single())

        ' This check comes before the pause flag is touched, so an early exit leaves the bitmap
        ' state unchanged.
        If nShapeCnt <= 1 Then Exit Sub

        SetItOn = oBmpScreen(myIndex).oZoomBitmap.PauseBitmapDraw
        oBmpScreen(myIndex).oZoomBitmap.PauseBitmapDraw = True
        Call MoveShape(mx1, my1, xDist, yDist)

        If ShapeT.iType = 7 Then
            nShapeCnt = nShapeCnt - 1
        ElseIf ShapeT.iType = 9 Then
            nShapeCnt = nShapeCnt - 2
        End If

        If (nShapeCnt = 2) Then
            'only one line is used for drawing
            y1 = mx1(1) : x1 = my1(1) : x2 = mx1(2) : y2 = my1(2)
            oModSxd(myIndex).SxdLine(y1, x1, x2, y2, iClr)
        Else
            For i = 1 To nShapeCnt
                x1 = mx1(i) : y1 = my1(i)
                If i = nShapeCnt Then
                    x2 = mx1(1) : y2 = my1(1)
                Else
                    x2 = mx1(i + 1) : y2 = my1(i + 1)
                End If
                oModSxd(myIndex).SxdLine(x1, y1, x2, y2, iClr)
            Next i
        End If
        oBmpScreen(myIndex).oZoomBitmap.PauseBitmapDraw = SetItOn
    End Sub

    ''' <summary>
    ''' Snaps a point to the grid when snapping is on, and writes back and returns True only when a
    ''' coordinate moved. A zero step in either axis turns snapping off, clears both steps and
    ''' returns False, which also keeps DoStrogXY from dividing by zero.
    ''' </summary>
    Public Function SnapStrogXY(ByRef X As Single, ByRef Y As Single, ByRef myIndex As Integer) As Boolean

        Dim y1, x1 As Single
        x1 = X
        y1 = Y
        If oProp(myIndex).SnapOn Then
            Dim xSnap As Single = oProp(myIndex).SnapStepX
            Dim ySnap As Single = oProp(myIndex).SnapStepY
            If xSnap = 0 Or ySnap = 0 Then
                oProp(myIndex).SnapStepX = 0
                oProp(myIndex).SnapStepY = 0
                oProp(myIndex).SnapOn = False
                Exit Function
            End If
            If DoStrogXY(x1, y1, xSnap, ySnap) Then
                SnapStrogXY = True
                X = x1 : Y = y1
            End If
        End If
    End Function

    ''' <summary>
    ''' Rounds each coordinate to the nearer grid line. Int floors, so the candidates are the
    ''' multiple at or below the value and the next one up. Example with step 5: 7 gives 5 and 10
    ''' and becomes 5; a tie at 7.5 goes to 10 because the test is strict; -3 gives -5 and 0 and
    ''' becomes -5. Returns True if either axis changed.
    ''' </summary>
    Public Function DoStrogXY(ByRef xNew As Single, ByRef yNew As Single, _
                       ByRef GridMdx As Single, ByRef GridMdy As Single) As Boolean

        Dim xOld, yOld As Single
        Dim HasChanged As Short
        xOld = Int(xNew / GridMdx) * GridMdx
        Dim xHoriz As Single
        xHoriz = xOld + GridMdx
        If xNew <> xOld And xNew <> xHoriz Then
            If System.Math.Abs(xNew - xOld) < System.Math.Abs(xNew - xHoriz) Then
                xNew = xOld
            Else
                xNew = xHoriz
            End If
            HasChanged = CShort(HasChanged + 1)
        End If
        yOld = Int(yNew / GridMdy) * GridMdy
        Dim yVert As Single
        yVert = yOld + GridMdy
        If yNew <> yOld And yNew <> yVert Then
            If System.Math.Abs(yNew - yOld) < System.Math.Abs(yNew - yVert) Then
                yNew = yOld
            Else
                yNew = yVert
            End If
            HasChanged = CShort(HasChanged + 1)
        End If

        If HasChanged Then DoStrogXY = True

    End Function

    ''' <summary>
    ''' Rounds a step up to the next grid multiple when it is not already one, and returns True if
    ''' either axis changed. Example with snap 5: 7 becomes 10, and -7 (floor -10) becomes -5. Zero
    ''' snap steps turn snapping off as in SnapStrogXY.
    ''' </summary>
    Public Function StepSnapStrogXY(ByRef xStep As Single, ByRef yStep As Single, ByRef myIndex As Integer) As Boolean

        If oProp(myIndex).SnapOn Then
            Dim xSnap As Single = oProp(myIndex).SnapStepX
            Dim ySnap As Single = oProp(myIndex).SnapStepY
            If xSnap = 0 Or ySnap = 0 Then
                oProp(myIndex).SnapStepX = 0
                oProp(myIndex).SnapStepY = 0
                oProp(myIndex).SnapOn = False
                Exit Function
            End If
            If xStep <> Int(xStep / xSnap) * xSnap Then
                xStep = Int(xStep / xSnap) * xSnap + xSnap
                StepSnapStrogXY = True
            End If
            If yStep <> Int(yStep / ySnap) * ySnap Then
                yStep = Int(yStep / ySnap) * ySnap + ySnap
                StepSnapStrogXY = True
            End If
        End If
    End Function

End Module

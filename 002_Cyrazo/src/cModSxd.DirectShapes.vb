' Adds entities to the drawing selected by avIndex: filled shapes, rich-text documents, polylines,
' dimensions and points. Several functions build one record in the shared oObjStr buffer, starting
' with BeginAdd, then chrS plus a type code, attributes and bounds, and finish with SetProperties,
' WriteSxdObject and PushUndoLastRec(3). Large payloads such as document text and polyline
' coordinates are stored in oMemCoordinate under a generated key, and the key's length and text
' are written into the record. The dimension functions delegate to oModCyrazo and report the
' handles created by comparing oHandle.Handle before and after the call. Shared state such as
' WriteTohDC, sMySets or the global GrClr and LayerNo is raised or swapped around the work and
' reset afterwards.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cModSxd

    ''' <summary>
    ''' Cleans up the vertex list, writes one shape record and returns the new handle. It returns 0
    ''' and writes nothing when too few vertices remain or ShapeDataString yields an empty string.
    ''' Vertices are used from index 1 upward.
    ''' </summary>
    Public Function Direct_SxdShape(ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByRef mShape As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, Optional ByRef fDirect As Boolean = True) As Integer

        Dim PreData, fDefPlane, fNearEnts, LockDirect, bDescriptor As Boolean
        Dim RetHandle As Integer
        Dim z1 As Short
        Dim Vx, Vy As Single
        Dim VectCnt2 As Integer
        Dim ls As Integer
        Dim cr As Short
        Dim SxdSymb As Short
        Dim xArr(), yArr(), zArr() As Single
        Dim xMin, yMin, xMax, yMax As Single
        Dim ShapeName As String

        ' Decodes the caller's flag word before the next line replaces it for iType 9, so the
        ' booleans always reflect the flags as passed in.
        Call DescriptFlags(mShape.lFlags, fDefPlane, fNearEnts, PreData, LockDirect, bDescriptor)
        If mShape.iType = 9 Then mShape.lFlags = oHandle(avIndex).Handle + 1

        ' For iType 7 the arrays are copied unchanged. If there are more than 3 vertices and the
        ' first equals the second-to-last, the last x/y pair moves down one slot and the arrays
        ' shrink by one. For example, with 5 vertices where p1 equals p4, the count becomes 4 and
        ' slot 4 receives the old p5. Fewer than 4 remaining vertices ends the call with 0.
        If mShape.iType = 7 Then
            xArr = VB6.CopyArray(xV1)
            yArr = VB6.CopyArray(yV1)
            zArr = VB6.CopyArray(zV1)
            VectCnt2 = LibGen.UboundSngX(xArr)
            If VectCnt2 > 3 Then
                Vx = xArr(VectCnt2)
                Vy = yArr(VectCnt2)
                If oMath(avIndex).IsSamePoint(xArr(1), yArr(1), xArr(VectCnt2 - 1), yArr(VectCnt2 - 1)) Then
                    VectCnt2 = VectCnt2 - 1
                    xArr(VectCnt2) = Vx
                    yArr(VectCnt2) = Vy
                    ReDim Preserve xArr(VectCnt2), yArr(VectCnt2), zArr(VectCnt2)
                End If
            End If
            If VectCnt2 < 4 Then Exit Function
        Else
            ' When extraction is enabled and the shape is not a point, ExtractSameVertices fills
            ' the local arrays and returns their count. A final vertex equal to the first is then
            ' dropped unless bDescriptor is set. For example, a closed triangle given as 4 points
            ' becomes 3.
            If oDim(avIndex).ExtractOff = False And ShapeType <> CyrazoShapeType.Point_s Then
                VectCnt2 = ExtractSameVertices(xV1, yV1, zV1, xArr, yArr, zArr, mShape, False, avIndex)
                If VectCnt2 > 0 And Not (ShapeType = CyrazoShapeType.Point_s Or bDescriptor) Then
                    If oMath(avIndex).IsSamePoint(xArr(1), yArr(1), xArr(VectCnt2), yArr(VectCnt2)) Then
                        VectCnt2 = VectCnt2 - 1
                        ReDim Preserve xArr(VectCnt2), yArr(VectCnt2), zArr(VectCnt2)
                    End If
                    If VectCnt2 < 2 Then Exit Function
                End If
            Else
                ' With extraction off, or for a point, the caller's vertices are copied as they
                ' are.
                VectCnt2 = LibGen.UboundSngX(xV1)
                xArr = VB6.CopyArray(xV1)
                yArr = VB6.CopyArray(yV1)
                zArr = VB6.CopyArray(zV1)

            End If
        End If

        If (VectCnt2 < 1) Then Exit Function

        ' For direct calls the caller's attributes are packed into sMySets as four one-character
        ' codes (layer, color, width, style). sMySets is cleared only after AddInObjColorAndLayer
        ' has run. Non-direct calls draw with the current GrPax and GrClr instead.
        If fDirect Then
            oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
            ls = iWidth
            cr = iClr
        Else
            ls = GrPax
            cr = GrClr
        End If

        ' For iType 9 the bounding box is taken from the vertices before the arrays grow by two.
        ' The two appended vertices are (xMin, yMin) and (xMin, yMin + |yMax - yMin|); a box
        ' spanning y 2..8 at x 0 adds (0,2) and (0,8). zArr is re-created without Preserve, so its
        ' values restart at zero. VectCnt2 keeps the earlier count, so mFillPolygon below receives
        ' the count from before the extension.
        If mShape.iType = 9 Then
            oMath(avIndex).VerticesBorder(xArr, yArr, xMin, yMin, xMax, yMax)

            ReDim Preserve xArr(LibGen.UboundSngX(xArr) + 2), yArr(LibGen.UboundSngX(xArr) + 2)
            ReDim zArr(LibGen.UboundSngX(xArr) + 2)
            Dim gc As CyrazoControlType = GetCyrazoControlType(mShape.sPattern, avIndex)

            xArr(LibGen.UboundSngX(xArr) - 1) = xMin
            yArr(LibGen.UboundSngX(xArr) - 1) = yMin

            xArr(LibGen.UboundSngX(xArr)) = xMin
            yArr(LibGen.UboundSngX(xArr)) = yMin + System.Math.Abs(yMax - yMin)

        End If
        ' ShapeDataString serializes the shape from the cleaned arrays. An empty result skips the
        ' whole write and leaves the return value at 0.
        ShapeName = ShapeDataString(mShape, xArr, yArr, zArr, ShapeType)

        If (Len(ShapeName)) Then
            SxdSymb = 7
            oObjStr.BeginAdd()
            oObjStr.AddString(chrS & LibMath.Chr(SxdSymb))
            AddInObjColorAndLayer(oObjStr)

            If fDirect Then oDim(avIndex).sMySets = vbNullString
            oObjStr.AddString(ShapeName)
            SetProperties(oObjStr, sProperties, avIndex)


            asisobj = 0
            WriteSxdObject()

            ' Undo is recorded only for direct calls.
            If fDirect Then z1 = 3 : PushUndoLastRec(z1)

            ' The handle current after WriteSxdObject is both returned and stored as
            ' RepaintedHandle.
            RetHandle = oHandle(avIndex).Handle
            oDim(avIndex).RepaintedHandle = RetHandle

            ' With AutoRedraw the shape is filled at once while WriteTohDC is raised. For iType 9,
            ' ControlRecorderOn is held on only around the fill call.
            If oProp(avIndex).AutoRedraw Then
                oDim(avIndex).WriteTohDC = True
                If mShape.iType = 9 Then oDim(avIndex).ControlRecorderOn = True

                oCyrazo(avIndex).mFillPolygon(xArr, yArr, VectCnt2, mShape, ShapeType, cr, ls, iStyle, False, False, Nothing, sProperties)
                If mShape.iType = 9 Then oDim(avIndex).ControlRecorderOn = False
                oDim(avIndex).WriteTohDC = False
                If oProp(avIndex).ShapeZorderOn Then oDim(avIndex).ShapeWasSelected = True

            End If
            ShapeName = vbNullString
            Direct_SxdShape = RetHandle

        End If
    End Function

    ''' <summary>
    ''' Writes a rich-text document record and returns its handle. cRichText is run first as a
    ''' non-drawing layout pass, whose text may replace sText and whose height and borders give the
    ''' record's bounds. The UTF-16 text is stored in oMemCoordinate under a generated key, and the
    ''' text is drawn after the commit when AutoRedraw is set.
    ''' </summary>
    Public Function Direct_SxdDocument(ByVal sText As String, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef bHasTrans As Boolean, ByRef mat3x3(,) As Single, ByRef PageWidth As Single, ByRef FontSize As Single, ByRef TStyle As Short, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer
        Dim bArrRec() As Byte
        Dim nByte As Integer
        Dim SxdSymb As Short
        Dim iUndo As Short
        Dim xMin, yMin, zMin, xMax, yMax, zMax As Single
        Dim mCx1(), mCy1(), mCz1() As Single
        Dim iOr As Short
        Dim mat As String
        Dim ssymb As String
        Dim cRtx As New cRichText

        ' Serializes the matrix and sets iOr. An iOr of 1 selects the transformed-border branch
        ' below.
        mat = PrgRest.MakeTransformationString(mat3x3, iOr)
        SxdSymb = 13
        oObjStr.BeginAdd()
        oObjStr.Add2Strings(chrS, LibMath.Chr(SxdSymb))
        oObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))
        oObjStr.Add3Strings(LibMath.Mks(GrSthZ1), LibMath.Mks(GrSthZ2), LibMath.Chr(PlaneOn))
        oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))

        cRtx.bDraw = False
        cRtx.bCalcPictures = True

        cRtx.v_mat3x3 = VB6.CopyArray(mat3x3)
        cRtx.bHasTrans = bHasTrans
        cRtx.TextStyleIndex = TStyle
        cRtx.TheText = sText
        cRtx.Text_X = x1
        cRtx.Text_Y = y1
        cRtx.avIndex = avIndex
        cRtx.TextHandle = oHandle(avIndex).Handle
        ' First pass with bDraw False and bCalcPictures True. It may rewrite TheText, and the
        ' rewritten text is what gets stored, because sText is ByVal and changes only locally.
        Call cRtx.DrawTheText(FontSize, PageWidth)

        If Not (cRtx.TheText = sText) Then
            sText = cRtx.TheText
        End If

        xMin = x1 : yMin = y1 - cRtx.Height : zMin = z1
        xMax = x1 + PageWidth : yMax = y1 : zMax = z1

        ' With a transformation, the x1/y1/PageWidth/Height box is transformed and bordered.
        ' GetDocumentNewBorder then supplies the final extents: MxBd(1), MxBd(2) as minimums and
        ' MxBd(4), MxBd(5) as maximums, with z fixed at z1.
        If iOr = 1 Then
            oMath(avIndex).GetBoxVertices(x1, y1, PageWidth, cRtx.Height, mCx1, mCy1, mCz1)
            oMath(avIndex).TransformVertices(mat3x3, mCx1, mCy1)
            oMath(avIndex).VerticesBorder(mCx1, mCy1, xMin, yMin, xMax, yMax)

            Dim MxBd(6) As Single
            GetDocumentNewBorder(MxBd, FontSize, PageWidth, cRtx, avIndex)
            xMin = MxBd(1)
            yMin = MxBd(2)
            zMin = z1

            xMax = MxBd(4)
            yMax = MxBd(5)
            zMax = z1

        Else
            ' Without a transformation, a second pass with bCalcBorder set reads the extents back
            ' from cRtx. The bCalcBorder flag is cleared again before the drawing pass.
            cRtx.bDraw = False
            cRtx.bCalcBorder = True

            cRtx.avIndex = avIndex
            Call cRtx.DrawTheText(FontSize, PageWidth)
            xMin = cRtx.xMin : yMin = cRtx.yMin
            xMax = cRtx.xMax : yMax = cRtx.yMax
            cRtx.bCalcBorder = False
        End If

        ' Set before the final DrawTheText so that the AutoRedraw pass actually draws.
        cRtx.bDraw = True

        oObjStr.AddString(LibMath.FnMks6(xMin, yMin, zMin, xMax, yMax, zMax))
        oObjStr.Add5Strings(LibMath.Mks(x1), LibMath.Mks(y1), LibMath.Mks(z1), LibMath.Mks(PageWidth), LibMath.Mks(FontSize))
        ' The key is "RTX" followed by the encoded timer value and a GUID. Its length is written
        ' with Mki ahead of it so a reader knows how many characters to take.
        ssymb = "RTX" & LibMath.Mkd(VB.Timer()) & LibApi.CreateGUID(True, True)

        oObjStr.Add2Strings(LibMath.Mki(Len(ssymb)), ssymb)
        oObjStr.Add3Strings(LibMath.Chr(iOr), mat, LibMath.Mki(TStyle))

        ' .NET strings hold two bytes per character, so the raw copy from StrPtr takes Len * 2
        ' bytes. Empty text gives a zero-length array and a zero-byte copy.
        nByte = Len(sText) * 2

        ReDim bArrRec(nByte - 1)
        Call CopyMemory(VarPtr(bArrRec, 0), StrPtr(sText), nByte)

        oMemCoordinate(avIndex).PushNewData(ssymb, bArrRec)
        SetProperties(oObjStr, sProperties, avIndex)

        WriteSxdObject()

        iUndo = 3 : PushUndoLastRec(iUndo)

        ' The redraw runs with ControlRecorderOn and with lControlIndex reset to -1.
        If oProp(avIndex).AutoRedraw Then
            oDim(avIndex).ControlRecorderOn = True
            oAvControls(avIndex).lControlIndex = -1
            Call cRtx.DrawTheText(FontSize, PageWidth)
            oDim(avIndex).ControlRecorderOn = False
        End If

        Direct_SxdDocument = oHandle(avIndex).Handle

        cRtx = Nothing
    End Function


    ''' <summary>
    ''' Writes a record of independent segments, segment i running from (x1(i), y1(i)) to (x2(i),
    ''' y2(i)), and returns the new handle. All six arrays must share UBound(x1) as their upper
    ''' bound, because the raw copies read that many elements from each.
    ''' </summary>
    Public Function Direct_SxdXBlockPolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer
        Dim bArrRec() As Byte
        Dim i As Integer
        Dim iUndo As Short
        Dim NoVects As Integer
        Dim ssymb As String
        Dim SxdSymb As Short


        NoVects = UBound(x1)
        SxdSymb = 12
        oObjStr.BeginAdd()
        oObjStr.Add2Strings(chrS, LibMath.Chr(SxdSymb))
        oObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))
        oObjStr.Add3Strings(LibMath.Mks(GrSthZ1), LibMath.Mks(GrSthZ2), LibMath.Chr(PlaneOn))
        oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))

        Dim xMin, xMax, yMin, yMax, zMin, zMax, xMin2, xMax2, yMin2, yMax2, zMin2, zMax2 As Single
        PrgRest.FindXYZMinMax(x1, y1, z1, xMin, yMin, zMin, xMax, yMax, zMax)
        PrgRest.FindXYZMinMax(x2, y2, z2, xMin2, yMin2, zMin2, xMax2, yMax2, zMax2)
        ' Both extent sets are passed to LineMinMaxXYZ, and only the second set (xMin2 to zMax2)
        ' is written to the record.
        Call PrgRest.LineMinMaxXYZ(xMin2, xMax2, yMin2, yMax2, zMin2, zMax2, xMin, yMin, zMin, xMax, yMax, zMax)

        oObjStr.AddString(LibMath.FnMks6(xMin2, yMin2, zMin2, xMax2, yMax2, zMax2))


        ssymb = "XBL" & LibMath.Mkd(VB.Timer()) & LibApi.CreateGUID(True, True)
        oObjStr.Add2Strings(LibMath.Mki(Len(ssymb)), ssymb)

        ' The payload is six consecutive blocks (x1, y1, z1, x2, y2, z2), each holding (NoVects +
        ' 1) Singles of 4 bytes, index 0 included. For NoVects = 3 each block is 16 bytes: y1
        ' starts at offset 16, x2 at 48, and the total is 96.
        ReDim bArrRec(((NoVects + 1) * 6 * 4) - 1)
        Call CopyMemory4(VarPtr(bArrRec, 0), VarPtr(x1, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, (NoVects + 1) * 4), VarPtr(y1, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, ((NoVects + 1) * 4) * 2), VarPtr(z1, 0), (NoVects + 1) * 4)

        Call CopyMemory4(VarPtr(bArrRec, ((NoVects + 1) * 4) * 3), VarPtr(x2, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, ((NoVects + 1) * 4) * 4), VarPtr(y2, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, ((NoVects + 1) * 4) * 5), VarPtr(z2, 0), (NoVects + 1) * 4)


        oMemCoordinate(avIndex).PushNewData(ssymb, bArrRec)
        SetProperties(oObjStr, sProperties, avIndex)
        WriteSxdObject()

        iUndo = 3 : PushUndoLastRec(iUndo)
        If oProp(avIndex).AutoRedraw Then

            ' Drawing starts at index 1, so the element at index 0 is stored in the payload but
            ' not drawn.
            For i = 1 To NoVects
                SxdLineEx(x1(i), y1(i), x2(i), y2(i), iClr, iWidth, iStyle)
            Next
        End If

        Direct_SxdXBlockPolyLine = oHandle(avIndex).Handle

    End Function
    ''' <summary>
    ''' Writes a polyline whose coordinates go to oMemCoordinate as raw Single blocks rather than
    ''' inline in the record, and returns the new handle. The y1 and z1 arrays must have at least
    ''' UBound(x1) + 1 elements.
    ''' </summary>
    Public Function Direct_SxdXPolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer
        Dim bArrRec() As Byte
        Dim i As Integer
        Dim iUndo As Short
        Dim NoVects As Integer
        Dim xMin, xMax, yMin, yMax, zMin, zMax As Single
        Dim ssymb As String
        Dim SxdSymb As Short


        NoVects = UBound(x1)
        SxdSymb = 10
        oObjStr.BeginAdd()
        oObjStr.Add2Strings(chrS, LibMath.Chr(SxdSymb))
        oObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))
        oObjStr.Add3Strings(LibMath.Mks(GrSthZ1), LibMath.Mks(GrSthZ2), LibMath.Chr(PlaneOn))
        oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))


        Call PrgRest.FindXYZMinMax(x1, y1, z1, xMin, yMin, zMin, xMax, yMax, zMax)
        oObjStr.AddString(LibMath.FnMks6(xMin, yMin, zMin, xMax, yMax, zMax))

        ' The timer value is rounded to two decimals before encoding; the GUID keeps the key
        ' distinct.
        ssymb = "XPL" & LibMath.Mkd(System.Math.Round(VB.Timer(), 2)) & LibApi.CreateGUID(True, True)
        oObjStr.Add2Strings(LibMath.Mki(Len(ssymb)), ssymb)

        ' Three blocks of (NoVects + 1) * 4 bytes. For NoVects = 4 that is 20 bytes per block and
        ' 60 in total, with y1 at offset 20 and z1 at 40.
        ReDim bArrRec(((NoVects + 1) * 3 * 4) - 1)
        Call CopyMemory4(VarPtr(bArrRec, 0), VarPtr(x1, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, (NoVects + 1) * 4), VarPtr(y1, 0), (NoVects + 1) * 4)
        Call CopyMemory4(VarPtr(bArrRec, ((NoVects + 1) * 4) * 2), VarPtr(z1, 0), (NoVects + 1) * 4)

        oMemCoordinate(avIndex).PushNewData(ssymb, bArrRec)
        SetProperties(oObjStr, sProperties, avIndex)
        WriteSxdObject()

        iUndo = 3 : PushUndoLastRec(iUndo)
        If oProp(avIndex).AutoRedraw Then

            ' Draws the consecutive segments 1→2 through (NoVects-1)→NoVects.
            For i = 1 To NoVects - 1
                SxdLineEx(x1(i), y1(i), x1(i + 1), y1(i + 1), iClr, iWidth, iStyle)
            Next
        End If

        Direct_SxdXPolyLine = oHandle(avIndex).Handle

    End Function
    ''' <summary>
    ''' Writes a polyline inline, six Singles per segment. Lists with more than 1200 vertices, or
    ''' any list while b_XPolylineOn is set, go to Direct_SxdXPolyLine instead. This keeps VectCnt,
    ''' a Short, within range here.
    ''' </summary>
    Public Function Direct_SxdPolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer
        Dim RetStr As String
        Dim VectCnt As Short
        Dim UpLimit, NoVects As Integer
        Dim GROBUFFER As Short
        Dim NearSymbolHead As Short
        Dim NearProperties As Short
        Dim StartXY As Single
        Dim i As Integer

        NoVects = UBound(x1)
        If (NoVects > 1200) Or oProp(avIndex).b_XPolylineOn Then

            Direct_SxdPolyLine = Direct_SxdXPolyLine(x1, y1, z1, iClr, iWidth, iStyle, iLayer, sProperties)

            Exit Function
        End If
        VectCnt = NoVects


        ' The three arrays must share one upper bound of at least 2, otherwise the function
        ' returns 0 without writing.
        If (VectCnt <> UBound(y1) Or VectCnt <> UBound(z1) Or VectCnt < 2) Then Exit Function

        NearSymbolHead = 3
        ' The buffer size is (vertices - 1) × 4 × 2 × 3: one group of factors per segment,
        ' matching the six Singles that FnMks6 appends per segment below.
        GROBUFFER = (LibMath.Fnr(VectCnt) - 1) * 4 * 2 * 3
        UpLimit = VectCnt - 1

        oDim(avIndex).WriteTohDC = True

        ' When properties are on, the start offset also covers the property length plus two more
        ' positions.
        If oDim(avIndex).Properties_On Then
            NearProperties = LibMath.Fni(PropLen(sProperties, avIndex))
            StartXY = 2 + LibMath.Fnr(StartPos) + LibMath.Fnr(GROBUFFER) + 1 + LibMath.Fnr(NearProperties) + 2
        Else

            StartXY = 2 + LibMath.Fnr(StartPos) + LibMath.Fnr(GROBUFFER) + 1
        End If
        RetStr = vbNullString
        ' Each pass appends segment i→i+1 and draws it immediately when AutoRedraw is on.
        ' WriteTohDC stays raised across the whole loop and the record write.
        For i = 1 To UpLimit
            RetStr = RetStr & LibMath.FnMks6(x1(i), y1(i), z1(i), x1(i + 1), y1(i + 1), z1(i + 1))
            If Not (oProp(avIndex).AutoRedraw = False) Then SxdLineEx(x1(i), y1(i), x1(i + 1), y1(i + 1), iClr, iWidth, iStyle)
        Next
        Call NearDirectPolyLine(oObjStr, RetStr, StartXY, chrS, NearSymbolHead, iLayer, iClr, iWidth, iStyle, GrSthZ1, GrSthZ2, PlaneOn, sProperties)
        Direct_SxdPolyLine = oHandle(avIndex).Handle
        oDim(avIndex).WriteTohDC = False

    End Function

    ''' <summary>
    ''' Turns the pending ExplodeStr into an undo entry and redraws those objects, doing nothing
    ''' when it is empty. ExplodeStr is cleared at the end, so a repeat call does nothing until it
    ''' is filled again.
    ''' </summary>
    Public Sub PushToUndoLastObjects()
        Dim lVoidFPs As Short
        Dim RecStrs As String

        If Len(ExplodeStr) = 0 Then Exit Sub
        lVoidFPs = 0
        RecStrs = AllSp & ExplodeStr

        Call oModCyrazo(avIndex).PutUndoExplodeStr(ExplodeStr, lVoidFPs)
        ' refreshz is 1 only for the duration of the redraw.
        refreshz = 1 : Call RedrawLastObjects(RecStrs) : refreshz = 0


        RecStrs = vbNullString
        ExplodeStr = vbNullString

    End Sub

    ''' <summary>
    ''' Creates a linear dimension through PutOneDim and returns True when new handles appeared,
    ''' filling RetHandles with them. A non-positive offset returns False immediately. fExitAction
    ''' and AutoAction stay set for the duration of the work.
    ''' </summary>
    Public Function Direct_SxdDim(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef dOffsetD As Single, ByRef dx1dist As Single, ByRef dy1dist As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByRef RetHandles() As Integer) As Boolean
        Dim RefStr As String
        Dim LastDimHandle As Integer
        Dim lp, count As Integer
        Dim LowLimit As String
        Dim OldHandle As Integer

        If dOffsetD <= 0 Then Exit Function

        oDim(avIndex).fExitAction = True
        oDim(avIndex).AutoAction = True


        RefStr = LibMath.FnMks4(x1, y1, x2, y2)

        OldHandle = oHandle(avIndex).Handle
        oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
        oModCyrazo(avIndex).PutOneDim(RefStr, LowLimit, x1, y1, x2, y2, iClr, dOffsetD, dx1dist, dy1dist, sProperties) : oDim(avIndex).sMySets = vbNullString
        LastDimHandle = oHandle(avIndex).Handle
        ' Objects left in ExplodeStr by the dimension are pushed to undo with code 514 and
        ' redrawn.
        If Len(ExplodeStr) Then
            RefStr = AllSp & ExplodeStr

            Call oModCyrazo(avIndex).PutUndoExplodeStr(ExplodeStr, 514)
            refreshz = 1 : Call RedrawLastObjects(RefStr) : refreshz = 0
            RefStr = vbNullString
        End If


        oObjStr.BeginAdd()

        ' RetHandles is filled from index 1, so RetHandles(k) = OldHandle + k. With OldHandle 10
        ' and LastDimHandle 13 it holds 11, 12 and 13 at indices 1 to 3; index 0 is not set.
        If LastDimHandle > OldHandle Then
            ReDim RetHandles(LastDimHandle - OldHandle)
            lp = 0
            For count = LastDimHandle - OldHandle To 1 Step -1
                lp = lp + 1
                RetHandles(count) = LastDimHandle - lp + 1
            Next
            Direct_SxdDim = True
        End If
        oDim(avIndex).AutoAction = False
        oDim(avIndex).fExitAction = False

    End Function
    ''' <summary>
    ''' Creates an angular dimension between two lines and returns True when new handles appear. A
    ''' zero sweep from Angle2Lines creates nothing and returns False. Otherwise the global LayerNo,
    ''' GrClr, GrPax and GrStyle are swapped for the caller's values and restored at the end, and
    ''' ArcPoints is set to 72 when it is zero.
    ''' </summary>
    Public Function Direct_SxdAngularDim(ByVal ax1 As Single, ByVal ay1 As Single, ByVal ax2 As Single, ByVal ay2 As Single, ByVal bx1 As Single, ByVal by1 As Single, ByVal bx2 As Single, ByVal by2 As Single, ByVal FirstX As Single, ByVal FirstY As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByRef RetHandles() As Integer) As Boolean
        Dim MatrStr(,) As Single
        Dim LastDimHandle, OldHandle As Integer
        Dim FaceDecid As Short
        Dim lp, count As Integer
        Dim Startang As Single
        Dim SweepAng As Single
        Dim sFaceDecid, Jy As Short
        Dim FirstOccLayerNo, FirstOccGrClr, FirstOccGrPax, FirstOccGrStyle As Short
        Dim midang1, RadiusEntry, LatAngIns As Single
        Dim AngGet As Short
        Dim lt, Ixd As Short
        Dim FirstOccInstText, TextString As String

        Call oMath(avIndex).Angle2Lines(FirstX, FirstY, ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, Startang, SweepAng)
        If (SweepAng) Then
            OldHandle = oHandle(avIndex).Handle
            If ArcPoints = 0 Then ArcPoints = 72
            FirstOccLayerNo = LayerNo
            FirstOccGrClr = GrClr
            FirstOccGrPax = GrPax
            FirstOccGrStyle = GrStyle
            LayerNo = iLayer
            GrClr = iClr
            GrPax = iWidth
            GrStyle = iStyle
            oModCyrazo(avIndex).NearAngle2Lines(FirstOccInstText, lt, bx1, by1, LatAngIns, bx2, ax1, ay1, ax2, ay2, FirstX, FirstY, ArcPoints, GrClr, FaceDecid, midang1, RadiusEntry, sFaceDecid, AngGet, Startang, TextString, sProperties)

            ' MatrStr is sized 0..3 by 0..3 and passed through MATidn before the dimension text is
            ' drawn with it.
            Jy = 0 : ReDim MatrStr(3, 3) : Call LibMath.MATidn(MatrStr) : Ixd = 0
            Call oModSxd1(avIndex).NewDrawText(sFaceDecid, AngGet, TextString, FirstX, FirstY, LatAngIns, midang1, RadiusEntry, Jy, MatrStr, sProperties, Ixd)
            LastDimHandle = oHandle(avIndex).Handle
            ' Same handle numbering as in Direct_SxdDim: RetHandles(k) = OldHandle + k.
            If LastDimHandle > OldHandle Then
                ReDim RetHandles(LastDimHandle - OldHandle)
                lp = 0
                For count = LastDimHandle - OldHandle To 1 Step -1
                    lp = lp + 1
                    RetHandles(count) = LastDimHandle - lp + 1
                Next
                Direct_SxdAngularDim = True
            End If
            LayerNo = FirstOccLayerNo
            GrClr = FirstOccGrClr
            GrPax = FirstOccGrPax
            GrStyle = FirstOccGrStyle
        End If

    End Function

    ''' <summary>
    ''' Writes a point as a line whose start and end are the same coordinate, passing the point
    ''' style as the line style and True as the final argument. WriteTohDC stays raised around the
    ''' call.
    ''' </summary>
    Public Function Direct_SxdPoint(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iPointStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        oDim(avIndex).WriteTohDC = True
        Direct_SxdPoint = Direct_SxdLine(x1, y1, z1, x1, y1, z1, iClr, iWidth, iPointStyle, iLayer, sProperties, True)
        oDim(avIndex).WriteTohDC = False
    End Function

End Class

' Turns selected items into copies shifted inward or outward by a distance, and also provides a
' translucent drag box and a collector of item keys inside blocks. CreateInOutLinePolygon reads
' each handle's properties and attributes. It builds a vertex list from connected polyline
' segments or shape triples and offsets it through PrgRest.CopyInOut, while circles, ellipses and
' arc curves get their radii changed directly. Every addition lands in the shared explode string,
' which goes to undo as one step after the caller's palette and UndoPause are restored.
' GetKeyArrInBlocks fills its output by raising a flag on oDim around a redraw of all selected
' items.
Partial Friend Class cCyrazoNav


    ''' <summary>
    ''' Read once, when the instance is created, so later changes to prgGlobals.o_index are not seen
    ''' here.
    ''' </summary>
    Private m_Index As Integer = prgGlobals.o_index

    ''' <summary>
    ''' Returns True when at least one item was added or reported; method 1 subtracts Distance and
    ''' method 2 adds it, while any other value leaves circle, ellipse and arc radii unchanged and
    ''' sets no 501/502 code.
    ''' </summary>
    Public Function CreateInOutLinePolygon(ByRef avMyHandles() As Integer, _
                                            ByRef method As Integer, _
                                            ByRef Distance As Single _
                                            ) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim CurColor As Short
        Dim CurWidth As Short
        Dim CurLayer As Short
        Dim CurMaterial As Short
        Dim CurScaleX As Single
        Dim CurScaleY As Single
        Dim CurJustX As Short
        Dim CurJustY As Short
        Dim CurFont As Short
        Dim UndoPauseVal As Boolean

        Dim IdenMatrix(3, 3) As Single
        ' Passed unchanged as the last argument of Add_Arc.
        Call LibMath.MATidn(IdenMatrix)

        Dim i1 As Integer
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim SingleCoordinate1 As Single
        Dim SingleCoordinate2 As Single
        Dim Method2 As Short
        Dim ItemWidth As Short
        Dim ItemLayer As Short
        Dim ItemStyle As Short
        Dim OutStr As String
        Dim HandleStr As String
        Dim ErrNum As Short
        Dim ErrStr As String

        Dim nV As Integer
        Dim v As Integer

        Dim sX() As Single
        Dim sY() As Single
        Dim sZ() As Single

        Dim sXL() As Single
        Dim sYL() As Single
        Dim sZL() As Single

        Dim Points() As Single

        Dim TypeCode As Short
        Dim OutPointsStr As String

        Dim arrDXFstr() As String

        Dim uFillBoundary As Short

        Dim xA As Single
        Dim yA As Single
        Dim rA As Single
        Dim rX As Single
        Dim rY As Single
        Dim LineInclination As Single
        Dim iLine As Integer

        Dim arrFlags() As CyrazoItemType
        Dim arrValues() As Object
        Dim arrStrings() As Object


        Dim typCyrazoAtts() As CyrazoAttributes_t

        Dim ExplodeSomething As Boolean

        Dim Method1 As Short


        On Error GoTo ErrorHandler

        ' The handle array is walked from index 1 to its upper bound; an empty array returns False
        ' before any palette or undo state is touched.
        i1 = LibGen.UboundLngX(avMyHandles)
        If (i1 = 0) Then Exit Function

        ' The caller's palette is saved so it can be restored when the loop ends.
        Call prgGlobals.oModSxd(avIndex).GetPalette1(CurLayer, _
                                                     CurColor, _
                                                     CurWidth, _
                                                     CurMaterial, _
                                                     CurScaleX, _
                                                     CurScaleY, _
                                                     CurJustX, _
                                                     CurJustY, _
                                                     CurFont, _
                                                     uFillBoundary _
                                                        )

        ' The explode string is started fresh so that it holds only what this call adds.
        Call prgGlobals.oModSxd(avIndex).SetExplodeStr()

        ' The caller's UndoPause is kept for the exit path and held True while items are added.
        UndoPauseVal = prgGlobals.oDim(avIndex).UndoPause
        prgGlobals.oDim(avIndex).UndoPause = True

        ' On failure nothing is added, the saved state is restored and the result is False.
        If (Not Me.GetProperties(avMyHandles, arrFlags, arrStrings, arrValues)) Then
            GoTo Pipistrello
        End If

        ' typCyrazoAtts is indexed in step with arrFlags, arrStrings and arrValues.
        Call Me.GetAttributes(avMyHandles, typCyrazoAtts)
        For i = 1 To i1

            ' Reset per item so that only a polyline or shape with a usable vertex list reaches
            ' the offset step below.
            nV = 0
            ' The item's color, width and layer become the current palette and LCW, so each new
            ' item takes on the source item's look.
            Method2 = typCyrazoAtts(i).Color_a
            ItemWidth = typCyrazoAtts(i).Width_a
            ItemLayer = typCyrazoAtts(i).Layer_a
            Call prgGlobals.oModSxd(avIndex).SetPalette1(ItemLayer, _
                                                         Method2, _
                                                         ItemWidth, _
                                                         CurMaterial, _
                                                         CurScaleX, _
                                                         CurScaleY, _
                                                         CurJustX, _
                                                         CurJustY, _
                                                         CurFont, _
                                                         uFillBoundary _
                                                         )
            Call prgGlobals.oModSxd2(avIndex).SetCurLCW(ItemLayer, _
                                                        Method2, _
                                                        ItemWidth _
                                                        )
            arrDXFstr = CType(arrStrings(i), String())

            ' Polyline values come in groups of six from index 1 (x1, y1, z1, x2, y2, z2 per
            ' segment), and nV starts as the most vertices two points per segment could give.
            If (arrFlags(i) = CyrazoItemType.Polyline_i) Then
                Points = CType(arrValues(i), Single())
                nV = CInt(2 * UBound(Points) / 6)
                j = 0
                ReDim sX(nV)
                ReDim sY(nV)
                ReDim sZ(nV)
                ' Segments are chained. The first gives two vertices, and each later one must
                ' share an endpoint with the last vertex, in either direction, so that its other
                ' end is appended. For example, (0,0)-(1,0) then (1,1)-(1,0) gives (0,0), (1,0),
                ' (1,1).
                For v = 1 To UBound(Points) / 6
                    x1 = Points((v - 1) * 6 + 1)
                    y1 = Points((v - 1) * 6 + 2)
                    SingleCoordinate1 = Points((v - 1) * 6 + 3)
                    x2 = Points((v - 1) * 6 + 4)
                    y2 = Points((v - 1) * 6 + 5)
                    SingleCoordinate2 = Points((v - 1) * 6 + 6)
                    If (v = 1) Then
                        j = j + 1
                        sX(j) = x1
                        sY(j) = y1
                        sZ(j) = SingleCoordinate1
                        j = j + 1
                        sX(j) = x2
                        sY(j) = y2
                        sZ(j) = SingleCoordinate2
                    ElseIf ((sX(j) = x1) And _
                               (sY(j) = y1)) Then
                        j = j + 1
                        sX(j) = x2
                        sY(j) = y2
                        sZ(j) = SingleCoordinate2
                    ElseIf ((sX(j) = x2) And _
                            (sY(j) = y2)) Then
                        j = j + 1
                        sX(j) = x1
                        sY(j) = y1
                        sZ(j) = SingleCoordinate1
                    Else
                        ' A segment that does not touch the chain end drops the whole polyline: j
                        ' becomes 0, so nV is 0 and no offset is tried.
                        j = 0
                        Exit For
                    End If
                Next v
                ' The arrays are trimmed to the vertices actually chained.
                nV = j
                ReDim Preserve sX(nV)
                ReDim Preserve sY(nV)
                ReDim Preserve sZ(nV)
            ElseIf (arrFlags(i) = CyrazoItemType.Shape_i) Then
                ' Shape values are x, y, z triples from index 1, so UBound 12 gives four vertices.
                Points = CType(arrValues(i), Single())
                nV = CInt(UBound(Points) / 3)
                ReDim sX(nV)
                ReDim sY(nV)
                ReDim sZ(nV)
                For v = 1 To nV
                    sX(v) = Points((v - 1) * 3 + 1)
                    sY(v) = Points((v - 1) * 3 + 2)
                    sZ(v) = Points((v - 1) * 3 + 3)
                Next v
            ElseIf (arrFlags(i) = CyrazoItemType.Ellipse_i) Then
                ' Points 1-2 and 4-5 are opposite corners, so the half extents are the radii and
                ' their midpoint is the center. For example, (0,0) and (4,2) give rX 2, rY 1 and
                ' center (2,1); Points(3) is passed on as rA.
                Points = CType(arrValues(i), Single())
                rX = (Points(4) - Points(1)) / 2
                rY = (Points(5) - Points(2)) / 2
                xA = Points(1) + rX
                yA = Points(2) + rY
                rA = Points(3)
                ' Equal radii make a circle, and only one radius is changed.
                If (rX = rY) Then
                    If (method = 1) Then
                        rX = rX - Distance
                    ElseIf (method = 2) Then
                        rX = rX + Distance
                    End If
                    Call Me.Add_Circle(xA, _
                                       yA, _
                                       rA, _
                                       rX, _
                                       Method2, _
                                       ItemWidth, _
                                       ItemStyle, _
                                       ItemLayer, _
                                       arrDXFstr)
                    Call prgGlobals.oModSxd(avIndex).MainExplodeStr()
                    ExplodeSomething = True
                Else
                    ' Both axes move by the same Distance: rX 2 and rY 1 with Distance 0.5 and
                    ' method 1 become 1.5 and 0.5.
                    If (method = 1) Then
                        rX = rX - Distance
                        rY = rY - Distance
                    ElseIf (method = 2) Then
                        rX = rX + Distance
                        rY = rY + Distance
                    End If
                    Call Me.Add_Ellipse(xA, _
                                       yA, _
                                       rA, _
                                       rX, _
                                       rY, _
                                       Method2, _
                                       ItemWidth, _
                                       ItemStyle, _
                                       ItemLayer, _
                                       arrDXFstr)
                    Call prgGlobals.oModSxd(avIndex).MainExplodeStr()
                    ExplodeSomething = True
                End If
                ' The ellipse is already added, so it skips the vertex offset step.
                nV = 0
            ElseIf (arrFlags(i) = CyrazoItemType.Curve_i) Then
                Points = CType(arrValues(i), Single())
                HandleStr = prgCurves.CreateCurveStr(Points)
                ' An empty curve string ends the whole loop, and handles not yet visited are
                ' skipped.
                If (Len(HandleStr) = 0) Then GoTo Pipistrello
                ' Only curves that IsCurveArc accepts are copied; other curves leave nV at 0 and
                ' produce nothing.
                If (prgCurves.IsCurveArc(HandleStr, xA, yA, rA, x1, y1, SingleCoordinate1, x2, y2, SingleCoordinate2, avIndex)) Then
                    ' The radius is measured from the start point to the center and then changed
                    ' by Distance, so radius 3 with Distance 1 gives 2 for method 1 and 4 for
                    ' method 2.
                    Call prgGlobals.oMath(avIndex).Distance(x1, y1, xA, yA, rX)
                    If (method = 1) Then
                        rX = rX - Distance
                    ElseIf (method = 2) Then
                        rX = rX + Distance
                    End If
                    ' Each endpoint is placed again at the new radius along the inclination of the
                    ' line through it and the center, so the arc keeps its angular span.
                    Call prgGlobals.oMath(avIndex).LineInclination(x1, y1, xA, yA, LineInclination)
                    Call prgGlobals.oMath(avIndex).PolarPoint(xA, yA, rX, LineInclination, x1, y1)
                    Call prgGlobals.oMath(avIndex).LineInclination(x2, y2, xA, yA, LineInclination)
                    Call prgGlobals.oMath(avIndex).PolarPoint(xA, yA, rX, LineInclination, x2, y2)
                    iLine = 2
                    Call Me.Add_Arc(x1, _
                                    y1, _
                                    SingleCoordinate1, _
                                    x2, _
                                    y2, _
                                    SingleCoordinate2, _
                                    xA, _
                                    yA, _
                                    rA, _
                                    Method2, _
                                    ItemWidth, _
                                    ItemStyle, _
                                    ItemLayer, _
                                    arrDXFstr, _
                                    iLine, _
                                    0, _
                                    IdenMatrix _
                                    )
                    Call prgGlobals.oModSxd(avIndex).MainExplodeStr()
                    ExplodeSomething = True
                    nV = 0
                End If
            End If


            ' CopyInOut fills sXL, sYL and sZL from the vertex list; on success these become one
            ' new polyline.
            If (nV <> 0) Then
                If (PrgRest.CopyInOut(Distance, _
                                         method, _
                                         sX, _
                                         sY, _
                                         sXL, _
                                         sYL, _
                                         sZL, _
                                         avIndex _
                                         )) Then
                    Call Me.Add_PolyLine(sXL, _
                                      sYL, _
                                      sZL, _
                                      Method2, _
                                      ItemWidth, _
                                      ItemStyle, _
                                      ItemLayer, _
                                      arrDXFstr _
                                      )
                    Call prgGlobals.oModSxd(avIndex).MainExplodeStr()
                Else
                    ' When the offset fails, the vertices are handed to VertexEnergeia with code
                    ' 501 or 502 and type code 8. ErrStr joins LibMath.Chr of the method with Str
                    ' of the distance, and Str puts a leading space before a positive number.
                    If (method = 1) Then
                        ErrNum = 501
                    ElseIf (method = 2) Then
                        ErrNum = 502
                    End If
                    TypeCode = 8
                    ErrStr = LibMath.Chr(method) & Str(Distance)
                    ' A closed list repeats its first vertex at the end, and that repeat is
                    ' dropped before packing.
                    If ((sX(nV) = sX(1)) And (sY(nV) = sY(1))) Then nV = nV - 1

                    OutPointsStr = Nothing
                    ' Each vertex is packed as LibMath.Mks of x followed by LibMath.Mks of y; z is
                    ' not included.
                    For v = 1 To nV
                        OutPointsStr = OutPointsStr & _
                                          LibMath.Mks(sX(v)) _
                                        & LibMath.Mks(sY(v))
                    Next v
                    Call prgGlobals.oModCyrazo(avIndex).VertexEnergeia _
                            (ErrNum, ErrStr, OutPointsStr, _
                                    TypeCode, Method1, arrDXFstr _
                            )
                    Call prgGlobals.oModSxd(avIndex).MainExplodeStr()
                    OutPointsStr = Nothing
                End If
                ' Set after success and after failure alike, so the explode string is handed to
                ' undo in both cases.
                ExplodeSomething = True
            End If

        Next i

' Reached after the loop, when GetProperties fails and when a curve string comes back empty, so
' the undo pause and palette are always restored from here.
Pipistrello:

        prgGlobals.oDim(avIndex).UndoPause = UndoPauseVal

        Call prgGlobals.oModSxd(avIndex).SetPalette1(CurLayer, _
                                                     CurColor, _
                                                     CurWidth, _
                                                     CurMaterial, _
                                                     CurScaleX, _
                                                     CurScaleY, _
                                                     CurJustX, _
                                                     CurJustY, _
                                                     CurFont, _
                                                     uFillBoundary _
                                                    )
        Call prgGlobals.oModSxd2(avIndex).SetCurLCW(CurLayer, _
                                                    CurColor, _
                                                    CurWidth _
                                                   )

        ' Only when something was added is the accumulated explode string stored as one undo step,
        ' tagged 501 or 502 like the per-item codes. It is then started fresh again.
        If (ExplodeSomething) Then
            OutStr = prgGlobals.oModSxd(avIndex).GetExplodeStr()
            If (method = 1) Then
                Method1 = 501
            ElseIf (method = 2) Then
                Method1 = 502
            End If
            Call prgGlobals.oModCyrazo(avIndex).PutUndoExplodeStr(OutStr, Method1)
            Call prgGlobals.oModSxd(avIndex).SetExplodeStr()
        End If
        CreateInOutLinePolygon = ExplodeSomething

        Exit Function
' Any runtime error resumes at the next statement, so the loop and the restore path keep running
' after a failing call.
ErrorHandler:
        Resume Next

    End Function


    ''' <summary>
    ''' The four corner coordinates become a closed five-point rectangle that is drawn translucent
    ''' on the screen bitmap's DC in the configured color and opacity. hX1 to hY2 are passed through
    ''' ByRef to TransparentPolygon, and the result is False without drawing when the opacity is 0.
    ''' </summary>
    Public Function TransparentDragBox( _
                                       ByRef x1m As Short, _
                                       ByRef y1m As Short, _
                                       ByRef x2m As Short, _
                                       ByRef y2m As Short, _
                                       ByRef hX1 As Integer, _
                                       ByRef hY1 As Integer, _
                                       ByRef hX2 As Integer, _
                                       ByRef hY2 As Integer _
                                       ) As Boolean

        Dim hdc As Integer
        Dim TranslucentPoints(4) As modUpgradeFunctions.POINTAPI
        Dim NumPoints As Integer
        Dim PolyColor As Integer
        Dim transopaq As Single
        Dim IsPreselected As Boolean

        ' Five points because the first corner is repeated to close the outline.
        NumPoints = 5

        TranslucentPoints(0).X = x1m
        TranslucentPoints(0).Y = y1m

        TranslucentPoints(1).X = x1m
        TranslucentPoints(1).Y = y2m

        TranslucentPoints(2).X = x2m
        TranslucentPoints(2).Y = y2m

        TranslucentPoints(3).X = x2m
        TranslucentPoints(3).Y = y1m

        TranslucentPoints(4).X = x1m
        TranslucentPoints(4).Y = y1m

        PolyColor = prgGlobals.oProp(avIndex).TransparentSelectBoxRGB
        transopaq = prgGlobals.oProp(avIndex).TransparentSelectBoxOpacityPercentage
        ' Zero opacity skips drawing and returns the default False.
        If (transopaq = 0) Then Exit Function
        hdc = prgGlobals.oBmpScreen(avIndex).hdc
        ' IsPreselected is passed at its default False.
        TransparentDragBox = prgSxd4.TransparentPolygon _
                                         (hdc, TranslucentPoints, NumPoints, PolyColor, _
                                          transopaq, hX1, hY1, hX2, hY2, IsPreselected, avIndex _
                                          )
    End Function

    ''' <summary>
    ''' Returns, through the three ByRef arrays and the upper bound of sKeys, what the redraw of all
    ''' selected items leaves in the oDim block-key arrays while GetKeysInBlocks is True.
    ''' </summary>
    Public Function GetKeyArrInBlocks(ByRef MyCyrazoItemType() As CyrazoItemType, _
                                      ByRef sKeys() As String, _
                                      ByRef sParentKeys() As String _
                                      ) As Integer

        ' FreezeDraw is saved so that the caller's value comes back once the collecting redraw is
        ' done.
        Dim bFreezeDraw As Boolean

        bFreezeDraw = prgGlobals.oDim(avIndex).FreezeDraw
        ' The arrays are emptied before the redraw, so earlier calls leave no keys in them.
        ReDim prgGlobals.oDim(avIndex).CyrazoItemTypeInBlocks(0)
        ReDim prgGlobals.oDim(avIndex).sKeysInBlocks(0)
        ReDim prgGlobals.oDim(avIndex).sParentBlockKeys(0)
        prgGlobals.oDim(avIndex).GetKeysInBlocks = True
        prgGlobals.oDim(avIndex).FreezeDraw = True
        ' Everything is selected for the redraw, and the selection string is erased afterward.
        Call prgGlobals.oModSxd(avIndex).SetAllSelectStr()
        Call prgSxd4.ReDrawSelectedItems(avIndex)
        Call prgGlobals.oModSxd(avIndex).EraseSelStr()
        ' Array assignment shares the oDim arrays with the caller rather than copying them.
        MyCyrazoItemType = prgGlobals.oDim(avIndex).CyrazoItemTypeInBlocks
        sKeys = prgGlobals.oDim(avIndex).sKeysInBlocks
        sParentKeys = prgGlobals.oDim(avIndex).sParentBlockKeys
        ' The flag is cleared before returning, so later redraws do not add to these arrays.
        prgGlobals.oDim(avIndex).GetKeysInBlocks = False
        GetKeyArrInBlocks = LibGen.UboundStrX(sKeys)
        prgGlobals.oDim(avIndex).FreezeDraw = bFreezeDraw

    End Function

End Class

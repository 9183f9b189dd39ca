' Draws repeating fill patterns onto a GDI device context, with each pattern line stamped once per
' tile cell. The same module also decodes fill flag bits, writes the tagged header sections of a
' drawing file, and computes bounds for sets of external line segments, draws them and hit-tests
' them. Smaller helpers work out a paper fit factor and clear a rectangle. The drawing routines
' share per-document helper objects (oMath, oModSxd, oProp and others) selected by an index
' argument, so every call must pass the index of the document it works on.
Option Strict Off
Option Explicit On
Partial Module prgSxd4

    ''' <summary>
    ''' Tiles one pattern over the area from xMin,yMin to xMax,yMax. Tile index ranges are built
    ''' first. Then, for each pattern line, a pen is selected and the line is drawn at every (iX,
    ''' iY) cell. Each pattern point is offset by the cell origin, passed through the
    ''' rotation/scale/origin matrix when one applies, converted to device units, optionally scaled
    ''' by vMat2d, and shifted by the margins. The pen is restored and deleted once per line,
    ''' including when that line is abandoned early.
    ''' </summary>
    Public Sub PlayExCyrazoPat(ByRef hDC As Integer, ByRef sPatName As String, ByRef sPatDescription As String, ByRef avOrgX As Single, ByRef avOrgY As Single, ByRef avDX As Single, ByRef avDY As Single, ByRef lineCount As Integer, ByRef iDType() As Short, ByRef OutColorRGB() As Integer, ByRef OutWidth() As Integer, ByRef OutStyle() As Integer, ByRef InColorRGB() As Integer, ByRef vData() As Object, ByVal xMin As Single, ByVal yMin As Single, ByVal xMax As Single, ByVal yMax As Single, ByRef fStretchXOn As Boolean, ByRef fStretchYOn As Boolean, ByRef xStart As Single, ByRef yStart As Single, ByVal OrgStartX As Single, ByVal OrgStartY As Single, ByRef sAngle As Single, ByRef MagnCoef As Single, ByRef cBakColor As Integer, ByRef cForeColor As Integer, ByRef fIsScale As Boolean, ByRef vMat2d(,) As Single, ByRef LeftMarg As Integer, ByRef TopMarg As Integer, ByRef mIndex As Integer)
        Dim vdescript() As Object
        Dim k As Integer
        Dim x, y, rad As Single
        Dim XX, YY As Integer
        Dim iX, iY As Short
        Dim p_Thickness As Short
        Dim NoMoreCoorY, NoMoreCoorY2 As Short
        Dim HorsetDPix As Integer
        Dim oldhDCPenX, CreateDCPenX As Integer
        Dim ColorelX As Integer
        Dim Halfdpx, Halfdpy As Integer
        Dim oIndex As Integer
        Dim Negative_NoMoreCoorY, Negative_NoMoreCoorx As Short
        Dim NoMorePicy As Integer
        Dim fIsTransf As Boolean
        Dim MatTran(3, 3) As Single, Mxx, Myy As Single
        Dim x0, y0 As Single, CreateBrush As Integer, oldBrush As Integer
        Dim PolyPoints() As modUpgradeFunctions.POINTAPI
        Call LibMath.SwapSingle(xMin, yMin, xMax, yMax)
        p_Thickness = 1
        ' A zero or negative magnification is treated as 1, so the tile-count divisions below
        ' never use a zero step from this factor.
        If (MagnCoef <= 0.0#) Then MagnCoef = 1.0#
        fIsTransf = CreateMat2d(sAngle, MagnCoef, MatTran, mIndex)
        ' The pattern origin is folded into the translation row of the matrix, which is why any
        ' non-zero origin forces the transform on below.
        MatTran(3, 1) = MatTran(3, 1) + OrgStartX
        MatTran(3, 2) = MatTran(3, 2) + OrgStartY
        ' Only a step that is zero on both axes is replaced; a zero step on one axis alone is
        ' kept.
        If (avDX = 0.0#) And (avDY = 0.0#) Then
            avDX = 1.0#
            avDY = 1.0#
        End If
        Mxx = avDX * MagnCoef
        Myy = avDY * MagnCoef
        If (OrgStartX <> 0.0#) Or (OrgStartY <> 0.0#) Then fIsTransf = True
        ' The tile index range is sized from the distance between a corner of the area and the
        ' pattern origin, divided by the scaled tile step, plus one spare tile. For example, if
        ' StrogUpS(rad / Mxx) returns 5, the indices are -6 and 6.
        oMath(mIndex).Distance(xMin, yMin, OrgStartX, OrgStartY, rad)
        NoMoreCoorY = CShort(-Int(StrogUpS(rad / Mxx)) - p_Thickness)
        oMath(mIndex).Distance(xMax, yMax, OrgStartX, OrgStartY, rad)
        NoMoreCoorY2 = CShort(Int(StrogUpS(rad / Mxx)) + p_Thickness)
        ' Makes the range symmetric around zero using the larger magnitude, so the tiling covers
        ' both sides of the origin when the area is rotated.
        If Math.Abs(NoMoreCoorY) > Math.Abs(NoMoreCoorY2) Then
            NoMoreCoorY2 = -NoMoreCoorY
        Else : NoMoreCoorY = -NoMoreCoorY2
        End If
        oMath(mIndex).Distance(xMax, yMin, OrgStartX, OrgStartY, rad)
        Negative_NoMoreCoorY = CShort(-Int(StrogUpS(rad / Myy)) - p_Thickness)
        oMath(mIndex).Distance(xMin, yMax, OrgStartX, OrgStartY, rad)
        Negative_NoMoreCoorx = CShort(Int(StrogUpS(rad / Myy)) + p_Thickness)
        If Math.Abs(Negative_NoMoreCoorY) > Math.Abs(Negative_NoMoreCoorx) Then
            Negative_NoMoreCoorx = -Negative_NoMoreCoorY
        Else : Negative_NoMoreCoorY = -Negative_NoMoreCoorx
        End If
        ' With stretching on, the axis collapses to the single index 1, whose cell offset is (1 -
        ' 1) * step = 0. The pattern is then drawn once at avOrgX/avOrgY.
        If fStretchXOn Then NoMoreCoorY = 1 : NoMoreCoorY2 = 1
        If fStretchYOn Then
            Negative_NoMoreCoorY = 1
            Negative_NoMoreCoorx = 1
        End If
        For oIndex = 1 To lineCount
            ' Coordinates are read from index 1 in x,y pairs, so an upper bound of 0 means the
            ' line has no points and is skipped.
            NoMorePicy = UBound(vData(oIndex), 1)
            ReDim vdescript(NoMorePicy)
            vdescript = vData(oIndex)
            If NoMorePicy <> 0 Then
                ' An outline colour of -1 means use the foreground colour.
                If OutColorRGB(oIndex) <> -1 Then
                    ColorelX = OutColorRGB(oIndex)
                Else : ColorelX = cForeColor
                End If
                ColorelX = GethDCNearestColor(hDC, ColorelX)
                CreateDCPenX = LibApi.CreatePen(OutStyle(oIndex), OutWidth(oIndex), ColorelX)
                oldhDCPenX = CInt(LibApi.SelectObject(hDC, CreateDCPenX))
                For iX = NoMoreCoorY To NoMoreCoorY2
                    For iY = Negative_NoMoreCoorY To Negative_NoMoreCoorx
                        ' Any iDType other than 1, 2 or 3 draws nothing, but the pen is still
                        ' created and released.
                        Select Case iDType(oIndex)
                            Case 1 'to
                                ' An odd upper bound cannot hold whole x,y pairs. The jump
                                ' abandons this line for every remaining tile, not just the
                                ' current one.
                                If (NoMorePicy Mod 2 <> 0) Then GoTo EndPen
                                ' Cell offset is (|i| - 1) * step, keeping the sign of i. For
                                ' example, with avDX = 10, iX = 3 gives +20 and iX = -3 gives -20,
                                ' while iX = 0, 1 and -1 all give 0.
                                x0 = avOrgX + (Math.Abs(iX) - 1) * avDX * Math.Sign(iX)
                                y0 = avOrgY + (Math.Abs(iY) - 1) * avDY * Math.Sign(iY)
                                For k = 1 To NoMorePicy Step 2
                                    x = x0 + vdescript(k)
                                    y = y0 + vdescript(k + 1)
                                    If fIsTransf Then Call LibMath.Transform2xy(x, y, MatTran)
                                    Call oModSxd(mIndex).SxdLngPoint(x, y, XX, YY)
                                    If fIsScale Then Call TransLongXY(XX, YY, vMat2d, mIndex)
                                    XX = XX + LeftMarg : YY = YY + TopMarg
                                    ' Two or more points are drawn as a connected polyline
                                    ' starting with MoveToEx. A single point is drawn as one pixel
                                    ' in the pen colour.
                                    If NoMorePicy > 2 Then
                                        If (k = 1) Then
                                            Call LibApi.MoveToEx(hDC, XX, YY, 0)
                                        Else : Call LibApi.LineTo(hDC, XX, YY)
                                        End If
                                    Else
                                        Call LibApi.SetPixelV(hDC, XX, YY, ColorelX)
                                    End If
                                Next k
                            Case 2 ' fill(to,co)
                                ' A filled polygon needs whole x,y pairs and an explicit fill
                                ' colour; otherwise the rest of this line is skipped for all
                                ' tiles.
                                If (NoMorePicy Mod 2 <> 0 Or InColorRGB(oIndex) = -1) Then GoTo EndPen
                                If (InColorRGB(oIndex) <> -1) Then
                                    ColorelX = GethDCNearestColor(hDC, InColorRGB(oIndex))
                                Else : ColorelX = GethDCNearestColor(hDC, cBakColor)
                                End If
                                ' A new brush is created, selected and deleted for each tile, so
                                ' no GDI brush outlives one Polygon call.
                                CreateBrush = LibApi.CreateSolidBrush(ColorelX)
                                oldBrush = CInt(LibApi.SelectObject(hDC, CreateBrush))
                                ' One POINTAPI per x,y pair, indexed from 0. For example, an upper
                                ' bound of 6 gives three vertices, PolyPoints(0 To 2).
                                ReDim PolyPoints(NoMorePicy / 2 - 1)
                                HorsetDPix = 0
                                x0 = avOrgX + (Math.Abs(iX) - 1) * avDX * Math.Sign(iX)
                                y0 = avOrgY + (Math.Abs(iY) - 1) * avDY * Math.Sign(iY)
                                For k = 1 To NoMorePicy Step 2
                                    x = x0 + vdescript(k)
                                    y = y0 + vdescript(k + 1)
                                    If fIsTransf Then Call LibMath.Transform2xy(x, y, MatTran)
                                    Call oModSxd(mIndex).SxdLngPoint(x, y, XX, YY)
                                    If fIsScale Then Call TransLongXY(XX, YY, vMat2d, mIndex)
                                    XX = XX + LeftMarg : YY = YY + TopMarg
                                    PolyPoints(HorsetDPix).X = XX
                                    PolyPoints(HorsetDPix).Y = YY
                                    HorsetDPix = HorsetDPix + 1
                                Next k
                                ' The polygon is outlined with the line's pen and filled with the
                                ' brush selected above.
                                LibApi.Polygon(hDC, PolyPoints(0), HorsetDPix)
                                Call LibApi.SelectObject(hDC, oldBrush)
                                Call LibApi.DeleteObject(CreateBrush)
                            Case 3 'ci
                                ' Circles fall back to the background colour when no fill colour
                                ' is given.
                                If (InColorRGB(oIndex) <> -1) Then
                                    ColorelX = GethDCNearestColor(hDC, InColorRGB(oIndex))
                                Else : ColorelX = GethDCNearestColor(hDC, cBakColor)
                                End If
                                CreateBrush = LibApi.CreateSolidBrush(ColorelX)
                                oldBrush = CInt(LibApi.SelectObject(hDC, CreateBrush))
                                x0 = avOrgX + (Math.Abs(iX) - 1) * avDX * Math.Sign(iX)
                                y0 = avOrgY + (Math.Abs(iY) - 1) * avDY * Math.Sign(iY)
                                ' Elements 1 and 2 are the centre. Element 3 is the horizontal
                                ' half-size and element 4, when present, the vertical half-size;
                                ' with only three elements the shape is a circle.
                                x = x0 + vdescript(1)
                                y = y0 + vdescript(2)
                                If fIsTransf Then Call LibMath.Transform2xy(x, y, MatTran)
                                Call oModSxd(mIndex).SxdLngPoint(x, y, XX, YY)
                                ' Half-sizes are scaled by the magnification only. The matrix
                                ' moves the centre but does not rotate or scale the radii. A
                                ' half-size that converts to 0 device units is forced to 1, so the
                                ' ellipse is never empty.
                                Halfdpx = CtrlUnitsX(vdescript(3) * MagnCoef, mIndex)
                                If (Halfdpx = 0) Then Halfdpx = 1
                                If (NoMorePicy = 3) Then
                                    Halfdpy = Halfdpx
                                Else
                                    Halfdpy = CtrlUnitsY(vdescript(4) * MagnCoef, mIndex)
                                    If (Halfdpy = 0) Then Halfdpy = 1
                                End If
                                Dim e1 As Integer = XX - Halfdpx
                                Dim e2 As Integer = YY - Halfdpy
                                Dim e3 As Integer = XX + Halfdpx
                                Dim e4 As Integer = YY + Halfdpy
                                ' The optional vMat2d scaling is applied to the two bounding-box
                                ' corners rather than to the centre.
                                If fIsScale Then
                                    Call TransLongXY(e1, e2, vMat2d, mIndex)
                                    Call TransLongXY(e3, e4, vMat2d, mIndex)
                                End If
                                e1 = e1 + LeftMarg : e3 = e3 + LeftMarg
                                e2 = e2 + TopMarg : e4 = e4 + TopMarg
                                Call LibApi.Ellipse(hDC, e1, e2, e3, e4)
                                Call LibApi.SelectObject(hDC, oldBrush)
                                Call LibApi.DeleteObject(CreateBrush)
                        End Select
                    Next iY
                Next iX
EndPen:
                ' Restores the previous pen and deletes this line's pen. It is reached both after
                ' all tiles are drawn and from the early jumps.
                Call LibApi.SelectObject(hDC, oldhDCPenX)
                Call LibApi.DeleteObject(CreateDCPenX)
            End If
        Next oIndex
    End Sub

    ''' <summary>
    ''' Decodes the upper flag bits of a fill: 0x8000 is stretch X, 0x4000 stretch Y, 0x2000
    ''' background, 0x1000 border off and 0x800 polyline. Every output is set on each call, so stale
    ''' values in the caller's variables are overwritten.
    ''' </summary>
    Public Sub DescriptFlags(ByVal FillFlags As Integer, Optional ByRef fStretchXOn As Boolean = False, Optional ByRef fStretchYOn As Boolean = False, Optional ByRef fBackgroundOn As Boolean = False, Optional ByRef fBorderOff As Boolean = False, Optional ByRef fPolylineOn As Boolean = False)
        If (FillFlags And &H8000) <> 0 Then
            fStretchXOn = True
        Else : fStretchXOn = False
        End If
        If (FillFlags And &H4000) <> 0 Then
            fStretchYOn = True
        Else : fStretchYOn = False
        End If
        If (FillFlags And &H2000) <> 0 Then
            fBackgroundOn = True
        Else : fBackgroundOn = False
        End If
        If (FillFlags And &H1000) <> 0 Then
            fBorderOff = True
        Else : fBorderOff = False
        End If
        If (FillFlags And &H800) <> 0 Then
            fPolylineOn = True
        Else : fPolylineOn = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True for every fill type outside 2, 3, 6, 7, 8, 10 and 11. Types 3, 6, 7, 8, 10 and
    ''' 11 return True only when the background bit in lFlags is clear. Type 2 always returns False.
    ''' </summary>
    Public Function IsFilledHatchArea(ByRef ShapeT As CyrazoFill_t) As Boolean
        Dim fBackgrdOn, fBorderOff, fPolylineOn, fStretchYOn, fStretchXOn As Boolean
        If ShapeT.iType <> 2 And ShapeT.iType <> 8 And ShapeT.iType <> 3 And ShapeT.iType <> 7 And ShapeT.iType <> 6 And ShapeT.iType <> 10 And ShapeT.iType <> 11 Then
            IsFilledHatchArea = True
        ElseIf ShapeT.iType <> 2 Then
            Call DescriptFlags(ShapeT.lFlags, fStretchXOn, fStretchYOn, fBackgrdOn, fBorderOff, fPolylineOn)
            If Not fBackgrdOn Then
                IsFilledHatchArea = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the header sections in a fixed order, from STARTHEADER to ENDHEADER, so a reader can
    ''' expect the same sequence. Each section tag ends in Chr(1) when content follows and Chr(0)
    ''' when it is empty. After a writer reports success, tposit is reset to Seek - 1, turning the
    ''' 1-based next-record position into the byte offset already written.
    ''' </summary>
    Public Sub SaveExtraFileData(ByRef thandle As Short, ByRef tposit As Integer, ByRef lExistHandles() As Integer, ByRef lExistXpolylineIDs() As String, ByRef BlockOn As Short, ByRef fHasPic As Boolean, ByRef sBlockPic As String, ByRef mIndex As Integer)
        Dim iEntry As Integer
        ' Any error stops the save and is raised again to the caller, so no later section or
        ' \ENDHEADER is written.
        On Error GoTo errmsg
        PrintStreamX(thandle, tposit, "\STARTHEADER" & Chr(0))

        PrintStreamX(thandle, tposit, "\LINESTYLES" & Chr(1))
        If oProp(mIndex).SaveLineStyles(thandle) Then tposit = Seek(thandle) - 1

        PrintStreamX(thandle, tposit, "\PROPERTIES" & Chr(1))
        If oProp(mIndex).SaveProperties(thandle) Then tposit = Seek(thandle) - 1

        If oMemCoordinate(mIndex).ExistStream Then
            PrintStreamX(thandle, tposit, "\COORDINATES" & Chr(1))
            ' With BlockOn = 0, only the polylines listed in lExistXpolylineIDs are saved;
            ' otherwise all coordinate data is written.
            If BlockOn = 0 Then
                If oMemCoordinate(mIndex).SaveExistXPolylineData(thandle, lExistXpolylineIDs) Then tposit = Seek(thandle) - 1
            Else
                If oMemCoordinate(mIndex).SaveData(thandle) Then tposit = Seek(thandle) - 1
            End If
        Else : PrintStreamX(thandle, tposit, "\COORDINATES" & Chr(0))
        End If

        ' Block definitions are written only when BlockOn is 0; otherwise the section is written
        ' as empty.
        If oMemBLK(mIndex).ExistStream And BlockOn = 0 Then
            PrintStreamX(thandle, tposit, "\BLOCKS" & Chr(1))
            If oMemBLK(mIndex).SaveData(thandle) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\BLOCKS" & Chr(0))
        End If

        ' Picture streams are written only when the caller reports a picture; sBlockPic is passed
        ' to the writer.
        If oMemWMF(mIndex).ExistStream And fHasPic Then
            PrintStreamX(thandle, tposit, "\WMF" & Chr(1))
            If oMemWMF(mIndex).SaveSomeData(thandle, sBlockPic) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\WMF" & Chr(0))
        End If

        If oMemBMP(mIndex).ExistStream And fHasPic Then
            PrintStreamX(thandle, tposit, "\BMP" & Chr(1))
            If oMemBMP(mIndex).SaveSomeData(thandle, sBlockPic) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\BMP" & Chr(0))
        End If

        ' Keys, metafile records and extra data are each saved against lExistHandles, which the
        ' writers receive as the list of handles in use.
        If oHandle(mIndex).oKeys.ExistStream Then
            PrintStreamX(thandle, tposit, "\KEYS" & Chr(1))
            If oHandle(mIndex).oKeys.SaveData(thandle, lExistHandles) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\KEYS" & Chr(0))
        End If

        If oHandle(mIndex).oMetafile.ExistStream Then
            PrintStreamX(thandle, tposit, "\METARECORDS" & Chr(1))
            If oHandle(mIndex).oMetafile.SaveData(thandle, lExistHandles) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\METARECORDS" & Chr(0))
        End If

        If oHandle(mIndex).oExtraData.ExistStream Then
            PrintStreamX(thandle, tposit, "\EXTRADATA" & Chr(1))
            If oHandle(mIndex).oExtraData.SaveData(thandle, lExistHandles) Then tposit = Seek(thandle) - 1
        Else : PrintStreamX(thandle, tposit, "\EXTRADATA" & Chr(0))
        End If

        PrintStreamX(thandle, tposit, "\AVAXPROPERTIES" & Chr(1))
        ' The section holds a leading 2, matching the number of entries that follow, then the
        ' pairs (1, LineStyleScale) and (2, PointRadius). A record number of -1 writes at the
        ' current file position, so a reader must consume the values in this exact order.
        iEntry = 2 : FilePut(thandle, iEntry, -1)
        iEntry = 1 : FilePut(thandle, iEntry, -1) : FilePut(thandle, oProp(mIndex).LineStyleScale, -1)
        iEntry = 2 : FilePut(thandle, iEntry, -1) : FilePut(thandle, oProp(mIndex).PointRadius, -1)
        tposit = Seek(thandle) - 1

        PrintStreamX(thandle, tposit, "\ENDHEADER" & Chr(0))
        Exit Sub
errmsg:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub


    ''' <summary>
    ''' Computes the 3D bounding box of all segments, using both endpoints of each. The min and max
    ''' values start from the first start point. With no segments, the outputs are left untouched
    ''' and False is returned. The x2, y2 and z2 arrays must be at least as long as x1.
    ''' </summary>
    Public Function FindExternalLinesBorders(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Minz As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef Maxz As Single) As Boolean
        Dim limit2, index2 As Integer
        limit2 = UboundSngX(x1)
        If limit2 <> 0 Then
            For index2 = 1 To limit2
                If index2 = 1 Then
                    Minx = x1(1) : Maxx = x1(1)
                    Miny = y1(1) : Maxy = y1(1)
                    Minz = z1(1) : Maxz = z1(1)
                End If
                Call FindMaxMinXYZ(x1(index2), y1(index2), z1(index2), Maxx, Minx, Maxy, Miny, Maxz, Minz)
                Call FindMaxMinXYZ(x2(index2), y2(index2), z2(index2), Maxx, Minx, Maxy, Miny, Maxz, Minz)
            Next
            FindExternalLinesBorders = True
        End If
    End Function

    Public Function DrawCurve(ByRef CurveType As Short, ByRef sCurveData As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef mIndex As Integer) As Boolean
        'Draw a primitive curve. Currently only arcs are implemeted.

        Dim x0, y0, z0, x1, y1, z1, x2, y2, z2, radius, a1, a2 As Single

        ' Nothing is drawn and False is returned unless iStyle is 0.
        If iStyle <> 0 Then Exit Function

        If CurveType = 2 Then
            ' IsCurveArc supplies the centre (x0,y0) and the start (x1,y1) and end (x2,y2) points.
            ' Z values are not used in the drawing.
            If IsCurveArc(sCurveData, x0, y0, z0, x1, y1, z1, x2, y2, z2, mIndex) Then
                oMath(mIndex).Distance(x0, y0, x1, y1, radius)
                ' Angles are measured at the centre towards the start and end points. The radius
                ' comes from the start point only.
                oMath(mIndex).LineInclination(x1, y1, x0, y0, a1)
                oMath(mIndex).LineInclination(x2, y2, x0, y0, a2)
                ' The start point is recomputed from the centre, radius and start angle, so the
                ' point handed to SxdArcEx lies exactly on the arc.
                oMath(mIndex).PolarPoint(x0, y0, radius, a1, x1, y1)
                Call oModSxd(mIndex).SxdArcEx(x0, y0, x1, y1, radius, a1, a2, iClr, iWidth, iStyle)
                Return True
            End If
        End If
    End Function

    Public Sub DrawExternalLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef sProperties() As String, ByRef mIndex As Integer)
        Dim limit2, index2 As Integer
        ' Drawing is suppressed entirely while the dimension object for this document has SkipDraw
        ' set.
        If oDim(mIndex).SkipDraw = True Then Exit Sub
        limit2 = UboundSngX(x1)
        If limit2 <> 0 Then
            For index2 = 1 To limit2
                Call oModSxd(mIndex).SxdLineEx(x1(index2), y1(index2), x2(index2), y2(index2), iClr, iWidth, iStyle)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends each segment that SxdSelectLine reports as hit to the output arrays at the 1-based
    ''' slot cnmint. When the count would pass the capacity mint, the increment is undone and
    ''' collection stops. For example, mint = 3 and cnmint = 3 on a hit gives 4, which is rolled
    ''' back to 3 before exiting.
    ''' </summary>
    Public Sub AddExternalLinesIntersec(ByRef ux1() As Single, ByRef uy1() As Single, ByRef uz1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, ByRef uz2() As Single, ByRef mint As Short, ByRef cnmint As Short, ByRef x1ps() As Single, ByRef y1ps() As Single, ByRef x2ps() As Single, ByRef y2ps() As Single, ByRef myIndex As Integer)
        Dim limit2, index2 As Integer
        Dim xx1, yy1, xx2, yy2 As Single
        limit2 = UboundSngX(ux1)
        For index2 = 1 To limit2
            xx1 = ux1(index2) : yy1 = uy1(index2) : xx2 = ux2(index2) : yy2 = uy2(index2)
            If oModSxd(myIndex).SxdSelectLine(xx1, yy1, xx2, yy2, 0) Then
                cnmint = cnmint + 1
                If cnmint > mint Then
                    cnmint = cnmint - 1 : Exit Sub
                Else : Call Equal4Single(x1ps(cnmint), y1ps(cnmint), x2ps(cnmint), y2ps(cnmint), xx1, yy1, xx2, yy2)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Hit-tests the segments in one of two modes. With inWinSelOn = 0, the first hit sets
    ''' SelSubItem to its 1-based index and returns True. With inWinSelOn = 1, every segment must be
    ''' hit: any miss returns False, and all hits return True with SelSubItem 0. An empty list
    ''' returns True in mode 1 and False in mode 0, and any other mode value returns False.
    ''' </summary>
    Public Function SelectExternalLines(ByRef eselx1m As Single, ByRef esely1m As Single, ByRef eselx2m As Single, ByRef esely2m As Single, ByRef inWinSelOn As Short, ByRef ux1() As Single, ByRef uy1() As Single, ByRef uz1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, ByRef uz2() As Single, ByRef SelSubItem As Integer, ByRef mIndex As Integer) As Boolean
        Dim limit2, index2 As Integer
        Dim xx1, yy1, xx2, yy2 As Single
        SelSubItem = 0
        limit2 = UboundSngX(ux1)
        For index2 = 1 To limit2
            xx1 = ux1(index2) : yy1 = uy1(index2) : xx2 = ux2(index2) : yy2 = uy2(index2)
            If oModSxd(mIndex).SxdSelectLine(xx1, yy1, xx2, yy2, 0) Then
                If inWinSelOn = 0 Then
                    SelSubItem = index2
                    SelectExternalLines = True
                    Exit For
                End If
            Else
                If inWinSelOn = 1 Then Exit Function
            End If
        Next
        If inWinSelOn = 1 Then
            SelSubItem = 0 : SelectExternalLines = True
        End If

    End Function


    ''' <summary>
    ''' Returns the scale that fits a dDx by dDy extent onto the paper by taking the smaller axis
    ''' ratio, with a further correction when the other axis would still overflow. Any zero input
    ''' returns 0. For example, paper 200 by 100 and extent 50 by 50 give f1 = 4 and f2 = 2; 2 is
    ''' chosen because 2 * 50 = 100 does not exceed 200.
    ''' </summary>
    Public Function ExtendFactor(ByRef PaperDx As Single, ByRef PaperDy As Single, ByRef dDx As Single, ByRef dDy As Single) As Single
        Dim f1, f2, f3 As Single
        If Not (dDx = 0 Or dDy = 0) AndAlso Not (PaperDx = 0 Or PaperDy = 0) Then
            f1 = PaperDx / dDx : f2 = PaperDy / dDy
            If f1 < f2 Then
                f3 = f1
                If f3 * dDy > PaperDy Then f3 = (f1 * PaperDx / PaperDy)
            Else
                f3 = f2
                If f3 * dDx > PaperDx Then f3 = (f2 * PaperDy / PaperDx)
            End If
            ExtendFactor = f3
        End If
    End Function

    ''' <summary>
    ''' Fills the rectangle with the device's nearest match to crColor and reports whether FillRect
    ''' succeeded. A zero hDC returns False without drawing. The brush is deselected and deleted
    ''' before returning.
    ''' </summary>
    Public Function ClearRect(ByRef hDC As Integer, ByRef crColor As Color, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer) As Boolean
        Dim hBrush, hOld, lRc As Integer
        Dim r1 As Win.RECT
        If (hDC <> 0) Then
            hBrush = LibApi.CreateSolidBrush(GethDCNearestColor(hDC, System.Drawing.ColorTranslator.ToOle(crColor)))
            hOld = CInt(LibApi.SelectObject(hDC, hBrush))
            ' Right and bottom are computed as left plus width and top plus height.
            r1.Top = lTop : r1.Left = lLeft : r1.Right = lLeft + lWidth : r1.Bottom = lTop + lHeight
            lRc = LibApi.FillRect(hDC, r1, hBrush)
            Call LibApi.SelectObject(hDC, hOld)
            Call LibApi.DeleteObject(hBrush) : hBrush = 0
            'The FillRect() function fills a rectangle by using the specified brush.
            'The function includes the left and top borders, but excludes the right and bottom borders of the rectangle.
            If (lRc <> 0) Then ClearRect = True
        End If
    End Function
End Module

' Finds the automatic object-snap point nearest the mouse, and handles mouse moves, region drags,
' pans and dynamic zooms for the cCyrazo control. FindOsnapPoint converts the cursor to drawing
' units and filters the snap objects from oPropC.oAutoOSnap to those whose bounds touch a square
' approach window. It first gathers every pairwise intersection, then scans each object for the
' snap types enabled in the AutoOSnap mask, keeps the closest candidate in AutoOsnapX/AutoOsnapY
' and places the Shape1 marker there. cCyrazo_MouseMove calls it on each move while AutoOSnap is
' nonzero, then moves the dragged region or pans, using the state that DragStart records
' (fDragStart, DragStartX/Y, RelDragX/Y, DragPoint). DragEnd and CancelDrag finish that state, so
' DragStart must run before either of them can do anything.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Cyrazo.acDim
Imports Cyrazo.acEnt
Imports Cyrazo.avApi
Imports Cyrazo.avColor
Imports Cyrazo.avControls
Imports Cyrazo.avDb
Imports Cyrazo.avEntDxf
Imports Cyrazo.avExtra
Imports Cyrazo.avLayer
Imports Cyrazo.avMath
Imports Cyrazo.avObj
Imports Cyrazo.avOsnap
Imports Cyrazo.avPalette
Imports Cyrazo.avStyle
Imports Cyrazo.avTools
Imports Cyrazo.avUcs
Imports Cyrazo.avBlk
Imports Cyrazo.avDim
Imports Cyrazo.avLtype
Imports Cyrazo.avPrpty
Imports Cyrazo.avTemplt
Imports Cyrazo.avWks
Imports Cyrazo.avapP
Imports Cyrazo.avExport
Imports Cyrazo.avImport
Imports Cyrazo.avMaterial
Imports Cyrazo.mdlToolTip

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns True only when a candidate lies within the approach distance at a nonzero distance
    ''' and the AutoOSnapType handler did not cancel it. Each enabled check compares its candidate
    ''' with the best so far using &gt;=, so on a tie the later check wins. AutoOsnapX/AutoOsnapY
    ''' are written during the scan even when the function ends up returning False.
    ''' </summary>
    Private Function FindOsnapPoint(ByVal xL As Int32, ByVal yL As Int32) As Boolean
        Dim Dist As Single
        Dim Dist1 As Single
        Dim OSnapX As Single
        Dim OSnapY As Single
        Dim OSnapX1 As Single
        Dim OSnapY1 As Single
        Dim CenterX As Single
        Dim CenterY As Single
        Dim Polyon As Single
        Dim i2 As Int32
        Dim fRadial As Boolean
        Dim i1 As Int32
        Dim NumOfIntersectedPoints As Int32
        Dim oGeo As cGeometry
        Dim ApproachInPixels As Int32
        Dim ApproachMinX As Single
        Dim ApproachMaxX As Single
        Dim ApproachMinY As Single
        Dim ApproachMaxY As Single
        Dim OsnapObjects() As OsnapObject
        Dim NumOfOsnapObjects As Int32
        Dim eAutoOSnapType As CyrazoOSnapType
        Dim xIntersect() As Single
        Dim yIntersect() As Single
        Dim iPointCode As Int16
        Dim PointOn As Single
        Dim gx1 As Single
        Dim gy1 As Single
        Dim fCanceled As Boolean
        Dim iTTP As Int16
        Dim i4 As Int32
        Dim NumOfEllipseIntersections As Int32
        Dim xEllipseIntPoints() As Single
        Dim yEllipseIntPoints() As Single
        Dim BoundMgr(3, 3) As Single
        Dim m_DrawUnitsY As Single
        Dim m_DrawUnitsX As Single
        Dim xtx As Single
        Dim ytx As Single
        Dim PurgeClass As Int16
        Dim PurgeEnt As Int16
        Dim IsBlk As Int16
        Dim IsLayer As Int16
        Dim IsDimStyle As Int16
        Dim IsLtype As Int16
        Dim IsMaterial As Int16
        Dim IsNamedView As Int16
        Dim IsPpu As Int16
        Dim IsTextStyle As Int16
        Dim IsUcs As Int16
        Dim IsView As Int16
        Dim IsViewPort As Int16
        Dim IsSym As Int16
        Dim IsDim As Int16
        Dim IsImage As Int16

        ' Every early exit below leaves this False, so callers see "no snap" when the guards fail.
        FindOsnapPoint = False

        ' This is the snap radius in screen pixels. It is converted to drawing units below, after
        ' the guards have passed.
        ApproachInPixels = oPropC.AutoOSnapApproachInPixels

        ' AutoOSnap is a bit mask of CyrazoOSnapType flags, so zero means no snap type is
        ' enabled and nothing is searched.
        If oPropC.AutoOSnap = 0 Then Exit Function

        IsBlk = 0
        IsLayer = 0
        IsDimStyle = 0
        IsLtype = 0
        IsMaterial = 0
        IsNamedView = 0
        IsTextStyle = 0
        IsUcs = 0
        IsView = 0
        IsViewPort = 0
        IsSym = 0
        IsDim = 0
        IsImage = 0

        ' GetCyrazoStatus fills the purge and item-kind flags through its arguments. A False
        ' return ends the search with no snap.
        If Not GetCyrazoStatus(PurgeClass, IsBlk, IsLayer, IsDimStyle, IsLtype, IsMaterial, IsNamedView, IsPpu, IsTextStyle, _
        IsUcs, IsView, IsViewPort, IsSym, IsDim, IsImage, PurgeEnt) Then Exit Function

        ' The search runs only when at least one of IsPpu or PurgeEnt, filled by
        ' GetCyrazoStatus, is nonzero.
        If Not (IsPpu <> 0 Or PurgeEnt <> 0) Then Exit Function

        ' A nonzero PurgeClass also stops the search before any geometry is touched.
        If CBool(PurgeClass) Then Exit Function

        ' From here on, a failing statement, such as an index past the end of an array, does not
        ' raise. Execution simply moves on to the next statement.
        On Error Resume Next

        ' Supplies the ellipse intersection routines used by the pair loop and by the ellipse
        ' "nearest" check.
        oGeo = New cGeometry

        ' OSnapX/OSnapY hold the cursor in the same coordinates as the snap objects. Every
        ' distance below is measured from this point.
        LongToSingle(xL, yL, OSnapX, OSnapY)

        ' The pixel radius becomes a drawing-unit half-width. For example, if DrawUnitsX returns
        ' 0.5 with the cursor at (10, 20), the window is x 9.5..10.5.
        m_DrawUnitsX = oModSxdC.DrawUnitsX(ApproachInPixels)
        ApproachMinX = OSnapX - m_DrawUnitsX
        ApproachMaxX = OSnapX + m_DrawUnitsX

        ' The Y half-width reuses the X value, so the window is square. Dist is later compared
        ' with m_DrawUnitsX alone.
        m_DrawUnitsY = m_DrawUnitsX
        ApproachMinY = OSnapY - m_DrawUnitsY
        ApproachMaxY = OSnapY + m_DrawUnitsY

        ' The scan works on a copy of the snap-object list. Indices run from 1 to
        ' m_MaxOsnapObjects, so slot 0 is never read.
        OsnapObjects = CType(VB6.CopyArray(oPropC.oAutoOSnap.GetOSnapObjects), OsnapObject())

        ' This large starting value lets the first candidate always win. If nothing is found, it
        ' also fails the final Dist <= m_DrawUnitsX test.
        Dist = 1000000000.0#

        '**************************** intersection point *****************************************************

        If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Intersection_o) Then

            ' Starts with room for 1500 points. The count is incremented before each store, so
            ' index 0 stays unused and the first point goes to index 1.
            ReDim xIntersect(1500)
            ReDim yIntersect(1500)
            NumOfIntersectedPoints = 0

            ' Visits each unordered pair once, with i1 < i2. Only line-line, ellipse-ellipse and
            ' line-ellipse pairs yield points; pairs that include a Point_i object add nothing.
            For i1 = 1 To oPropC.oAutoOSnap.m_MaxOsnapObjects - 1

                ' Bounding-box rejection: an object whose min/max box does not overlap the
                ' approach window cannot add a nearby intersection.
                If OsnapObjects(i1).minX > ApproachMaxX Or OsnapObjects(i1).maxX < ApproachMinX Then GoTo ContinueFor11
                If OsnapObjects(i1).minY > ApproachMaxY Or OsnapObjects(i1).maxY < ApproachMinY Then GoTo ContinueFor11

                For i2 = i1 + 1 To oPropC.oAutoOSnap.m_MaxOsnapObjects

                    ' Both members of a pair must overlap the window before any intersection is
                    ' computed.
                    If OsnapObjects(i2).minX > ApproachMaxX Or OsnapObjects(i2).maxX < ApproachMinX Then GoTo ContinueFor21
                    If OsnapObjects(i2).minY > ApproachMaxY Or OsnapObjects(i2).maxY < ApproachMinY Then GoTo ContinueFor21

                    If OsnapObjects(i1).ObjectType = CyrazoItemType.Line_i And OsnapObjects(i2).ObjectType = CyrazoItemType.Line_i Then

                        iPointCode = 0

                        If oMathC.InterSectLines(OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).x2, OsnapObjects(i1).y2, _
                        OsnapObjects(i2).x1, OsnapObjects(i2).y1, OsnapObjects(i2).x2, OsnapObjects(i2).y2, xtx, ytx, iPointCode) Then

                            ' Only results that InterSectLines reports with iPointCode 2 are
                            ' stored. Results with any other code are dropped.
                            If iPointCode = 2 Then
                                NumOfIntersectedPoints = NumOfIntersectedPoints + 1

                                ' Past the initial 1500 slots, the arrays grow by exactly one
                                ' element for each further point.
                                If NumOfIntersectedPoints > 1500 Then
                                    ReDim Preserve xIntersect(NumOfIntersectedPoints)
                                    ReDim Preserve yIntersect(NumOfIntersectedPoints)
                                End If

                                xIntersect(NumOfIntersectedPoints) = xtx
                                yIntersect(NumOfIntersectedPoints) = ytx
                            End If

                        End If

                    ElseIf OsnapObjects(i1).ObjectType = CyrazoItemType.Ellipse_i And OsnapObjects(i2).ObjectType = CyrazoItemType.Ellipse_i Then

                        ' The routine returns the number of points it found and fills the two
                        ' arrays, which are read from index 1 up to that count.
                        NumOfEllipseIntersections = oGeo.EllipseToEllipseIntersection(OsnapObjects(i1).x1, OsnapObjects(i1).y1, _
                        OsnapObjects(i1).aR, OsnapObjects(i1).bR, OsnapObjects(i1).Angle, OsnapObjects(i2).x1, OsnapObjects(i2).y1, _
                        OsnapObjects(i2).aR, OsnapObjects(i2).bR, OsnapObjects(i2).Angle, xEllipseIntPoints, yEllipseIntPoints)

                        For i4 = 1 To NumOfEllipseIntersections
                            NumOfIntersectedPoints = NumOfIntersectedPoints + 1

                            If NumOfIntersectedPoints > 1500 Then
                                ReDim Preserve xIntersect(NumOfIntersectedPoints)
                                ReDim Preserve yIntersect(NumOfIntersectedPoints)
                            End If

                            xIntersect(NumOfIntersectedPoints) = xEllipseIntPoints(i4)
                            yIntersect(NumOfIntersectedPoints) = yEllipseIntPoints(i4)

                        Next

                    ElseIf OsnapObjects(i1).ObjectType = CyrazoItemType.Line_i And OsnapObjects(i2).ObjectType = CyrazoItemType.Ellipse_i Then

                        fRadial = True

                        ' The line's two endpoints come first, then the ellipse's centre, radii
                        ' and angle. fRadial is set to True before each call.
                        NumOfEllipseIntersections = oGeo.LineToEllipseIntersection(OsnapObjects(i1).x1, _
                        OsnapObjects(i1).y1, OsnapObjects(i1).x2, OsnapObjects(i1).y2, _
                        OsnapObjects(i2).x1, OsnapObjects(i2).y1, OsnapObjects(i2).aR, OsnapObjects(i2).bR, OsnapObjects(i2).Angle, fRadial, _
                        xEllipseIntPoints, yEllipseIntPoints)

                        For i4 = 1 To NumOfEllipseIntersections
                            NumOfIntersectedPoints = NumOfIntersectedPoints + 1

                            If NumOfIntersectedPoints > 1500 Then
                                ReDim Preserve xIntersect(NumOfIntersectedPoints)
                                ReDim Preserve yIntersect(NumOfIntersectedPoints)
                            End If

                            xIntersect(NumOfIntersectedPoints) = xEllipseIntPoints(i4)
                            yIntersect(NumOfIntersectedPoints) = yEllipseIntPoints(i4)

                        Next

                    ElseIf OsnapObjects(i1).ObjectType = CyrazoItemType.Ellipse_i And OsnapObjects(i2).ObjectType = CyrazoItemType.Line_i Then

                        fRadial = True

                        ' Mirror of the previous case with i1 and i2 swapped, so the line is
                        ' always the first argument group.
                        NumOfEllipseIntersections = oGeo.LineToEllipseIntersection(OsnapObjects(i2).x1, _
                        OsnapObjects(i2).y1, OsnapObjects(i2).x2, OsnapObjects(i2).y2, _
                        OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).aR, OsnapObjects(i1).bR, OsnapObjects(i1).Angle, fRadial, _
                        xEllipseIntPoints, yEllipseIntPoints)

                        For i4 = 1 To NumOfEllipseIntersections
                            NumOfIntersectedPoints = NumOfIntersectedPoints + 1

                            If NumOfIntersectedPoints > 1500 Then
                                ReDim Preserve xIntersect(NumOfIntersectedPoints)
                                ReDim Preserve yIntersect(NumOfIntersectedPoints)
                            End If

                            xIntersect(NumOfIntersectedPoints) = xEllipseIntPoints(i4)
                            yIntersect(NumOfIntersectedPoints) = yEllipseIntPoints(i4)

                        Next

                    End If
ContinueFor21:
                Next
ContinueFor11:
            Next

            ' Trims both arrays to the final count. With zero points only index 0 remains, and the
            ' intersection scan below runs no iterations.
            ReDim Preserve xIntersect(NumOfIntersectedPoints)
            ReDim Preserve yIntersect(NumOfIntersectedPoints)

        End If

        ' This scan includes the last object, which the pair loop's outer index stops one short
        ' of.
        NumOfOsnapObjects = oPropC.oAutoOSnap.m_MaxOsnapObjects

        ' Each object that passes the window test is handled by its ObjectType. Other types pass
        ' through without adding a candidate.
        For i1 = 1 To NumOfOsnapObjects

            If OsnapObjects(i1).minX > ApproachMaxX Or OsnapObjects(i1).maxX < ApproachMinX Then GoTo ContinueFor1
            If OsnapObjects(i1).minY > ApproachMaxY Or OsnapObjects(i1).maxY < ApproachMinY Then GoTo ContinueFor1

            If OsnapObjects(i1).ObjectType = CyrazoItemType.Line_i Then

                '************************ nearest object project point ***********************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Nearest_o) Then
                    ' Projects the cursor onto the line through the segment's endpoints.
                    ' CheckPointOnLine then decides whether that foot falls on the segment.
                    oMathC.VertFromPointToLine(OSnapX, OSnapY, CSng(OsnapObjects(i1).x1), CSng(OsnapObjects(i1).y1), _
                        CSng(OsnapObjects(i1).x2), CSng(OsnapObjects(i1).y2), CenterX, CenterY)

                    PointOn = 0
                    oMathC.CheckPointOnLine(OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).x2, OsnapObjects(i1).y2, _
                        CenterX, CenterY, PointOn)

                    ' The projection counts only when PointOn comes back as 1. Otherwise no
                    ' Nearest_o candidate is taken from this line.
                    If PointOn = 1 Then

                        Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                        ' Because of >=, an equal distance replaces the best so far. If the
                        ' projection lands exactly on an endpoint, the endpoint check that follows
                        ' relabels that same spot as Endpoint_o.
                        If Dist >= Dist1 Then
                            Dist = Dist1

                            oPropC.oAutoOSnap.AutoOsnapX = CenterX
                            oPropC.oAutoOSnap.AutoOsnapY = CenterY
                            eAutoOSnapType = CyrazoOSnapType.Nearest_o
                        End If
                    End If

                End If

                '************************ endPoint of object *********************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Endpoint_o) Then

                    ' Both endpoints are tested in turn. The closer one wins, or the second one if
                    ' the distances are equal.
                    Dist1 = CSng(Math.Sqrt(((OSnapX - OsnapObjects(i1).x1) ^ 2) + ((OSnapY - OsnapObjects(i1).y1) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = OsnapObjects(i1).x1
                        oPropC.oAutoOSnap.AutoOsnapY = OsnapObjects(i1).y1
                        eAutoOSnapType = CyrazoOSnapType.Endpoint_o
                    End If

                    Dist1 = CSng(Math.Sqrt(((OSnapX - OsnapObjects(i1).x2) ^ 2) + ((OSnapY - OsnapObjects(i1).y2) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = OsnapObjects(i1).x2
                        oPropC.oAutoOSnap.AutoOsnapY = OsnapObjects(i1).y2
                        eAutoOSnapType = CyrazoOSnapType.Endpoint_o
                    End If

                End If


                '********************** midPoint of object ***********************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Midpoint_o) Then
                    ' LineCenter gives the segment's midpoint, which competes like any other
                    ' candidate.
                    oMathC.LineCenter(OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).x2, OsnapObjects(i1).y2, CenterX, CenterY)

                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Midpoint_o
                    End If

                End If

                '************************** intersection points ******************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Intersection_o) Then

                    ' The intersection list is compared inside the line branch. It is therefore
                    ' considered only while a nearby Line_i object is processed, and once for each
                    ' such object.
                    For i2 = 1 To NumOfIntersectedPoints

                        Dist1 = CSng(Math.Sqrt(((OSnapX - xIntersect(i2)) ^ 2) + ((OSnapY - yIntersect(i2)) ^ 2)))

                        If Dist >= Dist1 Then
                            Dist = Dist1
                            oPropC.oAutoOSnap.AutoOsnapX = xIntersect(i2)
                            oPropC.oAutoOSnap.AutoOsnapY = yIntersect(i2)
                            eAutoOSnapType = CyrazoOSnapType.Intersection_o
                        End If

                    Next
                End If

                '**************************** perpendicular object *************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Perpendicular_o) Then

                    ' Perpendicular snapping needs the start point of the line being drawn. The
                    ' foot is dropped from that start point, not from the cursor, but distance is
                    ' still measured from the cursor.
                    If GetLineStartPoint(OSnapX1, OSnapY1, Polyon) Then

                        oMathC.VertFromPointToLine(OSnapX1, OSnapY1, CSng(OsnapObjects(i1).x1), CSng(OsnapObjects(i1).y1), _
                            CSng(OsnapObjects(i1).x2), CSng(OsnapObjects(i1).y2), CenterX, CenterY)

                        PointOn = 0
                        oMathC.CheckPointOnLine(OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).x2, OsnapObjects(i1).y2, _
                            CenterX, CenterY, PointOn)

                        If PointOn = 1 Then

                            ' The perpendicular foot counts only if it falls on the segment
                            ' (PointOn = 1).
                            Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                            If Dist >= Dist1 Then
                                Dist = Dist1
                                oPropC.oAutoOSnap.AutoOsnapX = CenterX
                                oPropC.oAutoOSnap.AutoOsnapY = CenterY
                                eAutoOSnapType = CyrazoOSnapType.Perpendicular_o
                            End If
                        End If
                    End If
                End If

            ElseIf OsnapObjects(i1).ObjectType = CyrazoItemType.Point_i Then

                '********************** node of point *********************************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Node_o) Then

                    gx1 = OsnapObjects(i1).x1
                    gy1 = OsnapObjects(i1).y1

                    Dist1 = CSng(Math.Sqrt(((OSnapX - gx1) ^ 2) + ((OSnapY - gy1) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = gx1
                        oPropC.oAutoOSnap.AutoOsnapY = gy1
                        eAutoOSnapType = CyrazoOSnapType.Node_o
                    End If

                End If

            ElseIf OsnapObjects(i1).ObjectType = CyrazoItemType.Ellipse_i Then

                ' quadrant midpoint ***********************************************************************
                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Quadrant_o) Then

                    ' A rotation about the ellipse centre (x1, y1) by Angle is built only for
                    ' rotated ellipses. Unrotated ones skip every transform below.
                    If OsnapObjects(i1).Angle <> 0 Then
                        oMathC.MATidn(BoundMgr)
                        oMathC.Rot2dMat(OsnapObjects(i1).Angle, OsnapObjects(i1).x1, OsnapObjects(i1).y1, 0, BoundMgr)
                    End If

                    ' The four quadrant points are made in the unrotated frame, then rotated. For
                    ' centre (0,0), aR 4, bR 2 and Angle 0, they are (-4,0), (0,2), (4,0) and
                    ' (0,-2) in that order.
                    CenterX = OsnapObjects(i1).x1 - OsnapObjects(i1).aR

                    CenterY = OsnapObjects(i1).y1

                    If OsnapObjects(i1).Angle <> 0 Then
                        oMathC.Transform2xy(CenterX, CenterY, BoundMgr)
                    End If


                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Quadrant_o
                    End If

                    CenterX = OsnapObjects(i1).x1

                    CenterY = OsnapObjects(i1).y1 + OsnapObjects(i1).bR

                    If OsnapObjects(i1).Angle <> 0 Then
                        oMathC.Transform2xy(CenterX, CenterY, BoundMgr)
                    End If

                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Quadrant_o
                    End If

                    CenterX = OsnapObjects(i1).x1 + OsnapObjects(i1).aR

                    CenterY = OsnapObjects(i1).y1

                    If OsnapObjects(i1).Angle <> 0 Then
                        oMathC.Transform2xy(CenterX, CenterY, BoundMgr)
                    End If

                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Quadrant_o
                    End If

                    CenterX = OsnapObjects(i1).x1

                    CenterY = OsnapObjects(i1).y1 - OsnapObjects(i1).bR

                    If OsnapObjects(i1).Angle <> 0 Then
                        oMathC.Transform2xy(CenterX, CenterY, BoundMgr)
                    End If

                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Quadrant_o
                    End If

                End If

                '**************************** tangent object *************************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Tangent_o) Then

                    ' Tangent snapping also needs the current line's start point.
                    ' TangetFromPointToCircle works from there with the ellipse's centre and both
                    ' radii.
                    If GetLineStartPoint(OSnapX1, OSnapY1, Polyon) Then

                        iTTP = 0

                        oMathC.TangetFromPointToCircle(OSnapX1, OSnapY1, CSng(OsnapObjects(i1).x1), CSng(OsnapObjects(i1).y1), _
                        CSng(OsnapObjects(i1).aR), CSng(OsnapObjects(i1).bR), CenterX, CenterY, iTTP)

                        ' A tangent point is used only when iTTP comes back as 1.
                        If iTTP = 1 Then

                            Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                            If Dist >= Dist1 Then
                                Dist = Dist1
                                oPropC.oAutoOSnap.AutoOsnapX = CenterX
                                oPropC.oAutoOSnap.AutoOsnapY = CenterY
                                eAutoOSnapType = CyrazoOSnapType.Tangent_o
                            End If
                        End If
                    End If
                End If


                '************************ center of circle or ellipse **********************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Midpoint_o) Then
                    ' The Midpoint_o flag also enables snapping to the centre of an ellipse.
                    CenterX = OsnapObjects(i1).x1
                    CenterY = OsnapObjects(i1).y1

                    Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                    If Dist >= Dist1 Then
                        Dist = Dist1
                        oPropC.oAutoOSnap.AutoOsnapX = CenterX
                        oPropC.oAutoOSnap.AutoOsnapY = CenterY
                        eAutoOSnapType = CyrazoOSnapType.Midpoint_o
                    End If
                End If

                '************************ nearest object project point ***********************************

                If CBool(oPropC.AutoOSnap And CyrazoOSnapType.Nearest_o) Then

                    ' For ellipses, "nearest" intersects the line through the cursor and the
                    ' current start point with the ellipse, passing False for fRadial. With no
                    ' start point, no nearest candidate comes from an ellipse.
                    If GetLineStartPoint(OSnapX1, OSnapY1, Polyon) Then

                        NumOfEllipseIntersections = oGeo.LineToEllipseIntersection(OSnapX, OSnapY, OSnapX1, OSnapY1, _
                         OsnapObjects(i1).x1, OsnapObjects(i1).y1, OsnapObjects(i1).aR, OsnapObjects(i1).bR, _
                         OsnapObjects(i1).Angle, False, xEllipseIntPoints, yEllipseIntPoints)

                        For i4 = 1 To NumOfEllipseIntersections
                            CenterX = xEllipseIntPoints(i4)
                            CenterY = yEllipseIntPoints(i4)

                            Dist1 = CSng(Math.Sqrt(((OSnapX - CenterX) ^ 2) + ((OSnapY - CenterY) ^ 2)))

                            If Dist >= Dist1 Then
                                Dist = Dist1
                                oPropC.oAutoOSnap.AutoOsnapX = CenterX
                                oPropC.oAutoOSnap.AutoOsnapY = CenterY
                                eAutoOSnapType = CyrazoOSnapType.Nearest_o
                            End If
                        Next
                    End If

                End If

            End If
ContinueFor1:
        Next

        ' If the winning point equals the current line's start point, the marker is hidden and the
        ' function returns False without raising the event.
        If GetLineStartPoint(OSnapX1, OSnapY1, Polyon) Then
            If OSnapX1 = oPropC.oAutoOSnap.AutoOsnapX And OSnapY1 = oPropC.oAutoOSnap.AutoOsnapY Then
                Shape1.Visible = False
                oPropC.oAutoOSnap.AutoOSnapVisible = False
                GoTo Finish_i
            End If
        End If

        ' A snap is accepted only within the window's half-width and at a distance above zero. A
        ' cursor lying exactly on a candidate, or the untouched 1e9 starting value, therefore both
        ' give no snap.
        If Dist <= m_DrawUnitsX And Dist > 0 Then

            ' The handler may change the snap type and coordinates or cancel. The values are read
            ' back before anything is drawn.
            Dim _e As New AutoOSnapTypeEventArgs(eAutoOSnapType, oPropC.oAutoOSnap.AutoOsnapX, oPropC.oAutoOSnap.AutoOsnapY, False)
            RaiseEvent AutoOSnapType(Me, _e)
            fCanceled = _e.fCancel
            eAutoOSnapType = _e.OSnapType
            oPropC.oAutoOSnap.AutoOsnapX = _e.x
            oPropC.oAutoOSnap.AutoOsnapY = _e.y

            If Not fCanceled Then
                ' Converts the possibly edited drawing point back to pixels in xL/yL. These are
                ' used only to position the marker.
                SingleToLong(oPropC.oAutoOSnap.AutoOsnapX, oPropC.oAutoOSnap.AutoOsnapY, xL, yL)

                ' The marker is a circle whose diameter is twice the configured pixel radius,
                ' centred on the snap pixel by the Left/Top offsets.
                Shape1.Width = 2 * oPropC.AutoOSnapCircleRadiusInPixels
                Shape1.Height = 2 * oPropC.AutoOSnapCircleRadiusInPixels

                Shape1.Visible = True
                oPropC.oAutoOSnap.AutoOSnapVisible = True

                Shape1.Left = CInt(xL - (Shape1.Width / 2))
                Shape1.Top = CInt(yL - (Shape1.Height / 2))

                Dim vbColor As Color
                ' Each snap type gets the QBColor of its enum value. If that matches the control's
                ' back colour in OLE form, the bitwise complement is used so the marker stays
                ' visible.
                If QBColor(CInt(eAutoOSnapType)) <> ColorTranslator.ToOle(Me.BackColor) Then
                    vbColor = Color.FromArgb(QBColor(CInt(eAutoOSnapType)))
                Else
                    vbColor = Color.FromArgb(Not (QBColor(CInt(eAutoOSnapType))))
                End If
                ' Rebuilding from R, G and B alone makes the colour fully opaque, whatever high
                ' byte the FromArgb(Integer) value carried.
                vbColor = Color.FromArgb(CInt(vbColor.R), CInt(vbColor.G), CInt(vbColor.B))
                Shape1.ShapeFillColor = vbColor

                FindOsnapPoint = True
            Else
                Shape1.Visible = False
                oPropC.oAutoOSnap.AutoOSnapVisible = False
            End If
        Else
            Shape1.Visible = False
            oPropC.oAutoOSnap.AutoOSnapVisible = False
        End If
Finish_i:

        If oGeo IsNot Nothing Then
            oGeo = New cGeometry
        End If

    End Function

    ''' <summary>
    ''' Runs on every mouse move. It serves the control's own UI items first, raises OnMouseMove
    ''' otherwise, updates the snap marker, and then drives pan, dynamic zoom or region dragging
    ''' while fDragStart is set.
    ''' </summary>
    Private Sub cCyrazo_MouseMove(ByVal eventSender As Object, ByVal eventArgs As MouseEventArgs) Handles Me.MouseMove
        Dim Button As Int16
        Dim Shift As Int16
        Dim x As Single
        Dim y As Single
        Dim _x As Int32
        Dim ControlType As CyrazoControlType
        Dim WorkspaceId As Int32
        Dim CyrazoId As Int32
        Dim Name As String
        Dim ToolTip As String
        Dim Status As CyrazoControlStatus
        Dim Text As String
        Dim returnValue As Boolean

        ' MouseButtons flags divided by &H100000 give small codes: Left 1, Right 2, Middle 4.
        ' Combinations add up, so Left plus Right gives 3.
        Button = CType(eventArgs.Button \ &H100000, Short) 'bit 21,22,23 or x100000,x200000,x400000

        Shift = CType(Control.ModifierKeys \ D_ScrollMax, Short)  'bit 16,17,18 or x10000,x20000,x40000

        x = CSng(eventArgs.X)
        y = CSng(eventArgs.Y)

        SetIndex()

        ' A paused mouse exits before fMouseWasMoving is set, so such moves leave no trace.
        If oDimC.PauseMouseMove Then Exit Sub

        fMouseWasMoving = True

        ' With no button held, any earlier drag flag is cleared, even if the release was never
        ' seen.
        If Button = 0 Then oDimC.MouseIsDraging = False

        ' A positive result is the index of the control under the cursor. That control's events
        ' are raised instead of OnMouseMove.
        _x = oCyrazoC.MouseInControl()

        If _x > 0 Then
            oAvControlsC.GetControl(_x, ControlType, WorkspaceId, CyrazoId, Name, ToolTip, Status)

            ' bControlEventOn is True only while a control event handler runs, and is reset right
            ' after each one.
            bControlEventOn = True

            RaiseEvent CyrazoControlMouseMove(ControlType, WorkspaceId, CyrazoId, Name, ToolTip, Status, Button, Shift, x, y)

            bControlEventOn = False

            ' The tooltip text is offered to the CyrazoControlTooltip handler and then stored back
            ' for the control. Only non-empty text is shown.
            Text = RTrim(oAvControlsC.ControlToolTip(_x))

            bControlEventOn = True

            RaiseEvent CyrazoControlTooltip(ControlType, WorkspaceId, CyrazoId, Name, ToolTip, Status, Text)

            bControlEventOn = False

            oAvControlsC.SetControlToolTip(_x, Text)

            If Text <> "" Then
                ShowToolTip(Me.hwnd, Text, Nothing, mdlToolTip.CyrazoToolTipStyleEnum.Tip_Normal, mdlToolTip.CyrazoToolTipTypeEnum.Tip_Info, -1, -1)
            End If
        Else

            ' Handlers may rewrite the button, shift and coordinates. The rewritten values drive
            ' the snap search and drag logic below.
            Dim _e As New MouseMoveEventArgs(Button, Shift, x, y)
            RaiseEvent OnMouseMove(Me, _e)
            Button = _e.Button
            Shift = _e.Shift
            x = _e.x
            y = _e.y
        End If

        Dim fStopOn As Boolean

        ' Saved because the pan branch forces StopTimerOn to True while its command runs, then
        ' restores this value.
        fStopOn = oDimC.StopTimerOn

        ' Nothing below runs until fStart is set, and fPauseTimeEvents also skips the rest,
        ' including the pointer update.
        If fStart Then

            If fPauseTimeEvents Then Exit Sub

            If oPropC.AutoOSnap <> 0 Then

                ' The auto-snap search runs only while GetOSnapStatus returns 0. Otherwise the
                ' marker is hidden.
                If GetOSnapStatus() = 0 Then
                    FindOsnapPoint(CInt(x), CInt(y))
                Else
                    Shape1.Visible = False
                    oPropC.oAutoOSnap.AutoOSnapVisible = False
                End If

            End If

            ' StopMouseOn, which the pan branch sets while its command runs, skips all drag
            ' handling and only updates the pointer.
            If oDimC.StopMouseOn Then GoTo SetMousePointer_i

            ' The drag is abandoned when the cursor is outside every region with no drag active,
            ' or when the Right or Middle button is involved (code 2 or more).
            If (oCyrazoC.MouseInRgn() = -1 And Not fDragStart) Or Button >= 2 Then
                Action(False)

                If PauseCyrazoTimer Then SetEvents()

                GoTo SetMousePointer_i
            End If

            SetMousePointer()

            ' Only a plain left-button code of 1 continues a drag. Any other state while dragging
            ' reaches CancelDrag.
            If fDragStart And Button = 1 Then

                oDimC.MouseIsDraging = True

                ' Pan and dynamic zoom recompute on every move, measuring from the press point for
                ' the centre and from RelDragX/Y for the step.
                If oDimC.PanOn Or oDimC.ZoomDynamicOn Then
                    DragEndX = CInt(x)
                    DragEndY = CInt(y)

                    Dim Sx As Single
                    Dim Sy As Single
                    Dim Sz As Single
                    oModSxdC.SxdMouseXY(CType(DragStartX, Int16), CType(DragStartY, Int16), Sx, Sy, Sz)

                    Dim zx As Single
                    Dim zy As Single

                    oModSxdC.SxdMouseXY(CType(DragEndX, Int16), CType(DragEndY, Int16), zx, zy, Sz)

                    SwapSingle(Sx, Sy, zx, zy)

                    ' The centre formula Sx + |zx - Sx| / 2 is the midpoint when Sx <= zx. For
                    ' example, Sx 2 and zx 8 give 5.
                    oDimC.DragCenterX = Sx + (Math.Abs(zx - Sx) / 2)
                    oDimC.DragCenterY = Sy + (Math.Abs(zy - Sy) / 2)

                    ' Moving right from RelDragX 100 to x 110 gives Sign(-10) = -1, so PanX =
                    ' -DrawUnitsX(10). For Y the sign is taken from y - RelDragY, so moving down
                    ' gives a positive PanY.
                    oDimC.PanX = Math.Sign(RelDragX - x) * oModSxdC.DrawUnitsX(CInt(Math.Abs(RelDragX - x)))

                    oDimC.PanY = Math.Sign(y - RelDragY) * oModSxdC.DrawUnitsY(CInt(Math.Abs(RelDragY - y)))

                    ' Both stop flags are raised around the command, so moves arriving meanwhile
                    ' only update the pointer. They are restored right after.
                    oDimC.StopMouseOn = True
                    oDimC.StopTimerOn = True
                    If oDimC.PanOn Then
                        ExecCommand(CyrazoCommand.PgPan_c)
                    ElseIf oDimC.ZoomDynamicOn Then
                        ExecCommand(CyrazoCommand.PgDynamic_c)
                    End If

                    ' fDragStart is cleared only around Action(False) and then set again, so the
                    ' pan or zoom continues on the next move.
                    fDragStart = False
                    Action(False)
                    fDragStart = True

                    oDimC.StopTimerOn = fStopOn
                    oDimC.StopMouseOn = False

                    ' Resets the reference point so the next move pans by its own increment only.
                    RelDragX = CInt(x)
                    RelDragY = CInt(y)
                    GoTo SetMousePointer_i
                End If

                ' LockEdit blocks region dragging here, but pan and zoom were already handled
                ' above.
                If LockEdit Then Exit Sub

                DragEndX = CInt(x)
                DragEndY = CInt(y)

                Dim dx As Int32
                Dim dY As Int32

                ' The deltas are measured from the last reference point, not from the press point.
                dx = DragEndX - RelDragX

                ' Y is flipped unless the origin is top-left. For example, moving the mouse 5
                ' pixels down gives dY -5 with a bottom-left origin.
                If oPropC.OriginTopLeft Then
                    dY = DragEndY - RelDragY
                Else
                    dY = RelDragY - DragEndY
                End If

                ' When DragRgn handles the move, the reference becomes either the point from
                ' GetMouseXY (returnValue True) or the raw cursor.
                If oCyrazoC.DragRgn(DragPoint, dx, dY, returnValue) Then
                    If returnValue Then
                        oCyrazoC.GetMouseXY(RelDragX, RelDragY)
                    Else
                        RelDragX = CInt(x)
                        RelDragY = CInt(y)
                    End If
                End If

            Else
                ' Reached when no drag is active or the button code is not 1.
                CancelDrag()
            End If
        End If

SetMousePointer_i:
        ' Every path that reaches the label refreshes the pointer. The early Exit Sub paths do
        ' not.
        SetMousePointer()

        Exit Sub
    End Sub
    ''' <summary>
    ''' Starts a drag only when pan, dynamic zoom or region selection is on and no drag is already
    ''' running. All start, reference and end coordinates are set to the press point, so the first
    ''' move measures from there.
    ''' </summary>
    Private Sub DragStart(ByRef x As Single, ByRef y As Single)
        Dim Point_Renamed As Int16

        SetIndex()

        ' With avIndex 0 no drag state is touched.
        If avIndex = 0 Then Exit Sub

        If Not oDimC.PanOn And Not oDimC.ZoomDynamicOn And Not oPropC.SelectRegionOn Then Exit Sub

        If fDragStart Then Exit Sub

        If oPropC.RegionDragDisable Then Exit Sub

        ' LockEdit refuses region drags but still allows pan and zoom.
        If LockEdit And Not oDimC.PanOn And Not oDimC.ZoomDynamicOn Then Exit Sub

        Point_Renamed = oCyrazoC.MouseInRgn()

        ' And binds tighter than Or. This reads as (region point not -1 and at most 8) or pan or
        ' zoom, so a pan or zoom starts wherever the press lands.
        If Point_Renamed <> -1 And Point_Renamed <= 8 Or oDimC.PanOn Or oDimC.ZoomDynamicOn Then
            ExecCommand(CType(204, CyrazoCommand))
            ' DragStartX/Y stays fixed for the whole drag, while RelDragX/Y moves on with each
            ' step in MouseMove.
            DragStartX = CInt(x)
            DragStartY = CInt(y)
            RelDragX = CInt(x)
            RelDragY = CInt(y)
            DragPoint = Point_Renamed
            DragEndX = CInt(x)
            DragEndY = CInt(y)
            fDragStart = True
        End If
    End Sub
    ''' <summary>
    ''' Finishes a drag. Pan and zoom only erase their feedback. A region drag compares the selected
    ''' items' old bounds with the dragged region and, if they differ, raises SelectRegionStretch
    ''' and stretches the items.
    ''' </summary>
    Private Sub DragEnd(ByRef x As Single, ByRef y As Single)
        Dim StretchHandles() As Int32
        Dim ObjBak As Int16
        Dim iFlag As Boolean
        Dim AvStretch As CyrazoStretch_t
        Dim yMin As Single
        Dim yMax As Single
        Dim xMin As Single
        Dim xMax As Single
        Dim zMin As Single
        Dim zMax As Single
        Dim fCancel As Boolean

        SetIndex()

        If avIndex = 0 Then Exit Sub

        If Not fDragStart Then Exit Sub

        oDimC.MouseIsDraging = False

        ' Pan and zoom have nothing to stretch, since MouseMove already applied each step.
        If oDimC.PanOn Or oDimC.ZoomDynamicOn Then
            EraseDrag()
            GoTo Finished_i
        End If

        If Not oPropC.SelectRegionOn Then Exit Sub

        ' LockEdit ends a region drag without stretching anything.
        If LockEdit And Not oDimC.PanOn And Not oDimC.ZoomDynamicOn Then GoTo Finished_i

        DragEndX = CInt(x)
        DragEndY = CInt(y)

        ' With no selected handles there is nothing to stretch.
        If GetSelectedHandlesArr(StretchHandles) <= 0 Then GoTo Finished_i

        ' The new bounds come from the dragged selection region and the old ones from the selected
        ' items' current extent. SwapSingle is applied to each pair before it is stored.
        xMin = oDimC.xMinSel
        yMin = oDimC.yMinSel
        xMax = oDimC.xMaxSel
        yMax = oDimC.yMaxSel
        SwapSingle(xMin, yMin, xMax, yMax)
        AvStretch.xNewMin = xMin
        AvStretch.yNewMin = yMin
        AvStretch.xNewMax = xMax
        AvStretch.yNewMax = yMax

        oCyrazoC.BoundsSelectedItems_Get(xMin, yMin, zMin, xMax, yMax, zMax)
        SwapSingle(xMin, yMin, xMax, yMax)
        AvStretch.xOldMin = xMin
        AvStretch.yOldMin = yMin
        AvStretch.xOldMax = xMax
        AvStretch.yOldMax = yMax

        ' SnapStrogRegion may adjust the stretch bounds using avIndex before the corners are
        ' compared.
        SnapStrogRegion(AvStretch, avIndex)

        ' The event and the stretch happen only if at least one corner moved.
        If Not fSamePoint(AvStretch.xOldMin, AvStretch.yOldMin, AvStretch.xNewMin, AvStretch.yNewMin) Or Not fSamePoint(AvStretch.xOldMax, AvStretch.yOldMax, AvStretch.xNewMax, AvStretch.yNewMax) Then

            Dim _e As New SelectRegionStretchEventArgs(StretchHandles, AvStretch.xOldMin, AvStretch.yOldMin, _
            AvStretch.xOldMax, AvStretch.yOldMax, AvStretch.xNewMin, AvStretch.yNewMin, AvStretch.xNewMax, _
            AvStretch.yNewMax, False)
            RaiseEvent SelectRegionStretch(Me, _e)
            ' Every field is read back, so a handler can change the handles and any bound, or
            ' cancel.
            fCancel = _e.fCancel
            StretchHandles = _e.StretchHandles
            AvStretch.xNewMax = _e.xNewMax
            AvStretch.xNewMin = _e.xNewMin
            AvStretch.xOldMax = _e.xOldMax
            AvStretch.xOldMin = _e.xOldMin
            AvStretch.yNewMax = _e.yNewMax
            AvStretch.yNewMin = _e.yNewMin
            AvStretch.yOldMax = _e.yOldMax
            AvStretch.yOldMin = _e.yOldMin

            If fCancel Then GoTo Finished_i

            ' KindSelected and AutoRedraw are saved and restored around the stretch, and
            ' AutoRedraw stays off while the items change.
            ObjBak = oDimC.KindSelected
            iFlag = AutoRedraw

            AutoRedraw = False


            ' Only a successful stretch reselects the stretched handles and erases the drag
            ' feedback. The page border is erased either way.
            If StretchItems(StretchHandles, AvStretch.xOldMin, AvStretch.yOldMin, AvStretch.xOldMax, _
            AvStretch.yOldMax, AvStretch.xNewMin, AvStretch.yNewMin, AvStretch.xNewMax, AvStretch.yNewMax) Then

                SelectItems(StretchHandles)
                EraseDrag()
            End If

            oModSxdC.ErasePageBorder()
            oDimC.KindSelected = ObjBak
            AutoRedraw = iFlag

        End If

Finished_i:
    End Sub
    ''' <summary>
    ''' Abandons a drag. Pan and zoom only erase feedback, while a running region drag also rereads
    ''' the selection bounds and refreshes the selection region.
    ''' </summary>
    Private Sub CancelDrag()
        SetIndex()

        ' Pan and zoom end here even when region selection is off.
        If oDimC.PanOn Or oDimC.ZoomDynamicOn Then
            EraseDrag()
            Exit Sub
        End If

        If Not oPropC.SelectRegionOn Then Exit Sub

        ' Without an active drag there is only feedback to erase.
        If fDragStart Then
            EraseDrag()

            If Not oPropC.SelectRegionOn Then Exit Sub

            SetIndex()
            ' Called with literal zeros for all six bounds. Its results are discarded, and
            ' RefreshSelectRegion then redraws the region.
            oCyrazoC.BoundsSelectedItems_Get(0, 0, 0, 0, 0, 0)
            oCyrazoC.RefreshSelectRegion(False)
        Else
            EraseDrag()
        End If
    End Sub
End Class

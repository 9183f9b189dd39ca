' Splits drawing entities at a point, tests them against a selection rectangle, trims pairs of
' selected entities at their intersections, divides entities into equal parts, draws arcs and
' measures ellipse length. Each Break routine appends a copy of the entity to its Geometry array,
' then shortens the original and the copy so they meet at the break point. BreakSpline first turns
' the spline into an appended polyline and then hands it to BreakPolyLine. CornerGroup renumbers
' selection indices as entries are removed or appended. Intersection points count as hits only
' when their layer colour equals OLE blue.
Option Strict Off
Option Explicit On
Partial Class cGeometry
#Region "Geometry Functions"
    'Arc Interface
    Private Function BoxArcIntersect(ByRef SelLine As CadLine, ByRef MyArc As CadArc) As Boolean
        Dim ChkPts() As CadPoint
        Dim i As Short
        Dim cLine As CadLine
        cLine.P1 = SelLine.P1
        cLine.P2.X = SelLine.P1.X
        cLine.P2.Y = SelLine.P2.Y
        ' LineArcIntersect fills ChkPts and returns its upper index, so the loop visits every
        ' returned point; only a blue-layer point ends the search with True.
        For i = 0 To LineArcIntersect(cLine, MyArc, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        ' The second edge is horizontal from P1, so P2.Y is reset before P2.X is replaced; the
        ' later edges likewise overwrite both coordinates.
        cLine.P1 = SelLine.P1
        cLine.P2.Y = SelLine.P1.Y
        cLine.P2.X = SelLine.P2.X
        For i = 0 To LineArcIntersect(cLine, MyArc, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        cLine.P1 = SelLine.P2
        cLine.P2.X = SelLine.P1.X
        cLine.P2.Y = SelLine.P2.Y
        For i = 0 To LineArcIntersect(cLine, MyArc, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        cLine.P1 = SelLine.P2
        cLine.P2.Y = SelLine.P1.Y
        cLine.P2.X = SelLine.P2.X
        For i = 0 To LineArcIntersect(cLine, MyArc, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        Return False
    End Function
    'Ellipse Interface
    Private Function BoxEllipseIntersect(ByRef SelLine As CadLine, ByRef MyEllipse As CadEllipse) As Boolean
        Dim ChkPts() As CadPoint
        Dim i As Short
        Dim cLine As CadLine
        cLine.P1 = SelLine.P1
        cLine.P2.X = SelLine.P1.X
        cLine.P2.Y = SelLine.P2.Y
        For i = 0 To LineEllipseIntersect(cLine, MyEllipse, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        cLine.P1 = SelLine.P1
        cLine.P2.Y = SelLine.P1.Y
        cLine.P2.X = SelLine.P2.X
        For i = 0 To LineEllipseIntersect(cLine, MyEllipse, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        cLine.P1 = SelLine.P2
        cLine.P2.X = SelLine.P1.X
        cLine.P2.Y = SelLine.P2.Y
        For i = 0 To LineEllipseIntersect(cLine, MyEllipse, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        cLine.P1 = SelLine.P2
        cLine.P2.Y = SelLine.P1.Y
        cLine.P2.X = SelLine.P2.X
        For i = 0 To LineEllipseIntersect(cLine, MyEllipse, ChkPts)
            If ChkPts(i).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then Return True
        Next
        Return False
    End Function
    'Polyline Interface
    Private Function BoxPolyLineIntersect(ByRef SelLine As CadLine, ByRef MyPolyLine As CadPolyLine) As Boolean
        Dim i As Short
        Dim vPt As CadPoint
        Dim BMLine As CadLine
        For i = 1 To UBound(MyPolyLine.Vertex)
            BMLine.P1 = MyPolyLine.Vertex(i - 1)
            BMLine.P2 = MyPolyLine.Vertex(i)
            If BoxLineIntersect(SelLine, BMLine) = True Then
                Return True
            End If
        Next i
    End Function 'BoxPolyLineIntersect
    '--------------------------------------------
    Private Sub BreakLine(ByRef MyGeo As Geometry, ByRef LineNum As Short, ByRef bPt As CadPoint)
        Dim LNum As Short

        LNum = UBound(MyGeo.Lines) + 1
        ReDim Preserve MyGeo.Lines(LNum)
        ' The copy must be made before the original's P2 is overwritten, or the new line would
        ' lose the far endpoint.
        MyGeo.Lines(LNum) = MyGeo.Lines(LineNum)
        MyGeo.Lines(LineNum).P2 = bPt
        MyGeo.Lines(LNum).P1 = bPt
        ' Writes the break coordinates to the debug output only; the geometry is not affected.
        Debug.Print(CStr(bPt.X))
        Debug.Print(CStr(bPt.Y))

    End Sub 'BreakLine
    ''' <summary>
    ''' Splits an arc at the angle of bPt seen from the centre. The original keeps Angle1 and ends
    ''' at that angle, and an appended copy starts there and keeps Angle2; an arc from 0 to 90
    ''' broken at 30 becomes 0 to 30 plus 30 to 90.
    ''' </summary>
    Private Sub BreakArc(ByRef MyGeo As Geometry, ByRef ArcNum As Short, ByRef bPt As CadPoint)
        Dim ANum As Short
        Dim bAngle As Single

        bAngle = PtPtAngle(MyGeo.Arcs(ArcNum).Center, bPt)
        ' A full circle has no natural ends, so its start is moved to the side opposite the break
        ' point before splitting; both pieces then meet at bAngle.
        If MyGeo.Arcs(ArcNum).Angle2 - MyGeo.Arcs(ArcNum).Angle1 = 360 Then
            MyGeo.Arcs(ArcNum).Angle1 = dAngle(bAngle + 180)
            MyGeo.Arcs(ArcNum).Angle2 = dAngle(bAngle + 180 + 360)
        End If
        ANum = UBound(MyGeo.Arcs) + 1
        ReDim Preserve MyGeo.Arcs(ANum)
        MyGeo.Arcs(ANum) = MyGeo.Arcs(ArcNum)
        MyGeo.Arcs(ArcNum).Angle2 = bAngle
        MyGeo.Arcs(ANum).Angle1 = bAngle

    End Sub 'BreakArc
    ''' <summary>
    ''' Works like BreakArc, but the geometric angle of bPt from the ellipse centre is converted by
    ''' EllipseAngle into the angle the ellipse stores in Angle1 and Angle2.
    ''' </summary>
    Private Sub BreakEllipse(ByRef MyGeo As Geometry, ByRef EllipseNum As Short, ByRef bPt As CadPoint)
        Dim [ENum] As Short
        Dim bAngle, eAngle As Single

        bAngle = PtPtAngle(EllipseCenter(MyGeo.Ellipses(EllipseNum)), bPt)
        eAngle = EllipseAngle(bAngle, MyGeo.Ellipses(EllipseNum))
        If MyGeo.Ellipses(EllipseNum).Angle2 - MyGeo.Ellipses(EllipseNum).Angle1 = 360 Then
            MyGeo.Ellipses(EllipseNum).Angle1 = dAngle(eAngle + 180)
            MyGeo.Ellipses(EllipseNum).Angle2 = dAngle(eAngle + 180 + 360)
        End If
        [ENum] = UBound(MyGeo.Ellipses) + 1
        ReDim Preserve MyGeo.Ellipses([ENum])
        MyGeo.Ellipses([ENum]) = MyGeo.Ellipses(EllipseNum)
        MyGeo.Ellipses(EllipseNum).Angle2 = eAngle
        MyGeo.Ellipses([ENum]).Angle1 = eAngle

    End Sub 'BreakEllipse
    ''' <summary>
    ''' Converts the spline to a polyline appended to PolyLines, removes the spline, then breaks the
    ''' new polyline at bPt. SPNum is taken before RemoveGeo runs, so it still indexes the appended
    ''' polyline. Splines later in the array may change index, which CornerGroup compensates for.
    ''' </summary>
    Private Sub BreakSpline(ByRef MyGeo As Geometry, ByRef SplineNum As Short, ByRef bPt As CadPoint)
        On Error GoTo BreakSplineErr
        Dim SPNum As Short
        SPNum = UBound(MyGeo.PolyLines) + 1
        ReDim Preserve MyGeo.PolyLines(SPNum)
        MyGeo.PolyLines(SPNum) = SplineToPolyLine(MyGeo.Splines(SplineNum))
        RemoveGeo(MyGeo, "Spline", SplineNum)
        BreakPolyLine(MyGeo, SPNum, bPt)

' Errors jump here; SPNum is reset and execution resumes at the statement after the one that
' failed.
BreakSplineErr:
        SPNum = 0
        Resume Next

    End Sub 'BreakSpline
    ''' <summary>
    ''' Copies the polyline to a new slot, then rebuilds the original from the vertices before the
    ''' break and fills the copy from the break on. For vertices A,B,C,D with bPt on segment B-C,
    ''' the original becomes A,B,bPt and the copy becomes bPt,C,D.
    ''' </summary>
    Private Sub BreakPolyLine(ByRef MyGeo As Geometry, ByRef PolyLineNum As Short, ByRef bPt As CadPoint)
        Dim Brk As Short
        Dim SgLn As CadLine
        Dim ptStart As Short
        Dim splLine As Boolean
        Dim PLNum As Short
        Dim MyPolyLine As CadPolyLine
        PLNum = UBound(MyGeo.PolyLines) + 1
        ReDim Preserve MyGeo.PolyLines(PLNum)
        MyGeo.PolyLines(PLNum) = MyGeo.PolyLines(PolyLineNum)
        ' Snapshot of the unbroken vertex list, read throughout the loop while both stored
        ' polylines are being resized.
        MyPolyLine = MyGeo.PolyLines(PolyLineNum)
        SgLn.P1 = MyPolyLine.Vertex(0)
        ReDim Preserve MyGeo.PolyLines(PolyLineNum).Vertex(0)
        ReDim Preserve MyGeo.PolyLines(PLNum).Vertex(1)
        MyGeo.PolyLines(PolyLineNum).Vertex(0) = MyPolyLine.Vertex(0)
        ' SgLn walks each segment in turn. splLine switches from filling the original to filling
        ' the copy once the segment containing bPt is found.
        For Brk = 1 To UBound(MyPolyLine.Vertex)
            SgLn.P2 = MyPolyLine.Vertex(Brk)
            If Not splLine Then
                ReDim Preserve MyGeo.PolyLines(PolyLineNum).Vertex(Brk)
                MyGeo.PolyLines(PolyLineNum).Vertex(Brk) = MyPolyLine.Vertex(Brk)
            Else
                ' ptStart is the index of the segment's start vertex, so vertex Brk lands at Brk -
                ' ptStart in the copy. In the A,B,C,D example ptStart is 1 and D goes to index 2.
                ReDim Preserve MyGeo.PolyLines(PLNum).Vertex(Brk - ptStart)
                MyGeo.PolyLines(PLNum).Vertex(Brk - ptStart) = MyPolyLine.Vertex(Brk)
            End If
            ' Only the first segment containing bPt splits the polyline; once splLine is set,
            ' later matches are ignored.
            If PtInLine(SgLn, bPt) And Not (splLine) Then
                MyGeo.PolyLines(PolyLineNum).Vertex(Brk) = bPt
                MyGeo.PolyLines(PLNum).Vertex(0) = bPt
                MyGeo.PolyLines(PLNum).Vertex(1) = MyPolyLine.Vertex(Brk)
                ptStart = Brk - 1
                splLine = True
            End If
            SgLn.P1 = SgLn.P2
        Next
    End Sub 'BreakPolyLine
    ''' <summary>
    ''' For a full or zero-span arc, sets the start to the angle of MPt and the end 360 beyond it,
    ''' and returns True. A point at 45 gives Angle1 45 and Angle2 405. Any other arc is left
    ''' unchanged and the function returns False. The arc is changed in the caller because it is
    ''' passed ByRef.
    ''' </summary>
    Private Function CheckArcStart(ByRef MyArc As CadArc, ByRef MPt As CadPoint) As Boolean
        Dim ArcSt As Single

        If MyArc.Angle2 - MyArc.Angle1 = 360 Or MyArc.Angle2 - MyArc.Angle1 = 0 Then
            ArcSt = PtPtAngle(MyArc.Center, MPt)
            MyArc.Angle1 = ArcSt
            MyArc.Angle2 = ArcSt + 360
            Return True
        End If
    End Function 'CheckArcStart
    ''' <summary>
    ''' Same rule as CheckArcStart, using the ellipse's own angle for MPt as returned by
    ''' EllipseAngle.
    ''' </summary>
    Private Function CheckEllipseStart(ByRef MyEllipse As CadEllipse, ByRef MPt As CadPoint) As Boolean
        Dim EllipseSt As Single

        If MyEllipse.Angle2 - MyEllipse.Angle1 = 360 Or MyEllipse.Angle2 - MyEllipse.Angle1 = 0 Then
            EllipseSt = EllipseAngle(PtPtAngle(EllipseCenter(MyEllipse), MPt), MyEllipse)
            MyEllipse.Angle1 = EllipseSt
            MyEllipse.Angle2 = EllipseSt + 360
            Return True
        End If
    End Function 'CheckEllipseStart
    Private Sub ClearGeo(ByRef MyGeo() As Geometry)
        ' Erase on the ByRef array releases the whole array in the caller, not just its contents.
        Erase MyGeo
    End Sub 'ClearGeo
    ''' <summary>
    ''' For every pair of selections L &lt; T, finds their intersections. At each blue-marked
    ''' intersection it relimits both entities, moving the endpoint nearest that point onto it.
    ''' </summary>
    Private Sub CornerGroup(ByRef MyGeo As Geometry, ByRef MySel() As SelSet)
        Dim L As Short
        Dim T As Short
        Dim I2 As Short
        Dim I1 As Short
        Dim FlagPt1 As Short
        Dim FlagPt2 As Short
        Dim CornerSel(1) As SelSet
        Dim LinePt1() As CadPoint
        Dim LinePt2() As CadPoint
        Dim bPt() As CadPoint

        For L = 0 To UBound(MySel) - 1
            For T = L + 1 To UBound(MySel)
                ' Endpoints are fetched again for every pair because earlier pairs may already
                ' have relimited these entities.
                GeoSelEndPoints(MyGeo, MySel(L), LinePt1)
                GeoSelEndPoints(MyGeo, MySel(T), LinePt2)
                ' A negative result means no intersections, so the pair is skipped.
                If GeoIntersect(MyGeo, MySel(L), MySel(T), bPt) < 0 Then
                Else
                    For I2 = 0 To UBound(bPt)
                        FlagPt1 = ClosestPoint(bPt(I2), LinePt1)
                        FlagPt2 = ClosestPoint(bPt(I2), LinePt2)
                        If bPt(I2).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then
                            ' Before a spline is relimited, other spline selections with a higher
                            ' index are shifted down by one, keeping them aligned with Splines if
                            ' this entry is removed and the later entries move up.
                            If MySel(L).Type = "Spline" Then
                                For I1 = 0 To UBound(MySel)
                                    If MySel(I1).Type = "Spline" And MySel(I1).Index > MySel(L).Index Then
                                        MySel(I1).Index = MySel(I1).Index - 1
                                    End If
                                Next
                            End If
                            RelimitSelection(MyGeo, MySel(L), FlagPt1, bPt(I2))
                            ' When endpoint 0 of a polyline is moved, higher polyline indices
                            ' shift down and this selection is pointed at the last PolyLines
                            ' entry, following the entity into the appended slot.
                            If FlagPt1 = 0 And MySel(L).Type = "PolyLine" Then
                                For I1 = 0 To UBound(MySel)
                                    If MySel(I1).Type = "PolyLine" And MySel(I1).Index > MySel(L).Index Then
                                        MySel(I1).Index = MySel(I1).Index - 1
                                    End If
                                Next
                                MySel(L).Index = UBound(MyGeo.PolyLines)
                            End If
                            ' The same index bookkeeping is repeated for the second selection of
                            ' the pair.
                            If MySel(T).Type = "Spline" Then
                                For I1 = 0 To UBound(MySel)
                                    If MySel(I1).Type = "Spline" And MySel(I1).Index > MySel(T).Index Then
                                        MySel(I1).Index = MySel(I1).Index - 1
                                    End If
                                Next
                            End If
                            RelimitSelection(MyGeo, MySel(T), FlagPt2, bPt(I2))
                            If FlagPt2 = 0 And MySel(T).Type = "PolyLine" Then
                                For I1 = 0 To UBound(MySel)
                                    If MySel(I1).Type = "PolyLine" And MySel(I1).Index > MySel(T).Index Then
                                        MySel(I1).Index = MySel(I1).Index - 1
                                    End If
                                Next
                                MySel(T).Index = UBound(MyGeo.PolyLines)
                            End If
                        End If
                    Next
                End If
            Next
        Next
    End Sub 'CornerGroup
    Private Function cPtLine(ByRef PtA As CadPoint, ByRef PtB As CadPoint) As CadLine
        cPtLine.P1 = PtA
        cPtLine.P2 = PtB
    End Function
    ''' <summary>
    ''' DelaunayCenter fills bCenter from the three points. The result is 1 when P3's angle around
    ''' that centre exceeds P1's, and -1 otherwise. When DelaunayCenter returns -1 the function
    ''' returns its default 0.
    ''' </summary>
    Private Function Direction(ByRef P1 As CadPoint, ByRef P2 As CadPoint, ByRef P3 As CadPoint) As Short
        Dim bCenter As CadPoint
        If DelaunayCenter(P1, P2, P3, bCenter) <> -1 Then
            If PtPtAngle(bCenter, P3) - PtPtAngle(bCenter, P1) > 0 Then
                Direction = 1
            Else
                Direction = -1
            End If
        End If
    End Function 'Direction
    ''' <summary>
    ''' Places Count + 1 evenly spaced points along the selected entity and adds them to
    ''' MyGeo.Points. A 10-unit line with Count 4 gets a spacing of 2.5 and five points, endpoints
    ''' included.
    ''' </summary>
    Private Sub DivideSelection(ByRef MyGeo As Geometry, ByRef MySel As SelSet, ByRef Count As Short)
        Dim NewPt As CadPoint
        Dim bPt() As CadPoint
        Dim LArea() As Single
        Dim SgLn As CadLine
        Dim SPNum As Short
        Dim Divisions As Short
        Dim bDist As Single
        Dim BaseIndex As Short
        BaseIndex = MySel.Index
        Select Case MySel.Type
            Case "Line"
                ' Each Space call receives a start point, the spacing, the number of points and a
                ' second point that fixes the direction of travel. For arcs and ellipses that
                ' second point is taken one unit past Angle1; for splines and polylines it is the
                ' second vertex.
                SpaceLine(MyGeo.Lines(BaseIndex), MyGeo.Lines(BaseIndex).P1, LineLen(MyGeo.Lines(BaseIndex)) / Count, Count + 1, MyGeo.Lines(BaseIndex).P2, bPt, LArea)
            Case "Arc"
                SpaceArc(MyGeo.Arcs(BaseIndex), ArcPt(MyGeo.Arcs(BaseIndex), MyGeo.Arcs(BaseIndex).Angle1), ArcLen(MyGeo.Arcs(BaseIndex)) / Count, Count + 1, ArcPt(MyGeo.Arcs(BaseIndex), MyGeo.Arcs(BaseIndex).Angle1 + 1), bPt, LArea)
            Case "Ellipse"
                SpaceEllipse(MyGeo.Ellipses(BaseIndex), EllipsePt(MyGeo.Ellipses(BaseIndex), MyGeo.Ellipses(BaseIndex).Angle1), EllipseLen(MyGeo.Ellipses(BaseIndex)) / Count, Count + 1, EllipsePt(MyGeo.Ellipses(BaseIndex), MyGeo.Ellipses(BaseIndex).Angle1 + 1), bPt, LArea)
            Case "Spline"
                SpaceSpline(MyGeo.Splines(BaseIndex), MyGeo.Splines(BaseIndex).Vertex(0), SplineLen(MyGeo.Splines(BaseIndex)) / Count, Count + 1, SplineToPolyLine(MyGeo.Splines(BaseIndex)).Vertex(1), bPt, LArea)
            Case "PolyLine"
                SpacePolyLine(MyGeo.PolyLines(BaseIndex), MyGeo.PolyLines(BaseIndex).Vertex(0), PolyLineLen(MyGeo.PolyLines(BaseIndex)) / Count, Count + 1, MyGeo.PolyLines(BaseIndex).Vertex(1), bPt, LArea)
        End Select
        AddPoints(bPt, MyGeo.Points)
    End Sub 'DivideSelection
    ''' <summary>
    ''' A zero Width and a Color of -1 mean "use the layer's value". The centre's Y is negated when
    ''' drawing, and angles are passed in radians.
    ''' </summary>
    Private Sub DrawCadArc(ByRef Canvas As PictureBox, ByRef MyArc As CadArc, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        'Draws an arc to specified window declared as Canvas (usually Form1.Picture2)

        On Error GoTo DrawCadArcErr
        Dim brad As Single
        Dim eRad As Single
        Dim SDB As Single
        Dim SDE As Single
        Dim SDL As Single
        Dim DivBy As Single

        MyArc.Angle1 = dAngle(MyArc.Angle1)
        MyArc.Angle2 = dAngle(MyArc.Angle2)
        If Width = 0 Then Width = MyArc.Layer.Width
        If Color = -1 Then Color = MyArc.Layer.Color
        Dim XColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(Color)
        ' Angle1 greater than Angle2 means the arc crosses angle 0, so it is drawn from Angle1 up
        ' to a full turn and then from 0 to Angle2.
        If MyArc.Angle1 > MyArc.Angle2 Then
            PictureBox_DrawArc(Canvas, XColor, MyArc.Layer.style, Width, MyArc.Center.X, -MyArc.Center.Y, MyArc.Radius, MyArc.Angle1 * Pi / 180, Pi * 2)
            If MyArc.Angle1 <> 360 Then
                PictureBox_DrawArc(Canvas, XColor, MyArc.Layer.style, Width, MyArc.Center.X, -MyArc.Center.Y, MyArc.Radius, MyArc.Angle1 * Pi / 180, Pi * 2)
            End If
            If MyArc.Angle2 <> 0 Then
                PictureBox_DrawArc(Canvas, XColor, MyArc.Layer.style, Width, MyArc.Center.X, -MyArc.Center.Y, MyArc.Radius, 0, MyArc.Angle2 * Pi / 180)
            End If
            Exit Sub
        Else
            ' Otherwise the arc is drawn in chunks of span/Pi degrees, or Pi degrees when that
            ' ratio is at most 0.1. A 90-degree arc uses chunks of about 28.65, drawn from 0,
            ' 28.65 and 57.3, and the final call closes 85.94 to 90.
            DivBy = IIf((MyArc.Angle2 - MyArc.Angle1) / Pi > 0.1, (MyArc.Angle2 - MyArc.Angle1) / Pi, Pi)
            For brad = MyArc.Angle1 To MyArc.Angle2 - DivBy Step DivBy
                PictureBox_DrawArc(Canvas, XColor, MyArc.Layer.style, Width, MyArc.Center.X, -MyArc.Center.Y, MyArc.Radius, brad * Pi / 180, (brad + DivBy) * Pi / 180)
            Next
            ' After the loop, brad holds the first start value not drawn, or Angle1 if the loop
            ' never ran, so this call always finishes exactly at Angle2.
            PictureBox_DrawArc(Canvas, XColor, MyArc.Layer.style, Width, MyArc.Center.X, -MyArc.Center.Y, MyArc.Radius, brad * Pi / 180, MyArc.Angle2 * Pi / 180)
            Exit Sub
        End If
' Any drawing error is skipped and execution continues with the next statement.
DrawCadArcErr:
        Resume Next
    End Sub 'DrawCadArc
    ''' <summary>
    ''' Approximates the length by summing chords between NumPoints + 1 sampled points from Angle1
    ''' to Angle2, adding 360 to Angle2 when the range wraps. With Angle1 0, Angle2 360 and
    ''' NumPoints 36, it samples every 10 degrees and sums 36 chords.
    ''' </summary>
    Private Function EllipseLen(ByRef MyEllipse As CadEllipse) As Single
        Dim eLine As CadLine
        Dim i As Single
        Dim A1 As Single
        Dim F2 As Single
        Dim F1 As Single
        Dim N1 As Single
        Dim N2 As Single
        Dim SDE As Single
        Dim A2 As Single
        Dim SEC As Single
        Dim Firstpass As Boolean
        Dim CX As Single
        Dim CY As Single
        Dim cPt As Single
        Dim X As Single
        Dim Y As Single
        Dim Sd As Single
        A1 = MyEllipse.Angle1
        A2 = MyEllipse.Angle2
        If A2 < A1 Then A2 = A2 + 360
        SDE = (A2 - A1) / MyEllipse.NumPoints

        If SDE <> 0 Then
            CX = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
            CY = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
            ' F1 is the tilt of the focal axis in radians, and cPt is the distance between the
            ' foci. Sd is P1's summed distance to both foci, so F2 is the semi-major axis and N1,
            ' from Pythagoras, the semi-minor axis.
            F1 = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180
            cPt = PtLen(MyEllipse.F1, MyEllipse.F2)
            Sd = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
            F2 = Sd / 2
            N1 = CSng(Math.Sqrt((Sd / 2) ^ 2 - (cPt / 2) ^ 2))
            If F2 = 0 Then
                Exit Function
            Else
                ' Each sample is the point (a cos t, b sin t) in polar form: the radius is
                ' sqrt((a^2-b^2)cos^2 t + b^2), and the direction is atan(b tan t / a) corrected
                ' by the sign of cos t, then rotated by F1. Points are not shifted to the centre,
                ' which does not change chord lengths.
                For SEC = A1 To A2 Step SDE
                    i = SEC * Pi / 180
                    X = Math.Cos(Math.Atan(N1 * Math.Tan(i) / F2) + F1) * Math.Sqrt((F2 ^ 2 - N1 ^ 2) * Math.Pow(Math.Cos(i), 2) + N1 ^ 2) * Math.Sign(F2 * Math.Cos(i))
                    Y = Math.Sin(Math.Atan(N1 * Math.Tan(i) / F2) + F1) * Math.Sqrt((F2 ^ 2 - N1 ^ 2) * Math.Pow(Math.Cos(i), 2) + N1 ^ 2) * Math.Sign(F2 * Math.Cos(i))
                    eLine.P2.X = X
                    eLine.P2.Y = Y
                    ' The first sample only seeds eLine.P1, so no chord is measured from the
                    ' uninitialised start point.
                    If Firstpass Then EllipseLen = EllipseLen + LineLen(eLine)
                    Firstpass = True
                    eLine.P1 = eLine.P2
                Next
            End If
            ' After the loop, SEC is one step past the last sample. If that sample fell short of
            ' A2, a final chord up to A2 is added.
            If SEC - SDE < A2 Then
                i = A2 * Pi / 180
                X = Math.Cos(Math.Atan(N1 * Math.Tan(i) / F2) + F1) * Math.Sqrt((F2 ^ 2 - N1 ^ 2) * Math.Pow(Math.Cos(i), 2) + N1 ^ 2) * Math.Sign(F2 * Math.Cos(i))
                Y = Math.Sin(Math.Atan(N1 * Math.Tan(i) / F2) + F1) * Math.Sqrt((F2 ^ 2 - N1 ^ 2) * Math.Pow(Math.Cos(i), 2) + N1 ^ 2) * Math.Sign(F2 * Math.Cos(i))
                eLine.P2.X = X
                eLine.P2.Y = Y
                EllipseLen = EllipseLen + LineLen(eLine)
            End If
        End If
    End Function 'EllipseLen
#End Region
End Class

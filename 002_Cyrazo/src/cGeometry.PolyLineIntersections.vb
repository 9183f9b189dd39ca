' Finds intersection points between pairs of drawing entities, and lays out evenly spaced marker
' points along a line, an arc or an ellipse, as part of the cGeometry class. GeoIntersect picks a
' pairwise routine from the two selection types and looks the entities up by index in the Geometry
' collections. The polyline routines split a polyline into segments between consecutive vertices,
' run a per-segment routine on each, and gather the accepted points. Each polyline routine empties
' iPoints, grows it one slot per point, and returns its upper index, or -1 when nothing was found.
' The three Space routines choose a direction from a side point, then fill matching sPoints and
' sAngles arrays.
Imports System.Math

Partial Class cGeometry

    ''' <summary>
    ''' Returns the upper index of the points written to iPoints, as produced by the chosen pairwise
    ''' routine, so callers can loop from 0 to the result and a result of -1 means no points.
    ''' </summary>
    Private Function GeoIntersect(ByRef MyGeo As Geometry, ByRef SelA As SelSet, ByRef SelB As SelSet, _
                                  ByRef iPoints() As CadPoint) As Short

        Select Case SelA.Type
            Case "Line"
                Select Case SelB.Type
                    Case "Line"
                        GeoIntersect = LineLineIntersect(MyGeo.Lines(SelA.Index), MyGeo.Lines(SelB.Index), iPoints)
                    Case "Arc"
                        GeoIntersect = LineArcIntersect(MyGeo.Lines(SelA.Index), MyGeo.Arcs(SelB.Index), iPoints)
                    Case "Ellipse"
                        GeoIntersect = LineEllipseIntersect(MyGeo.Lines(SelA.Index), MyGeo.Ellipses(SelB.Index), iPoints)
                    Case "Spline"
                        ' The pairwise routines take their operands in a fixed order (polyline,
                        ' then spline, then ellipse, then line, then arc), so mixed pairs pass the
                        ' SelB entity first when its type comes earlier in that order.
                        GeoIntersect = SplineLineIntersect(MyGeo.Splines(SelB.Index), MyGeo.Lines(SelA.Index), iPoints)
                    Case "PolyLine"
                        GeoIntersect = PolyLineLineIntersect(MyGeo.PolyLines(SelB.Index), MyGeo.Lines(SelA.Index), iPoints)
                End Select

            Case "Arc"
                Select Case SelB.Type
                    Case "Line"
                        GeoIntersect = LineArcIntersect(MyGeo.Lines(SelB.Index), MyGeo.Arcs(SelA.Index), iPoints)
                    Case "Arc"
                        GeoIntersect = ArcArcIntersect(MyGeo.Arcs(SelA.Index), MyGeo.Arcs(SelB.Index), iPoints)
                    Case "Ellipse"
                        GeoIntersect = EllipseArcIntersect(MyGeo.Ellipses(SelB.Index), MyGeo.Arcs(SelA.Index), iPoints)
                    Case "Spline"
                        GeoIntersect = SplineArcIntersect(MyGeo.Splines(SelB.Index), MyGeo.Arcs(SelA.Index), iPoints)
                    Case "PolyLine"
                        GeoIntersect = PolyLineArcIntersect(MyGeo.PolyLines(SelB.Index), MyGeo.Arcs(SelA.Index), iPoints)
                End Select

            Case "Ellipse"
                Select Case SelB.Type
                    Case "Line"
                        GeoIntersect = LineEllipseIntersect(MyGeo.Lines(SelB.Index), MyGeo.Ellipses(SelA.Index), iPoints)
                    Case "Arc"
                        GeoIntersect = EllipseArcIntersect(MyGeo.Ellipses(SelA.Index), MyGeo.Arcs(SelB.Index), iPoints)
                    Case "Ellipse"
                        ' Both operands are ellipses here, yet B is passed before A, the reverse
                        ' of the Arc/Arc and Spline/Spline cases.
                        GeoIntersect = EllipseEllipseIntersect(MyGeo.Ellipses(SelB.Index), MyGeo.Ellipses(SelA.Index), iPoints)
                    Case "Spline"
                        GeoIntersect = SplineEllipseIntersect(MyGeo.Splines(SelB.Index), MyGeo.Ellipses(SelA.Index), iPoints)
                    Case "PolyLine"
                        GeoIntersect = PolyLineEllipseIntersect(MyGeo.PolyLines(SelB.Index), MyGeo.Ellipses(SelA.Index), iPoints)
                End Select

            Case "Spline"
                Select Case SelB.Type
                    Case "Line"
                        GeoIntersect = SplineLineIntersect(MyGeo.Splines(SelA.Index), MyGeo.Lines(SelB.Index), iPoints)
                    Case "Arc"
                        GeoIntersect = SplineArcIntersect(MyGeo.Splines(SelA.Index), MyGeo.Arcs(SelB.Index), iPoints)
                    Case "Ellipse"
                        GeoIntersect = SplineEllipseIntersect(MyGeo.Splines(SelA.Index), MyGeo.Ellipses(SelB.Index), iPoints)
                    Case "Spline"
                        GeoIntersect = SplineSplineIntersect(MyGeo.Splines(SelA.Index), MyGeo.Splines(SelB.Index), iPoints)
                    Case "PolyLine"
                        GeoIntersect = PolyLineSplineIntersect(MyGeo.PolyLines(SelB.Index), MyGeo.Splines(SelA.Index), iPoints)
                End Select


            Case "PolyLine"
                Select Case SelB.Type
                    Case "Line"
                        GeoIntersect = PolyLineLineIntersect(MyGeo.PolyLines(SelA.Index), MyGeo.Lines(SelB.Index), iPoints)
                    Case "Arc"
                        GeoIntersect = PolyLineArcIntersect(MyGeo.PolyLines(SelA.Index), MyGeo.Arcs(SelB.Index), iPoints)
                    Case "Ellipse"
                        GeoIntersect = PolyLineEllipseIntersect(MyGeo.PolyLines(SelA.Index), MyGeo.Ellipses(SelB.Index), iPoints)
                    Case "Spline"
                        GeoIntersect = PolyLineSplineIntersect(MyGeo.PolyLines(SelA.Index), MyGeo.Splines(SelB.Index), iPoints)
                    Case "PolyLine"
                        GeoIntersect = PolyLinePolyLineIntersect(MyGeo.PolyLines(SelA.Index), MyGeo.PolyLines(SelB.Index), iPoints)
                End Select

            Case Else
                ' Only an unrecognized SelA.Type reaches this branch; an unrecognized SelB.Type
                ' matches no inner case, which leaves iPoints untouched and the Short return at
                ' its default of 0.
                Return -1
        End Select
    End Function

#Region "Intersections"
    ' --------------------------------------------------------------------
    '  POLYLINE  Intersections
    ' --------------------------------------------------------------------
    Private Function PolyLineArcIntersect(ByRef MyPolyLine As CadPolyLine, ByRef MyArc As CadArc, _
                                        ByRef iPoints() As CadPoint) As Short
        ' Starts from Nothing so a caller sees an empty result when no point is accepted, and so
        ' the first ReDim Preserve creates the array from scratch.
        iPoints = Nothing
        Dim TempPoints() As CadPoint
        Dim Count As Short
        Dim Tempcount As Short
        Dim cnt2 As Short
        Dim MyLine As CadLine

        ' Each pass treats Vertex(cnt2 - 1) to Vertex(cnt2) as one straight segment; with fewer
        ' than two vertices the loop never runs and the function returns -1.
        For cnt2 = 1 To UBound(MyPolyLine.Vertex)
            MyLine.P1 = MyPolyLine.Vertex(cnt2 - 1)
            MyLine.P2 = MyPolyLine.Vertex(cnt2)
            ' The loop bound is the upper index returned by LineArcIntersect, so a result of -1
            ' skips the body; TempPoints is refilled by each call.
            For Tempcount = 0 To LineArcIntersect(MyLine, MyArc, TempPoints)
                'anzahl schnittpunkte dazu
                If TempPoints(Tempcount).Layer.Color = ColorTranslator.ToOle(Color.Blue) Or _
                                    TempPoints(Tempcount).Layer.Color = ColorTranslator.ToOle(Color.Red) Or _
                                    cnt2 = 1 Or _
                                    cnt2 = UBound(MyPolyLine.Vertex) Then
                    ' On the first segment, points farther from Vertex(0) than from Vertex(1) are
                    ' dropped. For example, with Vertex(0) = (0,0) and Vertex(1) = (10,0), a point
                    ' at (-3,0) is kept (3 is not more than 13), while (6,0) is dropped (6 > 4).
                    If (cnt2 = 1 AndAlso PtLen(MyPolyLine.Vertex(0), TempPoints(Tempcount)) > PtLen(MyPolyLine.Vertex(1), TempPoints(Tempcount))) = False Then
                        ' The mirror rule for the last segment keeps only points no farther from
                        ' the final vertex than from the one before it; a point colored blue or
                        ' red on an inner segment is taken without either distance test.
                        If (cnt2 = UBound(MyPolyLine.Vertex) AndAlso PtLen(MyPolyLine.Vertex(cnt2), TempPoints(Tempcount)) > PtLen(MyPolyLine.Vertex(cnt2 - 1), TempPoints(Tempcount))) = False Then
                            ' The array grows by exactly one slot per accepted point, so its upper
                            ' bound always equals Count - 1.
                            ReDim Preserve iPoints(Count)
                            iPoints(Count) = TempPoints(Tempcount)
                            Count += 1
                        End If
                    End If
                End If
            Next
        Next
        ' Count - 1 is the upper index of iPoints, or -1 when no point passed the filters.
        Return Count - 1
    End Function

    Private Function PolyLineEllipseIntersect(ByRef MyPolyLine As CadPolyLine, ByRef MyEllipse As CadEllipse, _
                                          ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing
        Dim TempPoints() As CadPoint
        Dim Count As Short
        Dim Tempcount As Short
        Dim cnt2 As Short
        Dim MyLine As CadLine

        ' Same segment walk and filtering as the arc version, with LineEllipseIntersect producing
        ' the candidate points.
        For cnt2 = 1 To UBound(MyPolyLine.Vertex)
            MyLine.P1 = MyPolyLine.Vertex(cnt2 - 1)
            MyLine.P2 = MyPolyLine.Vertex(cnt2)
            For Tempcount = 0 To LineEllipseIntersect(MyLine, MyEllipse, TempPoints)
                'anzahl schnittpunkte dazu
                If TempPoints(Tempcount).Layer.Color = ColorTranslator.ToOle(Color.Blue) Or _
                                    TempPoints(Tempcount).Layer.Color = ColorTranslator.ToOle(Color.Red) Or _
                                    cnt2 = 1 Or _
                                    cnt2 = UBound(MyPolyLine.Vertex) Then
                    If (cnt2 = 1 AndAlso PtLen(MyPolyLine.Vertex(0), TempPoints(Tempcount)) > PtLen(MyPolyLine.Vertex(1), TempPoints(Tempcount))) = False Then
                        ' When the polyline has only two vertices, this segment is both first and
                        ' last, so both distance tests apply and only points equally far from the
                        ' two vertices survive.
                        If (cnt2 = UBound(MyPolyLine.Vertex) AndAlso PtLen(MyPolyLine.Vertex(cnt2), TempPoints(Tempcount)) > PtLen(MyPolyLine.Vertex(cnt2 - 1), TempPoints(Tempcount))) = False Then
                            ReDim Preserve iPoints(Count)
                            iPoints(Count) = TempPoints(Tempcount)
                            Count += 1
                        End If
                    End If
                End If
            Next
        Next
        Return Count - 1
    End Function

    Private Function PolyLineSplineIntersect(ByRef MyPolyLine As CadPolyLine, ByRef MySPline As CadSpline, _
                                   ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing
        Dim TempPoints() As CadPoint
        Dim Count As Short
        Dim Tempcount As Short
        Dim cnt2 As Short
        Dim MyLine As CadLine

        For cnt2 = 1 To UBound(MyPolyLine.Vertex)
            MyLine.P1 = MyPolyLine.Vertex(cnt2 - 1)
            MyLine.P2 = MyPolyLine.Vertex(cnt2)
            ' Unlike the arc, ellipse and line versions, every point returned for every segment is
            ' kept, with no color or end-segment test.
            For Tempcount = 0 To SplineLineIntersect(MySPline, MyLine, TempPoints)
                'anzahl schnittpunkte dazu
                ReDim Preserve iPoints(Count)
                iPoints(Count) = TempPoints(Tempcount)
                Count += 1
            Next
        Next
        Return Count - 1
    End Function

    Private Function PolyLineLineIntersect(ByRef MyPolyLine As CadPolyLine, ByRef MyLine As CadLine, _
                                    ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing
        Dim TempPoints() As CadPoint
        Dim Count As Short
        Dim cnt2 As Short
        Dim BackLine As CadLine


        For cnt2 = 1 To UBound(MyPolyLine.Vertex)
            BackLine.P1 = MyPolyLine.Vertex(cnt2 - 1)
            BackLine.P2 = MyPolyLine.Vertex(cnt2)
            ' A result equal to False, that is zero, is taken to mean one point sits at
            ' TempPoints(0); any other result skips the segment.
            If LineLineIntersect(BackLine, MyLine, TempPoints) = False Then 'anzahl schnittpunkte dazu
                ' The same acceptance rules as the arc version apply to the single point: colored
                ' red or blue, or lying on the first or last segment, and then the two end-segment
                ' distance tests.
                If TempPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Red) Or _
                   TempPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue) Or _
                   cnt2 = 1 Or _
                   cnt2 = UBound(MyPolyLine.Vertex) Then
                    If (cnt2 = 1 AndAlso PtLen(MyPolyLine.Vertex(0), TempPoints(0)) > PtLen(MyPolyLine.Vertex(1), TempPoints(0))) = False Then
                        If (cnt2 = UBound(MyPolyLine.Vertex) AndAlso PtLen(MyPolyLine.Vertex(cnt2), TempPoints(0)) > PtLen(MyPolyLine.Vertex(cnt2 - 1), TempPoints(0))) = False Then
                            ReDim Preserve iPoints(Count)
                            iPoints(Count) = TempPoints(0)
                            Count += 1
                        End If
                    End If
                End If
            End If
        Next
        ' Upper index of the gathered points, or -1 if no segment produced an accepted point.
        Return Count - 1
    End Function

    Private Function PolyLinePolyLineIntersect(ByRef PolyLineA As CadPolyLine, ByRef PolyLineB As CadPolyLine, _
                                               ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing
        Dim TempPoints() As CadPoint
        Dim Count As Short
        Dim TempLine1, TempLine2 As CadLine
        Dim l, i, t As Short


        ' First pass: each segment of A is tested as a plain line against polyline B, so B's
        ' end-segment rules decide which points count.
        For i = 1 To UBound(PolyLineA.Vertex)
            TempLine1.P1 = PolyLineA.Vertex(i - 1)
            TempLine1.P2 = PolyLineA.Vertex(i)
            ' The >= 0 check matters because PolyLineLineIntersect leaves TempPoints as Nothing
            ' when it finds no point, and UBound on Nothing would raise an error.
            If PolyLineLineIntersect(PolyLineB, TempLine1, TempPoints) >= 0 Then
                For t = 0 To UBound(TempPoints)
                    ReDim Preserve iPoints(Count)
                    iPoints(Count) = TempPoints(t)
                    Count += 1
                Next
            End If
        Next
        ' Second pass swaps roles, testing each segment of B against polyline A under A's
        ' end-segment rules; points from both passes are appended with no check for repeats.
        For l = 1 To UBound(PolyLineB.Vertex)
            TempLine2.P1 = PolyLineB.Vertex(l - 1)
            TempLine2.P2 = PolyLineB.Vertex(l)
            If PolyLineLineIntersect(PolyLineA, TempLine2, TempPoints) >= 0 Then
                For t = 0 To UBound(TempPoints)
                    ReDim Preserve iPoints(Count)
                    iPoints(Count) = TempPoints(t)
                    Count += 1
                Next
            End If
        Next

        ' Upper index across both passes combined, or -1 if neither pass produced a point.
        Return Count - 1
    End Function
#End Region


    ''' <summary>
    ''' Returns a copy of the line with its endpoints swapped and the same layer.
    ''' </summary>
    Private Function RevLine(ByRef MyLine As CadLine) As CadLine
        RevLine.P1 = MyLine.P2
        RevLine.P2 = MyLine.P1
        RevLine.Layer = MyLine.Layer
    End Function

    ''' <summary>
    ''' Gives -1, 0 or 1 from the sign of X through Math.Sign; the Object types mean the argument
    ''' and result are late-bound.
    ''' </summary>
    Private Function SIGN(ByRef X As Object) As Object
        SIGN = System.Math.Sign(X)
    End Function

    ''' <summary>
    ''' Fills sPoints with Count points along the ellipse from StartPt, each at the end of a step of
    ''' length Dist from the previous one, and sAngles with the matching EllipseAngle values.
    ''' </summary>
    Private Sub SpaceEllipse(ByRef MyEllipse As CadEllipse, ByRef StartPt As CadPoint, ByRef Dist As Single, _
                       ByRef Count As Short, ByRef SidePt As CadPoint, ByRef sPoints() As CadPoint, ByRef sAngles() As Single)
        sPoints = Nothing
        sAngles = Nothing
        Dim cnt As Short
        Dim iAng As Single
        Dim ftAngle As Single
        Dim FtAng2 As Short
        Dim MyLine As CadLine
        Dim Dir As Short

        ' ERKENNEN WELCHE SEITE DER PARALLELEN
        MyLine = cAngLine(90 + EllipsePtAngle(MyEllipse, StartPt), StartPt, 1, True)
        ' The difference between the reference line's angle and the direction from StartPt to
        ' SidePt is folded into -180..180. For example, 30 - 200 = -170, which is below -90, so
        ' Dir becomes -1.
        ftAngle = cAngle(MyLine) - PtPtAngle(StartPt, SidePt)
        If ftAngle > 180 Then ftAngle = ftAngle - 360
        If ftAngle < -180 Then ftAngle = ftAngle + 360

        ' The angle from F1 to F2 is stored in a Short, so any fraction is rounded before the 90
        ' to 270 test.
        FtAng2 = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        If ftAngle >= 0 Then
            Dir = IIf(ftAngle > 90, -1, 1)
        Else
            Dir = IIf(ftAngle < -90, -1, 1)
        End If
        ' A focal axis pointing into the left half-plane (90 to 270 inclusive) reverses the chosen
        ' direction.
        If FtAng2 >= 90 And FtAng2 <= 270 Then Dir *= -1
        iAng = EllipsePtAngle(MyEllipse, StartPt)
        ' ERSTER PUNKT 
        ReDim Preserve sPoints(0)
        ' The first point is rebuilt from StartPt's angle on the ellipse instead of copying
        ' StartPt, and it is written even when Count is 0 or 1.
        sPoints(0) = EllipsePt(MyEllipse, iAng)
        sPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue)
        sPoints(0).Layer.Width = 3
        ReDim Preserve sAngles(0)
        sAngles(0) = EllipseAngle(iAng, MyEllipse)

        For cnt = 1 To Count - 1
            ReDim Preserve sPoints(cnt)
            sPoints(cnt) = EllipseLenPt(MyEllipse, iAng, Dist, Dir)
            sPoints(cnt).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            sPoints(cnt).Layer.Width = 3
            ' The angle for the next step is recomputed from the point just placed, so each step
            ' starts from the actual previous point.
            iAng = EllipsePtAngle(MyEllipse, sPoints(cnt))
            ReDim Preserve sAngles(cnt)
            sAngles(cnt) = EllipseAngle(iAng, MyEllipse)
        Next
    End Sub

    ''' <summary>
    ''' Fills sPoints with Count points on the arc from StartPt, spaced by the angle that spans an
    ''' arc length of Dist, and sAngles with the raw angle of each point.
    ''' </summary>
    Private Sub SpaceArc(ByRef MyArc As CadArc, ByRef StartPt As CadPoint, ByRef Dist As Single, _
                        ByRef Count As Short, ByRef SidePt As CadPoint, ByRef sPoints() As CadPoint, ByRef sAngles() As Single)
        sPoints = Nothing
        sAngles = Nothing
        Dim cnt As Short
        Dim iAng, ftAngle As Single
        Dim Dir As Short
        Dim ArcDist As Single
        Dim MyLine As CadLine

        ' ERKENNEN WELCHE SEITE DER PARALLELEN
        MyLine = cAngLine(90 + ArcPtAngle(MyArc, StartPt), StartPt, 1, False)
        ftAngle = cAngle(MyLine) - PtPtAngle(StartPt, SidePt)
        If ftAngle > 180 Then ftAngle = ftAngle - 360
        If ftAngle < -180 Then ftAngle = ftAngle + 360
        If ftAngle >= 0 Then
            Dir = IIf(ftAngle > 90, -1, 1)
        Else
            Dir = IIf(ftAngle < -90, -1, 1)
        End If


        iAng = ArcPtAngle(MyArc, StartPt)
        ' Converts the length Dist into degrees of arc. For example, Radius 10 and Dist 5 give 5 /
        ' 62.83 * 360, about 28.65 degrees per step.
        ArcDist = Dist / (2 * Pi * MyArc.Radius) * 360

        ' Point 0 sits at StartPt's own angle; with Count 0 the loop is skipped and sPoints stays
        ' Nothing.
        For cnt = 0 To Count - 1
            ReDim Preserve sPoints(cnt)
            sPoints(cnt) = ArcPt(MyArc, iAng)
            sPoints(cnt).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            sPoints(cnt).Layer.Width = 3
            ReDim Preserve sAngles(cnt)
            sAngles(cnt) = iAng
            ' The angle is never wrapped, so later entries in sAngles can run past 360 or below 0.
            iAng += ArcDist * Dir
        Next

    End Sub

    ''' <summary>
    ''' Fills sPoints with Count points along the line's direction, starting at StartPt and stepping
    ''' by Dist, and sAngles with the line's angle for each point.
    ''' </summary>
    Private Sub SpaceLine(ByRef MyLine As CadLine, ByRef StartPt As CadPoint, ByRef Dist As Single, _
                          ByRef Count As Short, ByRef SidePt As CadPoint, ByRef sPoints() As CadPoint, ByRef sAngles() As Single)
        sPoints = Nothing
        sAngles = Nothing
        Dim cnt As Short
        Dim MyAngle, ftangle As Single
        Dim Dir As Short

        ' ERKENNEN WELCHE SEITE DER PARALLELEN
        MyAngle = cAngle(MyLine)
        ' Same side test as the arc and ellipse versions, but the line's own angle is the
        ' reference, so a SidePt behind StartPt along the line gives Dir = -1.
        ftangle = MyAngle - PtPtAngle(StartPt, SidePt)
        If ftangle > 180 Then ftangle = ftangle - 360
        If ftangle < -180 Then ftangle = ftangle + 360
        If ftangle >= 0 Then
            Dir = IIf(ftangle > 90, -1, 1)
        Else
            Dir = IIf(ftangle < -90, -1, 1)
        End If

        For cnt = 0 To Count - 1
            ReDim Preserve sPoints(cnt)
            sPoints(cnt).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            sPoints(cnt).Layer.Width = 3
            ' Point cnt lies cnt * Dist from StartPt, and point 0 equals StartPt. For example,
            ' angle 0, Dist 2 and Dir -1 give X offsets 0, -2 and -4.
            sPoints(cnt).X = StartPt.X + Cos(MyAngle * Pi / 180) * Dist * cnt * Dir
            sPoints(cnt).Y = StartPt.Y + Sin(MyAngle * Pi / 180) * Dist * cnt * Dir
            ReDim Preserve sAngles(cnt)
            ' Every entry is the line's angle, whatever the value of Dir.
            sAngles(cnt) = MyAngle
        Next
    End Sub

End Class

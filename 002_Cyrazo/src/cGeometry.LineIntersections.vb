' Intersection and box-selection helpers for CAD geometry. The line/ellipse and arc/ellipse
' routines move the other shape into the ellipse's own frame: its center is the midpoint of the
' foci, and the focal axis is turned horizontal. They solve the standard ellipse equation there,
' rotate each candidate back, and mark it with a layer color. LineLineIntersect solves two
' segments parametrically and colors the one result by which segments contain it. SelectFromBox
' normalizes a drag rectangle and collects typed indexes of every entity category that touches it.
' For inserts it calls itself on their expanded geometry.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cGeometry

    ''' <summary>
    ''' Returns the index of the last stored point: 0 for one point, 1 for two. It returns -1 when
    ''' the first candidate fails the on-ellipse test. Point colors are Blue when the point lies
    ''' within both the ellipse sweep and the segment, and Red when it is outside the sweep but on
    ''' the segment. Yellow means within the sweep but off the segment, and Lime means off both.
    ''' </summary>
    Private Function LineEllipseIntersect(ByRef MyLine As CadLine, ByRef MyEllipse As CadEllipse, ByRef iPoints() As CadPoint) As Short
        ' With Resume Next, any failing statement is skipped and execution carries on with the
        ' following one.
        On Error GoTo ErrSub
        Dim I As Short
        iPoints = Nothing
        Dim E1 As Single
        Dim Ang1 As Single
        Dim Ang2 As Single
        Ang1 = MyEllipse.Angle1
        Ang2 = MyEllipse.Angle2
        ' Unwraps a sweep that crosses zero so the range is increasing, e.g. 300..30 becomes
        ' 300..390.
        If Ang2 < Ang1 Then Ang2 = Ang2 + 360
        Dim DF As Single
        DF = PtLen(MyEllipse.F1, MyEllipse.F2)
        Dim DM As Single
        ' The sum of the distances from the foci to a point on the ellipse is the major axis 2A.
        ' Example: foci (-3,0) and (3,0) with P1 (5,0) give DM 8+2=10, A=5, DF=6, and
        ' B=sqrt(25-9)=4.
        DM = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        Dim A As Single
        A = DM / 2
        Dim B As Single
        B = System.Math.Sqrt((DM / 2) ^ 2 - (DF / 2) ^ 2)
        Dim CX As Single
        Dim CY As Single
        CX = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        CY = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        Dim EAng As Single
        EAng = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        ' Coincident foci have no direction, so the rotation is skipped and the shape is handled
        ' as axis-aligned.
        If MyEllipse.F1.X = MyEllipse.F2.X And MyEllipse.F1.Y = MyEllipse.F2.Y Then EAng = 0
        Dim LineR As CadLine
        LineR = MyLine
        ' Rotating by -EAng and then shifting by the foci midpoint places the ellipse at the
        ' origin with its focal axis on X, so x²/A²+y²/B²=1 applies.
        If EAng <> 0 Then LineR = RotateLine(MyLine, EllipseCenter(MyEllipse), -EAng)
        LineR = MoveLine(LineR, -CX, -CY)
        Dim M As Single
        M = CSlope(LineR)
        Dim C As Single
        ' The rotated line is expressed as y = M·x + C for the closed-form roots below.
        C = LineR.P1.Y - M * LineR.P1.X
        Dim IP1 As CadPoint
        Dim IX1 As Single
        Dim IY1 As Single
        ' Flags a rotated line that is vertical, or an original line perpendicular to the focal
        ' axis. In that case X is taken directly from the line and only Y is computed.
        If cAngle(LineR) = 90 Or cAngle(LineR) = 270 Then E1 = True
        If System.Math.Abs(EAng - cAngle(MyLine)) = 90 Or System.Math.Abs(EAng - cAngle(MyLine)) = 270 Then E1 = True
        If Not E1 Then
            ' Substituting y=Mx+C into the ellipse gives the roots x = (-A²MC ±
            ' AB·sqrt(A²M²+B²-C²))/(A²M²+B²); this is the minus root. Abs keeps Sqrt defined when
            ' the line misses, and the focal-sum test below rejects that point. Example: A=5, B=4,
            ' M=0, C=0 gives IX1=-80/16=-5, IY1=0.
            IX1 = (-(A * (B * System.Math.Sqrt(System.Math.Abs(A ^ 2 * M ^ 2 + B ^ 2 - C ^ 2)) + A * C * M))) / (A ^ 2 * M ^ 2 + B ^ 2)
            IY1 = M * IX1 + C
        Else
            IX1 = LineR.P1.X
            IY1 = (B * (B * C - A * M * System.Math.Sqrt(System.Math.Abs(A ^ 2 * M ^ 2 + B ^ 2 - C ^ 2)))) / (A ^ 2 * M ^ 2 + B ^ 2)
        End If

        IP1.Layer.Width = 3
        IP1.Layer.Color = ColorTranslator.ToOle(Color.Blue)
        ' The same rotation and the midpoint offset map the solution back into drawing
        ' coordinates.
        IP1.X = RotX(IX1, IY1, EAng) + CX
        IP1.Y = RotY(IX1, IY1, EAng) + CY
        ' Rounding both focal sums to three decimals acts as the on-ellipse tolerance. A candidate
        ' whose sum differs after rounding ends the function with -1.
        If VB6.Format(PtLen(IP1, MyEllipse.F1) + PtLen(IP1, MyEllipse.F2), "0.000") = VB6.Format(DM, "0.000") Then
            ReDim Preserve iPoints(I)
            iPoints(I) = IP1
            Dim MyAngle As Single
            MyAngle = PtPtAngle(EllipseCenter(MyEllipse), IP1)
            ' The point's angle from the center, passed through EllipseAngle, is tested against
            ' the unwrapped sweep Ang1..Ang2.
            If Not InsideAngles(EllipseAngle(MyAngle, MyEllipse), Ang1, Ang2) Then
                iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Red)
            End If
            ' PtInLine checks the point against the original, unrotated segment.
            If Not PtInLine(MyLine, IP1) Then
                If iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then
                    iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Yellow)
                Else
                    iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Lime)
                End If
            End If
            I = I + 1
        Else
            LineEllipseIntersect = -1 : Exit Function
        End If
        Dim IX2 As Single
        Dim IY2 As Single
        If Not E1 Then
            ' This is the plus root of the same quadratic.
            IX2 = (A * (B * System.Math.Sqrt(System.Math.Abs(A ^ 2 * M ^ 2 + B ^ 2 - C ^ 2)) - A * C * M)) / (A ^ 2 * M ^ 2 + B ^ 2)
            IY2 = M * IX2 + C
        Else
            IX2 = LineR.P1.X
            IY2 = (-B * (B * C - A * M * System.Math.Sqrt(System.Math.Abs(A ^ 2 * M ^ 2 + B ^ 2 - C ^ 2))) / (A ^ 2 * M ^ 2 + B ^ 2))
        End If
        IP1.X = RotX(IX2, IY2, EAng) + CX
        IP1.Y = RotY(IX2, IY2, EAng) + CY
        ' A tangent line yields identical roots, so the second point is stored only when it
        ' differs from the first.
        If IX1 <> IX2 Or IY1 <> IY2 Then
            ReDim Preserve iPoints(I)
            iPoints(I) = IP1
            Dim MyAngle As Single
            MyAngle = PtPtAngle(EllipseCenter(MyEllipse), IP1)
            If Not InsideAngles(EllipseAngle(MyAngle, MyEllipse), Ang1, Ang2) Then
                iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Red)
            End If
            If Not PtInLine(MyLine, IP1) Then
                If iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then
                    iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Yellow)
                Else
                    iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Lime)
                End If
            End If
            I = I + 1
        End If
        LineEllipseIntersect = I - 1
        Exit Function
ErrSub:
        Resume Next
    End Function

    ''' <summary>
    ''' Only the arc's radius is used after the transform, so the arc is solved as a circle x²+y²=R²
    ''' about the ellipse center. Eliminating y gives x² = A²(R²-B²)/(A²-B²). Example: A=5, B=4,
    ''' R=4.5 give x≈3.436 and y≈2.906. Both stored points take the non-negative Y root, and the
    ''' colors reflect only the ellipse sweep.
    ''' </summary>
    Private Function ZZ_MATH_ArcEllipseIntersect(ByRef MyArc As CadArc, ByRef MyEllipse As CadEllipse, ByRef iPoints() As CadPoint) As Short
        Dim I As Short
        iPoints = Nothing
        Dim Ang1 As Single
        Dim Ang2 As Single
        Ang1 = MyEllipse.Angle1
        Ang2 = MyEllipse.Angle2
        If Ang2 < Ang1 Then Ang2 = Ang2 + 360
        Dim DF As Single
        DF = PtLen(MyEllipse.F1, MyEllipse.F2)
        Dim DM As Single
        DM = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        Dim A As Single
        A = DM / 2
        Dim B As Single
        B = System.Math.Sqrt((DM / 2) ^ 2 - (DF / 2) ^ 2)
        Dim CX As Single
        Dim CY As Single
        CX = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        CY = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        Dim EAng As Single
        EAng = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        If MyEllipse.F1.X = MyEllipse.F2.X And MyEllipse.F1.Y = MyEllipse.F2.Y Then EAng = 0
        Dim ArcR As CadArc
        ArcR = RotateArc(MyArc, EllipseCenter(MyEllipse), -EAng)
        ArcR = MoveArc(ArcR, -CX, -CY)
        Dim R As Single
        R = ArcR.Radius
        Dim IX1 As Single
        Dim IY1 As Single
        IX1 = A * System.Math.Sqrt(System.Math.Abs(R ^ 2 - B ^ 2)) / System.Math.Sqrt(System.Math.Abs(A ^ 2 - B ^ 2))
        IY1 = System.Math.Sqrt(System.Math.Abs(R ^ 2 - IX1 ^ 2))
        Dim IP1 As CadPoint
        IP1.Layer.Width = 3
        IP1.Layer.Color = ColorTranslator.ToOle(Color.Blue)
        IP1.X = RotX(IX1, IY1, EAng) + CX
        IP1.Y = RotY(IX1, IY1, EAng) + CY
        If VB6.Format(PtLen(IP1, MyEllipse.F1) + PtLen(IP1, MyEllipse.F2), "0.000") = VB6.Format(DM, "0.000") Then
            ' Plain ReDim is enough here because iPoints was cleared on entry and this is its
            ' first element.
            ReDim iPoints(I)
            iPoints(I) = IP1
            Dim MyAngle As Single
            MyAngle = PtPtAngle(EllipseCenter(MyEllipse), IP1)
            If Not InsideAngles(EllipseAngle(MyAngle, MyEllipse), Ang1, Ang2) Then
                iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Red)
            End If
            I = I + 1
        Else
            ZZ_MATH_ArcEllipseIntersect = -1 : Exit Function
        End If
        Dim IX2 As Single
        Dim IY2 As Single
        IX2 = -A * System.Math.Sqrt(System.Math.Abs(R ^ 2 - B ^ 2)) / System.Math.Sqrt(System.Math.Abs(A ^ 2 - B ^ 2))
        IY2 = System.Math.Sqrt(System.Math.Abs(R ^ 2 - IX1 ^ 2))
        IP1.X = RotX(IX2, IY2, EAng) + CX
        IP1.Y = RotY(IX2, IY2, EAng) + CY
        If IX1 <> IX2 Or IY1 <> IY2 Then
            ReDim Preserve iPoints(I)
            iPoints(I) = IP1
            Dim MyAngle As Single
            MyAngle = PtPtAngle(EllipseCenter(MyEllipse), IP1)
            If Not InsideAngles(EllipseAngle(MyAngle, MyEllipse), Ang1, Ang2) Then
                iPoints(I).Layer.Color = ColorTranslator.ToOle(Color.Red)
            End If
            I = I + 1
        End If
        ZZ_MATH_ArcEllipseIntersect = I - 1
    End Function

    ''' <summary>
    ''' Segments are written as Line1.P1+Ua·DIR(1) and Line2.P1+Ub·DIR(2). Nume is the cross product
    ''' of the directions, so parallel or zero-length input returns -1 with iPoints left Nothing.
    ''' Otherwise it returns 0, the index of the single point. Example: (0,0)-(2,0) against
    ''' (1,-1)-(1,1) gives Nume=4, Ua=Ub=0.5, and the point (1,0) colored Blue.
    ''' </summary>
    Private Function LineLineIntersect(ByRef Line1 As CadLine, ByRef Line2 As CadLine, ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing

        Dim U As Short
        Dim Nume As Double
        Dim Ua As Double
        Dim Ub As Double
        Dim DIR(0 To 2) As CadPoint

        DIR(0).X = Line1.P1.X - Line2.P1.X
        DIR(0).Y = Line1.P1.Y - Line2.P1.Y
        DIR(1).X = Line1.P2.X - Line1.P1.X
        DIR(1).Y = Line1.P2.Y - Line1.P1.Y
        DIR(2).X = Line2.P2.X - Line2.P1.X
        DIR(2).Y = Line2.P2.Y - Line2.P1.Y

        U = -1
        Nume = DIR(2).Y * DIR(1).X - DIR(2).X * DIR(1).Y

        If Nume <> 0 Then

            ReDim iPoints(0)
            Ua = (DIR(2).X * DIR(0).Y - DIR(2).Y * DIR(0).X) / Nume
            Ub = (DIR(1).X * DIR(0).Y - DIR(1).Y * DIR(0).X) / Nume

            ' Bit 1 means the point lies on Line1 and bit 2 means it lies on Line2. Endpoints
            ' count because IsBetween is inclusive by default. The result selects Yellow for 0,
            ' Red for 1, Lime for 2 and Blue for 3.
            U = IIf(IsBetween(Ua, 0, 1), 1, 0) Or IIf(IsBetween(Ub, 0, 1), 2, 0)
            iPoints(0).X = Line1.P1.X + Ua * DIR(1).X
            iPoints(0).Y = Line1.P1.Y + Ua * DIR(1).Y
        End If
        Select Case U
            Case -1
                LineLineIntersect = -1
            Case 0
                iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Yellow)
                iPoints(0).Layer.Width = 3
                LineLineIntersect = 0
            Case 1
                iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Red)
                iPoints(0).Layer.Width = 3
                LineLineIntersect = 0
            Case 2
                iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Lime)
                iPoints(0).Layer.Width = 3
                LineLineIntersect = 0
            Case 3
                iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                iPoints(0).Layer.Width = 3
                LineLineIntersect = 0
        End Select

    End Function

    ''' <summary>
    ''' Gives the angle at P2 from ray P2→P1 to ray P2→P3, passed through dAngle. When two of the
    ''' points coincide, it returns the direction of whichever ray is still defined, or P2→P3 when
    ''' P1 equals P3.
    ''' </summary>
    Private Function TriPtAngle(ByRef P1 As CadPoint, ByRef P2 As CadPoint, ByRef P3 As CadPoint) As Single
        Dim L1 As New CadLine
        L1.P1 = P2
        L1.P2 = P1
        Dim L2 As New CadLine
        L2.P1 = P2
        L2.P2 = P3
        If P1.X = P2.X And P1.Y = P2.Y Then
            TriPtAngle = cAngle(L2)
        ElseIf P2.X = P3.X And P2.Y = P3.Y Then
            TriPtAngle = cAngle(L1)
        ElseIf P3.X = P1.X And P3.Y = P1.Y Then
            TriPtAngle = cAngle(L2)
        Else
            TriPtAngle = cAngle(L2) - cAngle(L1)
        End If
        TriPtAngle = dAngle(TriPtAngle)
    End Function

    Private Function IsBetween(ByVal vTestData As _
           Object, ByVal vLowerBound As Object, ByVal _
           vUpperBound As Object, Optional ByVal bInclusive _
           As Boolean = True) As Boolean
        ' Equal bounds return the default False, even when the test value equals them.
        If vLowerBound = vUpperBound Then Exit Function
        ' Reversed bounds are swapped, so IsBetween(0.5, 1, 0) is True. The comparisons are
        ' late-bound on Object values.
        If vLowerBound > vUpperBound Then
            Dim vTemp As Object
            vTemp = vLowerBound : vLowerBound = vUpperBound
            vUpperBound = vTemp
        End If
        If bInclusive = True Then
            IsBetween = vTestData >= vLowerBound And vTestData <= vUpperBound
        Else
            IsBetween = vTestData > vLowerBound And vTestData < vUpperBound
        End If
    End Function

    ''' <summary>
    ''' Appends one SelSet per hit, holding a type name and the index into that category of
    ''' MyGeo(GNum). Categories are scanned in a fixed order: points, lines, arcs, ellipses,
    ''' splines, polylines, texts, faces, inserts. ElseIf chains and Exit For keep each entity to at
    ''' most one entry.
    ''' </summary>
    Private Sub SelectFromBox(ByRef SelLine As CadLine, ByRef MyGeo() As Geometry, _
        ByRef GNum As Short, ByRef SelArray() As SelSet)
        On Error GoTo ErrSub
        Dim I As Short
        Dim VCnt As Short
        Dim SCnt As Short
        Dim ITmp2 As Short
        Dim ILine As CadLine
        Dim MyGeoTemp() As Geometry
        Dim SelArrayTemp() As SelSet

        'create box selection
        If SelLine.P1.X > SelLine.P2.X Then Swap(SelLine.P1.X, SelLine.P2.X)
        ' SelLine is passed ByRef, so the caller's rectangle is also left with P1 as the minimum
        ' corner and P2 as the maximum.
        If SelLine.P1.Y > SelLine.P2.Y Then Swap(SelLine.P1.Y, SelLine.P2.Y)

        ' If nothing is hit, SelArray stays Nothing.
        SelArray = Nothing

        'check for point inside box
        ITmp2 = UBound(MyGeo(GNum).Points)
        For I = 0 To ITmp2
            If PtInBox(SelLine, MyGeo(GNum).Points(I)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Point"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        'check for line breaking box
        ITmp2 = UBound(MyGeo(GNum).Lines)
        For I = 0 To ITmp2
            If LineInBox(SelLine, MyGeo(GNum).Lines(I)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Line"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        ' check for arc inside box
        ' check for arc end points in box
        ' check for box going through edges of arc or circle
        ITmp2 = UBound(MyGeo(GNum).Arcs)
        For I = 0 To ITmp2
            ' The first test needs the center inside the box and the diameter below both box
            ' sides. Example: a 10×8 box accepts radius 3, since 6<10 and 6<8. After that, an
            ' endpoint at Angle1 or Angle2 inside the box counts. Last comes a crossing of the box
            ' edges.
            If PtInBox(SelLine, MyGeo(GNum).Arcs(I).Center) And (MyGeo(GNum).Arcs(I).Radius * 2 < System.Math.Abs(SelLine.P2.X - SelLine.P1.X) And MyGeo(GNum).Arcs(I).Radius * 2 < System.Math.Abs(SelLine.P2.Y - SelLine.P1.Y)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Arc"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            ElseIf PtInBox(SelLine, ArcPt(MyGeo(GNum).Arcs(I), MyGeo(GNum).Arcs(I).Angle1)) Or PtInBox(SelLine, ArcPt(MyGeo(GNum).Arcs(I), MyGeo(GNum).Arcs(I).Angle2)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Arc"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            ElseIf BoxArcIntersect(SelLine, MyGeo(GNum).Arcs(I)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Arc"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        'check for ellipse
        'first determine if the center is in the box
        'then check if the end points are in the box for the arcs.
        'then figure the extents to the ellipse and check if they fit in the box
        ITmp2 = UBound(MyGeo(GNum).Ellipses)
        For I = 0 To ITmp2
            ' Ellipses use the same three-stage test as arcs, with EllipseInBox replacing the
            ' diameter check.
            If PtInBox(SelLine, EllipseCenter(MyGeo(GNum).Ellipses(I))) And EllipseInBox(SelLine, MyGeo(GNum).Ellipses(I)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Ellipse"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            ElseIf PtInBox(SelLine, EllipsePt(MyGeo(GNum).Ellipses(I), MyGeo(GNum).Ellipses(I).Angle1)) Or PtInBox(SelLine, EllipsePt(MyGeo(GNum).Ellipses(I), MyGeo(GNum).Ellipses(I).Angle2)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Ellipse"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            ElseIf BoxEllipseIntersect(SelLine, MyGeo(GNum).Ellipses(I)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Ellipse"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        'check for spline
        ITmp2 = UBound(MyGeo(GNum).Splines)
        For I = 0 To ITmp2
            If SplineInBox(MyGeo(GNum).Splines(I), SelLine) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Spline"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        ' check for polylines
        ITmp2 = UBound(MyGeo(GNum).PolyLines)
        For I = 0 To ITmp2
            ' Each consecutive vertex pair is tested as a segment. Exit For stops at the first hit
            ' so a polyline is listed once, and a single-vertex polyline runs no iterations.
            For VCnt = 0 To UBound(MyGeo(GNum).PolyLines(I).Vertex) - 1
                If LineInBox(SelLine, VLine(MyGeo(GNum).PolyLines(I).Vertex(VCnt).X, MyGeo(GNum).PolyLines(I).Vertex(VCnt).Y, MyGeo(GNum).PolyLines(I).Vertex(VCnt + 1).X, MyGeo(GNum).PolyLines(I).Vertex(VCnt + 1).Y)) Then
                    ReDim Preserve SelArray(SCnt)
                    SelArray(SCnt).Type = "PolyLine"
                    SelArray(SCnt).Index = I
                    SCnt = SCnt + 1
                    Exit For
                End If
            Next
        Next

        'check for texts
        ITmp2 = UBound(MyGeo(GNum).Text)
        For I = 0 To ITmp2
            ' A text is tested as a segment from its Start along its Angle for its Length.
            ILine = cAngLine(MyGeo(GNum).Text(I).Angle, MyGeo(GNum).Text(I).Start, MyGeo(GNum).Text(I).Length, False)
            If LineInBox(SelLine, ILine) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Text"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        'check for faces
        If MyGeo(GNum).Faces IsNot Nothing Then MyGeo(GNum).Faces.Initialize()
        ITmp2 = UBound(MyGeo(GNum).Faces)
        For I = 0 To ITmp2
            ' A face is hit when any edge of the triangle Vertex(0), Vertex(1), Vertex(2) touches
            ' the box.
            If LineInBox(SelLine, VLine(MyGeo(GNum).Faces(I).Vertex(0).X, MyGeo(GNum).Faces(I).Vertex(0).Y, MyGeo(GNum).Faces(I).Vertex(1).X, MyGeo(GNum).Faces(I).Vertex(1).Y)) Or LineInBox(SelLine, VLine(MyGeo(GNum).Faces(I).Vertex(1).X, MyGeo(GNum).Faces(I).Vertex(1).Y, MyGeo(GNum).Faces(I).Vertex(2).X, MyGeo(GNum).Faces(I).Vertex(2).Y)) Or LineInBox(SelLine, VLine(MyGeo(GNum).Faces(I).Vertex(2).X, MyGeo(GNum).Faces(I).Vertex(2).Y, MyGeo(GNum).Faces(I).Vertex(0).X, MyGeo(GNum).Faces(I).Vertex(0).Y)) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Face"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        'check inserts
        ITmp2 = UBound(MyGeo(GNum).Inserts)
        For I = 0 To ITmp2
            ' Each insert is expanded into MyGeoTemp and searched recursively as geometry index 0.
            ' The insert is selected when anything inside it is, and the already-normalized
            ' SelLine makes the inner swap a no-op.
            CreateInsertGeo(MyGeo, MyGeo(GNum).Inserts(I), MyGeoTemp)
            SelectFromBox(SelLine, MyGeoTemp, 0, SelArrayTemp)
            If isSelected(SelArrayTemp) Then
                ReDim Preserve SelArray(SCnt)
                SelArray(SCnt).Type = "Insert"
                SelArray(SCnt).Index = I
                SCnt = SCnt + 1
            End If
        Next

        Exit Sub
ErrSub:
        ' Error 9 sets ITmp2 to -1, so the loop resumed after the failing UBound runs zero times.
        ' Other errors are shown in a message box, and execution continues with the next
        ' statement.
        If Err.Number = 9 Then
            ITmp2 = -1
        Else
            MsgBox(Err.Number & " - " & Err.Description)
        End If
        Resume Next
    End Sub

End Class

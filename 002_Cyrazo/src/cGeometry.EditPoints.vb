' Selection-editing and drawing helpers for cGeometry that work on a Geometry cluster holding
' typed arrays of points, lines, arcs, ellipses, splines, polylines, text, faces and inserts. A
' SelSet names one entity by its Type string and array Index. BreakSelection splits that entity
' and repoints the selection at the new pieces. GeoSelEndPoints and GeoSelEditPoints turn a
' selection into an array of cyan handle points, which ClosestPoint then searches against a picked
' point. DrawCadGeo renders one cluster kind by kind, and the two ellipse routines share one
' parametric formula built from the foci F1 and F2 and a point P1 on the curve.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Color

Partial Friend Class cGeometry


#Region "Geometry Functions"

#Region " Selection "


    ''' <summary>
    ''' Splits the selected entity at bPt and points bSel at the piece appended by the break, which
    ''' is why the new index is read from UBound right after each call. All parameters are ByRef, so
    ''' the caller's selection changes too; types not listed leave everything untouched.
    ''' </summary>
    Private Sub BreakSelection(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef bSel As SelSet, ByRef bPt As CadPoint)
        Select Case bSel.Type
            Case "Line"
                BreakLine(MyGeo, bSel.Index, bPt)
                bSel.Index = UBound(MyGeo.Lines)
            Case "Arc"
                BreakArc(MyGeo, bSel.Index, bPt)
                bSel.Index = UBound(MyGeo.Arcs)
            Case "Ellipse"
                BreakEllipse(MyGeo, bSel.Index, bPt)
                bSel.Index = UBound(MyGeo.Ellipses)
            Case "Spline"
                ' A spline break leaves two polylines at the end of the PolyLines array, so MySel
                ' is reset to hold the second-to-last one and bSel ends up on the last one.
                BreakSpline(MyGeo, bSel.Index, bPt)
                bSel.Type = "PolyLine"
                bSel.Index = UBound(MyGeo.PolyLines) - 1
                ReDim MySel(0)
                MySel(0) = bSel
                bSel.Index = UBound(MyGeo.PolyLines)
            Case "PolyLine"
                BreakPolyLine(MyGeo, bSel.Index, bPt)
                bSel.Index = UBound(MyGeo.PolyLines)
        End Select
    End Sub


#End Region

    ''' <summary>
    ''' Fills ePoints with only the outer ends of the selected entity: both ends for lines, arcs,
    ''' ellipses, splines and polylines, and a single reference point for points, text and inserts.
    ''' </summary>
    Private Sub GeoSelEndPoints(ByRef MyGeo As Geometry, ByRef MySel As SelSet, ByRef ePoints() As CadPoint)
        ' -- Get EndPoints for Selected Entity 

        ' -- Clear Points
        Erase ePoints

        Dim sIndex As Short = MySel.Index
        Dim i As Short

        Select Case MySel.Type
            Case "Point"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Points(sIndex)
            Case "Line"
                ReDim ePoints(1)
                ePoints(0) = MyGeo.Lines(sIndex).P1
                ePoints(1) = MyGeo.Lines(sIndex).P2
            Case "Arc"
                ReDim ePoints(1)
                ' Arc and ellipse ends are computed from their start and end angles rather than
                ' stored, so they follow any change to Angle1 or Angle2.
                ePoints(0) = ArcPt(MyGeo.Arcs(sIndex), MyGeo.Arcs(sIndex).Angle1)
                ePoints(1) = ArcPt(MyGeo.Arcs(sIndex), MyGeo.Arcs(sIndex).Angle2)
            Case "Ellipse"
                ReDim ePoints(1)
                ePoints(0) = EllipsePt(MyGeo.Ellipses(sIndex), MyGeo.Ellipses(sIndex).Angle1)
                ePoints(1) = EllipsePt(MyGeo.Ellipses(sIndex), MyGeo.Ellipses(sIndex).Angle2)
            Case "Spline"
                ReDim ePoints(1)
                ePoints(0) = MyGeo.Splines(sIndex).Vertex(0)
                ePoints(1) = MyGeo.Splines(sIndex).Vertex(UBound(MyGeo.Splines(sIndex).Vertex))
            Case "PolyLine"
                ReDim ePoints(1)
                ePoints(0) = MyGeo.PolyLines(sIndex).Vertex(0)
                ePoints(1) = MyGeo.PolyLines(sIndex).Vertex(UBound(MyGeo.PolyLines(sIndex).Vertex))
            Case "Text"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Text(sIndex).Start
            Case "Insert"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Inserts(sIndex).Base
        End Select

        ' -- Set Endpoint Code
        For i = 0 To UBound(ePoints)
            ' Every returned handle is restyled as a cyan pixel of width 3, so handles draw the
            ' same way whatever the entity's own layer.
            ePoints(i).Layer.Color = ColorTranslator.ToOle(Cyan)
            ePoints(i).Layer.Style = PointStyle.DrawPixel
            ePoints(i).Layer.Width = 3
        Next i

    End Sub

    ''' <summary>
    ''' Like GeoSelEndPoints, but returns every point a user can drag. For an arc that is the centre
    ''' plus both ends (3 points). For an ellipse it is F1, F2, P1 and both angle ends (5 points,
    ''' indices 0 to 4). For splines and polylines it is every vertex.
    ''' </summary>
    Private Sub GeoSelEditPoints(ByRef MyGeo As Geometry, ByRef MySel As SelSet, ByRef ePoints() As CadPoint)
        ' -- Get EndPoints for Selected Entity 

        ' -- Clear Points
        Erase ePoints

        Dim sIndex As Short = MySel.Index
        Dim i As Short

        Select Case MySel.Type
            Case "Point"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Points(sIndex)
            Case "Line"
                ReDim ePoints(1)
                ePoints(0) = MyGeo.Lines(sIndex).P1
                ePoints(1) = MyGeo.Lines(sIndex).P2
            Case "Arc"
                ReDim ePoints(2)
                ePoints(0) = MyGeo.Arcs(sIndex).Center
                ePoints(1) = ArcPt(MyGeo.Arcs(sIndex), MyGeo.Arcs(sIndex).Angle1)
                ePoints(2) = ArcPt(MyGeo.Arcs(sIndex), MyGeo.Arcs(sIndex).Angle2)
            Case "Ellipse"
                ReDim ePoints(4)
                ePoints(0) = MyGeo.Ellipses(sIndex).F1
                ePoints(1) = MyGeo.Ellipses(sIndex).F2
                ePoints(2) = MyGeo.Ellipses(sIndex).P1
                ePoints(3) = EllipsePt(MyGeo.Ellipses(sIndex), MyGeo.Ellipses(sIndex).Angle1)
                ePoints(4) = EllipsePt(MyGeo.Ellipses(sIndex), MyGeo.Ellipses(sIndex).Angle2)
            Case "Spline"
                ' The handle array is sized to the vertex upper bound, so each vertex i maps to
                ' handle i, and a handle index can be used directly as a vertex index.
                ReDim ePoints(UBound(MyGeo.Splines(sIndex).Vertex))
                For i = 0 To UBound(MyGeo.Splines(sIndex).Vertex)
                    ePoints(i) = MyGeo.Splines(sIndex).Vertex(i)
                Next i
            Case "PolyLine"
                ReDim ePoints(UBound(MyGeo.PolyLines(sIndex).Vertex))
                For i = 0 To UBound(MyGeo.PolyLines(sIndex).Vertex)
                    ePoints(i) = MyGeo.PolyLines(sIndex).Vertex(i)
                Next i
            Case "Text"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Text(sIndex).Start
            Case "Insert"
                ReDim ePoints(0)
                ePoints(0) = MyGeo.Inserts(sIndex).Base
        End Select

        ' -- Set Endpoint Code
        For i = 0 To UBound(ePoints)
            ePoints(i).Layer.Color = ColorTranslator.ToOle(Cyan)
            ePoints(i).Layer.Style = PointStyle.DrawPixel
            ePoints(i).Layer.Width = 3
        Next i

    End Sub

    ''' <summary>
    ''' Returns the index of the handle nearest SelPoint. The result starts at the default 0 with
    ''' MinLen set to the distance to handle 0, and the strict &lt; keeps the earlier index on ties.
    ''' For example, distances 4, 2, 2 return 1.
    ''' </summary>
    Private Function ClosestPoint(ByRef SelPoint As CadPoint, ByRef ePoints() As CadPoint) As Short
        ' -- Find Closest Point to Endpoint
        Dim i As Short
        Dim MinLen As Single

        MinLen = PtLen(SelPoint, ePoints(0))
        For i = 0 To UBound(ePoints)
            If PtLen(SelPoint, ePoints(i)) < MinLen Then
                MinLen = PtLen(SelPoint, ePoints(i))
                ClosestPoint = i
            End If
        Next i

    End Function

    ''' <summary>
    ''' Draws every entity of cluster GNum, passing the same Mode, Color and Width overrides to each
    ''' kind. Text takes no width.
    ''' </summary>
    Private Sub DrawCadGeo(ByRef Canvas As PictureBox, ByRef MyGeo() As Geometry, ByRef GNum As Short, Optional ByVal Mode As Short = PointStyle.Display, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        ' -- Draw Complete Geometry Cluster

        ' -- Test for No Geometry
        On Error GoTo ErrorHandler


        Dim i As Short

        ' -- Points
        For i = 0 To UBound(MyGeo(GNum).Points)
            DrawCadPoint(Canvas, MyGeo(GNum).Points(i), Mode, Color, Width)
        Next i

        ' -- Lines
        For i = 0 To UBound(MyGeo(GNum).Lines)
            DrawCadLine(Canvas, MyGeo(GNum).Lines(i), Mode, Color, Width)
        Next i

        ' -- Arcs
        For i = 0 To UBound(MyGeo(GNum).Arcs)
            DrawCadArc(Canvas, MyGeo(GNum).Arcs(i), Mode, Color, Width)
        Next i

        ' -- Ellipses
        For i = 0 To UBound(MyGeo(GNum).Ellipses)
            DrawCadEllipse(Canvas, MyGeo(GNum).Ellipses(i), Mode, Color, Width)
        Next i

        ' -- Splines
        For i = 0 To UBound(MyGeo(GNum).Splines)
            DrawCadSpline(Canvas, MyGeo(GNum).Splines(i), Mode, Color, Width)
        Next i

        ' -- PolyLines
        For i = 0 To UBound(MyGeo(GNum).PolyLines)
            DrawCadPolyLine(Canvas, MyGeo(GNum).PolyLines(i), Mode, Color, Width)
        Next i

        ' -- Text
        For i = 0 To UBound(MyGeo(GNum).Text)
            DrawCadText(Canvas, MyGeo(GNum).Text(i), Mode, Color)
        Next i

        ' -- Faces
        If MyGeo(GNum).Faces Is Nothing Then ReDim MyGeo(GNum).Faces(-1)
        For i = 0 To UBound(MyGeo(GNum).Faces)
            DrawCadFace(Canvas, MyGeo(GNum).Faces(i), Mode, Color, Width)
        Next i

        ' -- Inserts
        For i = 0 To UBound(MyGeo(GNum).Inserts)
            ' Inserts receive the whole MyGeo array, not just cluster GNum, so the insert drawer
            ' can reach other clusters.
            DrawCadInsert(Canvas, MyGeo(GNum).Inserts(i), MyGeo, Mode, Color, Width)
        Next i

        Exit Sub
ErrorHandler:
        Resume Next

    End Sub


    ''' <summary>
    ''' Approximates MyEllipse by about 100 chords and intersects each chord with the full EllipseB.
    ''' It returns the upper index of iPoints, or -1 when nothing is found. Final colours are Blue
    ''' for points inside both angle ranges, Lime for points outside exactly one, and Red for points
    ''' outside both.
    ''' </summary>
    Private Function EllipseEllipseIntersect(ByRef MyEllipse As CadEllipse, ByRef EllipseB As CadEllipse, ByRef iPoints() As CadPoint) As Short
        ' -- Swap Two Ellipses and Find the Points of Intersection


        Dim i As Short
        Dim a, b, c As Single
        Dim Ux, Uy, Theta As Single
        Dim TempPn As Single
        Dim eLine As CadLine
        Dim TempPoints() As CadPoint
        Dim MyEllipseB As CadEllipse
        Dim TempRv As Short
        Dim RvInt As Short


        ' -- Clear Points
        ReDim iPoints(-1)

        ' -- Prepare For Intersect
        ' -- Dereference
        On Error GoTo ErrorHandler

        ' -- Rotate Ellipse to Align with X-Axis
        Ux = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        Uy = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        ' Ux and Uy are the centre (midpoint of the foci), and Theta is the major-axis direction
        ' converted from degrees to radians.
        Theta = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180

        ' -- Dereference
        Dim EllipseAngle As Single = PtLen(MyEllipse.F1, MyEllipse.F2)
        Dim EllipseArea As Single
        ' The summed distance from both foci to P1 is the major-axis length, so a is the
        ' semi-major axis and b = sqrt(a² − (focal distance/2)²). For example, foci 8 apart with a
        ' sum of 10 give a = 5 and b = 3.
        EllipseArea = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        a = EllipseArea / 2
        b = CType(Math.Sqrt(Math.Pow(EllipseArea / 2, 2) - Math.Pow(EllipseAngle / 2, 2)), Single)

        ' -- Compute First Point
        Dim t As Single
        ' t is still 0 here, so P1 starts at the end of the major axis. With a = 5, b = 3, Atan
        ' gives 0 and the radius is sqrt(16·1 + 9) = 5, so the point lies 5 units from the centre
        ' along Theta.
        eLine.P1.X = Cos(Atan(b * Math.Tan(t) / a) + Theta) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(t), 2) + Pow(b, 2)) * Sign(a * Cos(t)) + Ux
        eLine.P1.Y = Sin(Atan(b * Math.Tan(t) / a) + Theta) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(t), 2) + Pow(b, 2)) * Sign(a * Cos(t)) + Uy

        ' -- Extract Copy of EllipseB 
        MyEllipseB = EllipseB
        ' Bounds are cleared on the copy so chords meet the whole of EllipseB; its real arc limits
        ' are applied afterwards through colour.
        With MyEllipseB
            .Angle1 = 0
            .Angle2 = 360
        End With

        ' -- Compute Points On Ellipse and Find Intersections
        t = 0
        Do
            ' -- Compute Second Endpoint
            eLine.P2.X = Cos(Atan(b * Math.Tan(t) / a) + Theta) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(t), 2) + Pow(b, 2)) * Sign(a * Cos(t)) + Ux
            eLine.P2.Y = Sin(Atan(b * Math.Tan(t) / a) + Theta) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(t), 2) + Pow(b, 2)) * Sign(a * Cos(t)) + Uy

            ' -- Intersect
            TempRv = LineEllipseIntersect(eLine, MyEllipseB, TempPoints)

            ' -- Put Found points into iPoints After Removing Any Duplicate Points
            If TempRv > 0 Then
                For i = 0 To UBound(TempPoints)
                    ' Only hits that LineEllipseIntersect marked Blue are collected.
                    If TempPoints(i).Layer.Color = ColorTranslator.ToOle(Blue) Then
                        ReDim Preserve iPoints(RvInt)
                        iPoints(RvInt) = TempPoints(i)
                        RvInt = RvInt + 1
                    End If
                Next i
            End If

            ' -- Increment T 
            eLine.P1 = eLine.P2
            ' The step is 2π/100, so the loop walks one full turn in about 100 chords. Each chord
            ' starts where the previous one ended.
            t = t + 0.06283186F
        Loop Until t > CSng(2 * Pi)

        ' -- Set Function Return Count
        EllipseEllipseIntersect = CType(RvInt - 1, Short)
        If RvInt = 0 Then Exit Function

        ' -- Set Endpoint Codes
        ' -- Set as Outside If Point is Outside "Myellipse" Arc Bounds
        Dim TempAn As Single
        ' Hits whose angle falls outside MyEllipse's Angle1–Angle2 range are recoloured Lime.
        For i = 0 To UBound(iPoints)
            TempAn = EllipsePtAngle(MyEllipse, iPoints(i))
            If Not InsideAngles(TempAn, MyEllipse.Angle1, MyEllipse.Angle2) Then
                iPoints(i).Layer.Color = ColorTranslator.ToOle(Lime)
            End If
        Next i

        ' -- ReSet Previous Outside Points as Inside if Inside Arc Bounds of "EllipseB"
        ' -- ReSet Previous Outside Points as Inside if They Belong to both Entities
        Dim Comp As Boolean
        For i = 0 To UBound(iPoints)
            TempAn = EllipsePtAngle(EllipseB, iPoints(i))
            Comp = Not InsideAngles(TempAn, EllipseB.Angle1, EllipseB.Angle2)
            If Comp Then
                ' A hit outside EllipseB's range becomes Red if it was already Lime (outside
                ' both), or Lime if it was still Blue (outside EllipseB only).
                If iPoints(i).Layer.Color <> ColorTranslator.ToOle(Blue) Then
                    iPoints(i).Layer.Color = ColorTranslator.ToOle(Red)
                Else : iPoints(i).Layer.Color = ColorTranslator.ToOle(Lime)
                End If
            End If
        Next i

Exit Function
ErrorHandler:
        Resume Next
End Function


    ''' <summary>
    ''' Samples the ellipse arc between Angle1 and Angle2 (in degrees) into polyline vertices, using
    ''' the same centre, axes and formula as EllipseEllipseIntersect. The polyline inherits the
    ''' ellipse's layer.
    ''' </summary>
    Private Function EllipseToPolyLine(ByRef MyEllipse As CadEllipse) As CadPolyLine
        Dim TStart As Single = MyEllipse.Angle1
        Dim TEnd As Single = MyEllipse.Angle2
        Dim i As Short
        Dim a, b, c, dT, d, t As Single
        Dim Ux, Uy As Single
        Dim Vx, Vy As Single

        ' -- Set Parent Color 
        EllipseToPolyLine.Layer = MyEllipse.Layer

        ' -- Coarceion to Show Arc Correctly
        If TEnd < TStart Then TEnd += 360
        ' A range that wraps past zero is unrolled first. For example, 300→60 becomes 300→420, so
        ' with NumPoints = 12, dT is 120/12 = 10 degrees.
        dT = (TEnd - TStart) / MyEllipse.NumPoints

        ' -- Dereference
        ' -- Rotate Ellipse to Align with X-Axis
        Ux = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        Uy = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        c = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180

        ' -- Dereference
        Dim EllipseAngle As Single = PtLen(MyEllipse.F1, MyEllipse.F2)
        Dim EllipseArea As Single
        EllipseArea = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        a = EllipseArea / 2
        b = CType(Math.Sqrt(Math.Pow(EllipseArea / 2, 2) - Math.Pow(EllipseAngle / 2, 2)), Single)

        For t = TStart To TEnd Step dT
            ' -- Get X Y at T
            d = t * Pi / 180
            ' Vx and Vy are offsets from the centre. Sign(a·cos d) flips the Atan result into the
            ' correct half, since Atan alone only covers −90 to 90 degrees.
            Vx = Cos(Atan(b * Math.Tan(d) / a) + c) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(d), 2) + Pow(b, 2)) * Sign(a * Cos(d))
            Vy = Sin(Atan(b * Math.Tan(d) / a) + c) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(d), 2) + Pow(b, 2)) * Sign(a * Cos(d))
            ' The vertex array grows by one per sample, and i tracks the next free slot.
            ReDim Preserve EllipseToPolyLine.Vertex(i)
            EllipseToPolyLine.Vertex(i).X = Ux + Vx
            EllipseToPolyLine.Vertex(i).Y = Uy + Vy

            ' -- Increment Arc Vertex Point
            i += 1
        Next t
        ' -- Coarce Final Point
        If t - dT < TEnd Then
            ' -- Compute Final Point
            d = TEnd * Pi / 180
            ' After the loop, t is the first value past TEnd, so t − dT is the last emitted angle.
            ' If Single rounding left it short of TEnd, one more vertex is placed exactly at TEnd,
            ' so the polyline always reaches the arc's end.
            Vx = Cos(Atan(b * Math.Tan(d) / a) + c) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(d), 2) + Pow(b, 2)) * Sign(a * Cos(d))
            Vy = Sin(Atan(b * Math.Tan(d) / a) + c) * Sqrt((Pow(a, 2) - Pow(b, 2)) * Pow(Cos(d), 2) + Pow(b, 2)) * Sign(a * Cos(d))
            ReDim Preserve EllipseToPolyLine.Vertex(i)
            EllipseToPolyLine.Vertex(i).X = Ux + Vx
            EllipseToPolyLine.Vertex(i).Y = Uy + Vy
        End If

    End Function

#End Region

End Class

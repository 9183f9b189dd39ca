' Spaces points at a fixed distance along a line, arc, ellipse, spline or polyline, starting from
' a given point and heading toward the side picked by a second point. The points are then either
' added to the geometry's point list or used as stops for moving, and optionally rotating, a
' selection. Splines are first turned into polylines, so polyline spacing serves them too. The
' file also draws ellipses, text and points on a PictureBox, negating Y to turn the drawing's
' upward Y into the control's downward Y. It also finds the common point of two edge bisectors of
' a triangle.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cGeometry
#Region "Spacing"
    ''' <summary>
    ''' Fills sPoints and sAngles with up to Count points, Dist apart measured along the polyline,
    ''' starting at StartPt. The walk heads toward higher or lower vertex indices, depending on
    ''' SidePt. Each point gets a blue layer colour, width 3 and the angle of the segment it lies
    ''' on. Distance left over at a vertex is carried onto the next segment. Points still owed after
    ''' the last vertex continue straight along the last segment's direction.
    ''' </summary>
    Private Sub SpacePolyLine(ByRef MyPoly As CadPolyLine, ByRef StartPt As CadPoint, ByRef Dist As Single, ByRef Count As Short, ByRef SidePt As CadPoint, ByRef sPoints() As CadPoint, ByRef sAngles() As Single)
        'PURPOSE: Crea un array di punti a distanza Dist partendo da StartPt, con versore alla retta StartPt-SidePt
        'SOLO PER PLINE DI TIPO "APERTO"
        'ErrorMessage: Rende sPoints Null o vuoto se inappropriato
        Dim P1 As CadLine, Q5 As CadPoint
        Dim Fase As Single, Ang As Single, Side As Short
        Dim d0 As Single, i6 As Single, FoundVertex As Short, PPCount As Short, i As Short



        ' The outputs are cleared first so that no arrays from an earlier call are extended.
        sPoints = Nothing
        sAngles = Nothing

        'Trova il vertice della polilinea nel lato verso il quale si estende la retta
        For FoundVertex = 1 To UBound(MyPoly.Vertex)
            P1.P1 = MyPoly.Vertex(FoundVertex - 1)
            P1.P2 = MyPoly.Vertex(FoundVertex)
            If PtInLine(P1, StartPt) Then Exit For
        Next FoundVertex
        ' If no segment accepts StartPt, the loop leaves FoundVertex one past the last index,
        ' while P1 still holds the last segment.
        Ang = cAngle(P1)
        ' d0 is the segment angle minus the angle from StartPt to SidePt, folded into -180..180.
        ' Side is 1 (walk forward) when the gap is under 90 degrees, and -1 otherwise. Example:
        ' segment 10, SidePt at 350 gives d0 = -340 + 360 = 20, so Side is 1. SidePt at 190 gives
        ' d0 = -180, so Side is -1.
        d0 = Ang - PtPtAngle(StartPt, SidePt)
        If d0 > 180 Then d0 = d0 - 360
        If d0 < -180 Then d0 = d0 + 360
        If d0 >= 0 Then
            Side = IIf(d0 >= 90, -1, 1)
        Else 'd0<0
            Side = IIf(d0 <= -90, -1, 1)
        End If
        ' StartPt is always the first output point, even when Count is 0 or 1. Q5 tracks the last
        ' point placed.
        Q5 = StartPt
        ReDim Preserve sPoints(PPCount)
        sPoints(PPCount) = StartPt
        sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
        sPoints(PPCount).Layer.Width = 3
        ReDim Preserve sAngles(PPCount)
        sAngles(PPCount) = Ang
        PPCount = PPCount + 1
        ' Forward walk, toward Vertex(FoundVertex) and then up to the last vertex.
        If Side > 0 Then
            'Assegnazione di segmenti dal punto di partenza al vertice principale lungo la polilinea
            While (Fase + Dist < PtLen(StartPt, MyPoly.Vertex(FoundVertex)) And PPCount <= Count - 1)
                ' Steps Dist along the found segment while the running total Fase plus one more
                ' step stays short of the straight distance from StartPt to the next vertex.
                ' Example: Dist 10 with the vertex 25 away places points at 10 and 20, then stops.
                ' Fase is read only by this loop.
                ReDim Preserve sPoints(PPCount)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            End While
            'Assegnazione di segmenti dal vertice principale al secondo vertice
            i6 = Dist - PtLen(Q5, MyPoly.Vertex(FoundVertex))
            ' i6 is the length still owed before the next point once the vertex is reached. In the
            ' example above, 10 - 5 = 5, so the next point lands 5 along the following segment.
            For i = FoundVertex To UBound(MyPoly.Vertex) - 1
                Ang = PtPtAngle(MyPoly.Vertex(i), MyPoly.Vertex(i + 1))
                ' The owed length fits inside this segment, so the first point goes i6 from its
                ' start, followed by whole Dist steps.
                If i6 < PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i + 1)) And PPCount <= Count - 1 Then
                    Q5 = MyPoly.Vertex(i)
                    ReDim Preserve sPoints(PPCount)
                    sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                    sPoints(PPCount).Layer.Width = 3
                    sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * i6
                    sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * i6
                    Fase = Fase + Dist
                    Q5 = sPoints(PPCount)
                    ReDim Preserve sAngles(PPCount)
                    sAngles(PPCount) = Ang
                    PPCount = PPCount + 1
                    ' Keeps stepping only while more than Dist remains to the segment end, so no
                    ' point overshoots the vertex.
                    While PtLen(Q5, MyPoly.Vertex(i + 1)) > Dist And PPCount <= Count - 1
                        ReDim Preserve sPoints(PPCount)
                        sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                        sPoints(PPCount).Layer.Width = 3
                        sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                        sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                        Fase = Fase + Dist
                        Q5 = sPoints(PPCount)
                        ReDim Preserve sAngles(PPCount)
                        sAngles(PPCount) = Ang
                        PPCount = PPCount + 1
                    End While
                    ' New carry. Example: 3 units left to the vertex with Dist 10 means the next
                    ' point lands 7 into the following segment.
                    i6 = Dist - PtLen(Q5, MyPoly.Vertex(i + 1))
                Else 'i6>=PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i + 1)
                    ' The segment is shorter than the carry, so no point goes on it. Example:
                    ' carry 5 on a segment of length 3 leaves 2 for the next one.
                    i6 = i6 - PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i + 1))
                    Q5 = MyPoly.Vertex(i + 1)
                End If
            Next i
            ' After the For loop, i equals the last vertex index, so Q5 is the polyline's end.
            Q5 = MyPoly.Vertex(i)
            'Assegnazione di segmenti dal secondo vertice alla fine del programma
            If i6 <> 0 And PPCount <= Count - 1 Then
                ' A carry still pending places one point i6 beyond the end, along the last
                ' segment's angle.
                ReDim Preserve sPoints(PPCount)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * i6
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * i6
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            End If
            'Assegnazione segmenti normali alla fine del programma
            For i = PPCount To Count - 1
                ReDim Preserve sPoints(i)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            Next i
        Else 'Side=-1
            ' Backward walk, from Vertex(FoundVertex) down to vertex 0. The angle now points
            ' toward the lower vertex, while sAngles(0) keeps the forward segment angle.
            Ang = PtPtAngle(MyPoly.Vertex(FoundVertex), MyPoly.Vertex(FoundVertex - 1))
            'Assegnazione di segmenti dal punto di partenza al vertice principale lungo la polilinea
            While (Fase + Dist < PtLen(StartPt, MyPoly.Vertex(FoundVertex - 1)) And PPCount <= Count - 1)
                ' Same stepping as the forward walk, bounded by the distance from StartPt to
                ' Vertex(FoundVertex - 1).
                ReDim Preserve sPoints(PPCount)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            End While
            'Assegnazione di segmenti dal vertice principale al penultimo vertice
            i6 = Dist - PtLen(Q5, MyPoly.Vertex(FoundVertex - 1))
            ' Handles segments from high to low index. When FoundVertex is 1 this loop does not
            ' run and only the first segment is used.
            For i = FoundVertex - 1 To 1 Step -1
                Ang = PtPtAngle(MyPoly.Vertex(i), MyPoly.Vertex(i - 1))
                If i6 < PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i - 1)) And PPCount <= Count - 1 Then
                    Q5 = MyPoly.Vertex(i)
                    ReDim Preserve sPoints(PPCount)
                    sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                    sPoints(PPCount).Layer.Width = 3
                    sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * i6
                    sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * i6
                    Fase = Fase + Dist
                    Q5 = sPoints(PPCount)
                    ReDim Preserve sAngles(PPCount)
                    sAngles(PPCount) = Ang
                    PPCount = PPCount + 1
                    While PtLen(Q5, MyPoly.Vertex(i - 1)) > Dist And PPCount <= Count - 1
                        ReDim Preserve sPoints(PPCount)
                        sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                        sPoints(PPCount).Layer.Width = 3
                        sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                        sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                        Fase = Fase + Dist
                        Q5 = sPoints(PPCount)
                        ReDim Preserve sAngles(PPCount)
                        sAngles(PPCount) = Ang
                        PPCount = PPCount + 1
                    End While
                    i6 = Dist - PtLen(Q5, MyPoly.Vertex(i - 1))
                Else 'i6>=PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i - 1))
                    i6 = i6 - PtLen(MyPoly.Vertex(i), MyPoly.Vertex(i - 1))
                    Q5 = MyPoly.Vertex(i - 1)
                End If
            Next i
            'Assegnazione di segmenti da penultimo vertice al primo vertice
            Q5 = MyPoly.Vertex(0)
            ' Only a positive carry places an extra point past vertex 0, along the angle of the
            ' last handled segment.
            If i6 > 0 And PPCount <= Count - 1 Then
                ReDim Preserve sPoints(PPCount)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * i6
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * i6
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            End If
            'Assegnazione segmenti normali alla fine del programma
            For i = PPCount To Count - 1
                ' Fills the remaining count straight past vertex 0, Dist apart.
                ReDim Preserve sPoints(i)
                sPoints(PPCount).Layer.Color = ColorTranslator.ToOle(Color.Blue)
                sPoints(PPCount).Layer.Width = 3
                sPoints(PPCount).X = Q5.X + Math.Cos(Ang * Pi / 180) * Dist
                sPoints(PPCount).Y = Q5.Y + Math.Sin(Ang * Pi / 180) * Dist
                Fase = Fase + Dist
                Q5 = sPoints(PPCount)
                ReDim Preserve sAngles(PPCount)
                sAngles(PPCount) = Ang
                PPCount = PPCount + 1
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Spaces points along the entity named by SpaceSel.Type and SpaceSel.Index, then uses them in
    ''' one of two ways. With Group False the points are appended to MyGeo.Points. Otherwise MySel
    ''' is moved from point to point, and with Contour it is also turned to follow the path's angle.
    ''' PivotPt is ByRef and ends at the last point used.
    ''' </summary>
    Private Sub SpaceSelection(ByRef MyGeo As Geometry, ByRef SpaceSel As SelSet, ByRef StartPt As CadPoint, ByRef Dist As Single, ByRef Count As Short, ByRef SidePt As CadPoint, ByRef Group As Boolean, ByRef PivotPt As CadPoint, ByRef MySel() As SelSet, ByRef Contour As Boolean)
        'PURPOSE: Crea un array di punti a distanza Dist partendo da StartPt, con versore alla retta StartPt-SidePt
        Dim sPoints() As CadPoint, sAngles() As Single
        Dim PPCount As Short

        Dim PreviousAngle As Single
        ' Any error zeroes PPCount and PreviousAngle and carries on at the next statement, instead
        ' of leaving the Sub.
        On Error GoTo Err1
        Dim i As Short, key As Short

        ' An unlisted type leaves sPoints as Nothing.
        Select Case SpaceSel.Type
            Case "Line"
                SpaceLine(MyGeo.Lines(SpaceSel.Index), StartPt, Dist, Count, SidePt, sPoints, sAngles)
            Case "Arc"
                SpaceArc(MyGeo.Arcs(SpaceSel.Index), StartPt, Dist, Count, SidePt, sPoints, sAngles)
            Case "Ellipse"
                SpaceEllipse(MyGeo.Ellipses(SpaceSel.Index), StartPt, Dist, Count, SidePt, sPoints, sAngles)
            Case "Spline"
                SpaceSpline(MyGeo.Splines(SpaceSel.Index), StartPt, Dist, Count, SidePt, sPoints, sAngles)
            Case "PolyLine"
                SpacePolyLine(MyGeo.PolyLines(SpaceSel.Index), StartPt, Dist, Count, SidePt, sPoints, sAngles)
            Case Else

        End Select
        If Group = False Then

            ' New points are appended after the existing MyGeo.Points entries, in spacing order.
            PPCount = UBound(MyGeo.Points) + 1
            For i = 0 To UBound(sPoints)

                ReDim Preserve MyGeo.Points(PPCount)
                MyGeo.Points(PPCount) = sPoints(i)
                PPCount = PPCount + 1
            Next i
        Else
            ' When the first spaced point is the pivot itself, it is skipped as a move target.
            ' With Contour, the selection is first turned to that point's angle about the pivot.
            If sPoints(0).X = PivotPt.X And sPoints(0).Y = PivotPt.Y Then
                key = 1
                If Contour = True Then RotateSelection(MyGeo, MySel, sAngles(0), PivotPt, False)
            Else
                key = 0
            End If
            For i = key To UBound(sPoints)
                ' Each move is relative to the previous stop, so the selection hops along the
                ' points. The rotation uses the angle change between consecutive points, so the
                ' total turn at point i equals sAngles(i).
                MoveSelection(MyGeo, MySel, sPoints(i).X - PivotPt.X, sPoints(i).Y - PivotPt.Y, True)
                PivotPt = sPoints(i)
                ' With key 0 the first pass reads sAngles(-1), which raises. The handler sets
                ' PreviousAngle to 0 and resumes at the rotation, so the first turn is the full
                ' sAngles(0).
                PreviousAngle = sAngles(i - 1)
                If Contour = True Then RotateSelection(MyGeo, MySel, sAngles(i) - PreviousAngle, sPoints(i), False)
            Next
        End If
        Exit Sub
Err1:
        ' PreviousAngle = 0 is what the first-pass angle lookup relies on.
        PPCount = 0
        PreviousAngle = 0
        Resume Next
    End Sub
    ''' <summary>
    ''' Spacing follows the polyline approximation from SplineToPolyLine, so StartPt must lie on one
    ''' of its segments, not only on the ideal curve.
    ''' </summary>
    Private Sub SpaceSpline(ByRef MySPline As CadSpline, ByRef StartPt As CadPoint, ByRef Dist As Single, ByRef Count As Short, ByRef SidePt As CadPoint, ByRef sPoints() As CadPoint, ByRef sAngles() As Single)
        'Purpose: spaziatura di punti equidistanti per spline, converte in polilinea
        Dim Spline1 As CadPolyLine = SplineToPolyLine(MySPline)
        SpacePolyLine(Spline1, StartPt, Dist, Count, SidePt, sPoints, sAngles)
    End Sub
    ''' <summary>
    ''' Length of the polyline approximation, so it depends on how finely SplineToPolyLine samples
    ''' the curve.
    ''' </summary>
    Private Function SplineLen(ByRef MySPline As CadSpline) As Single
        'PURPOSE: Rende la lunghezza della spline
        Dim Spline1 As CadPolyLine
        Spline1 = SplineToPolyLine(MySPline)

        SplineLen = PolyLineLen(Spline1)
    End Function
    ''' <summary>
    ''' Samples the curve as a blend of all control vertices, weighted by sBlend, at parameter steps
    ''' of 0.025 from 0 to 1. Order1 is the highest vertex index, so every control vertex takes part
    ''' in each sample. The spline's layer is copied onto the result.
    ''' </summary>
    Private Function ZZ_OLD_SplineToPolyLine(ByRef MySPline As CadSpline) As CadPolyLine
        Dim j As Single, PPCount As Short, df As Single, sSum As Single, dSum As Single, k As Single, bValue As Single, Order1 As Short
        'Purpose: converte spline in polilinea
        Order1 = UBound(MySPline.Vertex)
        k = 0.025 'passo della blend function, da 0 a 1
        ' PPCount is still 0, so the first loop pass overwrites this copy of vertex 0.
        ReDim ZZ_OLD_SplineToPolyLine.Vertex(PPCount)
        ZZ_OLD_SplineToPolyLine.Vertex(PPCount).X = MySPline.Vertex(0).X
        ZZ_OLD_SplineToPolyLine.Vertex(PPCount).Y = MySPline.Vertex(0).Y

        ' Each pass is a weighted sum of the X and Y values of every control vertex at parameter
        ' j. The Single counter gives about 41 samples.
        For j = 0 To 1 Step k
            sSum = 0
            dSum = 0
            '!!!Blend Function!!!
            For df = 0 To Order1

                bValue = sBlend(df, Order1, j)

                sSum = sSum + (MySPline.Vertex(df).X * bValue)
                dSum = dSum + (MySPline.Vertex(df).Y * bValue)
            Next df
            ReDim Preserve ZZ_OLD_SplineToPolyLine.Vertex(PPCount)
            ZZ_OLD_SplineToPolyLine.Vertex(PPCount).X = sSum
            ZZ_OLD_SplineToPolyLine.Vertex(PPCount).Y = dSum
            PPCount = PPCount + 1
        Next j
        ' The last control vertex is appended after the loop, so the polyline ends exactly on it
        ' whether or not j reaches 1.
        ReDim Preserve ZZ_OLD_SplineToPolyLine.Vertex(PPCount)
        ZZ_OLD_SplineToPolyLine.Vertex(PPCount).X = MySPline.Vertex(Order1).X
        ZZ_OLD_SplineToPolyLine.Vertex(PPCount).Y = MySPline.Vertex(Order1).Y
        ZZ_OLD_SplineToPolyLine.Layer = MySPline.Layer

    End Function
    ''' <summary>
    ''' Samples an ellipse from its two foci and the rim point P1. X moves linearly with the
    ''' fraction of a turn rather than by angle: X runs from a to -a on the upper half, then back on
    ''' the lower half, and Y comes from the ellipse equation.
    ''' </summary>
    Private Sub ZZ_NONANG_DrawCadEllipse(ByRef Canvas As PictureBox, ByRef MyEllipse As CadEllipse, Optional ByRef Mode As Short = 13, Optional ByRef Color As Integer = -1)
        Dim Par1 As Single
        Dim uFrac As Single, uPos As Single, x As Single, y As Single, X1 As Single, y1 As Single, uSign As Short, uRes As Single
        Dim Px As Single, Py As Single, F As Single
        Dim uSin As Single

        If Color = -1 Then Color = MyEllipse.Layer.Color

        ' P1's focal distances add up to the major axis 2a, so Par2 is a. Par3 is b = sqrt(a^2 -
        ' c^2), where c is half the focal distance.
        F = PtLen(MyEllipse.F1, MyEllipse.F2)
        Par1 = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        Dim Par2 As Single
        Par2 = Par1 / 2
        Dim Par3 As Single
        Par3 = Math.Sqrt((Par1 / 2) ^ 2 - (F / 2) ^ 2)
        Px = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        Py = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2

        uRes = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        ' A zero semi-major axis skips drawing, which also avoids dividing by Par2 below.
        If Par2 Then


            Dim uAngS As Single
            Dim uAngE As Single
            uAngS = MyEllipse.Angle1
            uAngE = MyEllipse.Angle2
            If uAngE < uAngS Then uAngE = uAngE + 360

            Dim bFirst As Boolean

            ' The angles become fractions of a turn, rounded to three decimals through VB6.Format
            ' text that is converted back to Single, and stepped by 0.01.
            For uSin = VB6.Format(uAngS / 360, "0.000") To VB6.Format(uAngE / 360, "0.000") Step 0.01
                ' Fractions 0 to 0.5 and 1 to 1.5 take the upper half, and the rest the lower
                ' half, so an end angle pushed past 360 repeats the pattern.
                If (uSin >= 0 And uSin < 0.5) Or (uSin >= 1 And uSin < 1.5) Then uSign = 1 Else uSign = -1
                If uSin > 1 Then uFrac = uSin - 1 Else uFrac = uSin
                If uSign > 0 Then
                    ' Example with a = 5: fraction 0 gives x 5, fraction 0.25 gives 0, and
                    ' fraction 0.5 gives -5.
                    uPos = Par2 - 4 * Par2 * uFrac

                Else
                    uPos = -Par2 + 4 * Par2 * (uFrac - 1 / 2)
                End If

                X1 = uPos
                y1 = Math.Sqrt(Par3 ^ 2 * (1 - uPos ^ 2 / Par2 ^ 2)) * uSign
                ' The local point is turned by the focal axis angle and shifted to the foci
                ' midpoint.
                x = RotX(X1, y1, uRes) + Px
                y = RotY(X1, y1, uRes) + Py

                If bFirst = False Then
                    PictureBox_PSet(Canvas, System.Drawing.Color.FromArgb(Color), x, -y)
                    bFirst = True

                End If
                PictureBox_DrawLine(Canvas, System.Drawing.Color.FromArgb(Color), MyEllipse.Layer.style, MyEllipse.Layer.Width, 0, 0, x, -y)
            Next uSin
        End If
    End Sub
    ''' <summary>
    ''' Draws the ellipse as NumPoints chords from Angle1 to Angle2, where each angle is the
    ''' eccentric parameter of the point (a cos t, b sin t). The end angle gets 360 added when it is
    ''' below the start, so the arc can cross zero. Width and Color default to the layer's values.
    ''' </summary>
    Private Sub DrawCadEllipse(ByRef Canvas As PictureBox, ByRef MyEllipse As CadEllipse, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        Dim CadEllipseGamma As Single, CadEllipseTheta1 As Single, CadEllipseTheta2 As Single, CadEllipsePhi As Single
        Dim CadEllipseTheta As Single, Phi As Single, X1 As Single, Y1 As Single, Xp As Single, Yp As Single
        Dim PasoAngular As Single
        Dim CadEllipseCenter As CadPoint
        If Width = 0 Then
            Width = MyEllipse.Layer.Width
        End If
        If Color = -1 Then
            Color = MyEllipse.Layer.Color
        End If
        CadEllipseTheta1 = MyEllipse.Angle1
        CadEllipseTheta2 = MyEllipse.Angle2
        If CadEllipseTheta2 < CadEllipseTheta1 Then CadEllipseTheta2 = CadEllipseTheta2 + 360
        ' A zero angle span, as when Angle1 equals Angle2, gives a zero step and nothing is drawn.
        PasoAngular = ((CadEllipseTheta2 - CadEllipseTheta1) / MyEllipse.NumPoints)
        If PasoAngular Then
            CadEllipseCenter.X = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
            CadEllipseCenter.Y = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
            ' The major-axis direction, in radians, runs from F1 to F2.
            CadEllipsePhi = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180
            Dim Foci As Single
            Foci = PtLen(MyEllipse.F1, MyEllipse.F2)
            Dim CadEllipseSemiMajorAxis As Single
            Dim LL As Single
            ' Example: foci at (-3,0) and (3,0) with P1 at (5,0) give LL = 8 + 2 = 10, so a = 5, c
            ' = 3 and b = 4.
            LL = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
            CadEllipseSemiMajorAxis = LL / 2
            Dim CadEllipseSemiMinorAxis As Single
            CadEllipseSemiMinorAxis = Math.Sqrt(((LL / 2) ^ 2) - ((Foci / 2) ^ 2))

            ' A zero semi-major axis would divide by zero in the point formula, so drawing is
            ' skipped.
            If CadEllipseSemiMajorAxis = 0 Then GoTo 10
            For CadEllipseTheta = CadEllipseTheta1 To CadEllipseTheta2 Step PasoAngular
                CadEllipseGamma = CadEllipseTheta * Pi / 180
                ' The polar angle atan(b tan t / a) plus the axis angle, with radius sqrt((a^2 -
                ' b^2)cos^2 t + b^2), gives (a cos t, b sin t) rotated. The sign of cos t flips
                ' the point onto the far side, because Atan only returns -90 to 90 degrees.
                ' Example: t = 0 gives radius a on the major axis.
                X1 = Math.Cos(Math.Atan(CadEllipseSemiMinorAxis * Math.Tan(CadEllipseGamma) / CadEllipseSemiMajorAxis) + CadEllipsePhi) * Math.Sqrt((((CadEllipseSemiMajorAxis ^ 2) - (CadEllipseSemiMinorAxis ^ 2)) * (Math.Cos(CadEllipseGamma) ^ 2)) + (CadEllipseSemiMinorAxis ^ 2)) * Math.Sign(CadEllipseSemiMajorAxis * Math.Cos(CadEllipseGamma))
                Y1 = Math.Sin(Math.Atan(CadEllipseSemiMinorAxis * Math.Tan(CadEllipseGamma) / CadEllipseSemiMajorAxis) + CadEllipsePhi) * Math.Sqrt((CadEllipseSemiMajorAxis ^ 2 - CadEllipseSemiMinorAxis ^ 2) * Math.Cos(CadEllipseGamma) ^ 2 + CadEllipseSemiMinorAxis ^ 2) * Math.Sign(CadEllipseSemiMajorAxis * Math.Cos(CadEllipseGamma))
                ' Phi here is only a first-point flag. The first sample is plotted and stored as
                ' the previous point, and every later sample draws a chord from it.
                If Phi = 0 Then
                    PictureBox_PSet(Canvas, System.Drawing.ColorTranslator.FromOle(Color), CadEllipseCenter.X + X1, -CadEllipseCenter.Y - Y1)
                    Xp = CadEllipseCenter.X + X1 : Yp = -CadEllipseCenter.Y - Y1
                    Phi = 1

                End If
                If Phi Then
                    PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyEllipse.Layer.style, Width, Xp, Yp, CadEllipseCenter.X + X1, -CadEllipseCenter.Y - Y1)
                    Xp = CadEllipseCenter.X + X1 : Yp = -CadEllipseCenter.Y - Y1
                End If
            Next CadEllipseTheta
            ' After the loop, the counter is one step past the last sample. If that sample fell
            ' short of Angle2 through rounding, a final chord closes to the exact end angle.
            If (CadEllipseTheta - PasoAngular) < CadEllipseTheta2 Then
                CadEllipseGamma = CadEllipseTheta2 * Pi / 180
                X1 = Math.Cos(Math.Atan(CadEllipseSemiMinorAxis * Math.Tan(CadEllipseGamma) / CadEllipseSemiMajorAxis) + CadEllipsePhi) * Math.Sqrt((((CadEllipseSemiMajorAxis ^ 2) - (CadEllipseSemiMinorAxis ^ 2)) * (Math.Cos(CadEllipseGamma) ^ 2)) + (CadEllipseSemiMinorAxis ^ 2)) * Math.Sign(CadEllipseSemiMajorAxis * Math.Cos(CadEllipseGamma))
                Y1 = Math.Sin(Math.Atan(CadEllipseSemiMinorAxis * Math.Tan(CadEllipseGamma) / CadEllipseSemiMajorAxis) + CadEllipsePhi) * Math.Sqrt((CadEllipseSemiMajorAxis ^ 2 - CadEllipseSemiMinorAxis ^ 2) * Math.Cos(CadEllipseGamma) ^ 2 + CadEllipseSemiMinorAxis ^ 2) * Math.Sign(CadEllipseSemiMajorAxis * Math.Cos(CadEllipseGamma))
                PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyEllipse.Layer.style, Width, Xp, Yp, CadEllipseCenter.X + X1, -CadEllipseCenter.Y - Y1)
            End If

        End If
10:

    End Sub
    ''' <summary>
    ''' Prints the text with its top placed Size above Start in drawing units. The font defaults to
    ''' Arial Black and is written back into the caller's layer.
    ''' </summary>
    Private Sub DrawCadText(ByRef Canvas As PictureBox, ByRef MyText As CadText, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1)
        If Color = -1 Then Color = MyText.Layer.Color
        If MyText.Layer.FontName = Nothing Then MyText.Layer.FontName = "Arial Black"
        ' Y is negated for the PictureBox, and Size is subtracted so the text rises above the
        ' start point.
        PictureBox_Print(Canvas, MyText.Text, MyText.Layer.FontName, MyText.Size, System.Drawing.ColorTranslator.FromOle(Color), MyText.Start.X, -MyText.Start.Y - MyText.Size)

        ' The measured width is stored back into the ByRef CadText, so later code can use its
        ' extent.
        MyText.Length = PictureBox_TextWidth(Canvas, MyText.Text, MyText.Layer.FontName, MyText.Size)
    End Sub
    ''' <summary>
    ''' Plots one pixel at the point's position with Y negated, in the given colour or the layer's.
    ''' </summary>
    Private Sub DrawCadPoint(ByRef Canvas As PictureBox, ByRef MyPoint As CadPoint, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)

        If Color = -1 Then Color = MyPoint.Layer.Color
        If Width = 0 Then Width = MyPoint.Layer.Width
        PictureBox_PSet(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyPoint.X, -MyPoint.Y)

    End Sub
    ''' <summary>
    ''' Draws each point in order with shared overrides.
    ''' </summary>
    Private Sub DrawPointArray(ByRef Canvas As PictureBox, ByRef pts() As CadPoint, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        Dim i As Short
        ' If pts is Nothing, UBound raises and the handler ends the Sub quietly. An error partway
        ' through leaves the remaining points undrawn.
        On Error GoTo Err1
        For i = 0 To UBound(pts)
            Call DrawCadPoint(Canvas, pts(i), Mode, Color, Width)
        Next i
        Exit Sub
Err1:

    End Sub


    Private Sub ZZ_OLD_DrawCadEllipse(ByRef Canvas As PictureBox, ByRef MyEllipse As CadEllipse, Optional ByRef Mode As Short = 13, Optional ByRef Color As Integer = -1)
    End Sub
#End Region
#Region "Delaunay"
    ''' <summary>
    ''' Builds a line through the midpoint of each triangle edge at the edge angle plus 90 degrees,
    ''' which is the edge's perpendicular bisector. The point where the bisectors of edges P1P2 and
    ''' P2P3 cross is the circumcentre, equally far from all three points. It is returned in
    ''' CenterPoint, and the function returns LineLineIntersect's result.
    ''' </summary>
    Private Function DelaunayCenter(ByRef P1 As CadPoint, ByRef P2 As CadPoint, ByRef P3 As CadPoint, ByRef CenterPoint As CadPoint) As Short
        Dim A1 As CadLine, A2 As CadLine, A3 As CadLine, G1 As CadLine, G2 As CadLine, G3 As CadLine
        Dim GPoint() As CadPoint
        On Error GoTo Err1

        A1.P1 = P1
        A1.P2 = P2
        A2.P1 = P2
        A2.P2 = P3
        A3.P1 = P3
        A3.P2 = P1

        G1 = cAngLine((cAngle(A1) + 90), MidPoint(A1), 50, True)
        G2 = cAngLine((cAngle(A2) + 90), MidPoint(A2), 50, True)
        G3 = cAngLine((cAngle(A3) + 90), MidPoint(A3), 50, True)
        ' Only G1 and G2 are intersected, because two bisectors already fix the circumcentre.
        DelaunayCenter = LineLineIntersect(G1, G2, GPoint)
        CenterPoint = GPoint(0)

        Exit Function

' If reading GPoint(0) raises, execution resumes past the assignment, so CenterPoint keeps its
' incoming value.
Err1:
        Resume Next
    End Function
#End Region
End Class

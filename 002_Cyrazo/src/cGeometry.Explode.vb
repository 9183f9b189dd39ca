' Breaks CAD entities held in a Geometry into simpler ones, and positions the drawing PictureBox
' for zoom and centring. Each explode routine reads one entity by index and appends its segments
' to the end of the Lines array, or a line's two ends to Points. It then calls RemoveGeo on the
' source; ExplodeSelection picks the routine from the selection's Type string. Other helpers find
' a point at a given length along an ellipse, the start, mid and end points of a selection, and
' polyline length. Most routines use On Error so that UBound failing on an empty array counts as
' zero entries.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Class cGeometry

    ''' <summary>
    ''' Walks along the ellipse from sAngle in steps of 0.001 radian, one way or the other by the
    ''' sign of Side, adding the chord length of each step. It returns the first sampled point at
    ''' which the running total would reach Dist. If Dist is 0 or less, the loop never runs and an
    ''' empty CadPoint comes back.
    ''' </summary>
    Private Function EllipseLenPt(ByRef MyEllipse As CadEllipse, ByRef sAngle As Single, ByRef Dist As Single, ByRef Side As Short) As CadPoint
        Dim CurDist As Single
        Dim tDist As Single
        Dim tempLine As CadLine


        Dim tempCenter As CadPoint
        Dim Axis As Single
        Dim aAxis As Single
        Dim bAxis As Single
        Dim aAngle As Single
        ' The ellipse centre is the midpoint of the two foci.
        tempCenter.X = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        tempCenter.Y = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2

        'Major Axis Rotation
        Axis = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180

        ' aAxis first holds the distance between the foci, which is twice the focal offset c.
        aAxis = PtLen(MyEllipse.F1, MyEllipse.F2)
        ' P1 lies on the ellipse, so its distances to both foci sum to the major axis length,
        ' which is halved next.
        bAxis = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        'a Axis
        bAxis = bAxis / 2
        'b Axis
        aAxis = Math.Sqrt((bAxis ^ 2) - (aAxis / 2) ^ 2)

        ' A zero semi-major axis would divide by zero in the Atan terms below, so the function
        ' leaves with an empty point.
        If bAxis = 0 Then Exit Function
        'Start Angle
        aAngle = sAngle * Pi / 180

        ' The point for parameter t is found in polar form. Its angle is Atan(tan t · minor/major)
        ' plus the axis rotation, and its radius is Sqrt(major² cos² t + minor² sin² t). Because
        ' Atan only covers ±90°, the Sign factor flips the point when cos t is negative.
        tempLine.P1.X = Math.Cos(Math.Atan((1 * Math.Tan(aAngle) * aAxis) / bAxis) + Axis) * Math.Sqrt((bAxis ^ 2 - aAxis ^ 2) * Math.Cos(aAngle) ^ 2 + aAxis ^ 2) * Math.Sign(bAxis * Math.Cos(aAngle)) + tempCenter.X
        tempLine.P1.Y = Math.Sin(Math.Atan((1 * Math.Tan(aAngle) * aAxis) / bAxis) + Axis) * Math.Sqrt((bAxis ^ 2 - aAxis ^ 2) * Math.Cos(aAngle) ^ 2 + aAxis ^ 2) * Math.Sign(bAxis * Math.Cos(aAngle)) + tempCenter.Y
        ' On the first pass P2 is computed at the same angle as P1, so CurDist is 0 and only the
        ' angle advances.
        Do While tDist < Dist
            tempLine.P2.X = Math.Cos(Math.Atan((1 * Math.Tan(aAngle) * aAxis) / bAxis) + Axis) * Math.Sqrt((bAxis ^ 2 - aAxis ^ 2) * Math.Cos(aAngle) ^ 2 + aAxis ^ 2) * Math.Sign(bAxis * Math.Cos(aAngle)) + tempCenter.X
            tempLine.P2.Y = Math.Sin(Math.Atan((1 * Math.Tan(aAngle) * aAxis) / bAxis) + Axis) * Math.Sqrt((bAxis ^ 2 - aAxis ^ 2) * Math.Cos(aAngle) ^ 2 + aAxis ^ 2) * Math.Sign(bAxis * Math.Cos(aAngle)) + tempCenter.Y
            CurDist = LineLen(tempLine)
            If tDist + CurDist < Dist Then
                tDist = tDist + CurDist
                tempLine.P1 = tempLine.P2
                ' With Side = 1 the angle grows by 0.001 radian per step, and with Side = -1 it
                ' shrinks by the same amount.
                aAngle = aAngle + 0.001 * Side
            Else
                EllipseLenPt = tempLine.P2
                Exit Do
            End If
        Loop
    End Function

    ''' <summary>
    ''' A polyline with n vertices becomes n - 1 lines, one per consecutive vertex pair, each taking
    ''' the polyline's layer.
    ''' </summary>
    Private Sub ExplodePolyline(ByRef MyGeo As Geometry, ByRef SelNum As Short)
        On Error GoTo L0
        Dim i As Short
        Dim pLinOffset As Short

        ' If Lines has no elements, UBound raises an error. The handler then sets the offset to 0
        ' and Resume Next goes on with the ReDim, so the new lines start at index 0.
        pLinOffset = UBound(MyGeo.Lines) + 1

        ReDim Preserve MyGeo.Lines(pLinOffset + UBound(MyGeo.PolyLines(SelNum).Vertex) - 1)
        For i = 0 To UBound(MyGeo.PolyLines(SelNum).Vertex) - 1
            MyGeo.Lines(i + pLinOffset).P1 = MyGeo.PolyLines(SelNum).Vertex(i)
            MyGeo.Lines(i + pLinOffset).P2 = MyGeo.PolyLines(SelNum).Vertex(i + 1)
            MyGeo.Lines(i + pLinOffset).Layer = MyGeo.PolyLines(SelNum).Layer
        Next
        RemoveGeo(MyGeo, "PolyLine", SelNum)
        Exit Sub
L0:
        pLinOffset = 0
        Resume Next
    End Sub

    Private Sub ExplodeSpline(ByRef MyGeo As Geometry, ByRef SelNum As Short)
        On Error GoTo L0
        Dim i As Short
        Dim SplinePline As cGeometry.CadPolyLine
        Dim SplinLinOffset As Short

        ' The spline is first flattened to a polyline with SplineToPolyLine. Its vertices then
        ' become consecutive line segments, as in ExplodePolyline.
        SplinePline = SplineToPolyLine(MyGeo.Splines(SelNum))
        SplinLinOffset = UBound(MyGeo.Lines) + 1
        ReDim Preserve MyGeo.Lines(SplinLinOffset + UBound(SplinePline.Vertex) - 1)
        For i = 0 To UBound(SplinePline.Vertex) - 1
            MyGeo.Lines(i + SplinLinOffset).P1 = SplinePline.Vertex(i)
            MyGeo.Lines(i + SplinLinOffset).P2 = SplinePline.Vertex(i + 1)
            MyGeo.Lines(i + SplinLinOffset).Layer = MyGeo.Splines(SelNum).Layer
        Next
        RemoveGeo(MyGeo, "Spline", SelNum)
L0:
        SplinLinOffset = 0
        Resume Next
    End Sub

    Private Sub ExplodeEllipse(ByRef MyGeo As Geometry, ByRef SelNum As Short)
        On Error GoTo L0
        Dim i As Short
        Dim ellipsePline As cGeometry.CadPolyLine
        Dim ellipseLinOffset As Short

        ' The ellipse is flattened by EllipseToPolyLine, and each pair of neighbouring vertices
        ' becomes one appended line on the ellipse's layer.
        ellipsePline = EllipseToPolyLine(MyGeo.Ellipses(SelNum))
        ellipseLinOffset = UBound(MyGeo.Lines) + 1
        ReDim Preserve MyGeo.Lines(ellipseLinOffset + UBound(ellipsePline.Vertex) - 1)
        For i = 0 To UBound(ellipsePline.Vertex) - 1
            MyGeo.Lines(i + ellipseLinOffset).P1 = ellipsePline.Vertex(i)
            MyGeo.Lines(i + ellipseLinOffset).P2 = ellipsePline.Vertex(i + 1)
            MyGeo.Lines(i + ellipseLinOffset).Layer = MyGeo.Ellipses(SelNum).Layer
        Next
        RemoveGeo(MyGeo, "Ellipse", SelNum)
L0:
        ellipseLinOffset = 0
        Resume Next
    End Sub

    Private Sub ExplodeArc(ByRef MyGeo As Geometry, ByRef SelNum As Short)
        On Error GoTo L0
        Dim i As Short
        Dim ArcPline As cGeometry.CadPolyLine
        Dim ArcLinOffset As Short

        ' The arc is flattened by ArcToPolyLine, and each pair of neighbouring vertices becomes
        ' one appended line on the arc's layer.
        ArcPline = ArcToPolyLine(MyGeo.Arcs(SelNum))
        ArcLinOffset = UBound(MyGeo.Lines) + 1
        ReDim Preserve MyGeo.Lines(ArcLinOffset + UBound(ArcPline.Vertex) - 1)
        For i = 0 To UBound(ArcPline.Vertex) - 1
            MyGeo.Lines(i + ArcLinOffset).P1 = ArcPline.Vertex(i)
            MyGeo.Lines(i + ArcLinOffset).P2 = ArcPline.Vertex(i + 1)
            MyGeo.Lines(i + ArcLinOffset).Layer = MyGeo.Arcs(SelNum).Layer
        Next
        RemoveGeo(MyGeo, "Arc", SelNum)

L0:
        ArcLinOffset = 0
        Resume Next
    End Sub

    ''' <summary>
    ''' A line becomes two points, its P1 and P2, appended to Points with the line's layer, and the
    ''' line itself is removed.
    ''' </summary>
    Private Sub ExplodeLine(ByRef MyGeo As Geometry, ByRef SelNum As Short)
        On Error GoTo L0
        Dim PtOffSet As Short

        PtOffSet = UBound(MyGeo.Points) + 1
        ' The array grows by two slots: with PtOffSet = 5, Points(5) and Points(6) are added.
        ReDim Preserve MyGeo.Points(PtOffSet + 1)

        MyGeo.Points(PtOffSet) = MyGeo.Lines(SelNum).P1
        MyGeo.Points(PtOffSet + 1) = MyGeo.Lines(SelNum).P2
        MyGeo.Points(PtOffSet).Layer = MyGeo.Lines(SelNum).Layer : MyGeo.Points(PtOffSet + 1).Layer = MyGeo.Lines(SelNum).Layer
        RemoveGeo(MyGeo, "Line", SelNum)
        Exit Sub
L0:
        PtOffSet = 0
        Resume Next

    End Sub


	''' <summary>
	''' Only the four types named here are dispatched. Any other Type string, Line included, leaves
	''' the geometry unchanged.
	''' </summary>
	Private Sub ExplodeSelection(ByRef MyGeo As Geometry, ByRef ExSel As SelSet)
		Select Case ExSel.Type
			Case Is = "Arc"
				ExplodeArc(MyGeo, ExSel.Index)
			Case Is = "Ellipse"
				ExplodeEllipse(MyGeo, ExSel.Index)

			Case Is = "Spline"
				ExplodeSpline(MyGeo, ExSel.Index)

			Case Is = "PolyLine"
				ExplodePolyline(MyGeo, ExSel.Index)

		End Select
	End Sub


	''' <summary>
	''' Fills dPoints with three points spaced at half the entity's length, which gives its start,
	''' middle and end. The last point argument passed to each Space routine is Angle1 + 1 for arcs
	''' and ellipses, or the second vertex for splines and polylines.
	''' </summary>
	Private Sub GeoSelEndMidPoints(ByRef MyGeo As Geometry, ByRef MySel As SelSet, ByRef dPoints As CadPoint())
		Dim tempDist As Single
		Dim tempNumPts As Short
        Dim tempPoint As CadPoint
		Dim tempDists() As Single
        Dim SelNum As Short

        ' tempNumPts = 2 halves the length and asks for 2 + 1 points. For example, a 10-unit line
        ' gives points at 0, 5 and 10.
        tempNumPts = 2
        SelNum = MySel.Index
        Select Case MySel.Type
            Case Is = "Line"
                SpaceLine(MyGeo.Lines(SelNum), MyGeo.Lines(SelNum).P1, LineLen(MyGeo.Lines(SelNum)) / tempNumPts, tempNumPts + 1, MyGeo.Lines(SelNum).P2, dPoints, tempDists)
            Case Is = "Arc"
                tempPoint = ArcPt(MyGeo.Arcs(SelNum), MyGeo.Arcs(SelNum).Angle1)
                tempDist = ArcLen(MyGeo.Arcs(SelNum)) / tempNumPts
                SpaceArc(MyGeo.Arcs(SelNum), tempPoint, tempDist, tempNumPts + 1, ArcPt(MyGeo.Arcs(SelNum), MyGeo.Arcs(SelNum).Angle1 + 1), dPoints, tempDists)
            Case Is = "Ellipse"
                tempPoint = EllipsePt(MyGeo.Ellipses(SelNum), MyGeo.Ellipses(SelNum).Angle1)
                tempDist = EllipseLen(MyGeo.Ellipses(SelNum)) / tempNumPts
                SpaceEllipse(MyGeo.Ellipses(SelNum), tempPoint, tempDist, tempNumPts + 1, EllipsePt(MyGeo.Ellipses(SelNum), MyGeo.Ellipses(SelNum).Angle1 + 1), dPoints, tempDists)

            Case Is = "Spline"
                tempDist = SplineLen(MyGeo.Splines(SelNum)) / tempNumPts
                SpaceSpline(MyGeo.Splines(SelNum), MyGeo.Splines(SelNum).Vertex(0), tempDist, tempNumPts + 1, SplineToPolyLine(MyGeo.Splines(SelNum)).Vertex(1), dPoints, tempDists)

            Case Is = "PolyLine"
                tempDist = PolyLineLen(MyGeo.PolyLines(SelNum)) / tempNumPts
                SpacePolyLine(MyGeo.PolyLines(SelNum), MyGeo.PolyLines(SelNum).Vertex(0), tempDist, tempNumPts + 1, MyGeo.PolyLines(SelNum).Vertex(1), dPoints, tempDists)
            Case Is = "Insert"
                ' An insert yields just its base point, drawn blue with width 3.
                ' ColorTranslator.ToOle turns the color into the OLE integer the layer stores.
                ReDim dPoints(0)
                dPoints(0) = MyGeo.Inserts(MySel.Index).Base
                dPoints(0).Layer.Color = ColorTranslator.ToOle(Drawing.Color.Blue)
                dPoints(0).Layer.Width = 3

        End Select
    End Sub

    ''' <summary>
    ''' Gets the spline's sampled points from SplinePoints and copies them one by one into a new
    ''' polyline on the spline's layer.
    ''' </summary>
    Private Function SplineToPolyLine(ByRef MySPline As CadSpline) As CadPolyLine

        Dim tPoints() As CadPoint
        Dim i As Short

        SplinePoints(MySPline, tPoints)
        SplineToPolyLine.Layer = MySPline.Layer

        ReDim Preserve SplineToPolyLine.Vertex(UBound(tPoints))
        For i = 0 To UBound(tPoints)
            SplineToPolyLine.Vertex(i) = tPoints(i)
        Next
    End Function


    ''' <summary>
    ''' Starts from the first endpoint of the first selected entity. It sweeps a zero-height line
    ''' spanning ±1e10 down, then up, one unit (ErrorBox) at a time while SelectFromBox still finds
    ''' something. It then does the same with a zero-width line to the right and to the left.
    ''' </summary>
    Private Function ZZZ_OLD_GetExtents(ByRef MyGeo() As Geometry, ByRef GNum As Short)
        ' Any failing statement is skipped by Resume Next and the sweep carries on.
        On Error GoTo L0
		Dim SelBox As SelSet
		Dim MySel() As SelSet
        Dim ErrorBox As Single = 1
        Dim tempPoint() As CadPoint
        Dim tempBox As CadLine
        Dim tempSel() As SelSet

        SelectAllGeo(MySel, MyGeo(GNum))
        If Not isSelected(MySel) Then Exit Function
        SelBox = MySel(0)
        GeoSelEndPoints(MyGeo(GNum), SelBox, tempPoint)

		tempBox.P1.X = -10000000000.0
        tempBox.P2.X = 10000000000.0

		tempBox.P1.Y = tempPoint(0).Y
        tempBox.P2.Y = tempPoint(0).Y
        SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Do While isSelected(tempSel)
            tempBox.P1.Y = tempBox.P1.Y - ErrorBox
            ' P2.Y follows P1.Y so the box stays a line of zero height at the new level.
            tempBox.P2.Y = tempBox.P1.Y
            SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Loop

		tempBox.P1.X = -10000000000.0
        tempBox.P2.X = 10000000000.0

		tempBox.P1.Y = tempPoint(0).Y
        tempBox.P2.Y = tempPoint(0).Y
        SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Do While isSelected(tempSel)
            tempBox.P1.Y = tempBox.P1.Y + ErrorBox
            tempBox.P2.Y = tempBox.P1.Y
            SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Loop

		tempBox.P1.Y = -10000000000.0
        tempBox.P2.Y = 10000000000.0

		tempBox.P1.X = tempPoint(0).X
        tempBox.P2.X = tempPoint(0).X
        SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Do While isSelected(tempSel)
            tempBox.P1.X = tempBox.P1.X + ErrorBox
            tempBox.P2.X = tempBox.P1.X
            SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Loop


		tempBox.P1.Y = -10000000000.0
        tempBox.P2.Y = 10000000000.0

		tempBox.P1.X = tempPoint(0).X
        tempBox.P2.X = tempPoint(0).X
        SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Do While isSelected(tempSel)
            tempBox.P1.X = tempBox.P1.X - ErrorBox
            tempBox.P2.X = tempBox.P1.X
            SelectFromBox(tempBox, MyGeo, GNum, tempSel)
        Loop
        Exit Function

L0:
        Resume Next
	End Function

	''' <summary>
	''' Orders zLine so that P1 is the lower-left corner and P2 the upper-right. A rectangle with
	''' zero width or height is ignored.
	''' </summary>
	Private Sub Zoom(ByRef zLine As CadLine, ByRef Canvas As PictureBox)

		On Error GoTo L0
		If zLine.P2.X < zLine.P1.X Then Swap(zLine.P1.X, zLine.P2.X)
		If zLine.P2.Y < zLine.P1.Y Then Swap(zLine.P1.Y, zLine.P2.Y)
		If zLine.P2.X = zLine.P1.X Then Exit Sub
		If zLine.P2.Y = zLine.P1.Y Then Exit Sub

        ' The y value is negated because screen y grows downward while drawing y grows upward.
        Canvas.Location = New System.Drawing.Point(CInt(zLine.P1.X), CInt(-zLine.P2.Y))

        ' The longer side of the rectangle sets one dimension of the canvas. The other is the
        ' client size in twips scaled by the canvas's height-to-width ratio. At 15 twips per
        ' pixel, a 2000×1000 box on a 400×300 canvas gives a width of 2000 and a height of 6000 ×
        ' 4500/6000 = 4500.
        If Math.Abs(zLine.P2.X - zLine.P1.X) > Math.Abs(zLine.P2.Y - zLine.P1.Y) Then
            Canvas.Size = New Drawing.Size(CInt(Math.Abs(zLine.P2.X - zLine.P1.X)), CInt(VB6.PixelsToTwipsX(Canvas.ClientRectangle.Width) * (VB6.PixelsToTwipsY(Canvas.Height) / VB6.PixelsToTwipsX(Canvas.Width))))
        Else
            Canvas.Size = New Drawing.Size(CInt(Math.Abs(zLine.P2.Y - zLine.P1.Y)), CInt(VB6.PixelsToTwipsY(Canvas.ClientRectangle.Height) * (VB6.PixelsToTwipsX(Canvas.Width) / VB6.PixelsToTwipsY(Canvas.Height))))
        End If
		Exit Sub
L0:
		Resume Next
	End Sub

	''' <summary>
	''' Builds a rectangle the size of the canvas client area in twips, centred on the middle of
	''' GetExtents, and hands it to Zoom. With extents (0,0)-(100,50) and a 400×300 pixel client at
	''' 15 twips per pixel, zLine becomes (-2950,-2225)-(3050,2275).
	''' </summary>
	Private Sub Center(ByRef MyGeo() As Geometry, ByRef GNum As Short, ByRef zLine As CadLine, ByRef Canvas As PictureBox)
		Dim tempCen As CadPoint
		Dim tempExt As CadLine

		tempExt = GetExtents(MyGeo, GNum)
		tempCen.X = tempExt.P1.X + (tempExt.P2.X - tempExt.P1.X) / 2
		tempCen.Y = tempExt.P1.Y + (tempExt.P2.Y - tempExt.P1.Y) / 2
		zLine.P1.X = tempCen.X - VB6.PixelsToTwipsX(Canvas.ClientRectangle.Width) / 2
		zLine.P2.X = tempCen.X + VB6.PixelsToTwipsX(Canvas.ClientRectangle.Width) / 2
		zLine.P1.Y = tempCen.Y - VB6.PixelsToTwipsY(Canvas.ClientRectangle.Height) / 2
		zLine.P2.Y = tempCen.Y + VB6.PixelsToTwipsY(Canvas.ClientRectangle.Height) / 2
		Zoom(zLine, Canvas)
	End Sub


	''' <summary>
	''' UBound raises an error on an array that was never allocated. This returns False in that case
	''' and True whenever the array has bounds.
	''' </summary>
	Private Function isSelected(ByRef MySel() As SelSet) As Boolean
		On Error GoTo L0
		Dim Default_Type As Short
		Default_Type = UBound(MySel)
		isSelected = True
		Exit Function
L0:
		isSelected = False
	End Function

	''' <summary>
	''' Sums PtLen over consecutive vertex pairs, so vertices 0, 1 and 2 give PtLen(V0,V1) +
	''' PtLen(V1,V2). With fewer than two vertices the loop never runs and the untyped result stays
	''' Nothing.
	''' </summary>
	Private Function PolyLineLen(ByRef MyPolyLine As CadPolyLine)
		Dim i As Short
		For i = 1 To UBound(MyPolyLine.Vertex)
            PolyLineLen = PolyLineLen + PtLen(MyPolyLine.Vertex(i - 1), MyPolyLine.Vertex(i))
		Next
	End Function

End Class

' Helpers for editing a CAD-style model. A Geometry record keeps separate arrays for points,
' lines, arcs, ellipses, splines, polylines, text, faces and inserts. A SelSet names one entity by
' a type string and an index into the matching array. The selection routines branch on that string
' to read or set layers, delete entities, or append them to another Geometry. Arcs are flattened
' into polylines so they can be joined. Several routines use error handlers so that an unallocated
' array counts as empty and the first appended item lands at index 0.
Partial Friend Class cGeometry
    Const vbGrey As Integer = &H7F7F7F
    Const vbPink As Integer = &H7F7FFF
    Private Declare Function CreateFontIndirect Lib "gdi32" Alias "CreateFontIndirectA" (ByRef lpLogFont As LibApi.LOGFONT) As Integer
    Private Declare Function SelectObject Lib "gdi32" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
    Dim P() As Single
    Private Sub DeleteSelection(ByRef MySel() As SelSet, ByRef MyGeo As Geometry)
        Dim i As Short, j As Short
        If isSelected(MySel) Then
            For i = 0 To UBound(MySel)
                RemoveGeo(MyGeo, MySel(i).Type, MySel(i).Index)
                For j = i + 1 To UBound(MySel)
                    If MySel(j).Type = MySel(i).Type And MySel(j).Index > MySel(i).Index Then
                        MySel(j).Index = MySel(j).Index - 1
                    End If
                Next
            Next
        End If
    End Sub

    Private Function GeoLength(ByRef MyGeo As Geometry) As Single
        ' If a collection is unallocated, UBound raises an error; the handler resumes at the next
        ' statement, so the remaining kinds are still summed.
        On Error GoTo L0
        Dim i As Short
        ' Only lines, arcs, ellipses, splines and polylines add to the total; points, text, faces
        ' and inserts are not measured.
        For i = 0 To UBound(MyGeo.Lines)
            GeoLength = GeoLength + LineLen(MyGeo.Lines(i))
        Next
        For i = 0 To UBound(MyGeo.Arcs)
            GeoLength = GeoLength + ArcLen(MyGeo.Arcs(i))
        Next
        For i = 0 To UBound(MyGeo.Ellipses)
            GeoLength = GeoLength + EllipseLen(MyGeo.Ellipses(i))
        Next
        For i = 0 To UBound(MyGeo.Splines)
            GeoLength = GeoLength + SplineLen(MyGeo.Splines(i))
        Next
        For i = 0 To UBound(MyGeo.PolyLines)
            GeoLength = GeoLength + PolyLineLen(MyGeo.PolyLines(i))
        Next
        Exit Function
L0:
        Resume Next
    End Function

    Private Function GetSelLayer(ByRef MySel() As SelSet, ByRef MyGeo As Geometry) As CADLayer
        ' Only the first selection entry is read, so MySel must hold at least one item. A type
        ' string not listed here leaves the default CADLayer as the result.
        Select Case MySel(0).Type
            Case Is = "Point" : GetSelLayer = MyGeo.Points(MySel(0).Index).Layer
            Case Is = "Line" : GetSelLayer = MyGeo.Lines(MySel(0).Index).Layer
            Case Is = "Arc" : GetSelLayer = MyGeo.Arcs(MySel(0).Index).Layer
            Case Is = "Ellipse" : GetSelLayer = MyGeo.Ellipses(MySel(0).Index).Layer
            Case Is = "Spline" : GetSelLayer = MyGeo.Splines(MySel(0).Index).Layer
            Case Is = "PolyLine" : GetSelLayer = MyGeo.PolyLines(MySel(0).Index).Layer
            Case Is = "Text" : GetSelLayer = MyGeo.Text(MySel(0).Index).Layer
            Case Is = "Face" : GetSelLayer = MyGeo.Faces(MySel(0).Index).Layer
            Case Is = "Insert" : GetSelLayer = MyGeo.Inserts(MySel(0).Index).Layer
        End Select
    End Function
    Private Sub SetSelLayer(ByRef MySel() As SelSet, ByRef MyGeo As Geometry, ByRef MyLayer As CADLayer)
        Dim i As Short
        ' Every selected entry gets the same layer; entries whose type string is not listed are
        ' passed over unchanged.
        For i = 0 To UBound(MySel)
            Select Case MySel(i).Type
                Case Is = "Point" : MyGeo.Points(MySel(i).Index).Layer = MyLayer
                Case Is = "Line" : MyGeo.Lines(MySel(i).Index).Layer = MyLayer
                Case Is = "Arc" : MyGeo.Arcs(MySel(i).Index).Layer = MyLayer
                Case Is = "Ellipse" : MyGeo.Ellipses(MySel(i).Index).Layer = MyLayer
                Case Is = "Spline" : MyGeo.Splines(MySel(i).Index).Layer = MyLayer
                Case Is = "PolyLine" : MyGeo.PolyLines(MySel(i).Index).Layer = MyLayer
                Case Is = "Text" : MyGeo.Text(MySel(i).Index).Layer = MyLayer
                Case Is = "Face" : MyGeo.Faces(MySel(i).Index).Layer = MyLayer
                Case Is = "Insert" : MyGeo.Inserts(MySel(i).Index).Layer = MyLayer
            End Select
        Next
    End Sub
    Private Sub SwapSelection(ByRef SelA As SelSet, ByRef SelB As SelSet)
        Dim TmpSel As SelSet
        TmpSel = SelA : SelA = SelB : SelB = TmpSel
    End Sub

    Private Sub ZZ_OLD_CombineSelection(ByRef MyGeo As Geometry, ByRef SelA As SelSet, ByRef SelB As SelSet)
        On Error GoTo L12
        Dim A As CadPolyLine, B As CadPolyLine, i As Short, j As Short
        ' Each of the two selections is turned into a vertex list. A point gives one vertex and a
        ' line gives two, and both keep their layer. Arcs, ellipses and splines are flattened by
        ' their converters, and a polyline is taken as it is.
        Select Case SelA.Type
            Case Is = "Point"
                A.Layer = MyGeo.Points(SelA.Index).Layer
                ReDim A.Vertex(0)
                A.Vertex(0) = MyGeo.Points(SelA.Index)
            Case Is = "Line"
                A.Layer = MyGeo.Lines(SelA.Index).Layer
                ReDim A.Vertex(1)
                A.Vertex(0) = MyGeo.Lines(SelA.Index).P1
                A.Vertex(1) = MyGeo.Lines(SelA.Index).P2
            Case Is = "Arc" : A = ArcToPolyLine(MyGeo.Arcs(SelA.Index))
            Case Is = "Ellipse" : A = EllipseToPolyLine(MyGeo.Ellipses(SelA.Index))
            Case Is = "Spline" : A = SplineToPolyLine(MyGeo.Splines(SelA.Index))
            Case Is = "PolyLine" : A = MyGeo.PolyLines(SelA.Index)
        End Select
        Select Case SelB.Type
            Case Is = "Point"
                B.Layer = MyGeo.Points(SelB.Index).Layer
                ReDim B.Vertex(0)
                B.Vertex(0) = MyGeo.Points(SelB.Index)
            Case Is = "Line"
                B.Layer = MyGeo.Lines(SelB.Index).Layer
                ReDim B.Vertex(1)
                B.Vertex(0) = MyGeo.Lines(SelB.Index).P1
                B.Vertex(1) = MyGeo.Lines(SelB.Index).P2
            Case Is = "Arc" : B = ArcToPolyLine(MyGeo.Arcs(SelB.Index))
            Case Is = "Ellipse" : B = EllipseToPolyLine(MyGeo.Ellipses(SelB.Index))
            Case Is = "Spline" : B = SplineToPolyLine(MyGeo.Splines(SelB.Index))
            Case Is = "PolyLine" : B = MyGeo.PolyLines(SelB.Index)
        End Select
        ' A text, face or insert selection matches none of the cases, so its vertex array stays
        ' Nothing and nothing is joined.
        If A.Vertex Is Nothing OrElse B.Vertex Is Nothing Then Exit Sub
        i = UBound(A.Vertex) + 1
        'Check for double point (set the same as end-point)
        For j = 0 To UBound(B.Vertex)
            If A.Vertex(i - 1).X <> B.Vertex(j).X Or A.Vertex(i - 1).Y <> B.Vertex(j).Y Then
                ReDim Preserve A.Vertex(i)
                A.Vertex(i) = B.Vertex(j)
                i = i + 1
            End If
        Next
        ' Both source entities are removed. If B has the same type as A and a higher index, its
        ' index first drops by one to allow for A's removal. The joined list is then appended as a
        ' new polyline carrying A's layer.
        RemoveGeo(MyGeo, SelA.Type, SelA.Index)
        j = SelB.Index
        If SelB.Type = SelA.Type And j > SelA.Index Then j = j - 1
        RemoveGeo(MyGeo, SelB.Type, j)
        i = UBound(MyGeo.PolyLines) + 1
        ReDim Preserve MyGeo.PolyLines(i)
        MyGeo.PolyLines(i) = A
        Exit Sub
' Reached when UBound fails on an empty array; i becomes 0, so the later ReDim Preserve creates
' the first element.
L12:    i = 0
        Resume Next
    End Sub
    Private Function ConvColor(ByRef Color As Short) As Integer
        Dim Tmp As Short
        ' Listed codes map to QBColor indices 0 to 14. Any other code leaves Tmp at 0 and gives
        ' QBColor(0).
        Select Case Color
            Case Is = 7 : Tmp = 0
            Case Is = 50 : Tmp = 1
            Case Is = 42 : Tmp = 2
            Case Is = 45 : Tmp = 3
            Case Is = 34 : Tmp = 4
            Case Is = 55 : Tmp = 5
            Case Is = 38 : Tmp = 6
            Case Is = 9 : Tmp = 7
            Case Is = 8 : Tmp = 8
            Case Is = 5 : Tmp = 9
            Case Is = 3 : Tmp = 10
            Case Is = 4 : Tmp = 11
            Case Is = 1 : Tmp = 12
            Case Is = 6 : Tmp = 13
            Case Is = 2 : Tmp = 14
        End Select
        ConvColor = QBColor(Tmp)
    End Function
    Private Function ACOS(ByRef X As Single)
        ' Computes the arccosine in radians as atan(-x/sqrt(1-x²)) plus π/2, since 2*atan(1)
        ' equals π/2. Example: x = 0 gives atan(0) + π/2 = π/2.
        ACOS = Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)
    End Function
    Private Sub AddGeo(ByRef Source() As Geometry, ByRef Dest() As Geometry)
        Dim i As Short, j As Short
        ' Source(0) is merged into Dest(0). Every later Source entry becomes a new element
        ' appended to Dest. Example: a 3-entry Source and a 2-entry Dest give Dest(2) and Dest(3)
        ' holding Source(1) and Source(2).
        AddPoints(Source(0).Points, Dest(0).Points)
        AddLines(Source(0).Lines, Dest(0).Lines)
        AddEllipses(Source(0).Ellipses, Dest(0).Ellipses)
        AddArcs(Source(0).Arcs, Dest(0).Arcs)
        AddSplines(Source(0).Splines, Dest(0).Splines)
        AddPolyLines(Source(0).PolyLines, Dest(0).PolyLines)
        AddText(Source(0).Text, Dest(0).Text)
        AddInserts(Source(0).Inserts, Dest(0).Inserts)
        For i = 1 To UBound(Source)
            j = UBound(Dest) + 1
            ReDim Preserve Dest(j)
            AddPoints(Source(i).Points, Dest(j).Points)
            AddLines(Source(i).Lines, Dest(j).Lines)
            AddEllipses(Source(i).Ellipses, Dest(j).Ellipses)
            AddArcs(Source(i).Arcs, Dest(j).Arcs)
            AddSplines(Source(i).Splines, Dest(j).Splines)
            AddPolyLines(Source(i).PolyLines, Dest(j).PolyLines)
            AddText(Source(i).Text, Dest(j).Text)
            AddInserts(Source(i).Inserts, Dest(j).Inserts)
        Next i
    End Sub
    Private Sub AddSelectionToGeo(ByRef SourceGeo As Geometry, ByRef MySel As SelSet, ByRef DestGeo As Geometry)
        ' If the destination array is unallocated, UBound raises an error and the handler sets i
        ' to 0. Execution then resumes at the ReDim, so the entity is stored as element 0.
        On Error GoTo L15
        Dim i As Short
        Select Case MySel.Type
            ' Each case grows the destination array by one slot and assigns the source entity at
            ' the end. Faces are not among the cases.
            Case Is = "Point" : i = UBound(DestGeo.Points) + 1 : ReDim Preserve DestGeo.Points(i) : DestGeo.Points(i) = SourceGeo.Points(MySel.Index)
            Case Is = "Line" : i = UBound(DestGeo.Lines) + 1 : ReDim Preserve DestGeo.Lines(i) : DestGeo.Lines(i) = SourceGeo.Lines(MySel.Index)
            Case Is = "Arc" : i = UBound(DestGeo.Arcs) + 1 : ReDim Preserve DestGeo.Arcs(i) : DestGeo.Arcs(i) = SourceGeo.Arcs(MySel.Index)
            Case Is = "Ellipse" : i = UBound(DestGeo.Ellipses) + 1 : ReDim Preserve DestGeo.Ellipses(i) : DestGeo.Ellipses(i) = SourceGeo.Ellipses(MySel.Index)
            Case Is = "Spline" : i = UBound(DestGeo.Splines) + 1 : ReDim Preserve DestGeo.Splines(i) : DestGeo.Splines(i) = SourceGeo.Splines(MySel.Index)
            Case Is = "PolyLine" : i = UBound(DestGeo.PolyLines) + 1 : ReDim Preserve DestGeo.PolyLines(i) : DestGeo.PolyLines(i) = SourceGeo.PolyLines(MySel.Index)
            Case Is = "Text" : i = UBound(DestGeo.Text) + 1 : ReDim Preserve DestGeo.Text(i) : DestGeo.Text(i) = SourceGeo.Text(MySel.Index)
            Case Is = "Insert" : i = UBound(DestGeo.Inserts) + 1 : ReDim Preserve DestGeo.Inserts(i) : DestGeo.Inserts(i) = SourceGeo.Inserts(MySel.Index)
        End Select
        Exit Sub
L15:    i = 0
        Resume Next
    End Sub

    Private Function ArcToPolyLine(ByRef MyArc As CadArc) As CadPolyLine
        On Error GoTo L0
        Dim i As Short, v As Short, ang As Single, dang As Single, rad As Single, A1 As Single, A2 As Single, x As Single, y As Single
        rad = MyArc.Radius
        A1 = MyArc.Angle1
        A2 = MyArc.Angle2
        ' Angles are in degrees, so an end angle below the start is moved up by a full turn. This
        ' makes the sweep run counter-clockwise; for example, 350 to 10 becomes 350 to 370.
        If A2 < A1 Then A2 = A2 + 360
        ' Uses about one segment per 8 degrees of sweep, with at least one. Example: a 90 degree
        ' sweep gives v = 11 and dang ≈ 8.18.
        v = (A2 - A1) / 8
        If v = 0 Then v = 1
        x = MyArc.Center.X
        y = MyArc.Center.Y
        ' Sized for v+2 vertices. The loop fills indices 0 to v, and afterwards i equals v+1, so
        ' the point at Angle2 is written into that last slot.
        ReDim ArcToPolyLine.Vertex(v + 1)
        ArcToPolyLine.Layer = MyArc.Layer
        dang = (A2 - A1) / v
        For i = 0 To v
            ang = A1 + (i * dang)
            ArcToPolyLine.Vertex(i).X = rad * Math.Cos(ang * Pi / 180) + x
            ArcToPolyLine.Vertex(i).Y = rad * Math.Sin(ang * Pi / 180) + y
        Next
        ArcToPolyLine.Vertex(i).X = rad * Math.Cos(A2 * Pi / 180) + x
        ArcToPolyLine.Vertex(i).Y = rad * Math.Sin(A2 * Pi / 180) + y
        Exit Function
L0:
        MsgBox(Err.Description)
        Resume Next
    End Function

    Private Function cNormal(ByRef ChkLine As CadLine, ByRef Length As Single) As CadLine
        ' The result is built by cAngLine from the line's midpoint, at the line's angle plus 90
        ' degrees, with the requested length.
        cNormal = cAngLine(cAngle(ChkLine) + 90, MidPoint(ChkLine), Length, False)
    End Function
    Private Function GetExtents(ByRef MyGeo() As Geometry, ByRef GNum As Short) As CadLine
        ' Errors are ignored, so a failure in selecting or measuring leaves the default CadLine as
        ' the result.
        On Error Resume Next
        Dim tmpSel() As SelSet
        ' Selects everything in geometry GNum into a temporary selection, then has
        ' GetSelectionExtents measure that selection.
        SelectAllGeo(tmpSel, MyGeo(GNum))
        GetExtents = GetSelectionExtents(tmpSel, MyGeo, GNum)
    End Function
    Private Function LineInBox(ByRef SelLine As CadLine, ByRef tLine As CadLine) As Boolean
        ' SelLine is treated as a box. A segment that lies wholly inside crosses no edge, but it
        ' still counts because its endpoints are inside.
        If BoxLineIntersect(SelLine, tLine) Or PtInBox(SelLine, tLine.P1) Or PtInBox(SelLine, tLine.P2) Then
            LineInBox = True
        End If
    End Function


    Private Sub SwapPt(ByRef a As CadPoint, ByRef B As CadPoint)
        Dim C As CadPoint
        C = a : a = B : B = C
    End Sub
End Class

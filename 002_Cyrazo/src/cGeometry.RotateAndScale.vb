' Edits and stores drawing geometry: moving one end of an arc, ellipse, spline or polyline to a
' picked point, rotating or scaling single entities, removing entries from entity and selection
' arrays, and writing a list of Geometry records to a text file. Every rotation is built on
' RotatePoint, which rotates a point's offset from a pivot through RotX and RotY in degrees; every
' scaling is built on ScalePoint, which multiplies coordinates about the origin. The Rotate and
' Scale functions return a modified copy, cloning vertex arrays before writing to them. Relimiting
' a spline first turns it into a polyline appended to PolyLines and removes the spline, so it
' depends on RemoveGeo and RelimitPolyLine. Array removal keeps indices contiguous by shifting
' later entries down, which changes the index of every entry after the removed one.
Partial Friend Class cGeometry
    ''' <summary>
    ''' EndNum 0 sets the start angle Angle1 and EndNum 1 the end angle Angle2 from ArcPtAngle for
    ''' the moved point; any other EndNum leaves the arc unchanged. Center and Radius are never
    ''' touched, so the arc stays on the same circle.
    ''' </summary>
    Private Sub RelimitArc(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)
        Select Case EndNum
            Case 0
                MyGeo.Arcs(SelNum).Angle1 = ArcPtAngle(MyGeo.Arcs(SelNum), MovePoint)
            Case 1
                MyGeo.Arcs(SelNum).Angle2 = ArcPtAngle(MyGeo.Arcs(SelNum), MovePoint)
        End Select
    End Sub
    ''' <summary>
    ''' Same end selection as RelimitArc, using EllipsePtAngle; the foci and P1 are kept, so only
    ''' the angular range of the ellipse changes.
    ''' </summary>
    Private Sub RelimitEllipse(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)
        Select Case EndNum
            Case 0
                MyGeo.Ellipses(SelNum).Angle1 = EllipsePtAngle(MyGeo.Ellipses(SelNum), MovePoint)
            Case 1
                MyGeo.Ellipses(SelNum).Angle2 = EllipsePtAngle(MyGeo.Ellipses(SelNum), MovePoint)
        End Select
    End Sub
    ''' <summary>
    ''' A spline is not relimited in place: it is converted with SplineToPolyLine, the spline is
    ''' removed, and the polyline is appended and relimited instead. The conversion must come before
    ''' RemoveGeo, because removal shifts later splines down and SelNum would then name a different
    ''' spline.
    ''' </summary>
    Private Sub RelimitSpline(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)
        Dim PoLine As CadPolyLine, NumPL As Short
        On Error GoTo nonew
        PoLine = SplineToPolyLine(MyGeo.Splines(SelNum))
        RemoveGeo(MyGeo, "Spline", SelNum)
        ' When PolyLines is Nothing, UBound raises an error; the handler sets NumPL to 0 and
        ' resumes at the ReDim, so the converted polyline becomes the only entry at index 0.
        NumPL = UBound(MyGeo.PolyLines) + 1
        ReDim Preserve MyGeo.PolyLines(NumPL)
        MyGeo.PolyLines(NumPL) = PoLine
        RelimitPolyLine(MyGeo, NumPL, EndNum, MovePoint)
        Exit Sub
' Any error in this method lands here and execution continues after the failing statement with
' NumPL set to 0.
nonew:
        NumPL = 0
        Resume Next
    End Sub
    ''' <summary>
    ''' Looks for a segment, Vertex(i-1) to Vertex(i), that PtInLine reports as containing
    ''' MovePoint; for four vertices, i runs 1 to 3 and checks three segments. A polyline with one
    ''' vertex has no segments and goes straight to the end-moving branch.
    ''' </summary>
    Private Sub RelimitPolyLine(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)
        Dim i As Short, PtFnd As Boolean, lin As CadLine
        For i = 1 To UBound(MyGeo.PolyLines(SelNum).Vertex)
            lin.P1 = MyGeo.PolyLines(SelNum).Vertex(i - 1)
            lin.P2 = MyGeo.PolyLines(SelNum).Vertex(i)
            If PtInLine(lin, MovePoint) Then
                PtFnd = True
                Exit For
            End If
        Next
        ' When the point lies on a segment, the polyline is split at it with BreakPolyLine. EndNum
        ' 0 then removes the entry at SelNum and EndNum 1 removes the last entry of PolyLines.
        If PtFnd Then
            BreakPolyLine(MyGeo, SelNum, MovePoint)
            Select Case EndNum
                Case 0
                    RemoveGeo(MyGeo, "PolyLine", SelNum)
                Case 1
                    RemoveGeo(MyGeo, "PolyLine", UBound(MyGeo.PolyLines))
            End Select
        Else
            ' When the point is off the polyline, the chosen end vertex is moved onto it: the
            ' first vertex for EndNum 0, the last for EndNum 1.
            Select Case EndNum
                Case 0
                    MyGeo.PolyLines(SelNum).Vertex(0) = MovePoint
                Case 1
                    MyGeo.PolyLines(SelNum).Vertex(UBound(MyGeo.PolyLines(SelNum).Vertex)) = MovePoint
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The point's offset from the pivot is rotated and the pivot added back, so the pivot itself
    ''' maps to itself. Copying MyPoint first carries over every field other than X and Y.
    ''' </summary>
    Private Function RotatePoint(ByRef MyPoint As CadPoint, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadPoint
        Dim TmpPoint As CadPoint
        TmpPoint = MyPoint
        TmpPoint.X = RotX(MyPoint.X - Pivot.X, MyPoint.Y - Pivot.Y, Angle) + Pivot.X
        TmpPoint.Y = RotY(MyPoint.X - Pivot.X, MyPoint.Y - Pivot.Y, Angle) + Pivot.Y
        Return TmpPoint
    End Function
    ''' <summary>
    ''' Both endpoints turn about the same pivot, so the line keeps its length; all other fields
    ''' come from the copy.
    ''' </summary>
    Private Function RotateLine(ByRef MyLine As CadLine, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadLine
        Dim TmpLine As CadLine
        TmpLine = MyLine
        TmpLine.P1 = RotatePoint(MyLine.P1, Pivot, Angle)
        TmpLine.P2 = RotatePoint(MyLine.P2, Pivot, Angle)
        Return TmpLine
    End Function
    ''' <summary>
    ''' Vertex is cloned so the rotated points go into a new array rather than the one MyFace refers
    ''' to. Only vertices 0 to 2 are rotated, matching the three vertices SaveGeo writes for a face.
    ''' </summary>
    Private Function RotateFace(ByRef MyFace As CadFace, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadFace
        Dim TmpFace As CadFace
        TmpFace = MyFace
        TmpFace.Vertex = MyFace.Vertex.Clone()
        TmpFace.Vertex(0) = RotatePoint(MyFace.Vertex(0), Pivot, Angle)
        TmpFace.Vertex(1) = RotatePoint(MyFace.Vertex(1), Pivot, Angle)
        TmpFace.Vertex(2) = RotatePoint(MyFace.Vertex(2), Pivot, Angle)
        Return TmpFace
    End Function
    ''' <summary>
    ''' The insertion point is rotated and the rotation added to the text angle directly, without
    ''' the dAngle step used for arcs.
    ''' </summary>
    Private Function RotateText(ByRef MyText As CadText, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadText
        Dim TmpText As CadText
        TmpText = MyText
        TmpText.Start = RotatePoint(MyText.Start, Pivot, Angle)
        TmpText.Angle = MyText.Angle + Angle
        Return TmpText
    End Function
    ''' <summary>
    ''' Every vertex from index 0 to UBound is rotated into a cloned array, so the input spline
    ''' keeps its points.
    ''' </summary>
    Private Function RotateSpline(ByRef MySPline As CadSpline, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadSpline
        Dim i As Short, TmpSPl As CadSpline
        TmpSPl = MySPline
        TmpSPl.Vertex = MySPline.Vertex.Clone()
        For i = 0 To UBound(MySPline.Vertex)
            TmpSPl.Vertex(i) = RotatePoint(MySPline.Vertex(i), Pivot, Angle)
        Next
        Return TmpSPl
    End Function
    ''' <summary>
    ''' Same vertex-by-vertex rotation as RotateSpline, on a cloned vertex array.
    ''' </summary>
    Private Function RotatePolyLine(ByRef MyPolyLine As CadPolyLine, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadPolyLine
        Dim i As Short, TmpPoLine As CadPolyLine
        TmpPoLine = MyPolyLine
        TmpPoLine.Vertex = MyPolyLine.Vertex.Clone()
        For i = 0 To UBound(MyPolyLine.Vertex)
            TmpPoLine.Vertex(i) = RotatePoint(MyPolyLine.Vertex(i), Pivot, Angle)
        Next
        Return TmpPoLine
    End Function
    ''' <summary>
    ''' Only the center moves; Radius is kept and both angles are shifted by the rotation and passed
    ''' through dAngle. For example, Angle1 of 350 rotated by 20 gives 370 before dAngle.
    ''' </summary>
    Private Function RotateArc(ByRef MyArc As CadArc, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadArc
        Dim TmpArc As CadArc
        TmpArc = MyArc
        TmpArc.Center = RotatePoint(MyArc.Center, Pivot, Angle)
        TmpArc.Angle1 = dAngle(TmpArc.Angle1 + Angle)
        TmpArc.Angle2 = dAngle(TmpArc.Angle2 + Angle)
        Return TmpArc
    End Function
    ''' <summary>
    ''' The two foci and P1 are rotated; Angle1 and Angle2 are copied unchanged.
    ''' </summary>
    Private Function RotateEllipse(ByRef MyEllipse As CadEllipse, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadEllipse
        Dim TmpEll As CadEllipse
        TmpEll = MyEllipse
        TmpEll.F1 = RotatePoint(MyEllipse.F1, Pivot, Angle)
        TmpEll.F2 = RotatePoint(MyEllipse.F2, Pivot, Angle)
        TmpEll.P1 = RotatePoint(MyEllipse.P1, Pivot, Angle)
        Return TmpEll
    End Function
    ''' <summary>
    ''' Angle is in degrees, since the sum with PtAng is multiplied by Pi/180 before Cos. For an
    ''' offset of length 1 whose PtAng is 0, Angle 90 gives X = cos(90°), which is close to 0.
    ''' </summary>
    Private Function RotX(ByRef x1 As Single, ByRef y1 As Single, ByRef Angle As Single) As Single
        ' Return the rotated X value
        Return CSng(cHyp(x1, y1) * Math.Cos(((PtAng(x1, y1) + Angle) * Pi / 180)))
    End Function
    ''' <summary>
    ''' Same conversion as RotX using Sin; in the RotX example, Angle 90 gives Y = sin(90°) = 1.
    ''' </summary>
    Private Function RotY(ByRef x1 As Single, ByRef y1 As Single, ByRef Angle As Single) As Single
        ' Return the rotated Y value
        Return CSng(cHyp(x1, y1) * Math.Sin(((PtAng(x1, y1) + Angle) * Pi / 180)))
    End Function
    ''' <summary>
    ''' Writes a header "Zoom" with the view line's corners, then for each Geometry a "GEO" line,
    ''' its Name and its index. Each entity follows as a keyword line and then its values written by
    ''' WriteLine as comma-separated fields.
    ''' </summary>
    Private Sub SaveGeo(ByRef zLine As CadLine, ByRef MyGeo() As Geometry, ByRef FName As String)
        Dim iFile As Short, c As Short, i As Short
        Dim numV As Short
        Dim saveErr As Exception
        ' Any error jumps to nosav, which closes the file and passes the error on to the caller.
        ' Lists that are Nothing are skipped.
        On Error GoTo nosav
        iFile = FreeFile()
        ' OpenMode.Output replaces any existing file of that name.
        FileOpen(iFile, FName, OpenMode.Output, OpenAccess.Default)
        WriteLine(iFile, "Zoom")
        WriteLine(iFile, zLine.P1.X, zLine.P1.Y, zLine.P2.X, zLine.P2.Y)
        For c = 0 To UBound(MyGeo)
            WriteLine(iFile, "GEO")
            WriteLine(iFile, MyGeo(c).Name)
            WriteLine(iFile, c)
            If MyGeo(c).Points IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Points)
                WriteLine(iFile, "Point")
                With MyGeo(c).Points(numV)
                    WriteLine(iFile, .X, .Y, .Layer.Color, .Layer.style, .Layer.Width)
                End With
            Next
            End If
            If MyGeo(c).Lines IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Lines)
                WriteLine(iFile, "Line")
                With MyGeo(c).Lines(numV)
                    WriteLine(iFile, .P1.X, .P1.Y, .P2.X, .P2.Y, .Layer.Color, .Layer.style, .Layer.Width)
                End With
            Next
            End If
            If MyGeo(c).Arcs IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Arcs)
                WriteLine(iFile, "Arc")
                With MyGeo(c).Arcs(numV)
                    WriteLine(iFile, .Center.X, .Center.Y, .Radius, .Angle1, .Angle2, .Layer.Color, .Layer.style, .Layer.Width)
                End With
            Next
            End If
            If MyGeo(c).Ellipses IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Ellipses)
                WriteLine(iFile, "Ellipse")
                With MyGeo(c).Ellipses(numV)
                    WriteLine(iFile, .F1.X, .F1.Y, .F2.X, .F2.Y, .P1.X, .P1.Y, .Angle1, .Angle2, .NumPoints, .Layer.Color, .Layer.style, .Layer.Width)
                End With
            Next
            End If
            If MyGeo(c).Splines IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Splines)
                WriteLine(iFile, "Spline")
                With MyGeo(c).Splines(numV)
                    ' The first value is the last vertex index, not the count: a spline with three
                    ' vertices writes 2, then three X,Y lines.
                    WriteLine(iFile, UBound(.Vertex), .Layer.Color, .Layer.style, .Layer.Width)
                    For i = 0 To UBound(.Vertex)
                        With .Vertex(i)
                            WriteLine(iFile, .X, .Y)
                        End With
                    Next
                End With
            Next
            End If
            If MyGeo(c).PolyLines IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).PolyLines)
                WriteLine(iFile, "PolyLine")
                With MyGeo(c).PolyLines(numV)
                    ' Same layout as splines: the last vertex index and layer fields, then one X,Y
                    ' line per vertex.
                    WriteLine(iFile, UBound(.Vertex), .Layer.Color, .Layer.style, .Layer.Width)
                    For i = 0 To UBound(.Vertex)
                        With .Vertex(i)
                            WriteLine(iFile, .X, .Y)
                        End With
                    Next
                End With
            Next
            End If
            If MyGeo(c).Faces IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Faces)
                WriteLine(iFile, "Face")
                With MyGeo(c).Faces(numV)
                    ' The layer fields come first, then exactly three X,Y lines for vertices 0 to
                    ' 2.
                    WriteLine(iFile, .Layer.Color, .Layer.style, .Layer.Width)
                    For i = 0 To 2
                        With .Vertex(i)
                            WriteLine(iFile, .X, .Y)
                        End With
                    Next
                End With
            Next
            End If
            If MyGeo(c).Text IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Text)
                WriteLine(iFile, "Text")
                With MyGeo(c).Text(numV)
                    ' Text records carry only the layer's FontName and Color, not its style or
                    ' width.
                    WriteLine(iFile, .Start.X, .Start.Y, .Angle, .Length, .Size, .Layer.FontName, .Text, .Layer.Color)
                End With
            Next
            End If
            If MyGeo(c).Inserts IsNot Nothing Then
            For numV = 0 To UBound(MyGeo(c).Inserts)
                WriteLine(iFile, "Insert")
                With MyGeo(c).Inserts(numV)
                    ' Inserts are written with no layer fields.
                    WriteLine(iFile, .Name, .Base.X, .Base.Y, .ScaleX, .ScaleY, .Angle)
                End With
            Next
            End If

        Next

        LibFileIO.FileClose(iFile)
        Exit Sub
nosav:
        ' The exception is captured before FileClose so the one thrown is the one that caused the
        ' jump.
        saveErr = Err.GetException()
        LibFileIO.FileClose(iFile)
        Throw saveErr


    End Sub
    ''' <summary>
    ''' Scaling is about the origin, not a chosen base point, because each endpoint goes through
    ''' ScalePoint.
    ''' </summary>
    Private Function ScaleLine(ByRef MyLine As CadLine, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadLine
        Dim TmpLine As CadLine
        TmpLine = MyLine
        TmpLine.P1 = ScalePoint(MyLine.P1, ScaleX, ScaleY)
        TmpLine.P2 = ScalePoint(MyLine.P2, ScaleX, ScaleY)
        Return TmpLine
    End Function
    ''' <summary>
    ''' Vertex is cloned before writing, and only vertices 0 to 2 are scaled, as in RotateFace.
    ''' </summary>
    Private Function ScaleFace(ByRef MyFace As CadFace, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadFace
        Dim TmpFace As CadFace
        TmpFace = MyFace
        TmpFace.Vertex = MyFace.Vertex.Clone()
        TmpFace.Vertex(0) = ScalePoint(MyFace.Vertex(0), ScaleX, ScaleY)
        TmpFace.Vertex(1) = ScalePoint(MyFace.Vertex(1), ScaleX, ScaleY)
        TmpFace.Vertex(2) = ScalePoint(MyFace.Vertex(2), ScaleX, ScaleY)
        Return TmpFace
    End Function
    ''' <summary>
    ''' Every vertex is scaled into a cloned array, so the input polyline keeps its points.
    ''' </summary>
    Private Function ScalePolyLine(ByRef MyPolyLine As CadPolyLine, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadPolyLine
        Dim i As Short, TmpPoLine As CadPolyLine
        TmpPoLine = MyPolyLine
        TmpPoLine.Vertex = MyPolyLine.Vertex.Clone()
        For i = 0 To UBound(MyPolyLine.Vertex)
            TmpPoLine.Vertex(i) = ScalePoint(MyPolyLine.Vertex(i), ScaleX, ScaleY)
        Next
        Return TmpPoLine
    End Function
    ''' <summary>
    ''' Only the start point moves; Size, Length and Angle are copied unchanged, so the text itself
    ''' is not resized.
    ''' </summary>
    Private Function ScaleText(ByRef MyText As CadText, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadText
        Dim TmpText As CadText
        TmpText = MyText
        TmpText.Start = ScalePoint(MyText.Start, ScaleX, ScaleY)
        Return TmpText
    End Function
    ''' <summary>
    ''' Removes entry Index by shifting later entries down one and shrinking the array. For example,
    ''' UBound 3 and Index 1 copy 2 to 1 and 3 to 2, then keep indices 0 to 2. Removing the only
    ''' entry sets the array to Nothing. If the array is already Nothing, UBound fails and the
    ''' handler leaves without changes.
    ''' </summary>
    Private Sub RemoveSelection(ByRef MyArray() As SelSet, ByRef Index As Short)
        Dim np, i As Short
        On Error GoTo nosel
        np = UBound(MyArray)
        For i = Index To np - 1
            MyArray(i) = MyArray(i + 1)
        Next
        If np = 0 Then
            MyArray = Nothing
        Else
            ReDim Preserve MyArray(np - 1)
        End If
nosel:
    End Sub
    ''' <summary>
    ''' Removes entry Index from the list named by GeoType, using the same shift-and-shrink steps as
    ''' RemoveSelection. A GeoType that matches no case leaves the geometry unchanged. An error,
    ''' such as calling UBound on a list that is Nothing, skips to the end without changes.
    ''' </summary>
    Private Sub RemoveGeo(ByRef MyGeo As Geometry, ByRef GeoType As String, ByRef Index As Short)
        Dim np, i As Short
        On Error GoTo no1
        Select Case GeoType
            Case "Point"
                np = UBound(MyGeo.Points)
                For i = Index To np - 1
                    MyGeo.Points(i) = MyGeo.Points(i + 1)
                Next
                ' When the last remaining point is removed, the list becomes Nothing, which
                ' SaveGeo then skips; the remaining cases follow the same rule.
                If np = 0 Then
                    MyGeo.Points = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Points(np - 1)
            Case "Line"
                np = UBound(MyGeo.Lines)
                For i = Index To np - 1
                    MyGeo.Lines(i) = MyGeo.Lines(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Lines = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Lines(np - 1)
            Case "Arc"
                np = UBound(MyGeo.Arcs)
                For i = Index To np - 1
                    MyGeo.Arcs(i) = MyGeo.Arcs(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Arcs = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Arcs(np - 1)
            Case "Ellipse"
                np = UBound(MyGeo.Ellipses)
                For i = Index To np - 1
                    MyGeo.Ellipses(i) = MyGeo.Ellipses(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Ellipses = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Ellipses(np - 1)
            Case "Spline"
                np = UBound(MyGeo.Splines)
                For i = Index To np - 1
                    MyGeo.Splines(i) = MyGeo.Splines(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Splines = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Splines(np - 1)
            Case "PolyLine"
                np = UBound(MyGeo.PolyLines)
                For i = Index To np - 1
                    MyGeo.PolyLines(i) = MyGeo.PolyLines(i + 1)
                Next
                If np = 0 Then
                    MyGeo.PolyLines = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.PolyLines(np - 1)
            Case "Text"
                np = UBound(MyGeo.Text)
                For i = Index To np - 1
                    MyGeo.Text(i) = MyGeo.Text(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Text = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Text(np - 1)
            Case "Insert"
                np = UBound(MyGeo.Inserts)
                For i = Index To np - 1
                    MyGeo.Inserts(i) = MyGeo.Inserts(i + 1)
                Next
                If np = 0 Then
                    MyGeo.Inserts = Nothing
                    Exit Sub
                End If
                ReDim Preserve MyGeo.Inserts(np - 1)
        End Select
no1:
    End Sub
    ''' <summary>
    ''' Multiplies each coordinate by its own factor about the origin: (2, 3) with ScaleX 2 and
    ''' ScaleY 0.5 gives (4, 1.5). Other fields come from the copy.
    ''' </summary>
    Private Function ScalePoint(ByRef MyPoint As CadPoint, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadPoint
        Dim TmpPoint As CadPoint
        TmpPoint = MyPoint
        TmpPoint.X = MyPoint.X * ScaleX
        TmpPoint.Y = MyPoint.Y * ScaleY
        Return TmpPoint
    End Function
    ''' <summary>
    ''' Every vertex is scaled into a cloned array, so the input spline keeps its points.
    ''' </summary>
    Private Function ScaleSpline(ByRef MySPline As CadSpline, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadSpline
        Dim i As Short, TmpSPl As CadSpline
        TmpSPl = MySPline
        TmpSPl.Vertex = MySPline.Vertex.Clone()
        For i = 0 To UBound(MySPline.Vertex)
            TmpSPl.Vertex(i) = ScalePoint(MySPline.Vertex(i), ScaleX, ScaleY)
        Next
        Return TmpSPl
    End Function
End Class

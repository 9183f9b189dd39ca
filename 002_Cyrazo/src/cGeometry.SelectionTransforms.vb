' Applies move, rotate and scale edits to the entities a selection points at, and trims a single
' entity through relimit. Each SelSet names an entity kind by string and an index into the
' matching array of the Geometry; the transforms switch on that string and call a per-kind helper
' that returns the changed entity. In copy mode the result is appended to the end of its array and
' the selection's index is moved to the new entry, so afterwards the selection refers to the
' transformed entities, not the originals. ScaleSelection scales first and then calls
' MoveSelection without copying to bring the pivot back, so it depends on MoveSelection updating
' the entries in place.
Partial Friend Class cGeometry


    ''' <summary>
    ''' Shifts each selected entity by dX, dY. With Copy set, the moved entity goes into a new slot
    ''' one past the array's current upper bound and the original stays; otherwise it overwrites
    ''' slot i. Entries whose Type matches no case leave both geometry and index unchanged.
    ''' </summary>
    Private Sub MoveSelection(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef dX As Single, ByRef dY As Single, ByRef Copy As Boolean)
        ' Any error prints its description and ends the sub, so entries before the failing one are
        ' already moved while later ones are not touched.
        On Error GoTo MoveErr
        Dim h, i, j As Short
        For h = 0 To UBound(MySel)
            i = MySel(h).Index
            j = i
            Select Case MySel(h).Type
                Case "Point"
                    If Copy Then
                        ' Example: with Points running 0 to 4, the copy lands at index 5 and the
                        ' selection entry is repointed to 5 after the Select.
                        j = UBound(MyGeo.Points) + 1
                        ReDim Preserve MyGeo.Points(j)
                    End If
                    MyGeo.Points(j) = MovePoint(MyGeo.Points(i), dX, dY)
                Case "Line"
                    If Copy Then
                        j = UBound(MyGeo.Lines) + 1
                        ReDim Preserve MyGeo.Lines(j)
                    End If
                    MyGeo.Lines(j) = MoveLine(MyGeo.Lines(i), dX, dY)
                Case "Arc"
                    If Copy Then
                        j = UBound(MyGeo.Arcs) + 1
                        ReDim Preserve MyGeo.Arcs(j)
                    End If
                    MyGeo.Arcs(j) = MoveArc(MyGeo.Arcs(i), dX, dY)
                Case "Ellipse"
                    If Copy Then
                        j = UBound(MyGeo.Ellipses) + 1
                        ReDim Preserve MyGeo.Ellipses(j)
                    End If
                    MyGeo.Ellipses(j) = MoveEllipse(MyGeo.Ellipses(i), dX, dY)
                Case "Spline"
                    If Copy Then
                        j = UBound(MyGeo.Splines) + 1
                        ReDim Preserve MyGeo.Splines(j)
                    End If
                    MyGeo.Splines(j) = MoveSpline(MyGeo.Splines(i), dX, dY)
                Case "PolyLine"
                    If Copy Then
                        j = UBound(MyGeo.PolyLines) + 1
                        ReDim Preserve MyGeo.PolyLines(j)
                    End If
                    MyGeo.PolyLines(j) = MovePolyLine(MyGeo.PolyLines(i), dX, dY)
                Case "Text"
                    If Copy Then
                        j = UBound(MyGeo.Text) + 1
                        ReDim Preserve MyGeo.Text(j)
                    End If
                    MyGeo.Text(j) = MoveText(MyGeo.Text(i), dX, dY)
                Case "Insert"
                    If Copy Then
                        j = UBound(MyGeo.Inserts) + 1
                        ReDim Preserve MyGeo.Inserts(j)
                    End If
                    MyGeo.Inserts(j) = MoveInsert(MyGeo.Inserts(i), dX, dY)
                Case "Face"
                    If Copy Then
                        j = UBound(MyGeo.Faces) + 1
                        ReDim Preserve MyGeo.Faces(j)
                    End If
                    MyGeo.Faces(j) = MoveFace(MyGeo.Faces(i), dX, dY)
            End Select
            ' Records where the result lives, so later steps such as ScaleSelection's final shift
            ' act on the moved or copied entity rather than the source.
            MySel(h).Index = j
        Next h
        Exit Sub
MoveErr:
        Console.WriteLine(Err.Description)
    End Sub


    ''' <summary>
    ''' Relimits one selected entity at end EndNum toward MPt by dispatching on its Type; points,
    ''' text, inserts and faces fall through untouched.
    ''' </summary>
    Private Sub RelimitSelection(ByRef MyGeo As Geometry, ByRef rSel As SelSet, ByRef EndNum As Short, ByRef MPt As CadPoint)
        Select Case rSel.Type
            Case "Line"
                RelimitLine(MyGeo, rSel.Index, EndNum, MPt)
            Case "Arc"
                RelimitArc(MyGeo, rSel.Index, EndNum, MPt)
            Case "Ellipse"
                RelimitEllipse(MyGeo, rSel.Index, EndNum, MPt)
            Case "Spline"
                RelimitSpline(MyGeo, rSel.Index, EndNum, MPt)
                ' After relimiting a spline the selection is switched to the last PolyLines entry,
                ' so it stays correct only if RelimitSpline leaves its result at the end of that
                ' array.
                rSel.Type = "PolyLine"
                rSel.Index = UBound(MyGeo.PolyLines)
            Case "PolyLine"
                RelimitPolyLine(MyGeo, rSel.Index, EndNum, MPt)
        End Select
    End Sub


    ''' <summary>
    ''' Rotates each selected entity by RotAngle about Pivot, using the same copy-append and
    ''' index-update scheme as MoveSelection.
    ''' </summary>
    Private Sub RotateSelection(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef RotAngle As Single, ByRef Pivot As CadPoint, ByRef Copy As Boolean)
        ' On error the description is printed and the remaining entries are skipped, leaving a
        ' partly rotated selection.
        On Error GoTo RotErr
        Dim h, i, j As Short
        For h = 0 To UBound(MySel)
            i = MySel(h).Index
            j = i
            Select Case MySel(h).Type
                Case "Point"
                    If Copy Then
                        j = UBound(MyGeo.Points) + 1
                        ReDim Preserve MyGeo.Points(j)
                    End If
                    MyGeo.Points(j) = RotatePoint(MyGeo.Points(i), Pivot, RotAngle)
                Case "Line"
                    If Copy Then
                        j = UBound(MyGeo.Lines) + 1
                        ReDim Preserve MyGeo.Lines(j)
                    End If
                    MyGeo.Lines(j) = RotateLine(MyGeo.Lines(i), Pivot, RotAngle)
                Case "Arc"
                    If Copy Then
                        j = UBound(MyGeo.Arcs) + 1
                        ReDim Preserve MyGeo.Arcs(j)
                    End If
                    MyGeo.Arcs(j) = RotateArc(MyGeo.Arcs(i), Pivot, RotAngle)
                Case "Ellipse"
                    If Copy Then
                        j = UBound(MyGeo.Ellipses) + 1
                        ReDim Preserve MyGeo.Ellipses(j)
                    End If
                    MyGeo.Ellipses(j) = RotateEllipse(MyGeo.Ellipses(i), Pivot, RotAngle)
                Case "Spline"
                    If Copy Then
                        j = UBound(MyGeo.Splines) + 1
                        ReDim Preserve MyGeo.Splines(j)
                    End If
                    MyGeo.Splines(j) = RotateSpline(MyGeo.Splines(i), Pivot, RotAngle)
                Case "PolyLine"
                    If Copy Then
                        j = UBound(MyGeo.PolyLines) + 1
                        ReDim Preserve MyGeo.PolyLines(j)
                    End If
                    MyGeo.PolyLines(j) = RotatePolyLine(MyGeo.PolyLines(i), Pivot, RotAngle)
                Case "Text"
                    If Copy Then
                        j = UBound(MyGeo.Text) + 1
                        ReDim Preserve MyGeo.Text(j)
                    End If
                    MyGeo.Text(j) = RotateText(MyGeo.Text(i), Pivot, RotAngle)
                Case "Insert"
                    If Copy Then
                        j = UBound(MyGeo.Inserts) + 1
                        ReDim Preserve MyGeo.Inserts(j)
                    End If
                    MyGeo.Inserts(j) = RotateInsert(MyGeo.Inserts(i), Pivot, RotAngle)
                Case "Face"
                    If Copy Then
                        j = UBound(MyGeo.Faces) + 1
                        ReDim Preserve MyGeo.Faces(j)
                    End If
                    MyGeo.Faces(j) = RotateFace(MyGeo.Faces(i), Pivot, RotAngle)
            End Select
            MySel(h).Index = j
        Next h
        Exit Sub
RotErr:
        Console.WriteLine(Err.Description)
    End Sub


    ''' <summary>
    ''' Scales the selection by dX, dY about Pivot in two stages: every entity is scaled with the
    ''' same kind of helper applied to the pivot, then the whole selection is shifted so the pivot's
    ''' scaled image lands back on Pivot.
    ''' </summary>
    Private Sub ScaleSelection(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef dX As Single, ByRef dY As Single, ByRef Pivot As CadPoint, ByRef Copy As Boolean)
        On Error GoTo ScaleError
        Dim h, i, j, k As Short
        Dim MovePiv As CadPoint
        'first move the pivot
        MovePiv = ScalePoint(Pivot, dX, dY)
        For h = 0 To UBound(MySel)
            i = MySel(h).Index
            j = i
            Select Case MySel(h).Type
                Case "Point"
                    If Copy Then
                        j = UBound(MyGeo.Points) + 1
                        ReDim Preserve MyGeo.Points(j)
                    End If
                    MyGeo.Points(j) = ScalePoint(MyGeo.Points(i), dX, dY)
                Case "Line"
                    If Copy Then
                        j = UBound(MyGeo.Lines) + 1
                        ReDim Preserve MyGeo.Lines(j)
                    End If
                    MyGeo.Lines(j) = ScaleLine(MyGeo.Lines(i), dX, dY)
                Case "Arc"
                    ' Arcs are replaced by a polyline before scaling: the converted shape is
                    ' appended at k, the arc is handed to RemoveGeo, and processing continues with
                    ' k as the source index.
                    k = UBound(MyGeo.PolyLines) + 1
                    ReDim Preserve MyGeo.PolyLines(k)
                    MyGeo.PolyLines(k) = ArcToPolyLine(MyGeo.Arcs(i))
                    RemoveGeo(MyGeo, "Arc", i)
                    i = k
                    j = i
                    ' With Copy set, the unscaled polyline stays at k and a scaled duplicate is
                    ' appended after it; in either mode the arc has already gone through
                    ' RemoveGeo.
                    If Copy Then
                        j = UBound(MyGeo.PolyLines) + 1
                        ReDim Preserve MyGeo.PolyLines(j)
                    End If
                    MyGeo.PolyLines(j) = ScalePolyLine(MyGeo.PolyLines(i), dX, dY)
                    ' The selection entry now describes a polyline, so later code must look it up
                    ' in PolyLines, not Arcs.
                    MySel(h).Type = "PolyLine"
                Case "Ellipse"
                    ' Same conversion as for arcs, using EllipseToPolyLine, after which the entry
                    ' is retyped as a polyline.
                    k = UBound(MyGeo.PolyLines) + 1
                    ReDim Preserve MyGeo.PolyLines(k)
                    MyGeo.PolyLines(k) = EllipseToPolyLine(MyGeo.Ellipses(i))
                    RemoveGeo(MyGeo, "Ellipse", i)
                    i = k
                    j = i
                    If Copy Then
                        j = UBound(MyGeo.PolyLines) + 1
                        ReDim Preserve MyGeo.PolyLines(j)
                    End If
                    MyGeo.PolyLines(j) = ScalePolyLine(MyGeo.PolyLines(i), dX, dY)
                    MySel(h).Type = "PolyLine"
                Case "Spline"
                    If Copy Then
                        j = UBound(MyGeo.Splines) + 1
                        ReDim Preserve MyGeo.Splines(j)
                    End If
                    MyGeo.Splines(j) = ScaleSpline(MyGeo.Splines(i), dX, dY)
                Case "PolyLine"
                    If Copy Then
                        j = UBound(MyGeo.PolyLines) + 1
                        ReDim Preserve MyGeo.PolyLines(j)
                    End If
                    MyGeo.PolyLines(j) = ScalePolyLine(MyGeo.PolyLines(i), dX, dY)
                Case "Text"
                    If Copy Then
                        j = UBound(MyGeo.Text) + 1
                        ReDim Preserve MyGeo.Text(j)
                    End If
                    MyGeo.Text(j) = ScaleText(MyGeo.Text(i), dX, dY)
                Case "Insert"
                    If Copy Then
                        j = UBound(MyGeo.Inserts) + 1
                        ReDim Preserve MyGeo.Inserts(j)
                    End If
                    MyGeo.Inserts(j) = ScaleInsert(MyGeo.Inserts(i), dX, dY)
                Case "Face"
                    If Copy Then
                        j = UBound(MyGeo.Faces) + 1
                        ReDim Preserve MyGeo.Faces(j)
                    End If
                    MyGeo.Faces(j) = ScaleFace(MyGeo.Faces(i), dX, dY)
            End Select
            MySel(h).Index = j
        Next h
        ' Shift by Pivot minus its scaled image; for example, if the pivot (2,3) scaled to (4,6),
        ' every selected entity moves by (-2,-3). Copy is False because MySel already points at
        ' the scaled entries, which are adjusted in place.
        MoveSelection(MyGeo, MySel, Pivot.X - MovePiv.X, Pivot.Y - MovePiv.Y, False)
        Exit Sub
' Errors are swallowed: execution resumes at the statement after the failing one, so the loop and
' the final shift still run even when one entity could not be scaled.
ScaleError:
        k = 0
        Resume Next
    End Sub

End Class

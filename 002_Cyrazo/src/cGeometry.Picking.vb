' Picks, trims, fillets and intersects CAD entities held in Geometry records, where a SelSet names
' an entity by type string and array index. SelectFromPoint turns a picked point into a small box
' and tests entity kinds in a fixed order, returning the first hit, and ShowSelection redraws such
' a hit with its edit points. RadiusGroup and RelimitGroup edit one Geometry in place from a
' selection list, and SelectionIntersect gathers crossings between selected entities. All of them
' rely on intersection routines that tag each result point through Layer.Color, and Blue-tagged
' points are the ones accepted as hits. Errors are routed to local handlers, most of which resume
' at the next statement.
Partial Friend Class cGeometry
    ''' <summary>
    ''' Select with the symbol (only top level entities supported)
    ''' </summary>
    Private Function SelectFromPoint(ByRef Canvas As PictureBox, ByRef MyGeo() As Geometry, ByRef GNum As Short, ByRef SelPoint As CadPoint, ByRef MySel As SelSet, ByRef ActualPoint As CadPoint) As Boolean
        On Error GoTo err_sub

        ' Four edges of the pick box: 0 top, 1 bottom, 2 left, 3 right; a curve is hit when it
        ' crosses any of them.
        Dim L1(3) As CadLine
        Dim j As Short
        Dim k As Short
        Dim i As Short
        Dim tUB As Short
        Dim tPts() As CadPoint
        Dim l As CadLine
        ' Offset is the box's half-width and L0 its half-height around SelPoint.
        Dim Offset, L0 As Single
        Dim SL() As SelSet
        Dim tGeo() As Geometry
        Dim SelTmpLine As CadLine

        'Setting top selection lines
        L1(0).P1.X = SelPoint.X - Offset
        L1(0).P1.Y = SelPoint.Y - L0
        L1(0).P2.X = SelPoint.X + Offset
        L1(0).P2.Y = SelPoint.Y - L0
        L1(1).P1.X = SelPoint.X - Offset
        L1(1).P1.Y = SelPoint.Y + L0
        L1(1).P2.X = SelPoint.X + Offset
        L1(1).P2.Y = SelPoint.Y + L0
        'Left selection line
        L1(2).P1 = L1(0).P1
        L1(2).P2 = L1(1).P1
        'Right selection line
        L1(3).P1 = L1(0).P2
        L1(3).P2 = L1(1).P2
        'Temporary line for testing
        SelTmpLine.P1 = L1(0).P1
        SelTmpLine.P2 = L1(1).P2

        'Test points
        tUB = UBound(MyGeo(GNum).Points)
        For j = 0 To tUB
            If PtInBox(SelTmpLine, MyGeo(GNum).Points(j)) Then
                MySel.Type = "Point"
                MySel.Index = j
                ActualPoint = MyGeo(GNum).Points(j)
                SelectFromPoint = True
                Exit Function
            End If
        Next j
        'Test lines
        tUB = UBound(MyGeo(GNum).Lines)
        For j = 0 To tUB
            For k = 0 To 3
                ' Each crossing with a box edge yields candidate points; only those the
                ' intersection routine tagged Blue count as a hit, and ActualPoint receives that
                ' crossing.
                If LineLineIntersect(L1(k), MyGeo(GNum).Lines(j), tPts) >= 0 Then
                    For i = 0 To UBound(tPts)
                        If tPts(i).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            MySel.Type = "Line"
                            MySel.Index = j
                            ActualPoint = tPts(i)
                            SelectFromPoint = True
                            Exit Function
                        End If
                    Next
                End If
            Next
        Next
        'Theoretically Curves don't Select, but...
        'Test arcs
        tUB = UBound(MyGeo(GNum).Arcs)
        For j = 0 To tUB
            For k = 0 To 3
                If LineArcIntersect(L1(k), MyGeo(GNum).Arcs(j), tPts) >= 0 Then
                    For i = 0 To UBound(tPts)
                        If tPts(i).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            MySel.Type = "Arc"
                            MySel.Index = j
                            ActualPoint = tPts(i)
                            SelectFromPoint = True
                            Exit Function
                        End If
                    Next
                End If
            Next
        Next
        'Test ellipses
        tUB = UBound(MyGeo(GNum).Ellipses)
        For j = 0 To tUB
            For k = 0 To 3
                If LineEllipseIntersect(L1(k), MyGeo(GNum).Ellipses(j), tPts) >= 0 Then
                    For i = 0 To UBound(tPts)
                        If tPts(i).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            MySel.Type = "Ellipse"
                            MySel.Index = j
                            ActualPoint = tPts(i)
                            SelectFromPoint = True
                            Exit Function
                        End If
                    Next
                End If
            Next
        Next
        'Test splines
        tUB = UBound(MyGeo(GNum).Splines)
        For j = 0 To tUB
            For k = 0 To 3
                If SplineLineIntersect(MyGeo(GNum).Splines(j), L1(k), tPts) >= 0 Then
                    For i = 0 To UBound(tPts)
                        If tPts(i).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            MySel.Type = "Spline"
                            MySel.Index = j
                            ActualPoint = tPts(i)
                            SelectFromPoint = True
                            Exit Function
                        End If
                    Next
                End If
            Next
        Next
        'Test polylines
        tUB = UBound(MyGeo(GNum).PolyLines)
        For j = 0 To tUB
            For k = 0 To 3
                If PolyLineLineIntersect(MyGeo(GNum).PolyLines(j), L1(k), tPts) >= 0 Then
                    For i = 0 To UBound(tPts)
                        If tPts(i).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            MySel.Type = "PolyLine"
                            MySel.Index = j
                            ActualPoint = tPts(i)
                            SelectFromPoint = True
                            Exit Function
                        End If
                    Next
                End If
            Next
        Next
        'Test text
        tUB = UBound(MyGeo(GNum).Text)
        For j = 0 To tUB
            ' Text is reduced to a baseline running from Start along Angle for Length, and is
            ' selected when that line falls in the box.
            l = cAngLine(MyGeo(GNum).Text(j).Angle, MyGeo(GNum).Text(j).Start, MyGeo(GNum).Text(j).Length, False)
            If LineInBox(SelTmpLine, l) Then
                MySel.Type = "Text"
                MySel.Index = j
                ActualPoint = MyGeo(GNum).Text(j).Start
                SelectFromPoint = True
                Exit Function
            End If
        Next
        'Test faces
        tUB = UBound(MyGeo(GNum).Faces)
        l.P1 = L1(0).P1
        l.P2 = L1(1).P2
        For j = 0 To tUB
            ' A face is hit when any of its three edges (0-1, 1-2 or 2-0) passes LineInBox; Or
            ' evaluates all three tests.
            If LineInBox(l, VLine(MyGeo(GNum).Faces(j).Vertex(0).X, MyGeo(GNum).Faces(j).Vertex(0).Y, MyGeo(GNum).Faces(j).Vertex(1).X, MyGeo(GNum).Faces(j).Vertex(1).Y)) Or LineInBox(l, VLine(MyGeo(GNum).Faces(j).Vertex(1).X, MyGeo(GNum).Faces(j).Vertex(1).Y, MyGeo(GNum).Faces(j).Vertex(2).X, MyGeo(GNum).Faces(j).Vertex(2).Y)) Or LineInBox(l, VLine(MyGeo(GNum).Faces(j).Vertex(2).X, MyGeo(GNum).Faces(j).Vertex(2).Y, MyGeo(GNum).Faces(j).Vertex(0).X, MyGeo(GNum).Faces(j).Vertex(0).Y)) Then
                MySel.Type = "Face"
                MySel.Index = j
                ActualPoint = MyGeo(GNum).Faces(j).Vertex(0)
                SelectFromPoint = True
                Exit Function
            End If
        Next
        'Test inserts
        tUB = UBound(MyGeo(GNum).Inserts)
        l.P1 = L1(0).P1
        l.P2 = L1(1).P2
        For j = 0 To tUB
            ' Each insert is expanded into a temporary geometry array and box-selected as index 0;
            ' ActualPoint is left unchanged for inserts.
            CreateInsertGeo(MyGeo, MyGeo(GNum).Inserts(j), tGeo)
            Call SelectFromBox(l, tGeo, 0, SL)
            If isSelected(SL) Then
                MySel.Type = "Insert"
                MySel.Index = j
                SelectFromPoint = True
                Exit Function
            End If
        Next j
        SelectFromPoint = False
        Exit Function
' Setting tUB to -1 covers UBound failing on an empty entity array: execution resumes at the
' following For, whose upper bound is then -1, so that kind is skipped.
err_sub:
        tUB = -1
        Resume Next
    End Function
    ''' <summary>
    ''' Makes a fillet of given radius for a selection of lines
    ''' </summary>
    ''' <param name="rad">radius</param>
    Private Sub RadiusGroup(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef rad As Single)

        On Error GoTo err_sub

        Dim j As Short
        Dim k As Short 'Tmp
        Dim m As Short 'Tmp
        Dim SelLines() As SelSet
        Dim tPoints() As CadPoint
        Dim tEndPoints(), tEndPoints1() As CadPoint
        Dim i As Short
        Dim ntmp As Short
        Dim UnSelPt1, UnSelPt2 As Short

        ' If MyGeo.Lines is empty, UBound raises, the handler sets ntmp to 0 and execution
        ' resumes, so exploded lines are collected from index 0.
        ntmp = UBound(MyGeo.Lines) + 1
        'Making sure only line or polylines are in the Group -> SelLines
        For i = 0 To UBound(MySel)
            If MySel(i).Type = "Line" Then
                ReDim Preserve SelLines(j)
                SelLines(j) = MySel(i)
                j += 1
            Else
                ExplodeSelection(MyGeo, MySel(i))
                For k = ntmp To UBound(MyGeo.Lines)
                    ReDim Preserve SelLines(j)
                    SelLines(j).Type = "Line"
                    SelLines(j).Index = k
                    j += 1
                Next k
                ntmp = UBound(MyGeo.Lines) + 1
            End If
        Next i

        'Test intersection between lines in the group
        For k = 0 To UBound(SelLines)
            For m = 0 To UBound(SelLines)
                If LineLineIntersect(MyGeo.Lines(SelLines(k).Index), MyGeo.Lines(SelLines(m).Index), tPoints) >= 0 Then
                    ' Only the first returned intersection point is examined, and it must be
                    ' Blue-tagged.
                    If tPoints(0).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        'Getting selected end points
                        Call GeoSelEndPoints(MyGeo, SelLines(k), tEndPoints)
                        Call GeoSelEndPoints(MyGeo, SelLines(m), tEndPoints1)
                        'Selecting unselected end points
                        UnSelPt1 = ClosestPoint(tPoints(0), tEndPoints)
                        UnSelPt2 = ClosestPoint(tPoints(0), tEndPoints1)
                        'Getting the radius
                        Call RadiusSelection(MyGeo, SelLines(k), UnSelPt1, SelLines(m), UnSelPt2, tPoints(0), rad)
                    End If
                End If
            Next m
        Next k
        Exit Sub
err_sub:
        ntmp = 0
        Resume Next

    End Sub
    ''' <summary>
    ''' Perform Relimit for a selection of curve against a geometry
    ''' </summary>
    Private Sub RelimitGroup(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef tSel As SelSet, ByRef MPt As CadPoint)

        On Error GoTo err_sub

        Dim k As Short
        Dim ntmp As Short
        Dim i, i1, i2 As Short
        Dim tPoints(), tEndPoints() As CadPoint
        Dim tSl As SelSet
        Dim tPtInd() As Short
        Dim tPtNum As Short
        Dim tEl As Short

        ' A temporary probe line is appended at index ntmp, starting at the pick point MPt; tSl
        ' addresses it so it can be intersected like any selection. If Lines is empty, the handler
        ' sets ntmp to 0.
        ntmp = UBound(MyGeo.Lines) + 1

        ReDim Preserve MyGeo.Lines(ntmp)
        MyGeo.Lines(ntmp).P1 = MPt
        tSl.Type = "Line"
        tSl.Index = ntmp

        For k = 0 To UBound(MySel)
            tPoints = Nothing
            ' Curves that do not meet the boundary tSel are left untouched.
            If GeoIntersect(MyGeo, MySel(k), tSel, tPoints) >= 0 Then
                tEndPoints = Nothing
                Call GeoSelEndPoints(MyGeo, MySel(k), tEndPoints)
                tPtNum = 0
                tPtInd = Nothing
                For i = 0 To UBound(tEndPoints)
                    ' The probe runs from MPt to end point i; a Blue-tagged crossing with tSel
                    ' records i in tPtInd, so tPtNum counts the ends that the boundary separates
                    ' from MPt.
                    MyGeo.Lines(ntmp).P2 = tEndPoints(i)
                    Dim tEnterPt() As CadPoint = Nothing
                    If GeoIntersect(MyGeo, tSl, tSel, tEnterPt) >= 0 Then
                        For i2 = 0 To UBound(tEnterPt)
                            If tEnterPt(i2).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                                ReDim Preserve tPtInd(tPtNum)
                                tPtInd(tPtNum) = i
                                tPtNum += 1
                                Exit For
                            End If
                        Next i2
                    End If
                Next
                tEl = 0
                ' One end across: the last Blue-tagged boundary crossing becomes the new end
                ' point, and that end's index is passed on.
                If tPtNum = 1 Then
                    For i1 = 0 To UBound(tPoints)
                        If tPoints(i1).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                            tEl = i1
                        End If
                    Next
                    ' Spline indices above this one, the boundary's included, are decremented so
                    ' they stay valid if this spline leaves the Splines array during the relimit.
                    If MySel(k).Type = "Spline" Then
                        'Fix spline selection
                        If tSel.Type = "Spline" And MySel(k).Index < tSel.Index Then
                            tSel.Index -= 1
                        End If
                        For i1 = k + 1 To UBound(MySel)
                            If MySel(i1).Type = "Spline" And MySel(k).Index < MySel(i1).Index Then
                                MySel(i1).Index -= 1
                            End If
                        Next i1
                    End If
                    ' The same shift is applied to PolyLine indices, but only when end 0 is the
                    ' one being relimited.
                    If tPtInd(0) = 0 And MySel(k).Type = "PolyLine" Then
                        'Fix PolyLine selection
                        If tSel.Type = "PolyLine" And MySel(k).Index < tSel.Index Then
                            tSel.Index -= 1
                        End If
                        For i1 = k + 1 To UBound(MySel)
                            If tPtInd(0) = 0 And MySel(i1).Type = "PolyLine" And MySel(k).Index < MySel(i1).Index Then
                                MySel(i1).Index -= 1
                            End If
                        Next i1
                    End If
                    Call RelimitSelection(MyGeo, MySel(k), tPtInd(0), tPoints(tEl))
                ElseIf tPtNum = 2 Then
                    'Which point
                    If PtLen(MPt, tEndPoints(tPtInd(0))) < PtLen(MPt, tEndPoints(tPtInd(1))) Then
                        i = tPtInd(0)
                    Else
                        i = tPtInd(1)
                    End If
                    ' The new end point is chosen by tag: Red for line, spline or polyline
                    ' boundaries, Yellow for arc or ellipse boundaries, and also Lime when the
                    ' curve itself is an arc or ellipse. The last match wins, and index 0 is the
                    ' fallback.
                    For i1 = 0 To UBound(tPoints)
                        Select Case tSel.Type
                            Case "Line", "Spline", "PolyLine"
                                If tPoints(i1).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Red) Then
                                    tEl = i1
                                End If
                            Case "Arc", "Ellipse"
                                If tPoints(i1).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Yellow) Then
                                    tEl = i1
                                End If
                                If (tPoints(i1).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Yellow) Or tPoints(i1).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Lime)) And (MySel(k).Type = "Arc" Or MySel(k).Type = "Ellipse") Then
                                    tEl = i1
                                End If
                        End Select
                    Next
                    Call RelimitSelection(MyGeo, MySel(k), i, tPoints(tEl))
                End If
            End If
        Next
        ' The probe line is removed once every curve has been processed, restoring the original
        ' Lines count.
        Call RemoveGeo(MyGeo, "Line", ntmp)

        'Fixupdate selection of polyline
        For k = 0 To UBound(MySel)
            If MySel(k).Type = "Spline" And MySel(k).Index <> tSel.Index Then
                MySel(k).Type = "PolyLine"
                MySel(k).Index = UBound(MyGeo.PolyLines)
            End If
        Next
        Exit Sub
err_sub:
        ntmp = 0
        Resume Next

    End Sub
    ''' <summary>
    ''' draw selection of a geometry as a layer of a canvas and manages points in selection...
    ''' </summary>
    Private Sub ShowSelection(ByRef Canvas As PictureBox, ByRef MyGeo() As Geometry, ByRef GNum As Short, ByRef MySel As SelSet, ByRef MyColor As Integer)
        On Error GoTo Err_Sub
        Dim i As Short
        Dim tPoints() As CadPoint

        'Show selection
        With MySel
            ' Every entity kind is drawn in mode 13 with MyColor, except inserts, which use vbPink
            ' and are drawn against the whole MyGeo array.
            Select Case .Type
                Case "Point"
                    Call DrawCadPoint(Canvas, MyGeo(GNum).Points(.Index), 13, MyColor, 0)
                Case "Line"
                    Call DrawCadLine(Canvas, MyGeo(GNum).Lines(.Index), 13, MyColor, 0)
                Case "Arc"
                    Call DrawCadArc(Canvas, MyGeo(GNum).Arcs(.Index), 13, MyColor, 0)
                Case "Ellipse"
                    Call DrawCadEllipse(Canvas, MyGeo(GNum).Ellipses(.Index), 13, MyColor, 0)
                Case "Spline"
                    Call DrawCadSpline(Canvas, MyGeo(GNum).Splines(.Index), 13, MyColor, 0)
                Case "PolyLine"
                    Call DrawCadPolyLine(Canvas, MyGeo(GNum).PolyLines(.Index), 13, MyColor, 0)
                Case "Text"
                    Call DrawCadText(Canvas, MyGeo(GNum).Text(.Index), 13, MyColor)
                Case "Face"
                    Call DrawCadFace(Canvas, MyGeo(GNum).Faces(.Index), 13, MyColor, 0)
                Case "Insert"
                    Call DrawCadInsert(Canvas, MyGeo(GNum).Inserts(.Index), MyGeo, 13, vbPink, 0)
            End Select

            'Identifies end points to be selected from an entity selection ...
            Call GeoSelEditPoints(MyGeo(GNum), MySel, tPoints)
            For i = 0 To UBound(tPoints)
                Call DrawCadPoint(Canvas, tPoints(i), 13, -1, 0)
            Next
        End With

        Exit Sub
' Drawing errors are skipped statement by statement rather than ending the redraw.
Err_Sub:
        Resume Next
    End Sub

    ''' <summary>
    ''' Intersect selection of a geometry
    ''' </summary>
    Private Sub SelectionIntersect(ByRef MyGeo As Geometry, ByRef MySel() As SelSet, ByRef tPoints() As CadPoint, Optional ByRef Real As Boolean = False)
        On Error GoTo Err_Sub
        Dim i, i1 As Short
        Dim ti As Short
        Dim n As Short
        Dim tP() As CadPoint

        ' Each unordered pair is intersected once; three selections give pairs 0-1, 0-2 and 1-2.
        For i = 0 To UBound(MySel)
            For i1 = i + 1 To UBound(MySel)
                Dim tmp As Short
                tmp = GeoIntersect(MyGeo, MySel(i), MySel(i1), tP)

                ' GeoIntersect returns the upper index of tP, so a negative result skips the pair.
                ' With Real set, only Blue-tagged points are kept.
                For ti = 0 To tmp
                    If Not Real OrElse tP(ti).Layer.Color = ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ' n starts at 0, so results overwrite tPoints from its first element; if
                        ' nothing is found, tPoints keeps whatever the caller passed in.
                        ReDim Preserve tPoints(n)
                        tPoints(n) = tP(ti)
                        n += 1
                    End If
                Next ti
            Next i1
        Next i

        Exit Sub
' An error leaves the sub at once, keeping the points gathered so far.
Err_Sub:
    End Sub
End Class

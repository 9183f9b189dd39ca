' Splines are flattened into a chain of short straight segments, and each segment is tested
' against another shape, so spline selection and intersection reduce to line tests. The line tests
' give their hits a marker in Layer.Color, and only some markers are kept. The current routines
' take the sample points from SplinePoints. The ZZ_OLD_ versions compute them inline by blending
' control vertices with sBlend every 0.025 of the parameter, then add a closing segment to the
' last vertex. Every intersection routine clears iPoints, appends hits with ReDim Preserve and
' returns the highest filled index, so -1 means no hit. The drawing routines negate Y and pass OLE
' colours, converted with FromOle, to PictureBox_DrawLine.
Partial Friend Class cGeometry


#Region "Selection and Intersection Routines"

    ''' <summary>
    ''' Hit-tests a click against the whole geometry by treating the click as a circle of radius
    ''' SelRad. Categories are checked in a fixed order: points, lines, arcs, ellipses, splines,
    ''' polylines, then text. The first hit wins, so a point lying on a line is always reported as
    ''' the point. On a hit it fills MySel.Type with a type name and MySel.Index with the array
    ''' index, sets ActualPoint and returns True.
    ''' </summary>
    Private Function ZZ_OLD_SelectFromPoint(ByRef SelRad As Single, ByRef MyGeo As Geometry, ByRef SelPoint As CadPoint, ByRef MySel As SelSet, ByRef ActualPoint As CadPoint) As Boolean
        Dim SelArc As CadArc
        Dim i As Short, J As Short, sTemp As Short
        Dim Intersections() As CadPoint
        Dim MyArrayLen As Short
        Dim mySelLine As CadLine

        ' Errors go to PROC_ERR, which resumes at the next statement, so a failing category does
        ' not stop the scan of the rest.
        On Error GoTo PROC_ERR

        ' A 0 to 360 degree arc makes a full circle, so the arc intersection routines can be
        ' reused as a pick circle around the click.
        SelArc.Angle1 = 0
        SelArc.Angle2 = 360
        SelArc.Center = SelPoint
        SelArc.Radius = SelRad

        'Check For Point Selection
        With MyGeo
            For i = 0 To UBound(.Points)
                ' A point counts as picked when it lies strictly inside the radius. ActualPoint
                ' becomes the click position, not the stored point.
                If PtLen(SelPoint, .Points(i)) < SelArc.Radius Then
                    ZZ_OLD_SelectFromPoint = True
                    MySel.Type = "Point"
                    MySel.Index = i
                    ActualPoint = SelPoint
                    Exit Function
                End If
            Next
            'Check For Line Selection
            For i = 0 To UBound(.Lines)
                ' The intersect routines return the last valid index. A return of -1 makes the
                ' inner loop run zero times.
                sTemp = LineArcIntersect(.Lines(i), SelArc, Intersections)
                For J = 0 To sTemp
                    ' Only intersections that the line routine marked with the Blue colour value
                    ' count as a pick; other markers are skipped.
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "Line"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
            'Check For arc Selection
            For i = 0 To UBound(.Arcs)
                sTemp = ArcArcIntersect(.Arcs(i), SelArc, Intersections)
                For J = 0 To sTemp
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "Arc"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
            'Check For Ellipses Selection
            For i = 0 To UBound(.Ellipses)
                sTemp = EllipseArcIntersect(.Ellipses(i), SelArc, Intersections)
                For J = 0 To sTemp
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "Ellipse"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
            'Check For splines Selection
            For i = 0 To UBound(.Splines)
                sTemp = SplineArcIntersect(.Splines(i), SelArc, Intersections)
                For J = 0 To sTemp
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "Spline"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
            'Check For Polylines Selection
            For i = 0 To UBound(.PolyLines)
                sTemp = PolyLineArcIntersect(.PolyLines(i), SelArc, Intersections)
                For J = 0 To sTemp
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "PolyLine"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
            'Check For Text Selection
            For i = 0 To UBound(.Text)
                ' Text replaces the pick radius with one taken from its size: size 10 gives (10 +
                ' 1) * 2 = 22. Text is scanned last, so the larger radius cannot affect the other
                ' categories.
                SelArc.Radius = (.Text(i).Size + 1) * 2
                ' The text is stood in for by a line along its angle, from its start point and of
                ' its length, and that line is tested against the pick circle.
                mySelLine = cAngLine(.Text(i).Angle, .Text(i).Start, .Text(i).Length, False)
                sTemp = LineArcIntersect(mySelLine, SelArc, Intersections)
                For J = 0 To sTemp
                    If Intersections(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ZZ_OLD_SelectFromPoint = True
                        MySel.Type = "Text"
                        MySel.Index = i
                        ActualPoint = Intersections(J)
                        Exit Function
                    End If
                Next
            Next
        End With
        ' Reached only when nothing was hit; the function then reports False.
        Intersections = Nothing
        ZZ_OLD_SelectFromPoint = False


PROC_EXIT:
        Exit Function

' Error 9 is the VB subscript-out-of-range error, which an empty geometry array can raise. It is
' passed over silently; any other error is shown in a message box before resuming.
PROC_ERR:
        MyArrayLen = -1
        If Err.Number <> 9 Then
            MsgBox(Err.Description)
            System.Windows.Forms.Application.DoEvents()
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Spline/line intersection that flattens the spline itself instead of calling SplinePoints. It
    ''' walks the parameter from 0 to 1 in steps of 0.025, giving up to 41 sample points. Each
    ''' sample is a chord end, and each chord is intersected with MyLine.
    ''' </summary>
    Private Function ZZ_OLD_SplineLineIntersect(ByRef MySPline As CadSpline, ByRef MyLine As CadLine, ByRef iPoints() As CadPoint) As Short
        Dim X As Single
        Dim Y As Single
        Dim i As Short, J As Short, K As Short
        Dim MyMax As Short
        Dim mySelLine As CadLine
        Dim MyIntersectionPoints() As CadPoint

        ' Clearing iPoints first lets a caller see an empty result, since the return is then J - 1
        ' = -1.
        iPoints = Nothing
        'flat the spline into a series of points
        mySelLine.P1 = MySPline.Vertex(0)
        MyMax = UBound(MySPline.Vertex)
        Dim Fact As Single
        Dim Yfact As Single
        Dim cStep As Single
        ' A step of 0.025 gives 40 intervals between parameter 0 and 1. A smaller step follows the
        ' curve more closely but multiplies the segment tests.
        cStep = 0.025
        'so here we generate the points
        For Fact = 0 To 1 Step cStep
            X = 0
            Y = 0
            ' Each sample point is the sum of all control vertices, each weighted by sBlend for
            ' that vertex index, the highest index and the current parameter.
            For Yfact = 0 To MyMax
                Dim Fact2 As Single
                Fact2 = sBlend(Yfact, MyMax, Fact)
                X = X + (MySPline.Vertex(Yfact).X * Fact2)
                Y = Y + (MySPline.Vertex(Yfact).Y * Fact2)
            Next Yfact
            mySelLine.P2.X = X
            mySelLine.P2.Y = Y
            ' A hit is used only when LineLineIntersect returns exactly 0, meaning a single
            ' intersection at index 0.
            If LineLineIntersect(MyLine, mySelLine, MyIntersectionPoints) = 0 Then
                ' The hit is kept when marked Lime or Blue. It is also kept unconditionally on the
                ' second pass (K = 1).
                If MyIntersectionPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime) Or MyIntersectionPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Or K = 1 Then
                    ReDim Preserve iPoints(J)
                    iPoints(J) = MyIntersectionPoints(0)
                    J = J + 1
                End If
            End If
            K = K + 1
            ' The chord end becomes the next chord start, so consecutive chords share endpoints
            ' and form a continuous chain.
            mySelLine.P1 = mySelLine.P2
        Next Fact

        'check last vertex of the spline if anyway
        mySelLine.P2 = MySPline.Vertex(MyMax)

        ' The parameter loop may stop short of 1 because of Single rounding, so a final chord to
        ' the last control vertex closes the curve. Any single hit on it is kept without the
        ' colour check.
        If LineLineIntersect(MyLine, mySelLine, MyIntersectionPoints) = 0 Then
            ReDim Preserve iPoints(J)
            iPoints(J) = MyIntersectionPoints(0)
            J = J + 1
        End If
        ' J counts the stored points, so the result is the last index, or -1 when none were found.
        ZZ_OLD_SplineLineIntersect = J - 1

    End Function

    ''' <summary>
    ''' Intersects a spline with a line by walking consecutive pairs of SplinePoints as chords and
    ''' keeping at most one hit per chord. With fewer than two spline points the loop never runs and
    ''' the result is -1.
    ''' </summary>
    Private Function SplineLineIntersect(ByRef MySPline As CadSpline, ByRef MyLine As CadLine, ByRef iPoints() As CadPoint) As Short

        'this is a test function
        Dim SPlinePoints() As CadPoint
        Dim MyIntersectionPoints() As CadPoint
        Dim Counter As Short
        Dim MyMax As Short
        Dim mySelLine As CadLine
        iPoints = Nothing
        Me.SplinePoints(MySPline, SPlinePoints)
        mySelLine.P1 = SPlinePoints(0)
        For MyMax = 1 To UBound(SPlinePoints)
            'contruct the tmp line from 2 sequenciales points
            mySelLine.P2 = SPlinePoints(MyMax)
            ' Any non-negative result means at least one intersection; only the first one, at
            ' index 0, is looked at.
            If LineLineIntersect(MyLine, mySelLine, MyIntersectionPoints) >= 0 Then
                'this is too pick the real intesercti, remember that every segment is
                'a "line" and may happens 4 intersects this is a real nasty highly probable situation
                If MyIntersectionPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime) Or MyIntersectionPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Or MyMax = 1 Or MyMax = UBound(SPlinePoints) Then
                    ReDim Preserve iPoints(Counter)
                    iPoints(Counter) = MyIntersectionPoints(0)
                    Counter = Counter + 1
                End If
            End If
            ' Moving P2 into P1 chains the chords; the next pass only needs to set the new P2.
            mySelLine.P1 = mySelLine.P2
        Next MyMax
        SplineLineIntersect = Counter - 1

    End Function

    ''' <summary>
    ''' Box-selection test: true as soon as either end vertex, or any sample from the inline blend,
    ''' falls inside the box described by SelLine. The end vertices are tested first because they
    ''' are the cheapest checks.
    ''' </summary>
    Private Function ZZ_OLD_SplineInBox(ByRef MySPline As CadSpline, ByRef SelLine As CadLine) As Boolean
        Dim MyEnd As Short
        Dim X As Single
        Dim Y As Single
        Dim i As Short
        Dim SelPoint As CadPoint
        Dim yfact As Single
        Dim cStep As Single


        'here it checks for the end, start and mid-points of the spline
        MyEnd = UBound(MySPline.Vertex)
        If PtInBox(SelLine, MySPline.Vertex(0)) Then
            ZZ_OLD_SplineInBox = True
            Exit Function
        End If
        If PtInBox(SelLine, MySPline.Vertex(MyEnd)) Then
            ZZ_OLD_SplineInBox = True
            Exit Function
        End If
        Dim Fact As Single, Fact2 As Single
        cStep = 0.025
        ' The same 0.025 parameter walk as the other ZZ_OLD_ routines, except that each sample is
        ' tested as a point instead of being joined into a chord.
        For Fact = 0 To 1 Step cStep
            X = 0
            Y = 0
            For yfact = 0 To MyEnd
                Fact2 = sBlend(yfact, MyEnd, Fact)
                X = X + (MySPline.Vertex(yfact).X * Fact2)
                Y = Y + (MySPline.Vertex(yfact).Y * Fact2)
            Next yfact
            SelPoint.X = X
            SelPoint.Y = Y
            If PtInBox(SelLine, SelPoint) Then
                ZZ_OLD_SplineInBox = True
                Exit Function
            End If
        Next Fact
        ZZ_OLD_SplineInBox = False
    End Function

    ''' <summary>
    ''' True when any flattened spline point lies in the box. Only the sample points are tested, so
    ''' a box that crosses a chord between two samples without containing either one gives False.
    ''' </summary>
    Private Function SplineInBox(ByRef MySPline As CadSpline, ByRef SelLine As CadLine) As Boolean

        'this is a test function
        Dim SPlinePoints() As CadPoint
        Dim Counter As Short
        Me.SplinePoints(MySPline, SPlinePoints)
        For Counter = 0 To UBound(SPlinePoints)
            If PtInBox(SelLine, SPlinePoints(Counter)) Then
                SplineInBox = True
                Exit Function
            End If
        Next
        SplineInBox = False
    End Function

    ''' <summary>
    ''' Spline/spline intersection by brute force over inline-flattened chords of both splines. For
    ''' every chord of SplineA, SplineB is blended again from scratch, so about 41 x 41 chord pairs
    ''' are tested, each needing a full sBlend sum.
    ''' </summary>
    Private Function ZZ_OLD_SplineSplineIntersect(ByRef SplineA As CadSpline, ByRef SplineB As CadSpline, ByRef iPoints() As CadPoint) As Short
        Dim C As Short
        Dim X As Single
        Dim Y As Single
        Dim i As Short, J As Short, K As Short, A As Short, B As Single
        Dim yfact As Single
        Dim Fact As Single
        Dim Fact2 As Single
        Dim cStep As Single
        Dim MyMax As Short
        Dim SelPoint As CadPoint
        Dim InterPoints() As CadPoint
        Dim SELLINE As CadLine

        iPoints = Nothing
        SELLINE.P1 = SplineA.Vertex(0)
        MyMax = UBound(SplineA.Vertex)
        cStep = 0.025
        ' Fact2 is reused below as the loop variable for SplineB. This is harmless because the
        ' blend weight for SplineA is recomputed inside the vertex loop before every use.
        For Fact = 0 To 1 Step cStep

            X = 0
            Y = 0
            For yfact = 0 To MyMax
                Fact2 = sBlend(yfact, MyMax, Fact)
                X = X + (SplineA.Vertex(yfact).X * Fact2)
                Y = Y + (SplineA.Vertex(yfact).Y * Fact2)
            Next yfact
            SELLINE.P2.X = X
            SELLINE.P2.Y = Y

            Dim SELLINE2 As CadLine
            SELLINE2.P1 = SplineB.Vertex(0)
            K = UBound(SplineB.Vertex)
            For Fact2 = 0 To 1 Step cStep
                X = 0
                Y = 0
                ' B is declared Single but serves here as a vertex index for SplineB.
                For B = 0 To K
                    Dim Fact21 As Single
                    Fact21 = sBlend(B, K, Fact2)
                    X = X + (SplineB.Vertex(B).X * Fact21)
                    Y = Y + (SplineB.Vertex(B).Y * Fact21)
                Next B
                SELLINE2.P2.X = X
                SELLINE2.P2.Y = Y

                ' Only a single intersection marked Blue is kept; unlike the line and arc
                ' routines, there is no exception for the end chords.
                If LineLineIntersect(SELLINE, SELLINE2, InterPoints) = 0 Then
                    If InterPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ReDim Preserve iPoints(C)
                        iPoints(C) = InterPoints(0)
                        C = C + 1
                    End If
                End If
                SELLINE2.P1 = SELLINE2.P2
            Next Fact2

            'this is a soleution for the last vertex of the rays!!
            SELLINE2.P2 = SplineB.Vertex(K)
            If LineLineIntersect(SELLINE, SELLINE2, InterPoints) = 0 Then
                If InterPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                    ReDim Preserve iPoints(C)
                    iPoints(C) = InterPoints(0)
                    C = C + 1
                End If
            End If

            SELLINE.P1 = SELLINE.P2

        Next Fact

        'this is a soleution for the last vertex of the rays!!
        SELLINE.P2 = SplineA.Vertex(MyMax)
        Dim SELLINE3 As CadLine
        SELLINE3.P1 = SplineB.Vertex(0)
        K = UBound(SplineB.Vertex)
        For Fact2 = 0 To 1 Step cStep
            X = 0
            Y = 0
            For B = 0 To K
                Dim Fact21 As Single
                Fact21 = sBlend(B, K, Fact2)
                X = X + (SplineB.Vertex(B).X * Fact21)
                Y = Y + (SplineB.Vertex(B).Y * Fact21)
            Next B
            SELLINE3.P2.X = X
            SELLINE3.P2.Y = Y

            If LineLineIntersect(SELLINE, SELLINE3, InterPoints) = 0 Then
                If InterPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                    ReDim Preserve iPoints(C)
                    iPoints(C) = InterPoints(0)
                    C = C + 1
                End If
            End If

            SELLINE3.P1 = SELLINE3.P2

        Next Fact2

        'this is a soleution for the last vertex of the rays!!
        SELLINE3.P2 = SplineB.Vertex(K)
        ' The pair formed by both closing chords is the last one tested.
        If LineLineIntersect(SELLINE, SELLINE3, InterPoints) = 0 Then
            If InterPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                ReDim Preserve iPoints(C)
                iPoints(C) = InterPoints(0)
                C = C + 1
            End If
        End If

        ZZ_OLD_SplineSplineIntersect = C - 1

    End Function

    ''' <summary>
    ''' Compact spline/spline intersection. Both splines are flattened once with SplinePoints, and
    ''' each chord of A is tested against each chord of B. With n and m points that makes (n - 1) *
    ''' (m - 1) tests, and only Blue-marked hits are kept.
    ''' </summary>
    Private Function SplineSplineIntersect(ByRef SplineA As CadSpline, ByRef SplineB As CadSpline, ByRef iPoints() As CadPoint) As Short

        'this is a much more compact routine to do the same job.
        Dim Counter As Short
        Dim i As Short
        Dim a As Short
        Dim IntPoints() As CadPoint
        Dim SELLINE, selLine2 As CadLine
        Dim SPlinePointsA() As CadPoint
        Dim SPlinePointsB() As CadPoint
        iPoints = Nothing
        SplinePoints(SplineA, SPlinePointsA)
        SplinePoints(SplineB, SPlinePointsB)
        SELLINE.P1 = SPlinePointsA(0)
        For i = 1 To UBound(SPlinePointsA)
            SELLINE.P2 = SPlinePointsA(i)
            ' SplineB's chain restarts at its first point for every chord of A.
            selLine2.P1 = SPlinePointsB(0)
            For a = 1 To UBound(SPlinePointsB)
                selLine2.P2 = SPlinePointsB(a)
                If LineLineIntersect(SELLINE, selLine2, IntPoints) >= 0 Then
                    If IntPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                        ReDim Preserve iPoints(Counter)
                        iPoints(Counter) = IntPoints(0)
                        Counter = Counter + 1
                    End If
                End If
                selLine2.P1 = selLine2.P2
            Next a
            SELLINE.P1 = SELLINE.P2
        Next i
        SplineSplineIntersect = Counter - 1

    End Function

    ''' <summary>
    ''' Spline/arc intersection over inline-flattened chords. A chord can cut the arc in more than
    ''' one place, so every returned hit is scanned, not only the first.
    ''' </summary>
    Private Function ZZ_OLD_SplineArcIntersect(ByRef MySPline As CadSpline, ByRef MyArc As CadArc, ByRef iPoints() As CadPoint) As Short
        Dim X As Single
        Dim Y As Single
        Dim i As Short, J As Short, K As Short
        Dim MyMax As Short
        Dim mySelLine As CadLine
        Dim InterPoints() As CadPoint

        iPoints = Nothing
        'flat the spline into a series of points
        mySelLine.P1 = MySPline.Vertex(0)
        MyMax = UBound(MySPline.Vertex)
        Dim Fact As Single
        Dim Yfact As Single
        Dim cStep As Single
        cStep = 0.025
        'so here we generate the points
        For Fact = 0 To 1 Step cStep
            X = 0
            Y = 0
            For Yfact = 0 To MyMax
                Dim Fact2 As Single
                Fact2 = sBlend(Yfact, MyMax, Fact)
                X = X + (MySPline.Vertex(Yfact).X * Fact2)
                Y = Y + (MySPline.Vertex(Yfact).Y * Fact2)
            Next Yfact
            mySelLine.P2.X = X
            mySelLine.P2.Y = Y
            Dim sTemp As Short = LineArcIntersect(mySelLine, MyArc, InterPoints)
            For J = 0 To sTemp
                ' A hit is kept when marked Blue or Red, or always on the second pass (K = 1).
                If InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) _
                   Or InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red) _
                   Or K = 1 Then
                    ReDim Preserve iPoints(i)
                    iPoints(i) = InterPoints(J)
                    i = i + 1
                End If
            Next J
            K = K + 1
            mySelLine.P1 = mySelLine.P2
        Next Fact

        'check last vertex of the spline if anyway
        mySelLine.P2 = MySPline.Vertex(MyMax)

        ' Every hit on the closing chord to the last control vertex is appended, with no colour
        ' check.
        Dim sTemp2 As Short = LineArcIntersect(mySelLine, MyArc, InterPoints)
        For J = 0 To sTemp2
            ReDim Preserve iPoints(i)
            iPoints(i) = InterPoints(J)
            i = i + 1
        Next J
        ZZ_OLD_SplineArcIntersect = i - 1

    End Function

    ''' <summary>
    ''' Spline/arc intersection over the chords from SplinePoints. Every hit a chord returns is
    ''' considered, and the result is the last filled index of iPoints.
    ''' </summary>
    Private Function SplineArcIntersect(ByRef MySPline As CadSpline, ByRef MyArc As CadArc, ByRef iPoints() As CadPoint) As Short
        Dim i As Short, J As Short
        Dim Counter As Short
        Dim SelLine As CadLine
        Dim InterPoints() As CadPoint

        iPoints = Nothing
        Dim SPlinePoints() As CadPoint
        Me.SplinePoints(MySPline, SPlinePoints)
        SelLine.P1 = SPlinePoints(0)
        'once we have the spline in a series of points we do the intersections
        'squencially
        'extract the 2 points to create the temporary gaugering line
        ' and check if there is an interserction
        For i = 1 To UBound(SPlinePoints)
            SelLine.P2 = SPlinePoints(i)
            'contruct the tmp line from 2 sequenciales points
            For J = 0 To LineArcIntersect(SelLine, MyArc, InterPoints)
                ' Hits on the first and last chords are kept whatever their marker; inner chords
                ' need Blue or Red.
                If InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) _
                   Or InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red) _
                   Or i = 1 Or i = UBound(SPlinePoints) Then
                    ReDim Preserve iPoints(Counter)
                    iPoints(Counter) = InterPoints(J)
                    Counter = Counter + 1
                End If
            Next J
            SelLine.P1 = SelLine.P2
        Next i
        SplineArcIntersect = Counter - 1

    End Function

    ''' <summary>
    ''' Spline/ellipse counterpart of ZZ_OLD_SplineArcIntersect, with the same sampling, the same K
    ''' = 1 exception and the same unfiltered closing chord.
    ''' </summary>
    Private Function ZZ_OLD_SplineEllipseIntersect(ByRef MySPline As CadSpline, ByRef MyEllipse As CadEllipse, ByRef iPoints() As CadPoint) As Short
        Dim X As Single
        Dim Y As Single
        Dim i As Short, J As Short, K As Short
        Dim MyMax As Short
        Dim mySelLine As CadLine
        Dim InterPoints() As CadPoint

        iPoints = Nothing
        'flat the spline into a series of points
        mySelLine.P1 = MySPline.Vertex(0)
        MyMax = UBound(MySPline.Vertex)
        Dim Fact As Single
        Dim Yfact As Single
        Dim cStep As Single
        cStep = 0.025
        'so here we generate the points
        For Fact = 0 To 1 Step cStep
            X = 0
            Y = 0
            For Yfact = 0 To MyMax
                Dim Fact2 As Single
                Fact2 = sBlend(Yfact, MyMax, Fact)
                X = X + (MySPline.Vertex(Yfact).X * Fact2)
                Y = Y + (MySPline.Vertex(Yfact).Y * Fact2)
            Next Yfact
            mySelLine.P2.X = X
            mySelLine.P2.Y = Y
            ' sTemp is the last index LineEllipseIntersect filled, so the loop covers all of its
            ' hits for this chord.
            Dim sTemp As Short = LineEllipseIntersect(mySelLine, MyEllipse, InterPoints)
            For J = 0 To sTemp
                If InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Or InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red) Or K = 1 Then
                    ReDim Preserve iPoints(i)
                    iPoints(i) = InterPoints(J)
                    i = i + 1
                End If
            Next J
            K = K + 1
            mySelLine.P1 = mySelLine.P2
        Next Fact

        'check last vertex of the spline if anyway
        mySelLine.P2 = MySPline.Vertex(MyMax)
        Dim sTemp2 As Short = LineEllipseIntersect(mySelLine, MyEllipse, InterPoints)
        For J = 0 To sTemp2
            ReDim Preserve iPoints(i)
            iPoints(i) = InterPoints(J)
            i = i + 1
        Next J
        ZZ_OLD_SplineEllipseIntersect = i - 1

    End Function

    ''' <summary>
    ''' Spline/ellipse intersection over the SplinePoints chords. It mirrors SplineArcIntersect,
    ''' with LineEllipseIntersect doing the per-chord test.
    ''' </summary>
    Private Function SplineEllipseIntersect(ByRef MySPline As CadSpline, ByRef MyEllipse As CadEllipse, ByRef iPoints() As CadPoint) As Short
        Dim i As Short, J As Short
        Dim Counter As Short
        Dim SelLine As CadLine
        Dim InterPoints() As CadPoint

        iPoints = Nothing
        Dim SPlinePoints() As CadPoint
        Me.SplinePoints(MySPline, SPlinePoints)
        SelLine.P1 = SPlinePoints(0)
        'once we have the spline in a series of points we do the intersections
        'squencially
        'extract the 2 points to create the temporary gaugering line
        ' and check if there is an interserction
        For i = 1 To UBound(SPlinePoints)
            SelLine.P2 = SPlinePoints(i)
            'contruct the tmp line from 2 sequenciales points
            For J = 0 To LineEllipseIntersect(SelLine, MyEllipse, InterPoints)

                If InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) _
                   Or InterPoints(J).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red) _
                   Or i = 1 Or i = UBound(SPlinePoints) Then
                    ReDim Preserve iPoints(Counter)
                    iPoints(Counter) = InterPoints(J)
                    Counter = Counter + 1
                End If

            Next J
            SelLine.P1 = SelLine.P2
        Next i
        SplineEllipseIntersect = Counter - 1

    End Function

    ''' <summary>
    ''' Exchanges two values through a temporary. Because the parameters are ByRef Object, callers'
    ''' variables are written back through Object.
    ''' </summary>
    Private Sub Swap(ByRef a As Object, ByRef B As Object)
        Dim Tmp As Object
        Tmp = a
        a = B
        B = Tmp
    End Sub

#End Region

#Region "Drawing Routines"

    ''' <summary>
    ''' Width 0 and Color -1 mean "use the layer value".
    ''' </summary>
    Private Sub DrawCadLine(ByRef Canvas As System.Windows.Forms.PictureBox, ByRef MyLine As CadLine, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        If Width = 0 Then
            Width = MyLine.Layer.Width
        End If
        If Color = -1 Then
            Color = MyLine.Layer.Color
        End If
        PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyLine.Layer.style, Width, MyLine.P1.X, -MyLine.P1.Y, MyLine.P2.X, -MyLine.P2.Y)
    End Sub

    ''' <summary>
    ''' Draws a face as a closed triangle outline through vertices 0, 1 and 2, so Vertex must have
    ''' at least three entries. Colour and width default from the layer as in DrawCadLine.
    ''' </summary>
    Private Sub DrawCadFace(ByRef Canvas As System.Windows.Forms.PictureBox, ByRef MyFace As CadFace, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        If Width = 0 Then
            Width = MyFace.Layer.Width
        End If
        If Color = -1 Then
            Color = MyFace.Layer.Color
        End If
        ' As in the other drawing routines, every Y is negated before drawing, which turns the
        ' geometry's upward Y axis into the canvas's downward pixel Y.
        PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyFace.Layer.style, Width, MyFace.Vertex(0).X, -MyFace.Vertex(0).Y, MyFace.Vertex(1).X, -MyFace.Vertex(1).Y)
        PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyFace.Layer.style, Width, MyFace.Vertex(1).X, -MyFace.Vertex(1).Y, MyFace.Vertex(2).X, -MyFace.Vertex(2).Y)
        ' The third edge returns to vertex 0, which closes the outline.
        PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyFace.Layer.style, Width, MyFace.Vertex(2).X, -MyFace.Vertex(2).Y, MyFace.Vertex(0).X, -MyFace.Vertex(0).Y)
    End Sub

    ''' <summary>
    ''' Draws an open polyline: a dot at the first vertex, then one segment between each pair of
    ''' neighbouring vertices. There is no segment from the last vertex back to the first.
    ''' </summary>
    Private Sub DrawCadPolyLine(ByRef Canvas As System.Windows.Forms.PictureBox, ByRef MyPolyLine As CadPolyLine, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = 0)
        Dim i As Short

        If Width = 0 Then
            Width = MyPolyLine.Layer.Width
        End If
        If Color = -1 Then
            Color = MyPolyLine.Layer.Color
        End If
        ' The initial dot makes a polyline with a single vertex visible, since the segment loop
        ' then never runs. CInt rounds the coordinates to whole pixels.
        PictureBox_PSet(Canvas, System.Drawing.ColorTranslator.FromOle(Color), CInt(MyPolyLine.Vertex(0).X), CInt(-MyPolyLine.Vertex(0).Y))
        ' Each segment runs from vertex i - 1 to vertex i: four vertices give three segments.
        For i = 1 To UBound(MyPolyLine.Vertex)
            PictureBox_DrawLine(Canvas, System.Drawing.ColorTranslator.FromOle(Color), MyPolyLine.Layer.style, Width, MyPolyLine.Vertex(i - 1).X, -MyPolyLine.Vertex(i - 1).Y, MyPolyLine.Vertex(i).X, -MyPolyLine.Vertex(i).Y)
        Next
    End Sub

#End Region

End Class

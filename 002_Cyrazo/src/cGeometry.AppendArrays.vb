' Helper routines for the geometry class: key lookups, line-by-line DXF reading, appending one
' entity array onto another, and arc and insert math. The Add* routines and SelectAllGeo share one
' pattern: UBound on an unallocated array raises an error, the handler sets a counter to -1, and
' Resume Next continues so that the category is skipped or the copy starts at index 0. GetSection
' and FindCommand read from a file number the caller has already opened, and each call moves that
' file's read position forward. ArcArcIntersect marks its results by layer color (blue for a point
' on both arcs, lime for a point outside one arc, red for a point outside both), and
' BoxLineIntersect counts only a blue first point from LineLineIntersect as a hit.
Partial Friend Class cGeometry
#Region "Calculations - Points, Lines, Arcs, Circles, Ellipses, Inserts"
    ''' <summary>
    ''' Does a linear search for the first entry whose Key matches exactly and returns its Value, or
    ''' 0 when no key matches; the index is a Short, so arrays past 32767 entries overflow it.
    ''' </summary>
    Private Function kVal(ByRef Data() As KeySet, ByRef Key As String)
        Dim x As Short
        For x = 0 To UBound(Data)
            If Data(x).Key = Key Then
                kVal = Data(x).Value
                Exit Function
            End If
        Next x
        kVal = 0
    End Function
    Private Function PtLine(ByRef PtA As CadPoint, ByRef PtB As CadPoint) As CadLine
        PtLine.P1 = PtA
        PtLine.P2 = PtB
    End Function
    ''' <summary>
    ''' Gives back MyInsert with Angle increased by the given angle and Base rotated about Pivot by
    ''' RotatePoint; every other field keeps MyInsert's value.
    ''' </summary>
    Private Function RotateInsert(ByRef MyInsert As CadInsert, ByRef Pivot As CadPoint, ByRef Angle As Single) As CadInsert
        RotateInsert = MyInsert
        RotateInsert.Angle = MyInsert.Angle + Angle
        RotateInsert.Base = RotatePoint(MyInsert.Base, Pivot, Angle)
    End Function
    ''' <summary>
    ''' Scales multiply rather than replace, so an insert at ScaleX 2 scaled by 1.5 ends at 3; the
    ''' base point is moved by ScalePoint with the same factors.
    ''' </summary>
    Private Function ScaleInsert(ByRef MyInsert As CadInsert, ByRef ScaleX As Single, ByRef ScaleY As Single) As CadInsert
        ScaleInsert = MyInsert
        ScaleInsert.ScaleX = MyInsert.ScaleX * ScaleX
        ScaleInsert.ScaleY = MyInsert.ScaleY * ScaleY
        ScaleInsert.Base = ScalePoint(MyInsert.Base, ScaleX, ScaleY)
    End Function
    ''' <summary>
    ''' Returns the index of the first exact match at or after Start, or -1; a Start past UBound
    ''' skips the loop and gives -1.
    ''' </summary>
    Private Function SearchSection(ByRef sArray() As String, ByRef Start As Integer, ByRef Value As String) As Integer
        Dim n As Integer
        For n = Start To UBound(sArray)
            If sArray(n) = Value Then
                SearchSection = n
                Exit Function
            End If
        Next n
        SearchSection = -1
    End Function
    ''' <summary>
    ''' For AC1012–AC1014, skips past two "100" entries and returns the index two after the second
    ''' one; for example, "100" at 3 and 7 with Start 0 gives n = 4, then 9. Any other version
    ''' returns the first "10" at or after Start, or -1.
    ''' </summary>
    Private Function FindStart(ByRef sArray() As String, ByRef Start As Integer, ByRef Version As String)
        Dim n As Integer
        Select Case Version
            Case "AC1012", "AC1013", "AC1014"
                ' A missing "100" makes SearchSection return -1, so this branch yields 0 or 1
                ' rather than -1.
                n = SearchSection(sArray, Start, "100") + 1
                n = SearchSection(sArray, n, "100") + 2
                FindStart = n
            Case Else
                For n = Start To UBound(sArray)
                    If sArray(n) = "10" Then
                        FindStart = n
                        Exit Function
                    End If
                Next n
                FindStart = -1
        End Select
    End Function
    ''' <summary>
    ''' Matching is case-insensitive against a fixed list of entity names; any other text returns
    ''' False.
    ''' </summary>
    Private Function IsDXFCommand(ByRef InText As String)
        Select Case UCase(InText)
            Case "POINT", "LINE", "VERTEX", "POLYLINE", "CIRCLE", "ARC", "ELLIPSE", "TEXT", "INSERT", "DIMENSION", "SPLINE", "MTEXT"
                IsDXFCommand = True
            Case Else
                IsDXFCommand = False
        End Select
    End Function
    ''' <summary>
    ''' First skips lines until one equals Start, giving False if EndString comes first; it then
    ''' stores every line up to, but not including, Finish. All lines are compared after trimming
    ''' and upper-casing, so Start, Finish and EndString must be given in upper case.
    ''' </summary>
    Private Function GetSection(ByRef FileNum As Short, ByRef Start As String, ByRef Finish As String, ByRef EndString As String, ByRef sArray() As String) As Boolean
        Dim sLine As String
        Dim n As Integer
        ' Leaves sArray with one element even when the section is missing or empty.
        ReDim sArray(0)
        Do Until sLine = Start
            sLine = LineInput(FileNum)
            sLine = UCase(Trim(sLine))
            If sLine = EndString Then
                GetSection = False
                Exit Function
            End If
        Loop
        Do Until sLine = Finish
            sLine = LineInput(FileNum)
            sLine = UCase(Trim(sLine))
            ' The Finish line itself is not stored; n counts stored lines, so the first one
            ' overwrites slot 0.
            If sLine <> Finish Then
                ReDim Preserve sArray(n)
                sArray(n) = sLine
                n += 1
            End If
        Loop
        GetSection = True
    End Function
    ''' <summary>
    ''' The matching line is consumed, so the next LineInput returns the line after the command; the
    ''' comparison ignores case and surrounding spaces.
    ''' </summary>
    Private Sub FindCommand(ByRef FileNum As Short, ByRef Command As String)
        Dim sLine As String
        Do Until UCase(Trim(sLine)) = UCase(Command)
            sLine = LineInput(FileNum)
        Loop
    End Sub
    ''' <summary>
    ''' Builds a selection with one entry per element of each listed geometry array, in the fixed
    ''' order points, lines, arcs, ellipses, splines, polylines, text and inserts; Index is the
    ''' element's position within its own array.
    ''' </summary>
    Private Sub SelectAllGeo(ByRef MySel() As SelSet, ByRef MyGeo As Geometry)
        Dim n As Short
        Dim i As Short
        Dim Upper As Short
        On Error GoTo err_Renamed
        ' Clears the old selection, so MySel stays Nothing when every array is unallocated.
        MySel = Nothing
        Upper = UBound(MyGeo.Points)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Point"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Lines)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Line"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Arcs)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Arc"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Ellipses)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Ellipse"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Splines)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Spline"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.PolyLines)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "PolyLine"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Text)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Text"
            MySel(i).Index = n
            i += 1
        Next n
        Upper = UBound(MyGeo.Inserts)
        For n = 0 To Upper
            ReDim Preserve MySel(i)
            MySel(i).Type = "Insert"
            MySel(i).Index = n
            i += 1
        Next n
        Exit Sub
err_Renamed:
        ' The failing statement is an Upper = UBound line, so Resume Next lands on its For with
        ' Upper = -1, and that category adds nothing.
        Upper = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Appends Source after Dest's last element; for example, Source UBound 2 and Dest UBound 4
    ''' write to indexes 5, 6 and 7. An unallocated Source sets SrcMax to -1 so nothing is copied,
    ''' and an unallocated Dest resumes at Old += 1, so copying starts at 0.
    ''' </summary>
    Private Sub AddPoints(ByRef Source() As CadPoint, ByRef Dest() As CadPoint)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern and error handling as AddPoints, for inserts.
    ''' </summary>
    Private Sub AddInserts(ByRef Source() As CadInsert, ByRef Dest() As CadInsert)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for faces.
    ''' </summary>
    Private Sub AddFaces(ByRef Source() As CadFace, ByRef Dest() As CadFace)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for arcs.
    ''' </summary>
    Private Sub AddArcs(ByRef Source() As CadArc, ByRef Dest() As CadArc)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    Private Sub AddSelection(ByRef Source() As SelSet, ByRef Dest() As SelSet)
        Dim n As Short
        Dim i As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        ' Old is reused as the merged upper bound; if Dest is still unallocated, the handler sets
        ' -1 and the pair loop runs zero times.
        Old = UBound(Dest)
        For n = 0 To Old - 1
            For i = n + 1 To Old
                If Dest(n).Type = Dest(i).Type And Dest(n).Index = Dest(i).Index Then Dest(i).Type = "BLANK"
            Next i
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for lines.
    ''' </summary>
    Private Sub AddLines(ByRef Source() As CadLine, ByRef Dest() As CadLine)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for ellipses.
    ''' </summary>
    Private Sub AddEllipses(ByRef Source() As CadEllipse, ByRef Dest() As CadEllipse)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for splines.
    ''' </summary>
    Private Sub AddSplines(ByRef Source() As CadSpline, ByRef Dest() As CadSpline)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for polylines.
    ''' </summary>
    Private Sub AddPolyLines(ByRef Source() As CadPolyLine, ByRef Dest() As CadPolyLine)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Same append pattern as AddPoints, for text.
    ''' </summary>
    Private Sub AddText(ByRef Source() As CadText, ByRef Dest() As CadText)
        Dim n As Short
        Dim Old As Short
        Dim SrcMax As Short
        On Error GoTo err_Renamed
        Old = UBound(Source)
        SrcMax = Old
        Old = UBound(Dest)
        Old += 1
        For n = 0 To SrcMax
            ReDim Preserve Dest(Old)
            Dest(Old) = Source(n)
            Old += 1
        Next n
        Exit Sub
err_Renamed:
        Old = -1
        Resume Next
    End Sub
    ''' <summary>
    ''' Intersects the two full circles and returns -1 when they don't meet, or UBound of iPoints: 0
    ''' for one tangent point, 1 for two points. Each point is then colored by whether it lies
    ''' inside each arc's angle range.
    ''' </summary>
    Private Function ArcArcIntersect(ByRef ArcA As CadArc, ByRef ArcB As CadArc, ByRef iPoints() As CadPoint) As Short
        iPoints = Nothing
        Dim md As Single 'the radial distance between the centers of the circles
        md = Math.Sqrt((ArcB.Center.Y - ArcA.Center.Y) ^ 2 + (ArcB.Center.X - ArcA.Center.X) ^ 2)
        If md = 0 Then ArcArcIntersect = -1 : Exit Function 'same circle - infinite number of solutions unless identical arcs
        If ArcA.Radius + ArcB.Radius < md Then ArcArcIntersect = -1 : Exit Function ' distance between circles is too large, no solutions
        If md + ArcB.Radius < ArcA.Radius Then ArcArcIntersect = -1 : Exit Function ' arcA is inside arcB with no intersections
        If md + ArcA.Radius < ArcB.Radius Then ArcArcIntersect = -1 : Exit Function ' arcB is inside arcA with no intersections
        Dim e As Single 'the radial distance from the center of arcA to the center of the cirlce between the points of intersection (line between the points of intersection passes through this center so at a right angle to center to center line)
        Dim d As Single 'the distance from the center to center line to each point of intersection
        ' For centers (0,0) and (8,0) with both radii 5: md = 8, e = (25 - 25 + 64) / 16 = 4, d =
        ' 3, giving the points (4,-3) and (4,3).
        e = (ArcA.Radius ^ 2 - ArcB.Radius ^ 2 + md ^ 2) / (2 * md)
        ' Abs keeps small negative rounding results near tangency from reaching Sqrt.
        d = Math.Sqrt(System.Math.Abs(ArcA.Radius ^ 2 - e ^ 2))
        Dim xo, yo As Single 'the point on the center to center line between the points of intersection
        xo = ArcA.Center.X + e * ((ArcB.Center.X - ArcA.Center.X) / md)
        yo = ArcA.Center.Y + e * ((ArcB.Center.Y - ArcA.Center.Y) / md)
        ' Tangency is found by exact Single equality, so a nearly tangent pair takes the two-point
        ' branch with d close to 0.
        If ArcA.Radius = e Then
            'ArcB is intersected tangentially ,returns one point
            ReDim iPoints(0)
            ' The offset runs along the perpendicular (dy, -dx)/md of the center line, scaled by
            ' d.
            iPoints(0).X = xo + d * (ArcB.Center.Y - ArcA.Center.Y) / md
            iPoints(0).Y = yo - d * (ArcB.Center.X - ArcA.Center.X) / md
            iPoints(0).Layer.Width = 3
            iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
        Else
            ReDim iPoints(1)
            iPoints(0).X = xo + d * (ArcB.Center.Y - ArcA.Center.Y) / md
            iPoints(0).Y = yo - d * (ArcB.Center.X - ArcA.Center.X) / md
            iPoints(1).X = xo - d * (ArcB.Center.Y - ArcA.Center.Y) / md
            iPoints(1).Y = yo + d * (ArcB.Center.X - ArcA.Center.X) / md
            iPoints(0).Layer.Width = 3
            iPoints(1).Layer.Width = 3
            iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
            iPoints(1).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
        End If
        ' The count is set before coloring; the color checks below don't change it.
        ArcArcIntersect = UBound(iPoints)
        Dim n As Short
        Dim Ang As Single
        For n = 0 To UBound(iPoints)
            Ang = ArcPtAngle(ArcA, iPoints(n))
            If Not InsideAngles(Ang, ArcA.Angle1, ArcA.Angle2) Then iPoints(n).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime) 'show only points which are within the arc's start & end angles
        Next n
        ' A point already lime (outside ArcA) turns red here, so red means outside both arcs and
        ' lime means outside exactly one.
        For n = 0 To UBound(iPoints)
            Ang = ArcPtAngle(ArcB, iPoints(n))
            If Not InsideAngles(Ang, ArcB.Angle1, ArcB.Angle2) Then 'show only points which are within the arc's start & end angles
                If iPoints(n).Layer.Color <> System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                    iPoints(n).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                Else
                    iPoints(n).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime)
                End If
            End If
        Next n
    End Function
    ''' <summary>
    ''' The sweep runs from Angle1 to Angle2 in degrees, wrapping past 360 when Angle1 &gt; Angle2;
    ''' for example, 350 to 10 is 20°, and with radius 9 that gives π ≈ 3.14. Equal angles give 0.
    ''' </summary>
    Private Function ArcLen(ByRef MyArc As CadArc) As Single
        If MyArc.Angle1 > MyArc.Angle2 Then
            ArcLen = ((MyArc.Angle2 + 360 - MyArc.Angle1) / 360) * 2 * Pi * MyArc.Radius
        Else
            ArcLen = ((MyArc.Angle2 - MyArc.Angle1) / 360) * 2 * Pi * MyArc.Radius
        End If
    End Function
    ''' <summary>
    ''' Places the point at MyAngle degrees on the arc's circle, blue when inside the sweep and red
    ''' when outside. AngB is unwrapped by adding 360, so for an arc from 350 to 10, an angle of 5
    ''' stays blue (365 &lt; 370) and 20 turns red (380 &gt; 370).
    ''' </summary>
    Private Function ArcPt(ByRef MyArc As CadArc, ByRef MyAngle As Single) As CadPoint
        ArcPt.X = MyArc.Center.X + MyArc.Radius * Math.Cos(MyAngle * Pi / 180)
        ArcPt.Y = MyArc.Center.Y + MyArc.Radius * Math.Sin(MyAngle * Pi / 180)
        ArcPt.Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
        ArcPt.Layer.Width = 3
        Dim AngA As Single 'start angle for arc
        Dim AngB As Single 'end angle for arc
        AngA = MyArc.Angle1
        AngB = MyArc.Angle2
        If AngB < AngA Then AngB += 360
        If MyAngle < AngA Then
            If AngB > AngA And MyAngle + 360 > AngB Then
                ArcPt.Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
            Else
                If MyAngle > AngB Then ArcPt.Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
            End If
        Else
            If MyAngle > AngA And MyAngle > AngB And AngB > AngA Then
                ArcPt.Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the angle of the line from the arc center to the point, as computed by cAngle.
    ''' </summary>
    Private Function ArcPtAngle(ByRef MyArc As CadArc, ByRef MyPoint As CadPoint)
        Dim MyLine As CadLine
        MyLine.P1 = MyArc.Center
        MyLine.P2 = MyPoint
        ArcPtAngle = cAngle(MyLine)
    End Function
    ''' <summary>
    ''' Stands for the arc as an ellipse with both foci at the center and P1 one radius along +X.
    ''' </summary>
    Private Function ArcToEllipse(ByRef MyArc As CadArc) As CadEllipse
        With ArcToEllipse
            .F1 = MyArc.Center
            .F2 = MyArc.Center
            .P1.X = MyArc.Center.X + MyArc.Radius
            .P1.Y = MyArc.Center.Y
            If MyArc.Angle1 = 0 And MyArc.Angle2 = 360 Then
                .Angle1 = 0
                .Angle2 = 360
            Else
                ' EllipseAngle receives the partly built result, so F1, F2 and P1 must already be
                ' set above.
                .Angle1 = EllipseAngle(MyArc.Angle1, ArcToEllipse)
                .Angle2 = EllipseAngle(MyArc.Angle2, ArcToEllipse)
            End If
            .NumPoints = 32
            .Layer = MyArc.Layer
        End With
    End Function
    ''' <summary>
    ''' Gives the arcsine in radians as Atan(x / Sqrt(1 - x²)); at x = ±1 the double division gives
    ''' infinity and the result is ±π/2, and for |x| &gt; 1 Sqrt yields NaN.
    ''' </summary>
    Private Function ASIN(ByRef X As Single)
        ASIN = Math.Atan(X / Math.Sqrt(-X * X + 1))
    End Function
    Private Function ATAN(ByRef X As Single)
        ATAN = Math.Atan(X)
    End Function
    ''' <summary>
    ''' Tests MyLine against the four edges of the axis-aligned box with opposite corners SelLine.P1
    ''' and P2; for P1 (0,0) and P2 (4,2) the edges run from (0,0) to (0,2), (0,0) to (4,0), (4,2)
    ''' to (0,2) and (4,2) to (4,0). Only the first returned point is checked, and a line wholly
    ''' inside the box touches no edge and gives False.
    ''' </summary>
    Private Function BoxLineIntersect(ByRef SelLine As CadLine, ByRef MyLine As CadLine) As Boolean
        'called to see if a line intersects the box in which it's inside
        Dim iPoints() As CadPoint
        Dim boxLine As CadLine
        boxLine.P1 = SelLine.P1
        boxLine.P2.X = SelLine.P1.X
        boxLine.P2.Y = SelLine.P2.Y
        If LineLineIntersect(boxLine, MyLine, iPoints) <> -1 Then 'does the line intersect any of the box's four sides
            If iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                BoxLineIntersect = True
                Exit Function
            End If
        End If
        ' Both coordinates of boxLine.P2 are set for each edge, so nothing carries over from the
        ' previous edge.
        boxLine.P1 = SelLine.P1
        boxLine.P2.Y = SelLine.P1.Y
        boxLine.P2.X = SelLine.P2.X
        If LineLineIntersect(boxLine, MyLine, iPoints) <> -1 Then
            If iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                BoxLineIntersect = True
                Exit Function
            End If
        End If
        boxLine.P1 = SelLine.P2
        boxLine.P2.X = SelLine.P1.X
        boxLine.P2.Y = SelLine.P2.Y
        If LineLineIntersect(boxLine, MyLine, iPoints) <> -1 Then
            If iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                BoxLineIntersect = True
                Exit Function
            End If
        End If
        boxLine.P1 = SelLine.P2
        boxLine.P2.Y = SelLine.P1.Y
        boxLine.P2.X = SelLine.P2.X
        If LineLineIntersect(boxLine, MyLine, iPoints) <> -1 Then
            If iPoints(0).Layer.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then
                BoxLineIntersect = True
                Exit Function
            End If
        End If
        BoxLineIntersect = False
    End Function
#End Region
End Class

' Helpers for a CAD drawing model: reading a drawing file into an array of Geometry records,
' translating entities by an offset, finding angles, slopes and lengths, testing points against
' boxes, lines and arcs, and moving an endpoint of a selected line or point. Angles are in
' degrees, counted counterclockwise from the positive X axis. Every Move function returns a
' shifted copy built on MovePoint. The angle code rests on CSlope and cAngle, and PtInLine and
' DefineLine call cAngle in turn. With Option Strict Off, implicit conversions are allowed, such
' as the formatted string stored into a Single in QuadrantFix.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cGeometry


    ''' <summary>
    ''' Reads a comma-delimited text file record by record into MyGeo, and a view rectangle into
    ''' zLine. Each record starts with a code word that decides how many fields follow and where
    ''' they go. Fields must appear in exactly the order these Input calls expect, or later values
    ''' land in the wrong members.
    ''' </summary>
    Private Sub LoadGeo(ByRef zLine As CadLine, ByRef MyGeo() As Geometry, ByRef FName As String)
        On Error GoTo FileNotFound
        Dim iGeo As Short
        Dim CodeLine As String
        Dim FileNum As Short
        Dim GeoCnt As Short
        Dim LoadName As String
        Dim VertCnt As Short
        Dim T1 As Short
        Dim V1 As Short

        FileNum = VB.FreeFile
        ' The clearing is done before opening, so a missing file still leaves MyGeo empty rather
        ' than holding an earlier drawing.
        Call ClearGeo(MyGeo)
        FileOpen(FileNum, FName, OpenMode.Input)     'Open the file for read


        ' Each pass reads one field as a code word. A word matching no Case is consumed alone and
        ' the next field is tried as a code word.
        While Not EOF(FileNum)
            Input(FileNum, CodeLine)
            Select Case CodeLine
                ' Four numbers give the two corner points of zLine.
                Case "Zoom"
                    Input(FileNum, zLine.P1.X)
                    Input(FileNum, zLine.P1.Y)
                    Input(FileNum, zLine.P2.X)
                    Input(FileNum, zLine.P2.Y)
                ' GeoCnt is read from the file as an index, not counted. MyGeo is resized to that
                ' upper bound, and every entity record after it is appended to MyGeo(GeoCnt) until
                ' the next GEO record. Entity records before any GEO record go to index 0.
                Case "GEO"
                    Input(FileNum, LoadName)
                    Input(FileNum, GeoCnt)
                    ReDim Preserve MyGeo(GeoCnt)
                    MyGeo(GeoCnt).Name = LoadName
                Case "Point"
                    ' Appending takes the current upper bound plus one. An empty list makes UBound
                    ' fail, and the handler below then starts the list at 0.
                    V1 = UBound(MyGeo(GeoCnt).Points) + 1
                    ReDim Preserve MyGeo(GeoCnt).Points(V1)
                    With MyGeo(GeoCnt).Points(V1)
                        Input(FileNum, .X)
                        Input(FileNum, .Y)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                    End With

                Case "Line"
                    V1 = UBound(MyGeo(GeoCnt).Lines) + 1
                    ReDim Preserve MyGeo(GeoCnt).Lines(V1)
                    With MyGeo(GeoCnt).Lines(V1)
                        Input(FileNum, .P1.X)
                        Input(FileNum, .P1.Y)
                        Input(FileNum, .P2.X)
                        Input(FileNum, .P2.Y)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                    End With
                Case "Arc"
                    V1 = UBound(MyGeo(GeoCnt).Arcs) + 1
                    ReDim Preserve MyGeo(GeoCnt).Arcs(V1)
                    With MyGeo(GeoCnt).Arcs(V1)
                        Input(FileNum, .Center.X)
                        Input(FileNum, .Center.Y)
                        Input(FileNum, .Radius)
                        Input(FileNum, .Angle1)
                        Input(FileNum, .Angle2)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                    End With
                Case "Ellipse"
                    V1 = UBound(MyGeo(GeoCnt).Ellipses) + 1
                    ReDim Preserve MyGeo(GeoCnt).Ellipses(V1)
                    With MyGeo(GeoCnt).Ellipses(V1)
                        Input(FileNum, .F1.X)
                        Input(FileNum, .F1.Y)
                        Input(FileNum, .F2.X)

                        Input(FileNum, .F2.Y)
                        Input(FileNum, .P1.X)
                        Input(FileNum, .P1.Y)

                        Input(FileNum, .Angle1)
                        Input(FileNum, .Angle2)
                        Input(FileNum, .NumPoints)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                    End With

                Case "Spline"
                    V1 = UBound(MyGeo(GeoCnt).Splines) + 1
                    ReDim Preserve MyGeo(GeoCnt).Splines(V1)
                    With MyGeo(GeoCnt).Splines(V1)
                        ' VertCnt is an upper bound, so VertCnt + 1 vertex pairs follow. A value
                        ' of 3 reads four vertices.
                        Input(FileNum, VertCnt)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                        ' ReDim without Preserve gives the new spline a fresh vertex array of
                        ' exactly the size read.
                        ReDim .Vertex(VertCnt)


                        For T1 = 0 To VertCnt
                            With .Vertex(T1)
                                Input(FileNum, .X)
                                Input(FileNum, .Y)

                            End With
                        Next T1


                    End With
                Case "PolyLine"
                    V1 = UBound(MyGeo(GeoCnt).PolyLines) + 1
                    ReDim Preserve MyGeo(GeoCnt).PolyLines(V1)
                    With MyGeo(GeoCnt).PolyLines(V1)
                        Input(FileNum, VertCnt)
                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                        ReDim .Vertex(VertCnt)


                        For T1 = 0 To VertCnt
                            With .Vertex(T1)
                                Input(FileNum, .X)
                                Input(FileNum, .Y)

                            End With
                        Next T1


                    End With
                Case "Face"
                    V1 = UBound(MyGeo(GeoCnt).Faces) + 1
                    ReDim Preserve MyGeo(GeoCnt).Faces(V1)
                    With MyGeo(GeoCnt).Faces(V1)


                        Input(FileNum, .Layer.Color)
                        Input(FileNum, .Layer.style)
                        Input(FileNum, .Layer.Width)
                        ' A face always has exactly three vertices, read after its layer fields,
                        ' and its vertex array is not resized here.
                        For T1 = 0 To 2
                            With .Vertex(T1)
                                Input(FileNum, .X)
                                Input(FileNum, .Y)

                            End With
                        Next T1


                    End With
                ' Text records carry only a colour and a font name for the layer. Style and width
                ' are not read.
                Case "Text"
                    V1 = UBound(MyGeo(GeoCnt).Text) + 1
                    ReDim Preserve MyGeo(GeoCnt).Text(V1)
                    With MyGeo(GeoCnt).Text(V1)
                        Input(FileNum, .Start.X)
                        Input(FileNum, .Start.Y)
                        Input(FileNum, .Angle)
                        Input(FileNum, .Length)
                        Input(FileNum, .Size)
                        Input(FileNum, .Layer.FontName)
                        Input(FileNum, .Text)
                        Input(FileNum, .Layer.Color)


                    End With
                ' Inserts carry no layer fields: only a name, a base point, two scale factors and
                ' an angle.
                Case "Insert"
                    V1 = UBound(MyGeo(GeoCnt).Inserts) + 1
                    ReDim Preserve MyGeo(GeoCnt).Inserts(V1)
                    With MyGeo(GeoCnt).Inserts(V1)
                        Input(FileNum, .Name)
                        Input(FileNum, .Base.X)
                        Input(FileNum, .Base.Y)
                        Input(FileNum, .ScaleX)
                        Input(FileNum, .ScaleY)
                        Input(FileNum, .Angle)

                    End With

            End Select
        End While

        Call FileClose(FileNum)

        Exit Sub
FileNotFound:
        ' Error 53 is file not found and ends the load with MyGeo already cleared. Error 9 is UBound
        ' on a list that is still empty, which then starts at index 0. Any other error closes the
        ' file and clears MyGeo again, so no partly read geometry is kept.
        If Err.Number = 53 Then Exit Sub
        If Err.Number = 9 Then V1 = 0 : Resume Next
        iGeo = 0
        Call FileClose(FileNum)
        Call ClearGeo(MyGeo)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns the point halfway between the line's ends. For (0,0) to (4,2) it gives (2,1).
    ''' </summary>
    Private Function MidPoint(ByRef L1 As CadLine) As CadPoint
        MidPoint.X = (L1.P1.X + L1.P2.X) / 2
        MidPoint.Y = (L1.P1.Y + L1.P2.Y) / 2
    End Function

    ''' <summary>
    ''' Applies one correction of 360, so inputs from -360 to 720 come back in 0 to 360. For
    ''' example, -30 gives 330 and 400 gives 40. 360 itself is returned unchanged, and 800 would
    ''' still give 440.
    ''' </summary>
    Private Function dAngle(ByRef Angle As Single) As Single


        If Angle > 360 Then
            dAngle = Angle - 360
        ElseIf (Angle < 0) Then
            dAngle = Angle + 360
        Else
            dAngle = Angle
        End If
    End Function

    ''' <summary>
    ''' Distance from the origin to (x1, y1). For (3, 4) it gives 5.
    ''' </summary>
    Private Function cHyp(ByRef x1 As Single, ByRef y1 As Single) As Single
        cHyp = CSng(Math.Sqrt((x1 * x1) + (y1 * y1)))
    End Function

    ''' <summary>
    ''' Only the centre moves. Radius and start and end angles do not change under translation.
    ''' </summary>
    Private Function MoveArc(ByRef MyArc As CadArc, ByRef dX As Single, ByRef dY As Single) As CadArc
        MoveArc = MyArc
        MoveArc.Center = MovePoint(MyArc.Center, dX, dY)
    End Function

    Private Function MoveText(ByRef MyText As CadText, ByRef dX As Single, ByRef dY As Single) As CadText
        MoveText = MyText
        MoveText.Start = MovePoint(MyText.Start, dX, dY)
    End Function

    ''' <summary>
    ''' Both foci and P1 are shifted by the same offset. Angles and NumPoints stay as copied, since
    ''' a translation does not change them.
    ''' </summary>
    Private Function MoveEllipse(ByRef MyEllipse As CadEllipse, ByRef dX As Single, ByRef dY As Single) As CadEllipse


        MoveEllipse = MyEllipse

        MoveEllipse.F1 = MovePoint(MyEllipse.F1, dX, dY)
        MoveEllipse.F2 = MovePoint(MyEllipse.F2, dX, dY)

        MoveEllipse.P1 = MovePoint(MyEllipse.P1, dX, dY)


    End Function

    Private Function MoveSpline(ByRef MySPline As CadSpline, ByRef dX As Single, ByRef dY As Single) As CadSpline
        Dim iVert As Short

        MoveSpline = MySPline
        ' Copying the record leaves both sharing one Vertex array. Clone gives the result its own
        ' array, so shifting it leaves the caller's vertices where they were. MovePolyLine and
        ' MoveFace do the same.
        MoveSpline.Vertex = MySPline.Vertex.Clone()
        For iVert = 0 To UBound(MoveSpline.Vertex)

            MoveSpline.Vertex(iVert) = MovePoint(MySPline.Vertex(iVert), dX, dY)
        Next iVert
    End Function

    Private Function MovePolyLine(ByRef MyPolyLine As CadPolyLine, ByRef dX As Single, ByRef dY As Single) As CadPolyLine
        Dim iVert As Short

        MovePolyLine = MyPolyLine
        MovePolyLine.Vertex = MyPolyLine.Vertex.Clone()
        For iVert = 0 To UBound(MovePolyLine.Vertex)

            MovePolyLine.Vertex(iVert) = MovePoint(MyPolyLine.Vertex(iVert), dX, dY)
        Next iVert
    End Function


    Private Function MoveLine(ByRef MyLine As CadLine, ByRef dX As Single, ByRef dY As Single) As CadLine

        MoveLine = MyLine
        MoveLine.P1 = MovePoint(MyLine.P1, dX, dY)
        MoveLine.P2 = MovePoint(MyLine.P2, dX, dY)

    End Function

    ''' <summary>
    ''' The whole point is copied first, so its Layer is carried over and only X and Y change.
    ''' </summary>
    Private Function MovePoint(ByRef MyPoint As CadPoint, ByRef dX As Single, ByRef dY As Single) As CadPoint

        MovePoint = MyPoint
        MovePoint.X = MyPoint.X + dX
        MovePoint.Y = MyPoint.Y + dY

    End Function

    Private Function MoveFace(ByRef MyFace As CadFace, ByRef dX As Single, ByRef dY As Single) As CadFace

        MoveFace = MyFace
        MoveFace.Vertex = MyFace.Vertex.Clone()
        MoveFace.Vertex(0) = MovePoint(MyFace.Vertex(0), dX, dY)
        MoveFace.Vertex(1) = MovePoint(MyFace.Vertex(1), dX, dY)
        MoveFace.Vertex(2) = MovePoint(MyFace.Vertex(2), dX, dY)


    End Function

    ''' <summary>
    ''' Returns a segment that starts at the line's midpoint and runs at right angles to it, turned
    ''' 90 degrees counterclockwise from the P1 to P2 direction, with half the line's length. For
    ''' (0,0) to (4,0), the midpoint is (2,0), dx is 2 and dy is 0, so P2 becomes (2,2).
    ''' </summary>
    Private Function PerpLineCenter(ByRef MyLine As CadLine) As CadLine
        Dim dx, dy As Single

        PerpLineCenter.P1.X = (MyLine.P1.X + MyLine.P2.X) / 2
        PerpLineCenter.P1.Y = (MyLine.P1.Y + MyLine.P2.Y) / 2

        dx = PerpLineCenter.P1.X - MyLine.P1.X
        dy = PerpLineCenter.P1.Y - MyLine.P1.Y


        PerpLineCenter.P2.X = PerpLineCenter.P1.X - dy
        PerpLineCenter.P2.Y = PerpLineCenter.P1.Y + dx



    End Function


    ''' <summary>
    ''' Angle in 0 to 360 degrees of the vector from the origin to (x1, y1). Points on an axis are
    ''' answered directly, and the origin itself gives 90.
    ''' </summary>
    Private Function PtAng(ByRef x1 As Single, ByRef y1 As Single) As Single

        If (x1 = 0) Then
            If y1 >= 0 Then

                PtAng = 90
                Exit Function
            Else
                PtAng = 270

                Exit Function
            End If
        End If

        If (y1 = 0) Then

            If x1 >= 0 Then
                PtAng = 0
                Exit Function
            Else
                PtAng = 180
                Exit Function
            End If

        End If

        ' Atan only gives -90 to 90, so the quadrant is rebuilt from the signs. For (-1, 1): -45
        ' becomes 315, adding 180 for negative x gives 495, and the final wrap gives 135.
        PtAng = CSng(System.Math.Atan(y1 / x1))
        PtAng = CSng(PtAng * 180 / Pi)
        If PtAng < 0 Then PtAng = PtAng + 360
        If PtAng > 360 Then PtAng = PtAng - 360
        If (x1 < 0) Then PtAng = PtAng + 180
        If (y1 < 0 And PtAng < 90) Then PtAng = PtAng + 180

        If PtAng < 0 Then PtAng = PtAng + 360
        If PtAng > 360 Then PtAng = PtAng - 360

    End Function

    ''' <summary>
    ''' Direction of travel from P1 to P2. Vertical and horizontal lines are answered without
    ''' dividing, and coincident points give 270.
    ''' </summary>
    Private Function cAngle(ByRef MyLine As CadLine) As Single
        'This will return the angle of a line by comparing the points and using ArcTan

        If MyLine.P1.X = MyLine.P2.X Then
            If MyLine.P1.Y < MyLine.P2.Y Then
                cAngle = 90
            Else
                cAngle = 270
            End If
        Else
            If MyLine.P1.Y = MyLine.P2.Y Then
                If MyLine.P1.X < MyLine.P2.X Then
                    cAngle = 0
                Else
                    cAngle = 180
                End If
            Else
                ' Example: P1 (0,0) to P2 (-1,-1) has slope 1, so 45 degrees. Because P1 lies
                ' right of P2, 180 is added, giving 225. For P2 (-1,1), -45 becomes 315, then 495,
                ' then 135 after the wrap.
                cAngle = CSng(Math.Atan(CSlope(MyLine)))
                cAngle = CSng(cAngle * 180 / Pi)
                If cAngle < 0 Then cAngle = cAngle + 360
                If MyLine.P1.X > MyLine.P2.X And cAngle <> 180 Then cAngle = cAngle + 180
                If MyLine.P1.Y > MyLine.P2.Y And cAngle = 90 Then cAngle = cAngle + 180

                If cAngle > 360 Then cAngle = cAngle - 360

            End If
        End If


    End Function

    ''' <summary>
    ''' Same steps as cAngle but without the final wrap. Lines heading left and up come back above
    ''' 360; for example, (0,0) to (-1,1) gives 495.
    ''' </summary>
    Private Function TrueAngle(ByRef MyLine As CadLine) As Single
        'This will return the angle of a line by comparing the points and using ArcTan

        If MyLine.P1.X = MyLine.P2.X Then
            If MyLine.P1.Y < MyLine.P2.Y Then
                TrueAngle = 90
            Else
                TrueAngle = 270
            End If
        Else
            If MyLine.P1.Y = MyLine.P2.Y Then
                If MyLine.P1.X < MyLine.P2.X Then
                    TrueAngle = 0
                Else
                    TrueAngle = 180
                End If
            Else
                TrueAngle = CSng(Math.Atan(CSlope(MyLine)))
                TrueAngle = CSng(TrueAngle * 180 / Pi)
                If TrueAngle < 0 Then TrueAngle = TrueAngle + 360
                If MyLine.P1.X > MyLine.P2.X And TrueAngle <> 180 Then TrueAngle = TrueAngle + 180
                If MyLine.P1.Y > MyLine.P2.Y And TrueAngle = 90 Then TrueAngle = TrueAngle + 180


            End If
        End If


    End Function


    ''' <summary>
    ''' Wraps the two points in a temporary line so cAngle gives the direction from P1 to P2.
    ''' </summary>
    Private Function PtPtAngle(ByRef P1 As CadPoint, ByRef P2 As CadPoint) As Single
        'This will return the angle of a line by comparing the points and using cAngle
        Dim iLine As CadLine

        iLine.P1 = P1
        iLine.P2 = P2
        PtPtAngle = cAngle(iLine)
    End Function

    ''' <summary>
    ''' Slope of the line from P1 to P2. A vertical line gets plus or minus 3.2E+13, taking the sign
    ''' of the Y change, so callers get a very large number instead of dividing by zero. Coincident
    ''' points give the negative value.
    ''' </summary>
    Private Function CSlope(ByRef MyLine As CadLine) As Single

        If MyLine.P1.X = MyLine.P2.X Then
            If MyLine.P1.Y < MyLine.P2.Y Then
                CSlope = 3.2E+13
            Else
                CSlope = -3.2E+13
            End If
        Else
            CSlope = (MyLine.P2.Y - MyLine.P1.Y) / (MyLine.P2.X - MyLine.P1.X)
        End If

    End Function

    ''' <summary>
    ''' Same rule as CSlope, taken from two points directly.
    ''' </summary>
    Private Function CPtSlope(ByRef PtA As CadPoint, ByRef PtB As CadPoint) As Single

        If PtA.X = PtB.X Then
            If PtA.Y < PtB.Y Then
                CPtSlope = 3.2E+13
            Else
                CPtSlope = -3.2E+13
            End If
        Else
            CPtSlope = (PtB.Y - PtA.Y) / (PtB.X - PtA.X)
        End If

    End Function

    ''' <summary>
    ''' Works out the end point (X, Y) of a line starting at (sX, sY). Angle and Length are used
    ''' only when DoAngle or DoLength is set. RestrictX holds Y at CurY, and RestrictY holds X at
    ''' CurX. Results are written back through the ByRef X and Y.
    ''' </summary>
    Private Sub DefineLine(ByRef sX As Single, ByRef sY As Single, ByRef X As Single, ByRef Y As Single, ByRef Angle As Single, ByRef Length As Single, ByRef DoAngle As Boolean, ByRef DoLength As Boolean, ByRef RestrictX As Boolean, ByRef RestrictY As Boolean, ByRef CurX As Single, ByRef CurY As Single)

        Dim MyLength As Single
        Dim MyAngle As Single
        Dim iLine As CadLine

        'Creates a line based on it's start and then optionally restricts it

        If DoAngle = False And DoLength = False Then
            ' With neither angle nor length fixed, at most one restriction applies: RestrictX
            ' wins, and nothing else changes.
            If RestrictX = True Then
                Y = CurY
                Exit Sub
            End If
            If RestrictY = True Then
                X = CurX
                Exit Sub
            End If
        Else

            If RestrictX = True Then Y = CurY
            If RestrictY = True Then X = CurX

            ' The given Angle is taken as measured within the quadrant the current point lies in
            ' and is mirrored into it. For an angle of 30, a point up-left of the start gives 150,
            ' down-left gives 210, and down-right gives 330. A point on an axis through the start
            ' keeps the angle as given.
            If DoAngle Then
                MyAngle = Angle
                If X < sX And Y > sY Then MyAngle = 180 - MyAngle
                If X < sX And Y < sY Then MyAngle = 180 + MyAngle
                If X > sX And Y < sY Then MyAngle = 360 - MyAngle


            Else
                'Need to get the Angle
                iLine.P1.X = sX
                iLine.P1.Y = sY
                iLine.P2.X = X
                iLine.P2.Y = Y

                ' Without a fixed angle, the direction is taken from the start toward the current
                ' point.
                MyAngle = cAngle(iLine)
            End If

            ' Without a fixed length, the distance from the start to the current point is kept.
            If DoLength Then
                MyLength = Length
            Else
                'Need to get the Length
                MyLength = CSng(System.Math.Sqrt((Y - sY) ^ 2 + (X - sX) ^ 2))
            End If

            'Do it
            If RestrictY = False Then X = CSng((MyLength * Math.Cos((MyAngle * Pi / 180))) + sX)
            ' Together with the X line above, this places the end point by polar offset from the
            ' start and skips the restricted axis. For example, start (0,0), point (-3,4), DoAngle
            ' with 30 and no fixed length: the angle is 150 and the length 5, so X becomes about
            ' -4.33 and Y 2.5.
            If RestrictX = False Then Y = CSng((MyLength * Math.Sin((MyAngle * Pi / 180))) + sY)
        End If

    End Sub

    Private Function LineLen(ByRef MyLine As CadLine) As Single
        LineLen = CSng(System.Math.Sqrt((MyLine.P2.Y - MyLine.P1.Y) ^ 2 + (MyLine.P2.X - MyLine.P1.X) ^ 2))
    End Function

    ''' <summary>
    ''' Uses the angle that ArcPtAngle returns for the point. Angle2 is unwrapped to lie past
    ''' Angle1, and the point's angle is lifted by 360 when below Angle1. For an arc from 350 to 20,
    ''' Angle2 becomes 380. A point at 10 becomes 370 and is inside, while a point at 100 becomes
    ''' 460 and is outside.
    ''' </summary>
    Private Function PtInArc(ByRef MyArc As CadArc, ByRef MyPoint As CadPoint) As Boolean
        Dim ArcAngle2 As Single
        Dim ArcAngle1 As Single
        Dim PtAngle As Single

        ArcAngle1 = MyArc.Angle1
        ArcAngle2 = MyArc.Angle2
        If (ArcAngle2 < ArcAngle1) Then ArcAngle2 = ArcAngle2 + 360
        PtAngle = ArcPtAngle(MyArc, MyPoint)
        If (PtAngle < ArcAngle1) Then PtAngle = PtAngle + 360
        PtInArc = True

        If (PtAngle < ArcAngle1) Then
            'May be a special case
            If (ArcAngle2 > ArcAngle1) Then PtInArc = False 'Not in the arc
            If (PtAngle > ArcAngle2) Then PtInArc = False 'Not in the arc
        Else
            ' When Angle1 equals Angle2, this test never fails, so every point counts as on the
            ' arc.
            If (PtAngle > ArcAngle1 And PtAngle > ArcAngle2 And ArcAngle2 > ArcAngle1) Then PtInArc = False 'Not the arc
        End If
    End Function

    ''' <summary>
    ''' Straight-line distance between the two points.
    ''' </summary>
    Private Function PtLen(ByRef PtA As CadPoint, ByRef PtB As CadPoint) As Single
        PtLen = CSng(System.Math.Sqrt((Math.Abs((PtB.Y - PtA.Y)) ^ 2 + (Math.Abs((PtB.X - PtA.X))) ^ 2)))
    End Function

    ''' <summary>
    ''' Bounds are inclusive, and P1 must be the lower-left and P2 the upper-right corner. A box
    ''' given the other way round contains no point.
    ''' </summary>
    Private Function PtInBox(ByRef SelLine As CadLine, ByRef MyPoint As CadPoint) As Boolean

        'Determines if a point is in a box drawn between to points


        If MyPoint.X >= SelLine.P1.X And MyPoint.X <= SelLine.P2.X Then
            If MyPoint.Y >= SelLine.P1.Y And MyPoint.Y <= SelLine.P2.Y Then PtInBox = True
        End If
    End Function

    Private Function PtInLine(ByRef MyLine As CadLine, ByRef MyPoint As CadPoint) As Boolean
        ' Returns true if specific point is on a line

        Dim jLine As CadLine
        Dim Distance As Single
        Dim D1 As Single
        Dim D2 As Single
        Dim MyPoints() As CadPoint

        ' An exact match with either end counts as on the line without further tests.
        If MyLine.P1.X = MyPoint.X And MyLine.P1.Y = MyPoint.Y Then
            PtInLine = True
            Exit Function
        End If
        If MyLine.P2.X = MyPoint.X And MyLine.P2.Y = MyPoint.Y Then
            PtInLine = True
            Exit Function
        End If
        ' The crossing test uses a line from cAngLine built at right angles to MyLine (cAngle +
        ' 90) through MyPoint, with 0.0005 as the other argument.
        jLine = cAngLine(cAngle(MyLine) + 90, MyPoint, 0.0005, True)


        If LineLineIntersect(MyLine, jLine, MyPoints) <> -1 Then
            ' When LineLineIntersect does not return -1, the first returned point's layer colour
            ' must equal the OLE value of blue. Otherwise the function leaves with False.
            If MyPoints(0).Layer.Color <> System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue) Then Exit Function
        End If
        'Now see if it's too far from one of the end points
        'That would indicate it's not on the line but could
        'intercept it but in another segment would return an true
        'when it wasn't desired

        Distance = CSng(System.Math.Sqrt((MyLine.P2.Y - MyLine.P1.Y) ^ 2 + (MyLine.P2.X - MyLine.P1.X) ^ 2))
        D2 = CSng(System.Math.Sqrt((MyLine.P2.Y - MyPoint.Y) ^ 2 + (MyLine.P2.X - MyPoint.X) ^ 2))
        D1 = CSng(System.Math.Sqrt((MyPoint.Y - MyLine.P1.Y) ^ 2 + (MyPoint.X - MyLine.P1.X) ^ 2))

        ' The point must be closer to both ends than the ends are to each other. On (0,0) to
        ' (10,0), a point at (12,0) has D1 = 12, not under 10, so False. A point at (5,0) gives a
        ' maximum of 5, so True.
        If VB.IIf(D2 > D1, D2, D1) >= Distance Then Exit Function

        PtInLine = True

    End Function

    ''' <summary>
    ''' For an angle inside a quadrant, returns that quadrant's starting angle: 45 gives 0, 100
    ''' gives 90, 200 gives 180, 300 gives 270. A sine of 1 gives -2. Exactly 270 fits no range and
    ''' falls through with the default 0.
    ''' </summary>
    Private Function QuadrantFix(ByVal MyAngle As Single) As Single
        'Returns -1 if it lies on no quadrant
        Dim WhichQuad As Short
        Dim IsOnIt As Single

        'Make sure it's less than 360 but greater than 0
        MyAngle = dAngle(MyAngle)
        ' Rounding the sine to three places widens the axis tests. Angles within about 0.03
        ' degrees of 0 or 180 count as sine 0. Angles within about 1.8 degrees of 90, such as
        ' 88.5, count as sine 1.
        IsOnIt = VB6.Format(Math.Sin(MyAngle * Pi / 180), "0.000")

        If IsOnIt = 0 Then
            QuadrantFix = -1
            Exit Function
        End If

        If IsOnIt = 1 Then
            QuadrantFix = -2
            Exit Function
        End If

        If (MyAngle > 0 And MyAngle < 90) Then WhichQuad = 1
        If (MyAngle > 90 And MyAngle < 180) Then WhichQuad = 2
        If (MyAngle > 180 And MyAngle < 270) Then WhichQuad = 3
        If (MyAngle > 270 And MyAngle < 360) Then WhichQuad = 4


        ' WhichQuad stays 0 when no range matched, and no Case then sets the result.
        Select Case WhichQuad
            Case 1

                QuadrantFix = 0
            Case 2
                QuadrantFix = 90
            Case 3
                QuadrantFix = 180
            Case 4
                QuadrantFix = 270


        End Select
    End Function


    ''' <summary>
    ''' Moves one end of line SelNum in the caller's Geometry: EndNum 0 sets P1, 1 sets P2, and any
    ''' other value changes nothing. MovePoint here is the parameter, not the function above, and
    ''' its Layer is copied along with X and Y.
    ''' </summary>
    Private Sub RelimitLine(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)

        Select Case EndNum
            Case 0
                MyGeo.Lines(SelNum).P1 = MovePoint

            Case 1
                MyGeo.Lines(SelNum).P2 = MovePoint


        End Select
    End Sub


    ''' <summary>
    ''' Copies only X and Y onto point SelNum, so the point keeps its own Layer. EndNum is not read.
    ''' </summary>
    Private Sub RelimitPoint(ByRef MyGeo As Geometry, ByRef SelNum As Short, ByRef EndNum As Short, ByRef MovePoint As CadPoint)

        MyGeo.Points(SelNum).X = MovePoint.X
        MyGeo.Points(SelNum).Y = MovePoint.Y


    End Sub

End Class

' Turns one parsed DXF entity record at a time into entries of a Geometry object, and also
' provides a circle-against-rectangle test and a cubic B-spline sampler. A record arrives as a
' DataSet whose Type is the entity name and whose Data holds group-code/value pairs. Values are
' read by DXF group code through kVal, or by walking Data directly for polylines and splines. Each
' entity is appended to the matching Geometry array, and the record's Data is then cleared. The
' spline sampler reads the Vertex list that PrepareDXFEntity stores for a spline.
Option Strict OFF
Option Explicit ON

Imports VB = Microsoft.VisualBasic
Partial Friend Class cGeometry

    ''' <summary>
    ''' Reads one entity record into MyGeo. Only the case matching MyKey.Type runs, so the counters
    ''' declared here all start at 0 in whichever case uses them. Unknown types add nothing but
    ''' still clear the record.
    ''' </summary>
    Private Sub PrepareDXFEntity(ByRef MyKey As DataSet, ByRef MyGeo As Geometry, ByRef MyLayers() As CADLayer)
        ' A failing statement is skipped and execution resumes at the statement after it.
        On Error GoTo Corrupted

        Dim PointCount As Integer
        Dim PolyVerts As Integer
        Dim EndProcess As Integer
        Dim Pt1 As CadPoint
        Dim Pt2 As CadPoint
        Dim u() As Single
        Dim uPt As Integer
        Dim CurveV() As CadPoint
        Dim ContourV() As CadPoint
        Dim lay As Integer
        Dim MyLayer As CADLayer

        ' Group code 8 is the layer name. The layer found here is attached to every entity kind
        ' below.
        lay = FindLayer(MyLayers, kVal(MyKey.Data, 8))
        MyLayer = MyLayers(lay)

        Select Case MyKey.Type

            Case "POINT"
                ' Process Points
                PointCount = UBound(MyGeo.Points) + 1
                ' Each case grows its target array by one slot at UBound+1 and fills only that
                ' slot, so earlier entries are kept.
                ReDim Preserve MyGeo.Points(PointCount)
                MyGeo.Points(PointCount).X = kVal(MyKey.Data, 10)
                MyGeo.Points(PointCount).Y = kVal(MyKey.Data, 20)
                MyGeo.Points(PointCount).Layer = MyLayer
            Case "LINE"
                ' Process Line
                PointCount = UBound(MyGeo.Lines) + 1
                ReDim Preserve MyGeo.Lines(PointCount)
                MyGeo.Lines(PointCount).P1.X = kVal(MyKey.Data, 10)
                MyGeo.Lines(PointCount).P1.Y = kVal(MyKey.Data, 20)
                MyGeo.Lines(PointCount).P2.X = kVal(MyKey.Data, 11)
                MyGeo.Lines(PointCount).P2.Y = kVal(MyKey.Data, 21)
                MyGeo.Lines(PointCount).Layer = MyLayer
            Case "ARC"
                'Process Arc 
                PointCount = UBound(MyGeo.Arcs) + 1
                ReDim Preserve MyGeo.Arcs(PointCount)
                MyGeo.Arcs(PointCount).Center.X = kVal(MyKey.Data, 10)
                MyGeo.Arcs(PointCount).Center.Y = kVal(MyKey.Data, 20)
                MyGeo.Arcs(PointCount).Radius = kVal(MyKey.Data, 40)
                MyGeo.Arcs(PointCount).Angle1 = kVal(MyKey.Data, 50)
                MyGeo.Arcs(PointCount).Angle2 = kVal(MyKey.Data, 51)
                MyGeo.Arcs(PointCount).Layer = MyLayer
            Case "CIRCLE"
                'Process Circles
                PointCount = UBound(MyGeo.Arcs) + 1
                ReDim Preserve MyGeo.Arcs(PointCount)
                MyGeo.Arcs(PointCount).Center.X = kVal(MyKey.Data, 10)
                MyGeo.Arcs(PointCount).Center.Y = kVal(MyKey.Data, 20)
                MyGeo.Arcs(PointCount).Radius = kVal(MyKey.Data, 40)
                ' Circles share the arc list as arcs that sweep from 0 to 360.
                MyGeo.Arcs(PointCount).Angle1 = 0
                MyGeo.Arcs(PointCount).Angle2 = 360
                MyGeo.Arcs(PointCount).Layer = MyLayer
            Case "ELLIPSE"
                ' Process Ellipse

                Dim rot As Single
                Dim maj As Single
                Dim min As Single
                Dim c As Single

                PointCount = UBound(MyGeo.Ellipses) + 1
                ReDim Preserve MyGeo.Ellipses(PointCount)

                ' For an ellipse, group 40 is the ratio of minor to major axis, and groups 11/21
                ' give the major-axis endpoint relative to the centre, which is why they are added
                ' to Pt1.
                rot = kVal(MyKey.Data, 40)
                Pt1.X = kVal(MyKey.Data, 10)
                Pt1.Y = kVal(MyKey.Data, 20)
                Pt2.X = Pt1.X + kVal(MyKey.Data, 11)
                Pt2.Y = Pt1.Y + kVal(MyKey.Data, 21)

                maj = PtPtAngle(Pt1, Pt2)
                min = PtLen(Pt1, Pt2)
                ' min holds the major semi-axis length a, so c = sqrt(a² − (a·ratio)²) is the
                ' focal distance. For example, a = 10 and ratio 0.6 give c = sqrt(100 − 36) = 8.
                c = Math.Sqrt((min ^ 2) - ((min * rot) ^ 2))

                ' The two foci lie on the major-axis direction at −c and +c from the centre.
                MyGeo.Ellipses(PointCount).F1 = cAngPt(maj, Pt1, -c)
                MyGeo.Ellipses(PointCount).F2 = cAngPt(maj, Pt1, c)
                ' P1 is the minor-axis end, turned 90 degrees from the major axis at distance
                ' a·ratio, which is 6 in the example above.
                MyGeo.Ellipses(PointCount).P1 = cAngPt(90 + maj, Pt1, min * rot)
                ' Groups 41 and 42 hold start and end parameters in radians, converted here to
                ' degrees.
                MyGeo.Ellipses(PointCount).Angle1 = kVal(MyKey.Data, 41) * 180 / Pi
                MyGeo.Ellipses(PointCount).Angle2 = kVal(MyKey.Data, 42) * 180 / Pi
                MyGeo.Ellipses(PointCount).NumPoints = 32
                MyGeo.Ellipses(PointCount).Layer = MyLayer

            Case "POLYLINE"
                'Process Polyline
                PointCount = UBound(MyGeo.PolyLines) + 1
                ReDim Preserve MyGeo.PolyLines(PointCount)

                ' Each pass finds the next "VERTEX" marker, then its first group 10 and group 20
                ' entries, then stops on the next code-0 entry, which the following pass tests for
                ' "VERTEX". The bound checks stop at UBound, so a marker sitting at the very last
                ' entry is not read.
                Do While EndProcess < UBound(MyKey.Data)
                    While MyKey.Data(EndProcess).Value <> "VERTEX" And EndProcess < UBound(MyKey.Data)
                        EndProcess = EndProcess + 1
                    End While

                    If EndProcess < UBound(MyKey.Data) Then

                        ' The vertex array grows by one for each "VERTEX" marker found; PolyVerts
                        ' counts them from 0.
                        ReDim Preserve MyGeo.PolyLines(PointCount).Vertex(PolyVerts)

                        While MyKey.Data(EndProcess).Key <> 10 And EndProcess < UBound(MyKey.Data)
                            EndProcess = EndProcess + 1
                        End While
                        ' The stored Value is assigned to a numeric coordinate; Option Strict Off
                        ' lets the conversion happen implicitly.
                        MyGeo.PolyLines(PointCount).Vertex(PolyVerts).X = MyKey.Data(EndProcess).Value

                        While MyKey.Data(EndProcess).Key <> 20 And EndProcess < UBound(MyKey.Data)
                            EndProcess = EndProcess + 1
                        End While
                        MyGeo.PolyLines(PointCount).Vertex(PolyVerts).Y = MyKey.Data(EndProcess).Value

                        While MyKey.Data(EndProcess).Key <> 0 And EndProcess < UBound(MyKey.Data)
                            EndProcess = EndProcess + 1
                        End While

                        PolyVerts = PolyVerts + 1
                    End If
                Loop

                MyGeo.PolyLines(PointCount).Layer = MyLayer
            Case "SPLINE"

                'Process Spline
                Do While EndProcess < UBound(MyKey.Data)
                    ' Group 40 entries are collected in order into u.
                    If MyKey.Data(EndProcess).Key = 40 Then
                        ReDim Preserve u(uPt)
                        u(uPt) = MyKey.Data(EndProcess).Value
                        uPt = uPt + 1
                    End If

                    If MyKey.Data(EndProcess).Key = 10 Then
                        ReDim Preserve ContourV(PolyVerts)
                        ContourV(PolyVerts).X = MyKey.Data(EndProcess).Value
                        ' Y is taken from the entry right after the group 10 entry, so this relies
                        ' on the matching Y code coming next. EndProcess + 1 stays in range
                        ' because the loop stops before UBound.
                        ContourV(PolyVerts).Y = MyKey.Data(EndProcess + 1).Value
                        PolyVerts = PolyVerts + 1
                    End If
                    ' Group 11 points are collected into CurveV, separately from the group 10
                    ' points in ContourV.
                    If MyKey.Data(EndProcess).Key = 11 Then
                        ReDim Preserve CurveV(PointCount)
                        CurveV(PointCount).X = MyKey.Data(EndProcess).Value
                        CurveV(PointCount).Y = MyKey.Data(EndProcess + 1).Value
                        PointCount = PointCount + 1
                    End If

                    EndProcess = EndProcess + 1
                Loop

                ' The scan index is reset before it is reused for output.
                EndProcess = 0
                PointCount = UBound(MyGeo.Splines) + 1
                ReDim Preserve MyGeo.Splines(PointCount)
                ' The group 11 points collected in CurveV become the stored spline vertices, or the
                ' group 10 points when there are none.
                ' EndProcess is reused here as the output index.
                If CurveV Is Nothing Then CurveV = ContourV
                For PolyVerts = 0 To UBound(CurveV)
                    ReDim Preserve MyGeo.Splines(PointCount).Vertex(EndProcess)
                    MyGeo.Splines(PointCount).Vertex(EndProcess) = CurveV(PolyVerts)
                    EndProcess = EndProcess + 1
                Next PolyVerts
                MyGeo.Splines(PointCount).Layer = MyLayer

            Case "TEXT", "MTEXT"
                ' Process Text
                PointCount = UBound(MyGeo.Text) + 1
                ReDim Preserve MyGeo.Text(PointCount)
                MyGeo.Text(PointCount).Start.X = kVal(MyKey.Data, 10)
                MyGeo.Text(PointCount).Start.Y = kVal(MyKey.Data, 20)
                MyGeo.Text(PointCount).Size = kVal(MyKey.Data, 40)
                MyGeo.Text(PointCount).Angle = kVal(MyKey.Data, 50)
                MyGeo.Text(PointCount).Text = kVal(MyKey.Data, 1)
                If MyKey.Type = "MTEXT" Then
                    ' Mid from the fifth character drops the first four characters; for example,
                    ' "abcdNote" becomes "Note".
                    MyGeo.Text(PointCount).Text = Mid(MyGeo.Text(PointCount).Text, 5)
                End If
                MyGeo.Text(PointCount).Length = 1
                MyGeo.Text(PointCount).Layer = MyLayer
            Case "INSERT"
                ' Process Insert
                PointCount = UBound(MyGeo.Inserts) + 1
                ReDim Preserve MyGeo.Inserts(PointCount)
                MyGeo.Inserts(PointCount).Name = kVal(MyKey.Data, 2)
                MyGeo.Inserts(PointCount).Base.X = kVal(MyKey.Data, 10)
                MyGeo.Inserts(PointCount).Base.Y = kVal(MyKey.Data, 20)
                MyGeo.Inserts(PointCount).ScaleX = kVal(MyKey.Data, 41)
                MyGeo.Inserts(PointCount).ScaleY = kVal(MyKey.Data, 42)
                MyGeo.Inserts(PointCount).Angle = kVal(MyKey.Data, 50)
                MyGeo.Inserts(PointCount).Layer = MyLayer
            Case "DIMENSION"
                ' Process Dimension

                PointCount = UBound(MyGeo.Inserts) + 1
                ' A dimension is recorded as an insert that names the block in group 2. Its base,
                ' scales and angle keep their defaults.
                ReDim Preserve MyGeo.Inserts(PointCount)
                MyGeo.Inserts(PointCount).Name = kVal(MyKey.Data, 2)
                MyGeo.Inserts(PointCount).Layer = MyLayer

        End Select

        ' ReDim without Preserve replaces the caller's Data, passed ByRef, with a single default
        ' entry.
        ReDim MyKey.Data(0)
        ' Exit Sub keeps the normal path from running into the error handler below.
        Exit Sub

Corrupted:
        Resume Next
    End Sub

    ''' <summary>
    ''' Tests whether the full circle of MyArc overlaps the rectangle spanned by SelLine; the arc
    ''' angles are ignored. P1 must be the minimum corner and P2 the maximum corner. ret reports
    ''' which of nine regions around the rectangle the centre fell in, from 1 to 9.
    ''' </summary>
    Private Function CircleIntersectRect(ByRef SelLine As CadLine, ByRef MyArc As CadArc, ByRef ret As Short) As Boolean

        Dim EndCheck As Boolean

        Dim r As Double
        Dim P As CadLine

        r = MyArc.Radius ^ 2
        P = SelLine


        ' Both corners are shifted so the arc centre is the origin, which lets the tests below
        ' work from coordinate signs alone.
        P.P2.X = P.P2.X - MyArc.Center.X
        P.P2.Y = P.P2.Y - MyArc.Center.Y
        P.P1.X = P.P1.X - MyArc.Center.X
        P.P1.Y = P.P1.Y - MyArc.Center.Y



        ' A negative P2.X puts the whole rectangle left of the centre, and a positive P1.X puts it
        ' right. Otherwise the centre's X lies within the rectangle's X span.
        If P.P2.X < 0 Then
            If P.P2.Y < 0 Then
                ' When the rectangle is diagonal from the centre, the nearest point is a corner,
                ' so its squared distance is compared with the squared radius.
                EndCheck = ((P.P2.X * P.P2.X) + (P.P2.Y * P.P2.Y) < r)
                ret = 1
            ElseIf P.P1.Y > 0 Then
                EndCheck = ((P.P2.X * P.P2.X) + (P.P1.Y * P.P1.Y) < r)
                ret = 2
            Else
                ' When the rectangle lies straight to the left, the nearest point is on its right
                ' edge at distance |P2.X|.
                EndCheck = (Math.Abs(P.P2.X) < MyArc.Radius)
                ret = 3
            End If
        ElseIf P.P1.X > 0 Then
            If P.P2.Y < 0 Then
                EndCheck = ((P.P1.X * P.P1.X) + (P.P2.Y * P.P2.Y) < r)
                ret = 4
            ElseIf P.P1.Y > 0 Then
                ' For example, radius 5 and a rectangle from (3,4) to (10,10) give 9 + 16 = 25,
                ' which is not below 25, so a circle that only touches the rectangle returns
                ' False.
                EndCheck = ((P.P1.X * P.P1.X) + (P.P1.Y * P.P1.Y) < r)
                ret = 5
            Else
                EndCheck = (P.P1.X < MyArc.Radius)
                ret = 6
            End If
        Else
            If P.P2.Y < 0 Then
                EndCheck = (Math.Abs(P.P2.Y) < MyArc.Radius)
                ret = 7
            ElseIf P.P1.Y > 0 Then
                EndCheck = (P.P1.Y < MyArc.Radius)
                ret = 8
            Else
                ' The centre lies inside the rectangle, so they always overlap.
                EndCheck = True
                ret = 9
            End If

        End If

        Return EndCheck

    End Function

    ''' <summary>
    ''' Builds a CadPoint from separate X and Y values.
    ''' </summary>
    Private Function VPt(ByRef X As Single, ByRef Y As Single) As CadPoint
        VPt.X = X
        VPt.Y = Y
    End Function

    ''' <summary>
    ''' Samples a uniform cubic B-spline through the spline's control vertices into sPoints.
    ''' Consecutive duplicate samples are dropped, and the result ends exactly on the last vertex.
    ''' </summary>
    Private Sub ZZ_OLD_SplinePoints(ByRef MySPline As CadSpline, ByRef sPoints() As CadPoint)
        Dim t As Double ' Parameter Input
        Dim pt0, pt1, pt2, pt3 As CadPoint 'Control Pts
        Dim MinTts As Short = -3
        Dim MaxVerts As Short
        Dim y0, y1, y2, y3 As Single
        Dim x0, x1, x2, x3 As Single

        sPoints = Nothing

        MaxVerts = UBound(MySPline.Vertex)

        ' With a single vertex, that vertex is the only point returned.
        If MaxVerts = 0 Then
            ReDim sPoints(0)
            sPoints(0) = MySPline.Vertex(0)
            Exit Sub
        End If
        pt1 = MySPline.Vertex(0)
        Dim sCount As Short

        ' j starts at −3 and pt1 keeps vertex 0 while j is negative, so for j = −3 and −2 all four
        ' points equal vertex 0. Those passes produce only copies of vertex 0, which the duplicate
        ' check removes.
        For j As Short = MinTts To MaxVerts
            ' Read Pts
            If (j >= 0) Then pt1 = MySPline.Vertex(j)
            If (((j + 1) <= MaxVerts) And ((j + 1) >= 0)) Then
                pt2 = MySPline.Vertex(j + 1)
            Else
                pt2 = pt1
            End If
            ' Neighbours that fall past either end repeat the previous point. pt0 here holds
            ' vertex j+2 and pt3 holds vertex j+3.
            If (((j + 2) <= MaxVerts) And ((j + 1) >= 0)) Then
                pt0 = MySPline.Vertex(j + 2)
            Else
                pt0 = pt2
            End If
            If (((j + 3) <= MaxVerts) And ((j + 1) >= 0)) Then
                pt3 = MySPline.Vertex(j + 3)
            Else
                pt3 = pt0
            End If

            ' Cal Coeffs
            x0 = (pt1.X + (4 * pt2.X) + pt0.X) / 6
            y0 = (pt1.Y + (4 * pt2.Y) + pt0.Y) / 6

            x1 = (pt0.X - pt1.X) / 2
            y1 = (pt0.Y - pt1.Y) / 2

            x2 = (pt1.X - (2 * pt2.X) + pt0.X) / 2
            y2 = (pt1.Y - (2 * pt2.Y) + pt0.Y) / 2

            x3 = ((-pt1.X + (3 * (pt2.X - pt0.X)) + pt3.X)) / 6
            y3 = ((-pt1.Y + (3 * (pt2.Y - pt0.Y)) + pt3.Y)) / 6

            ' Cal Interpolated Pts.
            For i As Short = 0 To MaxVerts
                ReDim Preserve sPoints(sCount)
                ' Each segment is sampled MaxVerts + 1 times over t = 0 to 1. For example,
                ' MaxVerts = 3 gives t = 0, 1/3, 2/3 and 1 for each of the seven values of j.
                t = i / MaxVerts
                sPoints(sCount).X = ((((x3 * t) + x2) * t + x1) * t) + x0
                sPoints(sCount).Y = ((((y3 * t) + y2) * t + y1) * t) + y0
                ' sCount advances only when the new sample differs from the previous one, so a
                ' repeated sample is overwritten by the next one.
                If sCount = 0 Then
                    sCount = sCount + 1
                ElseIf sPoints(sCount).X <> sPoints(sCount - 1).X Or sPoints(sCount).Y <> sPoints(sCount - 1).Y Then
                    sCount = sCount + 1
                End If
            Next i

            ' End Cal Interpolated Pts.
        Next j

        ' The array is trimmed to the kept samples, and the last one is forced onto the final
        ' control vertex.
        ReDim Preserve sPoints(sCount - 1)
        sPoints(sCount - 1) = MySPline.Vertex(MaxVerts)

    End Sub
End Class

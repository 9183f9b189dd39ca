' Turns curve definitions into polyline points held in 1-based X, Y and Z arrays. GetBezierPoints
' and GetCBSplinePoints pass 1-based control points to prgSxd4.CulbeVertices, taking X from column
' 1 and Y from column 2 of CtrlPoints. GetSplinePoints evaluates a cubic B-spline itself through
' DrawNURBS, which samples each knot span with NURBS_3 and the recursive basis function NF. Each
' public function can repeat the first point at the end when bClosed is set. Each returns the
' index of the last point written, or 0 when there are no control points.
Option Strict Off
Option Explicit On
Public Class cSPLine

    ''' <summary>
    ''' Point with X, Y and z. GetSplinePoints also uses it to hold each knot value, in X alone.
    ''' </summary>
    Private Structure CadPoint
        Dim X As Single
        Dim Y As Single
        Dim z As Single
    End Structure

    ''' <summary>
    ''' Takes control points four at a time (1 to 4, 5 to 8, and so on), hands each full group to
    ''' prgSxd4.CulbeVertices and appends the points it returns after those already stored. A
    ''' trailing group of fewer than four is skipped, so 10 control points give two groups and
    ''' points 9 and 10 add nothing. A group for which CulbeVertices returns False also adds
    ''' nothing.
    ''' </summary>
    Public Function GetBezierPoints( _
            ByRef NumOfCtrlPoints As Integer, _
            ByRef CtrlPoints(,) As Single, _
            ByRef z As Single, _
            ByRef BspntsX() As Single, _
            ByRef BspntsY() As Single, _
            ByRef BspntsZ() As Single, _
            ByRef bClosed As Boolean, _
            ByVal avIndex As Integer) _
        As Integer

        ' Purpose: Split bezier factor into simple line segment

        Dim i As Integer
        Dim CtrlX() As Single
        Dim CtrlY() As Single
        Dim k As Integer
        Dim indCount As Integer
        Dim startInd As Integer
        Dim BezXArray() As Single               ' X-coord of generated bezier pnts
        Dim BezYArray() As Single               ' Y-coord of generated bezier pnts
        Dim BezZArray() As Single               ' Z-coord of generated bezier pnts
        Dim BezXPts As Integer                  ' Number of bezier points generated
        Dim BezYPts As Integer

        ' With no control points the function returns 0 and leaves the output arrays as passed.
        If NumOfCtrlPoints = 0 Then
            Exit Function
        End If

        startInd = 0
        indCount = 0
        BezXPts = 0
        ReDim BspntsX(0)
        ReDim BspntsY(0)
        ReDim BspntsZ(0)

        For i = 1 To NumOfCtrlPoints Step 4

            If i + 3 <= NumOfCtrlPoints Then
                ReDim CtrlX(4)
                ReDim CtrlY(4)
                For k = 1 To 4
                    indCount = indCount + 1
                    CtrlX(k) = CtrlPoints(indCount, 1)
                    CtrlY(k) = CtrlPoints(indCount, 2)
                Next k
                If prgSxd4.CulbeVertices(CyrazoPolylineType.Bezier_pt, CtrlX, CtrlY, BezXArray, BezYArray, BezZArray, avIndex) Then
                    ' startInd is the last filled index, so a group returning BezXPts points fills
                    ' startInd+1 to startInd+BezXPts. With 21 points stored and 20 returned, that
                    ' is indexes 22 to 41. Each point takes the z argument.
                    startInd = LibGen.UboundSngX(BspntsX)
                    BezXPts = LibGen.UboundSngX(BezXArray)
                    ReDim Preserve BspntsX(startInd + BezXPts)
                    ReDim Preserve BspntsY(startInd + BezXPts)
                    ReDim Preserve BspntsZ(startInd + BezXPts)

                    For BezYPts = 1 To BezXPts
                        BspntsX(startInd + BezYPts) = BezXArray(BezYPts)
                        BspntsY(startInd + BezYPts) = BezYArray(BezYPts)
                        BspntsZ(startInd + BezYPts) = z

                    Next BezYPts
                End If
            End If
        Next i

        ' Closing appends a copy of point 1 after the last point, so the polyline ends where it
        ' starts.
        If bClosed Then
            startInd = LibGen.UboundSngX(BspntsX)
            ReDim Preserve BspntsX(startInd + 1)
            ReDim Preserve BspntsY(startInd + 1)
            ReDim Preserve BspntsZ(startInd + 1)
            BspntsX(startInd + 1) = BspntsX(1)
            BspntsY(startInd + 1) = BspntsY(1)
            BspntsZ(startInd + 1) = z
        End If

        GetBezierPoints = LibGen.UboundSngX(BspntsX)

    End Function

    ''' <summary>
    ''' Passes all control points at once to prgSxd4.CulbeVertices, which writes the curve straight
    ''' into the output arrays. When it returns False, the function returns 0 and adds no closing
    ''' point.
    ''' </summary>
    Public Function GetCBSplinePoints( _
            ByRef Degree As Short, _
            ByRef NumOfKnots As Integer, _
            ByRef Knots() As Single, _
            ByRef NumOfCtrlPoints As Integer, _
            ByRef CtrlPoints(,) As Single, _
            ByRef z As Single, _
            ByRef BspntsX() As Single, _
            ByRef BspntsY() As Single, _
            ByRef BspntsZ() As Single, _
            ByRef bClosed As Boolean, _
            ByVal mIndex As Integer) _
        As Integer

        ' Purpose: Split a CB-Spline factor into simple line segment

        Dim i As Integer
        Dim CtrlX() As Single
        Dim CtrlY() As Single
        Dim startInd As Integer

        If NumOfCtrlPoints = 0 Then
            Exit Function
        End If

        ReDim CtrlX(NumOfCtrlPoints)
        ReDim CtrlY(NumOfCtrlPoints)
        For i = 1 To NumOfCtrlPoints
            CtrlX(i) = CtrlPoints(i, 1)
            CtrlY(i) = CtrlPoints(i, 2)
        Next i

        If prgSxd4.CulbeVertices(CyrazoPolylineType.CBSpline_pt, CtrlX, CtrlY, BspntsX, BspntsY, BspntsZ, mIndex) Then

            If bClosed Then
                startInd = LibGen.UboundSngX(BspntsX)
                ReDim Preserve BspntsX(startInd + 1)
                ReDim Preserve BspntsY(startInd + 1)
                ReDim Preserve BspntsZ(startInd + 1)
                BspntsX(startInd + 1) = BspntsX(1)
                BspntsY(startInd + 1) = BspntsY(1)
                BspntsZ(startInd + 1) = z
            End If

            GetCBSplinePoints = LibGen.UboundSngX(BspntsX)
        End If

    End Function

    ''' <summary>
    ''' Control points go into a 0-based CadPoint array with z left at 0 by ReDim, so every Z copied
    ''' out is 0. Knots go into the X field of a second array. DrawNURBS reads knots up to index
    ''' NumOfCtrlPoints+3, so NumOfKnots must be at least NumOfCtrlPoints+4, for example eight knots
    ''' for four control points.
    ''' </summary>
    Public Function GetSplinePoints( _
            ByRef Degree As Short, _
            ByRef NumOfKnots As Integer, _
            ByRef Knots() As Single, _
            ByRef NumOfCtrlPoints As Integer, _
            ByRef CtrlPoints(,) As Single, _
            ByRef z As Single, _
            ByRef BspntsX() As Single, _
            ByRef BspntsY() As Single, _
            ByRef BspntsZ() As Single, _
            ByRef bClosed As Boolean) _
        As Integer

        ' Purpose: Split a Spline factor into simple line segment

        Dim i As Short
        Dim j As Integer
        Dim NumberOfVertices As Integer
        Dim BezObjPts() As CadPoint
        Dim KnotArr() As CadPoint
        Dim ResPoints() As CadPoint

        If NumOfCtrlPoints = 0 Then
            GoTo PolylineExit
        End If

        NumberOfVertices = NumOfCtrlPoints
        ReDim BezObjPts(NumberOfVertices - 1)
        For i = 1 To NumOfCtrlPoints
            BezObjPts(i - 1).X = CtrlPoints(i, 1)
            BezObjPts(i - 1).Y = CtrlPoints(i, 2)
        Next i

        ReDim KnotArr(NumOfKnots - 1)
        For i = 1 To NumOfKnots
            KnotArr(i - 1).X = Knots(i)
        Next i

        ' j counts the points in the 0-based ResPoints. Point i-1 goes to slot i, so slot 0 of the
        ' outputs stays unused.
        j = DrawNURBS(BezObjPts, KnotArr, NumberOfVertices, ResPoints)

        ReDim BspntsX(j)
        ReDim BspntsY(j)
        ReDim BspntsZ(j)
        For i = 1 To j
            BspntsX(i) = ResPoints(i - 1).X
            BspntsY(i) = ResPoints(i - 1).Y
            BspntsZ(i) = ResPoints(i - 1).z
        Next i

        If bClosed Then
            j = j + 1
            ReDim Preserve BspntsX(j)
            ReDim Preserve BspntsY(j)
            ReDim Preserve BspntsZ(j)
            BspntsX(j) = BspntsX(1)
            BspntsY(j) = BspntsY(1)
            BspntsZ(j) = BspntsZ(1)
        End If

PolylineExit:
        GetSplinePoints = j

    End Function

    Private Function NF(ByRef n As Integer, ByRef I As Integer, ByRef t As Single, ByRef Knot() As CadPoint) As Single
        Dim NF1 As Single
        Dim NF2 As Single
        Dim c1 As Single
        Dim C2 As Single
        If n = 0 Then
            If Knot(I).X <= t And t < Knot(I + 1).X Then
                NF = 1.0#
            Else
                NF = 0
            End If
        Else
            c1 = Knot(I + n).X - Knot(I).X
            C2 = t - Knot(I).X
            NF1 = C2 * NF(n - 1, I, t, Knot)
            If c1 = 0.0# Then
                NF1 = 0.0#
            Else
                NF1 = NF1 / c1
            End If
            c1 = Knot(I + n + 1).X - Knot(I + 1).X
            C2 = Knot(I + n + 1).X - t
            NF2 = C2 * NF(n - 1, I + 1, t, Knot)
            If c1 = 0.0# Then
                NF2 = 0.0#
            Else
                NF2 = NF2 / c1
            End If
            NF = NF1 + NF2
        End If
    End Function

    ''' <summary>
    ''' Point on knot span J of a cubic curve: control points J-3 to J, each scaled by its degree-3
    ''' basis value at t and summed with no weights. Reads knots J-3 to J+4.
    ''' </summary>
    Private Function NURBS_3(ByRef DP() As CadPoint, ByRef Knot() As CadPoint, ByRef J As Integer, ByRef t As Single) As CadPoint
        Dim I As Integer
        Dim Pt As CadPoint
        Dim C2 As Single

        Pt.X = 0
        Pt.Y = 0
        Pt.z = 0

        For I = J - 3 To J
            C2 = NF(3, I, t, Knot)
            Pt.X = Pt.X + DP(I).X * C2
            Pt.Y = Pt.Y + DP(I).Y * C2
            Pt.z = Pt.z + DP(I).z * C2
        Next I

        NURBS_3 = Pt

    End Function

    ''' <summary>
    ''' Returns the number of points in ResP, which is one more than its upper index. The points are
    ''' the first control point, then samples over spans 3 to Count-1, then the last control point.
    ''' With fewer than four control points no span is sampled, and only the two end points are
    ''' returned.
    ''' </summary>
    Private Function DrawNURBS(ByRef DP() As CadPoint, _
            ByRef Knot() As CadPoint, ByVal Count As Integer, _
            ByRef ResP() As CadPoint) _
        As Integer

        Dim C1 As Single
        Dim sStep As Single
        Dim I As Integer
        Dim Pt As CadPoint
        Dim Points As Integer

        Pt.X = DP(0).X
        Pt.Y = DP(0).Y
        Pt.z = DP(0).z

        Points = 0
        ReDim ResP(Points)
        ResP(Points).X = Pt.X
        ResP(Points).Y = Pt.Y
        ResP(Points).z = Pt.z

        For I = 3 To Count - 1
            C1 = Knot(I).X
            ' Spans of length 1 or less step by a tenth of their length, and longer ones by 1. So
            ' a span from 2 to 2.5 steps by 0.05, and one from 0 to 3 is sampled at 0, 1 and 2. A
            ' zero-length span is skipped because the loop test fails at once, so its step of 0
            ' never repeats.
            If Knot(I + 1).X - Knot(I).X <= 1 Then sStep = (Knot(I + 1).X - Knot(I).X) / 10 Else sStep = 1
            Do While C1 < Knot(I + 1).X
                Pt = NURBS_3(DP, Knot, I, C1)
                Points = Points + 1
                ReDim Preserve ResP(Points)
                ResP(Points).X = Pt.X
                ResP(Points).Y = Pt.Y
                ResP(Points).z = Pt.z
                C1 = C1 + sStep
            Loop
        Next I

        Pt.X = DP(Count - 1).X
        Pt.Y = DP(Count - 1).Y
        Pt.z = DP(Count - 1).z
        Points = Points + 1
        ReDim Preserve ResP(Points)
        ResP(Points).X = Pt.X
        ResP(Points).Y = Pt.Y
        ResP(Points).z = Pt.z

        DrawNURBS = Points + 1

    End Function

End Class

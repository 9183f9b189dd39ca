' Tests the Cyrazo engine with xUnit. They cover matrix transforms and polygon geometry in
' cCyrazoMath, ellipse and circle intersections, NURBS sampling, the LibMath record helpers, SVG
' transform, colour and length parsing, the binary stream stores, and cCyrazo controls hosted on a
' shown Windows Forms form. Arr builds the 1-based arrays the engine expects, and AssertMaps runs
' a point through a matrix and checks the result. SaveThenLoad writes a store to a temporary file
' and reads it back into another store. Classes in the "Engine globals" collection run one after
' another, and tests that change shared globals, the culture or the current folder restore them in
' Finally blocks.
Imports Cyrazo
Imports Cyrazo.avMath

' Rules of the Cyrazo engine that run without Windows DLLs. Vertex arrays and matrices are 1-based.

Public Class CyrazoMathTests
    ''' <summary>
    ''' xUnit builds a new class instance for each Fact, so every test gets its own cCyrazoMath.
    ''' </summary>
    Private ReadOnly m As New cCyrazoMath()

    ''' <summary>
    ''' Turns values into an array whose index 0 is unused, so Arr(2, 1) gives {0, 2, 1} with the
    ''' values at indices 1 and 2.
    ''' </summary>
    Private Shared Function Arr(ParamArray v() As Single) As Single()
        ' The upper bound v.Length makes room for one slot more than the values, and that slot is
        ' index 0.
        Dim a(v.Length) As Single
        v.CopyTo(a, 1)
        Return a
    End Function

    ''' <summary>
    ''' Transform2xy changes x and y in place, so the asserts read the mapped point; precision 3
    ''' compares to three decimals.
    ''' </summary>
    Private Sub AssertMaps(mat(,) As Single, x As Single, y As Single, xe As Single, ye As Single)
        m.Transform2xy(x, y, mat)
        Assert.Equal(xe, x, 3)
        Assert.Equal(ye, y, 3)
    End Sub

    <Fact>
    Public Sub MoveRotateAndScaleKeepTheirPivotAndChainLeftFirst()
        Dim mv(3, 3), rot(3, 3), sc(3, 3) As Single
        Dim done As Short
        ' A move by (5, 7) takes (1, 2) to (6, 9).
        m.Move2dMat(5, 7, done, mv)
        AssertMaps(mv, 1, 2, 6, 9)
        ' A 90 degree turn about (1, 0) takes (2, 0), which is 1 right of the pivot, to 1 above
        ' it, (1, 1); the pivot itself stays put.
        m.Rot2dMat(90, 1, 0, done, rot)
        AssertMaps(rot, 2, 0, 1, 1)
        AssertMaps(rot, 1, 0, 1, 0)
        ' Scaling by 2 about (1, 1) doubles the offset (2, 0) of (3, 1) to (4, 0), which gives (5,
        ' 1).
        m.Scale2dMat(2, 2, 1, 1, done, sc)
        AssertMaps(sc, 3, 1, 5, 1)
        ' Row vector times matrix: the left operand acts first (rotate, then move).
        done = 0
        m.MATmul(rot, mv, done)
        m.MATputRes(rot, done)
        Assert.Equal(1S, done)
        ' (2, 0) is first turned to (1, 1) and then moved by (5, 7), ending at (6, 8). The
        ' opposite order would give (-7, 6).
        AssertMaps(rot, 2, 0, 6, 8)
        ' The two vertices are (2, 0) and (1, 0), with index 0 left unused.
        Dim xV = Arr(2, 1), yV = Arr(0, 0)
        Assert.True(m.TransformVertices(rot, xV, yV))
        ' The second vertex is the pivot, so only the move acts on it and it ends at (6, 7).
        Assert.Equal(6, xV(1), 3) : Assert.Equal(6, xV(2), 3) : Assert.Equal(8, yV(1), 3) : Assert.Equal(7, yV(2), 3)
    End Sub

    <Fact>
    Public Sub SizeMismatchDisablesTheChainAndLeavesThePoint()
        ' The bounds 4 and 3 give a 4 by 4 and a 3 by 3 working matrix, since index 0 is unused.
        Dim big(4, 4) As Single, mv(3, 3) As Single
        Dim done As Short
        m.MATidn(big)
        ' An identity of any size leaves the point unchanged.
        AssertMaps(big, 3, 4, 3, 4)
        m.Move2dMat(1, 1, done, mv)
        ' Multiplying matrices of different sizes sets the flag to -1.
        m.MATmul(mv, big, done)
        Assert.Equal(-1S, done)
        ' With the flag at -1, later MATmul and MATputRes calls leave mv alone. It still maps (0,
        ' 0) to (1, 1), where a squared move would give (2, 2).
        m.MATmul(mv, mv, done)
        m.MATputRes(mv, done)
        AssertMaps(mv, 0, 0, 1, 1)
    End Sub

    <Fact>
    Public Sub MirrorAboutSlopedHorizontalAndVerticalLines()
        Dim mat(3, 3) As Single
        Dim done As Short
        ' The line through (0, 0) and (1, 1) is y = x, so (2, 0) swaps to (0, 2).
        Assert.True(m.Mirror2dMat(0, 0, 1, 1, done, mat))
        AssertMaps(mat, 2, 0, 0, 2)
        ' Mirroring about the horizontal line y = 1 takes y = 3 to 1 - (3 - 1) = -1.
        Assert.True(m.Mirror2dMat(0, 1, 5, 1, done, mat))
        AssertMaps(mat, 0, 3, 0, -1)
        ' Mirroring about the vertical line x = 1 takes x = 3 to -1.
        Assert.True(m.Mirror2dMat(1, 0, 1, 5, done, mat))
        AssertMaps(mat, 3, 0, -1, 0)
        ' Two equal points define no line, so no mirror is built.
        Assert.False(m.Mirror2dMat(2, 2, 2, 2, done, mat))
    End Sub

    <Fact>
    Public Sub InverseUndoesATransformRefusesNonSquareAndAngleReadsBack()
        Dim mat(3, 3) As Single, inv(3, 3) As Single
        Dim done As Short
        m.Rot2dMat(30, 2, 3, done, mat)
        ' With row vectors the third row holds the translation, so this adds 4 to the x shift
        ' after the 30 degree turn about (2, 3).
        mat(3, 1) += 4
        ' Clone gives a separate array to invert, so mat keeps the forward transform.
        inv = CType(mat.Clone(), Single(,))
        Assert.True(m.InvertMatrix(inv))
        Dim x As Single = 7, y As Single = -2
        m.Transform2xy(x, y, mat)
        ' The inverse brings the transformed point back to (7, -2).
        AssertMaps(inv, x, y, 7, -2)
        ' Bounds 2 and 3 give a non-square matrix. It is refused, and the check at 85 shows it is
        ' left as it was.
        Dim rect(2, 3) As Single
        rect(1, 1) = 5
        Assert.False(m.InvertMatrix(rect))
        Assert.Equal(5.0F, rect(1, 1))
        ' The rotation angle reads back as 30 even with the added shift.
        Assert.Equal(30, m.GetTransformationAngle(mat), 2)
    End Sub

    <Fact>
    Public Sub PolygonAreaCentrePerimeterAndContainment()
        ' A 4 by 4 square whose last vertex repeats the first. The closing edge has zero length,
        ' so the perimeter is 4 × 4 = 16 and is not counted twice.
        Dim xV = Arr(0, 4, 4, 0, 0), yV = Arr(0, 0, 4, 4, 0)
        Dim a, p, xc, yc As Single
        Assert.True(m.VerticesArea(xV, yV, a))
        Assert.Equal(16, a, 3)
        Assert.True(m.VerticesPerimeter(xV, yV, p))
        Assert.Equal(16, p, 3)
        Assert.True(m.VerticesCenter(xV, yV, xc, yc))
        Assert.Equal(2, xc, 3) : Assert.Equal(2, yc, 3)
        Assert.True(m.PointInVertices(2, 2, xV, yV))
        Assert.False(m.PointInVertices(5, 2, xV, yV))
        ' The x and y arrays have different lengths, so no area is given.
        Assert.False(m.VerticesArea(xV, Arr(0, 0), a))
        Assert.False(m.CrossVertices(xV, yV))
        ' Vertices in the order (0,0), (4,4), (0,4), (4,0) form a bow-tie whose edges cross.
        Assert.True(m.CrossVertices(Arr(0, 4, 0, 4, 0), Arr(0, 4, 4, 0, 0)))
    End Sub

    <Fact>
    Public Sub ComparePolygonsTellsInsideOutsideCrossingAndContact()
        Dim xM = Arr(0, 4, 4, 0, 0), yM = Arr(0, 0, 4, 4, 0)
        Dim r As cCyrazoMath.CyrazoPolygonsComp
        ' The master is the square 0..4 by 0..4; the unit square at 1..2 lies fully inside it.
        Assert.True(m.ComparePolygons(xM, yM, Arr(1, 2, 2, 1, 1), Arr(1, 1, 2, 2, 1), r))
        Assert.Equal(cCyrazoMath.CyrazoPolygonsComp.In_p, r)
        Assert.True(m.ComparePolygons(xM, yM, Arr(10, 12, 12, 10, 10), Arr(10, 10, 12, 12, 10), r))
        Assert.Equal(cCyrazoMath.CyrazoPolygonsComp.Out_p, r)
        ' The square 2..6 by 1..3 passes through the master's right edge at x = 4.
        Assert.True(m.ComparePolygons(xM, yM, Arr(2, 6, 6, 2, 2), Arr(1, 1, 3, 3, 1), r))
        Assert.Equal(cCyrazoMath.CyrazoPolygonsComp.Cross_p, r)
        Assert.True(m.ComparePolygons(xM, yM, Arr(4, 6, 6, 4, 4), Arr(10, 10, 12, 12, 10), r))
        Assert.Equal(cCyrazoMath.CyrazoPolygonsComp.ExtContact_p, r)
    End Sub

    <Fact>
    Public Sub LinesMeetOnBothSegmentsOutsideOrNever()
        Dim xn, yn As Single
        Dim dne As Short
        ' The two diagonals meet at (2, 2), which lies on both segments, so dne is 2.
        Assert.True(m.InterSectLines(0, 0, 4, 4, 0, 4, 4, 0, xn, yn, dne))
        Assert.Equal(2S, dne) : Assert.Equal(2, xn, 4) : Assert.Equal(2, yn, 4)
        ' The extended line of (0,0)-(1,1) still meets the other segment at (2, 2), but outside
        ' its own segment, so dne is 1.
        Assert.True(m.InterSectLines(0, 0, 1, 1, 0, 4, 4, 0, xn, yn, dne))
        Assert.Equal(1S, dne) : Assert.Equal(2, xn, 4)
        ' Parallel horizontal lines never meet: the result is False and dne is 0.
        Assert.False(m.InterSectLines(0, 0, 4, 0, 0, 1, 4, 1, xn, yn, dne))
        Assert.Equal(0S, dne)
    End Sub

    <Fact>
    Public Sub CircleThroughThreePointsNeedsThemApart()
        Dim xc, yc, r As Single
        ' The angle at the origin is a right angle, so the centre is the midpoint of the
        ' hypotenuse (2,0)-(0,2), (1, 1), and r = √2 ≈ 1.4142.
        Assert.True(m.CircleFromThreePoints(0, 0, 2, 0, 0, 2, xc, yc, r))
        Assert.Equal(1, xc, 3) : Assert.Equal(1, yc, 3) : Assert.Equal(1.4142, r, 3)
        ' The same kind of triangle with its points in another order gives the same centre.
        Assert.True(m.CircleFromThreePoints(0, 0, 0, 2, 2, 2, xc, yc, r))
        Assert.Equal(1, xc, 3) : Assert.Equal(1, yc, 3)
        ' Collinear points and a repeated point (140) define no circle.
        Assert.False(m.CircleFromThreePoints(0, 0, 1, 1, 2, 2, xc, yc, r))
        Assert.False(m.CircleFromThreePoints(0, 0, 0, 0, 2, 2, xc, yc, r))
    End Sub

    <Fact>
    Public Sub ClipLineCutsToTheBoxOrRejects()
        Dim x1 As Single = -5, y1 As Single = 5, x2 As Single = 15, y2 As Single = 5
        ' The box corners come in either order. The horizontal line y = 5 is cut in place from
        ' -5..15 to 0..10.
        Assert.True(m.ClipLine(10, 10, 0, 0, x1, y1, x2, y2))
        Assert.Equal(0, x1, 4) : Assert.Equal(10, x2, 4) : Assert.Equal(5, y2, 4)
        ' ClipLine wrote the clipped ends back, so the segment is reset before the next call.
        x1 = -5 : y1 = 5 : x2 = 15 : y2 = 5
        Assert.False(m.ClipLine(0, 0, 10, 10, x1, y1, x2, y2, True))
        ' The segment from (20,0) to (30,10) lies wholly right of the box, so it is rejected.
        x1 = 20 : y1 = 0 : x2 = 30 : y2 = 10
        Assert.False(m.ClipLine(0, 0, 10, 10, x1, y1, x2, y2))
    End Sub
End Class

Public Class GeometryTests
    <Fact>
    Public Sub LineCrossesEllipseTwiceAndSegmentFilterDropsOffLinePoints()
        Dim g As New cGeometry()
        Dim xr(), yr() As Single
        ' The x half-axis of the ellipse is 5 and its y half-axis is 3, so the horizontal line
        ' through its centre meets it at x = ±5. The order of the two points is not fixed, so only
        ' |x| and their symmetry are checked.
        Assert.Equal(2S, g.LineToEllipseIntersection(-10, 0, 10, 0, 0, 0, 5, 3, 0, True, xr, yr))
        Assert.Equal(5, Math.Abs(xr(1)), 2) : Assert.Equal(-xr(1), xr(2), 2) : Assert.Equal(0, yr(1), 2)
        ' With the segment filter on, the segment from 0 to 10 keeps only x = 5. With it off
        ' (164), both points of the full line come back.
        Assert.Equal(1S, g.LineToEllipseIntersection(0, 0, 10, 0, 0, 0, 5, 3, 0, True, xr, yr))
        Assert.Equal(5, xr(1), 2)
        Assert.Equal(2S, g.LineToEllipseIntersection(0, 0, 10, 0, 0, 0, 5, 3, 0, False, xr, yr))
        ' The line y = 9 lies above the y half-axis of 3, so there is no crossing.
        Assert.Equal(0S, g.LineToEllipseIntersection(-10, 9, 10, 9, 0, 0, 5, 3, 0, False, xr, yr))
    End Sub

    <Fact>
    Public Sub TwoCirclesMeetAtTheirCommonChord()
        Dim g As New cGeometry()
        Dim xr(), yr() As Single
        ' Two circles of radius 5 centred 6 apart meet on the chord x = 3 at y = ±4, since 3² + 4²
        ' = 25.
        Assert.Equal(2S, g.EllipseToEllipseIntersection(0, 0, 5, 5, 0, 6, 0, 5, 5, 0, xr, yr))
        Assert.Equal(3, xr(1), 2) : Assert.Equal(3, xr(2), 2)
        Assert.Equal(0, yr(1) + yr(2), 2) : Assert.Equal(4, Math.Abs(yr(1)), 2)
    End Sub
End Class

Public Class Hide3DTests
    ' The 3D view's text cells are 8 by 8 pixels whatever screen mode its command file names.
    <Fact>
    Public Sub TextCellIsAPixelBoxInEveryScreenMode()
        ' screenmode is a shared global, so it is saved here and restored in Finally.
        Dim saved As Short = av3D.prgGlobals.screenmode
        Try
            For Each mode As Short In {0S, 12S}
                av3D.prgGlobals.screenmode = mode
                Dim gx1, gy1, gx2, gy2 As Short
                ' Cell column 3, row 2 maps to x (3-1)×8 = 16 .. 16+7 = 23 and y 8..15 in both
                ' modes, so cells are 1-based and 8 pixels square.
                av3D.prg3D.textgraphics(3, 2, gx1, gy1, gx2, gy2)
                Assert.Equal({16S, 8S, 23S, 15S}, {gx1, gy1, gx2, gy2})
            Next
        Finally
            av3D.prgGlobals.screenmode = saved
        End Try
    End Sub
End Class

Public Class SplineTests
    <Fact>
    Public Sub NurbsRunsFromFirstToLastControlPointAndClosesOnRequest()
        Dim s As New cSPLine()
        ' The control points are (0,0), (0,4), (4,4), (4,0), with column 1 for x and column 2 for
        ' y.
        Dim ctrl(4, 2) As Single
        ctrl(2, 2) = 4 : ctrl(3, 1) = 4 : ctrl(3, 2) = 4 : ctrl(4, 1) = 4
        ' Index 0 is unused, which leaves the clamped cubic knots 0,0,0,0,4,4,4,4. The curve is
        ' therefore one Bézier span and runs from the first control point to the last.
        Dim knots() As Single = {0, 0, 0, 0, 0, 4, 4, 4, 4}
        Dim x(), y(), z() As Single
        Assert.Equal(6, s.GetSplinePoints(3, 8, knots, 4, ctrl, 0, x, y, z, False))
        Assert.Equal(0, x(1)) : Assert.Equal(0, y(1))
        ' At the middle of the span, x = (0 + 0 + 3·4 + 4)/8 = 2 and y = (0 + 3·4 + 3·4 + 0)/8 =
        ' 3.
        Assert.Equal(2, x(4), 3) : Assert.Equal(3, y(4), 3)
        Assert.Equal(4, x(6)) : Assert.Equal(0, y(6))
        ' Asking for a closed curve appends a seventh point equal to the first.
        Assert.Equal(7, s.GetSplinePoints(3, 8, knots, 4, ctrl, 0, x, y, z, True))
        Assert.Equal(x(1), x(7)) : Assert.Equal(y(1), y(7))
        ' With no control points there are no points.
        Assert.Equal(0, s.GetSplinePoints(3, 8, knots, 0, ctrl, 0, x, y, z, True))
    End Sub
End Class

Public Class RecordHelperTests
    <Fact>
    Public Sub UnsignedWordsAndNumberTextRoundTrip()
        ' Fnr reads a Short as an unsigned word, so -1 gives 65535, and Fni maps it back.
        Assert.Equal(65535.0F, LibMath.Fnr(-1S))
        Assert.Equal(-1S, LibMath.Fni(65535))
        Assert.Equal(1234S, LibMath.Fni(LibMath.Fnr(1234S)))
        Assert.Equal("0.5", LibMath.Fnst(0.5))
        Assert.Equal("12.25", LibMath.Fnst(12.25))
        Assert.Equal("-3", LibMath.Fnst(-3))
        ' Fnst writes zero as a single space, while Fnst0 writes it as "0".
        Assert.Equal(" ", LibMath.Fnst(0))
        Assert.Equal("0", LibMath.Fnst0(0))
        ' Text in exponent form is not read as a number: FnDEval gives 0 for it and FnVal gives
        ' -1, while plain decimal text reads normally.
        Assert.Equal(0.0F, LibMath.FnDEval("1E5"))
        Assert.Equal(-1.0F, LibMath.FnVal("1E5"))
        Assert.Equal(2.5F, LibMath.FnVal("2.5"))
    End Sub

    <Fact>
    Public Sub RoundingKeepsSignAndCeilingIgnoresNoise()
        Dim d As Double = 3.14159
        ' Strogil rounds the ByRef value to the given number of decimals. -2.7 becomes -3, so
        ' rounding is on the magnitude with the sign kept.
        LibMath.Strogil(d, 2)
        Assert.Equal(3.14, d, 6)
        d = -2.7
        LibMath.Strogil(d, 0)
        Assert.Equal(-3, d, 6)
        d = 2.1
        ' StrogUp raises 2.1 to the next whole number, 3.
        LibMath.StrogUp(d)
        Assert.Equal(3, d, 6)
        Assert.Equal(2.0F, LibMath.StrogUpS(1.5F))
        ' A value only a hair above 1 comes back unchanged rather than being raised to 2.
        Assert.Equal(1.0000005F, LibMath.StrogUpS(1.0000005F))
    End Sub

    <Fact>
    Public Sub StoredFlagSurvivesItsRandomNoise()
        ' The round trip is repeated because the stored integer carries noise that can differ from
        ' call to call; only the decoded flag must stay the same.
        For i = 1 To 50
            Assert.True(LibMath.IntegerToBoolean(LibMath.BooleanToInteger(True)))
            Assert.False(LibMath.IntegerToBoolean(LibMath.BooleanToInteger(False)))
        Next
    End Sub

    <Fact>
    Public Sub ClockwiseFollowsTheSignOfTheArea()
        ' Index 0 is unused. The points (0,0), (0,1), (1,1), (1,0) give a shoelace sum of 0 - 1 -
        ' 1 + 0 = -2, a negative area, so the polygon is clockwise.
        Dim cw() As Single = {0, 0, 0, 1, 1}, cwY() As Single = {0, 0, 1, 1, 0}
        Assert.True(LibMath.IsPolygonClockwise(cw, cwY))
        ' Swapping x and y mirrors the polygon, which reverses its turn.
        Assert.False(LibMath.IsPolygonClockwise(cwY, cw))
        ' A single vertex after index 0 has no area, so it is not clockwise.
        Assert.False(LibMath.IsPolygonClockwise(New Single() {0, 1}, New Single() {0, 1}))
    End Sub
End Class

Public Class SvgTests
    Private ReadOnly svg As New cSVG()

    <Fact>
    Public Sub TransformListsApplyInOrderWithYPointingUp()
        ' The cSVG finds its cCyrazoMath through avIndex, so a math object is put in a new global
        ' slot first.
        prgGlobals.IncMaxIndex()
        prgGlobals.oMath(prgGlobals.o_MaxIndex) = New cCyrazoMath()
        Dim r As New cSVG() With {.avIndex = prgGlobals.o_MaxIndex}
        ' Each tuple is a transform text, an input point and the expected point. The y axis points
        ' up, so the SVG y is flipped on the way in and on the way out. For the first tuple, (1,
        ' -1) is (1, 1) in SVG, scale gives (2, 2), translate gives (12, 22), and the flip gives
        ' (12, -22); the rightmost transform acts first.
        For Each c In {("translate(10,20) scale(2)", 1.0F, -1.0F, 12.0F, -22.0F), ("translate(10 , 20)", 0, 0, 10, -20), ("translate(5)", 1, 1, 6, 1),
                       ("rotate(90)", 1, 0, 0, -1), ("rotate(90 10 10)", 1, 0, 20, -1), ("skewX(45)", 0, -1, 1, -1), ("matrix(0,1,-1,0,5,6)", 1, 0, 5, -7)}
            ' The list starts from the identity each time, so each case is checked on its own.
            Dim mat(3, 3) As Single, x = c.Item2, y = c.Item3
            LibMath.MATidn(mat)
            Assert.True(r.AnalyzeTransform(c.Item1, mat), c.Item1)
            LibMath.Transform2xy(x, y, mat)
            Assert.Equal(c.Item4, x, 3) : Assert.Equal(c.Item5, y, 3)
        Next
        Dim m0(3, 3) As Single
        LibMath.MATidn(m0)
        ' An unknown function anywhere in the list makes the whole list fail.
        Assert.False(r.AnalyzeTransform("scale(1) foo(2)", m0))
    End Sub

    <Fact>
    Public Sub ColoursReadByNameHexOrRgbAndWriteBackByFirstName()
        Dim dodger = RGB(30, 144, 255)
        ' Names are trimmed and compared without case, and six-digit hex ignores case too.
        Assert.Equal(dodger, svg.lColorByName(" DodgerBlue "))
        Assert.Equal(dodger, svg.lColorByName("#1E90ff"))
        ' In three-digit hex each digit is doubled: f→ff = 255, 0→0, a→aa = 170.
        Assert.Equal(RGB(255, 0, 170), svg.lColorByName("#f0a"))
        Assert.Equal(RGB(10, 20, 30), svg.lColorByName("rgb(10, 20, 30)"))
        ' rgb() with two parts and five-digit hex are both rejected and give 0, while "none" gives
        ' -1.
        Assert.Equal(0, svg.lColorByName("rgb(1,2)"))
        Assert.Equal(0, svg.lColorByName("#12345"))
        Assert.Equal(-1, svg.lColorByName("none"))
        ' cyan and aqua have the same value, and it is written back as aqua.
        Assert.Equal("aqua", svg.sSVGColor(svg.lColorByName("cyan")))
        Assert.Equal("none", svg.sSVGColor(-1))
    End Sub

    <Fact>
    Public Sub LengthsConvertToCentimetresByUnit()
        ' Lengths come back in centimetres: 1 in = 2.54. A point is 1/72 in, so 12pt = 12 × 2.54 /
        ' 72 ≈ 0.42333, and 1pc is 12 points, the same.
        Assert.Equal(2.54, svg.SVGValX("1in"), 5)
        Assert.Equal(1, svg.SVGValX("10mm"), 5)
        Assert.Equal(3, svg.SVGValX(" 3cm "), 5)
        Assert.Equal(0.42333, svg.SVGValX("12pt"), 4)
        Assert.Equal(0.42333, svg.SVGValY("1pc"), 4)
        ' The ex unit is not converted, so the number comes back as given; empty text gives 0.
        Assert.Equal(7, svg.SVGValX("7ex"), 5)
        Assert.Equal(0, svg.SVGValX(""), 5)
    End Sub

    <Fact>
    Public Sub PatternStringReadsBackWhatWasWritten()
        ' The name is written with spaces around it and reads back trimmed as "p1".
        Dim s = modSVG.CreateSVGPatternHatchString(" p1 ", 2.5, -1, 10, 20, "<line x1='0' y1='0' x2='10' y2='10'/>")
        Dim name As String = Nothing, pat As String = Nothing
        Dim x, y, w, h As Single
        Assert.True(modSVG.ReadSVGPatternHatchString(s, name, x, y, w, h, pat))
        Assert.Equal("p1", name)
        Assert.Equal(2.5F, x) : Assert.Equal(-1.0F, y) : Assert.Equal(10.0F, w) : Assert.Equal(20.0F, h)
        Assert.Contains("<line", pat)
        ' Markup that is not a hatch pattern is not read.
        Assert.False(modSVG.ReadSVGPatternHatchString("<g/>", name, x, y, w, h, pat))
    End Sub

    <Fact>
    Public Sub XmlEscapesRoundTripAndAmpersandGoesLast()
        Dim raw = "a<b & 'c' ""d"" €>"
        ' Markup characters become named entities, and the non-ASCII euro sign becomes a numeric
        ' reference.
        Assert.Equal("a&lt;b &amp; &apos;c&apos; &quot;d&quot; &#8364;&gt;", modSVG.XmlString(raw))
        Dim doc As New Xml.XmlDocument()
        ' Parsing with XmlDocument shows the escaped text is well-formed and decodes to the raw
        ' text.
        doc.LoadXml("<t>" & modSVG.XmlString(raw) & "</t>")
        Assert.Equal(raw, doc.DocumentElement.InnerText)
        Assert.Equal(raw, modSVG.StringFromXML(modSVG.XmlString(raw)))
        ' &amp; is decoded last, so "&amp;lt;" becomes "&lt;" and not "<".
        Assert.Equal("&lt;", modSVG.StringFromXML("&amp;lt;"))
    End Sub
End Class

Public Class StoreTests
    ' Saves through one store and loads into a fresh one from the same binary file, as a drawing does.
    Private Shared Sub SaveThenLoad(save As Action(Of Short), load As Func(Of Short, Boolean))
        ' GetTempFileName creates an empty file, which is opened for writing and later for
        ' reading.
        Dim f = IO.Path.GetTempFileName()
        Dim n, e As Short
        ' Openf fills n with the file number that the save and load delegates write to and read
        ' from.
        LibFileIO.Openf(0, 1, f, n, e, 0)
        save(n)
        LibFileIO.Closef(n, e)
        LibFileIO.Openf(0, 0, f, n, e, 1)
        Assert.True(load(n))
        LibFileIO.Closef(n, e)
        ' The error code is checked once, after the final close.
        Assert.Equal(0S, e)
        IO.File.Delete(f)
    End Sub

    <Fact>
    Public Sub ByteBlocksReloadInSaveOrderUnderNewHandles()
        Dim a As New cByteStream(), b As New cByteStream()
        Assert.True(a.PushData(7, New Byte() {1, 2, 3}))
        Assert.True(a.PushData(3, New Byte() {9, 8}))
        ' A second push to handle 7 replaces its earlier block, so two items remain.
        Assert.True(a.PushData(7, New Byte() {4, 5, 6, 7}))
        Assert.Equal(2, a.MaxItems)
        ' Index 0 of the handle list is unused. Handles 3 and 7 are saved in that order and reload
        ' as 1 and 2, with 7 holding its latest data.
        SaveThenLoad(Sub(n) Assert.True(a.SaveData(n, New Integer() {0, 3, 7})), Function(n) b.LoadData(n))
        Dim v() As Byte = Nothing
        Assert.True(b.PopData(1, v)) : Assert.Equal(New Byte() {9, 8}, v)
        Assert.True(b.PopData(2, v)) : Assert.Equal(New Byte() {4, 5, 6, 7}, v)
        Assert.False(b.PopData(3, v))
        ' After a delete, that handle's data can no longer be popped.
        Assert.True(b.DeleteData(1))
        Assert.False(b.PopData(1, v))
    End Sub

    <Fact>
    Public Sub KeyAndBlockTextReloadInSaveOrderUnderNewHandles()
        Dim a As New cStrStream(), b As New cStrStream()
        Dim blk = ChrW(1) & "block"
        ' Handle 5 gets both a key and, from the text that starts with ChrW(1), a block. Handle 2
        ' gets only a key, so its block reads back empty (373).
        a.PushData(5, "Key Five") : a.PushData(5, blk) : a.PushData(2, "two")
        SaveThenLoad(Sub(n) Assert.True(a.SaveData(n, New Integer() {0, 5, 2})), Function(n) b.LoadData(n))
        Dim s As String = Nothing
        Assert.True(b.PopData(1, s)) : Assert.Equal("Key Five", s)
        Assert.True(b.PopBlockData(1, s)) : Assert.Equal(blk, s)
        Assert.True(b.PopData(2, s)) : Assert.Equal("two", s)
        Assert.True(b.PopBlockData(2, s)) : Assert.Equal("", s)
        Dim h() As Integer = Nothing
        ' The key lookup trims and ignores case, and returns a count with a 1-based handle array.
        Assert.Equal(1, b.GetHandlesByKey(" KEY FIVE ", h)) : Assert.Equal(1, h(1))
        Assert.Equal(1, b.FindHandlesArrByKey("five", h)) : Assert.Equal(0, b.FindHandlesArrByKey("fiv", h, True))
        ' Saving a list with no handles and loading it into b leaves b with no stream, so loading
        ' drops what b held before.
        SaveThenLoad(Sub(n) Assert.True(a.SaveData(n, New Integer() {0})), Function(n) b.LoadData(n))
        Assert.False(b.ExistStream())
    End Sub

    ' The coordinates of the polylines a list names, one of them twice and one left out, saved
    ' and then the blocks, as a drawing saves them: each listed polyline is written once, under a
    ' count that matches, so both load back.
    <Fact>
    Public Sub PolylineCoordinatesNamedTwiceSaveOnceAndTheBlocksAfterThemReload()
        Dim a As New cMemStream(), b As New cMemStream(), blk As New cMemStream(), blk2 As New cMemStream()
        a.PushData("P1", "0,0,10,0") : a.PushData("P2", "5,5,20,5") : a.PushData("P3", "1,1,2,2")
        blk.PushData("B1", "block")
        SaveThenLoad(Sub(n)
                         ' P1 is listed twice and P3 not at all. Each listed polyline is written
                         ' once, so the data matches the count read back.
                         Assert.True(a.SaveExistXPolylineData(n, New String() {"", "P1", "P2", "P1"}))
                         Assert.True(blk.SaveData(n))
                     End Sub, Function(n) b.LoadData(n) AndAlso blk2.LoadData(n))
        Dim v As Object = Nothing
        Assert.True(b.PopData("P1", v)) : Assert.Equal("0,0,10,0", v)
        Assert.True(b.PopData("P2", v)) : Assert.Equal("5,5,20,5", v)
        Assert.True(blk2.PopData("B1", v)) : Assert.Equal("block", v)
    End Sub

    ' A drawing's handle that has no block or key saved still takes its place, so the next
    ' handle's data reloads under its own new number.
    <Fact>
    Public Sub AHandleWithoutDataKeepsItsPlaceOnReload()
        Dim a As New cByteStream(), b As New cByteStream()
        Assert.True(a.PushData(7, New Byte() {4, 5, 6, 7}))
        SaveThenLoad(Sub(n) Assert.True(a.SaveData(n, New Integer() {0, 3, 7})), Function(n) b.LoadData(n))
        Dim v() As Byte = Nothing
        ' Handle 3 had no data but still takes new number 1, so handle 7 reloads as 2. The string
        ' store at 411 keeps the same order.
        Assert.False(b.PopData(1, v))
        Assert.True(b.PopData(2, v)) : Assert.Equal(New Byte() {4, 5, 6, 7}, v)
        Dim k As New cStrStream(), l As New cStrStream()
        k.PushData(7, "Seven")
        SaveThenLoad(Sub(n) Assert.True(k.SaveData(n, New Integer() {0, 3, 7})), Function(n) l.LoadData(n))
        Dim s As String = Nothing
        Assert.True(l.PopData(2, s)) : Assert.Equal("Seven", s)
    End Sub
End Class

''' <summary>
''' This collection name is shared with other classes that touch engine globals, so xUnit runs them
''' one after another.
''' </summary>
<Collection("Engine globals")>
Public Class CyrazoTextTests
    ' The text's type, content, angle and the centre of its border.
    Private Shared Function Placed(ByVal c As cCyrazo, ByVal h As Integer) As String
        Dim x1, y1, z1, x2, y2, z2, x, y, w, ht, a As Single, n As Integer
        ' GetBorder takes a 1-based handle list, so index 0 holds a placeholder.
        c.GetBorder({0, h}, x1, y1, z1, x2, y2, z2)
        c.GetTextGeometry(h, x, y, w, ht, a, n)
        ' The angle is formatted to two decimals and the border centre to one, so small float
        ' differences do not change the text.
        Return String.Format("{0} {1} angle {2:0.##} centre {3:0.0},{4:0.0}", c.GetCyrazoItemType(h), c.GetText(h), a, (x1 + x2) / 2, (y1 + y2) / 2)
    End Function

    <Fact>
    Public Sub AddTextCReturnsTheTextCentredOnThePoint()
        ' A GUID fragment gives a file name that does not collide with other runs.
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "TextC" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".AVX")
        Dim texts As New List(Of String)
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            ' The control sits on a shown form before StartCyrazo, as in each control test here.
            f.Show()
            Assert.True(c.StartCyrazo())
            texts.Add(Placed(c, c.Add_TextC("Centre", 30, 60, 0)))
            ' Turned by 90 degrees, the text still has its border centred on (30, 60), so the text
            ' is placed by its centre and not by a corner.
            texts.Add(Placed(c, c.Add_TextC("Turned", 30, 60, 0, Nothing, 2, 1, 90, -1, -1, -1, -1, False, False, False, False, -1)))
            Assert.True(c.SaveAs(sFile))
            Dim opened As New cCyrazo
            f.Controls.Add(opened)
            Assert.True(opened.StartCyrazo(sFile))
            Dim h() As Integer = Nothing
            ' GetAllHandlesArr returns the count and fills h from index 1.
            For i As Integer = 1 To opened.GetAllHandlesArr(h)
                texts.Add(Placed(opened, h(i)))
            Next
        End Using
        IO.File.Delete(sFile)
        ' The reopened drawing must describe the same two texts in the same order as when they
        ' were made.
        Assert.Equal({"Text_i Centre angle 0 centre 30.0,60.0", "Text_i Turned angle 90 centre 30.0,60.0"}, texts.Take(2).ToArray())
        Assert.Equal(texts.Take(2), texts.Skip(2))
    End Sub

    ' Text style -1 writes the text in the pen's font and at the pen's text scale.
    <Fact>
    Public Sub TextOfStyleMinusOneTakesThePenFontAndScale()
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            f.Show()
            Assert.True(c.StartCyrazo())
            c.PenFontNumber = 1
            c.PenFontScale = 2
            Dim hOne As Integer = c.Add_Text("Pen", 10, 20, 0)
            ' Direct_SxdText is reached through the private oModSxdC field by reflection.
            Dim m As cModSxd = GetType(cCyrazo).GetField("oModSxdC", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(c)
            Dim mat(3, 3) As Single
            ' An identity matrix with index 0 unused.
            mat(1, 1) = 1 : mat(2, 2) = 1 : mat(3, 3) = 1
            ' The style argument -1 comes after the matrix; the text "Pen" is the same as the
            ' first text, so only the pen font and scale differ.
            Dim hPen As Integer = m.Direct_SxdText("Pen" & Chr(13), 10, 50, 0, 1, 1, 0, mat, -1, 1, 1, 0, 0, Nothing)
            Dim x, y, w1, h1, w2, h2, a As Single, n As Integer
            Assert.True(c.GetTextGeometry(hOne, x, y, w1, h1, a, n))
            Assert.True(c.GetTextGeometry(hPen, x, y, w2, h2, a, n))
            ' The height must be positive so that the doubling checks cannot pass on zeros.
            Assert.True(h1 > 0)
            Assert.Equal(2 * h1, h2, 2)
            Assert.Equal(2 * w1, w2, 2)
        End Using
    End Sub
End Class

Public Class CyrazoControlTests
    ' A button drawn from a shape of fill type 9: its data, read back through the control, keeps
    ' the picture of each state, the highlighted one too.
    <Fact>
    Public Sub ButtonDataReadsBackWithThePictureOfEachState()
        ' The button's markup gives a picture for the normal, down and highlighted states.
        Dim p As String = "<button><name|b1><caption|Go><picture|n.bmp><DownPicture|d.bmp><HighlightedPicture|h.bmp></button>"
        Dim sData As String
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            f.Show()
            Assert.True(c.StartCyrazo())
            Dim h As Integer = c.Add_ShapeRectangle(0, 0, 40, 20, Nothing, 9, 1, 0, 0, p, 0, 0, -1, -1, -1, -1)
            ' The data is read while the control is alive and checked after the form is disposed.
            sData = c.CyrazoControlGetData(h, 1)
        End Using
        Assert.Contains("<picture|n.bmp>", sData)
        Assert.Contains("<DownPicture|d.bmp>", sData)
        Assert.Contains("<HighlightedPicture|h.bmp>", sData)
    End Sub
End Class

Public Class ComplexLineTypeTests
    ' A line of 95 units in the style DASHED at a style scale of 20 (dash 10, gap 5), drawn away
    ' from the origin: the six dashes that fit are centred on it, with an end piece of 5 at each end.
    <Fact>
    Public Sub DashesAreCentredWithEndPiecesOnALineAwayFromTheOrigin()
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            f.Show()
            Assert.True(c.StartCyrazo())
            Assert.True(c.SetCyrazoProperty(CyrazoProp.ComplexLineTypesSupport_p, True))
            Dim xs(), ys(), zs(), xe(), ye(), ze() As Single
            ' The line runs from (100,50) to (195,50), 95 units long. With the style's .5 and -.25
            ' scaled by 20, each dash is 10 and each gap is 5. Six dashes and five gaps take 85
            ' units, which leaves 10, split as 5 at each end.
            Dim n As Integer = ModComplexLineTypes.DrawComplexLineTypes(100, 50, 195, 50, 20, prgGlobals.oProp(prgGlobals.o_index).GetLineStyle(1), xs, ys, zs, xe, ye, ze, prgGlobals.o_index)
            Dim segs As New List(Of String)
            For i As Integer = 1 To n
                ' Pieces of near-zero length are dropped, and Min/Max orders each piece by x
                ' whatever its direction.
                If xe(i) - xs(i) > 0.01 Or xs(i) - xe(i) > 0.01 Then segs.Add(String.Format("{0:0.#}-{1:0.#}", Math.Min(xs(i), xe(i)), Math.Max(xs(i), xe(i))))
            Next
            ' Pieces are sorted by starting x, so the check does not depend on the order they were
            ' made in.
            segs.Sort(Function(a, b) Single.Parse(a.Split("-"c)(0)).CompareTo(Single.Parse(b.Split("-"c)(0))))
            Assert.Equal("100-105 105-115 120-130 135-145 150-160 165-175 180-190 190-195", String.Join(" ", segs))
        End Using
    End Sub

    ' A shape in the style, every 20 units of a 50-unit line: pen down, code 9 with the moves 10
    ' east and 10 north ended by (0,0), then one unit east. Each shape draws its three strokes.
    <Fact>
    Public Sub AShapeOfSeveralMovesDrawsEachStroke()
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            f.Show()
            Assert.True(c.StartCyrazo())
            Assert.True(c.SetCyrazoProperty(CyrazoProp.ComplexLineTypesSupport_p, True))
            Dim xs(), ys(), zs(), xe(), ye(), ze() As Single
            Dim n As Integer = ModComplexLineTypes.DrawComplexLineTypes(100, 50, 150, 50, 1, "SHP,[S| 1 9 10 0 0 10 0 0 16 0],-20", xs, ys, zs, xe, ye, ze, prgGlobals.o_index)
            Dim segs As New List(Of String)
            For i As Integer = 1 To n
                ' Only pieces with distinct ends are kept, and the string sort gives a fixed order
                ' to compare against.
                If xs(i) <> xe(i) Or ys(i) <> ye(i) Then segs.Add(String.Format("{0:0.#},{1:0.#}-{2:0.#},{3:0.#}", xs(i), ys(i), xe(i), ye(i)))
            Next
            segs.Sort()
            Assert.Equal("100,50-109.5,50 109.5,50-119.5,50 119.5,50-119.5,60 119.5,60-120.5,60 129.5,50-139.5,50 139.5,50-139.5,60 139.5,60-140.5,60 140.5,50-150,50", String.Join(" ", segs))
        End Using
    End Sub

    ' An AutoCAD .lin file whose first style is defined only with a text element, followed by a
    ' plain style: the first has no plain definition, so nothing is returned for it.
    <Fact>
    Public Sub ACADStyleWithOnlyAComplexDefinitionGivesNothingEvenWhenAPlainStyleFollows()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Lin" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".lin")
        IO.File.WriteAllText(sFile, "*GAS_LINE,Gas line ----GAS----" & vbCrLf & "A,.5,-.2,[""GAS"",STANDARD,S=.1,R=0.0,X=-0.1,Y=-.05],-.25" & vbCrLf &
                                    "*DASHED,Dashed __ __ __" & vbCrLf & "A,.5,-.25" & vbCrLf)
        Dim got As New List(Of String)
        Using c As New cCyrazo()
            ' The style name is matched without case, so "dashed" finds *DASHED. A plain style
            ' comes back as its name followed by its definition.
            got.Add(c.CreateACADLineStyleString(sFile, "GAS_LINE"))
            got.Add(c.CreateACADLineStyleString(sFile, "dashed"))
        End Using
        IO.File.Delete(sFile)
        Assert.Equal({Nothing, "DASHED,.5,-.25"}, got.ToArray())
    End Sub
End Class

<Collection("Engine globals")>
Public Class CyrazoOptionsTests
    ' The options XML as a drawing of the program writes it and the next drawing reads it back
    ' (frmCyrazo's start), for a user whose numbers take a decimal comma.
    <Fact>
    Public Sub OptionsXmlReadsBackTheAlignWidthAndCrossHairStyleUnderADecimalComma()
        ' The thread culture is saved, and the Finally block restores it before the properties are
        ' read back.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim got As New List(Of String)
        Using f As New Form()
            Dim c As New cCyrazo, opened As New cCyrazo
            f.Controls.Add(c) : f.Controls.Add(opened)
            f.Show()
            Assert.True(c.StartCyrazo()) : Assert.True(opened.StartCyrazo())
            Try
                ' Under de-DE the decimal separator is a comma, so 0.5 must survive both the save
                ' and the load.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                c.SetCyrazoProperty(CyrazoProp.TextAlignWidth_p, 0.5F)
                c.SetCyrazoProperty(CyrazoProp.CrossHairStyle_p, 2)
                ' LoadCyrazoPropertiesFromXML reports success as True, recorded as the first
                ' entry.
                got.Add(CStr(opened.LoadCyrazoPropertiesFromXML(c.SaveCyrazoPropertiesToXML())))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            got.Add(CStr(opened.GetCyrazoProperty(CyrazoProp.TextAlignWidth_p)))
            got.Add(CStr(opened.GetCyrazoProperty(CyrazoProp.CrossHairStyle_p)))
        End Using
        Assert.Equal({"True", "0.5", "2"}, got.ToArray())
    End Sub
End Class

<Collection("Engine globals")>
Public Class HelpListTests
    ' A list run (eid 2) of the help editor: the item given in its box on OK is written to
    ' command.tmp in the current folder, for the engine to run.
    <Fact>
    Public Sub ListModeWritesTheItemGivenOnOkToCommandTmp()
        ' A fresh folder per run keeps the option and command files apart from other runs.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "HelpList-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim sParam As String = IO.Path.Combine(dir, "n_help.tmp"), here As String = Environment.CurrentDirectory
        IO.File.WriteAllText(IO.Path.Combine(dir, "c_list" & LibMath.Fnsti(1) & ".opt"), "2,20" & vbCrLf & "LINE" & vbCrLf & "CIRCLE" & vbCrLf)
        ' The parameter line gives the folder with a trailing slash, where the editor looks for
        ' the option file.
        IO.File.WriteAllText(sParam, """f"",""" & dir & "/"",""C:"",0,25,0,0,0,0,0,0,0,0,2,"""",""""" & vbCrLf)
        ' A Windows Forms timer ticks on the UI thread while Edit shows its form. Each tick types
        ' LINE into the editor's box and clicks OK.
        Dim answer As New Timer With {.Interval = 300}
        AddHandler answer.Tick, Sub()
                                    ' The open forms are copied to an array first, because
                                    ' clicking OK can close a form while the collection is being
                                    ' walked.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf f Is avEdit.frmAvEdit Then CType(f, avEdit.frmAvEdit).TXT_edit.Text = "LINE" : CType(f, avEdit.frmAvEdit).CMD_OK.PerformClick()
                                    Next
                                End Sub
        Try
            ' command.tmp is written to the current folder, so the current folder is set to dir
            ' and put back in Finally.
            Environment.CurrentDirectory = dir
            answer.Start()
            Assert.True(New avEdit.cEdit().Edit(sParam))
            Assert.Equal("LINE", IO.File.ReadAllLines(IO.Path.Combine(dir, "command.tmp"))(0))
        Finally
            answer.Stop()
            Environment.CurrentDirectory = here
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class

' PrgRest's helpers. Its drawing runs on the stand-in gdi32 (stubs/native), which paints nothing
' but keeps its handles.
Public Class PrgRestTests
    ' A picture's extent wider than 8000 pixels is drawn through a bitmap capped at 8000 wide.
    <Fact>
    Public Sub APictureWiderThan8000IsDrawnAt8000()
        ' A 4 by 4 PNG serves as the picture's bytes.
        Dim png As New IO.MemoryStream()
        Using b As New System.Drawing.Bitmap(4, 4) : b.Save(png, System.Drawing.Imaging.ImageFormat.Png) : End Using
        Using f As New Form()
            Dim c As New cCyrazo With {.Size = New System.Drawing.Size(400, 300)}
            f.Controls.Add(c)
            f.Show()
            Assert.True(c.StartCyrazo())
            Dim dc As Integer = LibApi.CreateCompatibleDC(0), pts(4) As modUpgradeFunctions.POINTAPI
            prgGlobals.oDim(prgGlobals.o_index).BitmapHandle = 1
            ' A width of 8001 pixels is one more than the cap.
            PrgRest.PlayByteMetafile(dc, 0, 0, 8001, 10, 0, 0, png.ToArray(), 1, 5, pts, False, False, prgGlobals.o_index)
            LibApi.DeleteDC(dc)
            Assert.Equal(8000, prgGlobals.oDim(prgGlobals.o_index).BitmapWidth)
        End Using
    End Sub

    ' Each rotated draw gives back the device contexts and the bitmap it makes, so many of them
    ' leave room for more (the stand-in holds 4096 handles).
    <Fact>
    Public Sub RotatedDrawsGiveBackTheirHandles()
        Dim dc As Integer = LibApi.CreateCompatibleDC(0), bmp As Integer = LibApi.CreateCompatibleBitmap(dc, 2, 2)
        ' If each call kept two device contexts and a bitmap, 1400 calls would hold 4200 handles,
        ' more than the 4096 available, and the probe would get 0.
        For i As Integer = 1 To 1400
            PrgRest.TranspRotate(dc, 30, 10, 10, 2, 2, bmp)
        Next
        Dim probe As Integer = LibApi.CreateCompatibleDC(0)
        LibApi.DeleteDC(probe) : LibApi.DeleteDC(dc) : LibApi.DeleteObject(bmp)
        Assert.NotEqual(0, probe)
    End Sub

    ' A delay waits its time without keeping the processor busy.
    <Fact>
    Public Sub ADelayWaitsWithoutSpinning()
        ' Wall time and processor time are measured separately. A 0.5 s delay must take about that
        ' long while using at most 250 ms of processor time.
        Dim cpu As TimeSpan = Process.GetCurrentProcess().TotalProcessorTime, t As Stopwatch = Stopwatch.StartNew()
        PrgRest.DELAYTIME(0.5)
        Assert.InRange(t.ElapsedMilliseconds, 480, 2000)
        Assert.InRange((Process.GetCurrentProcess().TotalProcessorTime - cpu).TotalMilliseconds, 0, 250)
    End Sub
End Class

' Provides plane geometry and drawing routines that turn measured lengths, hatch patterns and
' styled lines into drawing entities. Lines and text go to dxfLINE, dxfLineColor and dxfTEXT,
' except that NewDrawLine and NewDrawText send them to avVertex when avVertex.VertexOut is set.
' The equation, intersection, offset and perpendicular helpers feed PutDimension, which reads
' module fields that SetDimensionParam has to fill first. Polygons arrive as one string of
' fixed-length vertex records read by GiveMeVertex and GiveMeVline; StandartHatch sweeps parallel
' lines over their bounding box and HatchLine clips each one and keeps alternate stretches between
' edge crossings. DXFStyleLine splits a line into dashes using tables that GetLtype loads on first
' use, and CentroidAndArea rejects self-crossing polygons before applying the shoelace sums.
Option Strict Off
Option Explicit On

Namespace avConv
Module prgClib

    ''' <summary>
    ''' Dimension settings copied in by SetDimensionParam and read by PutDimension. PutDimension
    ''' multiplies DimAsz, DimTsz, DimExe, DimExo and TxtScl by DimScale in place, so a second
    ''' PutDimension without a new SetDimensionParam starts from the already scaled values.
    ''' </summary>
    Dim DimExe As Single, DimAsz As Single
    Dim DimScale As Single, DimTsz As Single, DimExo As Single
    Dim TStyle As Short
    ''' <summary>
    ''' DimTadOn = 0 asks PutDimension to break the dimension line and put the text in the gap; any
    ''' other value draws the whole line with the text beside it.
    ''' </summary>
    Dim DimTadOn As Short
    Dim DimTihOn As Short, DimVertToLine As Short
    ''' <summary>
    ''' TextWX is the width of one character and TextHY the text height, both before TxtScl is
    ''' applied; DimAkr is the number of decimals in the measured value.
    ''' </summary>
    Dim TextWX As Single, DimAkr As Single
    Dim TxtScl As Single, DimSynt As Single, TextHY As Single
    ''' <summary>
    ''' DimT is appended to the formatted length, and DimSynt multiplies the measured length before
    ''' it is formatted.
    ''' </summary>
    Dim DimT As String
    ''' <summary>
    ''' DimArrow = 2 draws no arrowheads, 0 draws one slanted tick per end, and other values draw
    ''' two-armed arrows.
    ''' </summary>
    Dim DimArrow As Short
    ''' <summary>
    ''' maxStyle = 0 means the line-type tables have not been read yet; DXFStyleLine sets -1 when
    ''' reading gave no styles, so the file is not read again.
    ''' </summary>
    Dim maxStyle As Short
    ''' <summary>
    ''' Line-type tables filled by GetLtype: Ltype(i) counts the dash entries of style i, LtypNum(i,
    ''' k) holds entry k (negative entries are gaps), and LLn(i) is the total length of one pattern.
    ''' </summary>
    Dim Ltype() As Short, LtypNum(,) As Single, LLn() As Single

    ''' <summary>
    ''' Returns 1 when |a| is below 0.00001 and 0 otherwise; InterSection uses it to spot a zero x
    ''' coefficient in a line equation.
    ''' </summary>
    Public Function fnzeroD1(ByRef a As Double) As Single
        If Math.Abs(a) < 0.00001 Then
            fnzeroD1 = 1
        Else
            fnzeroD1 = 0
        End If
    End Function

    ''' <summary>
    ''' ParallelFromDistance returns the offset as X and Y magnitudes, and VertFromPointToLine gives
    ''' the foot x0,y0 of the perpendicular from the user point; the sign of user point minus foot
    ''' then picks the side. That difference lies along the perpendicular, so its signs give the
    ''' correct quadrant for rising and falling lines alike. A user point on the line gives Sign 0
    ''' in both and a zero offset.
    ''' </summary>
    Public Sub OffsetLinePoint(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef x1d As Single, ByRef y1d As Single)
        'Description: This sub creates the offset x1d,y1d of the line defined by
        ' the points x1,y1,x2,y2 by the distance OffsetD
        Dim PdistX As Single
        Dim PdistY As Single
        Dim x0 As Single, y0 As Single

        ParallelFromDistance(x1, y1, x2, y2, OffsetD, PdistX, PdistY)
        VertFromPointToLine(x1dist, y1dist, x1, y1, x2, y2, x0, y0)

        x1d = x1dist - x0
        y1d = y1dist - y0
        'check for the points pressed by the user (up or down)
        x1d = Math.Sign(x1d) * PdistX
        y1d = Math.Sign(y1d) * PdistY
    End Sub

    ''' <summary>
    ''' dne comes back as 0 when the lines are parallel or degenerate, 1 when the infinite lines
    ''' meet but the point falls outside at least one segment, and 2 when the point lies on both
    ''' segments.
    ''' </summary>
    Public Sub LineIntersec(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short)
        Dim ok As Single

        InterSection(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, dne)
        'making sure the point found is on both lines
        If dne Then
            ' ok counts the segments that accept xn,yn; it reaches 2 when both calls to
            ' CheckPointOnLine pass.
            ok = 0
            CheckPointOnLine(xa1, ya1, xa2, ya2, xn, yn, ok)
            CheckPointOnLine(xb1, yb1, xb2, yb2, xn, yn, ok)
            If ok = 2 Then dne = 2
        End If
    End Sub

    ''' <summary>
    ''' Builds a x + B y + G = 0 and d x + e y + z = 0 with eftheia and solves them by substitution,
    ''' writing the point to xn,yn. dne starts at 0 and is left there on every early exit.
    ''' </summary>
    Public Sub InterSection(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short)
        Dim a As Single, B As Single, G As Single, d As Single, e As Single, z As Single

        'Description:Finding the intersection point of 2 lines
        'Requirement:First Eftheia

        'initialization
        dne = 0
        'finding the equations of the lines
        eftheia(xa1, ya1, xa2, ya2, a, B, G)

        ' Both coefficients zero means the two points of a segment coincide, so there is no line
        ' to intersect.
        If Math.Abs(a) + Math.Abs(B) = 0 Then Exit Sub
        eftheia(xb1, yb1, xb2, yb2, d, e, z)
        If Math.Abs(d) + Math.Abs(e) = 0 Then Exit Sub

        Dim AA As Double, BB As Double, GG As Double, DD As Double, EE As Double, ZZ As Double, lx As Double, fy As Double

        'the lines are not parallel
        If FnzeroS(a * e - B * d) <> 1 Then
            'checking if the lines have common end points
            If FnzeroS(xa1 - xb1) = 1 And FnzeroS(ya1 - yb1) = 1 Or FnzeroS(xa1 - xb2) = 1 And FnzeroS(ya1 - yb2) = 1 Then
                ' A shared end point is returned directly with dne = 2, before any division. And
                ' binds tighter than Or, so each test pairs the x and y matches of one end point.
                ' This check runs when the determinant a*e - B*d is not flagged zero by FnzeroS.
                xn = xa1
                yn = ya1
                dne = 2
                Exit Sub
            End If
            If FnzeroS(xa2 - xb1) = 1 And FnzeroS(ya2 - yb1) = 1 Or FnzeroS(xa2 - xb2) = 1 And FnzeroS(ya2 - yb2) = 1 Then
                xn = xa2
                yn = ya2
                dne = 2
                Exit Sub
            End If
            ' The coefficients are copied to Double so the divisions below run in double
            ' precision.
            AA = a
            DD = d
            BB = B
            EE = e
            GG = G
            ZZ = z

            ' In every branch lx receives the y of the crossing and fy its x. A zero a means line
            ' A is horizontal, so y = -G/B and x follows from line B; a zero d mirrors this with
            ' line B. Example: (0,0)-(2,2) gives a=-2, B=2, G=0 and (0,2)-(2,0) gives d=2, e=2,
            ' z=-4; the general branch yields lx = (0-8)/(-4-4) = 1 and fy = -(2+0)/(-2) = 1.
            If fnzeroD1(AA) = 1 And DD <> 0 And BB <> 0 Then
                lx = -GG / BB
                fy = -(ZZ + EE * lx) / DD
            ElseIf fnzeroD1(DD) = 1 And AA <> 0 And EE <> 0 Then
                lx = -ZZ / EE
                fy = -(GG + BB * lx) / AA
            ElseIf AA <> 0 Then
                lx = (DD * GG - AA * ZZ) / (AA * EE - BB * DD)
                fy = -(BB * lx + GG) / AA
            Else
                Exit Sub
            End If
            ' Because lx holds y and fy holds x, the assignment is crossed on purpose.
            xn = fy
            yn = lx
            dne = 1
        End If
    End Sub

    ''' <summary>
    ''' Adds 1 to ok when x0,y0 is accepted and leaves ok unchanged otherwise, so a caller can sum
    ''' the results of several calls. The tests run from cheapest to dearest and stop at the first
    ''' that passes.
    ''' </summary>
    Public Sub CheckPointOnLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef ok As Single)
        'description: + 1 to ok variable if the point x0, y0 is exactly on the line
        'x1,y1,x2,y2, 0 otherwise (for linei,linee)

        Dim k As Single, x As Single, l As Single
        Dim sx1 As Single, sy1 As Single, sx2 As Single, sy2 As Single
        'sorting
        sx1 = x1
        sy1 = y1
        sx2 = x2
        sy2 = y2
        SwapSingle(sx1, sy1, sx2, sy2)
        'checking distances
        If (sx1 <= x0) And (x0 <= sx2) And (sy1 <= y0) And (y0 <= sy2) Then
            ' The box test counts the point by itself, which is enough when x0,y0 already lies on
            ' the infinite line, as with the crossings LineIntersec checks; a point off the line
            ' inside the box is counted as well.
            ok = ok + 1
            Exit Sub
        End If
        ' End points are matched with the FnZero tolerance, so points that narrowly fail the exact
        ' box comparison can still count.
        If FnZero(x1 - x0) = 1 And FnZero(y1 - y0) = 1 Then
            ok = ok + 1
            Exit Sub
        End If
        If FnZero(x2 - x0) = 1 And FnZero(y2 - y0) = 1 Then
            ok = ok + 1
            Exit Sub
        End If

        'checking lines
        Call Distance(x1, y1, x2, y2, k)
        ' For a point on the segment the two part distances add up to the whole; a point off it
        ' makes x + l larger. Example: ends (0,0),(4,0) and point (1,0) give k=4, x=1, l=3, so k -
        ' x - l = 0.
        Call Distance(x1, y1, x0, y0, x)
        Call Distance(x2, y2, x0, y0, l)
        'k has to be = x + l
        If FnZero(k - x - l) = 1 Then ok = ok + 1
    End Sub

    ''' <summary>
    ''' Returns the midpoint xb,yb. Identical end points are returned as they are; the midpoint does
    ''' not depend on the order of the ends, so the SwapSingle step does not change the result.
    ''' </summary>
    Public Sub LineCenter(ByRef x1m As Single, ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, ByRef xb As Single, ByRef yb As Single)
        'description:Find the center of a line
        '            it is used only in getting the center for writing the text distance
        Dim sx1 As Single, sy1 As Single, sx2 As Single, sy2 As Single

        If x1m = x2m And y1m = y2m Then
            xb = x1m
            yb = y1m
            Exit Sub
        End If
        'sorting
        sx1 = x1m
        sy1 = y1m
        sx2 = x2m
        sy2 = y2m
        SwapSingle(sx1, sy1, sx2, sy2)
        'finding the center
        xb = sx1 + (sx2 - sx1) / 2
        yb = sy1 + (sy2 - sy1) / 2
    End Sub

    ''' <summary>
    ''' For (0,0)-(2,2) this gives a=-2, B=2, G=0, that is -2x + 2y = 0. Coinciding points give a =
    ''' B = 0, which InterSection and ParallelFromDistance test for.
    ''' </summary>
    Public Sub eftheia(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef a As Single, ByRef B As Single, ByRef G As Single)
        'Description:Finding the equation of the line defined by the points (1 and 2)x1,y1,x2,y2
        'a x + b y + g = 0
        a = y1 - y2
        B = x2 - x1
        G = -x1 * a - y1 * B
    End Sub

    ''' <summary>
    ''' Works in Double and stores the result in the Single D.
    ''' </summary>
    Public Sub Distance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef D As Single)
        Dim px As Double, py As Double, qx As Double, qy As Double
        px = x1
        py = y1
        qx = x2
        qy = y2
        D = Math.Sqrt((px - qx) ^ 2 + (py - qy) ^ 2)
    End Sub

    ''' <summary>
    ''' Copies the last four arguments into the first four, so the destination comes first in the
    ''' argument list.
    ''' </summary>
    Public Sub Equal4Single(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single)
        'Description:      Copying 4 Variables Single
        xx1 = sx1
        yy1 = sy1
        xx2 = sx2
        yy2 = sy2
    End Sub

    ''' <summary>
    ''' Rounds bs with Strogil and then formats it. Str puts a leading space before non-negative
    ''' values and omits the zero before the decimal point, which the next steps restore. Example:
    ''' bs=0.5, akr=2 gives " .5", then ".5", then "0.5"; C=2, j = 2 - (3-2) = 1, so the result is
    ''' "0.50".
    ''' </summary>
    Public Sub UsingTextDouble(ByRef akr As Single, ByRef bs As Double, ByRef Dstr As String)
        ' Finds the desired figures after the decimal point
        Call Strogil(bs, akr)
        Dstr = Str(bs)
        If Mid(Dstr, 1, 1) = " " Then
            Dstr = Mid(Dstr, 2, Len(Dstr) - 1)
            If Mid(Dstr, 1, 1) = "." Then Dstr = "0" & Dstr
        Else
            Replacement(Dstr, "-.", "-0.")
        End If
        ' With akr = 0 no decimal point is added, so 12 stays "12".
        If akr = 0 Then Exit Sub
        Dim C As Single
        C = InStr(Dstr, ".")
        If C = 0 Then
            Dstr = Dstr & "."
            C = Len(Dstr)
        End If
        Dim j As Single
        ' j is the number of missing decimals; "12" with akr 2 becomes "12." with C=3, so j=2 and
        ' the result is "12.00".
        j = akr - (Len(Dstr) - C)
        If j > 0 Then Dstr = Dstr & New String("0", j)
    End Sub

    ''' <summary>
    ''' Same formatting as UsingTextDouble for a Single, followed by left-padding with spaces to
    ''' maxl characters; a string longer than maxl is left as it is.
    ''' </summary>
    Sub UsingText2(ByRef akr As Single, ByRef D As Single, ByRef Dist As String, ByRef maxl As Single)
        ' Ftiaxnei to string Dist apo to D, prosthetontas meta ton ypodiastolh dekadika
        Dim C As Single, j As Single
        Dim bs As Double

        bs = D
        Call Strogil(bs, akr)
        Dist = Str(bs)
        If Mid(Dist, 1, 1) = " " Then
            Dist = Mid(Dist, 2, Len(Dist) - 1)
            If Mid(Dist, 1, 1) = "." Then Dist = "0" & Dist
        Else
            Replacement(Dist, "-.", "-0.")
        End If
        If akr = 0 Then GoTo pgm
        C = InStr(Dist, ".")
        If C = 0 Then
            Dist = Dist & "."
            C = Len(Dist)
        End If
        j = akr - (Len(Dist) - C)
        If j > 0 Then Dist = Dist & New String("0", j)
pgm:
        j = Len(Dist)
        ' Example: "3.50" with maxl 6 becomes "  3.50".
        If maxl - j >= 0 Then Dist = Space(maxl - j) & Dist
    End Sub

    ''' <summary>
    ''' Returns the X and Y parts of a perpendicular offset of size OffsetD as magnitudes;
    ''' OffsetLinePoint supplies the signs. Vertical lines put all of the offset in X and horizontal
    ''' ones all in Y. Angles are in degrees, as the 90 fallback shows.
    ''' </summary>
    Public Sub ParallelFromDistance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef PdistX As Single, ByRef PdistY As Single)
        'Description:      Finding the distance from the line to the parallel
        '                  line in horizontal and vertical distance
        Dim G As Single, a As Single, B As Single, theta As Single, z As Single
        PdistX = 0
        PdistY = 0
        If FnZero(x1 - x2) = 1 Then
            PdistX = OffsetD
            Exit Sub
        End If
        If FnZero(y1 - y2) = 1 Then
            PdistY = OffsetD
            Exit Sub
        End If
        eftheia(x1, y1, x2, y2, a, B, G)
        If Math.Abs(a) + Math.Abs(B) = 0 Then Exit Sub
        If B <> 0 Then
            z = -a / B
            theta = FnArcTan(z)
        Else
            theta = 90
        End If
        ' For a 45 degree line and OffsetD 10, both parts come to about 7.07.
        PdistX = FnSin(Math.Abs(theta)) * OffsetD
        PdistY = FnCos(Math.Abs(theta)) * OffsetD
    End Sub

    ''' <summary>
    ''' Returns the foot xp,yp of the perpendicular dropped from x0,y0 onto the line through x1,y1
    ''' and x2,y2.
    ''' </summary>
    Public Sub VertFromPointToLine(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xp As Single, ByRef yp As Single)
        'Description:      The vertical from a given point to a given line
        'Input:            x0,y0,x1,y1,x2,y2
        'Output:           xp,yp

        Dim a As Double, B As Double, G As Double, z As Double, yg As Double
        Dim kw As Double, lx As Double, mk As Double, n As Double, XN As Double, fy As Double, dc As Double

        'checking for the same points given
        If x1 = x2 And y1 = y2 Then
            xp = x1
            yp = y1
            Exit Sub
        End If

        'checking in rect vertical or parallel distances
        If FnZero(x1 - x2) = 1 Then
            ' Vertical and horizontal lines are answered directly; these cases also keep lx and
            ' dc, the divisors below, away from zero.
            xp = x1
            yp = y0
            Exit Sub
        End If
        If FnZero(y1 - y2) = 1 Then
            xp = x0
            yp = y1
            Exit Sub
        End If

        ' The inputs are copied into Double locals whose names are then reused for intermediate
        ' values.
        G = x0
        fy = y0
        a = x1
        z = y1
        B = x2
        yg = y2

        'finding the equation of the line
        kw = yg * a - z * B
        ' mk is the slope (y1-y2)/(x1-x2) and XN its reciprocal; n is the x where the line meets y
        ' = 0.
        lx = z - yg
        dc = a - B
        mk = lx / dc

        n = kw / lx
        XN = dc / lx

        ' Example: line y = x through (0,0),(1,1) and point (2,0) give mk=1, XN=1, n=0, so z=2, xp
        ' = -2/2 + 0 + 2 = 1 and yp = 2/(1+1) = 1, the foot (1,1).
        z = n + mk * fy + G

        a = -z / ((XN ^ 2) + 1) + mk * fy + G

        yg = z / (XN + mk)

        'the foot of the vertical on the original line
        xp = a
        yp = yg
    End Sub

    ''' <summary>
    ''' Draws one linear dimension: the dimension line, arrowheads, extension lines and the length
    ''' text. The GoTo labels act as local subroutines; retA, retL and retB record where each one
    ''' returns, and the Select Case blocks jump back. Order: arrows, then extension lines beyond
    ''' the dimension line, then towards the measured points, then the longer pass, then the text.
    ''' </summary>
    Public Sub PutDimension(ByRef mthd As Short, ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single, ByRef cclr As Short, ByRef OffsetD As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef xd1 As Single, ByRef yd1 As Single, ByRef xd2 As Single, ByRef yd2 As Single)
        Dim xa1 As Single, ya1 As Single, xa2 As Single, ya2 As Single
        Dim aksn As Single, yini As Single, LY As Single
        Dim x0d As Single, y0d As Single
        Dim xais1 As Single, yais1 As Single, xais2 As Single, yais2 As Single
        Dim thet As Single, ang As Single, zero As Single
        Dim xax As Single, yak As Single, xch As Single, xx As Single, L As Single
        Dim S As Single, xoxos As Single, ThetX As Single, ThetY As Single, thAng As Single
        Dim dxt As Single, dyt As Single, KM As Single, Tt As Single
        Dim i As Single, PP As Single, KK As Single, dx As Single, dy As Single, LY2 As Single
        Dim ADIMA As Single, xs1 As Single, ys1 As Single, xs0 As Single, ys0 As Single
        Dim fthet As Single, ptok As Single
        Dim mmm3 As Single, mmm4 As Single, xcentr As Single, ycentr As Single
        Dim ta As Short, ttext As Short, xda As Short, ukind As Short, fl As Short, crs As Short, zrot As Short
        Dim retA As Short, retL As Short, retB As Short
        Dim xCxZ As String, Text2 As String

        'description: Write dimensions
        Equal4Single(xa1, ya1, xa2, ya2, xx1, yy1, xx2, yy2)
        ' Scaling happens in place on module fields; see the field notes.
        TxtScl = TxtScl * DimScale

        aksn = TextWX * TxtScl
        yini = TextHY * TxtScl

        ' A zero text height would make the layout below meaningless, so the call beeps and stops.
        If yini = 0 Then Beep() : Exit Sub

        DimAsz = DimAsz * DimScale
        DimTsz = DimTsz * DimScale
        DimExe = DimExe * DimScale
        DimExo = DimExo * DimScale

        '1:Initialization
        ttext = DimTihOn
        ta = DimTadOn

        '2: Finding the length of the line & the text
        Distance(xa1, ya1, xa2, ya2, LY)
        ' LY stays the true drawn length for layout; the text uses DimSynt times that length.
        LY = LY * DimSynt
        UsingText(DimAkr, LY, xCxZ)
        xCxZ = xCxZ & DimT

        ' mthd = 0 offsets the measured segment towards the user point; any other value takes the
        ' dimension line ends from xd1,yd1,xd2,yd2.
        If mthd = 0 Then
            'offset to the point pressed by the user
            OffsetLinePoint(xa1, ya1, xa2, ya2, OffsetD, x1dist, y1dist, x0d, y0d)
            ' A user point on the measured line gives no offset, so nothing is drawn.
            If x0d = 0 And y0d = 0 Then Exit Sub
            xais1 = xa1 + x0d
            yais1 = ya1 + y0d
            xais2 = xa2 + x0d
            yais2 = ya2 + y0d
        Else
            'the points of the dimension line are given
            Equal4Single(xais1, yais1, xais2, yais2, xd1, yd1, xd2, yd2)
        End If

        ' When thet falls in (90, 270], both the dimension ends and the measured ends are reversed
        ' and thet is recomputed, keeping each extension line paired with its own measured point.
        FindRealAngle(xais2, yais2, xais1, yais1, thet)
        zero = 0
        ukind = 0
        If thet > 90 And thet <= 270 Then
            Swap(xais1, xais2)
            Swap(yais1, yais2)
            Swap(xa1, xa2)
            Swap(ya1, ya2)
            FindRealAngle(xais2, yais2, xais1, yais1, thet)
        End If
        ang = thet

        '3:The text position
        If DimAsz >= LY / 2 Then DimAsz = LY / 3
        ' Just before this, an arrow size of at least half the length is cut to a third, e.g. LY 6
        ' and DimAsz 4 give 2. With text inside the line, the line is split around a gap sized for
        ' the text plus one arrow length each side.
        If ta = 0 Then 'the text is placed inside the dimension line
            xax = Math.Abs(FnSin(thet))
            yak = 2 * DimAsz
            ' For text kept horizontal on a sloped line, the gap follows the text height divided
            ' by |sin thet|, capped below at no more than the full text width.
            If ttext = 1 And FnZero(xax) = 0 Then
                xch = yini / xax
            Else
                xch = Len(xCxZ) * aksn
            End If

            If xch > (Len(xCxZ) * aksn) Then xch = Len(xCxZ) * aksn
            ' xx is the drawn stretch before the gap and L the distance to the end of the gap.
            ' Example: LY 10, four characters of width 0.5 (xch 2) and DimAsz 1 (yak 2) give xx =
            ' 3 and L = 7, so the line runs 0-3 and 7-10 and the text starts at 4.
            xx = LY - xch - yak
            xx = xx / 2

            ' When the text and arrows do not fit, the layout falls back to text beside an
            ' unbroken line.
            If xx < 0 Then
                xx = 0
                L = 0
                ta = 1
            Else
                L = xx + xch + yak
                If L > LY Then
                    xx = 0
                    L = 0
                    ta = 1
                End If
            End If
        End If

        xda = 0
        ' tk starts as produced by Matidn and goes to NewDrawText with xda = 0 unless a rotation
        ' is set in WriteText.
        Dim tk(3, 3) As Single
        Matidn(tk)

        Text2 = xCxZ
        ' S,xoxos receives the midpoint of the dimension line, the anchor for text placed beside
        ' it or across it.
        LineCenter(xais1, yais1, xais2, yais2, S, xoxos)
        If ta = 0 Then
            'the text is in the middle of the line
            ThetX = xais1 + FnCos(thet) * (xx + DimAsz)
            ThetY = yais1 + FnSin(thet) * (xx + DimAsz)
            dxt = xais1 + FnCos(thet) * xx
            dyt = yais1 + FnSin(thet) * xx
            NewDrawLine(ukind, xais1, yais1, zero, dxt, dyt, zero)

            KM = xais1 + FnCos(thet) * L
            Tt = yais1 + FnSin(thet) * L
            NewDrawLine(ukind, KM, Tt, zero, xais2, yais2, zero)

            ' Text kept horizontal on a sloped line is centred on the midpoint instead of starting
            ' in the gap.
            If ttext = 1 And thet <> 0 Then
                i = Len(xCxZ) * aksn / 2
                ThetX = S - i
                ThetY = xoxos - yini / 2
            End If
        Else
            ' The text start lies KK from the midpoint at angle thAng, which works out to half the
            ' text width back along the line and a third of the text height off it; for thet = 0
            ' that is (S - i, xoxos + PP).
            NewDrawLine(ukind, xais1, yais1, zero, xais2, yais2, zero)

            i = Len(xCxZ) * aksn / 2
            PP = yini / 3
            KK = Math.Sqrt(i ^ 2 + PP ^ 2)
            thAng = FnArcTan(i / PP) + 90 + thet

            ThetX = S + FnCos(thAng) * KK
            ThetY = xoxos + FnSin(thAng) * KK
            If ttext = 1 And thet <> 0 Then
                i = Len(xCxZ) * aksn / 2
                ThetX = S - i * 2 - PP
                ThetY = xoxos - yini / 2
            End If
        End If

        '3.1 the arrows of the dimension line
        fl = 0
        ' A zero arrow size skips both arrows; retA sends the first arrow back to SecondArrow and
        ' the second on to ExtLines.
        If DimTsz = 0 Then GoTo ExtLines
        ADIMA = DimTsz
        xs1 = xais1
        ys1 = yais1
        retA = 1
        GoTo DrawArrow
SecondArrow:
        xs1 = xais2
        ys1 = yais2
        retA = 2
        GoTo DrawArrow

        '3.2 the extension lines
ExtLines:
        ' Extension lines past the dimension line have length DimExe and use fthet = 0; a zero
        ' length jumps to the inward pass.
        If DimExe = 0 Then GoTo ExtLinesOut
        ADIMA = DimExe
        fthet = 0
        xs1 = xais1
        ys1 = yais1
        xs0 = xa1
        ys0 = ya1
        retL = 3
        GoTo ExtLine
ExtLineEnd1:
        xs1 = xais2
        ys1 = yais2
        xs0 = xa2
        ys0 = ya2
        retL = 4
        GoTo ExtLine
ExtLinesOut:
        ' The inward pass uses DimExo and fthet = 1, so each extension line is turned towards its
        ' measured point; a zero length goes straight to the text.
        If DimExo = 0 Then GoTo WriteText
        ADIMA = DimExo
        fthet = 1
        xs1 = xais1
        ys1 = yais1
        xs0 = xa1
        ys0 = ya1
        retL = 5
        GoTo ExtLine
ExtLineEnd2:
        xs1 = xais2
        ys1 = yais2
        xs0 = xa2
        ys0 = ya2
        retL = 6
        GoTo ExtLine
ExtLinesLong:
        ' A third pass of length DimExo + DimTsz sets fl = 1, which changes the segment ExtLine
        ' hands to NewDrawLine.
        fl = 1
        ADIMA = DimExo + DimTsz
        fthet = 1
        xs1 = xais1
        ys1 = yais1
        xs0 = xa1
        ys0 = ya1
        retL = 7
        GoTo ExtLine
ExtLineEnd3:
        xs1 = xais2
        ys1 = yais2
        xs0 = xa2
        ys0 = ya2
        retL = 8
        GoTo ExtLine

WriteText:
        ' Text not held horizontal is rotated to the line angle about its start point, and xda = 1
        ' tells NewDrawText to apply tk.
        If ttext = 0 And thet <> 0 Then 'the line is not horizontal
            Rot2dMat(thet, ThetX, ThetY, zrot, tk)
            xda = 1
        End If

        ' With DimVertToLine = 1 the text is turned to ang + 90, folded below 180, overriding the
        ' rotation above.
        If DimVertToLine = 1 Then
            If ta = 0 Then
                'the text vertical to the line, centered to the line
                thet = ang + 90
                If thet >= 180 Then thet = thet - 180
                ' LY2 is not assigned in this method, so dx is 0 and KK comes to yini / 3.
                dx = -LY2 / 2
                dy = yini / 3
                KK = Math.Sqrt(dx ^ 2 + dy ^ 2)
                thAng = 90 + thet
                ThetX = S + FnCos(thAng) * KK
                ThetY = xoxos + FnSin(thAng) * KK
                ' Exactly vertical and exactly horizontal dimension lines get extra shifts of the
                ' start point by the text height.
                If ang = 90 Then
                    ThetY = ThetY - yini
                    ThetX = ThetX - yini / 2
                ElseIf ang = 0 Then
                    ThetX = ThetX + yini
                    ThetY = ThetY - yini / 2
                End If
                Rot2dMat(thet, ThetX, ThetY, zrot, tk)
                xda = 1
            Else
                'the text vertical to the line, after the line
                thet = ang + 90
                If thet >= 180 Then thet = thet - 180
                dx = -LY2 / 2
                dy = yini / 3
                KK = Math.Sqrt(dx ^ 2 + dy ^ 2)
                thAng = 90 + thet
                ThetX = S + FnCos(thAng) * KK
                ThetY = xoxos + FnSin(thAng) * KK
                If ang = 90 Then
                    ThetY = ThetY - yini
                    Text2 = "  " & Text2
                ElseIf ang = 0 Then
                    ThetX = ThetX + yini
                    Text2 = " " & Text2
                Else
                    Text2 = " " & Text2
                End If
                Rot2dMat(thet, ThetX, ThetY, zrot, tk)
                xda = 1
            End If
        End If

        'This is the final write command
        Call NewDrawText(ukind, TStyle, Text2, ThetX, ThetY, zero, TxtScl, TxtScl, xda, tk)
        Erase tk
        xCxZ = Nothing
        frmemory()
        Exit Sub

' DimArrow = 2 draws nothing. Arms start at 45 degrees from the line; DimArrow = 0 pairs 45 with
' 225, giving one stroke through the end point.
DrawArrow:
        retB = 9
        If DimArrow = 2 Then GoTo ArrowDone
        mmm3 = 45
        If DimArrow = 0 Then
            mmm4 = 225
        Else
            mmm4 = -45
        End If
        GoTo ArrowLoop
ArrowReturn:
        Select Case retA
            Case 1
                GoTo SecondArrow
            Case 2
                GoTo ExtLines
        End Select
        MsgBox("SetLines1_Ret error at PutDimension")
ArrowLoop:
        ' Runs at most twice. The chord between the two arm tips is intersected with the dimension
        ' line; if it does not cross the segment, the arms pointed outward and are turned to 135
        ' and 225. At xais1 the 45/-45 arms point along the line and are kept; at xais2 they point
        ' past the end and are turned.
        Do
            dxt = xs1 + FnCos(thet + mmm3) * ADIMA
            dyt = ys1 + FnSin(thet + mmm3) * ADIMA
            KM = xs1 + FnCos(thet + mmm4) * ADIMA
            Tt = ys1 + FnSin(thet + mmm4) * ADIMA

            If DimArrow = 0 Then
                NewDrawLine(ukind, dxt, dyt, zero, KM, Tt, zero)
                GoTo ArrowDone
            End If
            crs = 0
            LineIntersec(xais1, yais1, xais2, yais2, dxt, dyt, KM, Tt, xcentr, ycentr, crs)
            If crs <> 2 And mmm3 = 45 Then
                mmm3 = 135
                mmm4 = 225
            Else
                Exit Do
            End If
        Loop

        ' Each arrow is drawn as two strokes from the arm tips to the end point.
        NewDrawLine(ukind, dxt, dyt, zero, xs1, ys1, zero)
        NewDrawLine(ukind, xs1, ys1, zero, KM, Tt, zero)
ArrowDone:
        ' retB is always 9 on this path, so control goes back through ArrowReturn.
        If retB = 9 Then GoTo ArrowReturn
        MsgBox("allomer_Ret error at PutDimension")

' Tries the tip at thet + 90 first. ptok is 1 when the tip lies on the segment from the dimension
' point to its measured point; when that disagrees with fthet the tip moves to thet + 270, so
' fthet = 0 points outward and fthet = 1 points towards the object.
ExtLine:
        dxt = xs1 + FnCos(thet + 90) * ADIMA
        dyt = ys1 + FnSin(thet + 90) * ADIMA
        ptok = 0
        CheckPointOnLine(xs0, ys0, xs1, ys1, dxt, dyt, ptok)
        If ptok <> fthet Then
            dxt = xs1 + FnCos(thet + 270) * ADIMA
            dyt = ys1 + FnSin(thet + 270) * ADIMA
        End If
        If fl = 0 Then
            NewDrawLine(ukind, dxt, dyt, zero, xs1, ys1, zero)
        Else
            NewDrawLine(ukind, dxt, dyt, zero, dxt, dyt, zero)
        End If

        ' Return codes chain the six extension-line passes in order: 3 and 4 outward, 5 and 6
        ' inward, 7 and 8 long, then the text; the MsgBox is reached only with a code outside
        ' these.
        Select Case retL
            Case 3
                GoTo ExtLineEnd1
            Case 4
                GoTo ExtLinesOut
            Case 5
                GoTo ExtLineEnd2
            Case 6
                GoTo ExtLinesLong
            Case 7
                GoTo ExtLineEnd3
            Case 8
                GoTo WriteText
        End Select
        MsgBox("SetLines2_Ret error at PutDimension")
    End Sub

    ''' <summary>
    ''' Sends a line to avVertex when VertexOut is set, otherwise writes it with dxfLINE; ukind is
    ''' not used here.
    ''' </summary>
    Public Sub NewDrawLine(ByRef ukind As Short, ByRef nx1 As Single, ByRef ny1 As Single, ByRef z1 As Single, ByRef X As Single, ByRef Y As Single, ByRef z2 As Single)
        'this sub just draws a line
        If avVertex.VertexOut Then avVertex.PutVertexLine(nx1, ny1, z1, X, Y, z2) : Exit Sub
        dxfLINE(nx1, ny1, z1, X, Y, z2)
    End Sub

    ''' <summary>
    ''' With avVertex.VertexOut set everything goes to PutVertexText. Otherwise a slant angle is
    ''' taken from tk2(2,1): values within ±1 are used as a sine, larger ones are divided by
    ''' tk2(1,2), and srt stays -1 when that is zero.
    ''' </summary>
    Public Sub NewDrawText(ByRef ukind As Short, ByRef TStyle As Short, ByRef Text As String, ByRef nxt As Single, ByRef nyt As Single, ByRef z As Single, ByRef TxtScl1 As Single, ByRef TxtScl2 As Single, ByRef iTrns As Short, ByRef tk2(,) As Single)
        If avVertex.VertexOut Then avVertex.PutVertexText(TStyle, Text, nxt, nyt, z, TxtScl1, TxtScl2, iTrns, tk2) : Exit Sub

        Dim odster As Single
        Dim Slant As Single
        Dim srt As Single, zero As Single
        Dim xastr As String = Text
        Dim Style As String = "STANDARD"
        Slant = 0
        srt = -1
        If tk2(2, 1) <> 0 Then
            If Math.Abs(tk2(2, 1)) <= 1 Then
                srt = tk2(2, 1)
            Else
                If tk2(1, 2) <> 0 Then srt = tk2(2, 1) / tk2(1, 2)
            End If
            ArcSin(-srt, Slant)
        End If
        ' On the dxfTEXT path the height is fixed at 0.2 and the style at STANDARD, so TxtScl1 and
        ' TxtScl2 have no effect there.
        odster = 0.2  'Text Height
        zero = 0      'Thickness
        dxfTEXT(nxt, nyt, zero, odster, Slant, Style, xastr)
    End Sub

    Public Sub ArcSin(ByRef a As Single, ByRef thet As Single)
        'this sub returns the arc sine of 'a' in thet
        thet = FnArcsin(a)
    End Sub

    ''' <summary>
    ''' Stores the settings PutDimension reads from module fields; mAngT and mAngSynt are accepted
    ''' but not stored.
    ''' </summary>
    Public Sub SetDimensionParam(ByRef mDimScale As Single, ByRef mDimTadOn As Short, ByRef mDimTihOn As Short, ByRef mDimAsz As Single, ByRef mDimTsz As Single, ByRef mDimExe As Single, ByRef mDimExo As Single, ByRef mTStyle As Short, ByRef mTxtScl As Single, ByRef makr As Single, ByRef mDimT As String, ByRef mDimSynt As Single, ByRef mAngT As String, ByRef mAngSynt As Single, ByRef mDimArrow As Short, ByRef mTextWX As Single, ByRef mTextHY As Single, ByRef mDimVertToLine As Short)
        'working procedure sets some variables not to have to pass them
        'in a context
        DimScale = mDimScale
        DimTadOn = mDimTadOn
        DimTihOn = mDimTihOn
        DimAsz = mDimAsz
        DimTsz = mDimTsz
        DimExe = mDimExe
        DimExo = mDimExo
        TStyle = mTStyle
        TxtScl = mTxtScl
        DimAkr = makr
        DimT = mDimT
        DimSynt = mDimSynt
        DimArrow = mDimArrow
        TextWX = mTextWX
        TextHY = mTextHY
        DimVertToLine = mDimVertToLine

    End Sub

    ''' <summary>
    ''' Both tests run independently, so starting bounds of +1e7/-1e7 let the first value set both
    ''' max and min.
    ''' </summary>
    Public Sub findmaxmin(ByRef ax1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
        If ax1 > amaxx Then amaxx = ax1
        If ax1 < aminx Then aminx = ax1
    End Sub
    ''' <summary>
    ''' Note the argument order: x, y, then max X, min X, max Y, min Y.
    ''' </summary>
    Public Sub findmaxminXY(ByRef sx1 As Single, ByRef sy1 As Single, ByRef MaxPx As Single, ByRef MinPx As Single, ByRef MaxPy As Single, ByRef MinPy As Single)
        findmaxmin(sx1, MaxPx, MinPx)
        findmaxmin(sy1, MaxPy, MinPy)
    End Sub
    Public Sub GiveMeVertex(ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef I As Short, ByRef xb1 As Single, ByRef yb1 As Single)
        Dim toja As String
        If I > recs Then Exit Sub
        toja = Mid(VertexSel, (I - 1) * VertRec + 1, VertRec)
        xb1 = cvs(Mid(toja, 1, 4))
        yb1 = cvs(Mid(toja, 5, 4))
    End Sub

    Public Sub GiveMeVline(ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef I As Short, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single)
        ' Epistrefei to shmeio I kai to epomeno, kai to prwto meta to teleytaio
        'tou polygwnou
        Dim toja As String, tpot As Short
        toja = Mid(VertexSel, (I - 1) * VertRec + 1, VertRec)
        xb1 = cvs(Mid(toja, 1, 4))
        yb1 = cvs(Mid(toja, 5, 4))
        If I = recs Then
            tpot = 1
        Else
            tpot = I + 1
        End If
        If recs > 1 Then
            toja = Mid(VertexSel, (tpot - 1) * VertRec + 1, VertRec)
            xb2 = cvs(Mid(toja, 1, 4))
            yb2 = cvs(Mid(toja, 5, 4))
        Else
            xb2 = xb1
            yb2 = yb1
        End If
    End Sub

    ''' <summary>
    ''' Cohen-Sutherland outcode: 1 left of mnx, 4 right of mxx, 2 below mny, 8 above mxy; 0 means
    ''' inside. Left and right exclude each other, as do below and above.
    ''' </summary>
    Public Sub psacodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef X As Single, ByRef Y As Single)
        Dim toka As Short
        toka = 0
        If X < mnx Then
            toka = toka Or 1
        Else
            If X > mxx Then toka = toka Or 4
        End If
        If Y < mny Then
            toka = toka Or 2
        Else
            If Y > mxy Then toka = toka Or 8
        End If
        c = toka
    End Sub

    ''' <summary>
    ''' Moves rx1,ry1 onto one window edge along the line towards rx2,ry2, taking the edges in the
    ''' order 1, 2, 4, 8 and stopping after one. A zero run or rise leaves the point where it is.
    ''' </summary>
    Public Sub psamake(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef rx1 As Single, ByRef ry1 As Single, ByRef rx2 As Single, ByRef ry2 As Single)
        Dim pai As Single
        Dim balta As Single
        'I must find the point
        If c = 0 Then Exit Sub
        pai = rx2 - rx1
        balta = ry2 - ry1
        If (c And 1) Then
            If pai = 0 Then Exit Sub
            ry1 = ry1 + balta * (mnx - rx1) / pai
            rx1 = mnx
            Exit Sub
        End If
        If (c And 2) Then
            If balta = 0 Then Exit Sub
            rx1 = rx1 + pai * (mny - ry1) / balta
            ry1 = mny
            Exit Sub
        End If
        If (c And 4) Then
            If pai = 0 Then Exit Sub
            ry1 = ry1 + balta * (mxx - rx1) / pai
            rx1 = mxx
            Exit Sub
        End If
        'one point is outside the window
        If (c And 8) = 0 Then Exit Sub
        If balta = 0 Then Exit Sub
        rx1 = rx1 + pai * (mxy - ry1) / balta
        ry1 = mxy
    End Sub

    ''' <summary>
    ''' Loops until ok is set: 1 fully inside, 2 rejected, 3 when nowsct is nonzero and either end
    ''' is inside. inwin = 1 rejects any line with an end outside. Otherwise the outside end is
    ''' pulled to an edge and the codes are recomputed on the next pass; c1 = 0 there means the
    ''' second end is the outside one.
    ''' </summary>
    Public Sub psalidisiline(ByRef nowsct As Short, ByRef inwin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ok As Short)
        Dim c1 As Short, c2 As Short
        'initialization
        ok = 0
        Do While ok = 0
            psacodes(mnx, mny, mxx, mxy, c1, x1, y1)
            psacodes(mnx, mny, mxx, mxy, c2, x2, y2)
            'the line is outside(2)
            If inwin = 1 And (c1 <> 0 Or c2 <> 0) Then
                ok = 2
            ElseIf (c1 = 0 Or c2 = 0) And nowsct <> 0 Then
                ok = 3
            ElseIf (c1 Or c2) = 0 Then
                ok = 1
            ElseIf (c1 And c2) <> 0 Then
                ok = 2
            Else
                psamake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
                If c1 = 0 Then
                    psamake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Draws one hatch line. It is clipped to the window pmnx..pmxy, intersected with every polygon
    ''' edge, the crossings are sorted along the line, and alternate stretches are drawn. Borders
    ''' are drawn on the first call per hatch whose line survives clipping.
    ''' </summary>
    Public Sub HatchLine(ByRef VertInfo As String, ByRef shit As Short, ByRef brdpoi As Short, ByRef OsX As Short, ByRef Hin As Short, ByRef Hbrd As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single, ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef ok As Single)
        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
        Dim bx1 As Single, by1 As Single, bx2 As Single, by2 As Single
        Dim hx1 As Single, hy1 As Single, hx2 As Single, hy2 As Single
        Dim vx1 As Single, vy1 As Single, vx2 As Single, vy2 As Single
        Dim shmx1 As Single, shmy1 As Single, zero As Single
        Dim xra() As Single, xrb() As Single
        Dim npts As Single, xai As Single, v As Single, w As Single
        Dim xch As Short, inwin As Short, clip As Short, crs As Short, iv As Short

        '1:Initialization
        zero = 0
        'change the point coordinates
        Equal4Single(x1, y1, x2, y2, sx1, sy1, sx2, sy2)

        xch = 0
        inwin = 0
        ' xch = 0 and inwin = 0 make psalidisiline clip the line to the window instead of
        ' accepting or rejecting it whole.
        psalidisiline(xch, inwin, pmnx, pmny, pmxx, pmxy, x1, y1, x2, y2, clip)
        'the line is outside of the area
        If clip = 2 Then Exit Sub

        'the border of the area
        If (Hbrd = 1 Or Hbrd = 3) And brdpoi = 0 Then
            ' Hbrd 1 or 3 draws the window rectangle as four sides.
            Equal4Single(bx1, by1, bx2, by2, pmnx, pmny, pmxx, pmxy)
            Equal4Single(hx1, hy1, hx2, hy2, bx1, by1, bx1, by2)
            PutHatch(hx2, hx1, hy1, hy2, zero)
            Equal4Single(hx1, hy1, hx2, hy2, bx1, by2, bx2, by2)
            PutHatch(hx2, hx1, hy1, hy2, zero)
            Equal4Single(hx1, hy1, hx2, hy2, bx2, by2, bx2, by1)
            PutHatch(hx2, hx1, hy1, hy2, zero)
            Equal4Single(hx1, hy1, hx2, hy2, bx2, by1, bx1, by1)
            PutHatch(hx2, hx1, hy1, hy2, zero)
        End If

        'finding the cross points of the line with the sides of the polygon
        npts = 0
        ' Crossings are stored from index 1; a line can cross each of the recs edges once.
        ReDim xra(recs + 1)
        ReDim xrb(recs + 1)

        For iv = 1 To recs
            GiveMeVline(VertexSel, VertRec, recs, iv, vx1, vy1, vx2, vy2)
            LineIntersec(x1, y1, x2, y2, vx1, vy1, vx2, vy2, shmx1, shmy1, crs)
            ' Hbrd above 1 also draws every polygon edge, during the first surviving call.
            If Hbrd > 1 And brdpoi = 0 Then
                Equal4Single(hx1, hy1, hx2, hy2, vx1, vy1, vx2, vy2)
                PutHatch(hx2, hx1, hy1, hy2, zero)
            End If
            If crs = 2 Then
                'new point found
                npts = npts + 1
                xra(npts) = shmx1
                xrb(npts) = shmy1
            End If
        Next
        ' brdpoi is ByRef and reset by StandartHatch, so the borders are drawn once per hatch.
        brdpoi = brdpoi + 1

        ' Hin = 1 starts from the first crossing, which draws inside the polygon; Hin = 0 starts
        ' from the line start, which draws outside it.
        If Hin = 1 Then xai = 1 Else xai = 0

        'sorting the points along the line and removing the same ones
        Do
            ' Sorted by x for sloped lines (OsX = 1) and by y for vertical ones; coinciding
            ' consecutive points are merged. Fewer than two distinct crossings go to label 4.
            If npts <= 1 Then GoTo 4
            For v = 1 To npts - 1
                For w = v + 1 To npts
                    ' And binds tighter than Or, so the test reads (OsX = 1 And x out of order) Or
                    ' (OsX = 0 And y out of order).
                    If OsX = 1 And xra(v) > xra(w) Or OsX = 0 And xrb(v) > xrb(w) Then
                        Swap(xra(v), xra(w))
                        Swap(xrb(v), xrb(w))
                    End If
                Next
            Next

            For v = 1 To npts - 1
                ' The duplicate is pushed to the end by successive swaps and dropped by shrinking
                ' npts.
                If FnSamePoint(xra(v), xrb(v), xra(v + 1), xrb(v + 1)) = 1 Then
                    For w = v + 1 To npts - 1
                        Swap(xra(w), xra(w + 1))
                        Swap(xrb(w), xrb(w + 1))
                    Next
                    npts = npts - 1
                End If
            Next
        Loop While npts <= 1

        'drawing every second part of the line
        For v = xai To npts Step 2
            ' Example with four crossings: Hin = 1 draws 1-2 and 3-4; Hin = 0 draws start-1, 2-3
            ' and 4-end. This relies on x1,y1 being the low end along the sort axis, which
            ' StandartHatch provides.
            If v = 0 Then   'the first point of the line
                hx1 = x1
                hy1 = y1
                hx2 = xra(v + 1)
                hy2 = xrb(v + 1)
            ElseIf v = npts Then 'the last point of the line
                hx1 = xra(v)
                hy1 = xrb(v)
                hx2 = x2
                hy2 = y2
            Else
                hx1 = xra(v)
                hy1 = xrb(v)
                hx2 = xra(v + 1)
                hy2 = xrb(v + 1)
            End If
            PutHatch(hx2, hx1, hy1, hy2, zero)
        Next
        GoTo 367

4:
        'the whole line is drawn
        If Hin = 0 Then
            ' With fewer than two crossings, Hin = 0 draws the whole clipped line and Hin = 1
            ' draws nothing.
            hx1 = x1
            hy1 = y1
            hx2 = x2
            hy2 = y2
            PutHatch(hx2, hx1, hy1, hy2, zero)
        End If
367:
        Erase xra
        Erase xrb
    End Sub
    ''' <summary>
    ''' Note the argument order xh2, xh1, yh1, yh2; zero-length segments are skipped.
    ''' </summary>
    Private Sub PutHatch(ByRef xh2 As Single, ByRef xh1 As Single, ByRef yh1 As Single, ByRef yh2 As Single, ByRef z0 As Single)
        If (xh1 = xh2) And (yh1 = yh2) Then Exit Sub
        dxfLINE(xh1, yh1, z0, xh2, yh2, z0)
    End Sub

    ''' <summary>
    ''' Bounds start at ±10000000, so coordinates beyond that range are not captured.
    ''' </summary>
    Public Sub FindVertexMinMax(ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single)
        Dim xra As Single, yra As Single, bmn As Single
        Dim toja As String
        Dim iv As Short
        bmn = 10000000
        mnx = bmn
        mny = bmn
        mxx = -bmn
        mxy = -bmn
        For iv = 1 To recs
            toja = Mid(VertexSel, (iv - 1) * VertRec + 1, VertRec)
            xra = cvs(Mid(toja, 1, 4))
            yra = cvs(Mid(toja, 5, 4))
            findmaxminXY(xra, yra, mxx, mnx, mxy, mny)
        Next

    End Sub

    ''' <summary>
    ''' Sweeps parallel lines at angle theta and spacing Hdist across the polygon's bounding box.
    ''' HMask, a string of 1s and 0s, selects which lines are drawn and repeats cyclically.
    ''' </summary>
    Public Sub StandartHatch(ByRef VertInfo As String, ByRef shit As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef Hdist As Single, ByRef theta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef ok As Single)
        Dim brdpoi As Short, OsX As Short, recs As Short, ic As Short
        Dim OKM As Short, maska As Short, maskcnt As Short
        Dim pmnx As Single, pmny As Single, pmxx As Single, pmxy As Single
        Dim cx1 As Single, cy1 As Single, cx2 As Single, cy2 As Single
        Dim xsx1 As Single, ysx1 As Single, xsx2 As Single, ysx2 As Single
        Dim Alpha As Single, i As Single, PP As Single, KK As Single

        ok = 0
        If VertexSel = Nothing Then Exit Sub
        ' Fewer than three records is not a polygon, so the call beeps and stops.
        recs = Len(VertexSel) / VertRec
        If recs < 3 Then Beep() : Exit Sub
        ' A final record equal to the first closes the polygon and is not counted twice.
        If Left(VertexSel, VertRec) = Right(VertexSel, VertRec) Then recs = recs - 1
        If recs < 3 Then Beep() : Exit Sub
        dejikena(HMask)
        'the mask holds only 1 and 0
        Dim tAkot As Short
        If HMask <> Nothing Then
            tAkot = Len(HMask)
            For ic = 1 To tAkot
                ' Any character other than 1 or 0 drops the whole mask, so every line is drawn.
                If Mid(HMask, ic, 1) <> "1" And Mid(HMask, ic, 1) <> "0" Then HMask = Nothing : GoTo 10
            Next
        End If
10:
        maska = Len(HMask)
        maskcnt = 0
        'finding the maximum and the minimum points
        FindVertexMinMax(VertexSel, VertRec, recs, pmnx, pmny, pmxx, pmxy)
        ' The clip window is copied before pmny is lowered below, so clipping still uses the true
        ' bounding box.
        Equal4Single(cx1, cy1, cx2, cy2, pmnx, pmny, pmxx, pmxy)
        Equal4Single(xsx1, ysx1, xsx2, ysx2, pmnx, pmny, pmxx, pmxy)

        Alpha = theta
        ' brdpoi = 0 lets the first surviving HatchLine draw the borders. The subtractions below
        ' bring Alpha into (-90, 90] for theta in [0, 360): 135 becomes -45, 200 becomes 20, 300
        ' becomes 120 and then -60.
        brdpoi = 0
        'arrangements of the variables in order the alpha to be <= to 90 and >=-90
        If Alpha >= 180 Then
            Alpha = Alpha - 180
        End If
        If Alpha > 90 Then
            Alpha = Alpha - 180
        End If
        '1:Case of vertical lines
        If Alpha = 90 Or FnZero(Alpha - 90) = 1 Then
            ' Vertical lines step across x and run from pmny to pmxy, sorted by y.
            i = Hdist
            For xsx1 = pmnx To pmxx Step i
                xsx2 = xsx1
                OsX = 0
                CheckOKMask(OKM, maska, maskcnt, HMask)
                If OKM = 1 Then HatchLine(VertInfo, shit, brdpoi, OsX, Hin, Hbrd, xsx1, ysx1, xsx2, ysx2, cx1, cy1, cx2, cy2, VertexSel, VertRec, recs, ok)
            Next
            Exit Sub
        End If
        '2:Case that is different from 90 degrees
        PP = (pmxx - pmnx) * FnSin(Alpha) / FnCos(Alpha)
        ' PP is the rise over the box width and KK the vertical step that gives perpendicular
        ' spacing Hdist. Example: width 10, Alpha 45, Hdist 1 give PP 10 and KK about 1.414.
        PP = Math.Abs(PP)
        KK = Math.Abs(Hdist / FnCos(Alpha))
        ' Starting PP lower lets lines that begin below the box still reach its lower right part.
        pmny = pmny - PP
        For ysx1 = pmny To pmxy Step KK
            ysx2 = ysx1 + PP
            OsX = 1
            ' For negative angles the ends swap so the line falls from left to right; the swap is
            ' undone before Next because ysx1 is the loop counter.
            If Alpha < 0 Then Swap(ysx1, ysx2)
            CheckOKMask(OKM, maska, maskcnt, HMask)
            If OKM = 1 Then
                HatchLine(VertInfo, shit, brdpoi, OsX, Hin, Hbrd, xsx1, ysx1, xsx2, ysx2, cx1, cy1, cx2, cy2, VertexSel, VertRec, recs, ok)
            End If
            If Alpha < 0 Then Swap(ysx1, ysx2)
        Next

    End Sub
    Private Sub CheckOKMask(ByRef OkMask As Short, ByRef LeMask As Short, ByRef MaskCnt As Short, ByRef HMask As String)
        OkMask = 0
        If LeMask = 0 Then OkMask = 1 : Exit Sub
        MaskCnt = MaskCnt + 1
        If MaskCnt > LeMask Then MaskCnt = 1
        If Mid(HMask, MaskCnt, 1) = "1" Then OkMask = 1
    End Sub

    ''' <summary>
    ''' nm = 0 takes a free file number, returned through nm; whatever is open under that number is
    ''' closed before opening fl for input.
    ''' </summary>
    Public Sub OpenForInAsciiFile(ByRef fl As String, ByRef nm As Short)
        ' Anoigei arxeio gia anagnosi
        Dim freeNum As Integer
        freeNum = FreeFile()
        If nm = 0 Then nm = freeNum
        FileClose(nm)
        FileOpen(nm, fl, OpenMode.Input)
    End Sub

    ''' <summary>
    ''' Reads ltype.opt: first the style count and the largest entry count per style, then two lines
    ''' per style, of which the second holds comma-separated dash lengths.
    ''' </summary>
    Public Sub GetLtype()
        Dim rts As Short, uli As Short, i As Short
        Dim lnzp As String, ja As Single, jb As Single
        'Description:This Sub returns the number of Ltype and the length
        '            for every line of the Ltype, for the line parameters
        '            storing in the arrays LtypNum and Ltype
        Call OpenForInAsciiFile(sDirOpt & "ltype.opt", uli)
        Input(uli, maxStyle)
        Input(uli, rts)
        ReDim Ltype(maxStyle)
        ReDim LtypNum(maxStyle, rts)
        ReDim LLn(maxStyle)
        For i = 1 To maxStyle
            ' The first of the two lines is read and discarded.
            lnzp = LineInput(uli)
            lnzp = LineInput(uli)
            dejikena(lnzp)
            ' The trailing comma ends the last number. Example: "0.5,-0.25" gives Ltype(i) = 2,
            ' entries 0.5 and -0.25, and LLn(i) = 0.75.
            lnzp = lnzp & ","
            ja = 1
            jb = 1
            Do While ja
                ja = InStr(jb, lnzp, ",")
                If ja Then
                    Ltype(i) = Ltype(i) + 1
                    LtypNum(i, Ltype(i)) = Val(Mid(lnzp, jb, ja - jb))
                    LLn(i) = LLn(i) + Math.Abs(LtypNum(i, Ltype(i)))
                    jb = ja + 1
                End If
            Loop
        Next
        Call FileClose(uli)
        lnzp = Nothing
    End Sub

    ''' <summary>
    ''' Style 0 draws solid. Otherwise whole scaled patterns are laid along the line, and the
    ''' leftover is split into two solid ends of equal length.
    ''' </summary>
    Public Sub DXFStyleLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sz1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef sz2 As Single, ByRef atr As Short, ByRef DrawStyle As Short, ByRef LtypeScl As Single)

        'Description:DXFStyleLine calls DXFLine with the way to draw a line instead
        'of the total length from a-b, when the Style=0 then the function draws the
        'total line the else condition draws the intervals based on the stylescale
        ' if any error occurred or if the style is const. then the line is drawn with
        ' its total length

        Dim kiswzm As Single, Len As Single, d As Single, e As Single
        Dim ses1 As Single, ses2 As Single
        Dim lthash As Single
        Dim i As Single, F As Single
        Dim bj7 As Single

        'initialization
        If DrawStyle = 0 Then
            'draw only a line without any changes
            dxfLineColor(sx1, sy1, sz1, sx2, sy2, sz2, atr)
            Exit Sub
        End If

        'if the maxStyle does not exist then find it
        If maxStyle = 0 Then Call GetLtype()

        ' When loading gave no styles, -1 keeps maxStyle nonzero so GetLtype is not called again.
        If maxStyle <= 0 Then
            dxfLineColor(sx1, sy1, sz1, sx2, sy2, sz2, atr)
            maxStyle = -1
            Exit Sub
        End If

        'there is an error finding the line type
        If DrawStyle > maxStyle Then DrawStyle = 1

        ' DrawStyle is ByRef, so the reset to 1 just above reaches the caller. Lines shorter than
        ' one scaled pattern, or styles of zero pattern length, are drawn solid.
        Distance(sx1, sy1, sx2, sy2, Len)
        If (Len < LLn(DrawStyle) * LtypeScl) Or (LLn(DrawStyle) = 0) Then
            dxfLineColor(sx1, sy1, sz1, sx2, sy2, sz2, atr)
            Exit Sub
        End If

        ' Example: length 10, pattern length 0.75, scale 1 give d = 13 and kiswzm = 0.125, so
        ' 0.125 solid, 13 patterns, then 0.125 solid.
        d = Int(Len / (LLn(DrawStyle) * LtypeScl))
        kiswzm = (Len - d * LLn(DrawStyle) * LtypeScl) / 2
        Call FindRealAngle(sx2, sy2, sx1, sy1, ses1)

        ' Two extra passes carry the solid end pieces around the d pattern passes.
        d = d + 2

        ' ses2,e is the moving pen; putTmhma advances it and leaves the segment end in bj7,lthash.
        Equal4Single(ses2, e, bj7, lthash, sx1, sy1, sx2, sy2)
        For F = 1 To d
            If (F = 1) Or (F = d) Then
                Len = kiswzm
                Call putTmhma(ses2, e, sz1, bj7, lthash, sz2, ses1, Len, atr)
            Else
                For i = 1 To Ltype(DrawStyle)
                    Len = LtypNum(DrawStyle, i) * LtypeScl
                    Call putTmhma(ses2, e, sz1, bj7, lthash, sz2, ses1, Len, atr)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves the pen |DD| along angle thetaF and draws the step when DD is not negative, so
    ''' negative entries become gaps.
    ''' </summary>
    Private Sub putTmhma(ByRef xa1 As Single, ByRef ya1 As Single, ByRef sz1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef sz2 As Single, ByRef thetaF As Single, ByRef DD As Single, ByRef atr As Short)
        xa2 = xa1 + FnCos(thetaF) * Math.Abs(DD)
        ya2 = ya1 + FnSin(thetaF) * Math.Abs(DD)
        If DD >= 0 Then dxfLineColor(xa1, ya1, sz1, xa2, ya2, sz2, atr)
        xa1 = xa2
        ya1 = ya2
    End Sub

    Public Sub CentroidAndArea(ByRef VertexSel As String, ByRef VertRec As Short, ByRef vxc As Single, ByRef vyc As Single, ByRef Embado As Single, ByRef ok As Single)
        'DESCRIPTION:      FINDS THE CENTROID OF A POLYGON AND THE AREA
        'VERTICES RECORDS: 8 IN CHARACTERS
        ok = 0
        Embado = 0
        'initialization
        If VertexSel = Nothing Then Exit Sub
        Dim vheper As Short, ix As Short
        Dim bs As Double
        ' Records are counted as in StandartHatch; a duplicated closing vertex is removed before
        ' the three-vertex check.
        vheper = Len(VertexSel) / VertRec
        'making sure it is just a polygon and not a dot,line
        If vheper < 3 Then Beep() : Exit Sub
        'the last point is the same as the first
        If Left(VertexSel, VertRec) = Right(VertexSel, VertRec) Then vheper = vheper - 1
        Dim px1 As Single, py1 As Single, px2 As Single, py2 As Single
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double, XY As Double, sx As Double, sy As Double
        bs = 0
        If vheper < 3 Then Beep() : Exit Sub

        'checking if the lines of the polygon cross each other
        CheckCrossVertex(vheper, VertexSel, VertRec, ix)
        ' Self-crossing polygons are refused, since the shoelace sums need a simple polygon; ix is
        ' reused as the loop counter below.
        If ix = 1 Then Beep() : Exit Sub

        sx = 0
        sy = 0
        For ix = 1 To vheper
            GiveMeVline(VertexSel, VertRec, vheper, ix, px1, py1, px2, py2)
            x1 = px1
            y1 = py1
            x2 = px2
            y2 = py2
            ' Shoelace terms: bs collects twice the signed area, sx and sy the centroid moments.
            XY = x1 * y2 - x2 * y1
            bs = bs + XY
            sx = sx + (x1 + x2) * XY
            sy = sy + (y1 + y2) * XY
        Next
        'finalize
        If bs <> 0 Then
            ' The signed bs cancels in the centroid, so orientation does not matter. Unit square
            ' (0,0),(1,0),(1,1),(0,1): bs = 2, sx = sy = 3, centroid (0.5, 0.5), area 1. Zero area
            ' leaves ok = 0 and vxc,vyc unchanged.
            ok = 1
            sx = sx / (3 * bs)
            sy = sy / (3 * bs)
            vxc = sx
            vyc = sy
            bs = bs / 2
            Embado = Math.Abs(bs)
        End If
    End Sub

    ''' <summary>
    ''' Tests every pair of edges and returns CrossOk = 1 at the first crossing that lies on both
    ''' edges.
    ''' </summary>
    Public Sub CheckCrossVertex(ByRef recs As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef CrossOk As Short)
        Dim ia As Short, ib As Short, crs As Short
        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single, x3 As Single, y3 As Single, x4 As Single, y4 As Single, X As Single, Y As Single
        CrossOk = 0
        'finding if two lines cross each other
        For ia = 1 To recs - 1
            GiveMeVline(VertexSel, VertRec, recs, ia, x1, y1, x2, y2)
            For ib = ia + 1 To recs
                GiveMeVline(VertexSel, VertRec, recs, ib, x3, y3, x4, y4)
                crs = 0
                LineIntersec(x1, y1, x2, y2, x3, y3, x4, y4, X, Y, crs)
                If crs = 2 Then
                    ' A crossing exactly at a vertex of both edges, as between neighbouring edges,
                    ' is not counted; the comparison is exact, without tolerance.
                    If Not ((X = x3 And Y = y3 Or X = x4 And Y = y4) And (X = x1 And Y = y1 Or X = x2 And Y = y2)) Then
                        CrossOk = 1
                        Exit Sub
                    End If
                End If
            Next
        Next
    End Sub

    Public Sub frmemory()
    End Sub

    Public Function inkey() As String
    End Function

End Module
End Namespace

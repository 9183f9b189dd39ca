' Draws a 3D view of a model with hidden lines removed, either on screen or as DXF lines. The
' model is a file of fixed 41-byte records, each holding a line segment. Studio3D drives the work:
' it reads the model's bounding record, builds a 2D mirror matrix (plus an optional cutting-plane
' rotation) and a projected, zoomed bounding box, then turns each segment into a wall face and
' each closed run of segments into bottom and top faces. Each face goes to ShowRealEpipedo with
' energ = 1, which projects it through mat3d and stores its plane and outline segments in a
' numbered temporary file. A final call with energ = 2 splits crossing edges between faces, flags
' edges hidden behind nearer faces in companion files, draws the remaining edges through sxdline
' and deletes the temporary files. Bounds, scale, screen origin, cutting plane and flags live in
' module fields, so Studio3D must set them before any drawing helper runs.
Imports Cyrazo.LibMath
Imports Cyrazo.LibFileIO

Namespace av3D
Module prgHide
    Private viewcl As Short
    ''' <summary>
    ''' tx1, ty1, tx2 and ty2 are the column and row corners of the drawing window, which Studio3D
    ''' passes to textgraphics to get the extents behind scrwx and scrwy.
    ''' </summary>
    Private tx2 As Short
    Private tx1 As Short
    Private ty1 As Short
    Private ty2 As Short
    ''' <summary>
    ''' When 1, sxdline writes lines through dxfLINE instead of mapping them to the screen, and
    ''' Studio3D skips both the 10% margin and the closing kleidimouse call.
    ''' </summary>
    Private DxfOutPut As Short
    ''' <summary>
    ''' MinX through MaxZ first hold the model bounds, then the bounds of the projected box after
    ''' TransFindBoxMinMaxXYZ and Zoom3DRange; sxdline subtracts MinX and MinY as its drawing
    ''' origin.
    ''' </summary>
    Private MaxY As Single
    Private MinZ As Single
    Private MinX As Single
    Private MinY As Single
    Private MaxX As Single
    Private MaxZ As Single
    ''' <summary>
    ''' Hidden-line mode copied from Studio3D's methds: 0 draws every stored edge, 2 runs only the
    ''' edge-splitting pass, and any other nonzero value runs splitting and then hiding.
    ''' </summary>
    Private methodos As Short
    ''' <summary>
    ''' 0 makes Show3DLines store no wall faces; 2 turns on centring the model about its middle and
    ''' the perspective division by w in TransForm3xyz.
    ''' </summary>
    Private dim3 As Short
    ''' <summary>
    ''' Set to 1 when a drawing step returns −1; Studio3D then stops reading records and reports
    ''' ok3d = 0.
    ''' </summary>
    Private Esc As Short
    ''' <summary>
    ''' When 1, Studio3D swaps the Y and Z extents of the box, matching the swap of vertex columns 2
    ''' and 3 that ShowRealEpipedo makes before projecting.
    ''' </summary>
    Private SwpM As Short
    ''' <summary>
    ''' Scale in pixels per model unit, chosen by Zoom3DRange and used by sxdline.
    ''' </summary>
    Private Synt As Single
    ''' <summary>
    ''' scrwx, scrwy and scrwz are the drawing area's size in pixels; scrwz simply copies scrwy.
    ''' </summary>
    Private scrwy As Short
    Private scrwx As Short
    Private scrwz As Short
    ''' <summary>
    ''' Cutting plane as four Mks-packed Singles a, b, c, d (16 bytes); empty when no plane was
    ''' read, which turns clipping off in ShowRealEpipedo.
    ''' </summary>
    Private TPlane As String
    ''' <summary>
    ''' Sign (+1 or −1) of the plane value on the side whose geometry TomiSxediou removes.
    ''' </summary>
    Private TestSgn As Single
    ''' <summary>
    ''' Screen x that MinX maps to; minscry is the screen y that MinY maps to, at the window's
    ''' bottom row, because sxdline draws y upward from it.
    ''' </summary>
    Private minscrx As Single
    ''' <summary>
    ''' Horizontal stretch applied to screen x in sxdline and to scrwx; Studio3D sets it to 1.
    ''' </summary>
    Private horind As Single
    Private minscry As Single
    ''' <summary>
    ''' Set to 1 once ShowRealEpipedo draws at least one visible edge; Studio3D reports failure when
    ''' it stays 0.
    ''' </summary>
    Private HasVetr As Short

    ''' <summary>
    ''' Returns 1 when a Double is within 1e-5 of zero, otherwise 0; InterSection uses it to spot a
    ''' line that is nearly horizontal.
    ''' </summary>
    Public Function FnzeroD(ByRef a As Double) As Single
        If System.Math.Abs(a) < 0.00001 Then
            FnzeroD = 1
        Else
            FnzeroD = 0
        End If
    End Function

    ''' <summary>
    ''' A looser zero test (0.0005) used where depths or recomputed coordinates carry accumulated
    ''' Single rounding, such as the depth comparison in LinesVisible.
    ''' </summary>
    Public Function fnzeroM1(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.0005 Then
            fnzeroM1 = 1
        Else
            fnzeroM1 = 0
        End If
    End Function

    ''' <summary>
    ''' Exact equality test that returns 1 or 0. Split edge pieces get their coordinates from the
    ''' same Mks bytes, so exact comparison is enough to find their shared ends.
    ''' </summary>
    Public Function fnSamePoint1(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
        If xa1 = xb1 And ya1 = yb1 Then
            fnSamePoint1 = 1
        Else
            fnSamePoint1 = 0
        End If
    End Function

    ''' <summary>
    ''' Puts in theta the direction of (X, Y) seen from (xc, yc), from 0 up to 360 counter-clockwise
    ''' from +x, in the degree units of the constants used here. The arctangent of the slope gives a
    ''' reference angle that Abs folds into 0..90, and the quadrant tests unfold it. Example: X = xc
    ''' with Y &lt; yc first gives 90, then 360 − 90 = 270.
    ''' </summary>
    Public Sub FindRealAngle(ByRef X As Single, ByRef Y As Single, ByRef xc As Single, ByRef yc As Single, ByRef theta As Single)
        If (xc - X) = 0.0F Then
            theta = 90.0F
        Else
            theta = FnArcTan((yc - Y) / (xc - X))
        End If
        theta = System.Math.Abs(theta)
        If X >= xc And Y < yc Then
            theta = 360.0F - theta
            Exit Sub
        End If
        If X < xc And Y < yc Then
            theta = 180.0F + theta
            Exit Sub
        End If
        If X < xc And Y >= yc Then
            theta = 180.0F - theta
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Widens the running bounds with ax1; the caller must seed amaxx and aminx with a real value
    ''' first, since this only ever grows the range.
    ''' </summary>
    Public Sub findmaxmin(ByRef ax1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
        If ax1 > amaxx Then amaxx = ax1
        If ax1 < aminx Then aminx = ax1
    End Sub

    ''' <summary>
    ''' Builds a 3×3 matrix for row vectors ([x y 1] × matrix) that rotates by theta about (RotX,
    ''' RotY); row 3 is the translation that keeps the pivot fixed. Check: at x = RotX, y = RotY, x'
    ''' = RotX·cos − RotY·sin − RotX·(cos − 1) + RotY·sin = RotX. Column 3 of rows 1 and 2 is never
    ''' written, so the caller must pass a freshly ReDim'd, zero-filled array.
    ''' </summary>
    Public Sub Rot2dMat(ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef done As Short, ByRef mat2d(,) As Single)
        mat2d(1, 1) = FnCos(theta)
        mat2d(1, 2) = FnSin(theta)
        mat2d(2, 1) = -FnSin(theta)
        mat2d(2, 2) = FnCos(theta)
        mat2d(3, 1) = -RotX * (FnCos(theta) - 1) + RotY * FnSin(theta)
        mat2d(3, 2) = -RotY * (FnCos(theta) - 1) - RotX * FnSin(theta)
        mat2d(3, 3) = 1
        done = 1
    End Sub

    ''' <summary>
    ''' Cohen–Sutherland style outcode of (X, Y) against the box: 1 left, 4 right, 2 below, 8 above.
    ''' A point below returns at once, so the below and above bits are never set together.
    ''' </summary>
    Public Sub psacodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef X As Single, ByRef Y As Single)
        Const lf As Integer = 1, rt As Integer = 4
        Const bot As Integer = 2, top As Integer = 8
        c = 0

        If X < mnx Then
            c = c Or lf
        ElseIf X > mxx Then
            c = c Or rt
        End If
        If Y < mny Then
            c = c Or bot
            Exit Sub
        End If
        If Y > mxy Then
            c = c Or top
        End If
    End Sub

    ''' <summary>
    ''' Classifies the segment from its two outcodes. 1 means both ends are inside. 2 means
    ''' rejected, either because inwin = 1 and an end is outside, or because both ends are beyond
    ''' the same side. 3 means an end is inside while nowsct is nonzero. 5 covers the rest, such as
    ''' a segment straddling the box. Every branch sets ok nonzero, so the While body runs exactly
    ''' once.
    ''' </summary>
    Public Sub psalidisiline(ByRef nowsct As Short, ByRef inwin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ok As Short)
        Dim code1, code2 As Short
        ok = 0

        While ok = 0
            psacodes(mnx, mny, mxx, mxy, code1, x1, y1)
            psacodes(mnx, mny, mxx, mxy, code2, x2, y2)
            If inwin = 1 And (code1 <> 0 Or code2 <> 0) Then
                ok = 2
            ElseIf (code1 = 0 Or code2 = 0) And nowsct <> 0 Then
                ok = 3
            ElseIf (code1 Or code2) = 0 Then
                ok = 1
            ElseIf (code1 And code2) <> 0 Then
                ok = 2
            Else
                ok = 5
            End If
        End While
    End Sub

    ''' <summary>
    ''' Serves as a rectangle overlap test. The second box's diagonal is classified against the
    ''' first box and, if rejected, the first box's diagonal against the second. With nowsct = inwin
    ''' = 0, ok ends as 1, 2 or 5, and 2 tells callers to skip the pair. Example: for (0,0)-(10,10)
    ''' and (20,0)-(30,10), each diagonal lies wholly beyond one side of the other box, so ok = 2.
    ''' </summary>
    Public Sub CheckPsalidisi(ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef ok As Short)
        Dim nowsct As Short
        Dim inwin As Short

        nowsct = 0 : inwin = 0
        psalidisiline(nowsct, inwin, pmnx, pmny, pmxx, pmxy, sx1, sy1, sx2, sy2, ok)
        If ok = 2 Then
            psalidisiline(nowsct, inwin, sx1, sy1, sx2, sy2, pmnx, pmny, pmxx, pmxy, ok)
        End If
    End Sub

    Public Sub findmaxminXYZ(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single)
        findmaxmin(x1, dmaxx, dminx)
        findmaxmin(y1, dmaxy, dminy)
        findmaxmin(z1, dmaxz, dminz)
    End Sub

    ''' <summary>
    ''' Projects the eight box corners through T2 in place and leaves their bounding box in the
    ''' module's MinX…MaxZ; the first corner seeds the bounds because findmaxmin can only widen
    ''' them.
    ''' </summary>
    Public Sub TransFindBoxMinMaxXYZ(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef x4 As Single, ByRef y4 As Single, ByRef z4 As Single, ByRef x5 As Single, ByRef y5 As Single, ByRef z5 As Single, ByRef x6 As Single, ByRef y6 As Single, ByRef z6 As Single, ByRef x7 As Single, ByRef y7 As Single, ByRef z7 As Single, ByRef x8 As Single, ByRef y8 As Single, ByRef z8 As Single, ByRef T2(,) As Single)
        TransForm3xyz(x1, y1, z1, T2)
        MinX = x1 : MaxX = x1
        MinY = y1 : MaxY = y1
        MinZ = z1 : MaxZ = z1

        findmaxminXYZ(x1, y1, z1, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x2, y2, z2, T2)
        findmaxminXYZ(x2, y2, z2, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x3, y3, z3, T2)
        findmaxminXYZ(x3, y3, z3, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x4, y4, z4, T2)
        findmaxminXYZ(x4, y4, z4, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x5, y5, z5, T2)
        findmaxminXYZ(x5, y5, z5, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x6, y6, z6, T2)
        findmaxminXYZ(x6, y6, z6, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x7, y7, z7, T2)
        findmaxminXYZ(x7, y7, z7, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
        TransForm3xyz(x8, y8, z8, T2)
        findmaxminXYZ(x8, y8, z8, MaxX, MinX, MaxY, MinY, MaxZ, MinZ)
    End Sub

    ''' <summary>
    ''' Transforms one point as the row vector [x y z 1] times the 4×4 mat2. MATmul forms the
    ''' product and MATputres stores it back into mat1 with done = 1; any other done leaves the
    ''' inputs unchanged.
    ''' </summary>
    Public Sub TransForm3xyz(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef mat2(,) As Single)
        Dim mat1(,) As Single
        ReDim mat1(1, 4)
        Dim done As Short

        mat1(1, 1) = X
        mat1(1, 2) = Y
        mat1(1, 3) = z
        mat1(1, 4) = 1

        MATmul(mat1, mat2, done)
        MATputres(mat1, done)

        If done = 1 Then
            X = mat1(1, 1)
            Y = mat1(1, 2)
            z = mat1(1, 3)
            ' Only in perspective mode (dim3 = 2) is the homogeneous w used: dividing by it
            ' shrinks distant points, while w = 0 leaves the undivided values.
            If dim3 = 2 Then
                If mat1(1, 4) <> 0 Then
                    X = X / mat1(1, 4)
                    Y = Y / mat1(1, 4)
                    z = z / mat1(1, 4)
                End If
            End If
        End If

        mat1 = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' The 2D counterpart of TransForm3xyz for [x y 1] and a 3×3 matrix, with no division by w,
    ''' which fits the affine mirror and rotation matrices built in this module.
    ''' </summary>
    Public Sub Transform2xy(ByRef X As Single, ByRef Y As Single, ByRef mat2(,) As Single)
        Dim mat1(,) As Single
        ReDim mat1(1, 3)
        Dim done As Short

        mat1(1, 1) = X
        mat1(1, 2) = Y
        mat1(1, 3) = 1

        MATmul(mat1, mat2, done)
        MATputres(mat1, done)

        If done = 1 Then
            X = mat1(1, 1)
            Y = mat1(1, 2)
        End If

        mat1 = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Oblique projection: identity plus row-3 terms, so x' = x − fz·cos(alpha)·z and y' = y −
    ''' fz·sin(alpha)·z, sliding depth along the alpha direction.
    ''' </summary>
    Public Sub oblique(ByRef alpha As Single, ByRef fz As Single, ByRef done As Short, ByRef mat3d(,) As Single)
        MATidn(mat3d)
        mat3d(3, 3) = 1
        mat3d(3, 1) = -fz * FnCos(alpha)
        mat3d(3, 2) = -fz * FnSin(alpha)
        done = 1
    End Sub

    ''' <summary>
    ''' Composes mat3d as rotation about y by alphay × rotation about x by alphax × translation (l,
    ''' M, n) × perspective, so a row vector is rotated, then moved, then projected. zc = 0 would
    ''' divide by zero, so it returns with done = 0 and mat3d untouched.
    ''' </summary>
    Public Sub perspective(ByRef l As Single, ByRef M As Single, ByRef n As Single, ByRef alphax As Single, ByRef alphay As Single, ByRef zc As Single, ByRef done As Short, ByRef mat3d(,) As Single)

        Dim mata As Single(,)
        Dim matb As Single(,)
        Dim matc As Single(,)
        Dim mato As Single(,)

        done = 0
        If zc = 0.0F Then Exit Sub

        ReDim mata(4, 4)
        ReDim matb(4, 4)
        ReDim matc(4, 4)
        ReDim mato(4, 4)

        done = 0

        mata(1, 1) = FnCos(alphay)
        mata(1, 3) = -FnSin(alphay)
        mata(2, 2) = 1
        mata(3, 1) = FnSin(alphay)
        mata(3, 3) = FnCos(alphay)
        mata(4, 4) = 1

        matb(1, 1) = 1
        matb(2, 2) = FnCos(alphax)
        matb(2, 3) = FnSin(alphax)
        matb(3, 2) = -FnSin(alphax)
        matb(3, 3) = FnCos(alphax)
        matb(4, 4) = 1

        matc(1, 1) = 1
        matc(2, 2) = 1
        matc(3, 3) = 1
        ' Column 4 of row 3 makes w = 1 − z/zc. Example: at z = zc/2, w = 0.5, and TransForm3xyz
        ' (with dim3 = 2) doubles x and y.
        matc(3, 4) = -1 / zc
        matc(4, 4) = 1

        MATidn(mato)
        mato(4, 1) = l
        mato(4, 2) = M
        mato(4, 3) = n

        MATmul(mata, matb, done)
        MATputres(mat3d, done)
        MATmul(mat3d, mato, done)
        MATputres(mat3d, done)
        MATmul(mat3d, matc, done)
        MATputres(mat3d, done)

        mata = Nothing

        matb = Nothing
        matc = Nothing
        mato = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' The rotation part of perspective alone: a parallel projection after turning the model by
    ''' alphay about y and alphax about x.
    ''' </summary>
    Public Sub axonometric(ByRef alphax As Single, ByRef alphay As Single, ByRef done As Short, ByRef mat3d(,) As Single)

        Dim mata As Single(,)
        Dim matb As Single(,)

        ReDim mata(4, 4)
        ReDim matb(4, 4)
        done = 0

        mata(1, 1) = FnCos(alphay)
        mata(1, 3) = -FnSin(alphay)
        mata(2, 2) = 1
        mata(3, 1) = FnSin(alphay)
        mata(3, 3) = FnCos(alphay)
        mata(4, 4) = 1

        matb(1, 1) = 1
        matb(2, 2) = FnCos(alphax)
        matb(2, 3) = FnSin(alphax)
        matb(3, 2) = -FnSin(alphax)
        matb(3, 3) = FnCos(alphax)
        matb(4, 4) = 1

        MATmul(mata, matb, done)
        MATputres(mat3d, done)
        mata = Nothing
        matb = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Builds in mat2d the reflection across the line through the two points: translate the line's
    ''' anchor to the origin, rotate by alpha, flip, rotate back, translate back. alpha is minus the
    ''' line's slope angle, so the rotation lays the line along the x axis, where negating y
    ''' reflects. Coincident points or no anchor leave done = 0 and mat2d unchanged.
    ''' </summary>
    Public Sub mirror2dmat(ByRef mirx1 As Single, ByRef miry1 As Single, ByRef mirx2 As Single, ByRef miry2 As Single, ByRef done As Short, ByRef mat2d(,) As Single)
        Dim a As Single, B As Single, g As Single
        Dim ActMidx As Single, ActMidy As Single, oks As Short
        Dim alpha As Single
        Dim mat1(,) As Single, mat2(,) As Single, mat3(,) As Single, mat4(,) As Single, mat5(,) As Single

        done = 0
        ReDim mat1(3, 3), mat2(3, 3), mat3(3, 3), mat4(3, 3), mat5(3, 3)
        MATidn(mat1)
        MATidn(mat2)
        MATidn(mat3)

        eftheia(mirx1, miry1, mirx2, miry2, a, B, g)
        If System.Math.Abs(a) + System.Math.Abs(B) = 0.0F Then
            GoTo mirexit
        End If

        If B <> 0.0F Then
            alpha = -FnArcTan(-a / B)
        Else
            alpha = -90.0F
        End If
        ' The anchor is where the line meets the x axis, given as the points (1,0)-(2,0); only a
        ' line parallel to it returns oks = 0, and it is then anchored on the y axis instead.
        LineIntersec(mirx1, miry1, mirx2, miry2, 1, 0, 2, 0, ActMidx, ActMidy, oks)
        If oks = 0 Then
            LineIntersec(mirx1, miry1, mirx2, miry2, 0, 1, 0, 2, ActMidx, ActMidy, oks)
            If oks = 0 Then
                GoTo mirexit
            Else
                If alpha = 0.0F Then
                    mat1(2, 2) = -1
                Else
                    mat1(1, 1) = -1
                End If
            End If
        Else
            If alpha = 0.0F Then
                mat1(1, 1) = -1
            Else
                mat1(2, 2) = -1
            End If
        End If

        ' Example for the horizontal line y = 2: the anchor is (0, 2) and alpha = 0, so y = 5
        ' becomes 3, then −3, then −1, its mirror image about y = 2.
        mat2(3, 1) = -ActMidx
        mat2(3, 2) = -ActMidy
        mat3(3, 1) = ActMidx
        mat3(3, 2) = ActMidy

        mat4(1, 1) = FnCos(alpha)
        mat4(1, 2) = FnSin(alpha)
        mat4(2, 1) = -FnSin(alpha)
        mat4(2, 2) = FnCos(alpha)
        mat4(3, 3) = 1
        mat5(1, 1) = FnCos(alpha)
        mat5(1, 2) = -FnSin(alpha)
        mat5(2, 1) = FnSin(alpha)
        mat5(2, 2) = FnCos(alpha)
        mat5(3, 3) = 1

        MATmul(mat2, mat4, done)
        MATputres(mat2, done)
        MATmul(mat2, mat1, done)
        MATputres(mat2, done)
        MATmul(mat2, mat5, done)
        MATputres(mat2, done)
        MATmul(mat2, mat3, done)
        MATputres(mat2d, done)

        done = 1
mirexit:
        mat1 = Nothing
        mat2 = Nothing
        mat4 = Nothing
        mat3 = Nothing
        mat5 = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Adds 1 to ok when (x0, y0) counts as on the segment, so LineIntersec can test two segments
    ''' and look for a total of 2. For a point already on the segment's infinite line, as
    ''' InterSection's result is, the box test alone means lying between the ends. The endpoint and
    ''' distance-sum tests catch points that rounding pushes just outside the box.
    ''' </summary>
    Public Sub CheckPointOnLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef ok As Single)
        Dim dist0 As Single, dist1 As Single, dist2 As Single
        Dim lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single

        lx1 = x1 : ly1 = y1
        lx2 = x2 : ly2 = y2
        SwapSingle(lx1, ly1, lx2, ly2)
        If lx1 <= x0 And x0 <= lx2 And ly1 <= y0 And y0 <= ly2 Then
            ok = ok + 1
            Exit Sub
        End If
        If Fnzero(x1 - x0) = 1 And Fnzero(y1 - y0) = 1 Then
            ok = ok + 1
            Exit Sub
        End If
        If Fnzero(x2 - x0) = 1 And Fnzero(y2 - y0) = 1 Then
            ok = ok + 1
            Exit Sub
        End If
        Distance(x1, y1, x2, y2, dist0)
        Distance(x1, y1, x0, y0, dist1)
        Distance(x2, y2, x0, y0, dist2)
        If Fnzero(dist0 - dist1 - dist2) = 1 Then
            ok = ok + 1
        End If
    End Sub

    ''' <summary>
    ''' Works in Double so that squaring large coordinates loses less precision before the root; the
    ''' result is rounded back to Single.
    ''' </summary>
    Public Sub Distance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef D As Single)
        Dim xd1 As Double, yd1 As Double, xd2 As Double, yd2 As Double, dd As Double

        xd1 = x1 : yd1 = y1
        xd2 = x2 : yd2 = y2
        dd = System.Math.Sqrt((xd1 - xd2) ^ 2 + (yd1 - yd2) ^ 2)
        D = CSng(dd)
    End Sub

    ''' <summary>
    ''' Turns the plan segment into a vertical wall: a quad from za + StathZ1 up to za + StathZ1 +
    ''' StathZ2 with the same x-y ends at top and bottom, stored as one face by ShowRealEpipedo with
    ''' energ = 1. Example: za = 0, StathZ1 = 1 and StathZ2 = 3 give a wall from z = 1 to z = 4. A
    ''' zero height StathZ2, or dim3 = 0, stores nothing.
    ''' </summary>
    Public Sub Show3DLines(ByRef xa1 As Single, ByRef ya1 As Single, ByRef za1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef za2 As Single, ByRef StathZ1 As Single, ByRef StathZ2 As Single, ByRef mat3d(,) As Single, ByRef DrawClr As Short)
        Dim xx1, xx2, yy1, yy2, sx As Single
        Dim sdim As Short
        Dim pol(,) As Single
        Dim ess As Short, es2 As Short
        If dim3 <> 0 Then

            If StathZ2 = 0.0F Then Exit Sub

            xx1 = xa1 : yy1 = ya1
            xx2 = xa2 : yy2 = ya2
            sx = StathZ1 + StathZ2
            sdim = 4

            ReDim pol(4, 3)
            pol(1, 1) = xx1
            pol(1, 2) = yy1
            pol(1, 3) = za1 + StathZ1
            pol(2, 1) = xx2
            pol(2, 2) = yy2
            pol(2, 3) = za2 + StathZ1
            pol(3, 1) = xx2
            pol(3, 2) = yy2
            pol(3, 3) = za2 + sx
            pol(4, 1) = xx1
            pol(4, 2) = yy1
            pol(4, 3) = za1 + sx

            ess = 1
            ShowRealEpipedo(ess, sdim, pol, mat3d, DrawClr, es2)
            ' es2 = −1 is the cancel signal from ShowRealEpipedo; setting Esc makes Studio3D stop
            ' reading records.
            If es2 = -1 Then
                Esc = 1
                Exit Sub
            End If
            Erase pol
            frmemory()
        End If
    End Sub

    ''' <summary>
    ''' Reads one record from dhandle and unpacks it. Bytes 1–2 hold PolyOn. Bytes 3–34 hold eight
    ''' Singles: both end points, then Sz1 and Sz2. Byte 35 is PlaneOn as a character code. Bytes
    ''' 36–41 hold Lxrv, paxos and DrawSt as 2-byte integers. These offsets assume reclen is 41, as
    ''' Studio3D passes.
    ''' </summary>
    Public Sub GetRec(ByRef reclen As Single, ByRef dhandle As Short, ByRef PolyOn As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Sz1 As Single, ByRef Sz2 As Single, ByRef PlaneOn As Short, ByRef Lxrv As Short, ByRef paxos As Short, ByRef DrawSt As Short)
        Dim stix As String
        Dim fa As Short
        fa = Fni(reclen)
        stix = Space(reclen)
        asmreadfToString(dhandle, stix, fa)

        PolyOn = cvi(Mid(stix, 1, 2))
        x1 = cvs(Mid(stix, 3, 4))
        y1 = cvs(Mid(stix, 7, 4))
        z1 = cvs(Mid(stix, 11, 4))
        x2 = cvs(Mid(stix, 15, 4))
        y2 = cvs(Mid(stix, 19, 4))
        z2 = cvs(Mid(stix, 23, 4))
        Sz1 = cvs(Mid(stix, 27, 4))
        Sz2 = cvs(Mid(stix, 31, 4))
        PlaneOn = LibMath.Asc(Mid(stix, 35, 1))
        Lxrv = cvi(Mid(stix, 36, 2))
        paxos = cvi(Mid(stix, 38, 2))
        DrawSt = cvi(Mid(stix, 40, 2))
        stix = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Chooses Synt as the smaller of the x and y screen-per-model ratios so the whole box fits,
    ''' then stretches each Max so the box fills its screen axis at that scale. Example: scrwx =
    ''' 600, scrwy = 400, x 0..100, y 0..200 give zx = 6, zy = 2, Synt = 2. Then fx = 3 moves MaxX
    ''' to 300, while y stays 0..200. Any zero range leaves the bounds and Synt as they were.
    ''' </summary>
    Public Sub Zoom3DRange()
        Dim wx As Single, wy As Single, wz As Single
        Dim zx As Single, zy As Single
        Dim fx As Single, fy As Single, fz As Single

        If (MaxX - MinX) <> 0 And (MaxY - MinY) <> 0 And (MaxZ - MinZ) <> 0 Then
            wx = scrwx
            wy = scrwy
            wz = scrwz
            zx = wx / (MaxX - MinX)
            zy = wy / (MaxY - MinY)
            If zx <= zy Then
                Synt = zx
            Else
                Synt = zy
            End If
            fx = wx / ((MaxX - MinX) * Synt)
            fy = wy / ((MaxY - MinY) * Synt)
            fz = wz / ((MaxZ - MinZ) * Synt)
            MaxX = MinX + (MaxX - MinX) * fx
            MaxY = MinY + (MaxY - MinY) * fy
            MaxZ = MinZ + (MaxZ - MinZ) * fz
        End If
    End Sub

    ''' <summary>
    ''' Orders the x pair and the y pair independently so that xx1 &lt;= xx2 and yy1 &lt;= yy2;
    ''' afterwards the values describe the box the points span, not necessarily the original points.
    ''' </summary>
    Public Sub SwapSingle(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single)
        If xx1 > xx2 Then Swap(xx1, xx2)
        If yy1 > yy2 Then Swap(yy1, yy2)
    End Sub

    ''' <summary>
    ''' Line through two points as a·x + B·y + g = 0, with a = y1 − y2 and B = x2 − x1; coincident
    ''' points give a = B = 0, which callers check. Example: (0,0)-(2,2) gives a = −2, B = 2, g = 0.
    ''' </summary>
    Public Sub eftheia(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef a As Single, ByRef B As Single, ByRef g As Single)
        a = y1 - y2
        B = x2 - x1
        g = -x1 * a - y1 * B
    End Sub

    ''' <summary>
    ''' Foot of the perpendicular from (x0, y0) to the line through the two points; a single point,
    ''' or a vertical or horizontal line, is answered directly. Example of the general case: line
    ''' (0,0)-(2,2) and point (2,0) give slope = 1, cross = 0, islope = 1, cc = 2, so xp = −2/2 + 2
    ''' = 1 and yp = 2/2 = 1.
    ''' </summary>
    Public Sub VertFromPointToLine(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xp As Single, ByRef yp As Single)
        Dim slope As Single, islope As Single, cross As Single, cc As Single

        If x1 = x2 And y1 = y2 Then
            xp = x1
            yp = y1
            Exit Sub
        End If
        If Fnzero(x1 - x2) = 1 Then
            xp = x1
            yp = y0
            Exit Sub
        End If
        If Fnzero(y1 - y2) = 1 Then
            xp = x0
            yp = y1
            Exit Sub
        End If
        slope = (y1 - y2) / (x1 - x2)
        cross = (y2 * x1 - y1 * x2) / (y1 - y2)
        islope = (x1 - x2) / (y1 - y2)
        cc = cross + slope * y0 + x0
        xp = -cc / (islope ^ 2 + 1) + slope * y0 + x0
        yp = cc / (islope + slope)
    End Sub

    ''' <summary>
    ''' Midpoint of the segment; sorting the coordinates first does not change it.
    ''' </summary>
    Public Sub LineCenter(ByRef x1m As Single, ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, ByRef xb As Single, ByRef yb As Single)
        Dim lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single

        If x1m = x2m And y1m = y2m Then
            xb = x1m
            yb = y1m
            Exit Sub
        End If
        lx1 = x1m : ly1 = y1m
        lx2 = x2m : ly2 = y2m
        SwapSingle(lx1, ly1, lx2, ly2)
        xb = lx1 + (lx2 - lx1) / 2
        yb = ly1 + (ly2 - ly1) / 2
    End Sub

    ''' <summary>
    ''' Sets dne to 0 when the lines are parallel or degenerate and to 1 when the infinite lines
    ''' meet outside at least one segment. It is 2 when the point lies on both segments, and
    ''' InterSection's own 2 for a shared endpoint is also kept.
    ''' </summary>
    Public Sub LineIntersec(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short)
        Dim onl As Single

        InterSection(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, dne)
        If dne <> 0 Then
            onl = 0
            CheckPointOnLine(xa1, ya1, xa2, ya2, xn, yn, onl)
            CheckPointOnLine(xb1, yb1, xb2, yb2, xn, yn, onl)
            If onl = 2 Then
                dne = 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Intersects the two infinite lines in eftheia form and returns dne = 1 with the point. A
    ''' degenerate or parallel pair (determinant near zero by FnzeroS) returns dne = 0. A shared
    ''' endpoint is returned directly with dne = 2.
    ''' </summary>
    Public Sub InterSection(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short)
        Dim a1 As Single, b1 As Single, g1 As Single
        Dim a2 As Single, b2 As Single, g2 As Single
        Dim da1 As Double, db1 As Double, dg1 As Double
        Dim da2 As Double, db2 As Double, dg2 As Double
        Dim xd As Double, yd As Double

        dne = 0
        eftheia(xa1, ya1, xa2, ya2, a1, b1, g1)
        If System.Math.Abs(a1) + System.Math.Abs(b1) = 0 Then Exit Sub
        eftheia(xb1, yb1, xb2, yb2, a2, b2, g2)
        If System.Math.Abs(a2) + System.Math.Abs(b2) = 0 Then Exit Sub
        If FnzeroS(a1 * b2 - b1 * a2) = 1 Then Exit Sub

        If FnzeroS(xa1 - xb1) = 1 And FnzeroS(ya1 - yb1) = 1 Or FnzeroS(xa1 - xb2) = 1 And FnzeroS(ya1 - yb2) = 1 Then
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

        da1 = a1
        da2 = a2
        db1 = b1
        db2 = b2
        dg1 = g1
        dg2 = g2
        ' When one line is nearly horizontal (a ≈ 0), its equation gives y at once and the other
        ' line gives x; this avoids dividing by a tiny a in the general formula.
        If FnzeroD(da1) = 1 And da2 <> 0 And db1 <> 0 Then
            yd = -dg1 / db1
            xd = -(dg2 + db2 * yd) / da2
        ElseIf FnzeroD(da2) = 1 And da1 <> 0 And db2 <> 0 Then
            yd = -dg2 / db2
            xd = -(dg1 + db1 * yd) / da1
        Else
            If da1 = 0 Then Exit Sub
            ' Eliminating x from the two equations gives y·(a1·b2 − b1·a2) = a2·g1 − a1·g2.
            ' Example: (0,0)-(2,2) and (0,2)-(2,0) give a1 = −2, b1 = 2, g1 = 0, a2 = 2, b2 = 2,
            ' g2 = −4, so y = −8/−8 = 1 and x = −(2 + 0)/−2 = 1.
            yd = (da2 * dg1 - da1 * dg2) / (da1 * db2 - db1 * da2)
            xd = -(db1 * yd + dg1) / da1
        End If
        xn = CSng(xd)
        yn = CSng(yd)
        dne = 1
    End Sub

    ''' <summary>
    ''' Plane a·x + B·y + c·z + D = 0 through three points. The normal comes from Newell's sums,
    ''' which stay stable for nearly collinear points. It is then divided by a chosen component: a
    ''' if nonzero and no larger in magnitude than the others, else B under the same test, else c.
    ''' Example: (0,0,0), (1,0,0), (0,1,0) give a = B = 0 and c = 1, so the plane is z = 0 with D =
    ''' 0.
    ''' </summary>
    Public Sub Planevolumerow(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef a As Single, ByRef B As Single, ByRef c As Single, ByRef D As Single)
        Dim dv As Single

        a = (y1 - y2) * (z1 + z2) + (y2 - y3) * (z2 + z3) + (y3 - y1) * (z3 + z1)
        B = (z1 - z2) * (x1 + x2) + (z2 - z3) * (x2 + x3) + (z3 - z1) * (x3 + x1)
        c = (x1 - x2) * (y1 + y2) + (x2 - x3) * (y2 + y3) + (x3 - x1) * (y3 + y1)
        If a <> 0 And System.Math.Abs(a) <= System.Math.Abs(B) And System.Math.Abs(a) <= System.Math.Abs(c) Then
            dv = a
        ElseIf B <> 0 And System.Math.Abs(B) <= System.Math.Abs(a) And System.Math.Abs(B) <= System.Math.Abs(c) Then
            dv = B
        Else
            dv = c
        End If
        If dv <> 0 Then
            a = a / dv
            B = B / dv
            c = c / dv
        End If
        D = -(a * x1 + B * y1 + c * z1)
    End Sub

    ''' <summary>
    ''' Appends a vertex as 12 bytes (three Mks Singles) unless the same bytes are already in the
    ''' list, so a polygon's shared segment ends are kept once and vertex order follows first
    ''' appearance.
    ''' </summary>
    Public Sub AddNewVetrex(ByRef Vertex As String, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single)
        Dim maxV As Short, v As Short
        Dim sti As String

        maxV = Len(Vertex) / 12
        sti = Mks(x1) & Mks(y1) & Mks(z1)
        If maxV = 0 Then
            Vertex = sti
            Exit Sub
        End If
        For v = 1 To maxV
            If Mid(Vertex, (v - 1) * 12 + 1, 12) = sti Then
                sti = Nothing
                Exit Sub
            End If
        Next
        Vertex = Vertex & sti
        sti = Nothing
        frmemory()
    End Sub

    Public Sub Clear3DScreen()
        If DxfOutPut = 1 Then
        End If
    End Sub

    ''' <summary>
    ''' Reads an optional cutting line from "3d_Vert.tmp" and turns it into the plane TPlane. The
    ''' first 16 bytes are the line's end points and bytes 17–24 a reference point off the line. It
    ''' also rotates mat2d (a ByRef array that Studio3D keeps using) by theta − 90 about the origin,
    ''' where theta is the direction from the reference point's foot on the line to the point. With
    ''' no file, TPlane stays empty and TestSgn 0.
    ''' </summary>
    Public Sub GetTomiPlane(ByRef TPlane As String, ByRef TestSgn As Single, ByRef mat3d(,) As Single, ByRef mat2d(,) As Single, ByRef dim3 As Short, ByRef Xcnt As Single, ByRef Ycnt As Single, ByRef Zcnt As Single)
        Dim matr(,) As Single
        Dim x1, y1, z1, x2, y2, z2, x3, y3, z3, x4, y4, z4 As Single
        Dim xp, yp, theta, rx, ry As Single
        Dim pa, pb, pc, pd, tst As Single
        Dim stv, sti, fname As String
        Dim done As Short

        TPlane = Nothing
        TestSgn = 0
        fname = "3d_Vert.tmp"
        stv = Nothing
        ' The file is read only when FnExist returns 0, the same result on which ShowRealEpipedo
        ' deletes its temporary files.
        If FnExist(fname) = 0 Then
            FileOpen(1, fname, OpenMode.Binary)
            sti = New String(LibMath.Chr(0), 24)
            FileGet(1, sti)
            stv = sti
            LibFileIO.FileClose(1)
            sti = Nothing
        End If
        If stv <> vbNullString Then
            GetFourCvs(stv, x1, y1, x2, y2)
            z1 = 0
            z2 = 0
            ' The third point lies straight above (x1, y1) at height 1, so the plane is the
            ' vertical plane through the cutting line.
            x3 = x1
            y3 = y1
            z3 = 1
            x4 = cvs(Mid(stv, 17, 4))
            y4 = cvs(Mid(stv, 21, 4))
            z4 = 0
            VertFromPointToLine(x4, y4, x1, y1, x2, y2, xp, yp)
            FindRealAngle(x4, y4, xp, yp, theta)
            theta = theta - 90
            ReDim matr(3, 3)
            rx = 0
            ry = 0
            Rot2dMat(theta, rx, ry, done, matr)
            MATmul(mat2d, matr, done)
            MATputres(mat2d, done)
            matr = Nothing
            ' In perspective mode the points are centred exactly as Studio3D centres the model
            ' records, so the plane lines up with the faces.
            If dim3 = 2 Then
                x1 = x1 - Xcnt
                y1 = y1 - Ycnt
                z1 = z1 - Zcnt
                x2 = x2 - Xcnt
                y2 = y2 - Ycnt
                z2 = z2 - Zcnt
                x3 = x3 - Xcnt
                y3 = y3 - Ycnt
                z3 = z3 - Zcnt
                x4 = x4 - Xcnt
                y4 = y4 - Ycnt
                z4 = z4 - Zcnt
            End If
            Transform2xy(x1, y1, mat2d)
            Transform2xy(x2, y2, mat2d)
            Transform2xy(x3, y3, mat2d)
            Transform2xy(x4, y4, mat2d)
            ' y and z are swapped to match the column swap ShowRealEpipedo makes on every face
            ' vertex before clipping.
            Swap(y1, z1)
            Swap(y2, z2)
            Swap(y3, z3)
            Swap(y4, z4)
            Planevolumerow(x1, y1, z1, x2, y2, z2, x3, y3, z3, pa, pb, pc, pd)
            TPlane = Mks(pa) & Mks(pb) & Mks(pc) & Mks(pd)
            tst = pa * x4 + pb * y4 + pc * z4 + pd
            ' TestSgn takes the sign opposite to the reference point's side, so TomiSxediou
            ' removes the far side and keeps the side holding the reference point.
            TestSgn = -System.Math.Sign(tst)
            stv = Nothing
        End If
        fname = Nothing
        stv = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Main entry. It reads file3d, sets up the module state, stores every wall and face through
    ''' ShowRealEpipedo, then runs the energ = 2 pass that splits, hides and draws. ok3d comes in as
    ''' the DXF switch and goes out as 1 only if the run was not cancelled and at least one edge was
    ''' drawn.
    ''' </summary>
    Public Sub Studio3D(ByRef methds As Short, ByRef file3d As String, ByRef mat3d(,) As Single, ByRef prdim3 As Short, ByRef ok3d As Short)
        Dim Vr(,) As Single
        Dim mat2d(,) As Single
        Dim stavera(,) As Single
        Dim fileexist As Single, Nrec As Single, mrec As Single, I As Single
        Dim zr1 As Single, zr2 As Single, Sz1 As Single, Sz2 As Single
        Dim VSz1 As Single, VSz2 As Single
        Dim xc, yc, zc, xp2, yp2, zp2 As Single
        Dim x1, y1, xk, yk As Single
        Dim x3d1, y3d1, z3d1, x3d2, y3d2, z3d2 As Single
        Dim cx3, cy3, cz3, cx4, cy4, cz4, cx5, cy5, cz5 As Single
        Dim cx6, cy6, cz6, cx7, cy7, cz7, cx8, cy8, cz8 As Single
        Dim fx, fy, fz, hh, hs, hx As Short
        Dim thndl1 As Short, opened As Short, closed As Short
        Dim PolyOn As Short, PlaneOn As Short, Lxrv As Short, paxos As Short, DrawSt As Short
        Dim VLxrv As Short, savc As Short, energ As Short, maxV As Short, v As Short, okdone As Short
        Dim oknewvd As Short
        Dim Vertex As String
        Dim sr As String, sry2m As String
        Dim width As Integer

        modUpgradeFunctions.Latos = 0.0F
        ' horind and the window corners must be set before textgraphics and scrwx are computed
        ' from them.
        horind = 1
        viewcl = 255
        width = 80

        SwpM = 1
        tx1 = 9 : ty1 = 3
        tx2 = width - 2 : ty2 = prgGlobals.lastline - 5
        HasVetr = 0
        methodos = methds
        dim3 = prdim3
        DxfOutPut = ok3d
        ' Cleared here so that every early exit reports failure.
        ok3d = 0

        textgraphics(tx1, ty1, fz, hh, fy, hs)
        textgraphics(tx2, ty2, fy, hs, fx, hx)
        ' Screen extents of the window from the pixel corners returned by textgraphics; minscry
        ' sits at the bottom row so that y can grow upward.
        scrwx = (fx - fz + 1) / horind
        scrwy = hx - hh + 1
        scrwz = scrwy
        minscrx = fz : minscry = scrwy + hh

        FileSize(file3d, fileexist)
        ' fileexist holds the file size in bytes; an empty or missing file draws nothing.
        If fileexist = 0 Then Exit Sub

        Esc = 0 ' 1 if you press Esc
        mrec = 41.0F
        Openf(0, 0, file3d, thndl1, opened, 1, False)
        ' Example: 410 bytes hold 10 records; the first carries the model bounds, leaving Nrec = 9
        ' segment records.
        Nrec = Int(fileexist / mrec) - 1.0F
        ' The header record's two points are the model's bounding corners; they are sorted after
        ' reading because either corner may come first.
        GetRec(mrec, thndl1, PolyOn, MinX, MinY, MinZ, MaxX, MaxY, MaxZ, zr1, zr2, PlaneOn, Lxrv, paxos, DrawSt)
        SwapSingle(MinX, MinY, MaxX, MaxY)
        If MinZ > MaxZ Then
            Swap(MinZ, MaxZ)
        End If

        ' Perspective mode moves the model's centre to the origin so the projection is centred;
        ' every later record is shifted by the same xc, yc, zc.
        If (dim3 = 2) Then
            xc = MinX + (MaxX - MinX) / 2.0F
            yc = MinY + (MaxY - MinY) / 2.0F
            zc = MinZ + (MaxZ - MinZ) / 2.0F
            MinX = MinX - xc : MaxX = MaxX - xc
            MinY = MinY - yc : MaxY = MaxY - yc
            MinZ = MinZ - zc : MaxZ = MaxZ - zc
        End If

        ReDim mat2d(3, 3)
        x1 = MinX : y1 = MinY
        xk = MaxX : yk = MinY
        ' The mirror line is horizontal at y = MinY, so mat2d reflects every plan y about the
        ' model's lower edge.
        mirror2dmat(x1, y1, xk, yk, oknewvd, mat2d)

        GetTomiPlane(TPlane, TestSgn, mat3d, mat2d, dim3, xc, yc, zc)
        Transform2xy(MinX, MinY, mat2d)
        Transform2xy(MaxX, MaxY, mat2d)
        ' Re-sorted because the reflection, and any cutting-plane rotation, can swap which corner
        ' is smaller.
        SwapSingle(MinX, MinY, MaxX, MaxY)
        ' On screen a 10% margin is added on each side, e.g. x 0..100 becomes −10..110, so edges
        ' do not touch the window border.
        If DxfOutPut = 0 Then
            xp2 = System.Math.Abs(MaxX - MinX) / 10.0F
            MinX = MinX - xp2
            MaxX = MaxX + xp2
            yp2 = System.Math.Abs(MaxY - MinY) / 10.0F
            MinY = MinY - yp2
            MaxY = MaxY + yp2
            zp2 = System.Math.Abs(MaxZ - MinZ) / 10.0F
            MinZ = MinZ - zp2
            MaxZ = MaxZ + zp2
        End If
        If SwpM = 1 Then
            Swap(MaxZ, MaxY)
            Swap(MinZ, MinY)
        End If

        ' The eight corners of the padded box are projected through mat3d so Zoom3DRange can scale
        ' the projected box, not the raw model, to the window.
        x3d1 = MinX : y3d1 = MinY : z3d1 = MinZ
        x3d2 = MinX : y3d2 = MaxY : z3d2 = MinZ
        cx3 = MaxX : cy3 = MaxY : cz3 = MinZ
        cx4 = MaxX : cy4 = MinY : cz4 = MinZ
        cx5 = MinX : cy5 = MinY : cz5 = MaxZ
        cx6 = MinX : cy6 = MaxY : cz6 = MaxZ
        cx7 = MaxX : cy7 = MaxY : cz7 = MaxZ
        cx8 = MaxX : cy8 = MinY : cz8 = MaxZ
        TransFindBoxMinMaxXYZ(x3d1, y3d1, z3d1, x3d2, y3d2, z3d2, cx3, cy3, cz3, cx4, cy4, cz4, cx5, cy5, cz5, cx6, cy6, cz6, cx7, cy7, cz7, cx8, cy8, cz8, mat3d)
        Zoom3DRange()
        Vertex = Nothing : PlaneOn = 0

        For I = 1 To Nrec
            GetRec(mrec, thndl1, PolyOn, x3d1, y3d1, z3d1, x3d2, y3d2, z3d2, Sz1, Sz2, PlaneOn, Lxrv, paxos, DrawSt)
            If (dim3 = 2) Then
                x3d1 -= xc : y3d1 -= yc : z3d1 -= zc
                x3d2 -= xc : y3d2 -= yc : z3d2 -= zc
            End If
            Transform2xy(x3d1, y3d1, mat2d)
            Transform2xy(x3d2, y3d2, mat2d)

            ' PolyOn = 1 starts a new polygon: the previous one is closed first, and when PlaneOn
            ' = 1 the new polygon takes its layer and heights from this first record. PolyOn = 0
            ' closes any open polygon without starting one.
            If PolyOn <> 0 Then
                If PolyOn = 1 Then
                    If Vertex <> vbNullString Then
                        CloseVertex(Vertex, maxV, Vr, v, VSz1, VSz2, energ, mat3d, VLxrv, okdone)
                    End If
                    If PlaneOn = 1 Then
                        VLxrv = Lxrv
                        VSz1 = Sz1
                        VSz2 = Sz2
                    End If
                End If
                ' Only segments with PlaneOn = 1 contribute vertices, so only flagged polygons get
                ' bottom and top faces.
                If PlaneOn = 1 Then
                    AddNewVetrex(Vertex, x3d1, y3d1, z3d1)
                    AddNewVetrex(Vertex, x3d2, y3d2, z3d2)
                End If
            Else
                If Vertex <> vbNullString Then
                    CloseVertex(Vertex, maxV, Vr, v, VSz1, VSz2, energ, mat3d, VLxrv, okdone)
                End If
            End If

            ' Every segment, polygon member or not, also becomes a wall face.
            Show3DLines(x3d1, y3d1, z3d1, x3d2, y3d2, z3d2, Sz1, Sz2, mat3d, Lxrv)
            sr = sry2m
            If sr = LibMath.Chr(27) Then
                Esc = 1
            End If
            If Esc = 1 Then
                GoTo lblai
            End If
        Next

        ' The last polygon has no following record to close it, so it is closed here; a cancel
        ' jumps past this to lblai.
        If Vertex <> vbNullString Then
            CloseVertex(Vertex, maxV, Vr, v, VSz1, VSz2, energ, mat3d, VLxrv, okdone)
        End If
lblai:

        ' energ = 2 with a dummy 1×1 array runs the split, hide and draw pass over every face
        ' stored during this run.
        Closef(thndl1, closed)
        ReDim stavera(1, 1)
        savc = 3
        energ = 2
        ShowRealEpipedo(energ, maxV, stavera, mat3d, savc, okdone)
        Erase stavera : frmemory()
        If Esc = 0 Then
            ok3d = 1
            If DxfOutPut = 0 Then
                kleidimouse(sr)
            End If
        End If
        ' Drawing finished but nothing visible was drawn, so the run still reports failure.
        If ok3d = 1 And HasVetr = 0 Then
            ok3d = 0
        End If
    End Sub

    ''' <summary>
    ''' Turns the collected plan vertices into horizontal faces: a bottom face at each vertex's z +
    ''' VSz1 and, when VSz2 differs from VSz1, a top face at z + VSz1 + VSz2. Example: z = 0, VSz1 =
    ''' 1, VSz2 = 3 give faces at 1 and 4. Fewer than three distinct vertices store nothing, but
    ''' Vertex is cleared either way.
    ''' </summary>
    Private Sub CloseVertex(ByRef Vertex As String, ByRef maxV As Short, ByRef Vr As Single(,), ByRef v As Short, ByRef VSz1 As Single, ByRef VSz2 As Single, ByRef energ As Short, ByRef mat3d As Single(,), ByRef VLxrv As Short, ByRef okdone As Short)
        If Vertex <> vbNullString Then
            maxV = Int(Len(Vertex) / 12)

            If maxV >= 3 Then
                ReDim Vr(maxV, 3)

                For v = 1 To maxV
                    Vr(v, 1) = cvs(Mid(Vertex, (v - 1) * 12 + 1, 4))
                    Vr(v, 2) = cvs(Mid(Vertex, (v - 1) * 12 + 5, 4))
                    Vr(v, 3) = cvs(Mid(Vertex, (v - 1) * 12 + 9, 4)) + VSz1
                Next

                energ = 1
                ShowRealEpipedo(energ, maxV, Vr, mat3d, VLxrv, okdone)
                If okdone = -1 Then Esc = 1

                If VSz2 <> VSz1 Then
                    Erase Vr
                    frmemory()
                    ReDim Vr(maxV, 3)
                    For v = 1 To maxV
                        Vr(v, 1) = cvs(Mid(Vertex, (v - 1) * 12 + 1, 4))
                        Vr(v, 2) = cvs(Mid(Vertex, (v - 1) * 12 + 5, 4))
                        Vr(v, 3) = cvs(Mid(Vertex, (v - 1) * 12 + 9, 4)) + VSz1 + VSz2
                    Next

                    energ = 1
                    ShowRealEpipedo(energ, maxV, Vr, mat3d, VLxrv, okdone)
                End If

                Erase Vr
                frmemory()
            End If
            Vertex = vbNullString
        End If
    End Sub

    ''' <summary>
    ''' Emits one projected edge. In DXF mode it is written relative to (MinX, MinY) at z = 0.
    ''' Otherwise x maps to (x − MinX)·Synt·horind + minscrx and y to minscry − (y − MinY)·Synt.
    ''' Example: x = 10, MinX = 0, Synt = 2, horind = 1, minscrx = 8 gives 28.
    ''' </summary>
    Public Sub sxdline(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef atr As Short)
        Dim sx1, sy1, sx2, sy2 As Single
        Dim zr As Single
        Dim ix1, iy1, ix2, iy2 As Short

        If DxfOutPut = 1 Then
            zr = 0
            dxfLINE(xa1 - MinX, ya1 - MinY, zr, xa2 - MinX, ya2 - MinY, zr)
            Exit Sub
        End If
        sx1 = xa1 : sy1 = ya1
        sx2 = xa2 : sy2 = ya2
        sx1 = sx1 - MinX
        sx1 = sx1 * Synt
        sx1 = sx1 * horind
        sx1 = sx1 + minscrx
        sy1 = sy1 - MinY
        sy1 = sy1 * Synt
        sy1 = minscry - sy1
        sx2 = (sx2 - MinX) * Synt * horind + minscrx
        sy2 = sy2 - MinY
        sy2 = sy2 * Synt
        sy2 = minscry - sy2
        ix1 = sx1
        iy1 = sy1
        ix2 = sx2
        iy2 = sy2
    End Sub

    ''' <summary>
    ''' Draws each 16-byte record (x1, y1, x2, y2 as Mks Singles) as one edge through sxdline.
    ''' </summary>
    Public Sub ShowVLines(ByRef VertexSel As String, ByRef atr As Short)
        Dim xa1, ya1, xa2, ya2 As Single
        Dim I As Single
        Dim sr1 As String

        If VertexSel <> vbNullString Then
            For I = 1 To Len(VertexSel) / 16
                sr1 = Mid(VertexSel, (I - 1) * 16 + 1, 16)
                GetFourCvs(sr1, xa1, ya1, xa2, ya2)
                sxdline(xa1, ya1, xa2, ya2, atr)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns a list of VertRec-byte vertices into a closed loop of segments, each two vertices
    ''' joined; the last vertex pairs with the first. Example: A, B, C become AB, BC, CA, so n
    ''' vertices give n segments.
    ''' </summary>
    Public Sub MakeLinesFromVertices(ByRef VertexSel As String, ByRef VertRec As Short)
        Dim sr1, sr2, stl As String
        Dim nv, n, nx As Short

        If VertexSel <> vbNullString Then
            stl = Nothing
            nv = Len(VertexSel) / VertRec
            For n = 1 To nv
                If n = nv Then
                    nx = 1
                Else
                    nx = n + 1
                End If
                sr1 = Mid(VertexSel, (n - 1) * VertRec + 1, VertRec)
                sr2 = Mid(VertexSel, (nx - 1) * VertRec + 1, VertRec)
                stl = stl & sr1 & sr2
            Next
            VertexSel = stl
            stl = Nothing
            sr1 = Nothing
            sr2 = Nothing
            frmemory()
        End If
    End Sub

    ''' <summary>
    ''' Writes "3-&lt;fcount&gt;.tmp" as the 40-byte plane header Nvd followed by the segments. LSet
    ''' pads or cuts the data to the header plus segment length, so Nvd is expected to be exactly 40
    ''' bytes.
    ''' </summary>
    Public Sub SaveLineVertices(ByRef fcount As Single, ByRef Nvd As String, ByRef VertexSel As String)
        Dim stix As String
        Dim thndl As Integer

        FileOpen(2, "3-" & Fnst(fcount) & ".tmp", OpenMode.Binary)
        thndl = 2

        stix = New String(LibMath.Chr(0), Len(VertexSel) + 40)
        stix = LSet(Nvd & VertexSel, Len(stix))
        FilePut(thndl, stix, 1)
        LibFileIO.FileClose(thndl)
        stix = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Unpacks the 40-byte face header built in ShowRealEpipedo: plane a, b, c, d, then minimum x,
    ''' y, z and maximum x, y, z of the projected face, in that byte order.
    ''' </summary>
    Public Sub GetPlaneCvs(ByRef Plane As String, ByRef va1 As Single, ByRef vb1 As Single, ByRef vc1 As Single, ByRef vd1 As Single, ByRef mva1 As Single, ByRef mvb1 As Single, ByRef zk1 As Single, ByRef mvc1 As Single, ByRef mvd1 As Single, ByRef zk2 As Single)
        va1 = cvs(Mid(Plane, 1, 4))
        vb1 = cvs(Mid(Plane, 5, 4))
        vc1 = cvs(Mid(Plane, 9, 4))
        vd1 = cvs(Mid(Plane, 13, 4))
        mva1 = cvs(Mid(Plane, 17, 4))
        mvb1 = cvs(Mid(Plane, 21, 4))
        zk1 = cvs(Mid(Plane, 25, 4))
        mvc1 = cvs(Mid(Plane, 29, 4))
        mvd1 = cvs(Mid(Plane, 33, 4))
        zk2 = cvs(Mid(Plane, 37, 4))
    End Sub

    Public Sub GetFourCvs(ByRef Plane As String, ByRef va1 As Single, ByRef vb1 As Single, ByRef vc1 As Single, ByRef vd1 As Single)
        va1 = cvs(Mid(Plane, 1, 4))
        vb1 = cvs(Mid(Plane, 5, 4))
        vc1 = cvs(Mid(Plane, 9, 4))
        vd1 = cvs(Mid(Plane, 13, 4))
    End Sub

    ''' <summary>
    ''' Depth of the face's plane at screen (X, Y); a plane seen edge-on (c = 0) has no single depth
    ''' and is given the face's maximum z.
    ''' </summary>
    Public Sub calcZ(ByRef a As Single, ByRef B As Single, ByRef c As Single, ByRef D As Single, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef zmin As Single, ByRef zmax As Single)
        If c <> 0.0F Then
            z = -(D + a * X + B * Y) / c
        Else
            z = zmax
        End If
    End Sub

    ''' <summary>
    ''' Sets okint = 1 when the two segments' axis-aligned boxes overlap or touch; a cheap filter
    ''' before the exact intersection.
    ''' </summary>
    Public Sub CheckIntersec(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef okint As Short)
        Dim maxax1 As Single, minax1 As Single, maxay1 As Single, minay1 As Single
        Dim maxax2 As Single, minax2 As Single, maxay2 As Single, minay2 As Single
        okint = 0
        minax1 = xa1 : minay1 = ya1 : maxax1 = xa2 : maxay1 = ya2
        minax2 = xb1 : minay2 = yb1 : maxax2 = xb2 : maxay2 = yb2
        SwapSingle(minax1, minay1, maxax1, maxay1)
        SwapSingle(minax2, minay2, maxax2, maxay2)
        If minax1 > maxax2 Or maxax1 < minax2 Then Exit Sub
        If minay1 > maxay2 Or maxay1 < minay2 Then Exit Sub
        If minax2 > maxax1 Or maxax2 < minax1 Then Exit Sub
        If minay2 > maxay1 Or maxay2 < minay1 Then Exit Sub
        okint = 1
    End Sub

    ''' <summary>
    ''' Splits segments of both faces at every point where an edge of one crosses an edge of the
    ''' other. Crossings then become shared ends, and each piece is either wholly in front of or
    ''' behind the other face for LinesVisible's midpoint test. okdone = 1 tells the caller that
    ''' both segment lists changed and must be saved.
    ''' </summary>
    Public Sub TomesEpipedvn(ByRef Plane1 As String, ByRef Plane2 As String, ByRef VertexSel1 As String, ByRef VertexSel2 As String, ByRef okdone As Short)
        Dim Plane1x1, Plane1y1, Plane1z1, Plane1ep1 As Single
        Dim Plane2x1, Plane2y1, Plane2z1, Plane2ep1 As Single
        Dim maxx1, minx1, maxy1, miny1, mminz1, mmaxz1 As Single
        Dim maxx2, minx2, maxy2, miny2, zmin2, zmax2 As Single
        Dim now1, now2 As Short
        Dim sr1, sr2 As String
        Dim sy1 As String
        Dim dne As Short, c11 As Short
        Dim now2count, now1count As Short
        Dim xa1, ya1, xa2, ya2 As Single
        Dim xb1, yb1, xb2, yb2 As Single
        Dim xc1, yc1 As Single
        Dim sri As Single

        okdone = 0
        GetPlaneCvs(Plane1, Plane1x1, Plane1y1, Plane1z1, Plane1ep1, minx1, miny1, mminz1, maxx1, maxy1, mmaxz1)
        GetPlaneCvs(Plane2, Plane2x1, Plane2y1, Plane2z1, Plane2ep1, minx2, miny2, zmin2, maxx2, maxy2, zmax2)

        ' Faces whose projected boxes do not overlap cannot cross, so the pair is skipped.
        CheckPsalidisi(minx1, miny1, maxx1, maxy1, minx2, miny2, maxx2, maxy2, now2)
        If now2 = 2 Then
            Exit Sub
        End If

        now1count = Len(VertexSel1) / 16
        now2count = Len(VertexSel2) / 16
        If now1count = 0 Or now2count = 0 Then
            Exit Sub
        End If

        now1 = 0
        While now1 < now1count
            now1 = now1 + 1
nxt1:
            sr1 = Mid(VertexSel1, (now1 - 1) * 16 + 1, 16)
            GetFourCvs(sr1, xb1, yb1, xb2, yb2)
            now2 = 0
            While now2 < now2count
                If sy1 = LibMath.Chr(27) Then
                    okdone = -1
                    Exit Sub
                End If
                now2 = now2 + 1
                sr2 = Mid(VertexSel2, (now2 - 1) * 16 + 1, 16)
                GetFourCvs(sr2, xa1, ya1, xa2, ya2)
                ' Pairs that already share an end point exactly, as pieces from an earlier split
                ' do, are skipped.
                If fnSamePoint1(xb1, yb1, xa1, ya1) = 0 And fnSamePoint1(xb1, yb1, xa2, ya2) = 0 And fnSamePoint1(xb2, yb2, xa1, ya1) = 0 And fnSamePoint1(xb2, yb2, xa2, ya2) = 0 Then
                    CheckIntersec(xb1, yb1, xb2, yb2, xa1, ya1, xa2, ya2, dne)
                    If dne = 1 Then
                        LineIntersec(xb1, yb1, xb2, yb2, xa1, ya1, xa2, ya2, xc1, yc1, c11)
                        If c11 = 2 Then
                            ' A crossing at an end of both segments is a corner they already meet
                            ' at, so nothing is split.
                            If Not ((FnSamePoint(xc1, yc1, xb1, yb1) = 1 Or FnSamePoint(xc1, yc1, xb2, yb2) = 1) And (FnSamePoint(xc1, yc1, xa1, ya1) = 1 Or FnSamePoint(xc1, yc1, xa2, ya2) = 1)) Then

                                sri = 0
                                If fnSamePoint1(xc1, yc1, xb1, yb1) = 0 And fnSamePoint1(xc1, yc1, xb2, yb2) = 0 Then
                                    ' The segment is shortened in place to end at the crossing and
                                    ' its remainder is appended. Example: (0,0)-(4,0) crossed by
                                    ' (2,−1)-(2,1) becomes (0,0)-(2,0) plus (2,0)-(4,0), and the
                                    ' other becomes (2,−1)-(2,0) plus (2,0)-(2,1).
                                    Mid(VertexSel1, (now1 - 1) * 16 + 1, 16) = Mks(xb1) & Mks(yb1) & Mks(xc1) & Mks(yc1)
                                    VertexSel1 = VertexSel1 & Mks(xc1) & Mks(yc1) & Mks(xb2) & Mks(yb2)
                                    sri = 1 : now1count = now1count + 1
                                End If

                                If fnSamePoint1(xc1, yc1, xa1, ya1) = 0 And fnSamePoint1(xc1, yc1, xa2, ya2) = 0 Then
                                    Mid(VertexSel2, (now2 - 1) * 16 + 1, 16) = Mks(xa1) & Mks(ya1) & Mks(xc1) & Mks(yc1)
                                    VertexSel2 = VertexSel2 & Mks(xc1) & Mks(yc1) & Mks(xa2) & Mks(ya2)
                                    sri = 1 : now2count = now2count + 1
                                End If

                                If sri = 1 Then
                                    okdone = 1
                                    ' Going back to nxt1 rereads the shortened current segment and
                                    ' restarts the inner loop, so the piece is checked against
                                    ' every segment again; the appended remainder is reached later
                                    ' because now1count grew.
                                    GoTo nxt1
                                End If
                            End If
                        End If
                    End If
                End If
            End While
        End While
        sr1 = Nothing : sr2 = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Point-in-polygon test by ray casting. A horizontal line at height Y runs from 10 units left
    ''' of xmin to 10 units right of xmax, and the outline crossings left and right of X are counted
    ''' separately. okin = 1 only when both counts are odd. Example: square (0,0)-(4,4) and point
    ''' (1,2) give one crossing each side, so it is inside. Points outside the bounds, or a
    ''' zero-width or zero-height box, give 0.
    ''' </summary>
    Public Sub PointInVertex(ByRef X As Single, ByRef Y As Single, ByRef VertexSel As String, ByRef xmin As Single, ByRef ymin As Single, ByRef xmax As Single, ByRef ymax As Single, ByRef okin As Short)
        Dim xb0shift, yb0shift, xb1shift, yb1shift As Single
        Dim xa1, ya1, xa2, ya2 As Single
        Dim xn, yn As Single
        Dim countInOutY As Short
        Dim dne, dne2, dne3, dneColor As Short
        Dim now0, now1, now0ct, now1ct As Short
        Dim I As Short, getcoun_ret As Short, extsub_Ret As Short
        Dim sr1 As String

        Dim bigarray(,,) As Single
        okin = 0
        now0ct = Len(VertexSel) / 16
        If now0ct = 0 Then Exit Sub
        If xmin = xmax Or ymin = ymax Then Exit Sub
        If X < xmin Or X > xmax Then Exit Sub
        If Y < ymin Or Y > ymax Then Exit Sub

        xb0shift = xmin - 10 : yb0shift = Y
        xb1shift = xmax + 10 : yb1shift = Y
        getcoun_ret = 1
        GoTo GetCoun

' Every path leaves through extsub and then here, which releases bigarray and sr1.
GetCounReturn:
        sr1 = Nothing
        frmemory()
        Exit Sub

GetCoun:
        now1ct = 0 : countInOutY = 0
        now0 = 1
        now1 = 2
        ' bigarray(side, n, 1..2) stores each recorded crossing's x and y, with side 1 for
        ' crossings left of X and side 2 for those to the right.
        ReDim bigarray(2, now0ct, 2)

        For I = 1 To now0ct
            sr1 = Mid(VertexSel, (I - 1) * 16 + 1, 16)
            GetFourCvs(sr1, xa1, ya1, xa2, ya2)
            CheckIntersec(xa1, ya1, xa2, ya2, xb0shift, yb0shift, xb1shift, yb1shift, dne)
            If dne = 1 Then
                LineIntersec(xa1, ya1, xa2, ya2, xb0shift, yb0shift, xb1shift, yb1shift, xn, yn, dne2)
                If dne2 = 2 Then
                    If xn > X Then
                        CheckIfSame(countInOutY, xn, yn, xa1, ya1, xa2, ya2, bigarray, now1, dneColor)
                    Else
                        CheckIfSame(now1ct, xn, yn, xa1, ya1, xa2, ya2, bigarray, now0, dneColor)
                    End If
                End If
            End If
        Next
        ' The right-side count is checked first; if it is even or grazing, the point is outside
        ' without checking the left side.
        CheckAkra(okin, countInOutY, bigarray, now1, ymin, ymax, dne3)
        dne = okin
        If okin = 0 Then
            extsub_Ret = 6
            GoTo extsub
        End If

        CheckAkra(okin, now1ct, bigarray, now0, ymin, ymax, dne3)
        dne2 = okin
        okin = 0

        If dne = 1 And dne2 = 1 Then
            okin = 1
        End If

        extsub_Ret = 6
        GoTo extsub

Getcoun_Ret_Lbl:
        If getcoun_ret = 1 Then GoTo GetCounReturn
        MsgBox("Getcoun_Ret error at PointInVertex")
extsub:
        Erase bigarray
        frmemory()
        If extsub_Ret = 6 Then GoTo Getcoun_Ret_Lbl
        MsgBox("extsub_Ret error at PointInVertex")
    End Sub

    ''' <summary>
    ''' okin = 1 for an odd crossing count, except a ray grazing the outline's top or bottom. When
    ''' the first crossing lies at ymin or ymax and every other one does too (or there is just one),
    ''' okin stays 0.
    ''' </summary>
    Private Sub CheckAkra(ByRef okin As Short, ByRef coun As Short, ByRef tomes(,,) As Single, ByRef now1 As Short, ByRef ymin As Single, ByRef ymax As Single, ByRef I As Short)
        okin = 0
        If coun = 0 Then Exit Sub
        If coun Mod 2 = 1 Then
            If tomes(now1, 1, 2) = ymax Or tomes(now1, 1, 2) = ymin Then
                If coun = 1 Then
                    Erase tomes
                    frmemory()
                    Exit Sub
                Else
                    For I = 2 To coun
                        If tomes(now1, I, 2) <> ymax And tomes(now1, I, 2) <> ymin Then
                            GoTo nxt1
                        End If
                    Next
                End If
                Exit Sub
            End If
nxt1:
            okin = 1
        End If
    End Sub

    ''' <summary>
    ''' Records a crossing in slot now1 and raises coun. A crossing at the edge's own end point that
    ''' matches an already recorded crossing (by FnSamePoint) is skipped, so a vertex shared by two
    ''' edges counts once.
    ''' </summary>
    Private Sub CheckIfSame(ByRef coun As Short, ByRef xn As Single, ByRef yn As Single, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef tomes(,,) As Single, ByVal now1 As Short, ByRef J As Short)
        If coun <> 0 Then
            If FnSamePoint(xn, yn, xa1, ya1) = 1 Or FnSamePoint(xn, yn, xa2, ya2) = 1 Then
                For J = coun To 1 Step -1
                    If FnSamePoint(xn, yn, tomes(now1, J, 1), tomes(now1, J, 2)) = 1 Then GoTo nxt1
                Next
            End If
        End If
        coun = coun + 1
        tomes(now1, coun, 1) = xn
        tomes(now1, coun, 2) = yn
nxt1:
    End Sub

    ''' <summary>
    ''' Flags segments of face I (VertexSel1) hidden behind face 2. A segment is hidden when its
    ''' midpoint lies inside face 2's projected outline and face 1's depth there is lower. Flags
    ''' live in "w-&lt;I&gt;.tmp", one byte per segment, "1" meaning hidden. okdone = 1 means new
    ''' flags were written.
    ''' </summary>
    Public Sub LinesVisible(ByRef Plane1 As String, ByRef Plane2 As String, ByRef I As Single, ByRef VertexSel1 As String, ByRef VertexSel2 As String, ByRef okdone As Short)
        Dim Plane1x1, Plane1y1, Plane1z1, Plane1ep1 As Single
        Dim Plane2x1, Plane2y1, Plane2z1, Plane2ep1 As Single
        Dim maxx1, minx1, maxy1, miny1, mminz1, mmaxz1 As Single
        Dim maxx2, minx2, maxy2, miny2, zmin2, zmax2 As Single
        Dim now1, now2 As Short
        Dim sr1, sr2 As String
        Dim now1count, now2count As Short
        Dim VertexTomes() As Short
        Dim xa1, ya1, xa2, ya2 As Single
        Dim zb1, zb2, c21 As Single
        Dim xn, yn As Single
        Dim won As Short
        Dim sr7 As String

        If sr7 = LibMath.Chr(27) Then
            okdone = -1
            Exit Sub
        End If
        GetPlaneCvs(Plane1, Plane1x1, Plane1y1, Plane1z1, Plane1ep1, minx1, miny1, mminz1, maxx1, maxy1, mmaxz1)
        GetPlaneCvs(Plane2, Plane2x1, Plane2y1, Plane2z1, Plane2ep1, minx2, miny2, zmin2, maxx2, maxy2, zmax2)
        ' Face 1 lies wholly at greater depth than face 2's maximum, so face 2 can hide none of
        ' its edges.
        If mminz1 > zmax2 Then Exit Sub

        now1count = Len(VertexSel1) / 16
        now2count = Len(VertexSel2) / 16
        If now1count = 0 Or now2count = 0 Then
            Exit Sub
        End If
        CheckPsalidisi(minx1, miny1, maxx1, maxy1, minx2, miny2, maxx2, maxy2, now2)
        If now2 = 2 Then
            Exit Sub
        End If

        ReDim VertexTomes(now1count)
        FileOpen(2, "w-" & Fnst(I) & ".tmp", OpenMode.Binary)
        sr1 = New String(LibMath.Chr(0), Len(VertexSel1) / 16)
        FileGet(2, sr1, 1)
        ' Already hidden segments are not tested again.
        For now1 = 1 To now1count
            If Mid(sr1, now1, 1) = "1" Then
                VertexTomes(now1) = 1
            End If
        Next
        LibFileIO.FileClose(2)

        For now1 = 1 To now1count
            If VertexTomes(now1) <> 1 Then
                sr1 = Mid(VertexSel1, (now1 - 1) * 16 + 1, 16)
                GetFourCvs(sr1, xa1, ya1, xa2, ya2)
                ' Testing only the midpoint relies on TomesEpipedvn having split edges at
                ' crossings, so each piece is wholly inside or outside face 2's outline.
                LineCenter(xa1, ya1, xa2, ya2, xn, yn)
                PointInVertex(xn, yn, VertexSel2, minx2, miny2, maxx2, maxy2, won)
                If won <> 0 Then
                    calcZ(Plane1x1, Plane1y1, Plane1z1, Plane1ep1, xn, yn, zb1, mminz1, mmaxz1)
                    calcZ(Plane2x1, Plane2y1, Plane2z1, Plane2ep1, xn, yn, zb2, zmin2, zmax2)
                    c21 = zb1 - zb2
                    ' Depths within 0.0005 count as equal so faces meeting along an edge, or lying
                    ' in one plane, do not hide each other's edges. Example: zb1 = 1.0002 and zb2
                    ' = 1.0 count as equal, so the segment stays visible.
                    If fnzeroM1(c21) = 1 Then zb1 = zb2
                    If zb1 < zb2 Then
                        VertexTomes(now1) = 1 : okdone = 1
                    End If
                End If
            End If
        Next
        If okdone = 1 Then 'Changes on temporary files
            ' The flags are reread before writing so flags set by earlier faces are kept and only
            ' new "1" bytes are added.
            FileOpen(2, "w-" & Fnst(I) & ".tmp", OpenMode.Binary)
            sr1 = New String(LibMath.Chr(0), Len(VertexSel1) / 16)
            If LOF(2) <> 0 Then
                FileGet(2, sr1, 1)
            End If
            sr2 = sr1
            For now1 = 1 To now1count
                If VertexTomes(now1) = 1 Then
                    Mid(sr2, now1, 1) = "1"
                End If
            Next
            sr1 = LSet(sr2, Len(sr1))
            FilePut(2, sr1, 1)
            LibFileIO.FileClose(2)
            sr2 = Nothing
            sr1 = Nothing
        End If
        VertexTomes = Nothing
        sr1 = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' With energ = 1 it projects one face and stores it in the next "3-&lt;PlaneCount&gt;.tmp".
    ''' With energ = 2 it processes every stored face and draws the visible edges. The static
    ''' PlaneCount numbers the files across calls and is reset only by the energ = 2 pass, which
    ''' must therefore follow the energ = 1 calls of each drawing.
    ''' </summary>
    Public Sub ShowRealEpipedo(ByRef energ As Short, ByRef maxV As Short, ByRef v(,) As Single, ByRef mat3d(,) As Single, ByRef DrawClr As Short, ByRef okdone As Short)
        Static PlaneCount As Single
        Dim tri(,) As Single
        Dim pa, pb, pc, pd As Single
        Dim xmn, xmx, ymn, ymx, zmn, zmx As Single
        Dim n, l, o, npass, fsz As Single
        Dim stesc As String
        Dim oktomi As Short
        Dim rec2d As Short = 8
        Dim rec3d As Short
        Dim stp, sv2, sv3, stt As String
        Dim plane1, plane2, vsel1, vsel2, fname, buf As String
        Dim hid, vis As String
        Dim hf, hf2, nlines, ch As Short

        okdone = 0
        If energ = 1 Then
            If maxV < 3 Then Exit Sub
            If stesc = LibMath.Chr(27) Then
                okdone = -1
                Exit Sub
            End If
            PlaneCount = PlaneCount + 1
            sv2 = Nothing
            sv3 = Nothing
            xmn = 0 : xmx = 0
            ymn = 0 : ymx = 0
            If TPlane <> vbNullString Then
                ReDim tri(3, 3)
            End If
            ' The caller's array is changed in place. Columns 2 and 3 swap so the record's height
            ' becomes y before projection, matching the swap SwpM makes on the box.
            For n = 1 To maxV
                Swap(v(n, 2), v(n, 3))
                If TPlane <> vbNullString Then
                    ' With a cutting plane, the unprojected 3D vertices and the first three as a
                    ' triangle are kept, because clipping happens in model space.
                    sv3 = sv3 & Mks(v(n, 1)) & Mks(v(n, 2)) & Mks(v(n, 3))
                    If n <= 3 Then
                        tri(n, 1) = v(n, 1)
                        tri(n, 2) = v(n, 2)
                        tri(n, 3) = v(n, 3)
                    End If
                End If
                TransForm3xyz(v(n, 1), v(n, 2), v(n, 3), mat3d)
                sv2 = sv2 & Mks(v(n, 1)) & Mks(v(n, 2))
                If n = 1 Then
                    xmn = v(n, 1)
                    xmx = v(n, 1)
                    ymn = v(n, 2)
                    ymx = v(n, 2)
                    zmn = v(n, 3)
                    zmx = v(n, 3)
                End If
                If xmn > v(n, 1) Then xmn = v(n, 1)
                If xmx < v(n, 1) Then xmx = v(n, 1)
                If ymn > v(n, 2) Then ymn = v(n, 2)
                If ymx < v(n, 2) Then ymx = v(n, 2)
                If zmn > v(n, 3) Then zmn = v(n, 3)
                If zmx < v(n, 3) Then zmx = v(n, 3)
            Next
            ' The plane is fitted to the first three projected vertices, so LinesVisible can
            ' compare depths at screen x, y. Collinear first vertices give zero a, b and c, and
            ' calcZ then uses the face's maximum depth.
            Planevolumerow(v(1, 1), v(1, 2), v(1, 3), v(2, 1), v(2, 2), v(2, 3), v(3, 1), v(3, 2), v(3, 3), pa, pb, pc, pd)
            ' The 40-byte header layout that GetPlaneCvs reads back.
            stp = Mks(pa) & Mks(pb) & Mks(pc) & Mks(pd) & Mks(xmn) & Mks(ymn) & Mks(zmn) & Mks(xmx) & Mks(ymx) & Mks(zmx)
            oktomi = 0
            If TPlane <> vbNullString Then
                Planevolumerow(tri(1, 1), tri(1, 2), tri(1, 3), tri(2, 1), tri(2, 2), tri(2, 3), tri(3, 1), tri(3, 2), tri(3, 3), pa, pb, pc, pd)
                stt = Mks(pa) & Mks(pb) & Mks(pc) & Mks(pd)
                rec3d = 12
                ' 3D vertices become closed 24-byte segments so TomiSxediou can clip them against
                ' TPlane.
                Make3dLinesFromVertices(sv3, rec3d)
                TomiSxediou(TPlane, TestSgn, stt, sv3, oktomi)
                tri = Nothing
            End If
            If oktomi = 1 Then
                ' When clipping removed or cut anything, the clipped 3D segments are projected
                ' through TakeOnlyXY, turning each 24-byte segment into a 16-byte screen segment;
                ' otherwise the projected vertices are joined into a loop.
                TakeOnlyXY(sv3, mat3d, sv2)
            Else
                MakeLinesFromVertices(sv2, rec2d)
            End If
            SaveLineVertices(PlaneCount, stp, sv2)
            sv3 = Nothing
            stt = Nothing
            frmemory()
            Exit Sub
        End If

        If energ = 2 Then
            ' methodos = 2 runs only pass 1 (splitting crossing edges); any other nonzero value
            ' also runs pass 2, which flags hidden edges.
            If methodos <> 0 Then
                If methodos = 2 Then
                    npass = 1
                Else
                    npass = 2
                End If
                For o = 1 To npass
                    For l = 1 To PlaneCount
                        fname = "3-" & Fnst(l) & ".tmp"
                        FileSize(fname, fsz)
                        ' A file of 40 bytes or fewer holds only a header and no segments, so the
                        ' face is skipped.
                        If Not (fsz <= 40) Then
                            hf = 2
                            FileOpen(hf, fname, OpenMode.Binary, , , fsz)
                            buf = New String(LibMath.Chr(0), fsz)
                            If LOF(hf) <> 0 Then
                                FileGet(hf, buf, 1)
                            End If
                            plane1 = Mid(buf, 1, 40)
                            vsel1 = Right(buf, fsz - 40)
                            LibFileIO.FileClose(hf)
                            fname = Nothing
                            buf = Nothing
                            frmemory()
                            For n = 1 To PlaneCount
                                ' A face is never compared with itself. Pass 1 takes each
                                ' unordered pair once (n > l) because a split updates and saves
                                ' both faces. Pass 2 needs every ordered pair because it only
                                ' flags face l's edges.
                                If l <> n And Not (o = 1 And n < l) Then
                                    fname = "3-" & Fnst(n) & ".tmp"
                                    FileSize(fname, fsz)
                                    If Not (fsz <= 40) Then
                                        hf2 = 3
                                        FileOpen(hf2, fname, OpenMode.Binary, , , fsz)
                                        buf = New String(LibMath.Chr(0), fsz)
                                        If LOF(hf2) <> 0 Then
                                            FileGet(hf2, buf, 1)
                                        End If
                                        plane2 = Mid(buf, 1, 40)
                                        vsel2 = Right(buf, fsz - 40)
                                        LibFileIO.FileClose(hf2)
                                        fname = Nothing
                                        buf = Nothing
                                        frmemory()
                                        If o = 1 Then
                                            TomesEpipedvn(plane1, plane2, vsel1, vsel2, okdone)
                                            If okdone = -1 Then GoTo delfiles
                                            If okdone = 1 Then
                                                SaveLineVertices(l, plane1, vsel1)
                                                SaveLineVertices(n, plane2, vsel2)
                                            End If
                                        Else
                                            LinesVisible(plane1, plane2, l, vsel1, vsel2, okdone)
                                            If okdone = -1 Then GoTo delfiles
                                            If vsel1 = vbNullString Then Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    frmemory()
                Next
                fname = Nothing
            End If
            Clear3DScreen()
            ' Drawing: for each face, segments whose flag byte in "w-<l>.tmp" is still Chr(0) are
            ' drawn with DrawClr and the rest are skipped.
            For l = 1 To PlaneCount
                hf = 2
                fname = "3-" & Fnst(l) & ".tmp"
                FileSize(fname, fsz)
                If fsz > 40 Then
                    FileOpen(hf, fname, OpenMode.Binary)
                    buf = New String(LibMath.Chr(0), fsz)
                    If LOF(hf) <> 0 Then
                        FileGet(hf, buf, 1)
                    End If
                    plane1 = Mid(buf, 1, 40)
                    vsel1 = Right(buf, fsz - 40)
                    LibFileIO.FileClose(hf)
                    buf = Nothing
                    nlines = Len(vsel1) / 16
                    FileOpen(2, "w-" & Fnst(l) & ".tmp", OpenMode.Binary, , , nlines)
                    hid = New String(LibMath.Chr(0), nlines)
                    If LOF(2) <> 0 Then
                        FileGet(2, hid, 1)
                    End If
                    vis = Nothing
                    For ch = 1 To nlines
                        If Mid(hid, ch, 1) = LibMath.Chr(0) Then
                            vis = vis & Mid(vsel1, (ch - 1) * 16 + 1, 16)
                        End If
                    Next
                    vsel1 = vis
                    vis = Nothing
                    LibFileIO.FileClose(2)
                    hid = Nothing
                    If vsel1 <> vbNullString Then
                        ShowVLines(vsel1, DrawClr)
                        HasVetr = 1
                    End If
                    plane1 = Nothing
                    frmemory()
                End If
            Next
delfiles:
            ' All temporary files are removed, even after a cancel, so no stale face files feed
            ' the next run.
            If FnExist("3-*.tmp") = 0 Then
                Kill("3-*.tmp")
            End If
            If FnExist("w-*.tmp") = 0 Then
                Kill("w-*.tmp")
            End If
            ' Resetting the counter makes the next drawing number its face files from 1 again.
            PlaneCount = 0
            fname = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Projects 12-byte 3D points (three Mks Singles) through mat3d and keeps only x and y, 8 bytes
    ''' each; pairs of points therefore become 16-byte screen segments. An empty input gives an
    ''' empty output.
    ''' </summary>
    Public Sub TakeOnlyXY(ByRef VertexSel3d As String, ByRef mat3d(,) As Single, ByRef VertexSel As String)
        Dim x1, y1, z1 As Single
        Dim vrec As Short
        Dim n As Short
        Dim sxy, sr1 As String

        If VertexSel3d = vbNullString Then
            VertexSel = Nothing
            Exit Sub
        End If
        vrec = 12
        sxy = Nothing
        For n = 1 To Len(VertexSel3d) / vrec
            sr1 = Mid(VertexSel3d, (n - 1) * vrec + 1, vrec)
            x1 = cvs(Mid(sr1, 1, 4))
            y1 = cvs(Mid(sr1, 5, 4))
            z1 = cvs(Mid(sr1, 9, 4))
            TransForm3xyz(x1, y1, z1, mat3d)
            sxy = sxy & Mks(x1) & Mks(y1)
        Next
        VertexSel = sxy
        sxy = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' The 3D counterpart of MakeLinesFromVertices: with VertRec = 12, n vertices become n
    ''' closed-loop segments of 24 bytes.
    ''' </summary>
    Public Sub Make3dLinesFromVertices(ByRef VertexSel As String, ByRef VertRec As Short)
        Dim sr1, sr2, stl As String
        Dim nv, n, nx As Short

        If VertexSel <> vbNullString Then
            stl = Nothing
            nv = Len(VertexSel) / VertRec
            For n = 1 To nv
                If n = nv Then
                    nx = 1
                Else
                    nx = n + 1
                End If
                sr1 = Mid(VertexSel, (n - 1) * VertRec + 1, VertRec)
                sr2 = Mid(VertexSel, (nx - 1) * VertRec + 1, VertRec)
                stl = stl & sr1 & sr2
            Next
            VertexSel = stl
            stl = Nothing
            sr1 = Nothing
            sr1 = Nothing
            frmemory()
        End If
    End Sub

    ''' <summary>
    ''' Solves the 2×2 system whose right-hand side is in column 3 by Cramer's rule; nosolve = 1 for
    ''' a zero determinant. Example: x + y = 3, x − y = 1 give det = −2, detx = −4, dety = −2, so x
    ''' = 2 and y = 1.
    ''' </summary>
    Public Sub solve2x2(ByRef a(,) As Single, ByRef X() As Single, ByRef nosolve As Short)
        Dim det, detx, dety As Single

        nosolve = 0
        det = a(1, 1) * a(2, 2) - a(2, 1) * a(1, 2)
        If det = 0 Then
            nosolve = 1
            Exit Sub
        End If
        detx = a(1, 3) * a(2, 2) - a(2, 3) * a(1, 2)
        dety = a(1, 1) * a(2, 3) - a(2, 1) * a(1, 3)
        X(1) = detx / det
        X(2) = dety / det
    End Sub

    Public Sub TomiSxediou(ByRef TPlane As String, ByRef TestSgn As Single, ByRef Plane1 As String, ByRef VertexSel3d As String, ByRef oktomi As Short)
        Dim ta, tb, tc, td As Single
        Dim pa, pb, pc, pd As Single
        Dim x1, y1, z1, x2, y2, z2 As Single
        Dim s1, s2 As Single
        Dim xc, yc, zc As Single
        Dim keep() As Short
        Dim nv, vrec, nl, okd As Short
        Dim sr1, snew, sout As String

        ' Clips the face's 24-byte 3D segments against TPlane. Both ends on the TestSgn side drops
        ' the segment; neither end there keeps it. A segment that straddles has its TestSgn end
        ' moved to where it meets the plane. Ends exactly on the plane have sign 0 and count as
        ' kept. Here keep = 1 marks a segment to drop.
        oktomi = 0
        If VertexSel3d = vbNullString Or TPlane = vbNullString Then Exit Sub

        GetFourCvs(TPlane, ta, tb, tc, td)
        GetFourCvs(Plane1, pa, pb, pc, pd)
        vrec = 24
        nl = Len(VertexSel3d) / vrec
        ReDim keep(nl)
        snew = Nothing
        For nv = 1 To nl
            If keep(nv) = 0 Then
                sr1 = Mid(VertexSel3d, (nv - 1) * vrec + 1, vrec)
                x1 = cvs(Mid(sr1, 1, 4))
                y1 = cvs(Mid(sr1, 5, 4))
                z1 = cvs(Mid(sr1, 9, 4))
                x2 = cvs(Mid(sr1, 13, 4))
                y2 = cvs(Mid(sr1, 17, 4))
                z2 = cvs(Mid(sr1, 21, 4))
                s1 = ta * x1 + tb * y1 + tc * z1 + td
                s2 = ta * x2 + tb * y2 + tc * z2 + td
                If System.Math.Sign(s1) <> TestSgn And System.Math.Sign(s2) <> TestSgn Then
                    keep(nv) = 0
                ElseIf System.Math.Sign(s1) = TestSgn And System.Math.Sign(s2) = TestSgn Then
                    keep(nv) = 1
                    oktomi = 1
                Else
                    ' Example with TestSgn = +1: s1 = −2 and s2 = +3 keep the first end and
                    ' replace the second by the crossing point.
                    IntersecLineAnd2Planes(pa, pb, pc, pd, ta, tb, tc, td, x1, y1, z1, x2, y2, z2, xc, yc, zc, okd)
                    If okd = 1 Then
                        If System.Math.Sign(s1) = TestSgn Then
                            Mid(VertexSel3d, (nv - 1) * vrec + 1, vrec) = Mks(xc) & Mks(yc) & Mks(zc) & Mks(x2) & Mks(y2) & Mks(z2)
                        Else
                            Mid(VertexSel3d, (nv - 1) * vrec + 1, vrec) = Mks(x1) & Mks(y1) & Mks(z1) & Mks(xc) & Mks(yc) & Mks(zc)
                        End If
                        ' The first two crossing points are collected and appended as one segment
                        ' that closes the clipped outline along the cut; a lone crossing (12
                        ' bytes) cannot make a segment and is discarded.
                        If Len(snew) < 24 Then
                            snew = snew & Mks(xc) & Mks(yc) & Mks(zc)
                        End If
                        oktomi = 1
                    End If
                    keep(nv) = 0
                End If
            End If
        Next
        If oktomi = 1 Then
            If Len(snew) = 12 Then
                snew = Nothing
            End If
            sout = Nothing
            For nv = 1 To nl
                If keep(nv) = 0 Then
                    sout &= Mid(VertexSel3d, (nv - 1) * vrec + 1, vrec)
                End If
            Next
            VertexSel3d = sout & snew
            sout = Nothing
            snew = Nothing
            frmemory()
        End If
        keep = Nothing
        frmemory()
    End Sub

    ''' <summary>
    ''' Finds the point where the segment's line meets plane 2, with the segment lying in plane 1,
    ''' its own face's plane. If the segment runs along an axis, two coordinates are known and plane
    ''' 2 gives the third. Otherwise one coordinate, or the line's x–z relation, is fixed and both
    ''' plane equations are solved for the rest. okd = 1 only when a point was found.
    ''' </summary>
    Public Sub IntersecLineAnd2Planes(ByRef a1 As Single, ByRef b1 As Single, ByRef c1 As Single, ByRef d1 As Single, ByRef a2 As Single, ByRef b2 As Single, ByRef c2 As Single, ByRef d2 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef okd As Short)
        Dim nosolve As Short
        Dim am(,) As Single
        Dim xs() As Single
        Dim dx, dy, dz As Single
        Dim kz, zt1, zt2, df As Single

        okd = 0
        ReDim am(2, 3)
        ReDim xs(2)
        dx = x2 - x1
        dy = y2 - y1
        dz = z2 - z1
        If FnzeroS(dz) = 1 And FnzeroS(dy) = 1 And FnzeroS(a2) = 0 Then
            zc = z1
            yc = y1
            xc = -(b2 * yc + c2 * zc + d2) / a2
        ElseIf FnzeroS(dx) = 1 And FnzeroS(dz) = 1 And FnzeroS(b2) = 0 Then
            xc = x1
            zc = z1
            yc = -(c2 * zc + a2 * xc + d2) / b2
        ElseIf FnzeroS(dx) = 1 And FnzeroS(dy) = 1 And FnzeroS(c2) = 0 Then
            xc = x1
            yc = y1
            zc = -(b2 * yc + a2 * xc + d2) / c2
        ElseIf FnzeroS(dz) = 1 Then
            zc = z1
            am(1, 1) = a1
            am(1, 2) = b1
            am(1, 3) = -(c1 * zc + d1)
            am(2, 1) = a2
            am(2, 2) = b2
            am(2, 3) = -(c2 * zc + d2)
            solve2x2(am, xs, nosolve)
            If nosolve = 1 Then GoTo extsub
            xc = xs(1)
            yc = xs(2)
        ElseIf FnzeroS(dx) = 1 Then
            xc = x1
            am(1, 1) = b1
            am(1, 2) = c1
            am(1, 3) = -(a1 * xc + d1)
            am(2, 1) = b2
            am(2, 2) = c2
            am(2, 3) = -(a2 * xc + d2)
            solve2x2(am, xs, nosolve)
            If nosolve = 1 Then GoTo extsub
            yc = xs(1)
            zc = xs(2)
        ElseIf FnzeroS(dy) = 1 Then
            yc = y1
            am(1, 1) = a1
            am(1, 2) = c1
            am(1, 3) = -(b1 * yc + d1)
            am(2, 1) = a2
            am(2, 2) = c2
            am(2, 3) = -(b2 * yc + d2)
            solve2x2(am, xs, nosolve)
            If nosolve = 1 Then GoTo extsub
            xc = xs(1)
            zc = xs(2)
        Else
            ' In the general case z is written as z1 + (x − x1)·kz along the line. Both planes
            ' with that substitution give x and y. The two z estimates from each end must agree
            ' within 0.0005, or no point is reported.
            If FnzeroS(dx) = 0 Then
                kz = dz / dx
                am(1, 1) = a1 + c1 * kz
                am(1, 2) = b1
                am(1, 3) = -(c1 * (z1 - x1 * kz) + d1)
                am(2, 1) = a2 + c2 * kz
                am(2, 2) = b2
                am(2, 3) = -(c2 * (z2 - x2 * kz) + d2)
                solve2x2(am, xs, nosolve)
                If nosolve = 1 Then GoTo extsub
                xc = xs(1)
                yc = xs(2)
                zt1 = (xc - x1) * kz + z1
                zt2 = (xc - x2) * kz + z2
                df = zt1 - zt2
                If fnzeroM1(df) = 0 Then GoTo extsub
                zc = zt1
                df = (xc - x1) / dx - (zc - z1) / dz
                If fnzeroM1(df) <> 0 Then GoTo found
                GoTo extsub
            End If
            If FnzeroS(dy) <> 0 Then GoTo extsub
            kz = dz / dy
            am(1, 1) = a1
            am(1, 2) = b1 + c1 * kz
            am(1, 3) = -(c1 * (z1 - y1 * kz) + d1)
            am(2, 1) = a2
            am(2, 2) = b2 + c2 * kz
            am(2, 3) = -(c2 * (z2 - y2 * kz) + d2)
            solve2x2(am, xs, nosolve)
            If nosolve = 1 Then GoTo extsub
            xc = xs(1)
            yc = xs(2)
            zt1 = (xc - y1) * kz + z1
            zt2 = (xc - y2) * kz + z2
            df = zt1 - zt2
            If fnzeroM1(df) = 0 Then GoTo extsub
            zc = zt1
            df = (yc - y1) / dy - (zc - z1) / dz
            If fnzeroM1(df) = 0 Then GoTo extsub
        End If
found:
        okd = 1
extsub:
        am = Nothing
        xs = Nothing
        frmemory()
    End Sub

End Module
End Namespace

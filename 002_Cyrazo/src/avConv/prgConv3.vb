' Turns named drawing commands into geometry: DalretraBriviria matches the command string and
' calls one handler, which reads its parameters one by one with GetAsciiFileNum, GetAsciiFileTxt
' or GetAsciiFileDNum, checks them, and then either emits entities through dxfLINE, dxfTEXT and
' dxfPOINT or writes vertex and polygon lists to temp.geo and temp.top for FileRend. Every handler
' shares the ByRef problem flag: a 1 after a read stops the command, handlers set 1 for rejected
' values, and several also set it when inkey() returns the Escape character. The module fields x1
' and y1 carry the previous projected point between loop passes and double as scratch elsewhere.
Option Strict Off
Option Explicit On
Namespace avConv
    Module prgConv3
        ''' <summary>
        ''' Module-wide previous X. The wireframe loops in helix, SPHERE, TORUS and XYZSURF store
        ''' the last projected point here so the next dxfLINE can start from it. Because the value
        ''' persists between commands, each of those loops keeps a counter (R, T or K) and skips the
        ''' line for the first point of a pass. BEZIEROT reads its first control point straight into
        ''' x1 and y1, and the Dalretra, GANTT and CIRLABEL routines overwrite them as scratch
        ''' coordinates.
        ''' </summary>
        Dim x1 As Single
        ''' <summary>
        ''' Partner of x1 for the Y coordinate, shared under the same rules; a routine that uses x1
        ''' and y1 as a previous point has to set both before their first use.
        ''' </summary>
        Dim y1 As Single

        ''' <summary>
        ''' Chooses the handler by string equality with Com, testing the names in order so the first
        ''' match wins; the chosen handler receives problem by reference and reports through it. Com
        ''' is ByRef but is not altered here.
        ''' </summary>
        Public Sub DalretraBriviria(ByRef Com As String, ByRef problem As Short)

            If Com = "*DALRETRA1" Then
                Dalretra1(problem)
            ElseIf Com = "*DALRETRA2" Then
                Dalretra2(problem)
            ElseIf Com = "*DALRETRA3" Then
                Dalretra3(problem)
            ElseIf Com = "*HELIX" Then
                helix(problem)
            ElseIf Com = "*CYLINDER" Then
                CYLINDER(problem)
            ElseIf Com = "*SPHERE" Then
                SPHERE(problem)
            ElseIf Com = "*TORUS" Then
                TORUS(problem)
            ElseIf Com = "*BEZIEROT" Then
                BEZIEROT(problem)
            ElseIf Com = "*SIERP" Then
                SIERP(problem)
            ElseIf Com = "*XYZSURF" Then
                XYZSURF(problem)
            ElseIf Com = "*SIERP" Then
                SIERP(problem)
            ElseIf Com = "*MANDEL" Then
                MANDEL(problem)
            ElseIf Com = "*HENON" Then
                HENON(problem)
            ElseIf Com = "*GANTT1" Then
                GANTT1(problem)
            ElseIf Com = "*GANTT2" Then
                GANTT2(problem)
            ElseIf Com = "*CIRLABEL1" Then
                CIRLABEL1(problem)
            ElseIf Com = "*CIRLABEL2" Then
                CIRLABEL2(problem)
            ElseIf Com = "*AREAS" Then
                AREAS(problem)

            Else
                ' An unrecognised name yields -1, a value that no handler in this module assigns,
                ' so it stays distinguishable from the 1 the handlers set for bad input or an
                ' Escape abort.
                problem = -1
            End If
        End Sub

        ''' <summary>
        ''' Reads B, d and a label, draws one segment from the origin to (B, d) and writes the label
        ''' at the segment's midpoint. With B = 4 and d = 2 the line runs from (0, 0) to (4, 2) and
        ''' the text starts at (2, 1). Text height 0.2 and angle 45 are fixed, so the label follows
        ''' the slope of the line only when B equals d.
        ''' </summary>
        Sub Dalretra1(ByRef problem As Short)

            'define commands for drawing Diagrams

            Dim B, d As Single

            ' The reads form a chain: each next value is read only while problem is not 1, so a
            ' failed read leaves the remaining parameters unread and nothing is drawn.
            GetAsciiFileNum(B, problem)
            If problem <> 1 Then
                GetAsciiFileNum(d, problem)
                Dim txt As String
                If problem <> 1 Then
                    GetAsciiFileTxt(txt, problem)
                    If problem <> 1 Then
                        Dim z1, x2, y2, z2 As Single
                        Dim tx, ty, tz As Single
                        ' x1 and y1 here are the module fields, not locals, so this command resets
                        ' the shared previous point to the origin as a side effect.
                        x1 = 0
                        y1 = 0
                        z1 = 0
                        x2 = B
                        y2 = d
                        z2 = 0
                        Call dxfLINE(x1, y1, z1, x2, y2, z2)
                        Dim strStyle As String = "STANDARD"
                        Dim height1 As Single = 0.2
                        Dim angle As Single = 45
                        tx = B / 2
                        ty = d / 2
                        tz = 0
                        Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads base width B and height d and draws an isosceles triangle: the base from (0, 0) to
        ''' (B, 0) and two sides meeting at the apex (B / 2, d). With B = 6 and d = 4 the apex is
        ''' (3, 4). Two fixed captions follow, one horizontal near the lower left corner and one
        ''' rotated 90 degrees at x = B / 2, so it runs up along the altitude from just above the
        ''' base.
        ''' </summary>
        Sub Dalretra2(ByRef problem As Short)
            Dim B, d As Single

            GetAsciiFileNum(B, problem)
            If problem <> 1 Then
                GetAsciiFileNum(d, problem)
                If problem <> 1 Then
                    Dim z1, x2, y2, z2 As Single
                    Dim tx, ty, tz As Single
                    Dim txt As String
                    ' The three sides reuse the same six variables; each block reloads all of them
                    ' before its dxfLINE call, so the blocks do not depend on one another's
                    ' values.
                    x1 = 0
                    y1 = 0
                    z1 = 0
                    x2 = B
                    y2 = 0
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = 0
                    y1 = 0
                    z1 = 0
                    x2 = B / 2
                    y2 = d
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = B / 2
                    y1 = d
                    z1 = 0
                    x2 = B
                    y2 = 0
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    Dim strStyle As String
                    strStyle = "STANDARD"
                    txt = "basi"
                    Dim height1 As Single = 0.2
                    Dim angle As Single = 0
                    ' Caption positions are fixed offsets of 0.5 drawing units and do not scale
                    ' with B or d.
                    tx = 0.5
                    ty = 0.5
                    tz = 0
                    Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                    strStyle = "STANDARD"
                    txt = "ipsos"
                    height1 = 0.2
                    angle = 90
                    tx = B / 2
                    ty = 0.5
                    tz = 0
                    Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Reads side lengths A and B, draws the rectangle with corners (0, 0) and (A, B) as four
        ''' separate segments plus the diagonal from (0, 0) to (A, B), and annotates both sides and
        ''' the diagonal with their values. For A = 3 and B = 4 the diagonal label reads "d:  5",
        ''' with two spaces, because Str puts a leading space before non-negative numbers.
        ''' </summary>
        Sub Dalretra3(ByRef problem As Short)
            Dim A, B As Single
            GetAsciiFileNum(A, problem)
            If problem <> 1 Then
                GetAsciiFileNum(B, problem)
                If problem <> 1 Then
                    Dim z1, x2, y2, z2 As Single
                    Dim tx, ty, tz As Single
                    x1 = 0
                    y1 = 0
                    z1 = 0
                    x2 = A
                    y2 = 0
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = 0
                    y1 = B
                    z1 = 0
                    x2 = A
                    y2 = B
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = 0
                    y1 = 0
                    z1 = 0
                    x2 = 0
                    y2 = B
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = A
                    y1 = 0
                    z1 = 0
                    x2 = A
                    y2 = B
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    x1 = 0
                    y1 = 0
                    z1 = 0
                    x2 = A
                    y2 = B
                    z2 = 0
                    Call dxfLINE(x1, y1, z1, x2, y2, z2)
                    Dim txt As String
                    Dim strStyle As String
                    strStyle = "STANDARD"
                    ' The label prefixed "b: " carries the horizontal length A and sits at (A / 2,
                    ' 0.5), just above the bottom edge; the label prefixed "a:" carries B and is
                    ' rotated 90 degrees half a unit left of the left edge.
                    txt = "b: " & Str(A)
                    Dim height1 As Single = 0.2
                    Dim angle As Single = 0
                    tx = A / 2
                    ty = 0.5
                    tz = 0
                    Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                    strStyle = "STANDARD"
                    txt = "a:" & Str(B)
                    height1 = 0.2
                    angle = 90
                    tx = -0.5
                    ty = B / 2
                    tz = 0
                    Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                    strStyle = "STANDARD"
                    ' The diagonal length is the ^ operator's square root of A squared plus B
                    ' squared; the label is placed at 45 degrees half a unit above the rectangle's
                    ' centre whatever the actual slope of the diagonal.
                    txt = "d: " & Str((B ^ 2 + A ^ 2) ^ 0.5)
                    height1 = 0.2
                    angle = 45
                    tx = A / 2
                    ty = B / 2 + 0.5
                    tz = 0
                    Call dxfTEXT(tx, ty, tz, height1, angle, strStyle, txt)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws the perspective view of a helix as a polyline. Parameters in read order: B3 and A
        ''' are the radii along the first two axes (an elliptic section when they differ), B1 is the
        ''' rise per radian, B5 to B6 in steps of B7 is the parameter range, B8 is the viewing
        ''' distance, B9 and B4 the two view angles, and B2 the image scale. B3, A, B1 and B2 must
        ''' be positive.
        ''' </summary>
        Sub helix(ByRef problem As Short)

            Dim A As Single
            Dim B1, B2, B3, B4, B5, B6, B7, B8, B9 As Single
            Dim SIN1, COS1, COS2, COS3, COS4, COS5, COS6, cos8, S2 As Single
            Dim X, Y, Z, W, S, R, T, L As Single
            Dim S1, L1, T1, z1 As Single

            GetAsciiFileNum(B3, problem)
            If problem <> 1 Then
                ' Each validation sets problem to 1 and returns before any geometry is emitted, so
                ' a rejected value here never leaves a partial drawing.
                If B3 <= 0.0# Then
                    problem = 1
                    Exit Sub
                End If
                GetAsciiFileNum(A, problem)
                If problem <> 1 Then
                    If A <= 0.0# Then
                        problem = 1
                        Exit Sub
                    End If
                    GetAsciiFileNum(B1, problem)
                    If problem <> 1 Then
                        If B1 <= 0.0# Then
                            problem = 1
                            Exit Sub
                        End If
                        GetAsciiFileNum(B5, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(B6, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(B7, problem)
                                If problem <> 1 Then
                                    ' Requires the step to point from B5 towards B6: the product
                                    ' is positive only when both factors share a sign. B5 = 0, B6
                                    ' = 10, B7 = 0.1 gives 1 and passes; B7 = -0.1 gives -1 and is
                                    ' rejected, as is B5 = B6 or a zero step. A wrong-direction
                                    ' step would make the For loop below run zero times; this
                                    ' check turns that into an explicit problem = 1.
                                    If (B6 - B5) * B7 <= 0.0# Then
                                        problem = 1
                                        Exit Sub
                                    End If
                                    GetAsciiFileNum(B8, problem)
                                    If problem <> 1 Then
                                        GetAsciiFileNum(B9, problem)
                                        If problem <> 1 Then
                                            GetAsciiFileNum(B4, problem)
                                            If problem <> 1 Then
                                                GetAsciiFileNum(B2, problem)
                                                If problem <> 1 Then
                                                    If B2 <= 0.0# Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    ' Builds the viewing coefficients once from the two
                                                    ' view angles: SIN1 and COS5 give the horizontal
                                                    ' screen axis, COS3, COS4 and COS6 the vertical one,
                                                    ' and COS1, COS2 and cos8 the depth axis, with S2
                                                    ' (the distance B8) added to depth. The same
                                                    ' pattern, with varying angle names and coefficient
                                                    ' names, is reused by CYLINDER, SPHERE, TORUS and
                                                    ' XYZSURF.
                                                    SIN1 = -FnSin(B9)
                                                    COS3 = -FnCos(B4) * FnCos(B9)
                                                    COS1 = -FnSin(B4) * FnCos(B9)
                                                    COS5 = FnCos(B9)
                                                    COS4 = -FnCos(B4) * FnSin(B9)
                                                    COS2 = -FnSin(B4) * FnSin(B9)
                                                    COS6 = FnSin(B4)
                                                    cos8 = -FnCos(B4)
                                                    S2 = B8
                                                    R = 0
                                                    ' Samples the helix at W = B5, B5 + B7, and so on up
                                                    ' to B6: Y = B3 cos W and T = A sin W trace the
                                                    ' ellipse while Z = B1 * W climbs, so one full turn
                                                    ' spans 2 pi in W. The For statement evaluates B6
                                                    ' and B7 once, on entry.
                                                    For W = B5 To B6 Step B7
                                                        ' Polled on every point: pressing Escape sets
                                                        ' problem to 1 and returns at once; segments already
                                                        ' passed to dxfLINE stay in the output.
                                                        If inkey() = Chr(27) Then
                                                            problem = 1
                                                            Exit Sub
                                                        End If
                                                        Y = B3 * Math.Cos(W)
                                                        T = A * Math.Sin(W)
                                                        Z = B1 * W
                                                        ' S, X and L are the point in view coordinates: S
                                                        ' along the horizontal screen axis, X along the
                                                        ' vertical one and L the depth including the viewing
                                                        ' distance S2.
                                                        S = SIN1 * Y + COS5 * T
                                                        X = COS3 * Y + COS4 * T + COS6 * Z
                                                        L = COS1 * Y + COS2 * T + cos8 * Z + S2
                                                        ' Perspective divide: both screen coordinates are
                                                        ' divided by the depth L and multiplied by the scale
                                                        ' B2. For example S = 2, X = 1 and L = 10 with B2 =
                                                        ' 5 give the screen point (1, 0.5); points further
                                                        ' away, with larger L, shrink towards the origin.
                                                        S1 = B2 * (S / L)
                                                        L1 = B2 * (X / L)
                                                        T1 = 0
                                                        ' R counts points so far; the first point only seeds
                                                        ' x1 and y1, so no segment is drawn from whatever an
                                                        ' earlier command left in those module fields.
                                                        If R <> 0.0# Then
                                                            Call dxfLINE(x1, y1, z1, S1, L1, T1)
                                                        End If
                                                        x1 = S1
                                                        y1 = L1
                                                        z1 = T1
                                                        R = R + 1
                                                    Next W
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws a cylinder of radius B and height C centred on the origin along the third axis.
        ''' Read order: B (positive), start angle a0, height C, sides (positive whole number),
        ''' distance B1, view angles B5 and B2, scale B8 (positive) and mode B4. B4 = 0 draws a
        ''' wireframe directly; any other mode writes the cylinder as a closed polyhedron to
        ''' temp.geo and temp.top and then calls FileRend.
        ''' </summary>
        Sub CYLINDER(ByRef problem As Short)
            Dim B, a0, C, sides, B1, B2, B4, B5, B8 As Single
            Dim SIN1, COS1, COS2, COS3, COS4, COS5, COS6, cos8, S2 As Single
            Dim X, T1, u1, S, r1, SR, tx1, ty1, x0, f1, ek, ek1, SR1, x2, y2 As Single
            Dim T, R, alfa As Single
            Dim zTop0, zTop1, zBot0, zBot1 As Single
            Dim topX, topY, botX, botY As Single
            Dim N1, M1, h1, px, py, I, I1 As Single
            Dim FILENAME As Short
            pi = 3.1415927!
            'Kiline aktinas r
            GetAsciiFileNum(B, problem)
            ' B is tested before problem, so a non-positive radius is reported as problem = 1
            ' whether or not the read itself succeeded.
            If B <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            If problem <> 1 Then
                GetAsciiFileNum(a0, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(C, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(sides, problem)
                        If problem <> 1 Then
                            ' sides must be a whole number: Int drops the fraction, so 6.5 fails
                            ' the equality test, and 0 or a negative count fails the range test.
                            If sides <> Int(sides) Or sides <= 0.0# Then
                                problem = 1
                                Exit Sub
                            End If
                            GetAsciiFileNum(B1, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(B5, problem)
                                If problem <> 1 Then
                                    GetAsciiFileNum(B2, problem)
                                    If problem <> 1 Then
                                        GetAsciiFileNum(B8, problem)
                                        If problem <> 1 Then
                                            If B8 <= 0.0# Then
                                                problem = 1
                                                Exit Sub
                                            End If
                                            GetAsciiFileNum(B4, problem)
                                            If problem <> 1 Then
                                                If B4 = 0.0# Then
                                                    SIN1 = -FnSin(B5)
                                                    COS3 = -FnCos(B2) * FnCos(B5)
                                                    COS1 = -FnSin(B2) * FnCos(B5)
                                                    COS5 = FnCos(B5)
                                                    COS4 = -FnCos(B2) * FnSin(B5)
                                                    COS2 = -FnSin(B2) * FnSin(B5)
                                                    COS6 = FnSin(B2)
                                                    cos8 = -FnCos(B2)
                                                    S2 = B1
                                                    ' T is half the height, putting the top ring at +T
                                                    ' and the bottom ring at -T so the cylinder is
                                                    ' centred on the origin; with C = 4 the rings lie at
                                                    ' 2 and -2.
                                                    T = C / 2
                                                    R = 0
                                                    zTop0 = 0
                                                    zBot0 = 0
                                                    zTop1 = 0
                                                    zBot1 = 0

                                                    ' Steps round the circle from a0 in steps of 2 pi /
                                                    ' sides. The end a0 + 6.29 lies about 0.0017 past a0
                                                    ' + 2 pi, a margin for rounding in the accumulated
                                                    ' Single so the final angle, which repeats the first
                                                    ' vertex, is still visited and the ring closes. With
                                                    ' sides = 4 the angles are a0, a0 + 1.571, a0 +
                                                    ' 3.142, a0 + 4.712 and a0 + 6.283: five points for
                                                    ' four sides.
                                                    For alfa = a0 To a0 + 6.29 Step 6.28318530718 / sides
                                                        If inkey() = Chr(27) Then
                                                            problem = 1
                                                            Exit Sub
                                                        End If
                                                        ' Each vertex is projected twice with the same
                                                        ' coefficients, once at height +T into (tx1, ty1)
                                                        ' and once at -T into (x2, y2); the unprojected
                                                        ' coordinates are recomputed for the bottom copy.
                                                        X = B * Math.Cos(alfa)
                                                        T1 = B * Math.Sin(alfa)
                                                        u1 = T
                                                        S = SIN1 * X + COS5 * T1
                                                        r1 = COS3 * X + COS4 * T1 + COS6 * u1
                                                        SR = COS1 * X + COS2 * T1 + cos8 * u1 + S2
                                                        tx1 = B8 * (S / SR)
                                                        ty1 = B8 * (r1 / SR)
                                                        x0 = B * Math.Cos(alfa)
                                                        f1 = B * Math.Sin(alfa)
                                                        u1 = -T
                                                        ek = SIN1 * x0 + COS5 * f1
                                                        ek1 = COS3 * x0 + COS4 * f1 + COS6 * u1
                                                        SR1 = COS1 * x0 + COS2 * f1 + cos8 * u1 + S2
                                                        x2 = B8 * (ek / SR1)
                                                        y2 = B8 * (ek1 / SR1)
                                                        ' From the second vertex on, three segments join the
                                                        ' previous and current vertices: along the top ring,
                                                        ' along the bottom ring, and the vertical edge at
                                                        ' the previous vertex. Because the last angle
                                                        ' repeats the first vertex, a vertical edge is drawn
                                                        ' once per side and both rings close.
                                                        If R <> 0.0# Then
                                                            Call dxfLINE(topX, topY, zTop0, tx1, ty1, zTop1)
                                                            Call dxfLINE(botX, botY, zBot0, x2, y2, zBot1)
                                                            Call dxfLINE(topX, topY, zTop0, botX, botY, zBot0)
                                                        End If
                                                        topX = tx1
                                                        topY = ty1
                                                        botX = x2
                                                        botY = y2
                                                        R = R + 1
                                                    Next alfa
                                                    ' Leaves before the file-writing branch, so the
                                                    ' wireframe and the rendered output are never both
                                                    ' produced by one call.
                                                    Exit Sub
                                                End If
                                                'ekklisi simvasi fotos
                                                FILENAME = FreeFile()
                                                FileOpen(FILENAME, "temp.geo", OpenMode.Output)
                                                WriteLine(FILENAME, B1, B5, B2, B8)
                                                N1 = sides
                                                T = C / 2
                                                M1 = 2 * pi / N1
                                                For I = 1 To N1
                                                    h1 = I * M1
                                                    px = B * Math.Cos(h1)
                                                    py = B * Math.Sin(h1)
                                                    WriteLine(FILENAME, px, py, T)
                                                Next I
                                                For I = 1 To N1
                                                    h1 = I * M1
                                                    px = B * Math.Cos(h1)
                                                    py = B * Math.Sin(h1)
                                                    WriteLine(FILENAME, px, py, -T)
                                                Next I
                                                FileClose(FILENAME)
                                                FileOpen(FILENAME, "temp.top", OpenMode.Output)
                                                ' temp.top holds a leading 1, the ring size N1, the
                                                ' top face as indices 1 to N1, the bottom face in
                                                ' reverse, then one quad per side. For N1 = 4: top 1
                                                ' 2 3 4, bottom 8 7 6 5, quads 1 5 6 2, 2 6 7 3, 3 7
                                                ' 8 4 and 4 8 5 1.
                                                PrintLine(FILENAME, 1)
                                                PrintLine(FILENAME, N1)
                                                For I = 1 To N1
                                                    PrintLine(FILENAME, I)
                                                Next I
                                                For I = 1 To N1
                                                    ' Listing the bottom ring from 2 * N1 down to N1 + 1
                                                    ' reverses its order; with angles increasing
                                                    ' anticlockwise seen from the top, both caps and the
                                                    ' side quads then all run anticlockwise when seen
                                                    ' from outside the cylinder.
                                                    PrintLine(FILENAME, 2 * N1 + 1 - I)
                                                Next I
                                                For I = 1 To N1
                                                    If I = N1 Then
                                                        ' The last side wraps to vertex 1 so the ring of
                                                        ' quads closes.
                                                        I1 = 1
                                                    Else
                                                        I1 = I + 1
                                                    End If
                                                    PrintLine(FILENAME, I, I + N1, I1 + N1, I1)
                                                Next I
                                                FileClose(FILENAME)
                                                ' Both files are closed before FileRend runs;
                                                ' problem is passed on to it by reference.
                                                FileRend(problem)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws a sphere of radius rad either as a wireframe of meridians and parallels or as a
        ''' quad mesh written to temp.geo and temp.top. Read order: rad (positive), AN (positive
        ''' whole number of divisions), dist, ang1, ang2, scl (positive), mode. Points are generated
        ''' on the unit sphere and the radius enters only through the scale: scl is multiplied by
        ''' rad, so rad = 2 with scl = 3 projects with 6.
        ''' </summary>
        Sub SPHERE(ByRef problem As Short)
            Dim rad, AN, dist, ang1, ang2, scl, mode As Single
            Dim ck, T, z0, z1, v1, ek As Single
            Dim SIN1, COS1, COS2, COS3, COS4, COS5, COS6, cos8, S2 As Single
            Dim px, py, pz, S, X, L, S1, L1 As Single
            Dim K1, I, ia, ib, ic, id As Single
            Dim N, M As Short
            Dim FILENAME As Short

            'Aktina sfairas r
            GetAsciiFileNum(rad, problem)
            If rad <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            If problem <> 1 Then
                GetAsciiFileNum(AN, problem)
                If problem <> 1 Then
                    ' AN must be a positive whole number; it sets the divisions in both
                    ' directions, since ck is copied from it below.
                    If AN <> Int(AN) Or AN <= 0.0# Then
                        problem = 1
                        Exit Sub
                    End If
                    GetAsciiFileNum(dist, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(ang1, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(ang2, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(scl, problem)
                                If problem <> 1 Then
                                    If scl <= 0.0# Then
                                        problem = 1
                                        Exit Sub
                                    End If
                                    'gia to proporiko DRAFT kanei
                                    '1=proporiko
                                    '0=toxografisi
                                    GetAsciiFileNum(mode, problem)
                                    If problem <> 1 Then
                                        ck = AN
                                        T = 0
                                        z0 = 0
                                        z1 = 0
                                        ' v1 = 2 pi / AN is the step round the axis and ek = pi /
                                        ' ck the step from pole to pole; with AN = 8 these are 45
                                        ' and 22.5 degrees, giving a grid of 9 by 9 points whose
                                        ' first and last columns coincide.
                                        v1 = 6.28318530718 / AN
                                        ek = 3.14159265359 / ck
                                        scl = scl * rad
                                        '
                                        ' Do TOPOGRAFISI
                                        '
                                        If mode = 0.0# Then
                                            SIN1 = -FnSin(ang1)
                                            COS3 = -FnCos(ang2) * FnCos(ang1)
                                            COS1 = -FnSin(ang2) * FnCos(ang1)
                                            COS5 = FnCos(ang1)
                                            COS4 = -FnCos(ang2) * FnSin(ang1)
                                            COS2 = -FnSin(ang2) * FnSin(ang1)
                                            COS6 = FnSin(ang2)
                                            cos8 = -FnCos(ang2)
                                            S2 = dist
                                            ' First pass: for each N the inner loop walks M from
                                            ' one pole to the other, so each run of the inner loop
                                            ' is one meridian, and T is reset after it so
                                            ' consecutive meridians are not joined. The second
                                            ' pass swaps the loops, holding M and walking N round
                                            ' the axis to draw the parallels, each closing because
                                            ' N runs to AN inclusive.
                                            For N = 0 To AN
                                                For M = 0 To ck
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    ' Unit-sphere point with the first axis through the
                                                    ' poles: px is the cosine of the polar angle, py and
                                                    ' pz its sine times the cosine and sine of the
                                                    ' azimuth.
                                                    px = Math.Cos(M * ek)
                                                    py = Math.Sin(M * ek) * Math.Cos(N * v1)
                                                    pz = Math.Sin(M * ek) * Math.Sin(N * v1)
                                                    S = SIN1 * px + COS5 * py
                                                    X = COS3 * px + COS4 * py + COS6 * pz
                                                    L = COS1 * px + COS2 * py + cos8 * pz + S2
                                                    ' Same perspective divide as in helix, with scl
                                                    ' (already multiplied by rad) as the scale and dist
                                                    ' as S2.
                                                    S1 = scl * (S / L)
                                                    L1 = scl * (X / L)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, z0, S1, L1, z1)
                                                    End If
                                                    x1 = S1
                                                    y1 = L1
                                                    T = T + 1
                                                Next M
                                                T = 0
                                            Next N
                                            ' Because ck equals AN, the swapped loop bounds cover
                                            ' the same (AN + 1) by (AN + 1) grid as the first
                                            ' pass.
                                            For M = 0 To AN
                                                For N = 0 To ck
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    px = Math.Cos(M * ek)
                                                    py = Math.Sin(M * ek) * Math.Cos(N * v1)
                                                    pz = Math.Sin(M * ek) * Math.Sin(N * v1)
                                                    S = SIN1 * px + COS5 * py
                                                    X = COS3 * px + COS4 * py + COS6 * pz
                                                    L = COS1 * px + COS2 * py + cos8 * pz + S2
                                                    S1 = scl * (S / L)
                                                    L1 = scl * (X / L)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, z0, S1, L1, z1)
                                                    End If
                                                    x1 = S1
                                                    y1 = L1
                                                    T = T + 1
                                                Next N
                                                T = 0
                                            Next M
                                            Exit Sub
                                        End If
                                        'ekklisi simvasi fotos
                                        FILENAME = FreeFile()
                                        FileOpen(FILENAME, "temp.geo", OpenMode.Output)
                                        ' Vertices are written with N outer and M inner, so the
                                        ' point (N, M) has 1-based index N * (ck + 1) + M + 1; the
                                        ' quad indices in temp.top rely on this order. The header
                                        ' carries scl after it was multiplied by rad.
                                        WriteLine(FILENAME, dist, ang1, ang2, scl)
                                        For N = 0 To AN
                                            For M = 0 To ck
                                                px = Math.Cos(M * ek)
                                                py = Math.Sin(M * ek) * Math.Cos(N * v1)
                                                pz = Math.Sin(M * ek) * Math.Sin(N * v1)
                                                WriteLine(FILENAME, px, py, pz)
                                            Next M
                                        Next N
                                        FileClose(FILENAME)
                                        FileOpen(FILENAME, "temp.top", OpenMode.Output)
                                        PrintLine(FILENAME, 0)
                                        K1 = AN + 1
                                        I = 0
                                        For T = 1 To AN * ck
                                            If T = K1 Then
                                                I = I + 1
                                                K1 = K1 + AN
                                            End If
                                            ia = T + I
                                            ib = T + AN + 1 + I
                                            ic = T + AN + 2 + I
                                            id = T + 1 + I
                                            WriteLine(FILENAME, ia, ib, ic, id)
                                        Next T
                                        FileClose(FILENAME)
                                        FileRend(problem)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws a ring surface of revolution about the first axis, or writes it as a quad mesh.
        ''' Read order: B (offset of the section along the axis), b7 (ring radius), R and B1
        ''' (section half-extents along and across the axis), C (positive whole number of divisions,
        ''' used for both directions), distance B2, view angles B5 and B6, scale B8 (positive) and
        ''' mode B3. With B = 0 and R = B1 the section is a circle and the surface an ordinary
        ''' torus.
        ''' </summary>
        Sub TORUS(ByRef problem As Short)
            Dim B, b7, R, B1, C, B2, B5, B6, B8, B3 As Single
            Dim AN, v1, v1A, zA, zB As Single
            Dim SIN1, COS1, COS2, COS3, COS4, COS5, COS6, cos8, S2 As Single
            Dim N, M, T, L, Z, U, V, Dn, sx, sy As Single
            Dim K, K1, I, ia, ib, ic, id As Single
            Dim FILENAME As Short

            GetAsciiFileNum(B, problem)
            If problem <> 1 Then
                GetAsciiFileNum(b7, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(R, problem)
                    If problem <> 1 Then
                        ' R and B1 may be zero, which flattens the section to a line, but not
                        ' negative.
                        If R < 0.0# Then
                            problem = 1
                            Exit Sub
                        End If
                        GetAsciiFileNum(B1, problem)
                        If problem <> 1 Then
                            If B1 < 0.0# Then
                                problem = 1
                                Exit Sub
                            End If
                            GetAsciiFileNum(C, problem)
                            If problem <> 1 Then
                                ' C must be a positive whole number because it is both the loop
                                ' bound and the row stride of the quad numbering below.
                                If C <> Int(C) Or C <= 0.0# Then
                                    problem = 1
                                    Exit Sub
                                End If
                                GetAsciiFileNum(B2, problem)
                                If problem <> 1 Then
                                    GetAsciiFileNum(B5, problem)
                                    If problem <> 1 Then
                                        GetAsciiFileNum(B6, problem)
                                        If problem <> 1 Then
                                            GetAsciiFileNum(B8, problem)
                                            If problem <> 1 Then
                                                If B8 <= 0.0# Then
                                                    problem = 1
                                                    Exit Sub
                                                End If
                                                GetAsciiFileNum(B3, problem)
                                                If problem <> 1 Then
                                                    pi = 3.1415927!
                                                    AN = C
                                                    ' The scale is enlarged by a fixed factor of 13.5
                                                    ' before any use, in both branches, so the temp.geo
                                                    ' header carries the enlarged value.
                                                    B8 = B8 * 13.5
                                                    ' AN is set equal to C, so v1 and v1A are the same
                                                    ' angle 2 pi / C and the grid has C + 1 points each
                                                    ' way.
                                                    v1 = 6.28318530718 / C
                                                    v1A = 6.28318530718 / AN
                                                    zA = 0
                                                    zB = 0
                                                    '
                                                    ' Do TOPOGRAFISI
                                                    '
                                                    If B3 = 0.0# Then
                                                        SIN1 = -FnSin(B5)
                                                        COS2 = -FnCos(B6) * FnCos(B5)
                                                        COS1 = -FnSin(B6) * FnCos(B5)
                                                        COS3 = FnCos(B5)
                                                        COS4 = -FnCos(B6) * FnSin(B5)
                                                        COS5 = -FnSin(B6) * FnSin(B5)
                                                        COS6 = FnSin(B6)
                                                        cos8 = -FnCos(B6)
                                                        S2 = B2
                                                        T = B + R * Math.Cos(M * v1)
                                                        L = (b7 + B1 * Math.Sin(M * v1A)) * Math.Cos(N * v1)
                                                        Z = (b7 + B1 * Math.Sin(M * v1A)) * Math.Sin(N * v1)
                                                        U = SIN1 * T + COS3 * L
                                                        V = COS2 * T + COS4 * L + COS6 * Z
                                                        Dn = COS1 * T + COS5 * L + cos8 * Z + S2
                                                        sx = B8 * (U / Dn)
                                                        sy = B8 * (V / Dn)
                                                        K = 0
                                                        ' First pass holds N, the angle round the axis, and
                                                        ' walks M round the tube section, drawing C + 1
                                                        ' closed section rings; the second pass holds M and
                                                        ' walks N, drawing the circles that run round the
                                                        ' axis. K restarts at 0 for every curve so separate
                                                        ' curves are not joined.
                                                        For N = 0 To C
                                                            For M = 0 To AN
                                                                If inkey() = Chr(27) Then
                                                                    problem = 1
                                                                    Exit Sub
                                                                End If
                                                                ' T is the position along the axis, and the distance
                                                                ' from the axis, b7 + B1 sin(M v1A), is split into L
                                                                ' and Z by the angle N v1. For M = 0 and N = 0 the
                                                                ' point is (B + R, b7, 0).
                                                                T = B + R * Math.Cos(M * v1)
                                                                L = (b7 + B1 * Math.Sin(M * v1A)) * Math.Cos(N * v1)
                                                                Z = (b7 + B1 * Math.Sin(M * v1A)) * Math.Sin(N * v1)
                                                                U = SIN1 * T + COS3 * L
                                                                V = COS2 * T + COS4 * L + COS6 * Z
                                                                Dn = COS1 * T + COS5 * L + cos8 * Z + S2
                                                                sx = B8 * (U / Dn)
                                                                sy = B8 * (V / Dn)
                                                                If K <> 0.0# Then
                                                                    Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                                End If
                                                                x1 = sx
                                                                y1 = sy
                                                                K = K + 1
                                                            Next M
                                                            K = 0
                                                        Next N
                                                        For M = 0 To C
                                                            For N = 0 To AN
                                                                If inkey() = Chr(27) Then
                                                                    problem = 1
                                                                    Exit Sub
                                                                End If
                                                                T = B + R * Math.Cos(M * v1)
                                                                L = (b7 + B1 * Math.Sin(M * v1A)) * Math.Cos(N * v1)
                                                                Z = (b7 + B1 * Math.Sin(M * v1A)) * Math.Sin(N * v1)
                                                                U = SIN1 * T + COS3 * L
                                                                V = COS2 * T + COS4 * L + COS6 * Z
                                                                Dn = COS1 * T + COS5 * L + cos8 * Z + S2
                                                                sx = B8 * (U / Dn)
                                                                sy = B8 * (V / Dn)
                                                                If K <> 0.0# Then
                                                                    Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                                End If
                                                                x1 = sx
                                                                y1 = sy
                                                                K = K + 1
                                                            Next N
                                                            K = 0
                                                        Next M
                                                        Exit Sub
                                                    End If
                                                    'ekklisi simvasi fotos
                                                    FILENAME = FreeFile()
                                                    ' Vertices go out with N outer and M inner, matching
                                                    ' the SPHERE layout, and temp.top uses the same quad
                                                    ' numbering with C as the row width.
                                                    FileOpen(FILENAME, "temp.geo", OpenMode.Output)
                                                    WriteLine(FILENAME, B2, B5, B6, B8)
                                                    For N = 0 To C
                                                        For M = 0 To AN
                                                            T = B + R * Math.Cos(M * v1)
                                                            L = (b7 + B1 * Math.Sin(M * v1A)) * Math.Cos(N * v1)
                                                            Z = (b7 + B1 * Math.Sin(M * v1A)) * Math.Sin(N * v1)
                                                            WriteLine(FILENAME, T, L, Z)
                                                        Next M
                                                    Next N
                                                    FileClose(FILENAME)
                                                    FileOpen(FILENAME, "temp.top", OpenMode.Output)
                                                    PrintLine(FILENAME, 0)
                                                    K1 = C + 1
                                                    I = 0
                                                    For K = 1 To C * AN
                                                        If K = K1 Then
                                                            I = I + 1
                                                            K1 = K1 + C
                                                        End If
                                                        ia = K + I
                                                        ib = K + C + 1 + I
                                                        ic = K + C + 2 + I
                                                        id = K + 1 + I
                                                        WriteLine(FILENAME, ia, ib, ic, id)
                                                    Next K
                                                    FileClose(FILENAME)
                                                    FileRend(problem)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds a surface of revolution from a cubic Bezier profile; after its checks it always
        ''' writes temp.geo and temp.top and calls FileRend, with no direct wireframe mode. Read
        ''' order: the four control points (x1, y1), (bx1, by1), (bx2, by2), (bx3, by3), the count H
        ''' (positive whole number), distance, two view angles and scale (positive). Each profile
        ''' point (x, r) is swept round the first axis, so r acts as the distance from that axis.
        ''' </summary>
        Sub BEZIEROT(ByRef problem As Short)
            Dim bx1, by1, bx2, by2, bx3, by3, H, dist, ang1, ang2, scl As Single
            Dim alfa, hstep, N, R, m2, s3, w0, w1, w2, w3, rx, rr, X, Y, Z As Single
            Dim K, K1, I, ia, ib, ic, id As Single
            Dim FILENAME As Short
            ' The first control point is read straight into the module fields x1 and y1, replacing
            ' whatever previous point they held.
            GetAsciiFileNum(x1, problem)
            If problem <> 1 Then
                GetAsciiFileNum(y1, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(bx1, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(by1, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(bx2, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(by2, problem)
                                If problem <> 1 Then
                                    GetAsciiFileNum(bx3, problem)
                                    If problem <> 1 Then
                                        GetAsciiFileNum(by3, problem)
                                        If problem <> 1 Then
                                            GetAsciiFileNum(H, problem)
                                            If problem <> 1 Then
                                                ' H must be a positive whole number: it is both the
                                                ' number of samples along the profile and the number
                                                ' of turns round the axis.
                                                If H <> Int(H) Or H <= 0.0# Then
                                                    problem = 1
                                                    Exit Sub
                                                End If
                                                GetAsciiFileNum(dist, problem)
                                                If problem <> 1 Then
                                                    GetAsciiFileNum(ang1, problem)
                                                    If problem <> 1 Then
                                                        GetAsciiFileNum(ang2, problem)
                                                        If problem <> 1 Then
                                                            GetAsciiFileNum(scl, problem)
                                                            If problem <> 1 Then
                                                                If scl <= 0.0# Then
                                                                    problem = 1
                                                                    Exit Sub
                                                                End If
                                                                ' The scale is multiplied by a fixed 12 before it is
                                                                ' written to the header.
                                                                scl = scl * 12
                                                                pi = 3.1415927!
                                                                ' alfa = 2 pi / H is the turn between profiles and
                                                                ' hstep = 1 / H the parameter step along the curve,
                                                                ' so H = 4 gives profiles every 90 degrees and t =
                                                                ' 0, 0.25, 0.5, 0.75 and 1.
                                                                alfa = 2 * pi / H
                                                                hstep = 1 / H
                                                                'ekklisi simvasi fotos
                                                                FILENAME = FreeFile()
                                                                FileOpen(FILENAME, "temp.geo", OpenMode.Output)
                                                                WriteLine(FILENAME, dist, ang1, ang2, scl)
                                                                ' H + 1 profiles are written, the last at angle 2 pi
                                                                ' repeating the first, so the mesh closes without
                                                                ' special indexing.
                                                                For N = 0 To H
                                                                    ' The end 1 + hstep / 2 adds half a step of margin
                                                                    ' so that rounding in the accumulated Single still
                                                                    ' includes t = 1 without adding a point beyond it;
                                                                    ' each profile therefore has H + 1 points.
                                                                    For R = 0 To 1 + hstep / 2 Step hstep
                                                                        ' Because temp.geo is open at this point, the Escape
                                                                        ' path closes it before returning.
                                                                        If inkey() = Chr(27) Then
                                                                            problem = 1
                                                                            FileClose(FILENAME)
                                                                            Exit Sub
                                                                        End If
                                                                        m2 = R * R
                                                                        s3 = R * R * R
                                                                        ' Cubic Bernstein weights written out as
                                                                        ' polynomials: w0 = (1 - t)^3, w1 = 3t(1 - t)^2, w2
                                                                        ' = 3t^2(1 - t) and w3 = t^3. At t = 0.5 they are
                                                                        ' 0.125, 0.375, 0.375 and 0.125, weighting the two
                                                                        ' middle control points; at t = 0 and t = 1 the
                                                                        ' curve passes through the first and last control
                                                                        ' points.
                                                                        w0 = 1 - 3 * R + 3 * m2 - s3
                                                                        w1 = 3 * s3 - 6 * m2 + 3 * R
                                                                        w2 = 3 * m2 - 3 * s3
                                                                        w3 = s3
                                                                        rx = x1 * w0 + bx1 * w1 + bx2 * w2 + bx3 * w3
                                                                        rr = y1 * w0 + by1 * w1 + by2 * w2 + by3 * w3
                                                                        X = rx
                                                                        ' The profile radius rr is turned by N * alfa into Y
                                                                        ' and Z while X keeps the axial coordinate.
                                                                        Y = rr * Math.Cos(N * alfa)
                                                                        Z = rr * Math.Sin(N * alfa)
                                                                        WriteLine(FILENAME, X, Y, Z)
                                                                    Next R
                                                                Next N
                                                                FileClose(FILENAME)
                                                                FileOpen(FILENAME, "temp.top", OpenMode.Output)
                                                                ' Same quad numbering as in SPHERE with H as both
                                                                ' row count and row stride: H * H quads over the (H
                                                                ' + 1) by (H + 1) vertex grid.
                                                                PrintLine(FILENAME, 0)
                                                                K1 = H + 1
                                                                I = 0
                                                                For K = 1 To H * H
                                                                    If K = K1 Then
                                                                        I = I + 1
                                                                        K1 = K1 + H
                                                                    End If
                                                                    ia = K + I
                                                                    ib = K + H + 1 + I
                                                                    ic = K + H + 2 + I
                                                                    id = K + 1 + I
                                                                    WriteLine(FILENAME, ia, ib, ic, id)
                                                                Next K
                                                                FileClose(FILENAME)
                                                                FileRend(problem)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws one of several height fields over a square grid as two families of projected grid
        ''' lines. Read order: d1 (whole number 1 to 11 choosing the function), rng (half-width of
        ''' the square), C1 (positive whole number of divisions per side), distance B1, view angles
        ''' B2 and B3, scale B (positive). The branches repeat the same projection and the same two
        ''' passes and differ only in the formula for the height S.
        ''' </summary>
        Sub XYZSURF(ByRef problem As Short)

            Dim d1, rng, C1, B1, B2, B3, B As Single
            Dim COS1, COS2, COS3, COS4, COS5, COS6, COS7, cos8, S1 As Single
            Dim Z, W, T1, M, S, L, X, SR, sx, sy, T, zA, zB As Single
            Dim K1, I, ia, ib, ic, id As Single
            Dim FILENAME As Short

            GetAsciiFileNum(d1, problem)
            If problem <> 1 Then
                ' d1 must be a whole number from 1 to 11; anything else sets problem to 1 before
                ' further reads, and exactly one of the branches below then runs.
                If d1 <> Int(d1) Or d1 <= 0.0# Or d1 > 11.0# Then
                    problem = 1
                    Exit Sub
                End If
                GetAsciiFileNum(rng, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(C1, problem)
                    If problem <> 1 Then
                        ' C1 divides 2 rng into the grid step, so it must be a positive whole
                        ' number.
                        If C1 <> Int(C1) Or C1 <= 0.0# Then
                            problem = 1
                            Exit Sub
                        End If
                        GetAsciiFileNum(B1, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(B2, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(B3, problem)
                                If problem <> 1 Then
                                    GetAsciiFileNum(B, problem)
                                    If problem <> 1 Then
                                        If B <= 0.0# Then
                                            problem = 1
                                            Exit Sub
                                        End If
                                        ' Height (Z^2 + W^2) / 2.5: the point (1, 2) has height 5
                                        ' / 2.5 = 2 and the origin is the lowest point.
                                        If d1 = 1 Then
                                            'PARABOLOEIDIS PARABOLIK
                                            'oi apopstaseis einai se cm
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            ' The scale is multiplied by 100 here and in every
                                            ' other branch; since only one branch runs, this
                                            ' happens once per call.
                                            B = B * 100
                                            ' Viewing coefficients as in helix under other names:
                                            ' COS1 and COS4 span the horizontal screen axis, COS3,
                                            ' COS6 and COS7 the vertical one, and COS2, COS5 and
                                            ' cos8 plus the distance S1 the depth.
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            ' The grid runs from -rng to rng in steps of 2 rng /
                                            ' C1, so C1 = 4 and rng = 2 give the coordinates -2,
                                            ' -1, 0, 1 and 2. A negative rng makes the step
                                            ' negative and the same grid is walked downwards. This
                                            ' pass holds Z and draws each line of constant Z
                                            ' across W.
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Z ^ 2 / 2.5 + W ^ 2 / 2.5
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    ' T counts points in the current grid line; the
                                                    ' first point only stores x1 and y1, and T is reset
                                                    ' after every line, so separate grid lines are not
                                                    ' joined.
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            ' Second pass with the loops swapped: W is held and Z
                                            ' varies, giving the lines that cross the first
                                            ' family.
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Z ^ 2 / 2.5 + W ^ 2 / 2.5
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Height Z^3 + W^3: the point (1, 2) has height 9 and (-1,
                                        ' -2) has -9, so reflecting through the origin flips the
                                        ' sign.
                                        If d1 = 2 Then
                                            'TRIPLOEIDIS UYPERBOLIK
                                            'oi apopstaseis einai se cm
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Z ^ 3 + W ^ 3
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Z ^ 3 + W ^ 3
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Height 1 along both axes and falling as |Z W| grows; Abs
                                        ' keeps the square root defined in all four quadrants, and
                                        ' (2, 2) gives 1 - 2 = -1.
                                        If d1 = 3 Then
                                            'z=1-sqr(ABS(x*y))
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = 1 - Math.Sqrt(Math.Abs(Z * W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = 1 - Math.Sqrt(Math.Abs(Z * W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Height 1 at the origin, 0 on the unit circle, slightly
                                        ' negative beyond it and tending to 0 far out; (1, 1)
                                        ' gives -1 * e^-2, about -0.135.
                                        If d1 = 4 Then
                                            'Z=(1-X^2-Y^2)*e^(-X^2-Y^2)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = (1 - Z * Z - W * W) * Math.Exp(-(Z * Z) - W * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = (1 - Z * Z - W * W) * Math.Exp(-(Z * Z) - W * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Zero along both axes and positive in every quadrant; (1,
                                        ' -2) gives 2.
                                        If d1 = 5 Then
                                            'Z=abs(x*y)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Abs(Z * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Abs(Z * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Bounded between -pi / 2 and pi / 2 however large rng is;
                                        ' (1, 1) gives about -0.785 and (1, -1) about 0.785.
                                        If d1 = 6 Then
                                            'Z=-atn(X*Y)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = -Math.Atan(Z * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = -Math.Atan(Z * W)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' The square root of Z^2 W^2 is |Z W|, so the height is 1
                                        ' along both axes and about 54.6 at (2, 2).
                                        If d1 = 7 Then
                                            'r=e^sqr(X*X*Y*Y)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Exp(Math.Sqrt(Z * Z * W * W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Exp(Math.Sqrt(Z * Z * W * W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Always between 1/e and e, and equal to 1 wherever Z or W
                                        ' is a multiple of pi, including along both axes.
                                        If d1 = 8 Then
                                            'r=e^(sin(x)*sin(y))
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Exp(Math.Sin(Z) * Math.Sin(W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = Math.Exp(Math.Sin(Z) * Math.Sin(W))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' The origin has height 0 and (1, 0) gives 1 * sin 4,
                                        ' about -0.757; the sine terms ripple the product of the
                                        ' two coordinates.
                                        If d1 = 9 Then
                                            'r=(x+sin(6*y))*(y+sin(4*x))
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = (Z + Math.Sin(6 * W)) * (W + Math.Sin(4 * Z))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = (Z + Math.Sin(6 * W)) * (W + Math.Sin(4 * Z))
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' Int rounds down, so Z - Int(Z) is the fractional part in
                                        ' [0, 1) even for negatives: -0.3 gives 0.7 and a distance
                                        ' of 0.2 from the half. Height is 1 where both coordinates
                                        ' end in .5 and 0 at integer lattice points, so (0.5, 0.5)
                                        ' gives 1 and (1, 1) gives 0.
                                        If d1 = 10 Then
                                            'r=1-abs(x-int(x)-0.5)-abs(y-int(y)-0.5)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = 1 - Math.Abs(Z - Int(Z) - 0.5) - Math.Abs(W - Int(W) - 0.5)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    S = 1 - Math.Abs(Z - Int(Z) - 0.5) - Math.Abs(W - Int(W) - 0.5)
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        ' (1, 2) gives 2 * (-3) / 5 = -1.2; the height is 0 on
                                        ' both axes and both diagonals.
                                        If d1 = 11 Then
                                            'R=X*Y*(X*X-Y*Y)/(X*X+Y*Y)
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            COS1 = -FnSin(B2)
                                            COS3 = -FnCos(B3) * FnCos(B2)
                                            COS2 = -FnSin(B3) * FnCos(B2)
                                            COS4 = FnCos(B2)
                                            COS6 = -FnCos(B3) * FnSin(B2)
                                            COS5 = -FnSin(B3) * FnSin(B2)
                                            COS7 = FnSin(B3)
                                            cos8 = -FnCos(B3)
                                            S1 = B1
                                            T = 0
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    ' At the origin the fraction would be 0 / 0, so that
                                                    ' point is given height 0 directly, the limit of the
                                                    ' formula there.
                                                    If T1 <> 0.0# Or M <> 0.0# Then
                                                        S = Z * W * ((Z * Z - W * W) / (Z * Z + W * W))
                                                    Else
                                                        S = 0
                                                    End If
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next W
                                                T = 0
                                            Next Z
                                            T = 0
                                            For W = -rng To rng Step 2 * rng / C1
                                                For Z = -rng To rng Step 2 * rng / C1
                                                    If inkey() = Chr(27) Then
                                                        problem = 1
                                                        Exit Sub
                                                    End If
                                                    T1 = Z
                                                    M = W
                                                    If T1 <> 0.0# Or M <> 0.0# Then
                                                        S = Z * W * ((Z * Z - W * W) / (Z * Z + W * W))
                                                    Else
                                                        S = 0
                                                    End If
                                                    L = COS1 * T1 + COS4 * M
                                                    X = COS3 * T1 + COS6 * M + COS7 * S
                                                    SR = COS2 * T1 + COS5 * M + cos8 * S + S1
                                                    sx = B * (L / SR)
                                                    sy = B * (X / SR)
                                                    If T <> 0.0# Then
                                                        Call dxfLINE(x1, y1, zA, sx, sy, zB)
                                                    End If
                                                    T = T + 1
                                                    x1 = sx
                                                    y1 = sy
                                                Next Z
                                                T = 0
                                            Next W
                                        End If
                                        If d1 = 12 Then
                                            'PARABOLOEIDIS
                                            pi = 3.14159
                                            zA = 0
                                            zB = 0
                                            B = B * 100
                                            T = 0
                                            FILENAME = FreeFile()
                                            FileOpen(FILENAME, "temp.geo", OpenMode.Output)
                                            WriteLine(FILENAME, B1, B2, B3, B)
                                            For Z = -rng To rng Step 2 * rng / C1
                                                For W = -rng To rng Step 2 * rng / C1
                                                    T1 = Z
                                                    M = W
                                                    S = Z ^ 2 / 2.5 + W ^ 2 / 2.5
                                                    WriteLine(FILENAME, T1, M, S)
                                                Next W
                                            Next Z
                                            FileClose(FILENAME)
                                            FileOpen(FILENAME, "temp.top", OpenMode.Output)
                                            PrintLine(FILENAME, 1)
                                            K1 = C1 + 1
                                            I = 0
                                            For T = 1 To C1 * C1
                                                If T = K1 Then
                                                    I = I + 1
                                                    K1 = K1 + C1
                                                End If
                                                ia = T + I
                                                ib = T + C1 + 1 + I
                                                ic = T + C1 + 2 + I
                                                id = T + 1 + I
                                                WriteLine(FILENAME, ia, ib, ic, id)
                                            Next T
                                            FileClose(FILENAME)
                                            FileRend(problem)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws a Sierpinski-style subdivision of a triangle. Read order: the three x coordinates
        ''' xA, xB, xC, then the three y coordinates, then depth, a whole number from 1 to 4. The
        ''' outer triangle is drawn here and Triangle adds the inner ones.
        ''' </summary>
        Sub SIERP(ByRef problem As Short)
            Dim xA, xB, xC, yA, yB, yC, depth, z0 As Single
            GetAsciiFileNum(xA, problem)
            If problem <> 1 Then
                GetAsciiFileNum(xB, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(xC, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(yA, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(yB, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(yC, problem)
                                If problem <> 1 Then
                                    GetAsciiFileNum(depth, problem)
                                    If problem <> 1 Then
                                        ' Each level triples the number of triangles, so depth 4
                                        ' already draws 3 * (1 + 3 + 9 + 27) = 120 inner segments
                                        ' on top of the outer three.
                                        If depth <> Int(depth) Or depth <= 0.0# Or depth >= 5.0# Then
                                            problem = 1
                                            Exit Sub
                                        End If
                                        z0 = 0
                                        Call dxfLINE(xA, yA, z0, xB, yB, z0)
                                        Call dxfLINE(xB, yB, z0, xC, yC, z0)
                                        Call dxfLINE(xC, yC, z0, xA, yA, z0)
                                        Call Triangle(xA, yA, xB, yB, xC, yC, depth)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Recursive step: joins the midpoints of the three sides, then recurses into the three
        ''' corner triangles with n - 1, leaving the middle one empty. The recursion stops when n
        ''' reaches 0; Escape also stops it, but with no problem argument the caller is not told.
        ''' The arguments are ByRef but only read.
        ''' </summary>
        Sub Triangle(ByRef Xa As Single, ByRef Ya As Single, ByRef xb As Single, ByRef yb As Single, ByRef xc As Single, ByRef yc As Single, ByRef n As Single)
            If n <= 0.0# Then Exit Sub
            If inkey() = Chr(27) Then Exit Sub
            Dim xd, yd, xe, ye, xf, yf, zf As Single

            ' Midpoints: D on side B-C, E on C-A and F on A-B. For A = (0, 0), B = (4, 0) and C =
            ' (0, 4) they are D = (2, 2), E = (0, 2) and F = (2, 0).
            xd = (xb + xc) / 2 : yd = (yb + yc) / 2
            xe = (xc + Xa) / 2 : ye = (yc + Ya) / 2
            xf = (Xa + xb) / 2 : yf = (Ya + yb) / 2
            zf = 0
            Call dxfLINE(xd, yd, zf, xe, ye, zf)
            Call dxfLINE(xe, ye, zf, xf, yf, zf)
            Call dxfLINE(xf, yf, zf, xd, yd, zf)
            Dim n1 As Single
            n1 = n - 1
            ' Each corner triangle keeps its original vertex and the two midpoints beside it:
            ' corner A with F and E, corner B with D and F, corner C with E and D.
            Call Triangle(Xa, Ya, xf, yf, xe, ye, n1)
            Call Triangle(xb, yb, xd, yd, xf, yf, n1)
            Call Triangle(xc, yc, xe, ye, xd, yd, n1)

        End Sub

        ''' <summary>
        ''' Plots the points of a rectangular grid that stay bounded under z -&gt; z^2 + c. Read
        ''' order: B2 and B1 (offsets of the real and imaginary parts of c), C1 (extent of the
        ''' window) and c (grid points per side). Only the integer grid indices reach the output,
        ''' divided by 100, so c = 200 gives a drawing 2 units square wherever the window lies.
        ''' </summary>
        Sub MANDEL(ByRef problem As Short)
            Dim B2, B1, C1, c, z0, stp As Single
            Dim xr, xi, yr, yi, xr1, xi1, iter, tmp, px, py As Single
            GetAsciiFileNum(B2, problem)
            If problem <> 1 Then
                GetAsciiFileNum(B1, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(C1, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(c, problem)
                        If problem <> 1 Then
                            z0 = 0
                            ' stp = C1 / c is the spacing of the grid in the complex plane; B2 =
                            ' -2, B1 = -1.5, C1 = 3 and c = 300 give a step of 0.01 and real parts
                            ' from -1.99 to 1.
                            stp = C1 / c
                            For xr = 1 To c
                                ' yr, from the outer index xr, becomes the imaginary part of the
                                ' constant and yi, from the inner index xi, its real part; the
                                ' iteration adds yi to the real part and yr to the imaginary part.
                                yr = xr * stp + B1
                                For xi = 1 To c
                                    yi = xi * stp + B2
                                    xr1 = 0
                                    xi1 = 0
                                    iter = 0
                                    ' Iterates from z = 0 until 100 steps have run or |z|^2
                                    ' reaches 4, the escape radius 2. The Escape key is polled
                                    ' inside this innermost loop, the most frequently run code in
                                    ' the routine.
                                    Do While iter < 100 And xr1 * xr1 + xi1 * xi1 < 4
                                        If inkey() = Chr(27) Then
                                            problem = 1
                                            Exit Sub
                                        End If
                                        tmp = xr1 * xr1 - xi1 * xi1 + yi
                                        xi1 = 2 * xr1 * xi1 + yr
                                        xr1 = tmp
                                        iter = iter + 1
                                    Loop
                                    ' A point is kept when it needed at least 99 iterations, so
                                    ' points that escaped on the 99th or 100th step are drawn as
                                    ' well as those that never escaped. It is plotted at (xi /
                                    ' 100, xr / 100), so the real part runs horizontally.
                                    If iter >= 99 Then
                                        px = xi / 100
                                        py = xr / 100
                                        Call dxfPOINT(px, py, z0)
                                    End If
                                Next xi
                            Next xr
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Plots orbits of the map that turns the point (x, y - x^2) by the angle ang. Read order:
        ''' start point x0, y0, angle ang, orbit count nOrb, and the offsets xStep, yStep between
        ''' orbit starts. Each orbit runs 700 iterations, and there is no Escape check.
        ''' </summary>
        Sub HENON(ByRef problem As Short)
            'This program computes and plot the Henon set
            Dim x0, y0, ang, nOrb, xStep, yStep As Single
            Dim X, Y, Xn, Yn, dLim, zz, I, J As Single
            GetAsciiFileNum(x0, problem)
            If problem <> 1 Then
                GetAsciiFileNum(y0, problem)
                If problem <> 1 Then
                    GetAsciiFileNum(ang, problem)
                    If problem <> 1 Then
                        GetAsciiFileNum(nOrb, problem)
                        If problem <> 1 Then
                            GetAsciiFileNum(xStep, problem)
                            If problem <> 1 Then
                                GetAsciiFileNum(yStep, problem)
                                If problem <> 1 Then
                                    dLim = 1000000
                                    X = x0
                                    Y = y0
                                    For I = 1 To nOrb
                                        For J = 1 To 700
                                            ' With ang = 0 the map reduces to (x, y - x^2), so the
                                            ' start (0.5, 0) goes to (0.5, -0.25).
                                            Xn = X * Math.Cos(ang) - (Y - X * X) * Math.Sin(ang)
                                            Yn = X * Math.Sin(ang) + (Y - X * X) * Math.Cos(ang)
                                            ' A new point is plotted and becomes the current point
                                            ' only while both coordinates stay below 1,000,000;
                                            ' once a step fails the test, X and Y stop changing,
                                            ' so the remaining iterations of that orbit recompute
                                            ' the same rejected point and draw nothing.
                                            If Xn < dLim And Yn < dLim Then
                                                zz = 0
                                                Call dxfPOINT(Xn, Yn, zz)
                                                X = Xn
                                                Y = Yn
                                            End If
                                        Next J
                                        X = x0 + xStep * I
                                        Y = y0 + yStep * I
                                    Next I
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        '
        ' Drawing Gantt Chart diagram
        '

        Sub GANTT1(ByRef problem As Short)
            ' Draws a Gantt chart: a header block with two caption lines and column headings, one
            ' row per task with its code, name and a hatched bar, and numbered period columns.
            ' Read order: caption LARGE, caption ONOM, period length K1 (positive), row count K2
            ' (positive whole number), code column width K in characters (positive whole number,
            ' raised to at least 8), time-unit width XF (positive), then per row a code, a name, a
            ' start and a duration. A code of ".." instead draws one more bar on the previous row
            ' and reads only start and duration.
            Dim LARGE As String
            Dim ONOM As String
            Dim DIAM As String
            Dim TASK As String
            Dim NUM As String
            Dim STYL As String
            Dim XSTYL As Single
            Dim ANG1 As Single
            Dim XTT As Single
            Dim L As Single
            Dim Q As Single
            Dim K1 As Single
            Dim K2 As Single
            Dim K As Single
            Dim P As Single
            Dim XF As Single
            Dim I, XT, YTT, YT, DUR, YF As Single
            Dim XLEFT, YBOT, YTOP, N1, S, ZZ, YA, TYT, TH As Single
            ' XSTYL is the text height and the unit for every layout distance: rows are 3 XSTYL
            ' apart, bars are XSTYL high, and the header block reaches 17.5 XSTYL above the first
            ' row.
            STYL = "STANDARD"
            XSTYL = 0.2
            ANG1 = 0
            XTT = 0
            L = 0
            Q = 0
            Call GetAsciiFileTxt(LARGE, problem)
            If problem = 1 Then
                Exit Sub
            End If
            Call GetAsciiFileTxt(ONOM, problem)
            If problem = 1 Then
                Exit Sub
            End If
            Call GetAsciiFileNum(K1, problem)
            ' K1 is tested before problem, so a non-positive value is reported whatever the read
            ' returned; K2, K and XF follow the same order.
            If K1 <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            If problem = 1 Then
                Exit Sub
            End If
            Call GetAsciiFileNum(K2, problem)
            If K2 <> Int(K2) Or K2 <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            If problem = 1 Then
                Exit Sub
            End If
            Call GetAsciiFileNum(K, problem)
            If K <> Int(K) Or K <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            If problem = 1 Then
                Exit Sub
            End If
            If K < 8 Then
                K = 8
            End If
            ' P, the x where time unit 1 starts, leaves K + 2 character widths for the code
            ' column; K = 8 gives P = 2.0.
            P = (K + 2) * XSTYL
            Call GetAsciiFileNum(XF, problem)
            If XF <= 0.0# Then
                problem = 1
                Exit Sub
            End If
            ' The read XF is scaled by 0.05, so an input of 10 makes each time unit 0.5 drawing
            ' units wide.
            XF = XF * 0.05
            If problem = 1 Then
                Exit Sub
            End If
            For I = 1 To K2
                Call GetAsciiFileTxt(DIAM, problem)
                ' A failed read, or ".." on the first row where there is no previous row to
                ' extend, ends the routine at gagag; in the ".." case problem is not set to 1
                ' here.
                If problem = 1 OrElse (DIAM = ".." And I = 1) Then
                    GoTo gagag
                End If
                If DIAM <> ".." Then
                    XT = 0
                    YTT = (1 - I) * 3 * XSTYL
                    Call dxfTEXT(XT, YTT, XTT, XSTYL, ANG1, STYL, DIAM)
                    Call GetAsciiFileTxt(TASK, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    ' The task name is right-aligned left of the code column by estimating its
                    ' width as one XSTYL per character plus 1.5; L keeps the longest name for the
                    ' frame width.
                    XT = -(Len(TASK) + 1.5) * XSTYL
                    If L < Len(TASK) Then
                        L = Len(TASK)
                    End If
                    Call dxfTEXT(XT, YTT, XTT, XSTYL, ANG1, STYL, TASK)
                    Call GetAsciiFileNum(YT, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    ' The bar runs from the start of unit YT to the end of unit YT + DUR - 1: with
                    ' P = 2, XF = 0.5, YT = 3 and DUR = 2 it spans x = 3 to 4. Q tracks the right
                    ' end of the furthest bar.
                    XT = P + (YT - 1) * XF
                    Call GetAsciiFileNum(DUR, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    ' x1 and y1 here are the module fields, used as scratch for the bar's right
                    ' end and top edge.
                    x1 = P + (YT + DUR - 1) * XF
                    If Q < x1 Then
                        Q = x1
                    End If
                    y1 = YTT + XSTYL
                    ' Fills the bar with horizontal lines XSTYL / 10 apart, about eleven from
                    ' bottom to top depending on rounding, then closes both ends with vertical
                    ' lines.
                    For YF = YTT To y1 Step XSTYL / 10
                        Call dxfLINE(XT, YF, XTT, x1, YF, XTT)
                    Next YF
                    Call dxfLINE(XT, YTT, XTT, XT, y1, XTT)
                    Call dxfLINE(x1, YTT, XTT, x1, y1, XTT)
                Else
                    I = I - 1
                    Call GetAsciiFileNum(YT, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    XT = P + (YT - 1) * XF
                    Call GetAsciiFileNum(DUR, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    x1 = P + (YT + DUR - 1) * XF
                    If Q < x1 Then
                        Q = x1
                    End If
                    y1 = YTT + XSTYL
                    For YF = YTT To y1 Step XSTYL / 10
                        Call dxfLINE(XT, YF, XTT, x1, YF, XTT)
                    Next YF
                    Call dxfLINE(XT, YTT, XTT, XT, y1, XTT)
                    Call dxfLINE(x1, YTT, XTT, x1, y1, XTT)
                End If
            Next I
            If L < 7 Then
                L = 7
            End If
            ' The number of period labels is Int((Q - P) / (XF K1) + 1); if that number printed
            ' with Str is wider than one period column, all period numbers are written rotated 90
            ' degrees. For example 12 periods give " 12", 3 characters or 0.6 units, which rotates
            ' the labels when a period is narrower than 0.6.
            If Len(Str(Int((Q - P) / (XF * K1) + 1))) * XSTYL > XF * K1 Then
                ANG1 = 90
            End If
            ' Frame geometry: XLEFT leaves room for the longest name (at least 7 characters) plus
            ' 2, YBOT is the bottom edge of the last row, and YTOP the top of the header block.
            XLEFT = -(L + 2) * XSTYL
            YBOT = 2 * XSTYL - 3 * XSTYL * K2
            YTOP = 17.5 * XSTYL
            I = 0
            N1 = 0
            ' Draws a vertical divider at the start of every period of K1 units from P up to Q,
            ' and centres the period number N1 over the period; the rotated variant shifts right
            ' by half a character instead of left by half the text width. S keeps the start of the
            ' last period drawn.
            Do While P + I * XF <= Q
                S = P + I * XF
                YTT = 2 * XSTYL
                Call dxfLINE(S, YTT, XTT, S, YBOT, XTT)
                YTT = 3 * XSTYL
                N1 = N1 + 1
                NUM = Str(N1)
                If ANG1 = 90 Then
                    ZZ = (S + P + (I + K1) * XF) / 2 + XSTYL / 2
                Else
                    ZZ = (S + P + (I + K1) * XF) / 2 - (Len(NUM) + 0.5) * XSTYL / 2
                End If
                Call dxfTEXT(ZZ, YTT, XTT, XSTYL, ANG1, STYL, NUM)
                I = I + K1
            Loop
            ANG1 = 0
            ' When the last bar ends inside the last period, the right edge moves to that period's
            ' end; a right edge below 30 XSTYL is widened to 30 XSTYL.
            If Q > S Then
                Q = S + K1 * XF
            End If
            If Q < 30 * XSTYL Then
                Q = 30 * XSTYL
            End If
            I = 0
            y1 = 2.2 * XSTYL
            ' Short tick marks, 0.2 XSTYL tall, at every single time unit up to the right edge.
            Do While P + I * XF <= Q
                XT = P + I * XF
                YTT = 2 * XSTYL
                Call dxfLINE(XT, YTT, XTT, XT, y1, XTT)
                I = I + 1
            Loop
            ' K2 + 1 horizontal rules: one above the first row and one below each row.
            For I = 0 To K2
                YTT = 2 * XSTYL - 3 * XSTYL * I
                Call dxfLINE(XLEFT, YTT, XTT, Q, YTT, XTT)
            Next I
            XT = -XSTYL
            x1 = P
            YTT = 17 * XSTYL
            y1 = 5 * XSTYL
            YA = 2 * XSTYL
            ' Header block: rules at YTOP, 17 XSTYL and 5 XSTYL, the outer verticals, the divider
            ' at -XSTYL between name and code columns, and the divider at P between the code
            ' column and the time area.
            Call dxfLINE(XLEFT, YTOP, XTT, Q, YTOP, XTT)
            Call dxfLINE(XLEFT, YTT, XTT, Q, YTT, XTT)
            Call dxfLINE(XLEFT, y1, XTT, x1, y1, XTT)
            Call dxfLINE(XLEFT, YTOP, XTT, XLEFT, YBOT, XTT)
            Call dxfLINE(XT, y1, XTT, XT, YBOT, XTT)
            Call dxfLINE(x1, y1, XTT, x1, YA, XTT)
            Call dxfLINE(Q, YTOP, XTT, Q, YBOT, XTT)
            XT = XLEFT + XSTYL
            x1 = 0
            YTT = 10 * XSTYL
            y1 = 7.5 * XSTYL
            YA = 3 * XSTYL
            TYT = 14 * XSTYL
            TH = 2 * XSTYL
            ' Captions sit in the header: LARGE at 10 XSTYL, ONOM at 7.5 XSTYL, the column
            ' headings at 3 XSTYL passed through Dgr, and the title at 14 XSTYL drawn twice as
            ' high.
            Call dxfTEXT(XT, YTT, XTT, XSTYL, ANG1, STYL, LARGE)
            Call dxfTEXT(XT, y1, XTT, XSTYL, ANG1, STYL, ONOM)
            Call dxfTEXT(XT, YA, XTT, XSTYL, ANG1, STYL, Dgr("ΚΩΔΙΚΟΣ"))
            Call dxfTEXT(x1, YA, XTT, XSTYL, ANG1, STYL, Dgr("ΕΡΓΑΣΙΑ"))
            Call dxfTEXT(XT, TYT, XTT, TH, ANG1, STYL, Dgr("ΧΡΟΝΟΔΙΑΓΡΑΜΜΑ GANTT"))
gagag:
        End Sub

        ''' <summary>
        ''' Draws the same Gantt chart as GANTT1 plus costs: each bar also carries a cost, spread
        ''' evenly over its time units and summed per period, per row and in total. Its reads differ
        ''' from GANTT1 by ACC read after K1 and a cost read after each duration. Row costs appear
        ''' right of the chart, period costs rotated below it, and the total in the bottom right
        ''' cell; ACC goes with every cost to Strogil and UsingTextDouble.
        ''' </summary>
        Sub GANTT2(ByRef problem As Short)
            Dim LARGE As String
            Dim DIAM As String
            Dim ONOM As String
            Dim TXT As String
            Dim NUM As String
            Dim TOT As String
            Dim STYL As String
            Dim XSTYL As Single
            Dim ANG1 As Single
            Dim ANG2 As Single
            Dim XTT As Single
            Dim L As Single
            Dim N1 As Single
            Dim K1 As Single
            Dim ACC As Single
            Dim K2 As Single
            Dim K As Single
            Dim P As Single
            Dim XF As Single
            Dim POSON As Double
            Dim COST As Double
            Dim KOST As Double
            Dim MAXNUM As Single
            Dim LIMIT As Single
            Dim YMINV As Single
            Dim I, XA, YR, P1, P2, YB, TT, PER As Single
            Dim J, YT, OD, ZZ, VLEPSH, VP, TELIKO_LIMIT, I_AR_DIAG As Single
            Dim DIAST, XH, XH1, TELIKO_Y_ARITMOS, Z1, TX, YE, TZ As Single
            STYL = "STANDARD"
            XSTYL = 0.2
            ANG1 = 0
            ANG2 = 0
            XTT = 0
            L = 0
            N1 = 0
            Call GetAsciiFileTxt(LARGE, problem)
            If problem = 1 Then
                GoTo gagag
            End If
            Call GetAsciiFileTxt(DIAM, problem)
            If problem = 1 Then
                GoTo gagag
            End If
            Call GetAsciiFileNum(K1, problem)
            If K1 <= 0.0# Then
                problem = 1
                GoTo gagag
            End If
            If problem = 1 Then
                GoTo gagag
            End If
            Call GetAsciiFileNum(ACC, problem)
            If problem = 1 Then
                GoTo gagag
            End If
            Call GetAsciiFileNum(K2, problem)
            If K2 <> Int(K2) Or K2 <= 0.0# Then
                problem = 1
                GoTo gagag
            End If
            If problem = 1 Then
                GoTo gagag
            End If
            Call GetAsciiFileNum(K, problem)
            If K <> Int(K) Or K <= 0.0# Then
                problem = 1
                GoTo gagag
            End If
            If problem = 1 Then
                GoTo gagag
            End If
            If K < 8 Then
                K = 8
            End If
            P = (K + 2) * XSTYL
            Call GetAsciiFileNum(XF, problem)
            If XF <= 0.0# Then
                problem = 1
                GoTo gagag
            End If
            XF = XF * 0.05
            If problem = 1 Then
                GoTo gagag
            End If
            ' MAXNUM bounds the period index; PERIODCOST and TASKCOST get indices 0 to 1000 and,
            ' being local, start at zero on every call.
            MAXNUM = 1000
            LIMIT = 0
            YMINV = 0
            POSON = 0
            Dim PERIODCOST(MAXNUM) As Double
            Dim TASKCOST(MAXNUM) As Double
            For I = 1 To K2
                Call GetAsciiFileTxt(TXT, problem)
                If problem = 1 Then
                    GoTo gagag
                End If
                ' Unlike GANTT1, ".." on the first row is reported as problem = 1.
                If TXT = ".." And I = 1 Then
                    problem = 1
                    Exit Sub
                End If
                If TXT <> ".." Then
                    XA = 0
                    YR = (1 - I) * 3 * XSTYL
                    Call dxfTEXT(XA, YR, XTT, XSTYL, ANG1, STYL, TXT)
                    Call GetAsciiFileTxt(ONOM, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    XA = -(Len(ONOM) + 1.5) * XSTYL
                    If L < Len(ONOM) Then
                        L = Len(ONOM)
                    End If
                    Call dxfTEXT(XA, YR, XTT, XSTYL, ANG1, STYL, ONOM)
                    Call GetAsciiFileNum(P1, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    XA = P + (P1 - 1) * XF
                    Call GetAsciiFileNum(P2, problem)
                    ' A zero duration is rejected before the cost is divided by it; as with the
                    ' other size checks, the test comes before the problem test.
                    If P2 = 0.0# Then
                        problem = 1
                        Exit Sub
                    End If
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    Call GetAsciiFileDNum(COST, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    ' Each cost goes through Strogil with ACC before it is added, so POSON and the
                    ' period and row sums are built from the values after that call.
                    Call Strogil(COST, ACC)
                    POSON = POSON + COST
                    x1 = P + (P1 + P2 - 1) * XF
                    If N1 < x1 Then
                        N1 = x1
                    End If
                    y1 = YR + XSTYL
                    For YB = YR To y1 Step XSTYL / 10
                        Call dxfLINE(XA, YB, XTT, x1, YB, XTT)
                    Next YB
                    Call dxfLINE(XA, YR, XTT, XA, y1, XTT)
                    Call dxfLINE(x1, YR, XTT, x1, y1, XTT)
                    ' TASKCOST(I) collects all bars of row I, including ".." continuation bars,
                    ' which keep the same I.
                    TASKCOST(I) = TASKCOST(I) + COST
                    Call Strogil(TASKCOST(I), ACC)
                    ' KOST is the share per time unit, and each unit TT falls in period ceil(TT /
                    ' K1): with K1 = 4, TT = 5 gives Int(1.25) = 1 plus 1 for the remainder,
                    ' period 2, while TT = 8 gives exactly 2. A cost of 100 starting at unit 3 and
                    ' lasting 4 units puts 25 into each of units 3 to 6, so 50 into period 1 and
                    ' 50 into period 2.
                    KOST = COST / P2
                    For TT = P1 To P1 + P2 - 1
                        PER = Int(TT / K1)
                        If TT - PER * K1 <> 0.0# Then
                            PER = PER + 1
                        End If
                        ' A period beyond MAXNUM would fall outside PERIODCOST, so it stops the
                        ' routine with problem = 1; LIMIT records the highest period touched.
                        If PER > MAXNUM Then
                            problem = 1
                            Exit Sub
                        End If
                        If PER > LIMIT Then
                            LIMIT = PER
                        End If
                        PERIODCOST(PER) = PERIODCOST(PER) + KOST
                    Next TT
                Else
                    ' A ".." line keeps the previous row's YR and I, so its bar is drawn on that
                    ' row and its cost joins that row's total.
                    I = I - 1
                    Call GetAsciiFileNum(P1, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    XA = P + (P1 - 1) * XF
                    Call GetAsciiFileNum(P2, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    Call GetAsciiFileDNum(COST, problem)
                    If problem = 1 Then
                        GoTo gagag
                    End If
                    Call Strogil(COST, ACC)
                    POSON = POSON + COST
                    x1 = P + (P1 + P2 - 1) * XF
                    If N1 < x1 Then
                        N1 = x1
                    End If
                    y1 = YR + XSTYL
                    For YB = YR To y1 Step XSTYL / 10
                        Call dxfLINE(XA, YB, XTT, x1, YB, XTT)
                    Next YB
                    Call dxfLINE(XA, YR, XTT, XA, y1, XTT)
                    Call dxfLINE(x1, YR, XTT, x1, y1, XTT)
                    TASKCOST(I) = TASKCOST(I) + COST
                    Call Strogil(TASKCOST(I), ACC)
                    KOST = COST / P2
                    For TT = P1 To P1 + P2 - 1
                        PER = Int(TT / K1)
                        If TT - PER * K1 <> 0.0# Then
                            PER = PER + 1
                        End If
                        If PER > MAXNUM Then
                            problem = 1
                            Exit Sub
                        End If
                        If PER > LIMIT Then
                            LIMIT = PER
                        End If
                        PERIODCOST(PER) = PERIODCOST(PER) + KOST
                    Next TT
                End If
            Next I
            If L < 7 Then
                L = 7
            End If
            ' Same label-width test as GANTT1, but the result goes to ANG2, so only the period
            ' numbers rotate and ANG1 stays 0 for the other text.
            If Len(Str(Int((N1 - P) / (XF * K1) + 1))) * XSTYL > XF * K1 Then
                ANG2 = 90
            End If
            I = 0
            J = 0
            YT = 2 * XSTYL - 3 * XSTYL * K2
            ' For every period column: write its number at 3 XSTYL, then its cost formatted with
            ' ACC as rotated text hanging down from YT, the bottom of the last row.
            Do While P + I * XF <= N1
                OD = P + I * XF
                YR = 3 * XSTYL
                J = J + 1
                NUM = Str(J)
                If ANG2 = 90 Then
                    ZZ = (OD + P + (I + K1) * XF) / 2 + XSTYL / 2
                Else
                    ZZ = (OD + P + (I + K1) * XF) / 2 - (Len(NUM) + 0.5) * XSTYL / 2
                End If
                Call dxfTEXT(ZZ, YR, XTT, XSTYL, ANG2, STYL, NUM)
                ' PERIODCOST(J) is read by period number J starting at 1, matching the
                ' ceiling-based index computed above.
                NUM = Str(PERIODCOST(J))
                Call UsingTextDouble(ACC, PERIODCOST(J), NUM)
                VLEPSH = 90
                ZZ = (OD + P + (I + K1) * XF) / 2 + XSTYL / 2
                ' VP is the lower end of the rotated cost text, one XSTYL per character below YT;
                ' YMINV keeps the lowest such end so the frame can reach below the longest cost.
                VP = YT - Len(NUM) * XSTYL
                If VP < YMINV Then
                    YMINV = VP
                End If
                Call dxfTEXT(ZZ, VP, XTT, XSTYL, VLEPSH, STYL, NUM)
                I = I + K1
            Loop
            ' TELIKO_LIMIT is the chart's bottom edge, one XSTYL below the lowest period-cost
            ' text; since YMINV starts at 0, it lies at least XSTYL below y = 0.
            TELIKO_LIMIT = YMINV - XSTYL
            I_AR_DIAG = 17.5 * XSTYL
            I = 0
            YR = 2 * XSTYL
            Do While P + I * XF <= N1
                OD = P + I * XF
                Call dxfLINE(OD, YR, XTT, OD, TELIKO_LIMIT, XTT)
                I = I + K1
            Loop
            TELIKO_LIMIT = YMINV - XSTYL
            I_AR_DIAG = 17.5 * XSTYL
            TOT = Str(POSON)
            Call UsingTextDouble(ACC, POSON, TOT)
            ' DIAST, the width of the cost column in characters, fits the formatted total plus one
            ' and is at least 7.
            DIAST = Len(TOT) + 1
            If DIAST < 7 Then
                DIAST = 7
            End If
            ' XH, the right edge of the time area, follows the rules used for Q in GANTT1: moved
            ' to the end of the last period and at least 30 XSTYL. XH1 below then adds the cost
            ' column to it.
            XH = N1
            If N1 > OD Then
                XH = OD + K1 * XF
            End If
            If XH < 30 * XSTYL Then
                XH = 30 * XSTYL
            End If
            I = 0
            y1 = 2.2 * XSTYL
            Do While P + I * XF <= XH
                XA = P + I * XF
                I = I + 1
                Call dxfLINE(XA, YR, XTT, XA, y1, XTT)
            Loop
            XH1 = XH + XSTYL * DIAST
            TELIKO_Y_ARITMOS = -(L + 2) * XSTYL
            For I = 0 To K2
                YR = 2 * XSTYL - 3 * XSTYL * I
                Call dxfLINE(TELIKO_Y_ARITMOS, YR, XTT, XH1, YR, XTT)
            Next I
            XA = -XSTYL
            x1 = P
            YR = 17 * XSTYL
            y1 = 2 * XSTYL
            Z1 = 5 * XSTYL
            TX = XSTYL
            ' Outer frame and dividers: the rules at 17 and 17.5 XSTYL, the left and right edges
            ' running down to TELIKO_LIMIT, the divider at XH between time area and cost column,
            ' the header rule at 5 XSTYL, and the bottom rule that closes the period-cost band.
            Call dxfLINE(TELIKO_Y_ARITMOS, YR, XTT, XH1, YR, XTT)
            Call dxfLINE(TELIKO_Y_ARITMOS, I_AR_DIAG, XTT, XH1, I_AR_DIAG, XTT)
            Call dxfLINE(TELIKO_Y_ARITMOS, YR, XTT, TELIKO_Y_ARITMOS, y1, XTT)
            Call dxfLINE(XH, y1, XTT, XH, TELIKO_LIMIT, XTT)
            Call dxfLINE(TELIKO_Y_ARITMOS, TELIKO_LIMIT, XTT, TELIKO_Y_ARITMOS, I_AR_DIAG, XTT)
            Call dxfLINE(XH1, TELIKO_LIMIT, XTT, XH1, I_AR_DIAG, XTT)
            Call dxfLINE(TELIKO_Y_ARITMOS, Z1, XTT, x1, Z1, XTT)
            Call dxfLINE(x1, Z1, XTT, x1, y1, XTT)
            Call dxfLINE(XA, Z1, XTT, XA, YT, XTT)
            Call dxfLINE(TELIKO_Y_ARITMOS, TELIKO_LIMIT, XTT, XH1, TELIKO_LIMIT, XTT)
            Call dxfLINE(XH, Z1, XTT, XH1, Z1, XTT)
            Call dxfLINE(XH, y1, XTT, XH, Z1, XTT)
            XA = TELIKO_Y_ARITMOS + XSTYL
            x1 = 0
            ' The cost heading starts three XSTYL left of the middle of the cost column.
            YE = XH - 3 * XSTYL + (XH1 - XH) / 2
            YR = 10 * XSTYL
            y1 = 7.5 * XSTYL
            Z1 = 3 * XSTYL
            TX = 14 * XSTYL
            TZ = 2 * XSTYL
            Call dxfTEXT(XA, YR, XTT, XSTYL, ANG1, STYL, LARGE)
            Call dxfTEXT(XA, y1, XTT, XSTYL, ANG1, STYL, DIAM)
            Call dxfTEXT(XA, Z1, XTT, XSTYL, ANG1, STYL, Dgr("ΚΩΔΙΚΟΣ"))
            Call dxfTEXT(x1, Z1, XTT, XSTYL, ANG1, STYL, Dgr("ΕΡΓΑΣΙΑ"))
            Call dxfTEXT(YE, Z1, XTT, XSTYL, ANG1, STYL, Dgr("ΚΟΣΤΟΣ"))
            Call dxfTEXT(XA, TX, XTT, TZ, ANG1, STYL, Dgr("ΧΡΟΝΟΔΙΑΓΡΑΜΜΑ GANTT"))
            TOT = Str(POSON)
            Call UsingTextDouble(ACC, POSON, TOT)
            ' Costs are right-aligned in the cost column by starting each at XH plus the unused
            ' characters of DIAST; the total sits vertically centred in the band between YT and
            ' TELIKO_LIMIT.
            XA = XH + (DIAST - Len(TOT)) * XSTYL
            YR = (TELIKO_LIMIT - YT) / 2 + YT - XSTYL / 2
            Call dxfTEXT(XA, YR, XTT, XSTYL, ANG1, STYL, TOT)
            ' Each row cost is placed on the y of its task row, (1 - I) * 3 * XSTYL.
            For I = 1 To K2
                NUM = Str(TASKCOST(I))
                Call UsingTextDouble(ACC, TASKCOST(I), NUM)
                XA = XH + (DIAST - Len(NUM)) * XSTYL
                YR = (1 - I) * 3 * XSTYL
                Call dxfTEXT(XA, YR, XTT, XSTYL, ANG1, STYL, NUM)
            Next I
gagag:
        End Sub

        ''' <summary>
        ''' Writes TXT one character at a time round a full circle, starting at angle C in degrees
        ''' and proceeding clockwise. The radius is chosen so the circumference equals the text
        ''' length times the character height, K = Len(TXT) * hm / (2 pi). Read order: text, start
        ''' angle, height (positive, divided by 5 before use). Each character is turned to stand
        ''' tangent to the circle, its angle being the position angle minus 90 degrees.
        ''' </summary>
        Sub CIRLABEL1(ByRef problem As Short)
            ' ------------------------------
            ' graphikes parametroi metavlites
            ' ------------------------------
            ' St: STYLE
            ' hm: HEIGHT variable
            ' C : Angle
            ' fi: angle of text
            '---------------------------------------------------------------------------------------
            ' Type of diagram: Text labeling - Power font circle center
            '---------------------------------------------------------------------------------------

            Dim CH As String
            Dim TXT As String
            Dim St As String
            Dim hm As Single
            Dim C, C1 As Single
            Dim K As Single
            Dim I As Single
            Dim m As Single
            Dim fi As Single
            pi = 3.1415927!
            Call GetAsciiFileTxt(TXT, problem)
            If problem <> 1 Then
                Call GetAsciiFileNum(C, problem)
                If problem <> 1 Then
                    Call GetAsciiFileNum(hm, problem)
                    If problem <> 1 Then
                        If hm <= 0.0# Then
                            problem = 1
                            Exit Sub
                        End If
                        ' The read height is divided by 5, so an input of 5 gives characters 1
                        ' unit high; with 10 characters K is then 10 / (2 pi), about 1.59.
                        hm = hm / 5
                        C = C * pi / 180
                        C1 = 0
                        m = 0
                        St = "STANDARD"
                        K = Len(TXT) * hm / (2 * pi)
                        I = 0
                        For m = C To C - 2 * pi Step -2 * pi / Len(TXT)
                            ' Every position is advanced by the same angle, 1.47 * atan(hm / (4
                            ' K)) radians, which turns the whole ring of text rather than spacing
                            ' the letters; for hm = 1 and K = 1.59 that is about 0.23 radians.
                            x1 = K * Math.Cos(m + 1.47 * Math.Atan(hm / (4 * K)))
                            y1 = K * Math.Sin(m + 1.47 * Math.Atan(hm / (4 * K)))
                            I = I + 1
                            fi = m * 180 / pi - 90
                            CH = Mid(TXT, I, 1)
                            Call dxfTEXT(x1, y1, C1, hm, fi, St, CH)
                        Next m
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Like CIRLABEL1 but over an arc from C to C4, in degrees, instead of a full circle. The
        ''' radius K = Len(TXT) * HT / (C - C4) makes the arc length equal the text length times the
        ''' height, so C = 90 and C4 = 0 with 5 characters of height 1 give K = 5 / (pi / 2), about
        ''' 3.18. Read order: text, start angle, end angle, height (positive, divided by 5).
        ''' </summary>
        Sub CIRLABEL2(ByRef problem As Short)
            ' -------------------------------
            ' graphikes parametroi metavlites
            ' -------------------------------
            ' St: STYLE
            ' HT: HEIGHT variable
            ' C,C4: arch
            ' fi: letter angle
            '--------------------------------------------------------------------------
            ' Diagram type: Labeling Power Fonts circle center
            '--------------------------------------------------------------------------

            Dim CH As String
            Dim TXT As String
            Dim St As String
            Dim HT As Single
            Dim C, C4, Z, K, m, fi As Single
            Dim I As Single
            pi = 3.1415927!
            Call GetAsciiFileTxt(TXT, problem)
            If problem <> 1 Then
                Call GetAsciiFileNum(C, problem)
                If problem <> 1 Then
                    Call GetAsciiFileNum(C4, problem)
                    If problem <> 1 Then
                        Call GetAsciiFileNum(HT, problem)
                        If problem <> 1 Then
                            If HT <= 0.0# Then
                                problem = 1
                                Exit Sub
                            End If
                            HT = HT / 5
                            C = C * pi / 180
                            C4 = C4 * pi / 180
                            Z = 0
                            m = 0
                            St = "STANDARD"
                            K = Len(TXT) * HT / (C - C4)
                            I = 0
                            ' The step is 0.999 of (C4 - C) / (Len - 1), so after Len - 1 steps
                            ' the angle stops just short of C4 and the next step passes it; for
                            ' texts under 1000 characters the loop therefore runs exactly Len
                            ' times, one character each, even with rounding in the Single.
                            For m = C To C4 Step (C4 - C) * 0.999 / (Len(TXT) - 1)
                                x1 = K * Math.Cos(m + 1.47 * Math.Atan(HT / (4 * K)))
                                y1 = K * Math.Sin(m + 1.47 * Math.Atan(HT / (4 * K)))
                                I = I + 1
                                fi = m * 180 / pi - 90
                                CH = Mid(TXT, I, 1)
                                Call dxfTEXT(x1, y1, Z, HT, fi, St, CH)
                            Next m
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Cuts a polygon with a straight line so that the part on one side has a requested area,
        ''' then draws the cut and two captions. Read order: ECBL (1 or 2), the vertex count NC and
        ''' NC coordinate pairs, then a pivot point for ECBL = 2 or a direction angle in degrees for
        ''' ECBL = 1, then the target area XZ and tolerance YZ, and for ECBL = 2 a start and end
        ''' angle in degrees. ECBL = 1 slides a line of fixed direction across the polygon; ECBL = 2
        ''' turns a line about the pivot through AREA_1600.
        ''' </summary>
        Sub AREAS(ByRef problem As Short)
            ' POLIGONA
            Dim ECBL, NC, XIN, YIN, XMIN, YMIN, XO, YO, TXXO, TX, F1, F2 As Single
            Dim I, Z0, POSD, XDEK, YDEK, DEK, XRMIN, XRMAX, DIAF, XK, IT As Single
            Dim XZ, YZ, ARE, A1 As Double
            Dim XQ1, YQ1, KE, STYLE, TEXT As String
            Dim YPT, YQT, SA, SB, MI, NI, V1, V2, OIDX, NV, ZT, HT, THETA, GG, YY1 As Single
            Dim DA, II, KZ, VXO, VYO, XPT, XQT, XR, YR As Single
            Dim LP, LQ, LT As Short
            Dim bExit As Boolean

            ' -------------------------------
            ' Eisagogi arithmon kai simeion
            ' -------------------------------
            pi = 3.141
            ' The degree-to-radian conversions below use this value of pi.
            Call GetAsciiFileNum(ECBL, problem)
            ' ECBL is tested before problem, so any value other than 1 or 2, including one left by
            ' a failed read, sets problem to 1.
            If ECBL <> 1 And ECBL <> 2 Then
                problem = 1
                Exit Sub
            End If
            If problem <> 1 Then
                Call GetAsciiFileNum(NC, problem)
                If NC <= 0.0# Then
                    problem = 1
                    Exit Sub
                End If
                If problem <> 1 Then
                    Dim XA(NC + 1) As Single
                    Dim YA(NC + 1) As Single
                    Dim XP(NC + 1) As Single
                    Dim YP(NC + 1) As Single
                    Dim XX(NC + 1) As Single
                    Dim YY(NC + 1) As Single
                    Dim VIDX(NC + 1) As Short
                    ' Reads the vertices while tracking the smallest x and y; XMIN and YMIN later
                    ' anchor the captions that AREA_1508 writes below the polygon.
                    For I = 1 To NC
                        Call GetAsciiFileNum(XIN, problem)
                        If problem = 1 Then
                            GoTo apog1
                        End If
                        Call GetAsciiFileNum(YIN, problem)
                        If problem = 1 Then
                            GoTo apog1
                        End If
                        XA(I) = XIN
                        YA(I) = YIN
                        If I = 1 Then
                            XMIN = XIN
                            YMIN = YIN
                        Else
                            If XIN < XMIN Then
                                XMIN = XIN
                            End If
                            If YIN < YMIN Then
                                YMIN = YIN
                            End If
                        End If
                    Next I
                    Z0 = 0
                    ' Draws the outline as NC - 1 edges plus the closing edge from the last vertex
                    ' back to the first.
                    For I = 1 To NC - 1
                        Call dxfLINE(XA(I), YA(I), Z0, XA(I + 1), YA(I + 1), Z0)
                    Next I
                    Call dxfLINE(XA(NC), YA(NC), Z0, XA(1), YA(1), Z0)
                    If ECBL <> 1 Then
                        Call GetAsciiFileNum(XO, problem)
                        If problem = 1 Then
                            GoTo apog1
                        End If
                        Call GetAsciiFileNum(YO, problem)
                        If problem = 1 Then
                            Exit Sub
                        End If
                    Else
                        Call GetAsciiFileNum(TXXO, problem)
                        If problem = 1 Then
                            GoTo apog1
                        End If
                        ' Direction angle in radians; the vertices are rotated by TX below so that
                        ' the cut becomes the vertical line x = XK in the rotated frame. Back in
                        ' drawing coordinates the cut runs along (sin TX, cos TX): 0 degrees gives
                        ' a vertical cut and 90 degrees a horizontal one.
                        TX = TXXO * (pi / 180)
                    End If
                    Call GetAsciiFileDNum(XZ, problem)
                    If problem <> 1 Then
                        ' DEK becomes the larger count of digits after the decimal point in XZ and
                        ' YZ, and it is passed on to Strogil through AREA_1508. Str always uses
                        ' "." and puts a leading space before positive numbers: Str(12.25) is "
                        ' 12.25", so POSD = 4 and the count is 6 - 4 = 2. With no point, InStr
                        ' gives 0 and the count is 0.
                        XQ1 = Str(XZ)
                        POSD = InStr(XQ1, ".")
                        XDEK = Len(XQ1) - POSD
                        If POSD = 0 Then XDEK = 0
                        ' YZ is the tolerance: the search ends when the cut-off area is within YZ
                        ' of XZ.
                        Call GetAsciiFileDNum(YZ, problem)
                        If problem <> 1 Then
                            YQ1 = Str(YZ)
                            POSD = InStr(YQ1, ".")
                            YDEK = Len(YQ1) - POSD
                            If POSD = 0 Then YDEK = 0
                            If XDEK > YDEK Then
                                DEK = XDEK
                            Else
                                DEK = YDEK
                            End If
                            If ECBL <> 1 Then
                                ' F1 and F2 bound the angles through which the cut is turned about
                                ' the pivot; AREA_1600 divides that range into 40 coarse steps.
                                Call GetAsciiFileNum(F1, problem)
                                F1 = F1 * (pi / 180)
                                Call GetAsciiFileNum(F2, problem)
                                If problem = 1 Then
                                    GoTo apog1
                                End If
                                F2 = F2 * (pi / 180)
                            End If
                            ' Wrap-around copies for indices 0 and NC + 1, which AREA_2000 and
                            ' AREA_1670 read as neighbours of the first and last vertices.
                            XA(0) = XA(NC)
                            YA(0) = YA(NC)
                            XA(NC + 1) = XA(1)
                            YA(NC + 1) = YA(1)
                            If ECBL = 2 Then
                                ' Argument positions map onto AREA_1600's own names: ECBL arrives
                                ' as Q, TX as FI, the target XZ as vsv1, DEK as akribeia, YZ as
                                ' vepv, the vertex arrays XA and YA as XO and YO, and the pivot
                                ' XO, YO as XM, YM. The routine ends after the call, since
                                ' AREA_1600 draws the cut itself when it finds one.
                                Call AREA_1600(KE, YPT, YQT, I, NC, XK, XP, YP, XX, YY, SA, SB, MI, NI, LP, LQ, problem, ARE, LT, VIDX, V1, V2, OIDX, NV, ZT, HT, THETA, STYLE, GG, IT, TEXT, YY1, ECBL, TX, XZ, Z0, DEK, XMIN, YMIN, F1, F2, DA, A1, II, YZ, KZ, XA, YA, XO, YO, VXO, VYO, XPT, XR, YR, XQT, bExit)
                                Exit Sub
                            End If
                            ' Rotates the vertices, including the wrap copy at NC + 1, by TX about
                            ' the origin.
                            For I = 1 To NC + 1
                                XP(I) = XA(I) * Math.Cos(TX) - YA(I) * Math.Sin(TX)
                                YP(I) = YA(I) * Math.Cos(TX) + XA(I) * Math.Sin(TX)
                            Next I
                            ' The rotated x range bounds the search; only vertices 1 to NC are
                            ' scanned because NC + 1 repeats vertex 1.
                            XRMIN = XP(1)
                            XRMAX = XP(1)
                            For I = 2 To NC
                                If XP(I) < XRMIN Then
                                    XRMIN = XP(I)
                                End If
                                If XP(I) > XRMAX Then
                                    XRMAX = XP(I)
                                End If
                            Next I
                            ' Search: start one twentieth of the width inside the left edge and
                            ' move right by DIAF while the cut-off area is below the target; on
                            ' overshoot step back one DIAF and shrink DIAF tenfold. The search
                            ' relies on the cut-off area growing as XK moves right. For a width of
                            ' 20, DIAF starts at 1 and becomes 0.1, 0.01 and so on after each
                            ' overshoot.
                            DIAF = (XRMAX - XRMIN) / 20
                            XK = XRMIN + DIAF
                            Do
                                IT = IT + 1
                                If inkey() = Chr(27) Then
                                    problem = 1
                                    GoTo apog1
                                End If
                                Call AREA_2000(KE, YPT, YQT, I, NC, XK, XP, YP, XX, YY, SA, SB, MI, NI, LP, LQ, problem, ARE, LT, VIDX, V1, V2, OIDX, NV, ZT, HT, THETA, STYLE, GG, IT, TEXT, YY1, ECBL, TX, XZ, bExit)
                                If bExit Then
                                    GoTo apog1
                                End If
                                ' Ends the search once the area from AREA_2000 is within YZ of the
                                ' target XZ.
                                If Math.Abs(ARE - XZ) < YZ Then
                                    Exit Do
                                End If
                                If ARE < XZ Then
                                    XK = XK + DIAF
                                Else
                                    XK = XK - DIAF
                                    DIAF = DIAF / 10
                                End If
                            Loop
                            ' Rotates the two ends of the cut, (XK, YPT) and (XK, YQT), back by
                            ' -TX. XPT is computed before YPT is overwritten on the next line, and
                            ' XQT before YQT, since each pair needs the old y.
                            XPT = XK * Math.Cos(-TX) - YPT * Math.Sin(-TX)
                            YPT = YPT * Math.Cos(-TX) + XK * Math.Sin(-TX)
                            XQT = XK * Math.Cos(-TX) - YQT * Math.Sin(-TX)
                            YQT = YQT * Math.Cos(-TX) + XK * Math.Sin(-TX)
                            ' AREA_1508 draws the cut from (XPT, YPT) to (XQT, YQT) and writes the
                            ' target and achieved areas with the DEK digits.
                            Call AREA_1508(XPT, YPT, Z0, XQT, YQT, HT, XZ, DEK, TEXT, XMIN, YMIN, ZT, THETA, STYLE, ARE)
                        End If
                    End If
                End If
            End If
apog1:
        End Sub

        ''' <summary>
        ''' Finds the angle at which a line through the pivot (XM, YM) cuts off area vsv1. FI first
        ''' moves from f1 towards f2 in 40 steps DA, with the area at each angle from AREA_1670,
        ''' until vsv1 lies between two consecutive nonzero areas; without such a pair it returns
        ''' without drawing. It then backs up one step, divides DA by 10 and walks again, shrinking
        ''' DA tenfold after each overshoot, until the area is within vepv, IT exceeds 150, or the
        ''' direction test leaves the loop. The end points are then turned back and drawn by
        ''' AREA_1508.
        ''' </summary>
        Private Sub AREA_1600(ByRef K As String, ByRef yp As Single, ByRef YQ As Single, ByRef I As Single, ByRef n As Single, ByRef XK As Single, ByRef X() As Single, ByRef Y() As Single, ByRef XX() As Single, ByRef YY() As Single, ByRef a As Single, ByRef B As Single, ByRef MI As Single, ByRef NI As Single, ByRef LP As Short, ByRef LQ As Short, ByRef problem As Short, ByRef AR As Double, ByRef LT As Short, ByRef v() As Short, ByRef V1 As Single, ByRef V2 As Single, ByRef O As Single, ByRef NV As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef g As Single, ByRef IT As Single, ByRef Text As String, ByRef yy1 As Single, ByRef Q As Single, ByRef FI As Single, ByRef vsv1 As Double, ByRef z0 As Single, ByRef akribeia As Single, ByRef xmin As Single, ByRef ymin As Single, ByRef f1 As Single, ByRef f2 As Single, ByRef DA As Single, ByRef a1 As Double, ByRef II As Single, ByRef vepv As Double, ByRef KZ As Single, ByRef XO() As Single, ByRef YO() As Single, ByRef XM As Single, ByRef YM As Single, ByRef vXO As Single, ByRef vYO As Single, ByRef xp As Single, ByRef XR As Single, ByRef YR As Single, ByRef XQ As Single, ByRef bExitSub As Boolean)
            Dim KEY As String

            ' XK = 0 puts the cut on x = 0 of the frame that AREA_1670 centres on the pivot, so
            ' the cut always passes through (XM, YM).
            XK = 0
            ' f1 and f2 are in radians here; f1 = 0 and f2 = pi give a coarse step of pi / 40, 4.5
            ' degrees.
            DA = (f2 - f1) / 40
            FI = f1
            IT = 0

            Call AREA_1670(KZ, XO, YO, XM, YM, vXO, vYO, _
            K, yp, YQ, I, n, XK, X, Y, XX, YY, a, B, MI, NI, LP, LQ, _
            problem, AR, LT, v, V1, V2, O, NV, z, h, theta, style, g, _
            IT, Text, yy1, Q, FI, vsv1, bExitSub)
            If bExitSub Then Exit Sub

            ' a1 keeps the previous area; II counts coarse steps up to 40, so FI ends at most at
            ' f1 + 40 DA = f2.
            a1 = AR
            II = 1
            Do
                FI = FI + DA
                IT = IT + 1

                Call AREA_1670(KZ, XO, YO, XM, YM, vXO, vYO, _
                K, yp, YQ, I, n, XK, X, Y, XX, YY, a, B, MI, NI, LP, LQ, _
                problem, AR, LT, v, V1, V2, O, NV, z, h, theta, style, g, _
                IT, Text, yy1, Q, FI, vsv1, bExitSub)
                If bExitSub Then Exit Sub

                ' A zero area means AREA_2000 found no region, so it cannot bracket the target.
                ' When vsv1 lies between the previous area a1 and the current AR, in either order,
                ' the solution lies within the last step.
                If AR <> 0 And a1 <> 0 Then
                    If vsv1 >= a1 And vsv1 <= AR Or vsv1 <= a1 And vsv1 >= AR Then
                        GoTo Aa2031
                    End If
                End If
                a1 = AR

                KEY = inkey()
                If KEY = Chr(27) Then
                    problem = 1
                    Exit Sub
                End If
                II = II + 1
            Loop While II <= 40
            Exit Sub
Aa2031:
            ' Back to the angle before the bracketing step with a step one tenth as long; a1 now
            ' keeps the area before the bracket and only tells whether the area was rising or
            ' falling towards vsv1.
            FI = FI - DA
            DA = DA / 10

            Do
                FI = FI + DA
                IT = IT + 1
                ' IT counts every evaluation, coarse ones included, so at most 150 evaluations
                ' take place in total.
                If IT > 150 Then
                    GoTo Aa2032
                End If

                Call AREA_1670(KZ, XO, YO, XM, YM, vXO, vYO, _
                K, yp, YQ, I, n, XK, X, Y, XX, YY, a, B, MI, NI, LP, LQ, _
                problem, AR, LT, v, V1, V2, O, NV, z, h, theta, style, g, _
                IT, Text, yy1, Q, FI, vsv1, bExitSub)
                If bExitSub Then Exit Sub

                ' Success once the area is within vepv, the tolerance YZ from AREAS; the jump goes
                ' straight to the drawing step.
                If Math.Abs(AR - vsv1) < vepv Then
                    GoTo Aa2032
                End If
                ' Direction logic: while the area rises (vsv1 > a1) and is still below vsv1, or
                ' falls and is still above it, FI keeps moving; once it has overshot in either
                ' case, FI steps back and DA shrinks tenfold. Any other case, such as AR equal to
                ' vsv1, leaves the loop.
                If Not (vsv1 > a1 And AR < vsv1) Then
                    If vsv1 > a1 And AR > vsv1 Then
                        FI = FI - DA
                        DA = DA / 10
                    ElseIf Not (vsv1 < a1 And AR > vsv1) Then
                        If Not (vsv1 < a1 And AR < vsv1) Then
                            Exit Do
                        End If
                        FI = FI - DA
                        DA = DA / 10
                    End If
                End If
            Loop

            Call AREA_1670(KZ, XO, YO, XM, YM, vXO, vYO, _
            K, yp, YQ, I, n, XK, X, Y, XX, YY, a, B, MI, NI, LP, LQ, _
            problem, AR, LT, v, V1, V2, O, NV, z, h, theta, style, g, _
            IT, Text, yy1, Q, FI, vsv1, bExitSub)
            If bExitSub Then Exit Sub
Aa2032:
            ' Turns both cut ends back by -FI and adds the pivot, taking them from the rotated
            ' frame to drawing coordinates. xp enters as the XPT of AREAS, still 0 there, matching
            ' the cut line x = XK = 0; yp and YQ come from the last AREA_2000 call.
            XR = xp * Math.Cos(-FI) - yp * Math.Sin(-FI)
            YR = yp * Math.Cos(-FI) + xp * Math.Sin(-FI)
            xp = XR
            yp = YR
            XR = XQ * Math.Cos(-FI) - YQ * Math.Sin(-FI)
            YR = YQ * Math.Cos(-FI) + XQ * Math.Sin(-FI)
            XQ = XR
            YQ = YR
            xp = xp + XM
            yp = yp + YM
            XQ = XQ + XM
            YQ = YQ + YM
            Call AREA_1508(xp, yp, z0, XQ, YQ, h, vsv1, akribeia, Text, xmin, ymin, z, theta, style, AR)
        End Sub

        ''' <summary>
        ''' Shifts every vertex, including the wrap copies at 0 and n + 1, so the pivot (XM, YM) is
        ''' the origin, rotates by FI into X and Y, and lets AREA_2000 measure the area cut off by
        ''' the line x = XK in that frame. KZ counts the calls. XO and YO are only read, so each
        ''' call starts again from the original polygon.
        ''' </summary>
        Private Sub AREA_1670(ByRef KZ As Single, ByRef XO() As Single, ByRef YO() As Single, ByRef XM As Single, ByRef YM As Single, ByRef vXO As Single, ByRef vYO As Single, ByRef K As String, ByRef yp As Single, ByRef YQ As Single, ByRef I As Single, ByRef n As Single, ByRef XK As Single, ByRef X() As Single, ByRef Y() As Single, ByRef XX() As Single, ByRef YY() As Single, ByRef a As Single, ByRef B As Single, ByRef MI As Single, ByRef NI As Single, ByRef LP As Short, ByRef LQ As Short, ByRef problem As Short, ByRef AR As Double, ByRef LT As Short, ByRef v() As Short, ByRef V1 As Single, ByRef V2 As Single, ByRef O As Single, ByRef NV As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef g As Single, ByRef IT As Single, ByRef Text As String, ByRef yy1 As Single, ByRef Q As Single, ByRef FI As Single, ByRef vsv1 As Double, ByRef bExitSub As Boolean)
            KZ = KZ + 1
            For I = 0 To n + 1
                vXO = XO(I) - XM
                vYO = YO(I) - YM
                X(I) = vXO * Math.Cos(FI) - vYO * Math.Sin(FI)
                Y(I) = vYO * Math.Cos(FI) + vXO * Math.Sin(FI)
            Next I

            Call AREA_2000(K, yp, YQ, I, n, XK, X, Y, XX, YY, a, B, MI, NI, LP, LQ, _
                problem, AR, LT, v, V1, V2, O, NV, z, h, theta, style, g, _
                IT, Text, yy1, Q, FI, vsv1, bExitSub)
        End Sub

        ''' <summary>
        ''' Intersects the vertical line x = XK with the polygon in X, Y and measures one side of
        ''' it. The first crossing found becomes yp with edge LP, any later one YQ with edge LQ, and
        ''' the two are swapped so that yp is the lower. The region takes the vertex after edge LQ
        ''' and each following vertex while the edge to the next lies wholly at or left of the line,
        ''' closed by the two crossings; for an anticlockwise polygon that is the part left of the
        ''' line. AREA_4000 then puts its area in AR, which is 0 when the line misses the polygon.
        ''' </summary>
        Private Sub AREA_2000(ByRef K As String, ByRef yp As Single, ByRef YQ As Single, ByRef I As Single, ByRef n As Single, ByRef XK As Single, ByRef X() As Single, ByRef Y() As Single, ByRef XX() As Single, ByRef YY() As Single, ByRef a As Single, ByRef B As Single, ByRef MI As Single, ByRef NI As Single, ByRef LP As Short, ByRef LQ As Short, ByRef problem As Short, ByRef AR As Double, ByRef LT As Short, ByRef v() As Short, ByRef V1 As Single, ByRef V2 As Single, ByRef O As Single, ByRef NV As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef g As Single, ByRef IT As Single, ByRef Text As String, ByRef yy1 As Single, ByRef Q As Single, ByRef FI As Single, ByRef vsv1 As Double, ByRef bExitSub As Boolean)
            Dim KEY As String
            'orismos metavlhton
            K = Nothing
            yp = 0
            YQ = 0
            For I = 1 To n
                ' An edge counts as crossed when XK lies in its x span, and a vertex exactly on
                ' the line is counted only by the edge that starts there: for X(I) = 0, X(I + 1) =
                ' 1 and XK = 1 the edge is skipped, while the next edge from x = 1 to x = 2 is
                ' kept. Edges with equal x ends (B = 0) are skipped, since their slope is
                ' undefined.
                If Not (XK > X(I) And XK >= X(I + 1)) AndAlso Not (XK < X(I) And XK <= X(I + 1)) Then
                    a = Y(I + 1) - Y(I)
                    B = X(I + 1) - X(I)
                    If B <> 0 Then
                        MI = a / B
                        NI = Y(I) - MI * X(I)
                        ' K serves first as a found flag, Nothing until the first crossing and "S"
                        ' after it; with more than two crossings, as in a non-convex polygon, each
                        ' later crossing overwrites YQ and LQ.
                        If K <> "S" Then
                            yp = MI * XK + NI
                            LP = I
                            K = "S"
                        Else
                            YQ = MI * XK + NI
                            LQ = I
                            If KEY = Chr(27) Then
                                problem = 1
                                bExitSub = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next I
            If K = Nothing Then
                AR = 0
                Exit Sub
            End If
            'An yP > YQ na ALLAKSOYN th syntetagmenh tous
            If yp > YQ Then
                a = YQ
                YQ = yp
                yp = a
                a = LQ
                LQ = LP
                LP = a
            End If
            ' From here K is reused as the next free slot number, kept as text and converted with
            ' CStr and CDbl on every step. Slot 2 always takes the vertex after edge LQ, wrapping
            ' past n back to 1.
            K = CStr(2)
            LT = LQ
            v(2) = LT + 1
            If v(2) > n Then
                v(2) = v(2) - n
            End If
            Do
                K = CStr(CDbl(K) + 1)
                LT = LT + 1
                ' A walk longer than n + 1 slots means the line never returned to a crossing, and
                ' the area is reported as 0.
                If CDbl(K) > n + 1 Then
                    AR = 0
                    Exit Sub
                End If
                V1 = LT
                If V1 > n Then
                    V1 = V1 - n
                End If
                V2 = LT + 1
                If V2 > n Then
                    V2 = V2 - n
                End If
                ' The walk continues only while both ends of the next edge lie at or left of the
                ' cut; the first edge reaching past it ends the region.
                If Not (X(V1) <= XK And X(V2) <= XK) Then
                    Exit Do
                End If
                v(CInt(K)) = V2
            Loop
            For I = 2 To CDbl(K) - 1
                XX(I) = X(v(I))
                YY(I) = Y(v(I))
            Next I
            ' Slot 1 is the upper crossing and slot K the lower one, both on x = XK, and slot 0
            ' repeats slot K so AREA_4000 can close the ring through index 0; NV = K edges are
            ' summed. For the rectangle (0, 0), (2, 0), (2, 1), (0, 1) and XK = 1 the slots are
            ' (1, 1), (0, 1), (0, 0), (1, 0).
            XX(1) = XK
            YY(1) = YQ
            XX(CInt(K)) = XK
            YY(CInt(K)) = yp
            XX(0) = XX(CInt(K))
            YY(O) = YY(CInt(K))
            NV = CSng(K)

            Call AREA_4000(z, h, theta, style, AR, g, NV, XX, YY, IT, Text, yy1, Q, XK, FI, vsv1)
        End Sub

        ''' <summary>
        ''' Computes the area of the ring XX, YY with the trapezoid form of the shoelace formula,
        ''' summing (YY(g) + YY(g + 1)) (XX(g) - XX(g + 1)) / 2 for g = 0 to NV - 1. In the
        ''' rectangle example from AREA_2000 only the edge from (1, 1) to (0, 1) contributes, (1 +
        ''' 1) (1 - 0) / 2 = 1. The sign follows the ring's order, which the walk in AREA_2000 makes
        ''' positive for an anticlockwise polygon. It also sets the text height 0.2, angle 0 and
        ''' style that AREA_1508 uses later.
        ''' </summary>
        Private Sub AREA_4000(ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef AR As Double, ByRef g As Single, ByRef NV As Single, ByRef XX() As Single, ByRef YY() As Single, ByRef IT As Single, ByRef Text As String, ByRef yy1 As Single, ByRef Q As Single, ByRef XK As Single, ByRef FI As Single, ByRef vsv1 As Double)
            z = 0
            h = 0.2
            theta = 0
            style = "STANDARD"
            AR = 0

            For g = 0 To NV - 1
                AR = AR + (YY(g) + YY(g + 1)) * (XX(g) - XX(g + 1)) / 2
            Next g

            Text = "EPANALIPSI N.-----------------" + Str(IT)
            yy1 = yy1 - 2 / 5
            If Q <> 2 Then
                Text = "TETMIMENI IPOLOGISMOY---------" + Str(XK)
                yy1 = yy1 - 2 / 5
            Else
                Text = "AZIMOYTHIO YPOLOGISMOY--------" + Str(FI * 180 / pi)
                yy1 = yy1 - 2 / 5
            End If
            Text = "APOKOPTOMENI EPIFANIA---------" + Str(AR)
            yy1 = yy1 - 2 / 5
            Text = "PROKATHORISMENI EPIFANIA------" + Str(vsv1)
            yy1 = yy1 - 2 / 5
        End Sub

        ''' <summary>
        ''' Draws the cut segment and writes two caption lines under the polygon's lowest corner,
        ''' each 2h lower than the last (0.4 with the h of 0.2 set by AREA_4000): the requested area
        ''' vsv1 and the achieved area AR, each first passed with akribeia to Strogil and preceded
        ''' by a fixed heading from Dgr. ymin is ByRef, so the caller's value moves down with the
        ''' captions.
        ''' </summary>
        Private Sub AREA_1508(ByRef xp As Single, ByRef yp As Single, ByRef z0 As Single, ByRef XQ As Single, ByRef YQ As Single, ByRef h As Single, ByRef vsv1 As Double, ByRef akribeia As Single, ByRef Text As String, ByRef xmin As Single, ByRef ymin As Single, ByRef z As Single, ByRef theta As Single, ByRef style As String, ByRef AR As Double)
            Call dxfLINE(xp, yp, z0, XQ, YQ, z0)
            'textos simeioseis
            ymin = ymin - 2 * h
            Call Strogil(vsv1, akribeia)
            Text = Dgr("ΕΠΙΦΑΝΕΙΑ ΠΡΟΣ ΑΠΟΚΟΠΗ") + Str(vsv1)
            Call dxfTEXT(xmin, ymin, z, h, theta, style, Text)
            ymin = ymin - 2 * h
            Call Strogil(AR, akribeia)
            Text = Dgr("ΕΠΙΦΑΝΕΙΑ ΠΟΥ ΑΠΟΚΟΠΤΕΤΑΙ") + Str(AR)
            Call dxfTEXT(xmin, ymin, z, h, theta, style, Text)
        End Sub

    End Module
End Namespace

' Draws a wireframe of a solid read from temp.geo and temp.top as line segments passed to
' prgConv.dxfLINE, skipping faces that point away from the viewer. FileRend drives the work: it
' loads the view angles, distance, scale and node coordinates into Nodes, loads face definitions
' into FaceDef, then calls ViewMatrix, Hidden and TransPlot in that order. ViewMatrix fills the
' module's Vm coefficients and viewpoint, which Hidden and Perspective read, so it must run before
' either. Hidden marks faces in visible, and TransPlot projects each face's corners through
' Perspective and joins them into a closed outline.
Namespace avConv
    Module prgConv4

        ''' <summary>
        ''' Scratch edge vectors used only by Hidden; they are sized 4 so indices 1 to 3 can be
        ''' used, and element 0 is unused.
        ''' </summary>
        Private vector1 As Single()
        Private vector2 As Single()
        ''' <summary>
        ''' Per-face flags written by Hidden: 1 for a face that points toward the viewpoint,
        ''' otherwise 0.
        ''' </summary>
        Private visible As Single()
        ''' <summary>
        ''' Viewpoint position in model coordinates, set by ViewMatrix and used by Hidden as the eye
        ''' point.
        ''' </summary>
        Private zview As Single
        Private xview As Single
        Private yview As Single
        Private surfaceno As Single
        ''' <summary>
        ''' Nodes holds one row per node with x, y, z in columns 1 to 3; FaceDef holds one row per
        ''' face listing node numbers, stored as Single and converted to indices when used to look
        ''' up Nodes.
        ''' </summary>
        Private Nodes As Single(,)
        Private FaceDef As Single(,)
        ''' <summary>
        ''' Corner count of each face, filled only for layout 1; TransPlot uses it to know where a
        ''' face outline ends.
        ''' </summary>
        Private NoOfNodes As Single()
        ''' <summary>
        ''' Face layout taken from the first value of temp.top; FileRend and TransPlot both branch
        ''' on it, so it must be read before any drawing.
        ''' </summary>
        Private Flag As Single
        ''' <summary>
        ''' Nonzero view matrix entries built by ViewMatrix; entries not listed, such as a z term in
        ''' the projected x, count as zero in Perspective.
        ''' </summary>
        Private Vm22, Vm13, Vm11, Vm12, Vm21, Vm23, Vm43, Vm32, Vm33, vScale As Single
        ''' <summary>
        ''' Returns 1 when a is within 0.001 of zero, otherwise 0; Hidden uses it to treat faces
        ''' seen edge-on as hidden instead of trusting the sign of a tiny dot product.
        ''' </summary>
        Public Function fnzeroHide(ByRef a As Single) As Single
            '*** prevents divide by zero error when calculating angle of incidence for
            '*** determining hidden surfaces.

            If Math.Abs(a) < 0.001 Then
                fnzeroHide = 1
            Else
                fnzeroHide = 0
            End If
        End Function

        ''' <summary>
        ''' For example 90 degrees gives 90 * 2 * pi / 360 = pi / 2.
        ''' </summary>
        Public Function fnDegsToRads(ByRef degrees As Single) As Single
            ' ** convert degrees to radians
            fnDegsToRads = degrees * 2 * prgGlobals.pi / 360
        End Function
        ''' <summary>
        ''' Sets problem to 1 when a file holds more data than the arrays allow or when Escape is
        ''' pressed while drawing; both files are opened by relative name, so they resolve against
        ''' the current directory.
        ''' </summary>
        Public Sub FileRend(ByRef problem As Short)
            '*************************************************************************************
            Dim Faces As Single
            Dim VisFlag() As Single
            '**********************************************************************************

            Dim ct, theta, phi, rho, xx, yy, zz, NodeNo As Single
            Dim x33, y33, z33, x34, y34, z34, n, k, m As Single
            Dim z As Single
            Dim infile, temp As String
            Dim filenum As Short

            ' Faces caps the node rows read from temp.geo and NodeNo caps the face rows read from
            ' temp.top.
            Faces = 600
            NodeNo = 540

            prgClib.frmemory()

            ReDim Nodes(Faces, 3)
            ReDim FaceDef(NodeNo, 20)
            ReDim NoOfNodes(35)
            ReDim vector1(4)
            ReDim vector2(4)
            ReDim visible(NodeNo)
            ' Arrays are reference types, so VisFlag and visible name the same array and VisFlag
            ' sees the flags Hidden writes later.
            VisFlag = visible

            ct = 1
            infile = "temp.geo" 'must be in same directory as cyrazo.exe
            ' temp.geo starts with theta, phi, rho and vScale, followed by x y z triples until end
            ' of file, one per node numbered from 1.
            filenum = FreeFile()
            FileOpen(filenum, infile, OpenMode.Input)

            'view attributes
            Input(filenum, theta)
            Input(filenum, phi)
            Input(filenum, rho)
            Input(filenum, vScale)

            Do While (Not EOF(filenum))
                ' The check runs before storing, so node 600 is accepted and a 601st triple aborts
                ' with problem = 1.
                If ct > Faces Then
                    problem = 1
                    LibApi.Beep()
                    LibFileIO.FileClose(filenum)
                    Exit Sub
                End If
                Input(filenum, xx)
                Input(filenum, yy)
                Input(filenum, zz)
                Nodes(ct, 1) = xx
                Nodes(ct, 2) = yy
                Nodes(ct, 3) = zz
                ct = ct + 1
            Loop
            LibFileIO.FileClose(filenum)

            temp = "temp.top"
            filenum = FreeFile()
            FileOpen(filenum, temp, OpenMode.Input)
            Input(filenum, Flag)

            If Flag = 0 Then
                ' Layout 0: each record is four node numbers forming one quadrilateral, stored in
                ' FaceDef rows from 1 upward.
                ct = 1
                Do While EOF(filenum) <> True
                    Input(filenum, x33)
                    Input(filenum, y33)
                    Input(filenum, z33)
                    Input(filenum, z34)
                    FaceDef(ct, 1) = x33
                    FaceDef(ct, 2) = y33
                    FaceDef(ct, 3) = z33
                    FaceDef(ct, 4) = z34
                    ct = ct + 1
                    ' Because ct is advanced before this test, ct ends one past the last face
                    ' read, and that value becomes the bound for Hidden and the drawing loop.
                    If ct > NodeNo Then
                        problem = 1
                        LibApi.Beep()
                        LibFileIO.FileClose(filenum)
                        Exit Sub
                    End If
                Loop
            ElseIf Flag = 1 Then

                ' Layout 1: a count n, two faces of n nodes each in rows 1 and 2, then n four-node
                ' faces in rows 3 to n + 2, as for the ends and sides of a prism.
                ct = 1
                Input(filenum, n)
                ' n must leave room for n + 2 face rows, n columns in FaceDef (at most 20) and n +
                ' 2 entries in NoOfNodes; with n = 6 the faces occupy rows 1 to 8.
                If n + 2 > NodeNo Or n > UBound(FaceDef, 2) Or n + 2 > UBound(NoOfNodes) Then
                    problem = 1
                    LibApi.Beep()
                    LibFileIO.FileClose(filenum)
                    Exit Sub
                End If

                For k = 1 To n
                    Input(filenum, FaceDef(ct, k))
                Next k

                NoOfNodes(ct) = n

                ct = ct + 1

                For k = 1 To n
                    Input(filenum, FaceDef(ct, k))
                Next k

                NoOfNodes(ct) = n

                ' ct is 2 here, so m runs from 3 to n + 2, giving exactly n side faces.
                For m = ct + 1 To n + 2
                    Input(filenum, FaceDef(m, 1))
                    Input(filenum, FaceDef(m, 2))
                    Input(filenum, FaceDef(m, 3))
                    Input(filenum, FaceDef(m, 4))
                    NoOfNodes(m) = 4

                Next m
            Else
                ' Any other flag value beeps and returns without drawing.
                LibApi.Beep()
                LibFileIO.FileClose(filenum)
                Exit Sub
            End If

            '************************************************************************************
            LibFileIO.FileClose(filenum)
            '************************************************************************************

            ViewMatrix(rho, theta, phi)

            ' ViewMatrix has just set the viewpoint and coefficients Hidden and TransPlot depend
            ' on, so it must stay ahead of them.
            If Flag = 0 Then
                Hidden(ct)
                For k = 1 To ct
                    ' Escape is polled once per face, so pressing it stops drawing midway with
                    ' problem = 1, leaving earlier faces already drawn.
                    If prgClib.inkey() = LibMath.Chr(27) Then
                        problem = 1
                        Exit Sub
                    End If
                    If VisFlag(k) = 1 Then
                        TransPlot(k)
                    End If
                Next k
            Else

                z = n + 2
                Hidden(z)
                For k = 1 To n + 2
                    If prgClib.inkey() = LibMath.Chr(27) Then
                        problem = 1
                        Exit Sub
                    End If
                    If VisFlag(k) = 1 Then
                        TransPlot(k)
                    End If
                Next k
            End If
        End Sub
        ''' <summary>
        ''' Back-face test for faces 1 to MaxFaces: the normal from the first three corners is
        ''' compared with the direction from the first corner to the viewpoint.
        ''' </summary>
        Public Sub Hidden(ByRef MaxFaces As Single)
            '*******************************************************************************
            Dim result As Single
            Dim xfer, yfer, zfer As Single
            Dim xdiff, ydiff, zdiff As Single
            '*******************************************************************************
            Dim x As Single

            For surfaceno = 1 To MaxFaces
                For x = 1 To 3
                    ' Edges run from corner 1 to corners 2 and 3, so the winding order of corners
                    ' in temp.top decides which side of a face counts as its front.
                    vector1(x) = Nodes(FaceDef(surfaceno, 2), x) - Nodes(FaceDef(surfaceno, 1), x)
                    vector2(x) = Nodes(FaceDef(surfaceno, 3), x) - Nodes(FaceDef(surfaceno, 1), x)
                Next x

                'cross product of two vectors
                xfer = ((vector1(2) * vector2(3)) - (vector2(2) * vector1(3)))
                ' Corners (0,0,0), (1,0,0), (0,1,0) give vector1 = (1,0,0), vector2 = (0,1,0) and
                ' a normal of (0,0,1).
                yfer = ((vector1(3) * vector2(1)) - (vector2(3) * vector1(1)))
                zfer = ((vector1(1) * vector2(2)) - (vector2(1) * vector1(2)))

                ' get the view vector components from viewpoint
                ' n.b. everything below this code is negligible when
                ' orthographic viewing system used i.e. parallel lines
                ' drawn to surface being considered.
                ' it is easier and more efficient to determine a view vector
                ' by subtraction of any point on the viewing plane from
                ' any point on the surface being viewed

                xdiff = xview - Nodes(FaceDef(surfaceno, 1), 1)
                ydiff = yview - Nodes(FaceDef(surfaceno, 1), 2)
                zdiff = zview - Nodes(FaceDef(surfaceno, 1), 3)

                'purpose of the section: to calculate Wn, the number of walls
                'having a nonzero dot product of a normal vector drawn from
                'them and a ray drawn from them to the Tp. If Wn=zero, there
                ' is no need to continue

                'calculates the component of normal vector in
                ' direction of view vector
                result = xfer * xdiff + yfer * ydiff + zfer * zdiff

                ' With normal (0,0,1) and the viewpoint 10 units above the first corner, result is
                ' 10 and the face is visible; a result under 0.001 in size means edge-on and
                ' hidden.
                If fnzeroHide(result) = 1 Then  'check for face on to face, skip it.
                    visible(surfaceno) = 0
                Else
                    If result > 0 Then  'is the face visible?
                        visible(surfaceno) = 1
                    Else
                        visible(surfaceno) = 0
                    End If
                End If
            Next surfaceno

        End Sub

        ''' <summary>
        ''' Projects corner NodeNo of face NoOfFace to screen coordinates and returns them through
        ''' x2 and y2, which is why callers pass those by reference.
        ''' </summary>
        Public Sub Perspective(ByRef NodeNo As Single, ByRef NoOfFace As Single, ByRef x2 As Single, ByRef y2 As Single)

            '************************************************************************************

            Dim xx, yy, zz, xd, yd, xn, yn As Single

            '*************************************************************************************

            xx = (Nodes(FaceDef(NoOfFace, NodeNo), 1))    ' xdef
            yy = (Nodes(FaceDef(NoOfFace, NodeNo), 2))    ' ydef
            zz = (Nodes(FaceDef(NoOfFace, NodeNo), 3))    ' zdef

            ' zz is reused to hold the depth along the line of sight, which includes the distance
            ' rho through Vm43.
            xd = (Vm11 * xx) + (Vm21 * yy)
            yd = (Vm12 * xx) + (Vm22 * yy) + (Vm32 * zz)
            zz = (Vm13 * xx) + (Vm23 * yy) + (Vm33 * zz) + Vm43

            ' With theta = 0, phi = 0, rho = 10 and vScale = 7, point (1,2,3) gives xd = 2, yd =
            ' -1, depth 7 and screen point (2, -1); a depth of zero gives an infinite or NaN
            ' result, since Single division does not throw.
            xn = vScale * (xd / zz)
            yn = vScale * (yd / zz)

            x2 = xn
            y2 = yn

        End Sub
        ''' <summary>
        ''' x1,y1 keep the first projected corner and x0,y0 the previous one, so each new corner is
        ''' joined to the one before it.
        ''' </summary>
        Public Sub TransPlot(ByRef FaceNo As Single)


            '*************************************************************************************

            Dim NoOfFace, NodeNo, x1, y1, x2, y2, x0, y0, cnt, clr As Single
            'dxfLine(xa,ya,cnt,xb,yb,color)

            '*************************************************************************************
            clr = 0
            cnt = 0
            x2 = 0
            y2 = 0
            NoOfFace = FaceNo
            NodeNo = 1
            Perspective(NodeNo, NoOfFace, x2, y2)
            x1 = x2
            y1 = y2
            x0 = x2
            y0 = y2

            ' Layout 0 faces always have four corners; layout 1 faces take their count from
            ' NoOfNodes.
            If Flag = 0 Then
                For NodeNo = 2 To 4
                    Perspective(NodeNo, NoOfFace, x2, y2)
                    prgConv.dxfLINE(x0, y0, cnt, x2, y2, clr)
                    x0 = x2
                    y0 = y2
                Next NodeNo
            Else
                For NodeNo = 2 To NoOfNodes(NoOfFace)
                    Perspective(NodeNo, NoOfFace, x2, y2)
                    prgConv.dxfLINE(x0, y0, cnt, x2, y2, clr)
                    x0 = x2
                    y0 = y2
                Next NodeNo
            End If

            ' Closing edge from the last corner back to the first.
            prgConv.dxfLINE(x0, y0, cnt, x1, y1, clr)
        End Sub

        ''' <summary>
        ''' Builds the view transform and eye position from spherical coordinates: theta turns about
        ''' the z axis, phi is measured from the z axis, rho is the distance from the origin.
        ''' </summary>
        Public Sub ViewMatrix(ByRef rho As Single, ByRef theta As Single, ByRef phi As Single) 'global vm
            Dim f1, f2, f3, f4, t1, t2, p1, p2 As Single
            '*************************************************************************************

            t1 = fnDegsToRads(theta)
            p1 = fnDegsToRads(phi)

            f1 = Math.Cos(t1)
            f2 = Math.Sin(t1)
            f3 = Math.Cos(p1)
            f4 = Math.Sin(p1)

            ' With theta = 0 and phi = 0 these give Vm12 = -1, Vm21 = 1, Vm33 = -1 and the rest
            ' zero, so model y becomes screen x and model x becomes negated screen y.
            Vm11 = -f2              'Vm(1,1)
            Vm12 = -f3 * f1         'Vm(1,2)
            Vm13 = -f4 * f1         'Vm(1,3)

            Vm21 = f1                'Vm(2,1)
            Vm22 = -f3 * f2         'Vm(2,2)
            Vm23 = -f4 * f2         'Vm(2,3)

            Vm32 = f4               'Vm(3,2)
            Vm43 = rho              'Vm(4,3)
            Vm33 = -f3              'Vm(3,3)

            '*************************************************************************************

            xview = rho * f4 * f1
            ' The eye sits at rho * (sin phi cos theta, sin phi sin theta, cos phi); theta = 0,
            ' phi = 0, rho = 10 puts it at (0, 0, 10).
            yview = rho * f2 * f4
            zview = rho * f3

            '*************************************************************************************

            'Concatenate these two Vm matrices to form the final version one

            '   1 			0 		    0 		    0
            '   0 			Ct3 		0 		    St t3
            '   0 		    0 		    1 		    0
            '   0 		    0 		    0 		    1

            'said to control roll
            'A= Ct3=Cos(theta 3)
            'B= St3=Sin(theta 3)


            '   Ct2			0 		    St2 	    0
            '   0 			1 		    0 		    0
            '   -St2 		0 		    Ct2 	    0
            '   0 			0 		    0 		    1

            'said to control rotation in a horizontal line
            'C= Ct2=Cos(theta 2)
            'D= St2=Sin(theta 2)

            'so we get

            '   Ct2			St2*St3		St2*Ct3		0
            '   0 			Ct3 		-St3 		0
            '  -St2 		St3*Ct2 	Ct2*Ct3 	0
            '   0 			0 		    0 		    1

            'This could be written
            '  -D		-B*C		-C*A	0
            '  1		    A		    -B		0
            '  0		B*D		    A*D	    0
            '  0		0		    0		1

            '*******************************************************************************
        End Sub

    End Module
End Namespace

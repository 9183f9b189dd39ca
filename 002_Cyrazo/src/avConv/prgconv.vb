' Reads a command file and a figure script, then writes the chosen figure as LINE, CIRCLE and TEXT
' entities into a DXF drawing. StartConvert drives the whole run. It checks a pass code, finds the
' script and header directory, and opens the output through openDxf. It then dispatches on the
' script's first "*" line to one figure routine (triangle fans, chord webs, spirals, nested
' polygons, polar and parametric curves, cycloids, triangles or charts), calls closeDxf and
' rewrites the command file. All entity writers print to the shared file number fl with the shared
' LAYER and GrClr, and the curves read the pi value StartConvert sets, so openDxf must run before
' any writer and closeDxf after the last one. Errors travel through Latos, which the On Error
' handlers set to 1 before resuming at the next statement.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Namespace avConv
Module prgConv

	''' <summary>
	''' File number every DXF writer prints to. openDxf sets it to 7 and opens the output there, and
	''' closeDxf closes it, so entities can only be written between those two calls.
	''' </summary>
	Private fl As Short

''' <summary>
''' Layer name written as group 8 on each entity. SetDxfLayer sets it, and StartConvert sets it to
''' "0" just before opening the output.
''' </summary>
Dim LAYER As String
''' <summary>
''' Written as group 62 on every entity; read from the command file by StartConvert.
''' </summary>
Dim GrClr As Short
	''' <summary>
	''' Radius 1.1·θ, which Energeia3 uses as the amplitude of its wave, so the wave widens in
	''' proportion to the parameter.
	''' </summary>
	Function fnr1(ByRef theta As Single) As Single
	'Spiral around a point
		fnr1 = 1.1 * theta
	End Function
	''' <summary>
	''' Radius 1.2·θ, an Archimedean spiral; fnx and fny below turn it into Cartesian points for
	''' Polar1.
	''' </summary>
	Function fnr2(ByRef theta As Single) As Single
	'Spiral with center at beginin tou convert
		fnr2 = 1.2 * theta
	End Function

	Function fnx(ByRef I As Single) As Single
		fnx = fnr2(I) * System.Math.Cos(I)
	End Function

	Function fny(ByRef I As Single) As Single
		fny = fnr2(I) * System.Math.Sin(I)
	End Function


	''' <summary>
	''' r = cos θ + cos 2θ, drawn by Polar2. r is 2 at θ = 0 and 0 at θ = π/3 (0.5 − 0.5), where the
	''' curve passes through the origin.
	''' </summary>
	Function fnr3(ByRef theta As Single) As Single

		fnr3 = System.Math.Cos(theta) + System.Math.Cos(2 * theta)
	End Function

	Function fnx3(ByRef I As Single) As Single
	
		fnx3 = fnr3(I) * System.Math.Cos(I)
	End Function

	Function fny3(ByRef I As Single) As Single
		fny3 = fnr3(I) * System.Math.Sin(I)
	End Function

	Function fnr4(ByRef theta As Single) As Single
	'for polar
	
		fnr4 = System.Math.Cos(9 * theta / 10)
	End Function

	Function fnx4(ByRef I As Single) As Single
	
		fnx4 = fnr4(I) * System.Math.Cos(I)
	End Function

	Function fny4(ByRef I As Single) As Single
		fny4 = fnr4(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = cos(θ/10) + 0.2, drawn by Polar4. r runs from −0.8 to 1.2, so part of the trace falls on
	''' the opposite side of the origin.
	''' </summary>
	Function fnr5(ByRef theta As Single) As Single
	'for polar
	
		fnr5 = System.Math.Cos(theta / 10) + 0.2
	End Function
	Function fnx5(ByRef I As Single) As Single
	
		fnx5 = fnr5(I) * System.Math.Cos(I)
	End Function
	Function fny5(ByRef I As Single) As Single
		fny5 = fnr5(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = 1 − 2·sin 2θ, drawn by Polar5; r runs from −1 to 3.
	''' </summary>
	Function fnr6(ByRef theta As Single) As Single
	'for polar
		fnr6 = 1 - 2 * System.Math.Sin(2 * theta)
	End Function

	Function fnx6(ByRef I As Single) As Single
	
		fnx6 = fnr6(I) * System.Math.Cos(I)
	End Function

	Function fny6(ByRef I As Single) As Single
		fny6 = fnr6(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = cos(2θ/3), drawn by Polar6; the point pattern repeats after θ = 6π.
	''' </summary>
	Function fnr7(ByRef theta As Single) As Single
	'for polar
	
		fnr7 = System.Math.Cos(2 * theta / 3)
	End Function

	Function fnx7(ByRef I As Single) As Single
	
		fnx7 = fnr7(I) * System.Math.Cos(I)
	End Function

	Function fny7(ByRef I As Single) As Single
		fny7 = fnr7(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = 1 + 0.5·cos 20θ, drawn by Polar7: a unit circle with 20 bumps per turn that swing
	''' between radius 0.5 and 1.5.
	''' </summary>
	Function fnr8(ByRef theta As Single) As Single
	'for polar
	
		fnr8 = 1 + System.Math.Cos(20 * theta) * 0.5
	End Function

	Function fnx8(ByRef I As Single) As Single
	
		fnx8 = fnr8(I) * System.Math.Cos(I)
	End Function

	Function fny8(ByRef I As Single) As Single
		fny8 = fnr8(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = cos(6θ/11) + 2, drawn by Polar8. It stays between 1 and 3, so it never reaches the
	''' origin, and it repeats after θ = 22π.
	''' </summary>
	Function fnr9(ByRef theta As Single) As Single
	'for polar
	
		fnr9 = System.Math.Cos(6 * theta / 11) + 2
	End Function
	Function fnx9(ByRef I As Single) As Single
	
		fnx9 = fnr9(I) * System.Math.Cos(I)
	End Function

	Function fny9(ByRef I As Single) As Single
		fny9 = fnr9(I) * System.Math.Sin(I)
	End Function

	''' <summary>
	''' r = 20·cos θ − cos 20θ, drawn by Polar9. Its size reaches 21, and StartConvert divides the
	''' scale by 10 before calling Polar9.
	''' </summary>
	Function fnr10(ByRef theta As Single) As Single
	'for polar
	
		fnr10 = 20 * System.Math.Cos(theta) - System.Math.Cos(20 * theta)
	End Function
	Function fnx10(ByRef I As Single) As Single
	
		fnx10 = fnr10(I) * System.Math.Cos(I)
	End Function
	Function fny10(ByRef I As Single) As Single
		fny10 = fnr10(I) * System.Math.Sin(I)
	End Function

    ''' <summary>
    ''' Sets Latos to 1 when the name is empty or the file cannot be opened for input, and to 0
    ''' otherwise. The probe file is closed at once. The parameter fl hides the module field, so the
    ''' DXF output number is not touched.
    ''' </summary>
    Public Sub ExistFile(ByRef fl As String)


        Dim hFile As Short

        If fl = vbNullString Then
            Latos = 1
            Exit Sub
        Else
            Latos = 0
        End If

        hFile = FreeFile()
        ' A failing FileOpen jumps to UnSafeAction, which sets Latos to 1 and resumes at the
        ' FileClose line.
        On Error GoTo UnSafeAction

        FileOpen(hFile, fl, OpenMode.Input)
        Call FileClose(hFile)

        Exit Sub


UnSafeAction:
        Latos = 1
        Resume Next

    End Sub

	''' <summary>
	''' Reads one number from file number 1. A read error is caught: Latos becomes 1 and execution
	''' resumes at the test that copies Latos into problem. Latos is not cleared here, so a 1 left
	''' by an earlier failure also sets problem.
	''' </summary>
	Public Sub GetAsciiFileNum(ByRef Height As Single, ByRef problem As Short)


		On Error GoTo ErrorAction

		Input(1, Height)
		If Latos = 1 Then problem = Latos

		Exit Sub

ErrorAction: 
		Latos = 1
		Resume Next

	End Sub

	''' <summary>
	''' Same as GetAsciiFileNum but reads a Double from file 1.
	''' </summary>
	Public Sub GetAsciiFileDNum(ByRef Hht As Double, ByRef problem As Short)


		On Error GoTo ErrorAction

		Input(1, Hht)
        If Latos = 1 Then problem = Latos

		Exit Sub

ErrorAction: 
		Latos = 1
		Resume Next

	End Sub

	''' <summary>
	''' Reads a whole line of file 1 as text, with the same Latos-to-problem reporting as the number
	''' readers.
	''' </summary>
	Public Sub GetAsciiFileTxt(ByRef Text As String, ByRef problem As Short)


		On Error GoTo ErrorAction

		Text = LineInput(1)
		If Latos = 1 Then problem = Latos

		Exit Sub

ErrorAction: 
		Latos = 1
		Resume Next

	End Sub

	Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)

	End Sub


	''' <summary>
	''' DateString has the form "MM-dd-yyyy", so the two Mid calls join the month and day digits: on
	''' 15 March "0315" gives dd = 315. kc is then the square root of |serialnum + dd|, so its value
	''' changes with the calendar day.
	''' </summary>
	Public Sub Numberfromdate(ByRef kc As Double)

		Dim dd As Single
		Dim d1 As Single

		dd = Val(Mid(DateString, 1, 2) & Mid(DateString, 4, 2))

		d1 = CLng(9999 - dd) Xor CLng((dd Mod 13) * 100)

		kc = serialnum + dd
		kc = System.Math.Sqrt(System.Math.Abs(kc))


	End Sub

	''' <summary>
	''' Builds the expected pass-code text: the Numberfromdate value divided by serialnum/1000,
	''' minus (serialnum/1000)/3.33, formatted with Str, which puts a space before a positive
	''' number. StartConvert compares this text with the first line of the command file, so the two
	''' must match character for character on the same day.
	''' </summary>
	Public Sub CheckOkPassW(ByRef okkod As String)


		Dim kc As Double
		Dim kf As Double

		Call Numberfromdate(kc)
		kf = serialnum / 1000
		kc = kc / kf - kf / 3.33
		okkod = Str(kc)

	End Sub
	''' <summary>
	''' Blanks every span from "&lt; " to the next " &gt;", delimiters included, by overwriting it
	''' with spaces in place, so the text keeps its length. In "a &lt; note &gt; b", the opener is
	''' found at 3 and the closer at 9, so l = 9 − 3 + 2 = 8 and positions 3–10 become spaces.
	''' </summary>
	Public Sub BgaleRem(ByRef Txt As String)

		Dim d1, d2, l As Single
		Dim rembegin, remend As String

		rembegin = "< "
		remend = " >"
		d1 = 1
		d2 = 1

		' d2 holds the position where the next search for an opener starts. After a blanked span
		' it moves past the closer. When an opener has no closer, d2 moves just past that opener,
		' which stays in the text, and the search goes on until InStr returns 0.
		Do While d1 <> 0
			d1 = InStr(d2, Txt, rembegin)
			If d1 <> 0 Then
				d2 = InStr(d1 + 1, Txt, remend)
				If d2 <> 0 Then
					l = d2 - d1 + Len(remend)
                    Mid(Txt, d1, l) = Space(l)
					d2 = d2 + Len(remend)
				Else
					d2 = d1 + Len(rembegin)
				End If
			End If
		Loop 


	End Sub

	''' <summary>
	''' Gives the direction from centre (xc, yc) to point (X, Y) as an angle in degrees, 0 to 360,
	''' counterclockwise from +x. The arctangent of the slope is made positive and then placed in
	''' its quadrant. For example, X = 0, Y = −1, xc = 1, yc = 0 gives a slope of 1, so 45, and
	''' because X &lt; xc and Y &lt; yc the result is 180 + 45 = 225.
	''' </summary>
	Public Sub FindRealAngle(ByRef X As Single, ByRef Y As Single, ByRef xc As Single, ByRef yc As Single, ByRef theta As Single)

		' A vertical line has no slope, so 90 is used directly; the quadrant tests below then turn
		' it into 90 or 270.
		If xc - X = 0 Then
			theta = 90
		Else
			theta = FnArcTan((yc - Y) / (xc - X))
		End If

		theta = System.Math.Abs(theta)

		If X >= xc And Y < yc Then theta = 360 - theta
		If X < xc And Y < yc Then theta = 180 + theta
		If X < xc And Y >= yc Then theta = 180 - theta

	End Sub

	''' <summary>
	''' Half-angle formula: th1 = 2·atan(√((p−b)(p−c)/(p(p−a)))) is the angle opposite side a, where
	''' p is the half perimeter. For sides 5, 4, 3 with a = 5: p = 6, s = 6, sk = 2·3/6 = 1, atan 1
	''' = 45, so th1 = 90. problem is set to 1 but never cleared, so callers must reset it
	''' themselves.
	''' </summary>
	Public Sub FindA1(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef th1 As Single, ByRef problem As Short)

		Dim p, sk, s As Single
 
		' A zero side, p = a, or a negative radicand (sides that break the triangle inequality)
		' returns problem = 1 and leaves th1 unchanged.
		If a * b * c = 0 Then
			problem = 1
			Exit Sub
		End If
		p = (a + b + c) / 2
		s = p * (p - a)

		If s = 0 Then
			problem = 1
			Exit Sub
		End If

		sk = (p - b) * (p - c) / s
		If sk < 0 Then
			problem = 1
			Exit Sub
		End If

		th1 = FnArcTan(System.Math.Sqrt(sk)) * 2

	End Sub

	''' <summary>
	''' Draws a fan of triangles around a fixed corner. For each call the sides are d1 from (x0, y0)
	''' to (x2, y2), d2 from (x0, y0) to the new apex, and D3 from the apex to (x2, y2). The apex is
	''' found by turning the direction toward (x2, y2) by the angle opposite D3. The apex then
	''' becomes the next call's (x0, y0), so each triangle shares a side with the previous one.
	''' </summary>
	Public Sub Energeia1(ByRef coun As Single, ByRef d1 As Single, ByRef d2 As Single, ByRef D3 As Single, ByRef problem As Short)

		Dim thita, th1 As Single
		' Static, so these survive between calls. (x2, y2) is set only on the first call to (d1,
		' 0) and stays there; (x0, y0) moves to each new apex.
		Static x0, y0 As Single
		Dim x1, y1 As Single
		Static x2, y2 As Single
		Dim pp1 As Single = 0
		Dim pp2 As Single = 0

		' StartConvert passes 2 for the first data triplet, because the header line already made
		' its counter 1. This starts the fan at the origin and draws the base side once.
		If coun = 2 Then
			x0 = 0
			y0 = 0
			x2 = d1
			y2 = 0
		End If
        If coun = 2 Then Call dxfLINE(x0, y0, pp1, x2, y2, pp2)
        ' When FindA1 fails, the sub leaves before drawing. Because problem is not cleared, a
        ' caller that keeps passing the same flag gets an early return on every later call too.
        Call FindA1(D3, d2, d1, th1, problem)
		If problem = 1 Then Exit Sub
		Call FindRealAngle(x2, y2, x0, y0, thita)
		thita = thita + th1
		x1 = x0 + fnCos(thita) * d2
		y1 = y0 + fnSin(thita) * d2

        Call dxfLINE(x0, y0, pp1, x1, y1, pp2)
		Call dxfLINE(x1, y1, pp1, x2, y2, pp2)

		x0 = x1
		y0 = y1

	End Sub

    ''' <summary>
    ''' Joins each pair of n equally spaced points on a circle of radius r, drawing n(n−1)/2 chords.
    ''' For example, n = 4 draws the 4 sides and 2 diagonals of a square. The inner loop starts at k
    ''' + 1, so no chord is drawn twice.
    ''' </summary>
    Public Sub Energeia2(ByRef r As Single, ByRef n As Single)

        Dim k, m As Single
        Dim th1, th2 As Single

        Dim pp1 As Single = 0
        Dim pp2 As Single = 0

        For k = 0 To n - 2
            th1 = 2 * pi * k / n
            For m = k + 1 To n - 1
                th2 = 2 * pi * m / n

                Call dxfLINE(r * System.Math.Cos(th1), r * System.Math.Sin(th1), pp1, r * System.Math.Cos(th2), r * System.Math.Sin(th2), pp2)

            Next m
        Next k


    End Sub

''' <summary>
''' Draws a wave of 20 oscillations whose amplitude grows with fnr1(th). Each sample is rotated by
''' ang, which sweeps one full turn as th runs from step1 to sz·π. The y part is scaled by e. The
''' result is mapped to 4·(1 + x), 2·(1 + y), and consecutive samples are joined. With akr =
''' 400/input as StartConvert passes it, step1 = π/input.
''' </summary>
Public Sub Energeia3(ByRef e As Single, ByRef sz As Single, ByRef akr As Single)

	Dim t, th, x, y, tx, ty, cosa, sina As Single
	Dim ang, xold, yold As Single
	Dim step1, count As Single
	Dim pp As Single

	t = sz * pi
	step1 = akr * pi / 400
	count = 1

    Dim p1 As Single = 1

    For th = step1 To t Step step1

        ang = 2 * pi * th / t
        tx = fnr1(th) * System.Math.Cos(20 * ang)
		ty = fnr1(th) * e * System.Math.Sin(20 * ang)
		cosa = System.Math.Cos(ang)
		sina = System.Math.Sin(ang)
		x = tx * cosa - ty * sina
		y = tx * sina + ty * cosa
		' The first sample only seeds xold and yold, so no line starts from the unset previous
		' point.
		If th <> step1 Then Call dxfLINE(xold, yold, pp, 8 * (count / 2 * (1 + x)), 8 * p1 / 4 * (1 + y), pp)

		xold = 8 * (count / 2 * (1 + x))
        yold = 8 * p1 / 4 * (1 + y)


    Next th

End Sub
    ''' <summary>
    ''' Draws polys nested n-gons, starting from (0, −r). After each polygon, the next start point
    ''' is taken at fraction D along the last edge, from its final vertex back toward the first.
    ''' Each new polygon is therefore smaller and turned, giving the familiar whirl pattern.
    ''' StartConvert limits D to at most 1.
    ''' </summary>
    Public Sub Energeia4(ByRef n As Single, ByRef D As Single, ByRef polys As Single, ByRef r As Single)

        Dim count As Single
        Dim x0, y0, x1, y1 As Single

        x0 = 0 : y0 = -r

        count = 0
        Do While count < polys

            Call polygon(n, count, D, polys, x0, y0, x1, y1)

            ' polygon hands back (x0, y0) as the final vertex and (x1, y1) as the vertex it closes
            ' on, so this interpolates along the closing edge.
            x0 = x0 + D * (x1 - x0)
            y0 = y0 + D * (y1 - y0)

            count = count + 1
        Loop

    End Sub

	''' <summary>
	''' Draws n edges by repeatedly rotating the current vertex by 2π/n clockwise about the origin.
	''' Because x0, y0, x1 and y1 are ByRef, the caller's values change. On return, x0/y0 hold the
	''' last vertex and x1/y1 the vertex that closes the polygon.
	''' </summary>
	Public Sub polygon(ByRef n As Single, ByRef count As Single, ByRef D As Single, ByRef polys As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single)

		Dim lp, adv As Single
		Dim pp As Single

		pp = 0
		lp = 2 * pi / n

		adv = n
		Do 
			x1 = x0 * System.Math.Cos(lp) + y0 * System.Math.Sin(lp)
			y1 = y0 * System.Math.Cos(lp) - x0 * System.Math.Sin(lp)
			Call dxfLINE(x0, y0, pp, x1, y1, pp)

			adv = adv - 1

			If adv = 0 Then Exit Do
			x0 = x1
			y0 = y1

		Loop 

	End Sub


    ''' <summary>
    ''' Traces the fnx/fny spiral from θ = 0 in steps of akr·π/270, joining each point to the
    ''' previous one. The loop ends one step past akr·π, so about 271 segments are drawn. MCoeff
    ''' scales both axes.
    ''' </summary>
    Public Sub Polar1(ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single = 0
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0

        Delt = akr * pi / 270
        I = 0
        x1 = MCoeff * fnx(I)
        y1 = MCoeff * fny(I)

        ' The end bound includes an extra Delt, so the last sample lands at or just past akr·π
        ' despite Single rounding in the step sum.
        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx(I)
            y2 = MCoeff * fny(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme as Polar1 for the fnr3 curve, with akr·π/100 per step, about 101
    ''' segments.
    ''' </summary>
    Public Sub Polar2(ByRef akr As Single, ByRef MCoeff As Single)

        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 100
        I = 0
        x1 = MCoeff * fnx3(I)
        y1 = MCoeff * fny3(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx3(I)
            y2 = MCoeff * fny3(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr4 curve with 350 steps per akr·π.
    ''' </summary>
    Public Sub Polar3(ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 350
        I = 0
        x1 = MCoeff * fnx4(I)
        y1 = MCoeff * fny4(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx4(I)
            y2 = MCoeff * fny4(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr5 curve with 300 steps per akr·π.
    ''' </summary>
    Public Sub Polar4(ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 300
        I = 0
        x1 = MCoeff * fnx5(I)
        y1 = MCoeff * fny5(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx5(I)
            y2 = MCoeff * fny5(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr6 curve with 100 steps per akr·π.
    ''' </summary>
    Public Sub Polar5(ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 100
        I = 0
        x1 = MCoeff * fnx6(I)
        y1 = MCoeff * fny6(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx6(I)
            y2 = MCoeff * fny6(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr7 curve with 300 steps per akr·π.
    ''' </summary>
    Public Sub Polar6(ByRef akr As Single, ByRef MCoeff As Single)

        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 300
        I = 0
        x1 = MCoeff * fnx7(I)
        y1 = MCoeff * fny7(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx7(I)
            y2 = MCoeff * fny7(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr8 curve with 150 steps per akr·π.
    ''' </summary>
    Public Sub Polar7(ByRef akr As Single, ByRef MCoeff As Single)

        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 150
        I = 0
        x1 = MCoeff * fnx8(I)
        y1 = MCoeff * fny8(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx8(I)
            y2 = MCoeff * fny8(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Same tracing scheme for the fnr9 curve with 300 steps per akr·π.
    ''' </summary>
    Public Sub Polar8(ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 300
        I = 0
        x1 = MCoeff * fnx9(I)
        y1 = MCoeff * fny9(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx9(I)
            y2 = MCoeff * fny9(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub
    ''' <summary>
    ''' Same tracing scheme for the fnr10 curve with 150 steps per akr·π.
    ''' </summary>
    Public Sub Polar9(ByRef akr As Single, ByRef MCoeff As Single)

        Dim pp As Single
        Dim I, Delt, x1, y1, x2, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        Delt = akr * pi / 150
        I = 0
        x1 = MCoeff * fnx10(I)
        y1 = MCoeff * fny10(I)

        For I = Delt To akr * pi + Delt Step Delt

            x2 = MCoeff * fnx10(I)
            y2 = MCoeff * fny10(I)
            Call dxfLINE(x1, y1, pp, x2, y2, pp1)
            x1 = x2
            y1 = y2

        Next I

    End Sub

    ''' <summary>
    ''' Draws one of ten parametric curves chosen by n (1 to 10). Each branch samples from 0 to
    ''' akr·π plus one step, with step akr·π/200. In every branch, x1 and x2 hold the previous
    ''' point's x and y, while y1 and y2 hold the current point's x and y. Any other n draws
    ''' nothing.
    ''' </summary>
    Public Sub Energeia6(ByRef n As Single, ByRef akr As Single, ByRef MCoeff As Single)


        Dim pp As Single
        Dim Delt, x1, x2, y1, y2 As Single
        Dim pp1 As Single = 0
        pp = 0

        If n = 1 Then

            Dim Lim As String

            ' The step is kept in a String and read back with CDbl in the loop bounds.
            ' StartConvert passes akr = 200/input, so the step is π/input and about 201 segments
            ' are drawn.
            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * System.Math.Sin(Delt)
            x2 = MCoeff * (System.Math.Pow(System.Math.Cos(Delt), 2) / (2 - System.Math.Cos(Delt)))
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Sin(Delt)
                y2 = MCoeff * (System.Math.Pow(System.Math.Cos(Delt), 2) / (2 - System.Math.Cos(Delt)))
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub
        End If

        If n = 2 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * System.Math.Pow(System.Math.Cos(Delt), 2) * (System.Math.Cos(Delt) + System.Math.Cos(2 * Delt))
            x2 = MCoeff * System.Math.Pow(System.Math.Sin(Delt), 2) * (System.Math.Sin(Delt) + System.Math.Sin(2 * Delt))
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Pow(System.Math.Cos(Delt), 2) * (System.Math.Cos(Delt) + System.Math.Cos(2 * Delt))
                y2 = MCoeff * System.Math.Pow(System.Math.Sin(Delt), 2) * (System.Math.Sin(Delt) + System.Math.Sin(2 * Delt))
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub
        End If

        If n = 3 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            ' Circle involute: x = cos θ − θ sin θ, y = sin θ + θ cos θ, so the curve unwinds from
            ' (MCoeff, 0) and its distance from the origin grows with θ.
            x1 = MCoeff * (System.Math.Cos(Delt) - Delt * System.Math.Sin(Delt))
            x2 = MCoeff * (System.Math.Sin(Delt) + Delt * System.Math.Cos(Delt))
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * (System.Math.Cos(Delt) - Delt * System.Math.Sin(Delt))
                y2 = MCoeff * (System.Math.Sin(Delt) + Delt * System.Math.Cos(Delt))
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 4 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * (System.Math.Cos(Delt) + 0.3 * System.Math.Cos(8 * Delt))
            x2 = MCoeff * (System.Math.Sin(Delt) + 0.3 * System.Math.Sin(7 * Delt))
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * (System.Math.Cos(Delt) + 0.3 * System.Math.Cos(8 * Delt))
                y2 = MCoeff * (System.Math.Sin(Delt) + 0.3 * System.Math.Sin(7 * Delt))
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 5 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * (System.Math.Cos(Delt) + 0.3 * System.Math.Cos(8 * Delt))
            x2 = MCoeff * (System.Math.Sin(Delt))
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * (System.Math.Cos(Delt) + 0.3 * System.Math.Cos(8 * Delt))
                y2 = MCoeff * (System.Math.Sin(Delt))
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub
        End If

        If n = 6 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            ' Both coordinates share the cos 5θ factor, so this is the polar rose r = MCoeff·cos
            ' 5θ.
            x1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(5 * Delt)
            x2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(5 * Delt)
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(5 * Delt)
                y2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(5 * Delt)
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 7 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            ' x = θ − cos θ and y = θ·sin θ grow without bound, which is why StartConvert divides
            ' MCoeff by 10 for this curve and for the involute (n = 3).
            x1 = MCoeff * (Delt - System.Math.Cos(Delt))
            x2 = MCoeff * Delt * System.Math.Sin(Delt)
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * (Delt - System.Math.Cos(Delt))
                y2 = MCoeff * Delt * System.Math.Sin(Delt)
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 8 Then

            Dim Lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * System.Math.Cos(Delt) * System.Math.Pow(System.Math.Cos(3 * Delt), 3)
            x2 = MCoeff * System.Math.Sin(Delt) * System.Math.Sin(2 * Delt)
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Cos(Delt) * System.Math.Pow(System.Math.Cos(3 * Delt), 3)
                y2 = MCoeff * System.Math.Sin(Delt) * System.Math.Sin(2 * Delt)
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 9 Then

            Dim lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(2 * Delt)
            x2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(3 * Delt)
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(2 * Delt)
                y2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(3 * Delt)
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt
            Exit Sub

        End If

        If n = 10 Then

            Dim lim As String

            Lim = akr * pi / 200
            Delt = 0
            x1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(Delt / 2)
            x2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(3 * Delt)
            For Delt = 0 To akr * pi + CDbl(Lim) Step CDbl(Lim)
                y1 = MCoeff * System.Math.Cos(Delt) * System.Math.Cos(Delt / 2)
                y2 = MCoeff * System.Math.Sin(Delt) * System.Math.Cos(3 * Delt)
                Call dxfLINE(x1, x2, pp1, y1, y2, pp)
                x1 = y1
                x2 = y2
            Next Delt

        End If

    End Sub

    ''' <summary>
    ''' Draws x = c1·cos θ·sin θ (that is, c1/2·sin 2θ) against y = c2·cos(θ + psi)·sin(nθ + psi)
    ''' for θ from 0 to 2π plus one step. The step is n·π/NoOfPoints, so the segment count is about
    ''' 2·NoOfPoints/n. For example, n = 2 and NoOfPoints = 100 give a step of π/50 and about 100
    ''' segments.
    ''' </summary>
    Public Sub Energeia7(ByRef n As Single, ByRef NoOfPoints As Single, ByRef c1 As Single, ByRef c2 As Single, ByRef psi As Single)


        Dim pp As Single
        Dim Delt, x1, x2, y1, y2 As Single
        Dim Lim As String
        Dim pp1 As Single = 0
        pp = 0

        Lim = n * pi / NoOfPoints
        Delt = 0
        x1 = System.Math.Cos(Delt) * c1 * System.Math.Sin(Delt)
        x2 = System.Math.Cos(Delt + psi) * c2 * System.Math.Sin(n * Delt + psi)
        For Delt = 0 To 2 * pi + CDbl(Lim) Step CDbl(Lim)
            y1 = System.Math.Cos(Delt) * c1 * System.Math.Sin(Delt)
            y2 = System.Math.Cos(Delt + psi) * c2 * System.Math.Sin(n * Delt + psi)

            Call dxfLINE(x1, x2, pp1, y1, y2, pp)
            x1 = y1
            x2 = y2
        Next Delt

    End Sub

    ''' <summary>
    ''' Epitrochoid with rolling radius r1, fixed radius M·r1 and pen distance l·r1: x =
    ''' (1+M)·r1·cos t − l·r1·cos((1+M)·t), and y likewise with sin. t runs from 0 to Limit·π plus
    ''' one step of Limit·π/NoOfPoints. With l = 1 the pen is on the rim, giving an epicycloid.
    ''' </summary>
    Public Sub EpiCycl(ByRef r1 As Single, ByRef M As Single, ByRef l As Single, ByRef Limit As Single, ByRef NoOfPoints As Single)

        Dim lim As String
        Dim pp1 As Single = 0
        Dim pp2 As Single = 0
        Dim Delt, x1, y1, x2, y2 As Single

        lim = Limit * pi / NoOfPoints
        Delt = 0
        x1 = (r1 + M * r1) * System.Math.Cos(Delt) - l * r1 * System.Math.Cos((r1 + M * r1) * (Delt / (r1)))
        y1 = (r1 + M * r1) * System.Math.Sin(Delt) - l * r1 * System.Math.Sin((r1 + M * r1) * (Delt / (r1)))

        For Delt = 0 To Limit * pi + CDbl(lim) Step CDbl(lim)
            x2 = (r1 + M * r1) * System.Math.Cos(Delt) - l * r1 * System.Math.Cos((r1 + M * r1) * (Delt / (r1)))
            y2 = (r1 + M * r1) * System.Math.Sin(Delt) - l * r1 * System.Math.Sin((r1 + M * r1) * (Delt / (r1)))

            Call dxfLINE(x1, y1, pp1, x2, y2, pp2)

            x1 = x2
            y1 = y2

        Next Delt


    End Sub


    ''' <summary>
    ''' Hypotrochoid with fixed radius M·r1 and rolling radius r1: x = (M−1)·r1·cos t +
    ''' l·r1·cos((M−1)·t), y = (M−1)·r1·sin t − l·r1·sin((M−1)·t). It uses the same sampling as
    ''' EpiCycl. r1 must be nonzero because t is divided by it, and StartConvert rejects a zero
    ''' value.
    ''' </summary>
    Public Sub HypoCycl(ByRef r1 As Single, ByRef M As Single, ByRef l As Single, ByRef Limit As Single, ByRef NoOfPoints As Single)

        Dim lim As String
        Dim pp1 As Single = 0
        Dim pp2 As Single = 0
        Dim Delt, x1, y1, x2, y2 As Single

        lim = Limit * pi / NoOfPoints
        Delt = 0
        x1 = (M * r1 - r1) * System.Math.Cos(Delt) + l * r1 * System.Math.Cos((M * r1 - r1) * (Delt / r1))
        y1 = (M * r1 - r1) * System.Math.Sin(Delt) - l * r1 * System.Math.Sin((M * r1 - r1) * (Delt / r1))


        For Delt = 0 To Limit * pi + CDbl(lim) Step CDbl(lim)
            x2 = (M * r1 - r1) * System.Math.Cos(Delt) + l * r1 * System.Math.Cos((M * r1 - r1) * (Delt / r1))
            y2 = (M * r1 - r1) * System.Math.Sin(Delt) - l * r1 * System.Math.Sin((M * r1 - r1) * (Delt / r1))


            Call dxfLINE(x1, y1, pp1, x2, y2, pp2)
            x1 = x2
            y1 = y2

        Next Delt

    End Sub
    ''' <summary>
    ''' Draws a triangle from three sides (Trig 1), two sides and the included angle (Trig 2), or a
    ''' side between two angles (Trig 3). Modes 2 and 3 turn their input into three sides and jump
    ''' to label 1, the side-side-side path. d1, d2 and D3 are ByRef, so the caller sees the derived
    ''' sides. Angles are in degrees. problem = 1 means no triangle was drawn.
    ''' </summary>
    Public Sub SolveTriangle(ByRef Trig As Single, ByRef d1 As Single, ByRef d2 As Single, ByRef D3 As Single, ByRef problem As Short)

        Dim x0, y0, x1, y1, x2, y2, th1 As Single
        Dim pp1, pp2 As Single

        problem = 0


        If Trig = 1 Then

            If (d1 < 0 Or d2 < 0 Or D3 < 0) Then problem = 1 : Exit Sub


1:
            ' Angle opposite d2, between sides D3 and d1. The base d1 lies on the x axis from the
            ' origin, and the third corner is placed at that angle, at distance D3 from the
            ' origin.
            Call FindA1(d2, D3, d1, th1, problem)
            If problem = 1 Then GoTo 2


            x0 = 0
            y0 = 0
            pp1 = 0
            x2 = d1
            y2 = 0
            pp2 = 0

            Call dxfLINE(x0, y0, pp1, x2, y2, pp2)

            x1 = x0 + fnCos(th1) * D3
            y1 = y0 + fnSin(th1) * D3

            Call dxfLINE(x2, y2, pp2, x1, y1, pp1)
            Call dxfLINE(x1, y1, pp2, x0, y0, pp1)

            Exit Sub

        End If

        If Trig = 2 Then
            Dim t As Single
            ' Law of cosines gives the square of the side opposite the given angle d2. For
            ' example, d1 = 3, D3 = 4 and angle 90 give t = 25, a side of 5. After the square
            ' root, Swap is applied to d2 and D3 before the side-side-side path runs. The
            ' negative-side check is skipped on this path.
            t = d1 ^ 2 + D3 ^ 2 - 2 * d1 * D3 * fnCos(d2)

            If t < 0 Then problem = 1 : Exit Sub

            d2 = System.Math.Sqrt(t)
            Swap(d2, D3)
            GoTo 1

        End If

        If Trig = 3 Then

            Dim a1, a2, a3, a3_, h As Single

            a2 = d2
            a3 = D3

            a1 = d1
            ' The third angle is 180 minus the two given angles. A zero sine (a degenerate angle
            ' of 0 or 180) is rejected, since it is used as a divisor.
            a3_ = 180 - a1 - a3

            If fnSin(a1) = 0 Or fnSin(a3_) = 0 Then problem = 1 : Exit Sub

            ' Law of sines: d2 = a2·sin a1 / sin a3_ is the side opposite a1 when a2 lies opposite
            ' a3_. D3 then follows from the same ratio for angle a3, and a2 becomes the base d1.
            h = fnSin(a3_) / fnSin(a1)
            d2 = a2 / h

            D3 = d2 * fnSin(a3) / fnSin(a1)
            d1 = a2
            GoTo 1

        End If

2:
    End Sub


    ''' <summary>
    ''' Draws the rectangle with corners (x1, y1) and (x2, y2) as four LINE entities. z1 is the
    ''' start elevation and z2 the end elevation of each edge, in the order left, top, right, bottom
    ''' when x1 &lt; x2 and y1 &lt; y2.
    ''' </summary>
    Public Sub DxfBoxLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)

		Call dxfLINE(x1, y1, z1, x1, y2, z2)
		Call dxfLINE(x1, y2, z1, x2, y2, z2)
		Call dxfLINE(x2, y2, z1, x2, y1, z2)
		Call dxfLINE(x2, y1, z1, x1, y1, z2)

	End Sub

	''' <summary>
	''' Draws vertical hatch lines spaced Hdist apart from x1 + Hdist onward. Vdist works out to
	''' Hdist again. For a width of 10 and Hdist 3, Vnumber = 3.33, so lines fall at x1 + 3, 6 and
	''' 9. When the width is an exact multiple of Hdist, the last line lies on the right edge.
	''' </summary>
	Public Sub DxfVHatchBox(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Hdist As Single)

		Dim Vnumber, k As Single
		Dim Vdist As Single
		Vnumber = (x2 - x1) / (Hdist)
		Vdist = (x2 - x1) / Vnumber

		For k = 1 To Vnumber
            Call dxfLINE(x1 + (k) * (Vdist), y1, z1, x1 + (k) * (Vdist), y2, z2)

		Next k


	End Sub

    ''' <summary>
    ''' Draws a line chart (type 1), bar chart (type 2) or pie chart (type 3) from data read on file
    ''' 1. The data are: type, text height, base value, tick step (for pies: total and a setting
    ''' passed to strogilS), then four text lines (title, subtitle, x-axis title, y-axis title),
    ''' then the item count and, per item, a value followed by a label line. Okdone is set to 1 only
    ''' when drawing reaches the end.
    ''' </summary>
    Public Sub GraphMaster(ByRef Okdone As Short)

        Dim vdefosh() As Single
        Dim aby() As String
        Dim d1 As Single = 1.5
        Dim vscaleCoeff As Single = 1
        Dim scaleCoeff As Single = 1
        Dim linecount As Single = 4
        Dim aky(linecount) As String
        Dim x, txht, baseval, descrpos, maxll, tdh, dx, jogrosta, vjogros, numwid, sums, ksgrs, tms, total As Single
        Dim obcoeff, vlabels, d2, z, cnt As Single
        Dim tminvdef, tmaxvdef, b1, b2, topval, vrange, vunit, sdx As Single
        Dim xold, yold, ybase, tx, ty, tx2, ty2, xmid, ymid, d3, titht, vv, k As Single
        Dim barend, bx1, bx2, hdist, crad, sxpdxia, syipsilia As Single
        Dim linbox, rad, rin, rout, lblx, gap, angsum, slice, px, py, ex, ey, lx, lim As Single
        Dim style, itxt, vending As String
        Dim fnum As Short


        ' Any runtime error jumps to label 2, which sets Latos and resumes at the next statement.
        ' StartConvert therefore checks both Okdone and Latos.
        On Error GoTo 2

        Okdone = 0

        d2 = 0
        z = 0
        style = "STANDARD"
        obcoeff = 1.2
        fnum = 1
        dx = 0

        Input(fnum, x)
        vlabels = 1
        Input(fnum, txht)
        Input(fnum, baseval)
        Input(fnum, descrpos)


        ' For pies, baseval is the total the shares are scaled to (0 becomes 100) and the
        ' tick-step slot is truncated into tdh, with 0 or values above 8 replaced by 2.
        If x = 3 Then
            maxll = baseval
            tdh = Int(descrpos)
            If maxll = 0 Then maxll = 100
            If tdh > 8 Or tdh = 0 Then tdh = 2

        End If

        For cnt = 1 To linecount - 1

            aky(cnt) = (LineInput(fnum))
            Call dejikena(aky(cnt))

            ' dx tracks the longest of the first three text lines; it later sets the minimum chart
            ' width.
            If Len(aky(cnt)) > dx Then dx = Len(aky(cnt))

        Next cnt

        aky(linecount) = (LineInput(fnum))
        Call dejikena(aky(linecount))

        Input(fnum, total)
        If total = 0 Then Exit Sub

        dx = dx * txht / 2
        jogrosta = Len(aky(linecount)) * txht

        ReDim vdefosh(total)

        If vlabels = 1 Then ReDim aby(total)

        numwid = 0
        vjogros = 0
        sums = 0

        For cnt = 1 To total

            Input(fnum, vdefosh(cnt))
            ' A pie value of zero or less stops the chart without drawing; Okdone stays 0.
            If x = 3 And vdefosh(cnt) <= 0 Then Exit Sub
            sums = sums + vdefosh(cnt)

            If vlabels = 1 Then

                aby(cnt) = LineInput(fnum)
                Call dejikena(aby(cnt))
                If vjogros < Len(aby(cnt)) Then vjogros = Len(aby(cnt))

            End If
        Next cnt

        If x = 3 Then

            ' Rescales pie values so they add up to maxll. Each share is taken from what is left
            ' of ksgrs in proportion to what is left of sums, so whatever strogilS does to an
            ' earlier share is carried into the later ones. For the last item, sums equals its own
            ' value, so it starts from the whole remainder.
            ksgrs = maxll
            For cnt = 1 To total

                tms = ksgrs * vdefosh(cnt) / sums
                sums = sums - vdefosh(cnt)
                Call strogilS(tms, tdh)
                vdefosh(cnt) = tms
                ksgrs = ksgrs - tms

            Next cnt

        End If

        tminvdef = vdefosh(1)
        tmaxvdef = vdefosh(1)

        For cnt = 1 To total

            If vdefosh(cnt) > tmaxvdef Then tmaxvdef = vdefosh(cnt)
            If vdefosh(cnt) < tminvdef Then tminvdef = vdefosh(cnt)

        Next cnt

        If x = 1 Or x = 2 Then


            ' A bar or line chart whose values are all equal has no vertical range and is not
            ' drawn. The bottom of the scale is lowered to baseval when the data lie above it.
            If tminvdef = tmaxvdef Then Exit Sub
            If tminvdef > baseval Then tminvdef = baseval

            ' Each item takes (d1 + 1) = 2.5 text heights, plus 1.5 at the start. For 4 items and
            ' a text height of 1, b1 = 11.5. scaleCoeff grows by whole steps until b1 is at least
            ' twice dx, that is, the longest title's length times the text height.
            b1 = (total * (d1 + 1) + d1) * txht * scaleCoeff

            If b1 < (dx * 2) Then
                Do While b1 < (dx * 2)
                    scaleCoeff = scaleCoeff + 1
                    b1 = (total * (d1 + 1) + d1) * txht * scaleCoeff
                Loop
            End If

            b2 = b1 * vscaleCoeff

            ' The plot height starts equal to the width but is made at least as long as the y-axis
            ' title, which is written vertically.
            If b2 < jogrosta Then b2 = jogrosta

            ' Rounds the top of the scale up to a whole number of ticks above the minimum. For min
            ' 0, max 23 and step 5: Int(23/5) = 4 gives 20, which is below 23, so the top becomes
            ' 25.
            topval = Int((tmaxvdef - tminvdef) / descrpos)
            topval = tminvdef + (topval * descrpos)

            If topval < tmaxvdef Then
                topval = topval + descrpos
                tmaxvdef = topval
            End If

            vrange = tmaxvdef - tminvdef
            ' vunit is data units per drawing unit; sdx, its inverse, is the height of one data
            ' unit. When the minimum is not zero, the frame starts one data unit below the axis so
            ' the lowest bar stays visible.
            vunit = vrange / b2

            If vunit = 0 Then Exit Sub

            sdx = 1 / vunit
            xold = 0
            yold = 0

            If tminvdef = 0 Then
                ybase = 0
            Else
                ybase = -sdx
            End If

            tx = 0
            ty = ybase
            tx2 = b1
            ty2 = b2 + sdx
            ymid = ty + (ty2 - ty) / 2
            xmid = tx + (tx2 - tx) / 2

            Call DxfBoxLine(tx, ty, d2, tx2, ty2, z)
            d3 = 0

            titht = txht * 2

            If (aky(1) = vbNullString) = False Then
                itxt = aky(1)
                tx = 0
                ty = b2 + sdx + 2.4 * titht
                Call dxfTEXT(tx, ty, d2, titht, d3, style, itxt)
            End If

            If (aky(2) = vbNullString) = False Then
                itxt = aky(2)
                tx = 0
                ty = b2 + sdx + 0.7 * titht
                Call dxfTEXT(tx, ty, d2, titht, d3, style, itxt)
            End If

            numwid = Len(Str(topval)) + 2

            ' One tick and right-aligned label per step. k converts a value to height: with min 0,
            ' top 25 and b2 11.5, a value of 10 lies at 10/(25/11.5) ≈ 4.6. Label widths use
            ' txht/obcoeff per character.
            For vv = tminvdef To tmaxvdef Step descrpos

                k = (vv - tminvdef) / vunit
                vending = Str(vv)
                vending = Space(numwid - Len(vending)) & vending
                itxt = vending
                d3 = 0
                tx = -((Len(vending) + 2) * txht / obcoeff)
                ty = k - txht / 2
                Call dxfTEXT(tx, ty, d2, txht, d3, style, itxt)
                tx = 0
                tx2 = -txht / obcoeff
                ty = k
                ty2 = k
                Call dxfLINE(tx, ty, d2, tx2, ty2, z)
            Next vv

            xold = 0
            hdist = txht * scaleCoeff / 20

            For cnt = 1 To total

                ' Each slot is 2.5 scaled text heights wide, and its bar fills the last scaled
                ' text height. With a text height and scale of 1, bar 1 spans 1.5–2.5 and bar 2
                ' spans 4–5.
                barend = xold + (d1 + 1) * txht * scaleCoeff
                k = (vdefosh(cnt) - tminvdef) / vunit
                bx1 = barend - txht * scaleCoeff
                bx2 = barend

                ' The line chart marks each value with a small circle at the bar's centre. From
                ' the second item on, it joins that point to the previous one, kept in sxpdxia and
                ' syipsilia.
                If x = 1 Then

                    tx = bx1 + (bx2 - bx1) / 2
                    tx2 = sxpdxia
                    ty = k
                    ty2 = syipsilia

                    If cnt <> 1 Then Call dxfLINE(tx, ty, d2, tx2, ty2, z)

                    crad = 0.5 * txht / obcoeff

                    Call dxfCIRCLE(tx, ty, d2, crad)

                    sxpdxia = tx
                    syipsilia = ty

                Else

                    ' Bars run from the base to the value height and are hatched with 20 lines per
                    ' bar width, since hdist is one twentieth of the bar width.
                    Call DxfBoxLine(bx1, ybase, d2, bx2, k, z)
                    Call DxfVHatchBox(bx1, ybase, d2, bx2, k, z, hdist)

                End If

                If vlabels = 1 Then

                    vending = aby(cnt)
                    ' Item labels are left-padded to the longest label and rotated 90°, so their
                    ' ends line up just below the base with a short tick above them.
                    vending = Space(vjogros - Len(vending)) & vending
                    itxt = vending
                    d3 = 90
                    tx = bx1 + txht / 2 + (bx2 - bx1) / 2
                    ty = ybase - (Len(vending) + 2) * txht / obcoeff
                    Call dxfTEXT(tx, ty, d2, txht, d3, style, itxt)
                    tx = bx1 + (bx2 - bx1) / 2
                    tx2 = tx
                    ty = ybase
                    ty2 = ybase - txht / obcoeff
                    Call dxfLINE(tx, ty, d2, tx2, ty2, z)

                End If

                xold = barend
                yold = k

            Next cnt

            If (aky(3) = vbNullString) = False Then

                itxt = aky(3)
                d3 = 0
                tx = xmid - Len(itxt) * txht / obcoeff / 2

                If vlabels = 1 Then
                    ty = ybase - (vjogros + 3) * txht / obcoeff - txht
                Else
                    ty = ybase - txht / obcoeff - txht
                End If

                Call dxfTEXT(tx, ty, d2, txht, d3, style, itxt)
            End If


            If (aky(4) = vbNullString) = False Then

                itxt = aky(4)
                d3 = 90
                tx = -(numwid + 1) * txht / obcoeff - txht / 2
                ty = ymid - Len(itxt) * txht / obcoeff / 2
                Call dxfTEXT(tx, ty, d2, txht, d3, style, itxt)
            End If

        ElseIf x = 3 Then

            ' Makes the radius large enough that the smallest slice's arc, 2π·rad·min/maxll, is at
            ' least one text height, and never less than 10 text heights.
            linbox = (maxll * txht / (tminvdef * 2 * pi))

            rad = 10 * txht

            If rad < linbox Then rad = linbox

            ' rin and rout bound the short radial leader drawn at each slice's middle angle. lblx
            ' is the x distance where the horizontal part of the leader ends, on the side the
            ' leader points to.
            rin = rad + rad / 15
            rout = rad + rad / 5
            lblx = 1.4 * rad
            gap = 2
            angsum = 0
            d3 = 0
            titht = txht * 2

            If (aky(1) = vbNullString) = False Then

                itxt = aky(1)
                tx = -(Len(itxt) * titht / obcoeff) / 2
                ty = lblx + txht + 2.4 * titht

                Call dxfTEXT(tx, ty, d2, titht, d3, style, itxt)

            End If

            If (aky(2) = vbNullString) = False Then

                itxt = aky(2)
                tx = -(Len(itxt) * titht / obcoeff) / 2
                ty = lblx + txht + 0.7 * titht

                Call dxfTEXT(tx, ty, d2, titht, d3, style, itxt)

            End If

            xold = 0
            yold = 0
            Call dxfCIRCLE(xold, yold, d2, rad)

            If total > 1 Then

                lim = xold + rad

                Call dxfLINE(xold, yold, d2, lim, yold, z)

            End If

            For cnt = 1 To total

                ' Slices are in degrees: the value's fraction of maxll times 360. angsum is the
                ' running end angle, and a radius line is drawn at each slice end. When there is
                ' more than one item, one extra radius is drawn at angle 0.
                slice = 360 * vdefosh(cnt) / maxll

                angsum = angsum + slice

                px = xold + rad * FnCos(angsum)
                py = yold + rad * FnSin(angsum)

                Call dxfLINE(xold, yold, d2, px, py, z)
                px = xold + rin * FnCos(angsum - slice / 2)
                py = yold + rin * FnSin(angsum - slice / 2)
                ex = xold + rout * FnCos(angsum - slice / 2)
                ey = yold + rout * FnSin(angsum - slice / 2)
                Call dxfLINE(px, py, d2, ex, ey, z)

                If ex < xold Then
                    lx = -lblx
                Else
                    lx = lblx
                End If

                Call dxfLINE(ex, ey, d2, lx, ey, z)

                d3 = 0
                itxt = vbNullString

                If vlabels = 1 Then
                    itxt = aby(cnt) & " "
                End If

                itxt = itxt & Str(vdefosh(cnt))

                If maxll = 100 Then
                    itxt = itxt & "%"
                End If

                ' Labels on the left side are shifted left by their own estimated length plus the
                ' gap, so they end near the leader; labels on the right start a gap after it.
                If lx = -lblx Then
                    lx = lx - (Len(itxt) + gap) * txht / obcoeff
                Else
                    lx = lx + gap * txht / obcoeff
                End If

                Call dxfTEXT(lx, ey, d2, txht, d3, style, itxt)
            Next cnt

        End If

        Okdone = 1
        vending = vbNullString
        Exit Sub
2:
        Latos = 1
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes one DXF group: the code line, then the value. Values under 1 in size get a fixed
    ''' 7-decimal format, which is then passed through AllagiCha with "," and "."; other values go
    ''' through Fnst0. Str gives positive codes a leading space, so code 10 is written as "  10".
    ''' </summary>
    Public Sub DxfNb(ByRef nb As Short, ByRef X As Single)

        PrintLine(fl, " " & Str(nb))
        If Math.Abs(X) < 1 Then
            Dim y As String = VB6.Format(X, "###0.0000000")
            Call AllagiCha(y, ",", ".")
            PrintLine(fl, y)
        Else
            PrintLine(fl, Fnst0(X))
        End If

    End Sub

    ''' <summary>
    ''' POINT entity at one 10/20/30 location, with the usual layer and colour groups.
    ''' </summary>
    Public Sub dxfPOINT(ByRef X As Single, ByRef Y As Single, ByRef z As Single)

		PrintLine(fl, "  0")
		PrintLine(fl, "POINT")
		Call dxfLayColor()
		Call DXfxyz1(X, Y, z)

	End Sub

	''' <summary>
	''' Writes x and y as DXF groups 10 and 20, the first point of an entity. openDxf also uses it
	''' for header variables, which take only x and y.
	''' </summary>
	Public Sub DXfxy1(ByRef X As Single, ByRef Y As Single)

		Dim wh As Short

		wh = 10
		Call DxfNb(wh, X)
		wh = 20
		Call DxfNb(wh, Y)

	End Sub

	Public Sub DXfxyz1(ByRef X As Single, ByRef Y As Single, ByRef z As Single)

		Dim wh As Short

		Call DXfxy1(X, Y)
		wh = 30
		Call DxfNb(wh, z)

	End Sub

	''' <summary>
	''' Groups 11/21/31, the second point of an entity: the end of a LINE or the second corner of a
	''' 3DFACE.
	''' </summary>
	Public Sub DXfxyz2(ByRef X As Single, ByRef Y As Single, ByRef z As Single)

		Dim wh As Short

		wh = 11
		Call DxfNb(wh, X)
		wh = 21
		Call DxfNb(wh, Y)
		wh = 31
		Call DxfNb(wh, z)

	End Sub

	''' <summary>
	''' Groups 12/22/32, the third corner of a 3DFACE.
	''' </summary>
	Public Sub DXfxyz3(ByRef X As Single, ByRef Y As Single, ByRef z As Single)

		Dim wh As Short

		wh = 12
		Call DxfNb(wh, X)
		wh = 22
		Call DxfNb(wh, Y)
		wh = 32
		Call DxfNb(wh, z)

	End Sub

	''' <summary>
	''' Groups 13/23/33, the fourth corner of a 3DFACE.
	''' </summary>
	Public Sub DXfxyz4(ByRef X As Single, ByRef Y As Single, ByRef z As Single)

		Dim wh As Short

		wh = 13
		Call DxfNb(wh, X)
		wh = 23
		Call DxfNb(wh, Y)
		wh = 33
		Call DxfNb(wh, z)

	End Sub

	''' <summary>
	''' Plane a·x + b·y + c·z + d = 0 through three points, using Newell's sums for the normal. For
	''' (0,0,0), (1,0,0) and (0,1,0), a = b = 0 and c = 1, so d = 0 and the plane is z = 0. Scaling
	''' a, b and c by the same nonzero value does not change the plane, and d is computed after
	''' scaling so it stays consistent.
	''' </summary>
	Public Sub Planevolumerow(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single)

		Dim norm As Single

		a = (y1 - y2) * (z1 + z2) + (y2 - y3) * (z2 + z3) + (y3 - y1) * (z3 + z1)
		b = (z1 - z2) * (x1 + x2) + (z2 - z3) * (x2 + x3) + (z3 - z1) * (x3 + x1)
		c = (x1 - x2) * (y1 + y2) + (x2 - x3) * (y2 + y3) + (x3 - x1) * (y3 + y1)

		' The divisor is a when a is nonzero and no larger in size than b and c, then b under the
		' same test, otherwise c. When that choice is 0, the coefficients are left unscaled.
		If (a <> 0) And (System.Math.Abs(a) <= System.Math.Abs(b)) And (System.Math.Abs(a) <= System.Math.Abs(c)) Then
			norm = a
		ElseIf (b <> 0) And (System.Math.Abs(b) <= System.Math.Abs(a)) And (System.Math.Abs(b) <= System.Math.Abs(c)) Then 
			norm = b
		Else 
			norm = c
		End If

		If norm <> 0 Then

			a = a / norm
			b = b / norm
			c = c / norm

		End If

		d = -(a * x1 + b * y1 + c * z1)

	End Sub

	''' <summary>
	''' Writes a 3DFACE with four corners. When the fourth corner differs from the third, the plane
	''' through the first three is evaluated at the fourth and the face is written only if fnzero of
	''' that value is not 0. The plane coefficients arrive in b, c, a order, and ss uses the same
	''' order.
	''' </summary>
	Public Sub dxf3DFACE(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef x4 As Single, ByRef y4 As Single, ByRef z4 As Single)

		Dim ss As Single
		Dim a, b, c, d As Single

		If x3 <> x4 Or y3 <> y4 Or z3 <> z4 Then
			Call Planevolumerow(x1, y1, z1, x2, y2, z2, x3, y3, z3, b, c, a, d)
			ss = b * x4 + c * y4 + a * z4 + d
			If fnzero(ss) = 0 Then GoTo Skip
		End If

		PrintLine(fl, "  0")
		PrintLine(fl, "3DFACE")
		Call dxfLayColor()
		' Group 70 with 0 is the DXF edge-visibility flag, leaving all four edges visible.
		PrintLine(fl, " 70")
		PrintLine(fl, "  0")
		Call DXfxyz1(x1, y1, z1)
		Call DXfxyz2(x2, y2, z2)
		Call DXfxyz3(x3, y3, z3)
		Call DXfxyz4(x4, y4, z4)

Skip: 

	End Sub

	''' <summary>
	''' LINE entity with an optional linetype. A non-empty Ltype is passed through mikra, changing
	''' the caller's string, and written as group 6 after the layer and colour.
	''' </summary>
	Public Sub dxfLineLt(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Ltype As String)


		PrintLine(fl, "  0")
		PrintLine(fl, "LINE")
		Call dxfLayColor()
		If (Ltype = vbNullString) = False Then
			Call mikra(Ltype)
			PrintLine(fl, " 6")
			PrintLine(fl, Ltype)
		End If
		Call DXfxyz1(x1, y1, z1)
		Call DXfxyz2(x2, y2, z2)

	End Sub

	''' <summary>
	''' LINE entity whose colour comes from the GrClr argument, which hides the module field of the
	''' same name, so only this line gets that colour. The layer still comes from LAYER.
	''' </summary>
	Public Sub dxfLineColor(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef GrClr As Short)


		PrintLine(fl, "  0")
		PrintLine(fl, "LINE")
		PrintLine(fl, "  8")
		PrintLine(fl, LAYER)
		PrintLine(fl, " 62")
		PrintLine(fl, Str(GrClr))
		Call DXfxyz1(x1, y1, z1)
		Call DXfxyz2(x2, y2, z2)

    End Sub
    ''' <summary>
    ''' The LINE entity that every figure routine draws with: layer and colour from the module
    ''' fields, then start point 10/20/30 and end point 11/21/31.
    ''' </summary>
    Public Sub dxfLINE(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)


        PrintLine(fl, "  0")
        PrintLine(fl, "LINE")
        Call dxfLayColor()
        Call DXfxyz1(x1, y1, z1)
        Call DXfxyz2(x2, y2, z2)

    End Sub
    ''' <summary>
    ''' CIRCLE entity: centre in 10/20/30 and radius in group 40.
    ''' </summary>
    Public Sub dxfCIRCLE(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef r As Single)


		PrintLine(fl, "  0")
		PrintLine(fl, "CIRCLE")
		Call dxfLayColor()
		Call DXfxyz1(X, Y, z)
		Call DxfNb((40), r)

	End Sub

	''' <summary>
	''' TEXT entity: insertion point, height in 40, the string in 1, rotation in degrees in 50,
	''' width factor 1 in 41 and text style name in 7.
	''' </summary>
	Public Sub dxfTEXT(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef ITEXT As String)

		PrintLine(fl, "  0")
		PrintLine(fl, "TEXT")
		Call dxfLayColor()
		Call DXfxyz1(X, Y, z)
        Call DxfNb((40), h)
        PrintLine(fl, "  1")
		PrintLine(fl, ITEXT)
		Call DxfNb((50), theta)
        PrintLine(fl, "  41")
        PrintLine(fl, "1")
        PrintLine(fl, "  7")
        PrintLine(fl, style)

	End Sub

	''' <summary>
	''' ARC entity: centre, radius in 40, start angle in 50 and end angle in 51. DXF reads the
	''' angles in degrees, counterclockwise.
	''' </summary>
	Public Sub DxfArc(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef r As Single, ByRef f1 As Single, ByRef f2 As Single)


		PrintLine(fl, "  0")
		PrintLine(fl, "ARC")
		Call dxfLayColor()
		Call DXfxyz1(X, Y, z)
		Call DxfNb((40), r)
		Call DxfNb((50), f1)
		Call DxfNb((51), f2)

	End Sub

	''' <summary>
	''' Writes group 8 with LAYER and group 62 with GrClr. Every entity writer except dxfLineColor
	''' calls this right after the entity name, so to change layer or colour, set the fields before
	''' the call.
	''' </summary>
	Public Sub dxfLayColor()


		PrintLine(fl, "  8")
		PrintLine(fl, LAYER)
		PrintLine(fl, " 62")
		PrintLine(fl, Str(GrClr))

	End Sub

''' <summary>
''' Opens the DXF output on file number 7 and builds its header. It copies the lines of dxfhead1.opt
''' from the sDirOpt directory, writes the $INSBASE, $EXTMIN, $EXTMAX, $LIMMIN and $LIMMAX variables
''' (x and y only), then copies dxfhead2.opt. Control runs through labels: mikro/TERTIO copy lines
''' until EOF, CLOSE closes the header file, and TERMA uses iskip to choose between writing the
''' variables (mia) and returning (dio).
''' </summary>
Public Sub openDxf(ByRef DXFFILE As String, ByRef firstx As Single, ByRef firsty As Single, ByRef firstz As Single, ByRef dminx As Single, ByRef dminy As Single, ByRef dminz As Single, ByRef dmaxx As Single, ByRef dmaxy As Single, ByRef dmaxz As Single)


	Dim fl1 As Short
	Dim iskip As Short
	Dim a As String
	Dim lin As String
	Dim wh As Short

	' File number 7 is fixed, while StartConvert works on files 1 and 2, so the output never
	' shares a number with the script files. fl1 comes from FreeFile after fl is opened.
	fl = 7

	FileOpen(fl, DXFFILE, OpenMode.Output)
	fl1 = FreeFile()
	FileOpen(fl1, sDirOpt & "dxfhead1.opt", OpenMode.Input)
	iskip = 1
	GoTo mikro

' Each variable is written as group 9 with its name, then a 10/20 point. The extents and limits
' are the passed minimum and maximum corners; the z values are not written.
mia: 

	a = "  9"

	PrintLine(fl, a)
	PrintLine(fl, "$INSBASE")
	Call DXfxy1(firstx, firsty)
	PrintLine(fl, a)
	PrintLine(fl, "$EXTMIN")
	Call DXfxy1(dminx, dminy)
	PrintLine(fl, a)
	PrintLine(fl, "$EXTMAX")
	Call DXfxy1(dmaxx, dmaxy)
	PrintLine(fl, a)
	PrintLine(fl, "$LIMMIN")
	Call DXfxy1(dminx, dminy)
	PrintLine(fl, a)
	PrintLine(fl, "$LIMMAX")
	Call DXfxy1(dmaxx, dmaxy)

	fl1 = FreeFile()
	FileOpen(fl1, sDirOpt & "dxfhead2.opt", OpenMode.Input)

	iskip = 2
	GoTo mikro

dio: 

	a = vbNullString
	Exit Sub

TERTIO: 

	lin = LineInput(fl1)
	Call dejikena(lin)
	' A line "ENDDXF" stops copying. While reading dxfhead1.opt, wh is still 0 at CLOSE, so the
	' message box appears and the sub returns without writing the variables or the second header.
	' In dxfhead2.opt, wh is already 3, so ENDDXF ends the header normally.
	If lin = "ENDDXF" Then GoTo CLOSE
	PrintLine(fl, lin)

mikro: 

	If Not EOF(fl1) Then GoTo TERTIO
	' Reaching EOF sets wh to 3, so CLOSE hands control to TERMA, which continues according to
	' iskip.
	wh = 3
	GoTo CLOSE

TERMA: 

	Select Case iskip
		Case 1
			GoTo mia
		Case 2
			GoTo dio
	End Select
	MsgBox("SmallDxf_Ret error at openDxf")

CLOSE: 
	FileClose(fl1)
	lin = vbNullString
	If wh = 3 Then GoTo TERMA

	MsgBox("mtet_Ret error at openDxf")

End Sub

	Public Sub SetDxfLayer(ByRef lr As String)
		LAYER = lr
	End Sub

''' <summary>
''' Ends the open section with 0/ENDSEC, writes the 0/EOF marker and closes file fl. Nothing may be
''' written to fl after this until openDxf runs again.
''' </summary>
Public Sub closeDxf()

	PrintLine(fl, "  0")
	PrintLine(fl, "ENDSEC")
	PrintLine(fl, "  0")
	PrintLine(fl, "EOF")
	FileClose(fl)

End Sub

''' <summary>
''' Runs one conversion from the command file path a and returns True only on success. The command
''' file holds a pass code, serialnum, the script path, the header directory and the colour. The
''' script's first "*" line picks a figure; the following data draw it into "conv~dxf.tmp". On
''' success, the command file is overwritten with "ok" and that output name.
''' </summary>
Public Function StartConvert(ByRef a As String) As Boolean

        Dim smallDXF As String
        Dim wh As String
        Dim strfile As String
        Dim Kalos As Short
        Dim radius, npts, ecc, polys, j, headernum, apofttoblock, reflength As Single
        Dim apoftto, lins, aplitirio, c3, adeia As Single
        Dim karta(3) As Single

        ' An empty path or a missing command file makes the function beep and return False without
        ' writing anything.
        If a <> vbNullString Then
            smallDXF = a
        Else
            Beep()
            Exit Function
        End If

        If IsFile(smallDXF) = False Then
            Beep()
            Exit Function
        End If

        Latos = 0

        ' From here on, any runtime error jumps to unsafeB, which sets Latos to 1 and resumes at
        ' the next statement. That is why every Input below is followed by a Latos test.
        On Error GoTo unsafeB

        FileClose(1)
        FileOpen(1, smallDXF, OpenMode.Input)

        If Latos = 1 Then Exit Function

        ' Every figure routine uses this value of pi, so they can only be called after this point.
        pi = 3.1415925

        a = LineInput(1)
        Input(1, serialnum)
        Call CheckOkPassW(wh)
        ' A pass code that differs from the one CheckOkPassW builds for today stops the run before
        ' the script is read.
        If wh <> a Then
            Beep()
            FileClose(1)
            Exit Function
        End If
        Input(1, strfile)
        Input(1, sDirOpt)
        Input(1, GrClr)

        FileClose(1)
        Dim lineProjec As String
        Dim sfil As String
        Dim dxf As Short
        Dim firstx, firsty, firstz As Single
        Dim dminx, dminy, dminz As Single
        Dim dmaxx, dmaxy, dmaxz As Single

        firstx = 0
        firsty = 0
        firstz = 0
        dminx = 0
        dmaxx = 0
        dminy = 0
        dmaxy = 0
        dmaxz = 0
        lineProjec = vbNullString
        dminz = 0
        dxf = 0

        Dim a0 As String
        Dim zx As String
        Dim iti As String
        Dim head1 As Short
        Dim whkind As Short
        Dim wh1 As String
        Dim tmall As Single
        Dim LinExec As Short
        Dim bgale As String

        tmall = 0

        ' The first binary open only measures the script's length; an empty script returns False.
        FileOpen(1, strfile, OpenMode.Binary)

        sfil = New String(Chr(0), 1)

        Dim filesize As Single

        filesize = LOF(1)
        FileClose(1)
        If filesize = 0 Then Exit Function

        iti = vbNullString

        FileOpen(1, strfile, OpenMode.Binary)

        ' The whole script is read into bgale as one string of filesize characters.
        bgale = New String(Chr(0), filesize)
        FileGet(1, bgale, 1)

        If Mid(bgale, 1, 1) = "@" Then

            If filesize > 3 Then

                ' "@f:" or "@F:" means the rest of the file names the real script, which is read
                ' directly without comment stripping. A trailing carriage return is turned into a
                ' space before dejikena is applied. Any other "@" start, or an "@" file of 3 bytes
                ' or less, ends the run with False.
                If Mid(bgale, 1, 3) = "@f:" Or Mid(bgale, 1, 3) = "@F:" Then

                    iti = Right(bgale, Len(bgale) - 3)

                    If Mid(iti, Len(iti), 1) = Chr(13) Then
                        Mid(iti, Len(iti), 1) = Chr(32)

                    End If

                    Call dejikena(iti)
                    FileClose(1)

                    GoTo LINESV

                Else

                    FileClose(1)
                    GoTo LINESV
                End If
            Else
                FileClose(1)
                Exit Function
            End If

        End If

        ' Otherwise, the "< … >" comments are blanked and the result is written to ~conv.tmp in
        ' the working directory. That copy is read instead and deleted on both the success and
        ' error exits.
        iti = "~conv.tmp"

        FileOpen(2, iti, OpenMode.Output)
        Call BgaleRem(bgale)
        PrintLine(2, bgale)
        FileClose(2)
        FileClose(1)
LINESV:
        If iti = vbNullString Then Exit Function
        FileOpen(1, iti, OpenMode.Input)

        ' tmall counts non-empty header lines and, for TOPO_1, data triplets. head1 selects which
        ' parameter block Init10 runs. LinExec collects error codes from the figure routines.
        tmall = 0
        head1 = 0
        LinExec = 0
        ' Loop structure: lineExs returns to Init10 until EOF. Init10 reads either the chosen
        ' figure's parameters or the next text line. linLecture leads to linscl for a normal
        ' finish, and linError closes everything and returns False.
        GoTo lineExs
Init10:

        ' TOPO_1 is the only figure that reads data repeatedly: one Energeia1 triangle per triplet
        ' until EOF. A triplet with a failed read is skipped after Latos is cleared. LinExec is
        ' not reset between triplets, so after one failed triangle the later ones draw nothing and
        ' the run ends through linError.
        If head1 = 1 And tmall <> 0 Then

            Input(1, headernum)
            Input(1, apofttoblock)
            Input(1, reflength)
            If Latos <> 1 Then
                tmall = tmall + 1
                Call Energeia1(tmall, headernum, apofttoblock, reflength, LinExec)
                GoTo lineExs
            End If
            Latos = 0
            GoTo lineExs

        End If

        If head1 = 2 And tmall <> 0 Then

            Input(1, radius)
            If Latos = 1 Then GoTo linError
            Input(1, npts)
            If Latos = 1 Then GoTo linError

            ' Every other figure reads one parameter set, rejects zero values through linError,
            ' draws once and ends the run.
            If radius = 0 Or npts = 0 Then GoTo linError

            Call Energeia2(radius, npts)
            GoTo linLecture

        End If

        If head1 = 3 And tmall <> 0 Then

            Input(1, ecc)
            If Latos = 1 Then GoTo linError
            Input(1, headernum)
            If Latos = 1 Then GoTo linError
            Input(1, apofttoblock)
            If Latos = 1 Then GoTo linError

            If ecc = 0 Or headernum = 0 Or apofttoblock = 0 Then GoTo linError

            ' Energeia3 divides its akr argument by 400 to get its step, so passing 400/input
            ' makes the step π/input; an input of 2 gives a step of π/2.
            apofttoblock = 400 / apofttoblock

            Call Energeia3(ecc, headernum, apofttoblock)
            GoTo linLecture

        End If

        If head1 = 4 And tmall <> 0 Then

            Input(1, npts)
            If Latos = 1 Then GoTo linError
            Input(1, radius)
            If Latos = 1 Then GoTo linError
            Input(1, polys)
            If Latos = 1 Then GoTo linError
            Input(1, j)
            If Latos = 1 Then GoTo linError

            If npts <= 2 Or j = 0 Or polys = 0 Or radius = 0 Then GoTo linError
            ' Limiting D to 1 keeps each new polygon's start point on the previous polygon's
            ' closing edge.
            If j > 1 Then j = 1

            Call Energeia4(npts, j, polys, radius)
            GoTo linLecture

        End If

        If head1 = 5 And tmall <> 0 Then

            Input(1, reflength)
            If Latos = 1 Then GoTo linError
            ' The curve number is truncated and must be 1 to 9. It selects Polar1 to Polar9, with
            ' the scale divided by 20 for Polar1, by 2 for Polar8 and by 10 for Polar9.
            reflength = Int(reflength)
            If reflength <= 0 Or reflength > 9 Then GoTo linError
            Input(1, apofttoblock)
            If Latos = 1 Then GoTo linError
            Input(1, headernum)
            If Latos = 1 Then GoTo linError

            If apofttoblock = 0 Or headernum = 0 Then GoTo linError

            If reflength = 1 Then

                headernum = headernum / 20
                Call Polar1(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 2 Then

                Call Polar2(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 3 Then
                Call Polar3(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 4 Then

                Call Polar4(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 5 Then
                Call Polar5(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 6 Then

                Call Polar6(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 7 Then

                Call Polar7(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 8 Then

                headernum = headernum / 2
                Call Polar8(apofttoblock, headernum)
                GoTo linLecture

            ElseIf reflength = 9 Then

                headernum = headernum / 10
                Call Polar9(apofttoblock, headernum)
                GoTo linLecture
            Else
                GoTo linLecture


            End If

        End If

        If head1 = 6 And tmall <> 0 Then

            Input(1, j)
            If Latos = 1 Then GoTo linError
            Input(1, apofttoblock)
            If Latos = 1 Then GoTo linError
            Input(1, headernum)
            If Latos = 1 Then GoTo linError

            If apofttoblock = 0 Or headernum = 0 Or j = 0 Then GoTo linError
            j = Int(j)
            If j <= 0 Or j > 10 Then GoTo linError

            ' Passing 200/input makes Energeia6's step π/input, and the curve runs to about
            ' 200π/input.
            apofttoblock = 200 / apofttoblock

            If j = 3 Or j = 7 Then headernum = headernum / 10

            Call Energeia6(j, apofttoblock, headernum)

            GoTo linLecture

        End If

        If head1 = 7 And tmall <> 0 Then

            Input(1, j)
            If Latos = 1 Then GoTo linError
            Input(1, apoftto)
            If Latos = 1 Then GoTo linError
            Input(1, lins)
            If Latos = 1 Then GoTo linError
            Input(1, aplitirio)
            If Latos = 1 Then GoTo linError
            Input(1, c3)
            If Latos = 1 Then GoTo linError

            ' The phase c3 may be zero; the other four values may not.
            If apoftto = 0 Or lins = 0 Or aplitirio = 0 Or j = 0 Then GoTo linError

            Call Energeia7(j, apoftto, lins, aplitirio, c3)

            GoTo linLecture

        End If

        If head1 = 8 And tmall <> 0 Then

            ' GraphMaster reads its own data from file 1, continuing right after the header line.
            Call GraphMaster(Kalos)
            If Kalos = 0 Or Latos = 1 Then GoTo linError
            GoTo linLecture

        End If

        If (head1 = 9 Or head1 = 10) And tmall <> 0 Then

            Input(1, karta(0))
            If Latos = 1 Then GoTo linError

            Input(1, karta(1))
            If Latos = 1 Then GoTo linError
            Input(1, karta(2))
            If Latos = 1 Then GoTo linError
            Input(1, karta(3))
            If Latos = 1 Then GoTo linError
            ' Doubled so the input counts full turns: 1 becomes 2, and the curve runs over 0 to
            ' 2π.
            karta(3) = karta(3) * 2
            Input(1, apoftto)
            If Latos = 1 Then GoTo linError

            If karta(0) = 0 Or apoftto = 0 Or karta(3) = 0 Then GoTo linError

            If head1 = 9 Then

                Call EpiCycl(karta(0), karta(1), karta(2), karta(3), apoftto)

            ElseIf head1 = 10 Then

                Call HypoCycl(karta(0), karta(1), karta(2), karta(3), apoftto)

            End If

            GoTo linLecture

        End If

        If head1 = 11 And tmall <> 0 Then

            Input(1, adeia)
            If Latos = 1 Then GoTo linError

            Input(1, headernum)
            If Latos = 1 Then GoTo linError
            Input(1, apofttoblock)
            If Latos = 1 Then GoTo linError
            Input(1, reflength)
            If Latos = 1 Then GoTo linError

            ' The mode is truncated and must be 1, 2 or 3, matching SolveTriangle's three cases.
            adeia = Int(adeia)
            If adeia <= 0 Or adeia > 3 Then GoTo linError
            If headernum = 0 Or apofttoblock = 0 Or reflength = 0 Then GoTo linError
            Call SolveTriangle(adeia, headernum, apofttoblock, reflength, LinExec)

            If LinExec = 1 Then
                Beep()
                GoTo linError

            End If

            GoTo linLecture

        End If

        If head1 = 12 And tmall <> 0 Then

            Call TopographicoPolikes()

            Call MakeTopographicoPolikes()
            If LinExec = 1 Then
                Beep()
                GoTo linError

            End If

            GoTo linLecture

        End If
        a0 = LineInput(1)

        ' A failed read before any header line ends the run; later read errors are cleared here.
        If Latos = 1 And tmall = 0 Then GoTo linError
        Latos = 0

        Call dejikena(a0)
        ' Blank lines, as dejikena leaves them, are skipped without counting, so the header is the
        ' first non-empty line.
        If a0 = vbNullString Then GoTo lineExs

        tmall = tmall + 1

        If tmall = 1 Then

            ' The first non-empty line must start with "*" and picks the figure. An unknown "*"
            ' name is passed through LinEx3 to DalretraBriviria and then Barthalitis.
            If Not (Mid(a0, 1, 1) = "*") Then GoTo linError
            wh1 = a0

            Call mikra(wh1)
            If wh1 = "*TOPO_1" Then

                head1 = 1
                whkind = 1
            ElseIf wh1 = "*DESM" Then

                head1 = 2
                whkind = 2
            ElseIf wh1 = "*SPIRALS" Then

                head1 = 3
                whkind = 3
            ElseIf wh1 = "*SQUIRALS" Then

                head1 = 4
                whkind = 4
            ElseIf wh1 = "*POLARS" Then
                head1 = 5
                whkind = 5

            ElseIf wh1 = "*SINUS" Then
                head1 = 6
                whkind = 6

            ElseIf wh1 = "*LISSAJOUS" Then
                head1 = 7
                whkind = 7

            ElseIf wh1 = "*GRAPH" Then
                head1 = 8
                whkind = 8

            ElseIf wh1 = "*EPICYCL" Then

                head1 = 9
                whkind = 9
            ElseIf wh1 = "*HYPOCYCL" Then

                head1 = 10
                whkind = 10
            ElseIf wh1 = "*TRIANGLE" Then
                head1 = 11
                whkind = 11

            ElseIf wh1 = "*TOPO_POL" Then

                head1 = 12
                whkind = 12
            ElseIf Mid(wh1, 1, 1) = "*" Then

                ' An unknown "*" name leaves head1 at 0 and is handled only through LinEx3.
                whkind = 13
            Else
                GoTo lineExs

            End If

        Else
            GoTo linLon

        End If

        ' Despite its name, linErrorx is the normal path after a recognised header: it opens the
        ' output and then goes on to read parameters.
        GoTo linErrorx

LinEx3:

        LinExec = 0

        ' DalretraBriviria reports 1 for an error and -1 when Barthalitis should try; Barthalitis
        ' uses the same codes, and any other value counts as done.
        Call DalretraBriviria(wh1, LinExec)
        If LinExec = 1 Then
            Beep()
            GoTo linError
        ElseIf LinExec = -1 Then

            LinExec = 0
            Call Barthalitis(wh1, LinExec)

            If LinExec = 1 Then
                Beep()
                GoTo linError
            ElseIf LinExec = -1 Then
                GoTo linError
            Else
                GoTo linLecture
            End If
        Else
            GoTo linLecture
        End If

linLon:
        If head1 = 0 Then GoTo linError

lineExs:

        If Not EOF(1) Then GoTo Init10

linLecture:

        GoTo linscl
linError:

        If dxf = 1 Then
            Call closeDxf()
            dxf = 0

        End If

        FileClose(1)

        If iti = "~conv.tmp" Then Kill(iti)

        Exit Function


linscl:


        ' A figure routine that reported failure through LinExec makes the run end through
        ' linError, without the "ok" reply.
        If LinExec = 1 And tmall > 1 Then
            GoTo linError

        End If


        FileClose(1)

        If iti = "~conv.tmp" Then Kill(iti)

        If dxf = 1 Then
            Call closeDxf()

            dxf = 0

        End If

        StartConvert = True

        ' The command file is replaced by "ok" and the output name, so its pass code is gone and
        ' the next run needs a fresh command file.
        FileOpen(1, smallDXF, OpenMode.Output)
        PrintLine(1, "ok")
        PrintLine(1, lineProjec)
        FileClose(1)

        Exit Function

linErrorx:

        ' The output always goes to "conv~dxf.tmp" in the working directory, on layer "0", with
        ' all header extents at zero.
        lineProjec = "conv~dxf.tmp"
        zx = "0"

        SetDxfLayer(zx)

        openDxf(lineProjec, firstx, firsty, firstz, dminx, dminy, dminz, dmaxx, dmaxy, dmaxz)

        dxf = 1

        ' Every recognised figure returns to lineExs to read its parameters; kind 13 goes to
        ' LinEx3 for the external handlers.
        Select Case whkind


            Case 1

                GoTo lineExs

            Case 2

                GoTo lineExs

            Case 3

                GoTo lineExs

            Case 4

                GoTo lineExs


            Case 5

                GoTo lineExs

            Case 6

                GoTo lineExs

            Case 7

                GoTo lineExs

            Case 8

                GoTo lineExs

            Case 9

                GoTo lineExs

            Case 10

                GoTo lineExs

            Case 11

                GoTo lineExs

            Case 12

                GoTo lineExs

            Case 13

                GoTo LinEx3

            Case Else

                MsgBox("StartDXF_Ret error at StartConvert")

        End Select

' Sets Latos and resumes at the statement after the one that failed, so callers see failures only
' through Latos.
unsafeB:
        Latos = 1
        Resume Next
        Latos = 11
        Resume Next
    End Function
End Module
End Namespace

' Geometry routines for 2D work, with a few 3D matrix builders: shape measures, vertex generation
' for boxes, circles, ellipses, arcs, regular polygons and triangles, line intersection with trim,
' extend and fillet, point-in-polygon tests, hatching, box clipping, and 3 by 3 or 4 by 4
' transformation matrices. Polygons arrive either as 1-based Single arrays xV/yV, with index 0
' unused and usually a closing copy of vertex 1 at the end, or as a packed string of 8-character
' records written by Mks and read back by Cvs. The matrix helpers share the field Reslt: MATmul
' fills it and MATputRes copies it out and erases it, so each multiply must be followed by its
' MATputRes before the next one. Angles are in degrees throughout, converted by FnCos, FnSin and
' FnArcTan. Near-equality is judged with fixed tolerances (FnZero, FnZeroS, FnSamePoint) rather
' than exact comparison.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace avMath
Public Class cCyrazoMath
	
	''' <summary>
	''' Result matrix shared by MATmul and MATputRes. MATmul ReDims and fills it, and MATputRes
	''' copies it into the caller's array and then erases it. A second MATmul issued before the
	''' first result is read therefore overwrites that result.
	''' </summary>
	Private Reslt(,) As Single
	'Ax
	Private Const VertRec As Short = 8
	'--------------------------------
	Private Const pi As Double = 3.14159265358979
	
	''' <summary>
	''' Results of ComparePolygons for a second polygon against a main one. In_p means it ends up
	''' inside, Out_p outside, and Cross_p means its edges properly cross the main polygon's edges.
	''' ExtContact_p replaces Out_p or Cross_p when a side of one bounding box lies exactly on the
	''' matching side of the other.
	''' </summary>
	Public Enum CyrazoPolygonsComp As Integer
		In_p = 1
		Out_p = 2
		Cross_p = 3
		ExtContact_p = 4
	End Enum
	
	'Rounding helpers
	Private Sub strogilS(ByRef bs As Single, ByRef akr1 As Single)
		Dim factor As Single
		Dim scaled As Single
		If bs > 0 Then
			If akr1 <> 0 Then
				factor = 10 ^ akr1
				scaled = bs * factor
				strogS(scaled)
				bs = scaled / factor
				Exit Sub
			End If
			strogS(bs)
		End If
	End Sub
	
	''' <summary>
	''' Rounds a positive value to the nearest whole number. The fraction k - Int(k) lies in [0,1),
	''' and CShort turns it into 0 or 1; an exact 0.5 goes to 0 because CShort rounds ties to even.
	''' So 2.6 becomes 3, 2.5 stays 2 and 2.4 becomes 2.
	''' </summary>
	Private Sub strogS(ByRef k As Single)
		Dim frac As Short
		If k > 0 Then
			frac = CShort(k - Int(k))
			k = Int(k) + frac
		End If
	End Sub
	
	''' <summary>
	''' Signed form of strogS: the magnitude is rounded and the sign put back, so -2.6 becomes -3. A
	''' zero input gives Math.Sign 0 and stays 0.
	''' </summary>
	Private Sub Strog(ByRef k As Double)
		Dim sgn As Double
		Dim frac As Short
		sgn = Math.Sign(k)
		k = k * sgn
		frac = CShort(k - Int(k))
		k = Int(k) + frac
		k = k * sgn
	End Sub
	
	''' <summary>
	''' Rounds a Double to akrv1 decimals symmetrically around zero. The sign is taken off, the
	''' magnitude is scaled, rounded with Strog and scaled back, then the sign is restored. Example:
	''' -0.12345 with 3 decimals goes 123.45 → 123 → -0.123.
	''' </summary>
	Private Sub Strogil(ByRef bs As Double, ByRef akrv1 As Single)
		Dim sgn As Double
		Dim factor As Double
		Dim scaled As Double
		sgn = Math.Sign(bs)
		bs = bs * sgn
		If akrv1 <> 0 Then
			factor = 10 ^ akrv1
			scaled = bs * factor
			Strog(scaled)
			bs = scaled / factor
		Else
			Strog(bs)
		End If
		bs = bs * sgn
	End Sub
	
	''' <summary>
	''' Rounds a positive Double up to akrv1 decimals, a ceiling at that precision; zero and
	''' negative values are untouched. Example: 1.2301 with 2 decimals scales to 123.01, StrogUp
	''' lifts it to 124, and the result is 1.24.
	''' </summary>
	Private Sub StrogilUp(ByRef bs As Double, ByRef akrv1 As Single)
		Dim factor As Double
		Dim scaled As Double
		If bs > 0 Then
			If akrv1 <> 0 Then
				factor = 10 ^ akrv1
				scaled = bs * factor
				StrogUp(scaled)
				bs = scaled / factor
				Exit Sub
			End If
			StrogUp(bs)
		End If
	End Sub
	
	''' <summary>
	''' Ceiling for positive values that have a fractional part; whole numbers and non-positive
	''' values come back as they are.
	''' </summary>
	Private Sub StrogUp(ByRef k As Double)
		If k > 0 AndAlso k > Int(k) Then
			k = Int(k) + 1
		End If
	End Sub
	
	''''Shapes'''''
	
	'Perimeters and areas
	
	'//*****************************************************************************
	'// Function:	EllipsePerimeter
	'//
	'// Description:	Returns the perimeter of an ellipse given the parameters
	'//		provided
	'//*****************************************************************************
	Public Function EllipsePerimeter(ByRef aR As Single, ByRef bR As Single) As Single
		Dim pr As Single
		' Uses pi*(a+b), which equals 2*pi*r when both radii are r. It is the average-radius
		' estimate of an ellipse perimeter.
		pr = pi * (CDbl(aR) + bR)
		EllipsePerimeter = pr
	End Function
	'//Gives an Ellipse's area given R and Rcenter
	'//*****************************************************************************
	'// Function:	EllipseArea
	'//
	'// Description:	This macro will compute a valid area for an ellipse given
	'//		its parameters
	'//*****************************************************************************
	Public Function EllipseArea(ByRef aR As Single, ByRef bR As Single) As Single
		Dim area As Single
		area = pi * aR * bR
		EllipseArea = area
	End Function
	'//Givers a Regular Polygon's side length given R and number of sides
	'//*****************************************************************************
	'// Function:	RegularPolygonSideLength
	'//
	'// Description:	This Function will compute the length of a side given
	'//		polygon's circumradius and number of sides
	'//*****************************************************************************
	Public Function RegularPolygonSideLength(ByRef R As Single, ByRef nSides As Integer) As Single
		Dim reg As Single
		Dim angle As Double
		' Fewer than three sides returns 0. Otherwise the side is the chord 2R·sin(pi/n) spanned
		' by one central angle; for R = 1 and n = 6 that is 2·sin(30°) = 1.
		If nSides >= 3 Then
			angle = 2 * pi / nSides
			reg = 2 * R * System.Math.Sin(angle / 2)
		End If
		RegularPolygonSideLength = reg
	End Function
	'//Gives a Regular Polygon's perimeter given the radius and number of sides
	'//*****************************************************************************
	'// Function:	RegularPolygonPerimeter
	'//
	'// Description:	This macro will compute a valid perimeter for a regular polygon
	'//		given its parameters
	'//*****************************************************************************
	Public Function RegularPolygonPerimeter(ByRef R As Single, ByRef nSides As Integer) As Single
		
		
		Dim pr As Single
		Dim angle As Double
		Dim mperimeter As Double
		' n chords of length 2R·sin(pi/n); a square with circumradius 1 gives 8·sin(45°) ≈ 5.657.
		' Fewer than three sides returns 0.
		If nSides >= 3 Then
			angle = 2 * pi / nSides
			mperimeter = 2 * nSides * CDbl(R) * System.Math.Sin(angle / 2)
			pr = mperimeter
		End If
		RegularPolygonPerimeter = pr
		
	End Function
	'//Gives a Regular Polygon's area perimeter given the radius and number of sides
	'//*****************************************************************************
	'// Function:	RegularPolygonArea
	'//
	'// Description:	Returns the area of a regular polygon given the necessary
	'//		parameters
	'//*****************************************************************************
	Public Function RegularPolygonArea(ByRef R As Single, ByRef nSides As Integer) As Single
		
		Dim ar As Single
		Dim angle As Double
		Dim marea As Double
		' n triangles, each of area R²/2·sin(2pi/n); a square with R = 1 gives 4·0.5·1 = 2. Fewer
		' than three sides returns 0.
		If nSides >= 3 Then
			angle = 2 * pi / nSides
			marea = nSides * ((R ^ 2) / 2) * System.Math.Sin(angle)
			ar = marea
		End If
		RegularPolygonArea = ar
		
	End Function
	'//Gives a Circle's Perimeter given the radius
	'//*****************************************************************************
	'// Function:	CirclePerimeter
	'//
	'// Description:	Returns the perimeter of a circle given the necessary parameters
	'//*****************************************************************************
	Public Function CirclePerimeter(ByRef R As Single) As Single
		Dim pr As Single
		pr = 2 * pi * R
		CirclePerimeter = pr
	End Function
	'//Gives a Circle's area given the radius
	'//*****************************************************************************
	'// Function:	CircleArea
	'//
	'// Description:	This Function will compute the area of a circle given the
	'//		necessary parameters
	'//*****************************************************************************
	Public Function CircleArea(ByRef R As Single) As Single
		Dim ar As Single
		ar = pi * R ^ 2
		CircleArea = ar
	End Function
	
	''' <summary>
	''' Applies mat2d in place to vertices 1..upper through Transform2xy, each point taken as the
	''' row vector [x y 1]. Arrays with different upper bounds return False with nothing touched. A
	''' runtime error part-way returns False and leaves the earlier vertices already transformed.
	''' </summary>
	Public Function TransformVertices(ByRef mat2d(,) As Single, ByRef xV() As Single, ByRef yV() As Single) As Boolean
		Dim i As Integer, upper As Integer
		
		On Error GoTo Trap
		
		upper = UboundSngX(xV)
		If UboundSngX(yV) <> upper Then Exit Function
		
		For i = 1 To upper
			Transform2xy(xV(i), yV(i), mat2d)
		Next 
		TransformVertices = True
		
		Exit Function
Trap: 
		TransformVertices = False
	End Function
	
	''' <summary>
	''' Strips trailing spaces; MakeHatch uses it on the hatch mask before validating the mask.
	''' </summary>
	Private Sub Dejikena(ByRef ss As String)
		ss = RTrim(ss)
	End Sub
	''' <summary>
	''' Drops the final 8-character record of a vertex string when it repeats the first, so the
	''' string describes an open ring. The raw characters are compared first. If they differ, both
	''' records are decoded and compared within FnSamePoint's 0.0001 tolerance.
	''' </summary>
	Private Sub CheckClosedVertex(ByRef VertexSel As String)
		Dim Xr1, Yr1 As String
		Dim x1, y1, x2, y2 As Single
		Dim nn As Single
		
		If VertexSel <> vbNullString Then
			' Xr1 and Yr1 hold the first and last whole records here, not x and y values; each is
			' decoded into its own x and y below.
			Xr1 = Left(VertexSel, VertRec)
			Yr1 = Right(VertexSel, VertRec)
			
			If Xr1 = Yr1 Then
				VertexSel = Mid(VertexSel, 1, Len(VertexSel) - VertRec)
				Xr1 = vbNullString
				Yr1 = vbNullString
				Exit Sub
			End If
			' Rcvs reads four characters at position nn and advances nn by four, so two calls
			' yield x and then y. nn is reset before the second record is decoded.
			nn = 1
			Rcvs(x1, Xr1, nn)
			Rcvs(y1, Xr1, nn)
			Xr1 = vbNullString
			nn = 1
			Rcvs(x2, Yr1, nn)
			Rcvs(y2, Yr1, nn)
			Yr1 = vbNullString
			
			If FnSamePoint(x1, y1, x2, y2) = 1 Then
				VertexSel = Mid(VertexSel, 1, Len(VertexSel) - VertRec)
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Packs the 1-based arrays into the string layout used by the string-based routines: Mks(x)
	''' &amp; Mks(y) per vertex, 8 characters each, with index 0 skipped. An unallocated xV gives an
	''' empty string, and a yV shorter than xV raises an error that also ends in an empty string.
	''' </summary>
	Private Sub MakeVertexStr(ByRef xV() As Single, ByRef yV() As Single, ByRef VertexSel As String)
		Dim i As Integer
		
		On Error GoTo Trap
		VertexSel = vbNullString
		For i = 1 To UboundSngX(xV)
			VertexSel = VertexSel & Mks(xV(i)) & Mks(yV(i))
		Next 
		Exit Sub
Trap: 
		VertexSel = vbNullString
	End Sub
	
	''' <summary>
	''' Computes the vertex bounding box first, because PointInVertexArr uses it for an early
	''' rejection and to size its test ray. Points on an edge or at a vertex count as inside.
	''' </summary>
	Public Function PointInVertices(ByRef x As Single, ByRef y As Single, ByRef xV() As Single, ByRef yV() As Single) As Boolean
		
		Dim xMax As Single, xMin As Single
		Dim yMax As Single, yMin As Single
		
		FindVertexMinMaxArr(xV, yV, xMin, yMin, xMax, yMax)
		PointInVertices = PointInVertexArr(x, y, xV, yV, xMin, yMin, xMax, yMax)
		
	End Function
	
	''' <summary>
	''' Area of a closed, non-crossing polygon from CentroidAndAreaArr, rounded to 5 decimals.
	''' Returns False for unequal array lengths, fewer than three entries, crossing edges or zero
	''' area, and Area is then 0. A 2 by 3 box from GetBoxVertices gives 6.
	''' </summary>
	Public Function VerticesArea(ByRef xV() As Single, ByRef yV() As Single, ByRef Area As Single) As Boolean
		Dim upper As Integer
		Dim ok As Single
		Dim xc As Single
		Dim yc As Single
		Dim akr As Single
		
		On Error GoTo Trap
		upper = UboundSngX(xV)
		Area = 0
		If UboundSngX(yV) <> upper Then Exit Function
		ok = 0
		xc = 0
		yc = 0
		CentroidAndAreaArr(xV, yV, xc, yc, Area, ok)
		akr = 5
		' Rounding runs before the ok test. A failed computation leaves Area at 0, which strogilS
		' does not change.
		strogilS(Area, akr)
		If ok <> 1 Then Exit Function
		VerticesArea = True
		Exit Function
Trap: 
		VerticesArea = False
	End Function
	
	''' <summary>
	''' Sums edge lengths for arrays laid out with a closing copy at index upper. Edges run 1→2 up
	''' to (upper-2)→(upper-1), and the final step joins vertex upper-1 back to vertex 1 instead of
	''' reading index upper. For the 2 by 3 box (five entries) this adds 3 + 2 + 3 + 2 = 10.
	''' </summary>
	Public Function VerticesPerimeter(ByRef xV() As Single, ByRef yV() As Single, ByRef Perimeter As Single) As Boolean
		Dim i As Integer
		Dim upper As Integer
		Dim d As Double
		Dim total As Double
		
		On Error GoTo Trap
		Perimeter = 0
		upper = UboundSngX(xV)
		If UboundSngX(yV) <> upper Then Exit Function
		For i = 1 To upper - 1
			d = 0
			If i <> upper - 1 Then
				d = DistanceX(xV(i), yV(i), xV(i + 1), yV(i + 1))
			ElseIf FnSamePoint(xV(i), yV(i), xV(1), yV(1)) = 0 Then
				d = DistanceX(xV(i), yV(i), xV(1), yV(1))
			End If
			total = total + d
		Next
		Perimeter = total
		VerticesPerimeter = True
		Exit Function
Trap: 
		VerticesPerimeter = False
	End Function
	
	''' <summary>
	''' Bounding box of the vertices as minimum and maximum corners. Returns False when the arrays
	''' differ in length or are empty.
	''' </summary>
	Public Function VerticesBorder(ByRef xV() As Single, ByRef yV() As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single) As Boolean
		Dim upper As Integer
		upper = UboundSngX(xV)
		If UboundSngX(yV) = upper Then
			VerticesBorder = FindVertexMinMaxArr(xV, yV, Minx, Miny, Maxx, Maxy)
		End If
	End Function
	
	''' <summary>
	''' Area centroid of a closed, non-crossing polygon, not the plain average of its vertices, with
	''' each coordinate rounded to 5 decimals. strogilS rounds only positive values, so a negative
	''' coordinate comes back unrounded. The 2 by 3 box at the origin gives (1, 1.5).
	''' </summary>
	Public Function VerticesCenter(ByRef xV() As Single, ByRef yV() As Single, ByRef Xc As Single, ByRef Yc As Single) As Boolean
		Dim upper As Integer
		Dim area As Single
		Dim ok As Single
		Dim akr As Single
		
		On Error GoTo Trap
		upper = UboundSngX(xV)
		If UboundSngX(yV) <> upper Then Exit Function
		ok = 0
		Xc = 0
		Yc = 0
		CentroidAndAreaArr(xV, yV, Xc, Yc, area, ok)
		akr = 5
		strogilS(Xc, akr)
		strogilS(Yc, akr)
		If ok <> 1 Then Exit Function
		VerticesCenter = True
		Exit Function
Trap: 
		VerticesCenter = False
	End Function
	
	''' <summary>
	''' True when two non-adjacent edges of the vertex chain cross (see CheckCrossVertexArr). Also
	''' True when the x and y arrays differ in length.
	''' </summary>
	Public Function CrossVertices(ByRef xV() As Single, ByRef yV() As Single) As Boolean
		CrossVertices = CheckCrossVertexArr(xV, yV)
	End Function
	
	''' <summary>
	''' Builds a closed polyline for an axis-aligned ellipse centred on (fx, fy). On return nVert
	''' has been raised by one, the arrays hold that many entries, and the last entry is a second
	''' copy of vertex 1. Each point comes from the previous one by an incremental step of the
	''' parametric angle, so only one cosine and one sine are evaluated. Needs nVert ≥ 4 and
	''' non-zero radii; otherwise it returns False and changes nothing.
	''' </summary>
	Public Function GetEllipseVertices(ByRef fx As Single, ByRef fy As Single, ByRef aR As Single, ByRef bR As Single, ByRef nVert As Integer, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Boolean
		Dim stepAng As Single
		Dim cs As Single
		Dim sn As Single
		Dim ka As Single
		Dim kb As Single
		Dim px As Single
		Dim py As Single
		Dim nx As Single
		Dim ny As Single
		Dim x As Single
		Dim y As Single
		Dim i As Integer
		Dim n As Integer
		
		On Error GoTo Trap
		If nVert < 4 Or aR = 0 Or bR = 0 Then Exit Function
		nVert = nVert + 1
		ReDim xV(nVert)
		ReDim yV(nVert)
		ReDim zV(nVert)
		n = nVert - 1
		' The n generated points span a full turn in n-1 steps, so point n lands back on the
		' start. Example: nVert = 5 gives 90° steps with points at 0°, 90°, 180°, 270° and 360°,
		' and entry 6 copies entry 1.
		stepAng = 360 / (n - 1)
		cs = FnCos(stepAng)
		sn = FnSin(stepAng)
		' ka and kb carry the axis ratio into the step. For x = a·cos t, y = b·sin t, advancing t
		' gives x' = x·cos − (a/b)·y·sin and y' = (b/a)·x·sin + y·cos. With a = 2, b = 1 and 90°
		' steps, the points run (2,0), (0,1), (−2,0), (0,−1).
		ka = aR / bR * sn
		kb = bR / aR * sn
		px = aR
		py = 0
		For i = 2 To n + 1
			nx = px * cs - ka * py
			ny = kb * px + py * cs
			x = px + fx
			y = py + fy
			' i starts at 2, so this test always passes. Each pass stores the current point in
			' slot i-1 and then advances to the next point.
			If i > 1 Then
				xV(i - 1) = x
				yV(i - 1) = y
			End If
			px = nx
			py = ny
		Next
		' Closing copy at the last slot, as VerticesArea and the other array routines expect.
		xV(nVert) = xV(1)
		yV(nVert) = yV(1)
		GetEllipseVertices = True
		Exit Function
Trap: 
		GetEllipseVertices = False
	End Function
	
	''' <summary>
	''' A circle handled as an ellipse with equal radii. It follows GetEllipseVertices' rules,
	''' including raising nVert by one. A zero radius returns False.
	''' </summary>
	Public Function GetCircleVertices(ByRef fx As Single, ByRef fy As Single, ByRef R As Single, ByRef nVert As Integer, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Boolean
		Dim r1 As Single
		Dim r2 As Single
		If R <> 0 Then
			' Separate copies are passed because GetEllipseVertices takes its radii ByRef.
			r1 = R
			r2 = R
			GetCircleVertices = GetEllipseVertices(fx, fy, r1, r2, nVert, xV, yV, zV)
		End If
	End Function
	
	''' <summary>
	''' Closed five-entry rectangle starting at (x0, y0). It goes first along +Height, then +Width,
	''' then back to the start. Negative sizes place the box on the other side of the start point. A
	''' zero size returns False and leaves the arrays untouched.
	''' </summary>
	Public Function GetBoxVertices(ByRef x0 As Single, ByRef y0 As Single, ByRef Width As Single, ByRef Height As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Boolean
		If Width = 0 Or Height = 0 Then Exit Function
		ReDim xV(5)
		ReDim yV(5)
		ReDim zV(5)
		xV(1) = x0
		yV(1) = y0
		xV(2) = x0
		yV(2) = y0 + Height
		xV(3) = x0 + Width
		yV(3) = y0 + Height
		xV(4) = x0 + Width
		yV(4) = y0
		xV(5) = x0
		yV(5) = y0
		GetBoxVertices = True
	End Function
	
	''' <summary>
	''' Regular polygon centred on (fx, fy) with its first vertex at angle 0, distance R. Vertices
	''' 1..nVert follow counter-clockwise in steps of 360/nVert, and slot nVert+1 repeats vertex 1;
	''' unlike GetEllipseVertices, nVert is not changed. A square with R = 1 at the origin gives
	''' (1,0), (0,1), (−1,0), (0,−1), (1,0). Fewer than three sides or R = 0 returns False.
	''' </summary>
	Public Function GetRegularPolygonVertices(ByRef fx As Single, ByRef fy As Single, ByRef R As Single, ByRef nVert As Integer, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Boolean
		Dim i As Integer
		Dim stepAng As Double
		Dim cs As Double
		Dim sn As Double
		Dim px As Double
		Dim py As Double
		Dim nx As Double
		Dim ny As Double
		Dim x As Double
		Dim y As Double
		
		If nVert < 3 Or R = 0 Then Exit Function
		ReDim xV(nVert + 1)
		ReDim yV(nVert + 1)
		ReDim zV(nVert + 1)
		stepAng = 360 / nVert
		cs = FnCosD(stepAng)
		sn = FnSinD(stepAng)
		px = R
		py = 0
		' Each pass stores the current point and then rotates it by the step angle in Double
		' precision, so slot 1 holds the start (R, 0).
		For i = 2 To nVert + 1
			nx = cs * px - sn * py
			ny = sn * px + cs * py
			x = px + fx
			y = py + fy
			xV(i - 1) = x
			yV(i - 1) = y
			px = nx
			py = ny
		Next
		xV(nVert + 1) = xV(1)
		yV(nVert + 1) = yV(1)
		GetRegularPolygonVertices = True
	End Function
	
	''' <summary>
	''' Polyline for the arc centred at (xc1, yc1), running counter-clockwise from (x1, y1) to (x2,
	''' y2). The radius comes from the start point only. If both points lie at the same angle, the
	''' whole circle is returned instead. With fClosed the arrays get one extra slot, which
	''' Arc3Points fills with a return to the start. The arrays are sized here and later trimmed to
	''' the points actually produced.
	''' </summary>
	Public Function GetArcVertices(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef nVert As Integer, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByRef fClosed As Boolean = True) As Boolean
		Dim z1 As Single
		Dim z2 As Single
		Dim zc1 As Single
		Dim R As Single
		Dim ang1 As Single
		Dim ang2 As Single
		Dim angM As Single
		Dim xr As Single
		Dim yr As Single
		Dim zr As Single
		
		On Error GoTo Trap
		If nVert < 3 Then Exit Function
		Distance(x1, y1, xc1, yc1, R)
		If R = 0 Then Exit Function
		FindRealAngle(x1, y1, xc1, yc1, ang1)
		FindRealAngle(x2, y2, xc1, yc1, ang2)
		If ang1 = ang2 Then
			GetArcVertices = GetCircleVertices(xc1, yc1, R, nVert, xV, yV, zV)
			Exit Function
		End If
		If fClosed Then
			nVert = nVert + 1
		End If
		ReDim xV(nVert)
		ReDim yV(nVert)
		ReDim zV(nVert)
		' angM is the middle of the counter-clockwise sweep from ang1 to ang2: directly between
		' them when ang1 < ang2, otherwise across 0°. Example: ang1 = 350 and ang2 = 10 give 10 +
		' 170 + 180 = 360, the midpoint of that 20° sweep.
		If ang1 < ang2 Then
			angM = ang1 + (ang2 - ang1) / 2
		Else
			angM = ang2 + (ang1 - ang2) / 2 + 180
		End If
		' The point on the circle at angM tells Arc3Points which of the two possible arcs between
		' the end points to trace.
		xr = xc1 + FnCos(angM) * R
		yr = yc1 + FnSin(angM) * R
		zr = 0
		GetArcVertices = GetArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xr, yr, zr, nVert, xV, yV, zV, fClosed)
		Exit Function
Trap: 
		GetArcVertices = False
	End Function
	
	''' <summary>
	''' Takes the point budget from the upper bound the caller gave xV, which must be at least 3. It
	''' then hands off to Arc3Points with the radius measured from the start point; the z arguments
	''' are passed through as received.
	''' </summary>
	Private Function GetArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single, ByRef nVert As Integer, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef fClosed As Boolean) As Boolean
		Dim nPts As Single
		Dim R As Single
		GetArc = False
		nPts = UboundSngX(xV)
		If Not (nPts < 3) Then
			Distance(x1, y1, xc1, yc1, R)
			GetArc = Arc3Points(xc1, yc1, zc1, R, x1, y1, x2, y2, xr1, yr1, nPts, xV, yV, zV, fClosed)
		End If
	End Function
	
	''' <summary>
	''' Traces the arc through the start, the end and the guide point (NewX, NewY), filling xV/yV
	''' from index 1. The arc is the sweep between start and end that contains the guide angle.
	''' Points come at fixed angular steps, with the exact start and end written in place of their
	''' computed counterparts and consecutive duplicates skipped; the arrays are then trimmed to the
	''' count used. Start and end are ByRef all the way back to the public caller, so every swap
	''' made here is undone before returning.
	''' </summary>
	Private Function Arc3Points(ByRef Xc As Single, ByRef Yc As Single, ByRef zc As Single, ByRef R As Single, ByRef Startx As Single, ByRef Starty As Single, ByRef Endx As Single, ByRef Endy As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef ArcPoints As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef fClosed As Boolean) As Boolean
		Dim swapped As Short
		Dim angEnd As Single
		Dim angStart As Single
		Dim angNew As Single
		Dim ang As Single
		Dim stepAng As Single
		Dim angN As Single
		Dim nLoop As Short
		Dim iCnt As Short
		Dim yPt As Single
		Dim xPt As Single
		Dim nPts As Single
		Dim yPrev As Single
		Dim xPrev As Single
		Dim steps As Single
		
		nPts = ArcPoints
		If nPts <= 1 Then Exit Function
		FindRealAngle(Startx, Starty, Xc, Yc, angStart)
		FindRealAngle(Endx, Endy, Xc, Yc, angEnd)
		FindRealAngle(NewX, NewY, Xc, Yc, angNew)
		' The sweep is first set up from the smaller angle to the larger one; swapped records
		' whether start and end have been exchanged.
		If angStart > angEnd Then
			swapped = 1
		Else
			swapped = 0
		End If
		If angStart = angEnd Then Exit Function
		If swapped = 1 Then
			Swap(Startx, Endx)
			Swap(Starty, Endy)
			Swap(angStart, angEnd)
		End If
		' stepAng works out to the span divided by nPts-1 (closed) or by nPts (open), and it is
		' fixed here from the span between the two angles. Example: a 90° span with nPts = 5,
		' closed, gives steps = 4·4 = 16 and stepAng = 22.5°.
		If fClosed Then
			steps = 360 / (angEnd - angStart) * (nPts - 1)
		Else
			steps = 360 / (angEnd - angStart) * nPts
		End If
		stepAng = 360 / steps
		' If the guide angle lies outside [angStart, angEnd], the wanted arc is the other one.
		' Start and end are exchanged, angEnd is pushed past 360 so the loop still counts upward,
		' and swapped is toggled to keep track.
		If angNew > angEnd Or angNew < angStart Then
			Swap(Startx, Endx)
			Swap(Starty, Endy)
			Swap(angStart, angEnd)
			angEnd = 360 + angEnd
			If swapped = 1 Then
				swapped = 0
			Else
				swapped = 1
			End If
		End If
		iCnt = 0
		nLoop = 0
		' Each pass computes a point and stores the previous one, so the last computed point is
		' never stored; the exact end point is appended after the loop instead. Angles beyond 360
		' are folded back before the trigonometry.
		For ang = angStart To angEnd Step stepAng
			nLoop = nLoop + 1
			angN = ang
			If angN > 360 Then angN = angN - 360
			xPt = Xc + R * FnCos(angN)
			yPt = Yc + R * FnSin(angN)
			' On the second pass the previous point is replaced by the exact start, so slot 1 is
			' never a rounded copy of it.
			If nLoop = 2 Then
				xPrev = Startx
				yPrev = Starty
			End If
			' A point exactly equal to the last stored one is skipped, except that the first store
			' always happens.
			If nLoop > 1 And (xPrev <> xPt Or yPrev <> yPt Or iCnt = 0) Then
				Inc_iCnt(iCnt, nPts, xV, yV, zV)
				xV(iCnt) = xPrev
				yV(iCnt) = yPrev
			End If
			xPrev = xPt
			yPrev = yPt
		Next
		' Writes the exact start into slot 1 again.
		If nPts >= 1 Then
			xV(1) = Startx
			yV(1) = Starty
		End If
		' Appends the exact end unless the last stored point already equals it exactly.
		If xV(iCnt) <> Endx Or yV(iCnt) <> Endy Then
			Inc_iCnt(iCnt, nPts, xV, yV, zV)
			xV(iCnt) = Endx
			yV(iCnt) = Endy
		End If
		If fClosed Then
			Inc_iCnt(iCnt, nPts, xV, yV, zV)
			xV(iCnt) = Startx
			yV(iCnt) = Starty
		End If
		' Trims the arrays to the points produced; Inc_iCnt may have grown them beyond the size
		' the caller gave.
		ReDim Preserve xV(iCnt)
		ReDim Preserve yV(iCnt)
		ReDim Preserve zV(iCnt)
		' Restores the caller's start and end order when an odd number of exchanges was made.
		If swapped = 1 Then
			Swap(Startx, Endx)
			Swap(Starty, Endy)
		End If
		If iCnt <> 0 Then Arc3Points = True
	End Function
	
	''' <summary>
	''' Advances the fill counter. When the counter passes the current capacity, the three arrays
	''' grow by ReDim Preserve and the capacity is raised to match, so later growth comes one slot
	''' at a time.
	''' </summary>
	Private Sub Inc_iCnt(ByRef iCnt As Short, ByRef ArcPoints1 As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single)
		iCnt = iCnt + 1
		If iCnt > ArcPoints1 Then
			ReDim Preserve xV(iCnt)
			ReDim Preserve yV(iCnt)
			ReDim Preserve zV(iCnt)
			ArcPoints1 = iCnt
		End If
	End Sub
	
	''' <summary>
	''' Angle opposite side a, in degrees, from the half-angle formula tan(A/2) = sqrt((s−b)(s−c) /
	''' (s(s−a))), with s the half perimeter. problem becomes 1 for a zero side, a zero denominator,
	''' or a negative ratio; the ratio goes negative when the sides break the triangle inequality.
	''' Example: a = 5, b = 4, c = 3 give s = 6 and ratio 2·3/6 = 1, so atan 1 = 45° and the angle
	''' is 90°.
	''' </summary>
	Private Sub FindA1(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef th1 As Single, ByRef problem As Short)
		Dim s As Single
		Dim f As Single
		Dim t As Single
		Dim q As Single
		If a * b * c = 0 Then
			problem = 1
			Exit Sub
		End If
		s = (a + b + c) / 2
		f = s * (s - a)
		If f = 0 Then
			problem = 1
			Exit Sub
		End If
		t = (s - b) * (s - c) / f
		If t < 0 Then
			problem = 1
			Exit Sub
		End If
		q = Math.Sqrt(t)
		th1 = FnArcTan(q) * 2
	End Sub
	
	''' <summary>
	''' Builds a closed four-entry triangle from three measures chosen by Trig: 1 = three sides, 2 =
	''' side, included angle, side, 3 = angle, side, angle. Cases 2 and 3 first turn the data into
	''' three sides in D1, D2 and d3, overwriting those ByRef inputs, which reach back to the public
	''' callers' variables. Vertex 1 is then placed at the origin, vertex 2 at (D1, 0), and vertex 3
	''' at distance d3 along the angle opposite D2. The arrays are resized to 4 even when problem
	''' ends as 1.
	''' </summary>
	Private Sub SolveAnyTriangle(ByRef Trig As Single, ByRef D1 As Single, ByRef D2 As Single, ByRef d3 As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef problem As Short)
		Dim angA As Single
		Dim x0 As Single
		Dim y0 As Single
		Dim xB1 As Single
		Dim yB1 As Single
		Dim xC1 As Single
		Dim yC1 As Single
		Dim sq As Single
		Dim s1 As Single
		Dim s2 As Single
		Dim s3 As Single
		Dim ang1 As Single
		Dim ang2 As Single
		Dim ang3 As Single
		
		ReDim xV(4)
		ReDim yV(4)
		ReDim zV(4)
		problem = 0
		If Trig = 1 Then
			' Three sides: only negative lengths are refused here; FindA1 rejects zero sides and
			' impossible triangles.
			If D1 < 0 Or D2 < 0 Or d3 < 0 Then
				problem = 1
				Exit Sub
			End If
		ElseIf Trig = 2 Then
			' The law of cosines gives the side opposite the angle D2; the swap then leaves the
			' given second side in D2 and the new side in d3. Example: sides 3 and 4 with 90° give
			' 5. The right angle lands at vertex 2, (3, 0), and vertex 3 lands at (3, 4).
			sq = D1 ^ 2 + d3 ^ 2 - 2 * D1 * d3 * FnCos(D2)
			If sq < 0 Then
				problem = 1
				Exit Sub
			End If
			D2 = Math.Sqrt(sq)
			Swap(D2, d3)
		ElseIf Trig = 3 Then
			' Law of sines with the third angle 180 − ang1 − ang2. D2 is taken as the side
			' opposite ang3, s2 as the side opposite ang1, and s3 as the side opposite ang2. A
			' zero sine of ang1 or ang3 stops with problem = 1.
			s1 = D2
			ang2 = d3
			ang1 = D1
			ang3 = 180 - ang1 - ang2
			If FnSin(ang1) = 0 Or FnSin(ang3) = 0 Then
				problem = 1
				Exit Sub
			End If
			s2 = s1 / (FnSin(ang3) / FnSin(ang1))
			s3 = s2 * FnSin(ang2) / FnSin(ang1)
			D1 = s1
			D2 = s2
			d3 = s3
		Else
			Exit Sub
		End If
		' FindA1 receives the sides in the order (opposite, adjacent, adjacent). angA is therefore
		' the angle at the origin between side D1 along x and side d3 toward vertex 3. For sides
		' 3, 4, 5 this is 53.13°, and vertex 3 lands at (3, 4).
		FindA1(D2, d3, D1, angA, problem)
		If problem = 1 Then Exit Sub
		x0 = 0
		y0 = 0
		xB1 = D1
		yB1 = 0
		xC1 = x0 + FnCos(angA) * d3
		yC1 = y0 + FnSin(angA) * d3
		xV(1) = x0
		yV(1) = y0
		xV(2) = xB1
		yV(2) = yB1
		xV(3) = xC1
		yV(3) = yC1
		xV(4) = x0
		yV(4) = y0
	End Sub
	
	''' <summary>
	''' Three sides A1, B1, c1; returns True when they form a triangle. The resulting layout is set
	''' by SolveAnyTriangle.
	''' </summary>
	Public Function GetTriangleVerticesABC(ByRef A1 As Single, ByRef B1 As Single, ByRef c1 As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByRef fClosed As Boolean = True) As Boolean
		Dim trig As Single
		Dim problem As Short
		On Error GoTo Trap
		trig = 1
		problem = 0
		SolveAnyTriangle(trig, A1, B1, c1, xV, yV, zV, problem)
		If problem <> 0 Then Exit Function
		GetTriangleVerticesABC = True
		Exit Function
Trap: 
		GetTriangleVerticesABC = False
	End Function
	
	''' <summary>
	''' Side A1, then the angle c in degrees between A1 and B1, then side B1. SolveAnyTriangle
	''' overwrites the caller's variables: c ends up holding the length that was in B1, and B1 holds
	''' the computed third side.
	''' </summary>
	Public Function GetTriangleVerticesAcB(ByRef A1 As Single, ByRef c As Single, ByRef B1 As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByRef fClosed As Boolean = True) As Boolean
		Dim trig As Single
		Dim problem As Short
		On Error GoTo Trap
		trig = 2
		problem = 0
		SolveAnyTriangle(trig, A1, c, B1, xV, yV, zV, problem)
		If problem <> 0 Then Exit Function
		GetTriangleVerticesAcB = True
		Exit Function
Trap: 
		GetTriangleVerticesAcB = False
	End Function
	
	''' <summary>
	''' b and c are the angles in degrees at the two ends of side A1. On return b, A1 and c hold the
	''' three side lengths.
	''' </summary>
	Public Function GetTriangleVerticesbAc(ByRef b As Single, ByRef A1 As Single, ByRef c As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByRef fClosed As Boolean = True) As Boolean
		Dim trig As Single
		Dim problem As Short
		On Error GoTo Trap
		trig = 3
		problem = 0
		SolveAnyTriangle(trig, b, A1, c, xV, yV, zV, problem)
		If problem <> 0 Then Exit Function
		GetTriangleVerticesbAc = True
		Exit Function
Trap: 
		GetTriangleVerticesbAc = False
	End Function
	
	''' <summary>
	''' Equality within 0.0001 on each axis, tested through FnSamePoint.
	''' </summary>
	Public Function IsSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Boolean
		If FnSamePoint(xa1, ya1, xb1, yb1) = 1 Then
			IsSamePoint = True
		End If
	End Function
	
	''' <summary>
	''' Decodes four consecutive 4-character Single fields starting at positions 1, 5, 9 and 13.
	''' </summary>
	Private Sub GetFourCvs(ByRef Plane As String, ByRef va1 As Single, ByRef vb1 As Single, ByRef vc1 As Single, ByRef vd1 As Single)
		va1 = Cvs(Mid(Plane, 1, 4))
		vb1 = Cvs(Mid(Plane, 5, 4))
		vc1 = Cvs(Mid(Plane, 9, 4))
		vd1 = Cvs(Mid(Plane, 13, 4))
	End Sub
	'//Gives the A,B,C coefficients of the line through two points
	Private Sub LineABC(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef a As Double, ByRef b As Double, ByRef c As Double)
		Dim vx1, vx2, vy1, vy2 As Double
		vx1 = x1
		vy1 = y1
		vx2 = x2
		vy2 = y2
		a = vy1 - vy2
		b = vx2 - vx1
		c = -vx1 * a - vy1 * b
	End Sub
	
	'//Gives 2 lines intersection
	'//*****************************************************************************
	'// Function:	IntersectLine
	'//
	'// Description:	Given both line's equations gives the intersection Point
	'//					for Ans	<>2,it is a "real intersection"
	'// Ans=-1 do not intersects
	'// Ans=0 Intersect 1style,but not on lines
	'// Ans=1 Intersect 2style only on line#1
	'// Ans=2 Intersect 2style only on line#2
	'// Ans=3 Intersect 1style on both lines
	'// Ans=4 Intersect 1style msg out,cant handle it style
	'// Ans=5 Intersect 1style Ret at corners
	'//*****************************************************************************
	Public Sub InterSectLinesX(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef x4 As Single, ByRef y4 As Single, ByRef xin As Single, ByRef yin As Single, ByRef Ans As Short)
		Dim cosc As Double
		Dim oka, okb As Short
		Dim xa As Single
		Dim xb As Single
		Dim ya As Single
		Dim yb As Single
		Dim a1, b1, c1 As Double
		Dim a2, b2, c2 As Double
		LineABC(x1, y1, x2, y2, a1, b1, c1)
		LineABC(x3, y3, x4, y4, a2, b2, c2)
		' Coefficients built from two points are not normalised, so this catches the same line
		' only when both segments give nearly the same raw a, b and c. The ratio tests below catch
		' coefficient sets that differ by a common factor.
		If Math.Abs(a1 - a2) < 0.01 And Math.Abs(b1 - b2) < 0.01 And Math.Abs(c1 - c2) < 0.01 Then
			Ans = -1
			Exit Sub
		End If
		'   ELIMINATE ON CASE
		If a2 = 0 And b2 = 0 Then
			Ans = -1
			Exit Sub
		End If
		If a2 = 0 Then
			' Each branch picks which coefficient ratios to compare according to which coefficient
			' of the second line is zero.
			If Math.Abs(b1 / b2 - c1 / c2) < 0.0001 Then
				Ans = -1
				Exit Sub
			End If
		Else
			If b2 = 0 Then
				If Math.Abs(a1 / a2 - c1 / c2) < 0.0001 Then
					Ans = -1
					Exit Sub
				End If
			Else
				If c2 = 0 Then
					If Math.Abs(a1 / a2 - b1 / b2) < 0.0001 Then
						Ans = -1
						Exit Sub
					End If
					
				Else
					If Math.Abs(a1 / a2 - b1 / b2) < 0.0001 And Math.Abs(a1 / a2 - c1 / c2) < 0.0001 Then
						Ans = -1
						Exit Sub
					End If
				End If
			End If
		End If
		oka = 0
		okb = 0
		Ans = 0
		xin = 0
		yin = 0
		' cosc is the determinant of the two coefficient pairs. Near zero the lines are parallel,
		' and Ans 0 is returned with xin and yin at 0.
		cosc = a1 * b2 - a2 * b1
		If Math.Abs(cosc) < 0.01 Then
			Ans = 0
			Exit Sub
		End If
		' Cramer's rule for a1x + b1y = −c1 and a2x + b2y = −c2.
		xin = -(c1 * b2 - c2 * b1) / cosc
		yin = -(a1 * c2 - a2 * c1) / cosc
		xa = x1
		xb = x2
		ya = y1
		yb = y2
		' Orders each segment's coordinates into a min/max box before testing the point against
		' it.
		If ya >= yb Then
			yb = y1
			ya = y2
		End If
		If xa >= xb Then
			xb = x1
			xa = x2
		End If
		If (((xin >= xa) And (xin <= xb)) Or (Math.Abs(xin - xa) <= 0.01) Or (Math.Abs(xin - xb) <= 0.01)) And (((yin >= ya) And (yin <= yb)) Or (Math.Abs(yin - ya) <= 0.01) Or (Math.Abs(yin - yb) < 0.01)) Then
			' oka and okb are Short, so True is stored as −1. The product of two such flags is 1,
			' which counts as True below.
			oka = True
		End If
		xa = x3
		xb = x4
		ya = y3
		yb = y4
		If ya >= yb Then
			yb = y3
			ya = y4
		End If
		If xa >= xb Then
			xb = x3
			xa = x4
		End If
		If (((xin >= xa) And (xin <= xb)) Or (Math.Abs(xin - xa) <= 0.01) Or (Math.Abs(xin - xb) < 0.01)) And (((yin >= ya) And (yin <= yb)) Or (Math.Abs(yin - ya) <= 0.01) Or (Math.Abs(yin - yb) < 0.01)) Then
			okb = True
		End If
		If oka * okb Then
			' cROSS MESS LIKE
			Ans = 3
			' Exact equality with an input endpoint, with no tolerance.
			If (xin = x1 And yin = y1) Or (xin = x2 And yin = y2) Or (xin = x3 And yin = y3) Or (xin = x4 And yin = y4) Then
				Ans = 5
			End If
		Else
			If oka Then
				Ans = 1
			Else
				If okb Then
					Ans = 2
				Else
					Ans = 4
				End If
			End If
		End If
	End Sub
	'//Gives Vert according to Circle
	'//*****************************************************************************
	'// Function:	TangetFromPointToCircle
	'//
	'// Description:	Given a Point,a Circle and R and Rcenter Gives vertical tangent
	'//
	'//
	'//*****************************************************************************
	Public Sub TangetFromPointToCircle(ByRef x As Single, ByRef y As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef aR As Single, ByRef bR As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef tangDn As Short)
		Dim sel As Single
		Dim ok As Single
		Dim okz As Short
		Dim x10, x20, x10c As Single
		Dim y10, y20, y10c As Single
		Dim y1In, y2In, y1c, y2c As Double
		Dim xA, yA As Double
		Dim bB, ctgl, nl As Double
		Dim A, b As Double
		Dim asd As Double
		Dim Dx1, Dy1, Dx2, Dy2 As Double
		Dim r1, r2 As Double
		tangDn = 0
		If FnZero(aR - bR) <> 0 Then
			sel = aR
			Distance(x, y, x0, y0, ok)
			If ok < sel Then Exit Sub
			'//circle Ok,check tangent point without
			If FnZero(ok - sel) = 1 Then
				NewX = x
				NewY = y
				tangDn = 1
				Exit Sub
			End If
			'//if Exit Sub before,tangent point is not user's point
			
			'//we have a rotation-trasfer from original axeS of circle to
			'//old axeS but the line from userpoint to tangent point
			'//is orthogonal to the line from tangent point to circle center
			
			'//now we Check if we must rotate the axes,if we are on vertical line
			'//in original axes,we donU't need to rotate axes to old orientiation
			okz = 0
			' The solution divides by x − x0. When the point is straight above or below the
			' centre, the axes are exchanged by swapping x with y and x0 with y0. These are the
			' caller's ByRef variables, so they are swapped back at the end.
			If FnZero(x - x0) = 1 Then
				okz = 1
				Swap(x, y)
				Swap(x0, y0)
			End If
			'//5.first we find the tangent circle with polar equation tangent
			'//expansion to |theta2=theta+|-90|
			'//the x0 global param is -r; theta2:-180...0,so 0<=theta<=180
			'//using theta=| atan(tg(theta)),take the 0....90 last part of circle
			'//for tangent point,and 90....180 last part of circle for tangent point
			'//find tangent point on the circle
			'//the values of the polar circle is in the new (rotated) axes
			'//if we want to change the tangent point we must change these Value etc.
			
			xA = x0
			yA = y0
			bB = sel
			y1In = y
			y2In = x
			' The tangent point T satisfies the circle equation and (T − P)·(T − C) = 0.
			' Subtracting the two equations gives the straight line (x − xA)·X + (y − yA)·Y = bB²
			' + x·xA − xA² + y·yA − yA², which Dy1 and Dy2 below solve for X. Substituting that
			' line into the circle gives the quadratic A·Y² + ctgl·Y + nl = 0.
			y1c = y1In - yA
			y2c = y2In - xA
			Dx1 = y2In * xA
			Dx2 = y1In * yA
			asd = y1c / y2c
			A = (asd ^ 2) + 1
			b = (bB ^ 2) + Dx1 - (xA ^ 2) + Dx2 - (yA ^ 2)
			
			ctgl = -2 * y1c * b / y2c ^ 2
			ctgl = ctgl + 2 * xA * y1c / y2c - 2 * yA
			nl = (b / y2c) ^ 2 + xA ^ 2 + yA ^ 2 - bB ^ 2
			nl = nl - 2 * xA * ((bB ^ 2) + Dx1 - (xA ^ 2) + Dx2 - (yA ^ 2)) / y2c
			
			' Example: centre (0,0), R = 1 and point (2,0) give the quadratic Y² − 0.75 = 0, so Y
			' = ±0.866. The line then gives X = 0.5, and the tangent points are (0.5, ±0.866).
			SolveSystem2(A, ctgl, nl, r1, r2, tangDn)
			
			' SolveSystem2 sets tangDn to 0 when there is no real root, which leaves NewX and NewY
			' as the hint.
			If tangDn = 1 Then
				Dy1 = ((bB ^ 2) + Dx1 - (xA ^ 2) - r1 * y1c + Dx2 - (yA ^ 2)) / y2c
				Dy2 = ((bB ^ 2) + Dx1 - (xA ^ 2) - r2 * y1c + Dx2 - (yA ^ 2)) / y2c
				If okz = 1 Then
					Swap(Dy1, r1)
					Swap(Dy2, r2)
				End If
				x10 = Dy1
				y10 = r1
				x20 = Dy2
				y20 = r2
				' x10c and y10c are reused here as the hint's distances to the two candidates. The
				' nearer candidate wins, and on a tie the first one is kept.
				Distance(NewX, NewY, x10, y10, x10c)
				Distance(NewX, NewY, x20, y20, y10c)
				NewX = x10
				NewY = y10
				If y10c < x10c Then
					NewX = x20
					NewY = y20
				End If
			End If
			If okz = 1 Then
				Swap(x, y)
				Swap(x0, y0)
			End If
		End If
	End Sub
	'//Gives Vert according to Circle
	'//*****************************************************************************
	'// Function:	QuadrantFromPointToEllipse
	'//
	'// Description:	Given a Point,a Ellipse and R and Rcenter Gives Vert tangent
	'//
	'//
	'//*****************************************************************************
	Public Sub QuadrantFromPointToEllipse(ByRef x As Single, ByRef y As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef aR As Single, ByRef bR As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef QuadDn As Short)
		Dim i, j As Short
		Dim sel As Single
		Dim mn As Single
		QuadDn = 0
		If FnZero(aR - bR) = 0 Or FnSamePoint(NewX, NewY, x0, y0) = 1 Then Exit Sub
		sel = aR
		'first pass: we create the vertice
		'second pass ws look for user nearest vertice
		Dim xwq() As Single
		Dim ywq() As Single
		Dim zwq() As Single
		ReDim xwq(4)
		ReDim ywq(4)
		ReDim zwq(4)
		xwq(1) = x0 - sel : ywq(1) = y0
		xwq(2) = x0 + sel : ywq(2) = y0
		xwq(3) = x0 : ywq(3) = y0 - sel
		xwq(4) = x0 : ywq(4) = y0 + sel
		For i = 1 To 4
			Distance(NewX, NewY, xwq(i), ywq(i), zwq(i))
		Next 
		
		j = 0
		mn = zwq(1)
		For i = 1 To 4
			' The <= test lets a later point win a tie. j is at least 1 after this loop because
			' the first comparison always succeeds.
			If zwq(i) <= mn Then
				j = i
				mn = zwq(i)
			End If
		Next 
		If j Then
			QuadDn = 1
			NewX = xwq(j)
			NewY = ywq(j)
		End If
		Erase xwq
		Erase ywq
		Erase zwq
	End Sub
	
	'//Gives Circle given three Point
	'//*****************************************************************************
	'// Function:	CircleFromThreePoints
	'//
	'// Description:	Given 3 Points,gives the equation of Circle as Function of x
	'// throug given 3 Points (also works for 2D=3D/3D=2D)
	'//
	'//
	'//*****************************************************************************
	Public Function CircleFromThreePoints(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef Xc As Single, ByRef Yc As Single, ByRef R As Single) As Boolean
		Dim i As Short
		Dim A As Double
		Dim a2 As Double
		Dim A3 As Double
		Dim xa As Double
		Dim yA As Double
		Dim xB As Double
		Dim ya2 As Double
		Dim x3d As Double
		Dim y3d As Double
		
		CircleFromThreePoints = False
		If FnSamePoint(x1, y1, x2, y2) = 1 Or (FnSamePoint(x1, y1, x3, y3) = 1) Or (FnSamePoint(x3, y3, x2, y2) = 1) Then Exit Function
		' //test for degenerate caseS
		If FnZero(x1 - x2) = 1 And FnZero(x1 - x3) = 1 Then Exit Function
		If FnZero(y1 - y2) = 1 And FnZero(y1 - y3) = 1 Then Exit Function
		
		i = 0
		' The centre's x is found by dividing by x1 − x2. When those two are equal, points 1 and 3
		' are exchanged for the computation and exchanged back before returning, because they are
		' the caller's variables.
		If FnZero(x1 - x2) = 1 Then
			i = 1
		Else
			i = 0
		End If
		If (i = 1) Then
			Swap(x1, x3)
			Swap(y1, y3)
		End If
			
		'// if one line is of the form y=constant,create circle by switching points
		xa = x1
		yA = y1
		xB = x2
		ya2 = y2
		x3d = x3
		y3d = y3
		' A ends up as the centre's y, taken from the perpendicular-bisector equations of pairs
		' 1–2 and 3–2 with x eliminated. A3 then gives the centre's x from the 1–2 bisector.
		A = (((xa ^ 2) - (xB ^ 2) + (yA ^ 2) - (ya2 ^ 2)) * (x3d - xB)) - (((x3d ^ 2) - (xB ^ 2) + (y3d ^ 2) - (ya2 ^ 2)) * (xa - xB))
		a2 = 2 * ((yA - ya2) * (x3d - xB) - (y3d - ya2) * (xa - xB))
		If a2 <> 0 Then
			A = A / a2
			A3 = xa ^ 2 - xB ^ 2 + yA ^ 2 - ya2 ^ 2 - (2 * (A * (yA - ya2)))
			a2 = 2 * (xa - xB)
			If a2 <> 0 Then
				A3 = A3 / a2
				Xc = A3
				Yc = A
				Distance(x1, y1, Xc, Yc, R)
				If R <> 0 Then CircleFromThreePoints = True
			End If
		End If
		If i = 1 Then
			Swap(x1, x3)
			Swap(y1, y3)
		End If
	End Function
	
	'//Gives verticaly from a Point to a Line
	'//*****************************************************************************
	'// Function:	VertFromPointToLine
	'//
	'// Description:	Given a Point and a line give the vertical Point from Point
	'//to line
	'//
	'//
	'//*****************************************************************************
	Public Sub VertFromPointToLine(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xp As Single, ByRef yp As Single)
		Dim c1, a1, b1, b2, a2, c2 As Double
		Dim ax1, bx1, x0Pol, y0Pol As Double
		Dim xd1, yd1, xd2, yd2 As Double
		Dim xr, yr As Double
		
		'Verticaly from a Point to a Line
		
		If x1 = x2 And y1 = y2 Then
			xp = x1
			yp = y1
			Exit Sub
		End If
		If FnZero(x1 - x2) = 1 Then
			xp = x1
			yp = y0
			Exit Sub
		End If
		If FnZero(y1 - y2) = 1 Then
			xp = x0
			yp = y1
			Exit Sub
		End If
		x0Pol = x0
		y0Pol = y0
		xd1 = x1
		yd1 = y1
		xd2 = x2
		yd2 = y2
		
		c1 = yd2 * xd1 - yd1 * xd2
		a1 = yd1 - yd2
		b1 = xd1 - xd2
		ax1 = a1 / b1
		bx1 = c1 / b1
		c2 = c1 / a1
		b2 = b1 / a1
		' In the example a1 = b1 = −2 and c1 = 0, so ax1 = b2 = 1, c2 = 0 and a2 = 2. Then xr =
		' −2/2 + 0 + 2 = 1 and yr = 2/2 = 1.
		a2 = c2 + (ax1 * y0Pol) + x0Pol
		xr = -a2 / (b2 ^ 2 + 1) + (ax1 * y0Pol) + x0Pol
		yr = a2 / (b2 + ax1)
		xp = xr
		yp = yr
		
	End Sub
	
	'
	'//Gives line's center
	'//*****************************************************************************
	'// Function:	LineCenter
	'//
	'// Description:	Given one Line gives line Center
	'//
	'//
	'//*****************************************************************************
	Public Sub LineCenter(ByRef x1m As Single, ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, ByRef xb As Single, ByRef yb As Single)
		Dim xs1, ys1, xs2, ys2 As Single
		If x1m = x2m And y1m = y2m Then
			xb = x1m
			yb = y1m
			Exit Sub
		End If
		xs1 = x1m
		ys1 = y1m
		xs2 = x2m
		ys2 = y2m
		SwapSingle(xs1, ys1, xs2, ys2)
		xb = xs1 + (xs2 - xs1) / 2
		yb = ys1 + (ys2 - ys1) / 2
	End Sub
	
	'//Transform a Line format from Point form to Equation form
	'//*****************************************************************************
	'// Function:	LineEquation
	'//
	'// Description:	Given Point1 and Point2 of a Line returns the Equation form
	'//						Ax+Bx+C=0
	'//*****************************************************************************
	Public Sub LineEquation(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef a As Single, ByRef b As Single, ByRef c As Single)
		Dim c1 As Double
		Dim b1 As Double
		Dim a1 As Double
		' //Sign of C??
		LineABC(x1, y1, x2, y2, a1, b1, c1)
		b = b1
		a = a1
		c = c1
	End Sub
	
	
	' //Gives line to line intersection
	' //*****************************************************************************
	' // Function:   InterSectLines
	' //
	' // Description: Given 2 Lines returns the intersection as xn,yn
	' //
	' // dne
	' // 0 do not intersects
	' // 1 intersects
	' // 2 is on line ends or extension
	' //---------------------------------------------
	' //*****************************************************************************
	Public Function InterSectLines(ByVal xa1 As Single, ByVal ya1 As Single, ByVal xa2 As Single, ByVal ya2 As Single, ByVal xb1 As Single, ByVal yb1 As Single, ByVal xb2 As Single, ByVal yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short) As Boolean
		
		' Intersects the infinite lines through two segments and grades the result in dne. The
		' values are: 0 for no single intersection; 1 for a point on the lines but outside at
		' least one segment; 2 for a point on both segments. Returns True for dne 1 or 2. The
		' segment parameters are ByVal, so the caller's points are never moved, but xn and yn can
		' be snapped to a segment endpoint by CheckPointOnLine.
		InterSection(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, dne)
		If dne <> 0 Then
			Dim ok As Single
			' ok counts how many of the two segments contain the point; each CheckPointOnLine call
			' adds one when its segment does.
			ok = 0
			CheckPointOnLine(xa1, ya1, xa2, ya2, xn, yn, ok)
			CheckPointOnLine(xb1, yb1, xb2, yb2, xn, yn, ok)
			If ok = 2 Then
				dne = 2
			End If
			InterSectLines = True
		End If
	End Function
	
	''' <summary>
	''' Core line-line solver. LineEquation is bound as (B, A, c), so here B holds y1 − y2 and A
	''' holds x2 − x1. Zero-length segments and near-parallel pairs (|D| &lt; 0.00001) leave dne at
	''' 0. Shared endpoints are returned directly with dne 2. A vertical segment meeting a
	''' horizontal one is solved without the determinant, with dne 1. Everything else uses Cramer's
	''' rule in Double, also with dne 1.
	''' </summary>
	Private Sub InterSection(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xn As Single, ByRef yn As Single, ByRef dne As Short)
		Dim A, B, c As Single
		Dim a2, B2, c2 As Single
		Dim D As Single
		Dim det As Double
		Dim x1, y1, x2, y2, x3, x4 As Double
		Dim Dx, Dy As Double
		
		dne = 0
		LineEquation(xa1, ya1, xa2, ya2, B, A, c)
		If (Math.Abs(B) + Math.Abs(A)) = 0 Then Exit Sub
		LineEquation(xb1, yb1, xb2, yb2, B2, a2, c2)
		If (Math.Abs(B2) + Math.Abs(a2)) = 0 Then Exit Sub
		' //TEST FOR DEGENERATE CASES
		D = B * a2 - A * B2
		If FnZeroS(D) = 1 Then Exit Sub
		If (FnZeroS(xa1 - xb1) = 1) And (FnZeroS(ya1 - yb1) = 1) Then
			xn = xa1 : yn = ya1 : dne = 2 : Exit Sub
		ElseIf (FnZeroS(xa1 - xb2) = 1) And (FnZeroS(ya1 - yb2) = 1) Then
			xn = xa1 : yn = ya1 : dne = 2 : Exit Sub
		End If
		If (FnZeroS(xa2 - xb1) = 1) And (FnZeroS(ya2 - yb1) = 1) Then
			xn = xa2 : yn = ya2 : dne = 2 : Exit Sub
		ElseIf (FnZeroS(xa2 - xb2) = 1) And (FnZeroS(ya2 - yb2) = 1) Then
			xn = xa2 : yn = ya2 : dne = 2 : Exit Sub
		End If
		' Only the vertical/horizontal pairing is shortcut; its answer combines the vertical
		' segment's x with the horizontal segment's y.
		If (FnZeroS(xa1 - xa2) = 1) And (FnZeroS(yb1 - yb2) = 1) Then
			xn = xa1 : yn = yb1 : dne = 1 : Exit Sub
		ElseIf (FnZeroS(xb1 - xb2) = 1) And (FnZeroS(ya1 - ya2) = 1) Then
			xn = xb1 : yn = ya1 : dne = 1 : Exit Sub
		End If
		' Renamed into Doubles, the system is B·x + A·y = −c and B2·x + a2·y = −c2.
		x1 = B
		x2 = B2
		y1 = A
		y2 = a2
		x3 = -c
		x4 = -c2
		det = (x1 * y2) - (y1 * x2)
		If det <> 0 Then
			Dx = ((y2 * x3) - (y1 * x4)) / det
			Dy = ((x1 * x4) - (x2 * x3)) / det
			xn = Dx
			yn = Dy
			dne = 1
			Exit Sub
		End If
	End Sub
	
	
	''' <summary>
	''' Extends the first segment to meet the second segment's line, but only when the intersection
	''' lies beyond the first segment and on the second; the nearer endpoint of the first segment is
	''' moved. Shared endpoints (dne 2) and parallel lines leave everything unchanged and return
	''' False. Example: (0,0)-(1,0) against (3,−1)-(3,1) moves (1,0) to (3,0).
	''' </summary>
	Public Function ExtendLines(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ix1 As Single, ByRef iy1 As Single, ByRef ix2 As Single, ByRef iy2 As Single) As Boolean
		'//Extend Line to Line intersection
        Dim ok1 As Single
        Dim ok2 As Single
		Dim x0, y0 As Single
		Dim xt, yt As Single
		Dim dne As Short
		ok1 = 0
		ok2 = 0
		InterSection(x1, y1, x2, y2, ix1, iy1, ix2, iy2, x0, y0, dne)
		If dne = 1 Then
			' CheckPointOnLine may snap the point it is given, so it receives copies and x0, y0
			' stay the exact intersection.
			xt = x0
			yt = y0
			CheckPointOnLine(x1, y1, x2, y2, xt, yt, ok1)
			If ok1 <> 1 Then
				xt = x0
				yt = y0
				CheckPointOnLine(ix1, iy1, ix2, iy2, xt, yt, ok2)
				If ok2 = 1 Then
					ExtendLineToPoint(x1, y1, x2, y2, x0, y0)
					ExtendLines = True
				End If
			End If
		End If
	End Function
	
    ''' <summary>
    ''' Makes two segments meet at the intersection of their lines. A segment that does not reach it
    ''' is extended. A segment that passes through it is cut back, keeping the part on the side of
    ''' that segment's pick point (etx, ety). Only a proper intersection (iok 1) is handled.
    ''' Parallel lines and segments that already share an endpoint return False with nothing
    ''' changed.
    ''' </summary>
    Public Function FilletLines(ByRef x11 As Single, ByRef y11 As Single, ByRef x12 As Single, ByRef y12 As Single, ByRef etx1 As Single, ByRef ety1 As Single, ByRef x21 As Single, ByRef y21 As Single, ByRef x22 As Single, ByRef y22 As Single, ByRef etx2 As Single, ByRef ety2 As Single) As Boolean
        Dim xFil, yFil As Single
        Dim xt, yt As Single
        Dim iok As Short
        '//Fillet Lines
        InterSection(x11, y11, x12, y12, x21, y21, x22, y22, xFil, yFil, iok)

        If iok = 0 Then Exit Function
        '//no intersec

        If iok = 1 Then
            Dim ok As Single
            Dim ok2 As Single
            Dim iRet As Single
            ok = 0
            ok2 = 0
            iRet = 1
            xt = xFil
            yt = yFil
            CheckPointOnLine(x11, y11, x12, y12, xt, yt, ok)
            xt = xFil
            yt = yFil
            CheckPointOnLine(x21, y21, x22, y22, xt, yt, ok2)
            If ok = 0 Then
                ExtendLineToPoint(x11, y11, x12, y12, xFil, yFil)
            Else
                ' Mode 0 of TrimLineToPoint keeps the part of the segment on the pick point's side
                ' of the intersection.
                iRet = 0
                TrimLineToPoint(iRet, etx1, ety1, x11, y11, x12, y12, xFil, yFil)
            End If
            If ok2 = 0 Then
                ExtendLineToPoint(x21, y21, x22, y22, xFil, yFil)
            Else
                iRet = 0
                TrimLineToPoint(iRet, etx2, ety2, x21, y21, x22, y22, xFil, yFil)
            End If
            FilletLines = True
        End If
    End Function
    'FILLET ENDS
    '//*****************************************************************************
    '// Function:   OffsetLinePoint
    '//
    '// Description:Universal Point offset to Line used in
    '//  Trim\Extend\Fillet function\etc
    '//*****************************************************************************
    Public Sub OffsetLinePoint(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef x1d As Single, ByRef y1d As Single)
        Dim x1off, y1off As Single
        Dim o1, o2 As Single
        ParallelFromDistance(x1, y1, x2, y2, OffsetD, o1, o2)
        VertFromPointToLine(x1dist, y1dist, x1, y1, x2, y2, x1off, y1off)
        x1d = x1dist - x1off
        y1d = y1dist - y1off
        x1d = Math.Sign(x1d) * o1
        y1d = Math.Sign(y1d) * o2
    End Sub
    'OffsetLinePoint  ENDS

    Public Function TrimLines(ByRef wx1 As Single, ByRef wy1 As Single, ByRef wx2 As Single, ByRef wy2 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef px1 As Single, ByRef py1 As Single) As Boolean
        'Trim Lines (Lines trim Lines)

        Dim xMid As Single
        Dim yMid As Single
        Dim iok As Short

		' Trims segment (x1, y1)-(x2, y2) where the cutting segment w crosses it, dropping the
		' part on the side of the pick point (px1, py1). It needs an intersection lying on both
		' segments (iok 2) that is not already an end of the trimmed segment; otherwise nothing
		' changes and False is returned. Example: a cut at (4,0) on (0,0)-(10,0) with pick (8,0)
		' leaves (0,0)-(4,0).
		InterSectLines(wx1, wy1, wx2, wy2, x1, y1, x2, y2, xMid, yMid, iok)
		If iok = 2 Then
			If (FnZero(x1 - xMid) = 1 And FnZero(y1 - yMid) = 1) Or (FnZero(x2 - xMid) = 1 And FnZero(y2 - yMid) = 1) Then Exit Function
			Dim iRet As Single

			iRet = 1
			' Mode 1 of TrimLineToPoint removes the pick side, the reverse of the mode FilletLines
			' uses.
			TrimLineToPoint(iRet, px1, py1, x1, y1, x2, y2, xMid, yMid)
			TrimLines = True
		End If
	End Function
	
	
	''' <summary>
	''' Moves whichever endpoint is nearer (xn, yn) onto that point; when the distances are equal,
	''' the second endpoint moves.
	''' </summary>
	Private Sub ExtendLineToPoint(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xn As Single, ByRef yn As Single)
		Dim A, b As Single
		Distance(x1, y1, xn, yn, A)
		Distance(x2, y2, xn, yn, b)
		If b > A Then
			x1 = xn
			y1 = yn
			Exit Sub
		End If
		x2 = xn
		y2 = yn
	End Sub
	
	''' <summary>
	''' Cuts the segment at (xn, yn), a point on it. pos1 is the cut's distance from point 1 and
	''' pos2 the pick's distance from point 1. Mode 0 moves the endpoint on the side away from the
	''' pick; mode 1 moves the endpoint on the pick's side. Example on (0,0)-(10,0) with cut (4,0)
	''' and pick (8,0): pos1 = 4 and pos2 = 8, so mode 0 gives (4,0)-(10,0) and mode 1 gives
	''' (0,0)-(4,0).
	''' </summary>
	Private Sub TrimLineToPoint(ByRef mth As Single, ByRef etx1 As Single, ByRef ety1 As Single,
								ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xn As Single, ByRef yn As Single)
		Dim pos1, pos2 As Single
		Distance(x1, y1, xn, yn, pos1)
		Distance(x1, y1, etx1, ety1, pos2)
		If mth = 0 Then
			If pos2 > pos1 Then
				x1 = xn
				y1 = yn
				Exit Sub
			End If
			x2 = xn
			y2 = yn
			Exit Sub
		End If
		If pos2 > pos1 Then
			x2 = xn
			y2 = yn
			Exit Sub
		End If
		x1 = xn
		y1 = yn
	End Sub
	
	''' <summary>
	''' Adds 1 to ok when (x0, y0) is judged to lie on the segment. ok is a running count, so
	''' callers reset it before a series of calls. The first test is only the segment's bounding
	''' box, which is enough for callers whose point already lies on the segment's line. Next, a
	''' point within 0.00001 of an endpoint is snapped onto it. Last, the distances must satisfy
	''' |P1P2| − |P1P| − |PP2| ≈ 0.
	''' </summary>
	Public Sub CheckPointOnLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x0 As Single, ByRef y0 As Single, ByRef ok As Single)
		Dim xs1, ys1, xs2, ys2 As Single
		
		xs1 = x1
		ys1 = y1
		xs2 = x2
		ys2 = y2
		SwapSingle(xs1, ys1, xs2, ys2)
		If (xs1 <= x0 And x0 <= xs2) And (ys1 <= y0 And y0 <= ys2) Then
			ok = ok + 1
			Exit Sub
		End If

		If FnZeroS(x1 - x0) = 1 And FnZeroS(y1 - y0) = 1 Then
			ok = ok + 1
			x0 = x1
			y0 = y1
			Exit Sub
		End If
		If FnZeroS(x2 - x0) = 1 And FnZeroS(y2 - y0) = 1 Then
			'//strictly on range points
			ok = ok + 1
			x0 = x2
			y0 = y2
			Exit Sub
		End If

		Dim d1 As Single
		Dim d2 As Single
		Dim d3 As Single
		Dim ask As Single

		Distance(x1, y1, x2, y2, d3)
		Distance(x1, y1, x0, y0, d1)
		Distance(x2, y2, x0, y0, d2)

		ask = d3 - d1 - d2
		If FnZeroS(ask) = 1 Then ok = ok + 1
	End Sub
	
	
	' //////======================
	' //*****************************************************************************
	' // Function:   Scale2dMat
	' //
	' // Description: Given the data for scaling and a matrix (mat2d) fills
	' //              in the matrix so that the appropriate elements represent
	' //              a transformation that transforms and OLD coordinate system
	' //              into a NEW coordinate system scaled about Px, Py using
	' //              (sclx, scly) scale factors.
	' //*****************************************************************************
	Public Function Scale2dMat(ByRef sclx As Single, ByRef scly As Single, ByRef px As Single, ByRef py As Single, ByRef done As Short, ByRef mat2d(,) As Single) As Boolean
		' Row-vector convention [x y 1]·M: x' = sclx·x + px·(1 − sclx), so (px, py) stays fixed.
		' Example: px = 1 and sclx = 2 map x = 3 to 6 − 1 = 5 and map x = 1 to itself. mat2d must
		' already be at least 3 by 3, used from index 1.
		MATidn(mat2d)
		
		mat2d(1, 1) = sclx
		mat2d(2, 2) = scly
		
		mat2d(3, 1) = px * (1 - sclx)
		mat2d(3, 2) = py * (1 - scly)
		mat2d(3, 3) = 1
		
		done = 1
		Scale2dMat = True
	End Function
	
	
	' //*****************************************************************************
	' // Function:   Move2dMat
	' //
	' // Description: Given the data for moving and a matrix (mat2d) fills
	' //              in the matrix so that the appropriate elements represent
	' //              a transformation that transforms and OLD coordinate system
	' //              into a NEW coordinate system moved to position (MVx, MVy)
	' //              (in old space).
	' //*****************************************************************************
    Public Function Move2dMat(ByRef mvx As Single, ByRef mvy As Single, ByRef done As Short, ByRef mat2d(,) As Single) As Boolean
		' Identity plus the translation (mvx, mvy) in row 3, the row that multiplies the constant
		' 1 of [x y 1].
		MATidn(mat2d)
		mat2d(3, 1) = mvx
		mat2d(3, 2) = mvy
		done = 1
		Move2dMat = True
	End Function
	
	' //MIRROR ROT
	' //*****************************************************************************
	' // Function:   Mirror2dMat
	' //
	' // Description: Given the data for mirroring and a matrix (mat2d) fills
	' //              in the matrix so that the appropriate elements represent
	' //              a transformation that transforms and OLD coordinate system
	' //              into a NEW coordinate system mirrored about the line from
	' //              (Mirx1, Miry1) to (Mirx2, Miry2).
	' //*****************************************************************************
	Public Function Mirror2dMat(ByRef mirx1 As Single, ByRef miry1 As Single, ByRef mirx2 As Single, ByRef miry2 As Single, ByRef done As Short, ByRef mat2d(,) As Single) As Boolean
		Dim i As Short
		Dim ax0 As Single
		Dim B, c As Single
		Dim ay As Single
		Dim xin As Single
		Dim yin As Single
		Dim A0 As Single
		Dim W, w1, w2, w3 As Single
		Dim m3d(3, 3) As Single
		Dim m3d2(3, 3) As Single
		Dim m3d3(3, 3) As Single
		Dim m3d4(3, 3) As Single
		Dim m3d5(3, 3) As Single
		
		done = 0
		MATidn(m3d)
		MATidn(m3d2)
		MATidn(m3d3)
		
		'//X=0,Y=0
		LineEquation(mirx1, miry1, mirx2, miry2, c, B, A0)
		If (Math.Abs(B) + Math.Abs(c)) = 0 Then Exit Function
		'//Ax+By+c=0

		' // Solve for the angle of rotation.
		If B <> 0 Then
			ax0 = -c / B
			ay = -FnArcTan(ax0)
		Else
			ay = -90
		End If

		' A point on the mirror line is found by meeting it with the x-axis, given as the segment
		' (1,0)-(2,0). InterSectLines also reports hits on the infinite lines, so the segment's
		' extent does not matter.
		W = 1
		w1 = 0
		w2 = 2
		w3 = 0

		InterSectLines(mirx1, miry1, mirx2, miry2, W, w1, w2, w3, xin, yin, i)

		' No hit means the mirror line is horizontal, so the y-axis (0,1)-(0,2) is used instead. A
		' horizontal line has ay = 0 and is flipped in y.
		If i = 0 Then
			W = 0
			w1 = 1
			w2 = 0
			w3 = 2
			InterSectLines(mirx1, miry1, mirx2, miry2, W, w1, w2, w3, xin, yin, i)
			If i = 0 Then Exit Function

			If ay = 0 Then
				m3d(2, 2) = -1
			Else
				m3d(1, 1) = -1
			End If
		Else
			' In the usual case the rotated line lies along the x-axis, and m3d negates y.
			If ay = 0 Then
				m3d(1, 1) = -1
			Else
				m3d(2, 2) = -1
			End If
		End If

		' m3d2 moves the found point to the origin and m3d3 moves it back.
		m3d2(3, 1) = -xin
		m3d2(3, 2) = -yin
		m3d3(3, 1) = xin
		m3d3(3, 2) = yin

		' m3d4 rotates counter-clockwise by ay and m3d5 by −ay. They were not passed through
		' MATidn, so the constant slot (3,3) is set by hand, and row 3 stays zero because a
		' rotation carries no translation.
		m3d4(1, 1) = FnCos(ay)
		m3d4(1, 2) = FnSin(ay)
		m3d4(2, 1) = -FnSin(ay)
		m3d4(2, 2) = FnCos(ay)
		m3d4(3, 3) = 1

		m3d5(1, 1) = FnCos(ay)
		m3d5(1, 2) = -FnSin(ay)
		m3d5(2, 1) = FnSin(ay)
		m3d5(2, 2) = FnCos(ay)
		m3d5(3, 3) = 1

		'// translate so line start becomes origin, then rotate the line onto the axis
		MATmul(m3d2, m3d4, done)
		MATputRes(m3d2, done)
		'// mirror about the axis
        MATmul(m3d2, m3d, done)
        MATputRes(m3d2, done)
        '// rotate back
        MATmul(m3d2, m3d5, done)
        MATputRes(m3d2, done)
        '// translate so transformed origin becomes original line start point
        MATmul(m3d2, m3d3, done)
        MATputRes(mat2d, done)
        If done <> 0 Then Mirror2dMat = True
	End Function
	' //TEST
	' //*****************************************************************************
	' // Function:   Rot2dMat
	' //
	' // Description: Given the data for rotating and a matrix (mat2d) fills
	' //              in the matrix so that the appropriate elements represent
	' //              a transformation that transforms and OLD coordinate system
	' //              into a NEW coordinate system rotated theta degrees about
	' //              the point (rotx, roty).  (Positive theta is CCW rotation)
	' //*****************************************************************************
    Public Function Rot2dMat(ByRef theta As Single, ByRef rotx As Single, ByRef roty As Single, ByRef done As Short, ByRef mat2d(,) As Single) As Boolean
		' Counter-clockwise rotation by theta degrees about (rotx, roty). The translation row is
		' chosen so the centre maps to itself: x' = rotx·cos − roty·sin + tx = rotx. Example: 90°
		' about (1,0) gives tx = 1 and ty = −1, and maps (2,0) to (1,1).
		MATidn(mat2d)
		mat2d(1, 1) = FnCos(theta)
		mat2d(1, 2) = FnSin(theta)
		mat2d(2, 1) = -FnSin(theta)
		mat2d(2, 2) = FnCos(theta)
		mat2d(3, 1) = -rotx * (FnCos(theta) - 1) + roty * FnSin(theta)
		mat2d(3, 2) = -roty * (FnCos(theta) - 1) - rotx * FnSin(theta)
		mat2d(3, 3) = 1
		done = 1
		Rot2dMat = True
	End Function
	
	
	' //*****************************************************************************
	' // Function:   Oblique3dMat
	' //
	' // Description: Given the element of lays in the z direction and its
	' //              degree of inclination (alpha) fills in the matrix (mat3d)
	' //              with the data that define the transfermation from the old
	' //              coordinate sistem to the new one.
	' //*****************************************************************************
    Public Function Oblique3dMat(ByRef alpha As Single, ByRef fz As Single, ByRef done As Short, ByRef mat3d(,) As Single) As Boolean
		' Identity with row 3 set so each unit of the third input coordinate shifts x by
		' −fz·cos(alpha) and y by −fz·sin(alpha). Under the row-vector convention used throughout,
		' row 3 is the row that multiplies that coordinate.
		MATidn(mat3d)
		mat3d(3, 3) = 1
		mat3d(3, 1) = -fz * FnCos(alpha)
		mat3d(3, 2) = -fz * FnSin(alpha)
		done = 1
		Oblique3dMat = True
	End Function
	' //****************************************************************************
	' //*****************************************************************************
	' // Function:   Perspective3dMat
	' //
	' // Description: Given the relation that define the view line and the distance
	' //              fo camera the function fills in the matrix(mat3d) with the
	' //              with the data that define the transfermation from one old
	' //              coordinate system(is in space) to the new one.
	' //*****************************************************************************
	Public Function Perspective3dMat(ByRef l As Single, ByRef m As Single, ByRef n As Single, ByRef alphax As Single, ByRef alphay As Single, ByRef zc As Single, ByRef done As Short, ByRef mat3d(,) As Single) As Boolean
		' Builds the 4 by 4 view matrix in this order: rotation about y by alphay, rotation about
		' x by alphax, translation by (l, m, n), then the perspective step, whose (3,4) entry
		' −1/zc makes w depend on z. zc = 0 returns False with mat3d untouched. mat3d must be at
		' least 4 by 4, because MATputRes writes all of Reslt into it.
		done = 0
		If zc <> 0 Then
			Dim mat3d1(4, 4) As Single
			Dim mat3d2(4, 4) As Single
			Dim mat3d3(4, 4) As Single
			Dim mat3d4(4, 4) As Single
			done = 0
			mat3d1(1, 1) = FnCos(alphay)
			mat3d1(1, 3) = -FnSin(alphay)
			mat3d1(2, 2) = 1
			mat3d1(3, 1) = FnSin(alphay)
			mat3d1(3, 3) = FnCos(alphay)
			mat3d1(4, 4) = 1
			mat3d2(1, 1) = 1
			mat3d2(2, 2) = FnCos(alphax)
			mat3d2(2, 3) = FnSin(alphax)
			mat3d2(3, 2) = -FnSin(alphax)
			mat3d2(3, 3) = FnCos(alphax)
			mat3d2(4, 4) = 1
			mat3d3(1, 1) = 1
			mat3d3(2, 2) = 1
			mat3d3(3, 3) = 1
			mat3d3(3, 4) = -1 / zc
			mat3d3(4, 4) = 1
			' //    Move along the view line to the camera point
			MATidn(mat3d4)
			mat3d4(4, 1) = l
			mat3d4(4, 2) = m
			mat3d4(4, 3) = n
			' //    rotate the camera to the view point
			MATmul(mat3d1, mat3d2, done)
			MATputRes(mat3d, done)
			' //    move along the view line to the camera point
			MATmul(mat3d, mat3d4, done)
			MATputRes(mat3d, done)
			' //    move along the view  to the view point
			MATmul(mat3d, mat3d3, done)
			MATputRes(mat3d, done)
			If done <> 0 Then Perspective3dMat = True
		End If
	End Function
	' //****************************************************************************
	' //*****************************************************************************
	' // Function: Axonometric3dMat
	' //
	' // Description: Given the degree of incline of die line from the view point towards
	' // to space and the degree of incline of die secondary line( in the view plane),
	' // fills in the matrix (mat3d) with the data that define the transfirmation from
	' // one old coordinate system(is in space ) to the new one up
	' //*****************************************************************************
	Public Function Axonometric3dMat(ByRef alphax As Single, ByRef alphay As Single, ByRef done As Short, ByRef mat3d(,) As Single) As Boolean
		
		' Rotation about y by alphay followed by rotation about x by alphax. It uses the 4 by 4
		' row-vector form of Perspective3dMat, with no translation or perspective step.
		Dim mat3d1(4, 4) As Single
		Dim mat3d2(4, 4) As Single
		done = 0
		mat3d1(1, 1) = FnCos(alphay)
		mat3d1(1, 3) = -FnSin(alphay)
		mat3d1(2, 2) = 1
		mat3d1(3, 1) = FnSin(alphay)
		mat3d1(3, 3) = FnCos(alphay)
		mat3d1(4, 4) = 1
		mat3d2(1, 1) = 1
		mat3d2(2, 2) = FnCos(alphax)
		mat3d2(2, 3) = FnSin(alphax)
		mat3d2(3, 2) = -FnSin(alphax)
		mat3d2(3, 3) = FnCos(alphax)
		mat3d2(4, 4) = 1
		' //rotate about y-axes
		MATmul(mat3d1, mat3d2, done)
		MATputRes(mat3d, done)
		If done <> 0 Then Axonometric3dMat = True
	End Function
	
	'//Gives a distance between two points
	'//*****************************************************************************
	'// Function:   Distance,distancex
	'//
	'// Description:Given x1,y1 and x2,y2 returns the distance between the Point
	'//                  as variable
	'//*****************************************************************************
	Public Sub Distance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef d As Single)
		' Euclidean distance computed in Double and written into the Single d.
		Dim A As Double
		Dim b As Double
		Dim c As Double
		Dim ax1 As Double
		Dim ax2 As Double
		Dim ay1 As Double
		Dim ay2 As Double
		Dim B1 As Double
		ax1 = x1
		ay1 = y1
		ax2 = x2
		ay2 = y2
		A = (ax1 - ax2) ^ 2
		b = (ay1 - ay2) ^ 2
		B1 = A + b
		c = Math.Sqrt(B1)
		d = c
	End Sub
	''' <summary>
	''' Same distance as Distance but returned as a Double, for use where lengths are summed.
	''' </summary>
	Private Function DistanceX(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) As Double
		Dim A As Double
		Dim b As Double
		Dim c As Double
		Dim ax1 As Double
		Dim ax2 As Double
		Dim ay1 As Double
		Dim ay2 As Double
		Dim B1 As Double
		ax1 = x1
		ay1 = y1
		ax2 = x2
		ay2 = y2
		A = (ax1 - ax2) ^ 2
		b = (ay1 - ay2) ^ 2
		B1 = A + b
		c = Math.Sqrt(B1)
		DistanceX = c
	End Function
	
	' //Given a line and a distance,gives a paralell line at distance
	' //*****************************************************************************
	' // Function:   ParallelFromDistance
	' //
	' // Description: Given a Line and a distance gives a paralell distance from
	' //              x1,y1 along x2,y2 <=LnDistance signed
	' //              positive offset is toward left for X offset and up in Y offset
	' //              of first -x -y Point that is the verrtex
	' //*****************************************************************************
	Public Sub ParallelFromDistance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef PdistX As Single, ByRef PdistY As Single)
        ' Sizes of the x and y components of a perpendicular offset of length OffsetD: the sine
        ' and cosine of the line's inclination times OffsetD. Both components carry OffsetD's
        ' sign, so OffsetLinePoint supplies the direction. A vertical line gives (OffsetD, 0) and
        ' a horizontal one gives (0, OffsetD). Example: at 45° with OffsetD = 1.414, both
        ' components are 1.
        Dim Angleb As Single
        Dim A As Single
        Dim b As Single
        Dim c As Single

        PdistX = 0
		PdistY = 0
		
		If FnZero(x1 - x2) = 1 Then
			PdistX = OffsetD
			Exit Sub
		ElseIf FnZero(y1 - y2) = 1 Then 
			PdistY = OffsetD
			Exit Sub
		End If
		' Bound as (b, A, c), so b = y1 − y2 and A = x2 − x1, and −b/A is the slope.
		LineEquation(x1, y1, x2, y2, b, A, c)
		If (Math.Abs(b) + Math.Abs(A)) = 0 Then Exit Sub
		If A <> 0 Then
			Angleb = -(b / A)
			Angleb = FnArcTan(Angleb)
		Else
			Angleb = 90
		End If
		PdistX = FnSin(Math.Abs(Angleb)) * OffsetD
		PdistY = FnCos(Math.Abs(Angleb)) * OffsetD
		' //Relative positive distance from first Point toward they are set to
		' //orthogonal
	End Sub
	
	'//Given 3 Points gives the angle between the two lines formed
	'//vertex can be selected as : x-y =Ecnter
	'//point one x3,y3
	'//point two son x4,y4
	
	Private Sub FindRealAngle(ByRef x As Single, ByRef y As Single, ByRef Xc As Single, ByRef Yc As Single, ByRef theta As Single)
		
		' Direction of (x, y) seen from (Xc, Yc), in degrees with 0 ≤ θ < 360, counter-clockwise
		' from +x. Coincident points give 0, and near-vertical or near-horizontal directions
		' (0.0001 tolerance) are set exactly. Otherwise the absolute arctangent of the slope is
		' placed in its quadrant: (−1, −1) seen from the origin gives 45 and then 180 + 45 = 225.
		If Xc = x And Yc = y Then
			theta = 0
			Exit Sub
		End If
		
		If FnZero(Xc - x) = 1 Then
			If Yc < y Then
				theta = 90
			Else
				theta = 270
			End If
			Exit Sub
		End If
		
		If FnZero(Yc - y) = 1 Then
			If Xc < x Then
				theta = 0
			Else
				theta = 180
			End If
			Exit Sub
		End If
		
		theta = (Yc - y) / (Xc - x)
		theta = FnArcTan(theta)
		theta = Math.Abs(theta)
		' Quadrant fix-up; the first quadrant (x ≥ Xc, y ≥ Yc) keeps the plain arctangent.
		If x >= Xc And y < Yc Then
			theta = 360 - theta
		ElseIf x < Xc And y < Yc Then 
			theta = 180 + theta
		ElseIf x < Xc And y >= Yc Then 
			theta = 180 - theta
		End If
	End Sub
	
	''' <summary>
	''' Applies a 3 by 3 affine matrix to one point as [x y 1]·mat2, going through MATmul and the
	''' shared Reslt. The point changes only when the multiply succeeded; a matrix whose first
	''' dimension is not 3 leaves it alone.
	''' </summary>
	Public Sub Transform2xy(ByRef x As Single, ByRef y As Single, ByRef mat2 As Single(,))
		Dim mat1(1, 3) As Single
		Dim ok As Short
		mat1(1, 1) = x
		mat1(1, 2) = y
		mat1(1, 3) = 1
		
		MATmul(mat1, mat2, ok)
		MATputRes(mat1, ok)
		If ok = 1 Then
			x = mat1(1, 1)
			y = mat1(1, 2)
		End If
	End Sub
	
	'//*****************************************************************************
	'// Function:   MATmul (a,b,done)
	'//
	'// Description: Matrix multiply A times B.  If both A and B are valid matricies
	'//              then "Reslt" will be filled with A*B, and "done" will be set to
	'//              TRUE.
	'//*****************************************************************************
	Public Sub MATmul(ByRef a As Single(,), ByRef b As Single(,), ByRef done As Short)
		' Multiplies a by b over 1-based indices into Reslt; row and column 0 are ignored. A done
		' of −1 on entry means an earlier step failed, and the call does nothing, which lets a
		' chain of multiplies carry the failure along. A size mismatch sets done to −1 and success
		' sets it to 1.
		Dim Ra, ca, rb, cb As Single
		Dim i, j As Short
		Dim k As Short
		
		If done <> -1 Then
			done = 0
			Ra = UBound(a, 1)
			ca = UBound(a, 2)
			rb = UBound(b, 1)
			cb = UBound(b, 2)
			
			If ca <> rb Then
				done = -1
				Exit Sub
			End If
			
			' ReDim clears Reslt to zeros, which the accumulating inner loop relies on.
			ReDim Reslt(Ra, cb)
			For i = 1 To Ra
				For j = 1 To cb
					For k = 1 To ca
						Reslt(i, j) = Reslt(i, j) + (a(i, k) * b(k, j))
					Next 
				Next 
			Next 
			done = 1
		End If
	End Sub
	''' <summary>
	''' Sets the 1-based part of a to the identity; row and column 0 are not touched.
	''' </summary>
	Public Sub MATidn(ByRef a As Single(,))
		Dim i, j As Short
		Dim Ra, ca As Single
		Ra = UBound(a, 1)
		ca = UBound(a, 2)
		For i = 1 To Ra
			For j = 1 To ca
				If i = j Then
					a(i, j) = 1
				Else
					a(i, j) = 0
				End If
			Next 
		Next 
	End Sub
	''' <summary>
	''' Copies Reslt into a only when done is 1, and then always erases Reslt, so a product can be
	''' read out only once. a must be at least as large as Reslt.
	''' </summary>
	Public Sub MATputRes(ByRef a As Single(,), ByRef done As Short)
		Dim i, j As Short
		Dim Ra, ca As Single
		If done = 1 Then
			Ra = UBound(Reslt, 1)
			ca = UBound(Reslt, 2)
			For i = 1 To Ra
				For j = 1 To ca
					a(i, j) = Reslt(i, j)
				Next 
			Next 
		End If
		
		Erase Reslt
	End Sub
	
	''' <summary>
	''' Cosine of an angle in degrees. FnSin, FnSinD, FnCosD and FnTan use the same conversion
	''' a/180·pi; the D versions work in Double.
	''' </summary>
	Public Function FnCos(ByRef a As Single) As Single
		Dim ap As Double
		ap = Math.Cos(a / 180 * pi)
		FnCos = ap
	End Function
	
	Public Function FnSin(ByRef a As Single) As Single
		Dim ap As Double
		ap = Math.Sin(a / 180 * pi)
		FnSin = ap
	End Function
	Private Function FnSinD(ByRef a As Double) As Double
		Dim ap As Double
		ap = Math.Sin(a / 180 * pi)
		FnSinD = ap
	End Function
	Private Function FnCosD(ByRef a As Double) As Double
		Dim ap As Double
		ap = Math.Cos(a / 180 * pi)
		FnCosD = ap
	End Function
	''' <summary>
	''' Arctangent in degrees, in the range (−90, 90); FindRealAngle resolves quadrants.
	''' </summary>
	Public Function FnArcTan(ByRef a As Single) As Single
		Dim ap As Double
		ap = Math.Atan(a)
		FnArcTan = ap * 180 / pi
	End Function
	''' <summary>
	''' Arcsine in degrees via atan(a / sqrt(1 − a²)). ±1 are handled separately because that
	''' divisor would be zero, and inputs beyond ±1 give 0. Example: 0.5 gives atan(0.577) = 30.
	''' </summary>
	Public Function FnArcSin(ByRef a As Single) As Single
		Dim NewAngle As Single
		Dim Ans As Single
		If a = 1 Or a = -1 Then
			Ans = a * 90
		ElseIf Math.Abs(a) < 1 Then 
			NewAngle = a / Math.Sqrt(1 - (a ^ 2))
			Ans = FnArcTan(NewAngle)
		Else
			Ans = 0
		End If
		FnArcSin = Ans
	End Function
	' //*****************************************************************************
	' // Function:   FnTan
	' //
	' // Description: Given an angle in degrees, compute the tangent.
	' //
	' // Parameters: A - number to compute the tangent of
	' //
	' // Returns:    the tangent of A
	' //*****************************************************************************
	Public Function FnTan(ByRef a As Single) As Single
		Dim ap As Double
		ap = Math.Tan(a / 180 * pi)
		FnTan = ap
	End Function
	''' <summary>
	''' Direction of (x, y) from (Xc, Yc), from 0 to 360 degrees.
	''' </summary>
	Public Sub LineInclination(ByRef x As Single, ByRef y As Single, ByRef Xc As Single, ByRef Yc As Single, ByRef Angle As Single)
		FindRealAngle(x, y, Xc, Yc, Angle)
	End Sub
	''' <summary>
	''' Angle between two lines at the intersection of their infinite lines, measured on the side of
	''' the pick point (px, py). Parallel directions and lines with no intersection give ok = 0. On
	''' success ok = 1, Angle is the sweep containing the pick, and the inputs are replaced: xa1/ya1
	''' and xa2/ya2 become points on the two rays at the pick's distance, xb1/yb1 the intersection,
	''' and xb2 that distance. Example: (1,0)-(5,0) and (0,1)-(0,5) meet at (0,0); a pick at (1,1)
	''' gives 90 and a pick at (−1,−1) gives 270.
	''' </summary>
	Public Sub Angle2Lines(ByRef px As Single, ByRef py As Single, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef Angle As Single, ByRef ok As Single)
		Dim Ax, ay As Single
		Dim thetaa, thetab As Single
		FindRealAngle(xa1, ya1, xa2, ya2, thetab)
		FindRealAngle(xb1, yb1, xb2, yb2, thetaa)
		Dim ok1 As Short
		ok = 0
		If FnZero(thetab - thetaa) = 1 Then Exit Sub
		ok1 = 0
		InterSectLines(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, Ax, ay, ok1)
		If ok1 = 0 Then Exit Sub

		Dim xpa1, ypa1 As Single
		' Each ray is taken through the endpoint that is not the intersection, so its direction
		' points away from the corner.
		If (FnSamePoint(xa1, ya1, Ax, ay) = 1) Then
			xpa1 = xa2
			ypa1 = ya2
		Else
			xpa1 = xa1
			ypa1 = ya1
		End If
		Dim xpb1, ypb1 As Single
		If (FnSamePoint(xb1, yb1, Ax, ay) = 1) Then
			xpb1 = xb2
			ypb1 = yb2
		Else
			xpb1 = xb1
			ypb1 = yb1
		End If
		Dim thetaa1 As Single
		FindRealAngle(xpa1, ypa1, Ax, ay, thetaa1)
		Dim thetaa2 As Single
		FindRealAngle(xpb1, ypb1, Ax, ay, thetaa2)
		
		Dim thetap As Single
		FindRealAngle(px, py, Ax, ay, thetap)
		
		' The rays are ordered by angle. A pick direction lying between them selects the inner
		' angle; otherwise the reflex angle is used.
		If (thetaa1 > thetaa2) Then
			Swap(thetaa1, thetaa2)
		End If
		
		Dim dst As Single
		Distance(px, py, Ax, ay, dst)
		
		ok = 1
		If (thetap >= thetaa1 And thetap <= thetaa2) Then
			Angle = thetaa2 - thetaa1
		Else
			Angle = 360 - (thetaa2 - thetaa1)
		End If
		xa1 = Ax + (FnCos((thetaa1)) * dst)
		ya1 = ay + (FnSin((thetaa1)) * dst)
		xa2 = Ax + (FnCos((thetaa2)) * dst)
		ya2 = ay + (FnSin((thetaa2)) * dst)
		xb1 = Ax
		yb1 = ay
		xb2 = dst
	End Sub
	''' <summary>
	''' Plane ax + by + cz + d = 0 through three points, with the normal taken from the three
	''' cross-product sums. The coefficients are then divided by a if it is non-zero and no larger
	''' in magnitude than b and c; failing that, by b under the same test; otherwise by c. A zero
	''' divisor leaves them as they are. Example: (0,0,1), (1,0,1) and (0,1,1) give a = b = 0, c = 1
	''' and d = −1, that is z = 1.
	''' </summary>
	Public Sub PlaneEquation(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single)
		Dim f As Single
		' //First find A,B,C in Ax + By + Cz + D=0 by direct solution
		' //Newell's
		a = (y1 - y2) * (z1 + z2) + (y2 - y3) * (z2 + z3) + (y3 - y1) * (z3 + z1)
		b = (z1 - z2) * (x1 + x2) + (z2 - z3) * (x2 + x3) + (z3 - z1) * (x3 + x1)
		c = (x1 - x2) * (y1 + y2) + (x2 - x3) * (y2 + y3) + (x3 - x1) * (y3 + y1)
		' //find normalization factor so that max(f1,f2)<=1
		If (a <> 0) And ((Math.Abs(a) <= Math.Abs(b)) And (Math.Abs(a) <= Math.Abs(c))) Then
			f = a
		ElseIf (b <> 0) And ((Math.Abs(b) <= Math.Abs(a)) And (Math.Abs(b) <= Math.Abs(c))) Then 
			f = b
		Else
			f = c
		End If
		If f <> 0 Then
			' //normalization factor
			a = a / f
			b = b / f
			c = c / f
		End If
		
		d = -(a * x1 + b * y1 + c * z1)
	End Sub
	
	''' <summary>
	''' Cramer's rule for the augmented 2 by 3 system a(i,1)·x1 + a(i,2)·x2 = a(i,3). A zero
	''' determinant sets nosolve = 1 and leaves x unchanged. Example: rows (1, 1, 3) and (1, −1, 1)
	''' give x = (2, 1).
	''' </summary>
	Public Sub Solve2x2(ByRef a As Single(,), ByRef x As Single(), ByRef nosolve As Short)
		Dim D1 As Single
		Dim d2 As Single
		Dim D As Single
		nosolve = 0
		D = a(1, 1) * a(2, 2) - a(2, 1) * a(1, 2)
		If D = 0 Then
			nosolve = 1
			Exit Sub
		End If
		D1 = a(1, 3) * a(2, 2) - a(2, 3) * a(1, 2)
		d2 = a(1, 1) * a(2, 3) - a(2, 1) * a(1, 3)
		x(1) = D1 / D
		x(2) = d2 / D
	End Sub
	''' <summary>
	''' Finds a point (Xc, Yc, zc) tied to the line through points 1 and 2 and to the planes (A1,
	''' B1, c1, D1) and (A2, B2, c2, D2); okd = 1 marks success. Note that br, cr and ar hold the x,
	''' y and z differences, in that order. A line parallel to a single axis meets plane 2 alone. A
	''' line with one constant coordinate fixes that coordinate and solves both planes for the other
	''' two. Otherwise z is expressed through x along the line, and both planes are solved for x and
	''' y.
	''' </summary>
	Public Sub IntersecLineAnd2Planes(ByRef A1 As Single, ByRef B1 As Single, ByRef c1 As Single, ByRef D1 As Single, ByRef A2 As Single, ByRef B2 As Single, ByRef c2 As Single, ByRef D2 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Xc As Single, ByRef Yc As Single, ByRef zc As Single, ByRef okd As Short)
		Dim a(2, 3) As Single
		Dim X(2) As Single
		Dim nosolve As Short
		okd = 0
		Dim ar, br, cr As Single
		br = x2 - x1
		cr = y2 - y1
		ar = z2 - z1
		' Only x varies along the line: y and z are taken from point 1, and x comes from plane 2,
		' which needs A2 to be non-zero.
		If FnZeroS(ar) = 1 And FnZeroS(cr) = 1 And FnZeroS(A2) = 0 Then
			zc = z1
			Yc = y1
			Xc = -(B2 * Yc + c2 * zc + D2) / A2
		ElseIf FnZeroS(br) = 1 And FnZeroS(ar) = 1 And FnZeroS(B2) = 0 Then 
			Xc = x1
			zc = z1
			Yc = -(c2 * zc + A2 * Xc + D2) / B2
		ElseIf FnZeroS(br) = 1 And FnZeroS(cr) = 1 And FnZeroS(c2) = 0 Then 
			Xc = x1
			Yc = y1
			zc = -(B2 * Yc + A2 * Xc + D2) / c2
		ElseIf FnZeroS(ar) = 1 Then 
			zc = z1
			a(1, 1) = A1
			a(1, 2) = B1
			a(1, 3) = -(c1 * zc + D1)
			a(2, 1) = A2
			a(2, 2) = B2
			a(2, 3) = -(c2 * zc + D2)
			Solve2x2(a, X, nosolve)
			If nosolve = 1 Then Exit Sub
			Xc = X(1)
			Yc = X(2)
		ElseIf FnZeroS(br) = 1 Then 
			Xc = x1
			a(1, 1) = B1
			a(1, 2) = c1
			a(1, 3) = -(A1 * Xc + D1)
			a(2, 1) = B2
			a(2, 2) = c2
			a(2, 3) = -(A2 * Xc + D2)
			Solve2x2(a, X, nosolve)
			If nosolve = 1 Then Exit Sub
			Yc = X(1)
			zc = X(2)
		ElseIf FnZeroS(cr) = 1 Then 
			Yc = y1
			a(1, 1) = A1
			a(1, 2) = c1
			a(1, 3) = -(B1 * Yc + D1)
			a(2, 1) = A2
			a(2, 2) = c2
			a(2, 3) = -(B2 * Yc + D2)
			Solve2x2(a, X, nosolve)
			If nosolve = 1 Then Exit Sub
			Xc = X(1)
			zc = X(2)
		ElseIf FnZeroS(br) = 0 Then 
			Dim dy, ok1 As Single
			Dim okm1 As Single
			Dim okm2, okm3 As Object
			' z = z1 + (x − x1)·dy, with dy the change in z per unit of x, is substituted into
			' each plane to give two equations in x and y.
			dy = ar / br
			a(1, 1) = A1 + c1 * dy
			a(1, 2) = B1
			a(1, 3) = -(c1 * (z1 - x1 * dy) + D1)
			a(2, 1) = A2 + c2 * dy
			a(2, 2) = B2
			a(2, 3) = -(c2 * (z2 - x2 * dy) + D2)
			Solve2x2(a, X, nosolve)
			If nosolve = 1 Then Exit Sub
			Xc = X(1)
			Yc = X(2)
			' The z values predicted from the two line points must agree within 0.0005, and the x
			' and z parameters along the line must match; otherwise okd stays 0.
			ok1 = (Xc - x1) * dy + z1
			okm1 = (Xc - x2) * dy + z2
			okm2 = ok1 - okm1
			If FnZeroM1(okm2) = 0 Then Exit Sub
			zc = ok1
			okm3 = (Xc - x1) / br - (zc - z1) / ar
			If FnZeroM1(okm3) = 0 Then Exit Sub
		ElseIf FnZeroS(cr) = 0 Then 
			Dim dz, ko1 As Single
			Dim m1 As Single
			Dim m2, m3 As Object
			dz = ar / cr
			a(1, 1) = A1
			a(1, 2) = B1 + c1 * dz
			a(1, 3) = -(c1 * (z1 - y1 * dz) + D1)
			a(2, 1) = A2
			a(2, 2) = B2 + c2 * dz
			a(2, 3) = -(c2 * (z2 - y2 * dz) + D2)
			Solve2x2(a, X, nosolve)
			If nosolve = 1 Then Exit Sub
			Xc = X(1)
			Yc = X(2)
			ko1 = (Xc - y1) * dz + z1
			m1 = (Xc - y2) * dz + z2
			m2 = ko1 - m1
			If FnZeroM1(m2) = 0 Then Exit Sub
			zc = ko1
			m3 = (Yc - y1) / cr - (zc - z1) / ar
			If FnZeroM1(m3) = 0 Then Exit Sub
		Else
			Exit Sub
		End If
		okd = 1
	End Sub
	
	''' <summary>
	''' Exchanges two values through Object parameters. With Option Strict off, arguments of other
	''' types such as Single or Short go through temporaries that are copied back after the call, so
	''' the caller's variables and array elements do change.
	''' </summary>
	Private Sub Swap(ByRef a As Object, ByRef b As Object)
		Dim t As Object
		t = b
		b = a
		a = t
	End Sub
	''' <summary>
	''' Returns 1 when |a| &lt; 0.0001, else 0. FnZeroM, FnZeroS and FnZeroM1 apply the same test at
	''' 0.001, 0.00001 and 0.0005. The results are numbers and are compared with = 1 or = 0.
	''' </summary>
	Private Function FnZero(ByRef a As Single) As Single
		If Math.Abs(a) < 0.0001 Then
			FnZero = 1
		Else
			FnZero = 0
		End If
	End Function
	Private Function FnZeroM(ByRef a As Single) As Single
		
		If Math.Abs(a) < 0.001 Then
			FnZeroM = 1
		Else
			FnZeroM = 0
		End If
	End Function
	Private Function FnZeroS(ByRef a As Single) As Single
		If Math.Abs(a) < 0.00001 Then
			FnZeroS = 1
		Else
			FnZeroS = 0
		End If
	End Function
	Private Function FnZeroM1(ByRef a As Object) As Object
		If Math.Abs(a) < 0.0005 Then
			FnZeroM1 = 1
		Else
			FnZeroM1 = 0
		End If
	End Function
	''' <summary>
	''' 1 when both coordinates agree within 0.0001, else 0.
	''' </summary>
	Private Function FnSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
		If FnZero(xa1 - xb1) = 1 And FnZero(ya1 - yb1) = 1 Then
			FnSamePoint = 1
		Else
			FnSamePoint = 0
		End If
	End Function
	''' <summary>
	''' Copies the last four arguments into the first four; the destination comes first.
	''' </summary>
	Private Sub Equal4Single(ByRef pmnx1 As Single, ByRef pmny1 As Single, ByRef pmxx1 As Single, ByRef pmxy1 As Single, ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single)
		pmnx1 = pmnx
		pmny1 = pmny
		pmxx1 = pmxx
		pmxy1 = pmxy
	End Sub
	''' <summary>
	''' Orders x and y separately so (xx1, yy1) becomes the minimum corner and (xx2, yy2) the
	''' maximum; used to turn any two opposite corners into a box.
	''' </summary>
	Private Sub SwapSingle(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single)
		If xx1 > xx2 Then
			Swap(xx1, xx2)
		End If
		If yy1 > yy2 Then
			Swap(yy1, yy2)
		End If
	End Sub
	Private Sub SwapInteger(ByRef xx1 As Short, ByRef yy1 As Short, ByRef xx2 As Short, ByRef yy2 As Short)
		If xx1 > xx2 Then
			Swap(xx1, xx2)
		End If
		If yy1 > yy2 Then
			Swap(yy1, yy2)
		End If
	End Sub
	''' <summary>
	''' Real roots of a·y² + b·y + c = 0, with y1 taking +sqrt. SolveDn is 0 for a = 0 or a negative
	''' discriminant, and y1 and y2 are then unchanged.
	''' </summary>
	Private Sub SolveSystem2(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef SolveDn As Short)
		Dim asum As Double
		SolveDn = 1
		asum = (b ^ 2) - (4 * a * c)
		If (a = 0 Or asum < 0) Then
			SolveDn = 0
			Exit Sub
		End If
		y1 = (-b + Math.Sqrt(asum)) / (2 * a)
		y2 = (-b - Math.Sqrt(asum)) / (2 * a)
	End Sub
	''' <summary>
	''' Turns a 4-character field written by Mks back into a Single through LibApi.setSngBytesC.
	''' When modUpgradeFunctions.MBF_Format is set, the bytes land in a buffer first and pass
	''' through LibApi.CsMBFtoIEEE.
	''' </summary>
	Private Function Cvs(ByRef s As String) As Single
		Dim B, buff As Single
		If modUpgradeFunctions.MBF_Format Then
			LibApi.setSngBytesC(s, buff)
			LibApi.CsMBFtoIEEE(modUpgradeFunctions.VarPtr(buff), B)
		Else
			LibApi.setSngBytesC(s, B)
		End If
		Cvs = B
	End Function
	''' <summary>
	''' Inverse of Cvs. The FixedLengthString(4) holder keeps the result exactly four characters
	''' long, which the VertRec record layout depends on.
	''' </summary>
	Private Function Mks(ByRef A2 As Single) As String
		Dim A1 As New FixedLengthString(4)
		Dim v As Single
		If modUpgradeFunctions.MBF_Format Then
			LibApi.CsIEEEtoMBF(A2, modUpgradeFunctions.VarPtr(v))
			LibApi.getSngBytesC(v, A1.Value)
		Else
			LibApi.getSngBytesC(A2, A1.Value)
		End If
		Mks = A1.Value
	End Function
	'Get Max Min
	Private Sub FindMaxMin(ByRef ax1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
		' Widens a running max/min pair to include ax1; the max comes before the min in the
		' parameter list.
		If ax1 > amaxx Then
			amaxx = ax1
		End If
		If ax1 < aminx Then
			aminx = ax1
		End If
	End Sub
	Private Sub FindMaxMinXY(ByRef sx1 As Single, ByRef sy1 As Single, ByRef MaxPx As Single, ByRef MinPx As Single, ByRef MaxPy As Single, ByRef MinPy As Single)
		Call FindMaxMin(sx1, MaxPx, MinPx)
		Call FindMaxMin(sy1, MaxPy, MinPy)
	End Sub
	
	''' <summary>
	''' Bounding-box overlap test for two segments: okint = 1 unless one box lies wholly left of,
	''' right of, above or below the other. Touching boxes count as overlapping. It serves as a
	''' cheap filter before InterSectLines.
	''' </summary>
	Private Sub CheckIntersec(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef okint As Short)
		Dim xaMin, xbMin, yaMin, ybMin As Single
		Dim xaMax, xbMax, yaMax, ybMax As Single
		okint = 0
		xaMin = xa1
		yaMin = ya1
		xaMax = xa2
		yaMax = ya2
		xbMin = xb1
		ybMin = yb1
		xbMax = xb2
		ybMax = yb2
		SwapSingle(xaMin, yaMin, xaMax, yaMax)
		SwapSingle(xbMin, ybMin, xbMax, ybMax)
		If xaMin > xbMax Or xaMax < xbMin Or yaMin > ybMax Or yaMax < ybMin Then Exit Sub
		If xbMin > xaMax Or xbMax < xaMin Or ybMin > yaMax Or ybMax < yaMin Then Exit Sub
		okint = 1
	End Sub
	
	''' <summary>
	''' True when x or y lies outside the box by more than 0.0001. And binds tighter than Or in VB,
	''' so each "beyond the limit and not within tolerance" pair is evaluated as a unit.
	''' </summary>
	Private Function CheckOutMinMax(ByRef x As Single, ByRef y As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean
		If ((x < xMin) And (FnZero(x - xMin) = 0)) Or (x > xMax) And (FnZero(x - xMax) = 0) Then
			CheckOutMinMax = True
			Exit Function
		End If
		If ((y < yMin) And (FnZero(y - yMin) = 0)) Or (y > yMax) And (FnZero(y - yMax) = 0) Then
			CheckOutMinMax = True
			Exit Function
		End If
	End Function
	
	'//------------------
	Private Sub PointInVertex(ByRef x As Single, ByRef y As Single, ByRef VertexSel As String, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef okin As Short)
		Dim xi, yi, xin, ayn As Single
		Dim xb1, yb1, xb2, yb2 As Single
		Dim xsec, ysec As Single
		Dim n, a As Short
		Dim coun, coun2, recs, first As Short
		Dim now2 As Short
		Dim stri As String
		Dim p, ph, first2, i As Short
		Dim xMinTomi, yMinTomi As Single
		Dim xMaxTomi, yMaxTomi As Single
		Dim jFirst As Short
		Dim iRet1, iOk1, iOk2 As Short
		Dim tomes(,,) As Single
		okin = 0
		first = 0
		first2 = 0
		recs = Len(VertexSel) / VertRec
		If recs = 0 Then Exit Sub
		' //check if no duplicated vertex sel
		' //check if x,y point is outside of polygon
		If xMin = xMax Or yMin = yMax Then Exit Sub
		If (CheckOutMinMax(x, y, xMin, yMin, xMax, yMax) = True) Then Exit Sub
		xi = xMin - 10
		yi = y
		xin = xMax + 10
		ayn = y

		iRet1 = 1
		coun = 0
		coun2 = 0
		n = 1
		a = 2
		ReDim tomes(2, recs, 2)
		For p = 1 To recs
			stri = Mid(VertexSel, ((p - 1) * VertRec) + 1, VertRec)
			GiveMeVline(VertexSel, recs, p, xb1, yb1, xb2, yb2)
			CheckIntersec(xb1, yb1, xb2, yb2, xi, yi, xin, ayn, ph)
			If ph = 1 Then
				Dim intsec1 As Short
				InterSectLines(xb1, yb1, xb2, yb2, xi, yi, xin, ayn, xsec, ysec, intsec1)
				If intsec1 = 2 Then
					If xsec > x Then
						now2 = coun2
						i = a
						CheckIfSame(now2, xsec, ysec, xb1, yb1, xb2, yb2, p, tomes, i, first2, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi)
						coun2 = now2
					Else
						now2 = coun
						i = n
						CheckIfSame(now2, xsec, ysec, xb1, yb1, xb2, yb2, p, tomes, i, first2, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi)
						coun = now2
					End If
				End If
			End If
		Next 
		now2 = coun2
		i = a
		CheckAkra(okin, now2, tomes, i, yMin, yMax, jFirst)
		iOk1 = okin
		If okin = 0 Then Erase tomes
		now2 = coun
		i = n
		CheckAkra(okin, now2, tomes, i, yMin, yMax, jFirst)
		iOk2 = okin
		okin = 0
		If iOk1 = 1 And iOk2 = 1 Then okin = 1
		'//*****************
		If okin = 1 And first2 > 1 Then
			If (CheckOutMinMax(x, y, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi) = True) Then okin = 0
		End If
		'//***********
		Erase tomes
		If iRet1 <> 1 Then MsgBox("Getcoun_Ret error at PointInVertex")
		
		
	End Sub
	
	Private Sub CheckAkra(ByRef okin As Short, ByRef coun As Short, ByRef tomes As Single(,,), ByRef now1 As Short, ByRef yMin As Single, ByRef yMax As Single, ByRef i As Short)
		okin = 0
		If coun = 0 Then Exit Sub
		If coun Mod 2 <> 1 Then Exit Sub
		If tomes(now1, 1, 2) = yMax Or tomes(now1, 1, 2) = yMin Then
			If coun = 1 Then
				Erase tomes
				Exit Sub
			End If
			For i = 2 To coun
				If (tomes(now1, i, 2) <> yMax) And (tomes(now1, i, 2) <> yMin) Then GoTo EndCheckAkra
			Next 
			Exit Sub
		End If
EndCheckAkra: 
		okin = 1
	End Sub
	Private Sub CheckIfSame(ByRef coun As Short, ByRef xn As Single, ByRef yn As Single, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByVal j As Short, ByRef tomes As Single(,,), ByRef now1 As Short, ByRef first As Short, ByRef xMinTomi As Single, ByRef yMinTomi As Single, ByRef xMaxTomi As Single, ByRef yMaxTomi As Single)
		If coun Then
			If FnSamePoint(xn, yn, xa1, ya1) = 1 Or FnSamePoint(xn, yn, xa2, ya2) = 1 Then
				' //if equal to first then not ok
				' //if the point is existing
				' //then if the earlier then ok //discard It
				' //if its not the first catching axe
				' //if later Exit Sub
				
				' //test if that point exists
				For j = coun To 1 Step -1
					If FnSamePoint(xn, yn, tomes(now1, j, 1), tomes(now1, j, 2)) = 1 Then
						Exit Sub
					End If
				Next 
			End If
		End If
		coun = coun + 1
		tomes(now1, coun, 1) = xn
		tomes(now1, coun, 2) = yn
		first = first + 1
		If first = 1 Then
			xMinTomi = xn
			xMaxTomi = xn
			yMinTomi = yn
			yMaxTomi = yn
		Else
			FindMaxMinXY(xn, yn, xMaxTomi, xMinTomi, yMaxTomi, yMinTomi)
		End If
	End Sub
	Private Function pBetween(ByRef p As Single, ByRef p1 As Single, ByRef p2 As Single) As Boolean
		Dim p1a, p2b As Single
		If p1 < p2 Then
			p1a = p1
			p2b = p2
		Else
			p1a = p2
			p2b = p1
		End If
		'//in range or equal
		If (FnZero(p1a - p) = 1) Or (FnZero(p2b - p) = 1) Or (p >= p1a And p <= p2b) Then
			pBetween = True
		End If
	End Function
	Private Function PointInVertexArr(ByRef x As Single, ByRef y As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean
		Dim xi, yi, xin, ayn As Single
		Dim xsec, ysec As Single
		Dim n, a As Short
		Dim coun, coun2, first As Short
		Dim now2 As Short
		Dim ph, first2, i As Short
		Dim xMinTomi, yMinTomi As Single
		Dim xMaxTomi, yMaxTomi As Single
		Dim jFirst As Short
		Dim jCheck As Short
		Dim okin As Short
		Dim iRet1, iOk1, iOk2 As Short
		Dim tomes(,,) As Single
		Dim recs As Integer
		Dim p As Integer
		Dim bx1, by1, bx2, by2 As Single
		Dim j0 As Single

		'//check if no duplicated vertex sel
		PointInVertexArr = False
		first = 0
		first2 = 0

		recs = UboundSngX(xV)
		If recs > 1 Then
			If xV(1) = xV(recs) And yV(1) = yV(recs) Then
				recs = recs - 1
			End If
			If recs <= 1 Then Exit Function
			' //check if x,y point is outside of polygon
			If xMin = xMax Or yMin = yMax Then Exit Function
			If (CheckOutMinMax(x, y, xMin, yMin, xMax, yMax) = True) Then Exit Function
			xi = xMin - 10
			yi = y
			xin = xMax + 10
			ayn = y

			'//
			iRet1 = 1
			coun = 0
			coun2 = 0
			n = 1
			a = 2
			ReDim tomes(2, recs, 2)
			For p = 1 To recs
				bx1 = xV(p)
				by1 = yV(p)
				If p <> recs Then
					bx2 = xV(p + 1)
					by2 = yV(p + 1)
				Else
					bx2 = xV(1)
					by2 = yV(1)
				End If
				j0 = bx1 - bx2
				If FnZero(j0) = 1 Then
					j0 = bx1 - x
					If (FnZero(j0) = 1) And (FnZero(bx2 - x) = 1) And (pBetween(y, by1, by2)) Then
						PointInVertexArr = True
						Exit Function
					End If
				End If
				j0 = by1 - by2
				If FnZero(j0) = 1 Then
					j0 = by1 - y
					If (FnZero(j0) = 1) And (FnZero(by2 - y) = 1) And (pBetween(x, bx1, bx2)) Then
						PointInVertexArr = True
						Exit Function
					End If
				End If
				If (FnSamePoint(x, y, bx1, by1) = 1) Or (FnSamePoint(x, y, bx2, by2) = 1) Then
					PointInVertexArr = True
					Exit Function
				End If
				CheckIntersec(bx1, by1, bx2, by2, xi, yi, xin, ayn, ph)
				If ph = 1 Then
					Dim intsec1 As Short
					' //if intersects the tests comes between
					InterSectLines(bx1, by1, bx2, by2, xi, yi, xin, ayn, xsec, ysec, intsec1)
					'//if not at extrapol and at real intersect do appropriate
					If intsec1 = 2 Then
						If xsec > x Then
							'//check right-left
							now2 = coun2
							i = a
							CheckIfSame(now2, xsec, ysec, bx1, by1, bx2, by2, tomes, jCheck, i, first2, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi)
							coun2 = now2
						Else
							now2 = coun
							i = n
							CheckIfSame(now2, xsec, ysec, bx1, by1, bx2, by2, tomes, jCheck, i, first2, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi)
							coun = now2
						End If
					End If
				End If
			Next 
			now2 = coun2
			i = a
			'//ELSE ONE LEFT AND ONE RIGHT===OK
			' // U NOW IF IS AKRA OR NOT
			' // note if an akra is on a max Or Min then it is like a line
			CheckAkra(okin, now2, tomes, i, yMin, yMax, jFirst)
			iOk1 = okin
			If okin = 0 Then
				Erase tomes
				Exit Function
			End If
			now2 = coun
			i = n
			CheckAkra(okin, now2, tomes, i, yMin, yMax, jFirst)
			iOk2 = okin
			okin = 0
			If iOk1 = 1 And iOk2 = 1 Then okin = 1
			'//*****************
			If okin = 1 And first2 > 1 Then
				If (CheckOutMinMax(x, y, xMinTomi, yMinTomi, xMaxTomi, yMaxTomi) = True) Then okin = 0
			End If
			'//***********
			Erase tomes
			If iRet1 <> 1 Then MsgBox("Getcoun_Ret error at PointInVertexArr")
			If okin = 1 Then PointInVertexArr = True
		End If
	End Function
	
	
	
	Private Sub CheckIfSame(ByRef coun As Short, ByRef xn As Single, ByRef yn As Single, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef tomes As Single(,,), ByRef j As Short, ByRef now1 As Short, ByRef first As Short, ByRef xMinTomi As Single, ByRef yMinTomi As Single, ByRef xMaxTomi As Single, ByRef yMaxTomi As Single)
		If coun Then
			If FnSamePoint(xn, yn, xa1, ya1) = 1 Or FnSamePoint(xn, yn, xa2, ya2) = 1 Then
				' //if equal to first then not ok
				' //if the point is existing
				' //then if the earlier then ok //discard It
				' //if its not the first catching axe
				' //if later Exit Sub
				
				' //test if that point exists
				j = coun
				Do While j >= 1
					If FnSamePoint(xn, yn, tomes(now1, j, 1), tomes(now1, j, 2)) = 1 Then
						Exit Sub
					End If
					j = j - 1
				Loop 
			End If
		End If
		coun = coun + 1
		tomes(now1, coun, 1) = xn
		tomes(now1, coun, 2) = yn
		
		first = first + 1
		If first = 1 Then
			xMinTomi = xn
			xMaxTomi = xn
			yMinTomi = yn
			yMaxTomi = yn
		Else
			FindMaxMinXY(xn, yn, xMaxTomi, xMinTomi, yMaxTomi, yMinTomi)
		End If
	End Sub
	' //*****************************************************************************
	' // Function:    CheckIfPointInPolygon
	' //
	' // Description: Given the cyrazo vertex String iDentifies whether
	' // the barycentre is inside or outside the polygon itself
	' //*****************************************************************************
	Private Sub CheckIfPointInPolygon(ByRef x As Single, ByRef y As Single, ByRef VertexSel As String, ByRef okin As Short)
		Dim xMin, xMax, yMin, yMax As Single
		FindVertexMinMax(VertexSel, xMin, yMin, xMax, yMax)
		PointInVertex(x, y, VertexSel, xMin, yMin, xMax, yMax, okin)
	End Sub
	
	Private Sub PsaCodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef x As Single, ByRef y As Single)
		c = 0
		If (x < mnx) Then
			c = c Or 1
		ElseIf (x > mxx) Then
			c = c Or 4
		End If
		If (y < mny) Then
			c = c Or 2
		ElseIf (y > mxy) Then
			c = c Or 8
		End If
	End Sub
	Private Sub PsaMake(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef rx1 As Single, ByRef ry1 As Single, ByRef rx2 As Single, ByRef ry2 As Single)
		Dim dx, dy As Single
		If c Then
			dx = rx2 - rx1
			dy = ry2 - ry1
			If (c And 1) Then
				If dx Then
					ry1 = ry1 + dy * (mnx - rx1) / dx
					rx1 = mnx
				End If
			Else
				If (c And 2) Then
					If dy Then
						rx1 = rx1 + dx * (mny - ry1) / dy
						ry1 = mny
					End If
				Else
					If (c And 4) Then
						If dx Then
							ry1 = ry1 + dy * (mxx - rx1) / dx
							rx1 = mxx
						End If
					Else
						If (c And 8) Then
							If dy Then
								rx1 = rx1 + dx * (mxy - ry1) / dy
								ry1 = mxy
							End If
						End If
					End If
				End If
			End If
		End If
		
	End Sub
	
	Private Sub PsalidisiLine(ByRef nowsct As Short, ByRef inWin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ok As Short)
		Dim c1, c2 As Short
		ok = 0
		Do While (ok = 0)
			PsaCodes(mnx, mny, mxx, mxy, c1, x1, y1)
			PsaCodes(mnx, mny, mxx, mxy, c2, x2, y2)
			If inWin = 1 And (c1 <> 0 Or c2 <> 0) Then
				ok = 2
			ElseIf ((c1 = 0 Or c2 = 0) And (nowsct <> 0)) Then 
				ok = 3
			ElseIf (c1 Or c2) = 0 Then 
				ok = 1
			ElseIf (c1 And c2) Then 
				ok = 2
			Else
				PsaMake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
				If c1 = 0 Then PsaMake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
			End If
		Loop 
	End Sub
	' //*****************************************************************************
	' // Function:    LineInBox
	' //
	' // Description: Gives result true if line is in give box defined by down
	' //              and up point
	' //*****************************************************************************
    Public Function LineInBox(ByVal Minx As Single, ByVal Miny As Single, ByVal Maxx As Single, ByVal Maxy As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, Optional ByRef finWin As Boolean = False) As Boolean
        'CLIP A LINE
        Dim c1 As Short
        Dim c2 As Short
        SwapSingle(Minx, Miny, Maxx, Maxy)
        PsaCodes(Minx, Miny, Maxx, Maxy, c1, x1, y1)
        PsaCodes(Minx, Miny, Maxx, Maxy, c2, x2, y2)
        If finWin And (c1 <> 0 Or c2 <> 0) Then
            LineInBox = False
        ElseIf (c1 And c2) Then
            LineInBox = False
        Else
            LineInBox = True
        End If
    End Function
    ' //*****************************************************************************
    ' // Function:    ClipLine
    ' //
    ' // Description: Gives result true if line is crossing or is clipped by
    ' //              given box defined by down and up point
    ' //*****************************************************************************
    Public Function ClipLine(ByVal Minx As Single, ByVal Miny As Single, ByVal Maxx As Single, ByVal Maxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, Optional ByRef finWin As Boolean = False) As Boolean
        'CLIP A LINE
        Dim nWin As Short
        Dim ok As Short
        Dim inW As Short

        SwapSingle(Minx, Miny, Maxx, Maxy)
        nWin = 0
        ok = 0
        If finWin Then
            inW = 1
        Else
            inW = 0
        End If
        PsalidisiLine(nWin, inW, Minx, Miny, Maxx, Maxy, x1, y1, x2, y2, ok)
        If ok <> 2 Then
            ClipLine = True
        End If
    End Function
    Private Function UboundLngX(ByRef a() As Integer) As Integer
        On Error GoTo Trap
        UboundLngX = UBound(a)
        Exit Function
Trap: 
        UboundLngX = 0
    End Function
    Private Function UboundSngX(ByRef a() As Single) As Integer
        On Error GoTo Trap
        UboundSngX = UBound(a)
        Exit Function
Trap: 
        UboundSngX = 0
    End Function

    Private Function UboundStrX(ByRef sArray() As String) As Short
        On Error GoTo Trap
        UboundStrX = UBound(sArray)
        Exit Function
Trap: 
        UboundStrX = 0
    End Function

    '//Gives the minimum and maximum X,Y vertice from a Vertice String
    '//*****************************************************************************
    '// Function:   FindVertexMinMax
    '//
    '// Description:   Given the  Vertice String
    '//
    '//
    '//*****************************************************************************
    Private Sub FindVertexMinMax(ByRef VertexSel As String, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single)
        '// sel by vxmin,vymin,vxmax and vymax From Vertexsel
        Dim i As Short
        Dim xs1 As String
        Dim ag1, an1 As Single
        Dim Xr1, Yr1 As String
        mnx = 0.0#
        mny = 0.0#
        mxx = 0.0#
        mxy = 0.0#
        For i = 1 To Len(VertexSel) / VertRec
            xs1 = Mid(VertexSel, ((i - 1) * VertRec) + 1, VertRec)
            Xr1 = Mid(xs1, 1, 4)

            ag1 = Cvs(Xr1)

            Yr1 = Mid(xs1, 1 + 4, 4)
            an1 = Cvs(Yr1)
            xs1 = vbNullString
            If i = 1 Then
                mxx = ag1
                mnx = ag1
                mxy = an1
                mny = an1
            End If
            FindMaxMinXY(ag1, an1, mxx, mnx, mxy, mny)
        Next 
        SwapSingle(mnx, mny, mxx, mxy)

    End Sub

    '//Given the minimun and max of a selection from Verticen to X,Y
    '//*****************************************************************************
    '// Function:   FindVertexMinMaxArr
    '//
    '// Description:   Given the  Vertice Array
    '//
    '//
    '//*****************************************************************************
    Private Function FindVertexMinMaxArr(ByRef xV() As Single, ByRef yV() As Single, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single) As Boolean
        '// sel by vxmin,vymin,vxmax and vymax From Vertexsel
        Dim i As Integer

        i = UboundSngX(xV)
        If i = 0 Then Exit Function
        mxx = xV(1)
        mnx = xV(1)
        mxy = yV(1)
        mny = yV(1)
        For i = 1 To UboundSngX(xV)
            FindMaxMinXY(xV(i), yV(i), mxx, mnx, mxy, mny)
        Next 

        SwapSingle(mnx, mny, mxx, mxy)
        FindVertexMinMaxArr = True


    End Function
    ' //*****************************************************************************
    ' // Function:    VetrexRadiate
    ' //
    ' // Description: Given the cyrazo vertex String iDentifies a centroid oF the polygon
    ' //              itself and rebuild the vertex String in radial mode
    ' //*****************************************************************************
    Private Sub VetrexRadiate(ByRef VertexSel As String, ByRef ok As Single)
        Dim vxc, vyc As Single
        Dim i As Short
        Dim Embado As Single
        Dim NewVertex As String
        Dim rx1 As String
        Dim ret As Single
        ok = 0.0#

        CentroidAndArea(VertexSel, vxc, vyc, Embado, ok)
        If ok <> 1 Then Exit Sub

        NewVertex = vbNullString
        ret = 0.0#
        rx1 = Mks(vxc) & Mks(vyc) & Mks(ret)
        For i = 1 To Len(VertexSel) / VertRec
            NewVertex = NewVertex & rx1 & Mid(VertexSel, ((i - 1) * VertRec) + 1, VertRec) & Mks(ret)
        Next 
        VertexSel = NewVertex
        NewVertex = vbNullString
        rx1 = vbNullString
    End Sub
    '//*****************************************************************************
    '// Function:   GiveMeVertex
    '//
    '// Description: Gives the vertex number i of the vertex string
    '//
    '//
    '//*****************************************************************************
    Private Sub GiveMeVertex(ByRef VertexSel As String, ByRef recs As Short, ByRef i As Short, ByRef xb1 As Single, ByRef yb1 As Single)
        Dim stri As String
        Dim rx1 As String
        If i > recs Then Exit Sub
        stri = Mid(VertexSel, ((i - 1) * VertRec) + 1, VertRec)
        rx1 = Mid(stri, 1, 4)
        xb1 = Cvs(rx1)
        rx1 = Mid(stri, 1 + 4, 4)
        yb1 = Cvs(rx1)
        stri = vbNullString
    End Sub
    '//*****************************************************************************
    '// Function:   GiveMeVline
    '//
    '// Description: Gives the side number i of the vertex string
    '//
    '//
    '//*****************************************************************************
    Private Sub GiveMeVline(ByRef VertexSel As String, ByRef recs As Short, ByRef i As Short, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single)
        Dim stri As String
        Dim rx1 As String
        Dim j As Short
        stri = Mid(VertexSel, ((i - 1) * VertRec) + 1, VertRec)
        rx1 = Mid(stri, 1, 4)
        xb1 = Cvs(rx1)
        rx1 = Mid(stri, 1 + 4, 4)
        yb1 = Cvs(rx1)
        If i = recs Then
            j = 1
        Else
            j = i + 1
        End If

        If recs > 1 Then
            stri = Mid(VertexSel, ((j - 1) * VertRec) + 1, VertRec)
            rx1 = Mid(stri, 1, 4)
            xb2 = Cvs(rx1)
            rx1 = Mid(stri, 1 + 4, 4)
            yb2 = Cvs(rx1)
        Else
            xb2 = xb1
            yb2 = yb1
        End If
        stri = vbNullString
    End Sub

    '//Gives the perimeter of the vertex string
    '//*****************************************************************************
    '// Function:   MhkosVertex
    '//
    '// Description:   Given the  Vertice String
    '//
    '//
    '//*****************************************************************************
    Private Sub MhkosVertex(ByRef VertexSel As String, ByRef Mhkos As Single, ByRef ok As Single)
        Dim recs As Short
        Dim nLast As Short
        Dim i As Short
        Dim d3 As Single
        Dim xb1, yb1, xb2, yb2 As Single
        ok = 0.0#
        Mhkos = 0.0#
        If VertexSel = vbNullString Then Exit Sub

        recs = Len(VertexSel) / VertRec
        Mhkos = 0.0#
        If recs <> 1 Then
            nLast = recs
            If nLast <= 2 Then nLast = nLast - 1
            For i = 1 To nLast
                GiveMeVline(VertexSel, recs, i, xb1, yb1, xb2, yb2)
                Distance(xb1, yb1, xb2, yb2, d3)
                Mhkos = Mhkos + d3
            Next 
            ok = 1
        End If
    End Sub

    '//Checks cross vertex lines
    '//*****************************************************************************
    '// Function:   CheckCrossVertex
    '//
    '// Description:   Give zero if not croos,if ok=1 cross vertex error
    '//
    '//
    '//*****************************************************************************
    Private Sub CheckCrossVertex(ByRef recs As Short, ByRef VertexSel As String, ByRef CrossOk As Short)
        Dim j As Short
        Dim i As Short
        Dim xa0, ya0, xa11, ya11 As Single
        Dim xb0, yb0, xb11, yb11 As Single
        Dim k1 As Short

        Dim xin, yin As Single
        CrossOk = 0
        'first point from everay line to all the next lines
        For j = 1 To recs - 1
            'get the first line
            GiveMeVline(VertexSel, recs, j, xa0, ya0, xa11, ya11)
            'get all the lines after that -j-
            For i = j + 1 To recs
                GiveMeVline(VertexSel, recs, i, xb0, yb0, xb11, yb11)
                k1 = 0
                InterSectLines(xa0, ya0, xa11, ya11, xb0, yb0, xb11, yb11, xin, yin, k1)
                If k1 = 2 Then
                    'NOTE U MUST CHECK FOR EXIST AN ANGLE
                    If Not ((((FnZero(xin - xb0) = 1) And (FnZero(yin - yb0) = 1)) Or ((FnZero(xin - xb11) = 1) And (FnZero(yin - yb11) = 1))) And (((FnZero(xin - xa0) = 1) And (FnZero(yin - ya0) = 1)) Or ((FnZero(xin - xa11) = 1) And (FnZero(yin - ya11) = 1)))) Then
                        CrossOk = 1
                        Exit Sub
                    End If
                End If
            Next 
        Next 
    End Sub
    '******************************************************************************


    Private Function CheckCrossVertexArr(ByRef xV() As Single, ByRef yV() As Single) As Boolean
        Dim j As Integer
        Dim recs As Integer
        Dim i As Integer
        Dim xa0, ya0, xa11, ya11 As Single
        Dim xb0, yb0, xb11, yb11 As Single

        recs = UboundSngX(xV)
        If recs < 3 Then Exit Function
        If UboundSngX(yV) <> recs Then
            CheckCrossVertexArr = True
            Exit Function
        End If

        'first point from everay line to all the next lines
        For j = 1 To recs - 2
            'get the first line
            xa0 = xV(j)
            ya0 = yV(j)
            xa11 = xV(j + 1)
            ya11 = yV(j + 1)
            'get all the lines after that -j-
            For i = j + 1 To recs - 1
                xb0 = xV(i)
                yb0 = yV(i)
                xb11 = xV(i + 1)
                yb11 = yV(i + 1)
                If ClearInterSectLines(xa0, ya0, xa11, ya11, xb0, yb0, xb11, yb11) Then
                    CheckCrossVertexArr = True
                    Exit Function
                End If
            Next 
        Next 

    End Function
    Private Function ClearInterSectLines(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single) As Boolean
        Dim xin, yin As Single
        Dim ok As Short
        ok = 0
        InterSectLines(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xin, yin, ok)
        If ok = 2 Then
            'NOTE U MUST CHECK FOR EXIST AN ANGLE
            If Not ((((FnZero(xin - xb1) = 1) And (FnZero(yin - yb1) = 1)) Or ((FnZero(xin - xb2) = 1) And (FnZero(yin - yb2) = 1))) And (((FnZero(xin - xa1) = 1) And (FnZero(yin - ya1) = 1)) Or ((FnZero(xin - xa2) = 1) And (FnZero(yin - ya2) = 1)))) Then
                ClearInterSectLines = True
            End If
        End If

    End Function

    '//Gives the centroid point and embado of vertle
    '//*****************************************************************************
    '// Function:   CentroidAndAreaArr
    '//
    '// Description:   Given a Vertice Array ,area and Centroid point locate and
    '//
    '//
    '//*****************************************************************************
    Private Sub CentroidAndAreaArr(ByRef xV() As Single, ByRef yV() As Single, ByRef vxc As Single, ByRef vyc As Single, ByRef Embado As Single, ByRef ok As Single)


        'is Array of Singles
        Dim i As Integer
        Dim recs As Integer
        Dim temp As Double
        Dim vxca As Double
        Dim vyca As Double
        Dim xk As Double
        Dim yk As Double
        Dim xk1 As Double
        Dim yk1 As Double
        Dim mh As Double
        Dim areap As Double

        ok = 0.0#
        Embado = 0.0#
        'examine for Cross areaalization can t calculate area in that case
        recs = UboundSngX(xV)
        If recs < 3 Then Exit Sub

        temp = 0.0#
        areap = 0.0#
        If CrossVertices(xV, yV) = True Then Exit Sub

        vxca = 0.0#
        vyca = 0.0#

        For i = 1 To recs - 1
            xk = xV(i)
            yk = yV(i)
            xk1 = xV(i + 1)
            yk1 = yV(i + 1)
            mh = (xk * yk1) - (xk1 * yk)
            areap = areap + mh
            vxca = vxca + (xk + xk1) * mh
            vyca = vyca + (yk + yk1) * mh
        Next 
        ''
        If areap = 0 Then Exit Sub
        vxca = vxca / (3 * areap)
        vyca = vyca / (3 * areap)
        vxc = vxca
        vyc = vyca
        areap = areap / 2
        Embado = System.Math.Abs(areap)
        ok = 1
    End Sub

    '//Gives the centroid point and embado of vertle
    '//*****************************************************************************
    '// Function:   CentroidAndArea
    '//
    '// Description:   Given the  Vertice String Gives Centroid over x and y axes and
    '// embado area
    '//
    '//
    '//*****************************************************************************
    Private Sub CentroidAndArea(ByRef VertexSel As String, ByRef vxc As Single, ByRef vyc As Single, ByRef Embado As Single, ByRef ok As Single)
        Dim okCodes As Short
        Dim recs As Short
        Dim i As Short
        Dim temp As Double
        Dim vxca, vyca As Double
        Dim xk, yk, xk1, yk1 As Double
        Dim mh, areap As Double
        Dim xb1, yb1, xb2, yb2 As Single
        ok = 0.0#
        Embado = 0.0#
        'examine for Cross Areaalization can t calculate area in that case
        If VertexSel = vbNullString Then Exit Sub
        recs = Len(VertexSel) / VertRec
        If recs < 3 Then Exit Sub

        temp = 0.0#

        areap = 0.0#
        If recs < 3 Then
        Else
            CheckCrossVertex(recs, VertexSel, okCodes)
            If okCodes = 1 Then Exit Sub
            vxca = 0.0#
            vyca = 0.0#
            For i = 1 To recs
                GiveMeVline(VertexSel, recs, i, xb1, yb1, xb2, yb2)
                xk = xb1
                yk = yb1
                xk1 = xb2
                yk1 = yb2
                mh = (xk * yk1) - (xk1 * yk)
                areap = areap + mh
                vxca = vxca + (xk + xk1) * mh
                vyca = vyca + (yk + yk1) * mh

            Next 
            '
        End If
        ''
        If areap = 0 Then Exit Sub
        vxca = vxca / (3 * areap)
        vyca = vyca / (3 * areap)
        vxc = vxca
        vyc = vyca
        areap = areap / 2
        Embado = System.Math.Abs(areap)
        ok = 1
    End Sub

    Private Sub Rcvs(ByRef s As Single, ByRef aa As String, ByRef nn As Single)
        If nn + 3 <= Len(aa) Then
            s = Cvs(Mid(aa, nn, 4))
        Else
            s = 0
        End If
        nn = nn + 4
    End Sub
    Private Function FnMks2(ByRef A1 As Single, ByRef A2 As Single) As String
        'MKS
        'MKs one 4 bytes
        Dim s As String
        s = Mks(A1) & Mks(A2)
        FnMks2 = s
    End Function
    Private Function FnMks4(ByRef A1 As Single, ByRef A2 As Single, ByRef a3 As Single, ByRef a4 As Single) As String
        'MKS
        'MKs one 4 bytes
        Dim s As String
        s = Mks(A1) & Mks(A2) & Mks(a3) & Mks(a4)
        FnMks4 = s
    End Function
    '3 variation Mks's
    '******************************************************************************

    Private Sub FastTransForm2xy(ByRef x As Single, ByRef y As Single, ByRef mat2 As Single(,))
        Dim xin, yin As Single

        xin = mat2(1, 1) * x
        xin = xin + mat2(2, 1) * y
        xin = xin + mat2(3, 1)

        yin = mat2(1, 2) * x
        yin = yin + mat2(2, 2) * y
        yin = yin + mat2(3, 2)
        x = xin
        y = yin
    End Sub

    '//Hatching
    '//*****************************************************************************
    '// Function:   DoHatch
    '//
    '// Description: Clips one hatch line to the polygon given by the vertex string
    '//              and stores the resulting segments
    '//*****************************************************************************
    Private Sub DoHatch(ByRef brdpoi As Short, ByRef OsX As Short, ByRef Hin As Short, ByRef Hbrd As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single, ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef lHatchCnt As Integer, ByRef xV1() As Single, ByRef yV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef ok As Single)
        Dim cx1, cy1, cx2, cy2 As Single
        Dim okClip As Short
        Dim bxMin, byMin, bxMax, byMax As Single
        Dim hx1, hy1, hx2, hy2 As Single
        Dim vx1, vy1, vx2, vy2 As Single
        Dim xi, yi As Single
        Dim iSec As Short
        Dim nowsct, inWin As Short
        Dim h As Short
        Dim nCut As Single
        Dim start As Single
        Dim z, ad As Single
        Dim xCut() As Single
        Dim yCut() As Single
        Dim ubXY As Integer

        ubXY = UboundSngX(xV1)
        Equal4Single(cx1, cy1, cx2, cy2, sx1, sy1, sx2, sy2)
        nowsct = 0
        inWin = 0
        PsalidisiLine(nowsct, inWin, pmnx, pmny, pmxx, pmxy, cx1, cy1, cx2, cy2, okClip)
        If okClip = 2 Then Exit Sub
        If (Hbrd = 1 Or Hbrd = 3) And brdpoi = 0 Then
            Equal4Single(bxMin, byMin, bxMax, byMax, pmnx, pmny, pmxx, pmxy)
            Equal4Single(hx1, hy1, hx2, hy2, bxMin, byMin, bxMin, byMax)
            PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            Equal4Single(hx1, hy1, hx2, hy2, bxMin, byMax, bxMax, byMax)
            PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            Equal4Single(hx1, hy1, hx2, hy2, bxMax, byMax, bxMax, byMin)
            PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            Equal4Single(hx1, hy1, hx2, hy2, bxMax, byMin, bxMin, byMin)
            PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
        End If
        nCut = 0
        ReDim xCut(recs + 1)
        ReDim yCut(recs + 1)
        For h = 1 To recs
            GiveMeVline(VertexSel, recs, h, vx1, vy1, vx2, vy2)
            InterSectLines(cx1, cy1, cx2, cy2, vx1, vy1, vx2, vy2, xi, yi, iSec)
            If Hbrd > 1 And brdpoi = 0 Then
                Equal4Single(hx1, hy1, hx2, hy2, vx1, vy1, vx2, vy2)
                PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            End If
            If iSec = 2 Then
                nCut = nCut + 1
                xCut(nCut) = xi
                yCut(nCut) = yi
            End If
        Next
        brdpoi = brdpoi + 1
        If Hin = 1 Then
            start = 1
        Else
            start = 0
        End If
        If nCut > 1 Then
            'sort the cut points along the hatch line
            For z = 1 To nCut - 1
                For ad = z + 1 To nCut
                    If (OsX = 1 And xCut(z) > xCut(ad)) Or (OsX = 0 And yCut(z) > yCut(ad)) Then
                        Swap(xCut(z), xCut(ad))
                        Swap(yCut(z), yCut(ad))
                    End If
                Next
            Next
            'remove duplicated cut points
            For z = 1 To nCut - 1
                If FnSamePoint(xCut(z), yCut(z), xCut(z + 1), yCut(z + 1)) = 1 Then
                    For ad = z + 1 To nCut - 1
                        Swap(xCut(ad), xCut(ad + 1))
                        Swap(yCut(ad), yCut(ad + 1))
                    Next
                    nCut = nCut - 1
                End If
            Next
        End If
        If nCut > 1 Then
            For z = start To nCut Step 2
                If z = 0 Then
                    hx1 = cx1
                    hy1 = cy1
                    hx2 = xCut(z + 1)
                    hy2 = yCut(z + 1)
                ElseIf z = nCut Then
                    hx1 = xCut(z)
                    hy1 = yCut(z)
                    hx2 = cx2
                    hy2 = cy2
                Else
                    hx1 = xCut(z)
                    hy1 = yCut(z)
                    hx2 = xCut(z + 1)
                    hy2 = yCut(z + 1)
                End If
                PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            Next
        Else
            If Hin = 0 Then
                hx1 = cx1
                hy1 = cy1
                hx2 = cx2
                hy2 = cy2
                PutHatch(hx1, hy1, hx2, hy2, lHatchCnt, ubXY, xV1, yV1, xV2, yV2)
            End If
        End If
        Erase xCut
        Erase yCut
    End Sub

    Private Sub PutHatch(ByRef xh1 As Single, ByRef yh1 As Single, ByRef xh2 As Single, ByRef yh2 As Single, ByRef lHatchCnt As Integer, ByRef ubXY As Integer, ByRef xV1() As Single, ByRef yV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single)
        If xh1 = xh2 And yh1 = yh2 Then Exit Sub
        lHatchCnt = lHatchCnt + 1
        If lHatchCnt > ubXY Then
            ReDim Preserve xV1(lHatchCnt)
            ReDim Preserve yV1(lHatchCnt)
            ReDim Preserve xV2(lHatchCnt)
            ReDim Preserve yV2(lHatchCnt)
            ubXY = lHatchCnt
        End If
        xV1(lHatchCnt) = xh1
        yV1(lHatchCnt) = yh1
        xV2(lHatchCnt) = xh2
        yV2(lHatchCnt) = yh2
    End Sub

    Private Function MakeHatch(ByRef VertexSel As String, ByRef Hdist As Single, ByRef theta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef zV2() As Single, ByRef ok As Single) As Integer
        Dim OsX As Short
        Dim MaskCnt As Short
        Dim c As Short
        Dim recs As Short
        Dim LeMask As Short
        Dim brdpoi As Short
        Dim OkMask As Short
        Dim mnx, mny, mxx, mxy As Single
        Dim cmnx, cmny, cmxx, cmxy As Single
        Dim hx1, hy1, hx2, hy2 As Single
        Dim dStep As Single
        Dim ang As Single
        Dim hd As Single
        Dim dx As Single
        Dim nLines As Single
        Dim xTmp() As Single
        Dim yTmp() As Single
        Dim lHatchCnt As Integer

        ReDim xV1(0)
        ReDim yV1(0)
        ReDim zV1(0)
        ReDim xV2(0)
        ReDim yV2(0)
        ReDim zV2(0)
        lHatchCnt = 0
        ok = 0
        If VertexSel <> vbNullString Then
            recs = Len(VertexSel) / VertRec
            If recs >= 3 Then
                If Left(VertexSel, VertRec) = Right(VertexSel, VertRec) Then
                    recs = recs - 1
                End If
                If recs >= 3 Then
                    Dejikena(HMask)
                    If HMask <> vbNullString Then
                        For c = 1 To Len(HMask)
                            If Mid(HMask, c, 1) <> "1" And Mid(HMask, c, 1) <> "0" Then
                                HMask = vbNullString
                                Exit For
                            End If
                        Next
                    End If
                    LeMask = Len(HMask)
                    MaskCnt = 0
                    FindVertexMinMax(VertexSel, mnx, mny, mxx, mxy)
                    Equal4Single(cmnx, cmny, cmxx, cmxy, mnx, mny, mxx, mxy)
                    Equal4Single(hx1, hy1, hx2, hy2, mnx, mny, mxx, mxy)
                    ang = theta
                    brdpoi = 0
                    If ang >= 180 Then ang = ang - 180
                    If ang > 90 Then ang = ang - 180
                    If ang = 90 Or FnZero(ang - 90) = 1 Then
                        hd = Hdist
                        nLines = Int((mxx - mnx) / hd)
                        If Not (nLines > 1200) Then
                            ReDim xTmp(nLines)
                            ReDim yTmp(nLines)
                            For hx1 = mnx To mxx Step hd
                                hx2 = hx1
                                OsX = 0
                                ChecKOkMask(OkMask, LeMask, MaskCnt, HMask)
                                If OkMask = 1 Then
                                    DoHatch(brdpoi, OsX, Hin, Hbrd, hx1, hy1, hx2, hy2, cmnx, cmny, cmxx, cmxy, VertexSel, VertRec, recs, lHatchCnt, xV1, yV1, xV2, yV2, ok)
                                End If
                            Next
                        End If
                    ElseIf FnCos(ang) <> 0 Then
                        dx = (mxx - mnx) * FnSin(ang) / FnCos(ang)
                        dx = Math.Abs(dx)
                        dStep = Hdist / FnCos(ang)
                        dStep = Math.Abs(dStep)
                        mny = mny - dx
                        nLines = Int((mxy - mny) / dStep)
                        If Not (nLines > 1200) Then
                            ReDim xTmp(nLines)
                            ReDim yTmp(nLines)
                            For hy1 = mny To mxy Step dStep
                                hy2 = hy1 + dx
                                OsX = 1
                                If ang < 0 Then
                                    Swap(hy1, hy2)
                                End If
                                ChecKOkMask(OkMask, LeMask, MaskCnt, HMask)
                                If OkMask = 1 Then
                                    DoHatch(brdpoi, OsX, Hin, Hbrd, hx1, hy1, hx2, hy2, cmnx, cmny, cmxx, cmxy, VertexSel, VertRec, recs, lHatchCnt, xV1, yV1, xV2, yV2, ok)
                                End If
                                If ang < 0 Then
                                    Swap(hy1, hy2)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If
        MakeHatch = lHatchCnt
        ReDim Preserve xV1(lHatchCnt)
        ReDim Preserve yV1(lHatchCnt)
        ReDim zV1(lHatchCnt)
        ReDim Preserve xV2(lHatchCnt)
        ReDim Preserve yV2(lHatchCnt)
        ReDim zV2(lHatchCnt)
    End Function

    Private Sub ChecKOkMask(ByRef OkMask As Short, ByRef LeMask As Short, ByRef MaskCnt As Short, ByRef HMask As String)
        OkMask = 0
        If LeMask = 0 Then
            OkMask = 1
            Exit Sub
        End If
        MaskCnt = MaskCnt + 1
        If MaskCnt > LeMask Then
            MaskCnt = 1
        End If
        If Mid(HMask, MaskCnt, 1) = "1" Then
            OkMask = 1
        End If
    End Sub

    Public Function GetHatchBlockLines(ByRef xV() As Single, ByRef yV() As Single, ByRef Hdist As Single, ByRef Angle As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) As Integer
        Dim VertexSel As String = Nothing
        Dim ok As Single
        Dim nLines As Integer
        MakeVertexStr(xV, yV, VertexSel)
        If VertexSel <> vbNullString Then
            nLines = MakeHatch(VertexSel, Hdist, Angle, Hin, Hbrd, HMask, x1, y1, z1, x2, y2, z2, ok)
            If ok <> 0 Then
                GetHatchBlockLines = 0
            Else
                GetHatchBlockLines = nLines
            End If
        End If
    End Function

    '//Polygons comparison
    Private Function mComparePolygons(ByRef xMainV() As Single, ByRef yMainV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, ByRef iAns As CyrazoPolygonsComp) As Boolean
        Dim nIn As Integer
        Dim nOut As Integer
        Dim i As Integer
        Dim upper As Integer
        Dim xMin, yMin, xMax, yMax As Single

        On Error GoTo Trap
        iAns = 0
        If CrossVertices(xMainV, yMainV) OrElse UboundSngX(xMainV) < 4 Then Exit Function
        upper = UboundSngX(xV1)
        If UboundSngX(yV1) <> upper Then Exit Function
        nIn = 0
        FindVertexMinMaxArr(xMainV, yMainV, xMin, yMin, xMax, yMax)
        For i = 1 To upper
            If PointInVertexArr(xV1(i), yV1(i), xMainV, yMainV, xMin, yMin, xMax, yMax) Then
                nIn = nIn + 1
            Else
                nOut = nOut + 1
            End If
        Next
        If nIn = upper Then
            iAns = CyrazoPolygonsComp.In_p
        ElseIf nOut = upper Then
            iAns = CyrazoPolygonsComp.Out_p
        Else
            iAns = CyrazoPolygonsComp.Cross_p
        End If
        mComparePolygons = True
        Exit Function
Trap: 
        mComparePolygons = False
    End Function

    Private Function mCompareCrossPolygons(ByRef xMainV() As Single, ByRef yMainV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, ByRef Ans As Short) As Boolean
        Dim nMain As Integer
        Dim n1 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim xa1, ya1, xa2, ya2 As Single
        Dim xb1, yb1, xb2, yb2 As Single
        Dim iSec As Short
        Dim okint As Short
        Dim xs, ys As Single

        Ans = 0
        nMain = UboundSngX(xMainV)
        If UboundSngX(yMainV) <> nMain Or nMain < 3 Then Exit Function
        n1 = UboundSngX(xV1)
        If UboundSngX(yV1) <> n1 Or n1 < 3 Then Exit Function
        mCompareCrossPolygons = True
        For i = 1 To nMain - 1
            xa1 = xMainV(i)
            ya1 = yMainV(i)
            xa2 = xMainV(i + 1)
            ya2 = yMainV(i + 1)
            For j = 1 To n1 - 1
                xb1 = xV1(j)
                yb1 = yV1(j)
                xb2 = xV1(j + 1)
                yb2 = yV1(j + 1)
                CheckIntersec(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, okint)
                If okint = 1 Then
                    InterSectLines(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xs, ys, iSec)
                    If iSec = 2 AndAlso (FnSamePoint(xs, ys, xa1, ya1) = 0 And FnSamePoint(xs, ys, xa2, ya2) = 0 And FnSamePoint(xs, ys, xb1, yb1) = 0 And FnSamePoint(xs, ys, xb2, yb2) = 0) Then
                        Ans = 1
                        Exit Function
                    End If
                End If
            Next
        Next
    End Function

    Public Function ComparePolygons(ByRef xMainV() As Single, ByRef yMainV() As Single, ByRef xV1() As Single, ByRef yV1() As Single, ByRef iAns As CyrazoPolygonsComp) As Boolean
        Dim iCross As Short
        Dim xc, yc As Single
        Dim mnx1, mny1, mxx1, mxy1 As Single
        Dim mnx0, mny0, mxx0, mxy0 As Single

        ComparePolygons = False
        If mCompareCrossPolygons(xMainV, yMainV, xV1, yV1, iCross) AndAlso iCross = 1 Then
            iAns = CyrazoPolygonsComp.Cross_p
            ComparePolygons = True
        ElseIf mComparePolygons(xMainV, yMainV, xV1, yV1, iAns) Then
            If iAns = CyrazoPolygonsComp.Cross_p Then
                If Not VerticesCenter(xV1, yV1, xc, yc) Then Exit Function
                If PointInVertices(xc, yc, xMainV, yMainV) Then
                    iAns = CyrazoPolygonsComp.In_p
                Else
                    iAns = CyrazoPolygonsComp.Out_p
                End If
            End If
            If (iAns = CyrazoPolygonsComp.Out_p Or iAns = CyrazoPolygonsComp.Cross_p) AndAlso FindVertexMinMaxArr(xMainV, yMainV, mnx0, mny0, mxx0, mxy0) AndAlso FindVertexMinMaxArr(xV1, yV1, mnx1, mny1, mxx1, mxy1) AndAlso (mxx0 = mnx1 Or mxy0 = mny1 Or mnx0 = mxx1 Or mny0 = mxy1) Then
                iAns = CyrazoPolygonsComp.ExtContact_p
            End If
            ComparePolygons = True
        End If
    End Function

    Public Function GetCyrazoShapeVertices(ByRef xyz() As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByVal DoCloseShape As Boolean = True) As Boolean
        Dim i As Short
        Dim k As Integer
        Dim n As Integer

        n = UboundSngX(xyz)
        If n = 0 Or n Mod 3 <> 0 Then Exit Function
        n = n / 3
        If n > 2 Then
            ReDim xV(n)
            ReDim yV(n)
            ReDim zV(n)
            k = 0
            For i = 1 To n
                k = k + 1
                xV(i) = xyz(k)
                k = k + 1
                yV(i) = xyz(k)
                k = k + 1
                zV(i) = xyz(k)
            Next
            If FnSamePoint(xV(1), yV(1), xV(n), yV(n)) = 0 And DoCloseShape Then
                i = n + 1
                ReDim Preserve xV(i)
                ReDim Preserve yV(i)
                ReDim Preserve zV(i)
                xV(i) = xV(1)
                yV(i) = yV(1)
                zV(i) = zV(1)
            End If
            GetCyrazoShapeVertices = True
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetCyrazoShapeVertices: a closing copy is dropped, so a closed five-vertex box
    ''' gives xyz(1..12). xV(1) is read unconditionally, so at least one vertex is needed.
    ''' </summary>
    Public Function SetCyrazoShapeVertices(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef xyz() As Single) As Boolean
        Dim n As Integer
        Dim i As Integer
        Dim k As Integer
        Dim total As Integer

        n = UboundSngX(xV)
        If n <> UboundSngX(yV) Or n <> UboundSngX(zV) Then Exit Function
        total = n * 3
        If FnSamePoint(xV(1), yV(1), xV(n), yV(n)) = 1 Then
            total = total - 3
            n = n - 1
        End If
        ReDim xyz(total)
        k = 0
        For i = 1 To n
            xyz(k + 1) = xV(i)
            xyz(k + 2) = yV(i)
            xyz(k + 3) = zV(i)
            k = k + 3
        Next
        SetCyrazoShapeVertices = True
    End Function

    '//Given Point and angle and distance gives the new Point coordinates
    '//*****************************************************************************
    '// Function:   PolarPoint
    '//
    '// Description: Gives the Point coordinates translated from xc,yc by angle and
    '//              distance
    '//*****************************************************************************
    Public Sub PolarPoint(ByRef Xc As Single, ByRef Yc As Single, ByRef Dist As Single, ByRef Angle As Single, ByRef xNew As Single, ByRef yNew As Single)
        xNew = Xc + FnCos(Angle) * Dist
        yNew = Yc + FnSin(Angle) * Dist
    End Sub

    '//Given Point x,y draws orthogonal from center of coordinates xc,yc to nearest
    '//90/180 Deg angle
    '//*****************************************************************************
    '// Function:   OrthoPoint
    '//
    '// Description: Finds the orthogonal Point to fixed Point xc,yc from x,y
    '//
    '//
    '//*****************************************************************************
    Public Function OrthoPoint(ByRef Xc As Single, ByRef Yc As Single, ByRef x As Single, ByRef y As Single, ByRef NewX As Single, ByRef NewY As Single) As Boolean
        NewX = x
        NewY = y
        If Math.Abs(x - Xc) > Math.Abs(y - Yc) Then
            NewY = Yc
        Else
            NewX = Xc
        End If
        If NewY <> y Or NewX <> x Then
            OrthoPoint = True
        End If
    End Function

    '//Find strogenl Point near x,y for snap grid
    '//*****************************************************************************
    '// Function:   SnapPoint
    '//
    '// Description: Given a Point x,y local GridMd variables found and new Point
    '//              NewX, NewY the Point is strogiled to the nearest
    '//*****************************************************************************
    Public Function SnapPoint(ByRef SnapMdx As Single, ByRef SnapMdy As Single, ByRef x As Single, ByRef y As Single, ByRef NewX As Single, ByRef NewY As Single) As Boolean
        NewX = x
        NewY = y
        If SnapMdx * SnapMdy <> 0 Then
            SnapPoint = DoStrogXY(NewX, NewY, SnapMdx, SnapMdy)
        End If
    End Function

    Private Function DoStrogXY(ByRef xNew As Single, ByRef yNew As Single, ByRef GridMdx As Single, ByRef GridMdy As Single) As Boolean
        Dim xn1, xn2, yn1, yn2 As Single
        Dim ok As Short

        ok = 0
        xn1 = Int(xNew / GridMdx) * GridMdx
        xn2 = Int(xNew / GridMdx) * GridMdx + GridMdx
        If (xNew <> xn1) And (xNew <> xn2) Then
            If Math.Abs(xNew - xn1) < Math.Abs(xNew - xn2) Then
                xNew = xn1
            Else
                xNew = xn2
            End If
            ok = ok + 1
        End If

        yn1 = Int(yNew / GridMdy) * GridMdy
        yn2 = Int(yNew / GridMdy) * GridMdy + GridMdy
        If (yNew <> yn1) And (yNew <> yn2) Then
            If Math.Abs(yNew - yn1) < Math.Abs(yNew - yn2) Then
                yNew = yn1
            Else
                yNew = yn2
            End If
            ok = ok + 1
        End If
        If ok Then DoStrogXY = True
    End Function
    ' //*****************************************************************************
    ' // Function:   ClipArrayLines
    ' //
    ' // Description: Given a Clip Windows and the coordinated arrays of lines
    ' // clip them according to widow defined by eselx1m,esely1m,eselx2m,esely2m,
    ' // if we have to clip to lFoundClipLine line
    ' // if finwin= False the first line or part of line in or outside the win is
    ' // clipped and the boolean value if a line is Found is returned else
    ' // If finWin=True until the last line that il the avaible is clipped
    ' // If we want to clip all the line in the screen enter lFoundClipLine=0
    ' // all the lines are clipped
    ' //*****************************************************************************
    Public Function ClipArrayLines(ByVal eselx1m As Single, ByVal esely1m As Single, ByVal eselx2m As Single, ByVal esely2m As Single, ByRef ux1() As Single, ByRef uy1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, Optional ByRef lFoundClipLine As Integer = 0, Optional ByRef finWin As Boolean = False) As Boolean
        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim i As Integer
        Dim ubd As Integer

        ubd = UboundSngX(ux1)
        If lFoundClipLine < 0 Then lFoundClipLine = 0
        If lFoundClipLine >= ubd Then
            Exit Function
        End If
        For i = lFoundClipLine + 1 To ubd
            x1 = ux1(i)
            y1 = uy1(i)
            x2 = ux2(i)
            y2 = uy2(i)
            If ClipLine(eselx1m, esely1m, eselx2m, esely2m, x1, y1, x2, y2, finWin) Then
                If Not finWin Then
                    lFoundClipLine = i
                    ClipArrayLines = True
                    Exit Function
                End If
            Else
                If finWin = True Then Exit Function
            End If
        Next 
        If finWin = True Then
            lFoundClipLine = ubd
            ClipArrayLines = True
        End If

    End Function

    '//*****************************************************************************
    '// Function:   HasSamelPoint
    '//
    '// Description: Given a Point gives as signed variable if the Point has a common
    '//         Point with next line
    '//              0 do not has commn Point
    '//              1 has common Point with the start of the line
    '//              2 has common Point with the end of the line
    '//*****************************************************************************
    Private Function HasSamelPoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single) As Integer
        If IsSamePoint(xa1, ya1, xb1, yb1) Then
            HasSamelPoint = 1
        ElseIf IsSamePoint(xa2, ya2, xb1, yb1) Then 
            HasSamelPoint = 2
        ElseIf IsSamePoint(xa1, ya1, xb2, yb2) Then 
            HasSamelPoint = 1
        ElseIf IsSamePoint(xa2, ya2, xb2, yb2) Then 
            HasSamelPoint = 2
        End If


    End Function
    ' //*****************************************************************************
    ' // Function:   SortArrayLines
    ' //
    ' // Description: Given a Coordinated Arrays,sort the array x1,y1,z1 that is the
    ' // start Point with the x2,y2,z2 and so on rearanging the array
    ' //*****************************************************************************
    Public Function SortArrayLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim ubx As Integer
        Dim iOk1 As Integer


        ubx = UboundSngX(x1)
        If ubx = 0 Then Exit Function
        If ubx = 1 Then
            SortArrayLines = True
            Exit Function
        End If
        i = 1
nextj: 
        j = i + 1
        Do While j <= ubx
            iOk1 = HasSamelPoint(x1(j), y1(j), x2(j), y2(j), x1(i), y1(i), x2(i), y2(i))
            If iOk1 Then
                If j <> i + 1 Then
                    If iOk1 = 1 Then
                        Swap(x1(j), x1(i + 1))
                        Swap(y1(j), y1(i + 1))
                        Swap(z1(j), z1(i + 1))
                        Swap(x2(j), x2(i + 1))
                        Swap(y2(j), y2(i + 1))
                        Swap(z2(j), z2(i + 1))
                    Else
                        Swap(x1(j), x2(i + 1))
                        Swap(y1(j), y2(i + 1))
                        Swap(z1(j), z2(i + 1))
                        Swap(x2(j), x1(i + 1))
                        Swap(y2(j), y1(i + 1))
                        Swap(z2(j), z1(i + 1))
                    End If
                End If
                i = i + 1
                GoTo nextj
            End If
            j = j + 1
        Loop 
        SortArrayLines = True

    End Function

    ' //*****************************************************************************
    ' // Function:   GetArrayLinesBorder
    ' //
    ' // Description: Given a Coordinated Arrays,get the maximum and minimum border
    ' //*****************************************************************************
    Public Function GetArrayLinesBorder(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Dim i As Integer
        Dim ubx As Integer

        ubx = UboundSngX(x1)
        If ubx = 0 Then Exit Function
        GetArrayLinesBorder = True
        If ubx >= 1 Then
            For i = 1 To ubx
                If i = 1 Then
                    xMin = x1(i)
                    yMin = y1(i)
                    xMax = x1(i)
                    yMax = y1(i)
                Else
                    If x1(i) < xMin Then xMin = x1(i)
                    If y1(i) < yMin Then yMin = y1(i)
                    If x1(i) > xMax Then xMax = x1(i)
                    If y1(i) > yMax Then yMax = y1(i)
                End If
                If x2(i) < xMin Then xMin = x2(i)
                If y2(i) < yMin Then yMin = y2(i)
                If x2(i) > xMax Then xMax = x2(i)
                If y2(i) > yMax Then yMax = y2(i)
            Next 
        End If
    End Function


    ' //*****************************************************************************
    ' // Function:   GetNearestArrayLineFromPoint
    ' //
    ' // Description: Given a Coordinated Arrays,get the number of the line that is
    ' // the nearest to the point x,y
    ' //*****************************************************************************
    Public Function GetNearestArrayLineFromPoint(ByRef ax1() As Single, ByRef ay1() As Single, ByRef ax2() As Single, ByRef ay2() As Single, ByRef x As Single, ByRef y As Single) As Integer
        Dim i As Integer
        Dim ubx As Integer
        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim xpol As Single
        Dim ypol As Single
        Dim good As Single
        Dim Minj As Integer
        Dim min As Single
        Dim Minset As Boolean
        Dim di As Single
        ubx = UboundSngX(ax1)
        If ubx = 0 Then Exit Function
        ''
        For i = 1 To ubx
            x1 = ax1(i)
            y1 = ay1(i)
            x2 = ax2(i)
            y2 = ay2(i)
            'vertocal from X,Y pol to a LINE
            VertFromPointToLine(x, y, x1, y1, x2, y2, xpol, ypol)
            good = 0.0#
            CheckPointOnLine(x1, y1, x2, y2, xpol, ypol, good)

            If good <> 0 Then
                'find min distance from x,x to xpol,ypol
                Distance(x, y, xpol, ypol, di)
                If Not Minset Then
                    min = di
                    Minj = i
                    Minset = True
                End If
                If min > di Then
                    min = di
                    Minj = i
                End If
            End If
        Next 
        GetNearestArrayLineFromPoint = Minj
    End Function

    ' //*****************************************************************************
    ' // Function:   InvertMatrix
    ' //
    ' // Description: Given a MATRIX gives inverted matrix arguments are filled
    ' //              and invert
    ' //*****************************************************************************
    Public Function InvertMatrix(ByRef Mat(,) As Single) As Boolean
        On Error GoTo Trap
        Dim arow As Short
        Dim acol As Short
        Dim asize As Short
        Dim k As Short
        Dim t(,) As Single
        asize = UBound(Mat, 1)
        If UBound(Mat, 2) <> asize Then Exit Function
        ReDim t(asize, asize)
        t = Support.CopyArray(Mat)
        For arow = 1 To asize
            For acol = 1 To asize
                If acol <> arow Then
                    Mat(arow, acol) = Mat(arow, acol) / Mat(arow, arow)
                End If
            Next 
            For k = 1 To asize
                If k <> arow Then
                    For acol = 1 To asize
                        If acol <> arow Then
                            Mat(k, acol) = Mat(k, acol) - (Mat(arow, acol) * Mat(k, arow))
                        End If
                    Next 
                End If
            Next 
            For k = 1 To asize
                If k <> arow Then
                    Mat(k, arow) = -Mat(k, arow) / Mat(arow, arow)
                End If
            Next 
            Mat(arow, arow) = 1 / Mat(arow, arow)
        Next 

        InvertMatrix = True
        Exit Function
Trap: 
        Mat = Support.CopyArray(t)
        InvertMatrix = False
    End Function

    ' //*****************************************************************************
    ' // Function:   GetTransformationAngle
    ' //
    ' // Description:From a matrix 2d Given if any the transformation's angle
    ' //*****************************************************************************
    Public Function GetTransformationAngle(ByVal Mat2d(,) As Single) As Single
        'NOTE TO SIGN
        On Error Resume Next
        Dim angl As Single
        Dim CXP0 As Single
        Dim cyp0 As Single
        Dim xp2 As Single
        Dim yp2 As Single
        Dim XP1 As Single
        Dim YP1 As Single
        Dim Mat2d1(,) As Single
        Mat2d1 = Mat2d.Clone
        If UBound(Mat2d1, 1) <> 3 Then Exit Function
        If UBound(Mat2d1, 2) <> 3 Then Exit Function
        Mat2d1(3, 1) = 0
        Mat2d1(3, 2) = 0
        CXP0 = 0
        cyp0 = 0
        xp2 = 100
        yp2 = 0
        XP1 = xp2
        YP1 = yp2
        Transform2xy(XP1, YP1, Mat2d1)
        LineInclination(XP1, YP1, CXP0, cyp0, angl)
        GetTransformationAngle = angl
    End Function
End Class
End Namespace

Option Strict Off
Option Explicit On
Module prgNew2
	''' <summary>
	''' Rotates (xt,yt) and then shifts it by (Xo,Yo). With cos 0 and sin 1, (1,0) maps to
	''' (Xo,Yo+1).
	''' </summary>
	Sub nLocal2Global(ByRef Xo As Single, ByRef Yo As Single, ByRef xt As Single, ByRef yt As Single, ByRef AngleCos As Single, ByRef AngleSin As Single, ByRef xa As Single, ByRef ya As Single)
		xa = Xo + xt * AngleCos - yt * AngleSin
		ya = Yo + yt * AngleCos + xt * AngleSin
	End Sub

	Function dist_pt2linebypoints(ByRef Xpt As Single, ByRef Ypt As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) As Double
		Dim DIST As Double
		Dim A As Double
		Dim B As Double
		Dim c As Double
		
		LineEq(x1, y1, x2, y2, A, B, c)
		
		DIST = System.Math.Abs(A * Xpt + B * Ypt + c) / (A * A + B * B) ^ 0.5
		
		dist_pt2linebypoints = DIST
	End Function

	''' <summary>
	''' For (0,0)-(2,2) this gives A=-2, B=2, C=0, and both points satisfy Ax+By+C=0.
	''' </summary>
	Sub LineEq(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef A As Double, ByRef B As Double, ByRef C As Double)
		Dim maxcoef As Double
		
		A = -1 * (y2 - y1)
		B = x2 - x1
		C = (y2 - y1) * x1 - (x2 - x1) * y1
		
		maxcoef = 0
		If A > maxcoef Then maxcoef = A
		If B > maxcoef Then maxcoef = B
		If C > maxcoef Then maxcoef = C
		
		' Snapping makes near-axis lines exactly vertical or horizontal. If both differences are
		' under 0.05, then A = B = 0 and distances divide by zero.
		If System.Math.Abs(A) < 0.05 Then A = 0
		If System.Math.Abs(B) < 0.05 Then B = 0
		C = -(A * x1 + B * y1)
		If System.Math.Abs(C) < 0.05 Then C = 0
	End Sub

	Sub FindLocalCoorSystemBounds(ByRef x0 As Single, ByRef y0 As Single, ByRef Angle As Single, ByRef x() As Single, ByRef y() As Single, ByRef xMin As Single, ByRef xMax As Single, ByRef yMin As Single, ByRef yMax As Single)
		'In this sub,  the coorinate system is searched for bounds as seen
		' from a line which emanates from the origin and
		' whose direction is local x-axis and the other from
		' origin in the local y-axis direction

		Dim v(1) As String
		Dim cc As Integer
		Dim x_t As Single
		Dim y_t As Single
		Dim x_o As Single
		Dim y_o As Single
		Dim DIST_All As Double
		Dim DIST_x As Single
		Dim DIST_y As Single
		Dim xnew2() As Single
		Dim ynew2() As Single
		Dim ynew() As Single
		Dim xnew() As Single
		Dim x_xa As Single
		Dim y_xa As Single
		Dim x_ya As Single
		Dim y_ya As Single
		Dim dist_xnew2ynew2xo1yo1 As Single
		Dim dist_xnewynew As Single
		Dim i As Integer
		ReDim xnew2(UBound(x))
		ReDim ynew2(UBound(x))

		ReDim ynew(UBound(y))
		ReDim xnew(UBound(y))

		' Arrays are read from index 1 and x, y need equal bounds. Points 1 and 2 must differ
		' because their distance sets how far the axis points are from the origin.
		DIST_All = dist_pt2pt(x(1), y(1), x(2), y(2))
		DIST_x = DIST_All
		DIST_y = DIST_All

		xMin = 0 : xMax = 0
		yMin = 0 : yMax = 0


		x_t = x0
		y_t = y0

		x_o = x0
		y_o = y0
		'First search for extreme x-axis values.
		' First ahead(or rear depending on the location of line)
		' the AB line and then at the back of the Cd line.
		'Find a,b points on the local x-axis
		Local2Global(x0, y0, DIST_x, 0, Angle, x_xa, y_xa) 'axis x

		Local2Global(x0, y0, 0, DIST_y, Angle, x_ya, y_ya) 'axis y

		For i = 1 To UBound(x)
			kaueto3(x(i), y(i), x_t, y_t, x_xa, y_xa, xnew2(i), ynew2(i))
			kaueto3(x(i), y(i), x_o, y_o, x_ya, y_ya, xnew(i), ynew(i))
		Next

		xMax = -False 'or 0
		xMin = False 'or 0
		yMax = False 'or 0
		yMin = False ' or 0

		' All four bounds are unsigned distances from (x0,y0). cc=1 marks the +x side of the local
		' y-axis.
		For i = 1 To UBound(x)
			cc = halfPlane(xnew2(i), ynew2(i), x_o, y_o, x_ya, y_ya)
			If cc = 1 Then
				dist_xnew2ynew2xo1yo1 = dist_pt2pt(xnew2(i), ynew2(i), x_t, y_t)
				If dist_xnew2ynew2xo1yo1 > xMax Then xMax = dist_xnew2ynew2xo1yo1
			End If
			cc = halfPlane(xnew2(i), ynew2(i), x_o, y_o, x_ya, y_ya)
			If cc = -1 Then
				dist_xnew2ynew2xo1yo1 = dist_pt2pt(xnew2(i), ynew2(i), x_t, y_t)
				If dist_xnew2ynew2xo1yo1 > xMin Then
					xMin = dist_xnew2ynew2xo1yo1
				End If
			End If
			'The sequence of "x(i), y(i)" is important
			cc = halfPlane(xnew(i), ynew(i), x_t, y_t, x_xa, y_xa)
			If cc = 1 Then
				dist_xnewynew = dist_pt2pt(xnew(i), ynew(i), x_t, y_t)
				If dist_xnewynew > yMin Then
					yMin = dist_xnewynew
				End If
			End If
			cc = halfPlane(xnew(i), ynew(i), x_t, y_t, x_xa, y_xa)
			If cc = -1 Then
				dist_xnewynew = dist_pt2pt(xnew(i), ynew(i), x_t, y_t)
				If dist_xnewynew > yMax Then
					yMax = dist_xnewynew
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Puts in (x2,y2) the foot of the perpendicular from (x1,y1) to the line through (xa,ya) and
	''' (xt,yt).
	''' </summary>
	Sub kaueto3(ByRef x1 As Single, ByRef y1 As Single, ByRef xa As Single, ByRef ya As Single, ByRef xt As Single, ByRef yt As Single, ByRef x2 As Single, ByRef y2 As Single)
		'Αυτή η υπορουτίνα Δέχεται την εξίσωση μιάς κάθετης σ' μιά ευθεία
		' που παριστάνει την αρχή των συστημάτων
		' Δέχεται και μιά οποιάδηποτε ευθεία που διέρχεται από
		' κάποιο σημείο
		' Επιστρέφει το σημείο που τέμνονται οι δυο αυτές ευθείες.
		' Τύποι:
		' A*x+b*y+c=0 (1ο)
		'(x-x1)/(x2-x1)=(y-y1)/(y2-y1) (2ο)
		'Γίνεται διερεύνηση άν έχουμε καθέτους
		Dim i As Object
		Dim A As Double
		Dim B As Double
		Dim C As Double
		Dim y_1 As Double

		Dim b1 As Double
		Dim m As Double
		Dim B2 As Double
		Dim A2 As Double
		Dim c1 As Double
		Dim c2 As Double

		LineEq(xa, ya, xt, yt, A, B, C)
		A2 = A
		B2 = B
		c2 = C

		' B is zero for vertical lines, including any LineEq snapped below 0.05.
		If B2 <> 0 Then
			b1 = -A2 / B2
		Else
			y2 = y1
			x2 = -c2 / A2
			i = 1
			Exit Sub
		End If

		If b1 = 0 Then
			x2 = x1
			y2 = -c2 / B2
			i = 1
		End If

		' i is Nothing unless a branch above set it, and late-bound Nothing compares equal to 0,
		' so this runs only in the general sloped case.
		If i = 0 Then
			m = -1 / b1
			c1 = y1 - m * x1
			x2 = (-c2 - B2 * c1) / (B2 * m + A2)
			y2 = m * x2 + c1
		End If
	End Sub

	''' <summary>
	''' Returns the sign of the cross product of (p2-p1) and (p-p1): 1 on one side, -1 on the other,
	''' 0 on the line. For the line (0,0)-(1,0), the point (0,1) gives left 0 and right 1, so -1.
	''' </summary>
	Function halfPlane(ByRef x As Object, ByRef y As Object, ByRef x1 As Object, ByRef y1 As Object, ByRef x2 As Object, ByRef y2 As Object) As Short
		'η συνάρτηση δέχεται σ τύπο x & y δυο σημεία
		' που βρίσκονται το ένα απέναντι απο το άλλο
		'εαν για παράδειγμα x,y πέφτει στο (-) τότε αυτόματα το
		'x,y δεν πέφτει στο (+)
		Dim left As Double
		Dim right As Double

		left = (x - x1) * (y2 - y1)
		right = (x2 - x1) * (y - y1)

		If left > right Then
			halfPlane = 1
		ElseIf left < right Then 
			halfPlane = -1
		Else
			halfPlane = 0 'for the intentional purpose of c=0
		End If
	End Function

	Function dist_pt2pt(ByRef x1 As Object, ByRef y1 As Object, ByRef x2 As Object, ByRef y2 As Object) As Double
		Dim DIST As Double
		DIST = System.Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1))
		dist_pt2pt = DIST
	End Function


	Sub Local2Global(ByVal Xo As Single, ByVal Yo As Single, ByVal xt As Single, ByVal yt As Single, ByVal Angle As Single, ByRef xa As Single, ByRef ya As Single)
        xa = Xo + xt * FnCos(Angle) - yt * FnSin(Angle)
        ya = Yo + yt * FnCos(Angle) + xt * FnSin(Angle)
    End Sub
End Module

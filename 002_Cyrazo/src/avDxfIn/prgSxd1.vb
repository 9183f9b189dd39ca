' Geometry and string-packing helpers that turn drawing entities into packed strings and forward
' them to the prgSxd writers. Each Single is stored as a four-character Mks slot, so a line
' segment (two x,y,z points) takes 24 characters and polyline strings are runs of such segments.
' Arcs flow MakeArc3Points → SetNewArcLine → AddInPolyline/addinselstr, collecting segments in a
' local string that AddTojoToPolyline then appends to the caller's polyline in forward or reverse
' order. SxdFileHeader writes a header ending in "]" & Chr(0) followed by two groups of six range
' values, and getBlocksRange/SetBlocksRange find that marker to read or overwrite the first group.
Imports Microsoft.VisualBasic.Compatibility

Namespace avDxfIn
	Module prgSxd1
		Public Sub rMks(ByRef s As Single, ByRef aa As String, ByRef NN As Single)
			'..........puts a single in a string
			If NN + 3 <= Len(aa) Then
				Mid(aa, CInt(NN), 4) = Mks(s)
				NN = NN + 4
			End If
		End Sub
		''' <summary>
		''' A slot that does not fit leaves NN unchanged, so the remaining values in the call are
		''' skipped as well.
		''' </summary>
		Public Sub SixrMks(ByRef aa As String, ByRef NN As Single, ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single, ByRef a5 As Single, ByRef a6 As Single)
			rMks(a1, aa, NN)
			rMks(a2, aa, NN)
			rMks(a3, aa, NN)
			rMks(a4, aa, NN)
			rMks(a5, aa, NN)
			rMks(a6, aa, NN)
		End Sub
		Public Sub BigSmallInt(ByRef x1 As Short, ByRef x2 As Short, ByRef bigx As Short, ByRef smallx As Short)
			bigx = x1
			smallx = x2
			' On a tie x1 stays in bigx.
			If x1 < x2 Then
				Swap(bigx, smallx)
			End If
		End Sub
		Public Sub CircleFromThreePoints(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef xc As Single, ByRef yc As Single, ByRef r As Single, ByRef CirclDn As Short)
			Dim KradE As Short
			Dim x12, y12, x3n, y3n, x22, y22, aA, bB, bigC, lilC As Double

			' Stays 0 unless a centre is found, so callers must check it before using xc, yc and
			' r.
			CirclDn = 0
			If FnSamePoint(x1, y1, x2, y2) = 1 Or FnSamePoint(x1, y1, x3, y3) = 1 Or FnSamePoint(x3, y3, x2, y2) = 1 Then Exit Sub
			' Rejects three points on one vertical or horizontal line. Other collinear sets make
			' bigC zero further down.
			If Fnzero(x1 - x2) = 1 And Fnzero(x1 - x3) = 1 _
				Or Fnzero(y1 - y2) = 1 And Fnzero(y1 - y3) = 1 Then
				Exit Sub
			End If
			' When x1 equals x2, lilC below would be zero. Swapping points 1 and 3 avoids that,
			' because the check above ensures x3 then differs from x2.
			If Fnzero(x1 - x2) = 1 Then
				KradE = 1
			Else
				KradE = 0
			End If
			If KradE = 1 Then
				Swap(x1, x3)
				Swap(y1, y3)
			End If
			x12 = x1
			y12 = y1
			x22 = x2
			y22 = y2
			x3n = x3
			y3n = y3
			' aA becomes the centre's y from the two perpendicular-bisector equations, and bB then
			' gives x. Example: (1,0),(0,1),(-1,0) gives aA=0, bigC=4, bB=0, lilC=2, so the centre
			' is (0,0) and r=1.
			aA = (x12 ^ 2 - x22 ^ 2 + y12 ^ 2 - y22 ^ 2) * (x3n - x22)
			aA = aA - (x3n ^ 2 - x22 ^ 2 + y3n ^ 2 - y22 ^ 2) * (x12 - x22)
			bigC = 2 * ((y12 - y22) * (x3n - x22) - (y3n - y22) * (x12 - x22))
			If bigC <> 0 Then
				aA = aA / bigC
				bB = x12 ^ 2 - x22 ^ 2 + y12 ^ 2 - y22 ^ 2 - 2 * aA * (y12 - y22)
				lilC = 2 * (x12 - x22)
				If lilC <> 0 Then
					bB = bB / lilC
					CirclDn = 1
					xc = CSng(bB)
					yc = CSng(aA)
					Call Distance(x1, y1, xc, yc, r)
				End If
			End If
			' Undoes the swap so the caller's ByRef points come back unchanged.
			If KradE = 1 Then
				Swap(x1, x3)
				Swap(y1, y3)
			End If

		End Sub
		Public Sub LineCenter(ByRef x1m As Single, ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, ByRef xb As Single, ByRef yb As Single)
			Dim x1, y1, x2, y2 As Single
			' Coincident endpoints return that point without calling SwapSingle. Otherwise the
			' midpoint is the same in whichever order the endpoints end up.
			If x1m = x2m And y1m = y2m Then
				xb = x1m
				yb = y1m
				Exit Sub
			End If
			x1 = x1m
			y1 = y1m
			x2 = x2m
			y2 = y2m
			SwapSingle(x1, y1, x2, y2)
			xb = (x2 - x1) / 2 + x1
			yb = (y2 - y1) / 2 + y1
		End Sub
		Public Sub Distance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef D As Single)
			Dim Dd As Double
			Dim xd1, yd1, xd2, yd2 As Double
			xd1 = x1
			yd1 = y1
			xd2 = x2
			yd2 = y2
			' Worked in Double and narrowed to Single only at the end.
			Dd = Math.Sqrt((xd1 - xd2) ^ 2 + (yd1 - yd2) ^ 2)
			D = CSng(Dd)
		End Sub
		Public Sub MakeTransString(ByRef T(,) As Single, ByRef trns As String, ByRef BLKtrans As Short)
			Dim ifnew As Short
			Dim i, J As Single
			Dim Q, ff As Single
			Dim cnti As Single
			Dim cntx As Single
			' Packs T(1..i,1..J) row by row and counts elements within Fnzero tolerance of the
			' identity (cnti) and exactly equal to it (cntx). The pass repeats while BLKtrans
			' changed or T was only nearly the identity, so trns is rebuilt from T after MATidn. A
			' non-identity T passes once with BLKtrans unchanged.
			Do
				ifnew = BLKtrans
				i = UBound(T, 1)
				J = UBound(T, 2)
				trns = Nothing
				cnti = 0
				cntx = 0
				For Q = 1 To i
					For ff = 1 To J
						trns = trns & Mks(T(Q, ff))
						If Q = ff And T(Q, ff) = 1 Or Q <> ff And T(Q, ff) = 0 Then cntx = cntx + 1
						If Q = ff And Fnzero(T(Q, ff) - 1) = 1 Or Q <> ff And Fnzero(T(Q, ff)) = 1 Then
							cnti = cnti + 1
						End If
					Next ff
				Next Q
				' A 3×3 matrix gives 36 characters, and 28 zero characters pad it to 64.
				If i * J = 9 Then trns = trns & New String(Chr(0), 28)
				If cnti = i * J Then
					BLKtrans = 0
					MATidn(T)
					If cntx <> cnti Then ifnew = -1
				End If
			Loop Until BLKtrans = ifnew
		End Sub
		Public Sub MakeTransArray(ByRef T(,) As Single, ByRef trns As String, ByRef BLKtrans As Short)
			Dim i, J, magar, cnti As Short
			Dim Q, ff As Short
			i = CShort(UBound(T, 1))
			J = CShort(UBound(T, 2))
			magar = 1
			cnti = 0
			For Q = 1 To i
				For ff = 1 To J
					' Reads back in the row order MakeTransString wrote, four characters per
					' element starting at position 1.
					T(Q, ff) = cvs(Mid(trns, magar, 4))
					magar = magar + 4
					If Q = ff And Fnzero(T(Q, ff) - 1) = 1 Or Q <> ff And Fnzero(T(Q, ff)) = 1 Then
						cnti = cnti + 1
					End If
				Next ff
			Next Q
			' Any near-identity matrix sets BLKtrans to 0, the same test MakeTransString uses.
			If cnti = i * J Then
				BLKtrans = 0
				MATidn(T)
			End If
		End Sub
		Public Sub getBlocksRange(ByRef fl As String, ByRef dmaxx1 As Single, ByRef dminx1 As Single, ByRef dmaxy1 As Single, ByRef dminy1 As Single, ByRef dmaxz1 As Single, ByRef dminz1 As Single, ByRef bsX As Single, ByRef bsY As Single, ByRef bsZ As Single)
			Dim FNF, Hit, jj1 As Short
			Dim nnl, NL As Single
			Dim [iF], ACCESS As Single
			Dim bsX0, bsY0, bsZ0 As Single
			Dim ss2 As String
			On Error Resume Next
			If FnExist(fl) = 1 Then Exit Sub
			[iF] = 0
			ACCESS = 2
			NL = 1
			Call Openf([iF], ACCESS, fl, FNF, Hit, NL, False)
			nnl = 0
			Call InputStream(FNF, nnl, ss2)
			' Points just past the Chr(0) that ends the header text. If the marker is missing,
			' InStr gives 0 and reading starts at position 2.
			jj1 = InStr(ss2, "]" & Chr(0)) + 2
			SixRcvs(ss2, jj1, dmaxx1, dminx1, dmaxy1, dminy1, dmaxz1, dminz1)
			' The second header group is read in max/min pairs, so bsX, bsY and bsZ receive the
			' minimum of each pair and the maxima land in locals.
			SixRcvs(ss2, jj1, bsX0, bsX, bsY0, bsY, bsZ0, bsZ)
			Call Closef(FNF, Hit)
			ss2 = Nothing
		End Sub
		Public Sub SetBlocksRange(ByRef fl As String, ByRef dmaxx1 As Single, ByRef dminx1 As Single, ByRef dmaxy1 As Single, ByRef dminy1 As Single, ByRef dmaxz1 As Single, ByRef dminz1 As Single)
			Dim FNF, Hit As Short
			Dim nnl, NL, jj1 As Single
			Dim [iF], ACCESS As Single
			Dim ss2 As String
			On Error Resume Next
			If FnExist(fl) = 1 Then Exit Sub
			[iF] = 0
			ACCESS = 2
			NL = 1
			Call Openf([iF], ACCESS, fl, FNF, Hit, NL, False)
			nnl = 0
			Call InputStream(FNF, nnl, ss2)
			jj1 = InStr(ss2, "]" & Chr(0)) + 2
			' Overwrites only the first six-value group in the text read from the file, then
			' writes the whole text back.
			SixrMks(ss2, jj1, dmaxx1, dminx1, dmaxy1, dminy1, dmaxz1, dminz1)
			nnl = 0
			Call PrintStream(FNF, nnl, ss2)
			Call Closef(FNF, Hit)
			ss2 = Nothing
		End Sub
		Public Sub setdrawmaxmin(ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single, ByRef e As Single)
			' Max starts at -e and min at e, so the first value findmaxmin accepts replaces both,
			' given e exceeds every coordinate.
			dmaxx = -e
			dminx = e
			dmaxy = -e
			dminy = e
			dmaxz = -e
			dminz = e
		End Sub
		Public Sub AddInPolyline(ByRef polyStr As String, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef okadd As Short)
			Dim Linea As String
			Dim ss2 As Single

			Linea = Mks(x1) & Mks(y1) & Mks(z1) & Mks(x2) & Mks(y2) & Mks(z2)
			' Up to 4000 characters the segment is concatenated directly. Up to 9600 (2.4×) it
			' goes through addstr, and beyond that okadd becomes 0.
			ss2 = 4000
			Call addinselstr(polyStr, Linea, ss2, ss2 * 2.4, okadd)
			Linea = Nothing
		End Sub
		Public Sub WriteLinesPoints(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
			prgSxd.WritePoints(x1, y1, z1)
			prgSxd.WritePoints(x2, y2, z2)

		End Sub
		Public Sub NewDrawArc(ByRef ukind As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single)
			prgSxd.WriteSxdArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xr1, yr1, zr1)
		End Sub
		Public Sub NewDrawText(ByRef ukind As Short, ByRef TStyle As Short, ByRef h As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef iTrns As Short, ByRef tk2(,) As Single)
			' Empty text draws nothing, since VB compares Nothing equal to "".
			If h = Nothing Then Exit Sub
			prgSxd.WriteSxdText(TStyle, h, X, Y, z, scalX, scalY, iTrns, tk2)
		End Sub
		Public Sub NewDrawLine(ByRef ukind As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
			prgSxd.WriteSxdLine(x1, y1, z1, x2, y2, z2)
		End Sub
		Public Sub NewDrawPolyLine(ByRef ukind As Short, ByRef polyStr As String)
			prgSxd.WriteSxdPolyLine(polyStr)
		End Sub
	

		Public Sub TransFindBoxMinMaxXY(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef x4 As Single, ByRef y4 As Single, _
			   ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef t2(,) As Single)

			' mnx and mny are seeded from corner 1 and mxx and mxy from corner 2 after
			' transforming. All four corners are then folded in, so neither seed has to be an
			' extreme.
			FastTransForm2xy(x1, y1, t2)
			FastTransForm2xy(x2, y2, t2)
			FastTransForm2xy(x3, y3, t2)
			FastTransForm2xy(x4, y4, t2)

			mnx = x1
			mny = y1
			mxx = x2
			mxy = y2
			findmaxmin(x1, mxx, mnx)
			findmaxmin(y1, mxy, mny)
			findmaxmin(x2, mxx, mnx)
			findmaxmin(y2, mxy, mny)
			findmaxmin(x3, mxx, mnx)
			findmaxmin(y3, mxy, mny)
			findmaxmin(x4, mxx, mnx)
			findmaxmin(y4, mxy, mny)

		End Sub
		Public Sub MakeCircle3Points(ByRef xc As Single, ByRef yc As Single, ByRef r As Single, ByRef fx As Single, ByRef fy As Single, ByRef aaR As Single, ByRef bbR As Single, ByRef ecx1 As Single, _
			  ByRef ecy1 As Single, ByRef ecx2 As Single, ByRef ecy2 As Single)
			fx = xc
			fy = yc
			' A circle is handled as an ellipse with equal radii, giving its axis-aligned bounding
			' box.
			aaR = r
			bbR = r

			Call MakeRealEllipseRange(fx, fy, aaR, bbR, ecx1, ecy1, ecx2, ecy2)

		End Sub

		Public Sub MakeRealEllipseRange(ByRef fx As Single, ByRef fy As Single, ByRef aaR As Single, ByRef bbR As Single, ByRef ecx1 As Single, ByRef ecy1 As Single, ByRef ecx2 As Single, ByRef ecy2 As Single)
			ecx1 = fx - aaR
			ecy1 = fy - bbR
			ecx2 = fx + aaR
			ecy2 = fy + bbR
		End Sub

		Public Sub MakeArc3Points(ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef r As Single, ByRef Startx As Single, ByRef Starty As Single, ByRef Endx As Single, ByRef Endy As Single, ByRef newx As Single, ByRef newy As Single, ByRef ArcPoints As Single, ByRef polyStr As String, ByRef okadd1 As Short, ByRef atr As Short)
			On Error Resume Next
			Dim angar, angarS, angarE, angari As Single
			Dim x, y, xant, yant, xd, yd As Single
			Dim angi, zant, zcn, krk As Single
			Dim cc1, cp As Short
			Dim tojop As String
			Dim kfora, mKind, krr As Short

			' Keeps the caller's original start point. SetNewArcLine uses it to decide on the
			' first segment whether the collected segments run forward (kfora=1) or must be
			' appended reversed.
			xd = Startx
			yd = Starty
			' 72 points gives a 5-degree step.
			If ArcPoints = 0 Then ArcPoints = 72
			krr = 0
			' -2 means collect into the polyline only. krr=1 stops SetNewArcLine from also drawing
			' each segment.
			If okadd1 = -2 Then
				okadd1 = 0
				krr = 1
			End If
			Call FindRealAngle(Startx, Starty, xc, yc, angarS)
			Call FindRealAngle(Endx, Endy, xc, yc, angarE)
			Call FindRealAngle(newx, newy, xc, yc, angar)

			' Orders the ends so angarS ≤ angarE, and cc1 remembers the swap.
			If angarS > angarE Then
				cc1 = 1
			Else
				cc1 = 0
			End If
			If cc1 = 1 Then
				Swap(Startx, Endx)
				Swap(Starty, Endy)
				Swap(angarS, angarE)
			End If
			angi = 360 / ArcPoints
			' If the third point's angle lies outside the start-end range, the arc goes the other
			' way round, so the ends swap back and the end gains 360. Example: start 350, end 10,
			' third 0 → after the first swap S=10, E=350; 0 < 10 so S=350, E=370, and the loop
			' runs 350..370, reducing values above 360.
			If angar > angarE Or angar < angarS Then
				Swap(Startx, Endx)
				Swap(Starty, Endy)
				Swap(angarS, angarE)
				angarE = 360 + angarE
				If cc1 = 1 Then
					cc1 = 0
				Else
					cc1 = 1
				End If
			End If
			zant = zc
			zcn = zc
			cp = 0
			For angari = angarS To angarE Step angi
				cp = cp + 1
				krk = angari
				If krk > 360 Then krk = krk - 360
				x = xc + r * FnCos(krk)
				y = yc + r * FnSin(krk)
				' Once the second point exists, the first segment starts at the exact start point
				' instead of the computed one.
				If cp = 2 Then
					xant = Startx
					yant = Starty
				End If
				If cp > 1 Then
					Call SetNewArcLine(xant, yant, zant, x, y, zcn, okadd1, tojop, xd, yd, kfora, krr, mKind)
					' okadd1 becomes 0 when the collecting string is full, which ends the arc
					' early. The segments already collected are still appended below.
					If okadd1 = 0 Then GoTo goJupi
				End If
				xant = x
				yant = y
			Next angari
			' Closes the gap when the stepping did not land exactly on the end point.
			If xant <> Endx Or yant <> Endy Then
				x = Endx
				y = Endy
				Call SetNewArcLine(xant, yant, zant, x, y, zcn, okadd1, tojop, xd, yd, kfora, krr, mKind)
				If okadd1 = 0 Then GoTo goJupi
			End If
			okadd1 = 1
goJupi:
			' Restores the caller's ByRef start and end points after any net swap.
			If cc1 = 1 Then
				Swap(Startx, Endx)
				Swap(Starty, Endy)
			End If
			If okadd1 <> -1 And tojop <> Nothing Then
				Call AddTojoToPolyline(kfora, polyStr, tojop)
				tojop = Nothing
			End If
		End Sub
		Private Sub SetNewArcLine(ByRef x0 As Single, ByRef y0 As Single, ByRef zc0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef zc1 As Single, ByRef okadd1 As Short, ByRef tojop As String, ByRef oldStartx As Single, ByRef oldStarty As Single, ByRef kfora As Short, ByRef givstr As Short, ByRef mKind As Short)

			' Zero-length segments are skipped. So is everything once okadd1 is -1.
			If x0 = x1 And y0 = y1 Then Exit Sub
			If okadd1 = -1 Then Exit Sub
			' kfora is decided only for the first segment, when tojop is still empty, by whether
			' that segment touches the original start point, compared exactly.
			If tojop = Nothing Then
				If oldStartx = x0 And oldStarty = y0 Or oldStartx = x1 And oldStarty = y1 Then
					kfora = 1
				Else
					kfora = 0
				End If
			End If
			If givstr = 0 Then
				mKind = 0
				Call NewDrawLine(mKind, x0, y0, zc0, x1, y1, zc1)
			End If
			Call AddInPolyline(tojop, x0, y0, zc0, x1, y1, zc1, okadd1)

		End Sub


		Public Sub AddTojoToPolyline(ByRef kfora As Short, ByRef polyStr As String, ByRef tojop As String)
			On Error Resume Next
			Dim pp, uu As Single
			Dim jj As Single
			Dim ll As String

			' Reverse order appends the 24-character segments last to first. Each segment's own
			' two endpoints keep their order.
			If kfora = 1 Then
				uu = Len(tojop)
				Call addstr(polyStr, tojop, uu)
			Else
				pp = Len(tojop) / 24
				For jj = pp To 1 Step -1
					ll = Mid(tojop, (jj - 1) * 24 + 1, 24)
					uu = 24
					Call addstr(polyStr, ll, uu)
					ll = Nothing
				Next jj
			End If

		End Sub
		''' <summary>
		''' Returns the angle of (X,Y) about the centre in degrees from 0 to 360, picking the
		''' quadrant from the signs. Example: (0,1) about (1,0) gives |atan(-1)| = 45, and X&lt;xc
		''' with Y≥yc makes it 135. A point straight above or on the centre gives 90, and one
		''' straight below gives 270.
		''' </summary>
		Public Sub FindRealAngle(ByRef X As Single, ByRef Y As Single, ByRef xc As Single, ByRef yc As Single, ByRef theta As Single)
			If xc - X = 0 Then
				theta = 90
			Else
				theta = FnArcTan((yc - Y) / (xc - X))
			End If
			theta = Math.Abs(theta)
			If X >= xc And Y < yc Then
				theta = 360 - theta
			ElseIf X < xc And Y < yc Then
				theta = 180 + theta
			ElseIf X < xc And Y >= yc Then
				theta = 180 - theta
			End If
		End Sub
		Public Sub SxdFileHeader(ByRef km As String, ByRef sName As String, ByRef fdmaxx As Single, ByRef fdminx As Single, ByRef fdmaxy As Single, ByRef fdminy As Single, ByRef fdmaxz As Single, ByRef fdminz As Single, ByRef fwdmaxx As Single, ByRef fwdminx As Single, ByRef fwdmaxy As Single, ByRef fwdminy As Single, ByRef fwdmaxz As Single, ByRef fwdminz As Single)
			Dim SxdVer As String
			Dim nStr, nTypes As Short
			Dim Findx, bsk, palol As Single
			Dim fnts() As String
			Dim ft() As Integer
			Dim mpal() As Integer
			Dim colorsStr As String
			Dim fntsStr As String
			Dim estStr As String
			Dim bKiud As Boolean
			On Error Resume Next
			estStr = sName
			elegmhkos(estStr, 40, 32)

			If Properties_On Then
				palol = 2
			End If
			' The extended header is used only when Properties_On sets palol to 2.
			If palol > 1 Then
				bKiud = True
			End If
			If bKiud Then
				estStr = "\TITLE " & Mki(Len(estStr) + 2) & "[" & estStr & "]"
				nTypes = oProp.GetPalette(mpal)
				If nTypes Then
					bsk = 1
					Findx = (nTypes + 1) * 4
					ApoArrLongString(mpal, bsk, Findx, colorsStr)
					' Each section is prepended, so the final order is \FONTS, \COLORS, then
					' \TITLE. Each carries an Mki length prefix, which is 0 when that list is
					' empty.
					estStr = "\COLORS " & Mki(Len(colorsStr)) & colorsStr & estStr
					colorsStr = Nothing
				Else
					estStr = "\COLORS " & Mki(0) & estStr
				End If
				nTypes = oProp.GetFonts(fnts, ft)
				If nTypes Then
					fntsStr = Nothing
					For nStr = 1 To nTypes
						' Each font entry is "(number)name" followed by Chr(13).
						fntsStr = fntsStr & "(" & VB6.Format(ft(nStr)) & ")" & RTrim(fnts(nStr)) & Chr(13)
					Next
					estStr = "\FONTS " & Mki(Len(fntsStr)) & fntsStr & estStr
				Else
					estStr = "\FONTS " & Mki(0) & estStr
				End If
			Else
				estStr = "[" & estStr & "]"
			End If
			' Version 2.00 puts a length before the header text and version 1.00 does not. Both
			' end with "]" & Chr(0), which getBlocksRange and SetBlocksRange search for.
			If bKiud Then
				SxdVer = "2.00"
				km = UCase(FileExt) & " v." & SxdVer & " Weldelia Software(C)" & Mki(Len(estStr)) & estStr & Chr(0)
			Else
				SxdVer = "1.00"
				km = UCase(FileExt) & " v." & SxdVer & " Weldelia Software" & estStr & Chr(0)
			End If
			estStr = Nothing
			' The first group holds the drawing range and the second the fw range, each in max/min
			' pairs per axis.
			km = km & FnMks6(fdmaxx, fdminx, fdmaxy, fdminy, fdmaxz, fdminz)
			km = km & FnMks6(fwdmaxx, fwdminx, fwdmaxy, fwdminy, fwdmaxz, fwdminz)

		End Sub
		Public Sub findmaxmin(ByRef ax1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
			' Values whose magnitude is exactly 10000000 are ignored and do not widen the range.
			If Math.Abs(ax1) <> 10000000.0F Then
				If ax1 > amaxx Then amaxx = ax1
				If ax1 < aminx Then aminx = ax1
			End If
		End Sub
		Public Sub BigSmallSingle(ByRef x1 As Single, ByRef x2 As Single, ByRef bigx As Single, ByRef smallx As Single)
			bigx = x1
			smallx = x2
			If x1 < x2 Then Swap(bigx, smallx)
		End Sub
		Public Sub addinselstr(ByRef hh As String, ByRef ff As String, ByRef pr1 As Single, ByRef pr2 As Single, ByRef okadd As Short)
			Dim aa, ws As Single
			On Error Resume Next
			' okadd is 1 whenever hh grows. When the total would exceed pr2, hh is left as it was
			' and okadd is 0.
			okadd = 1
			aa = Len(hh) + Len(ff)
			If aa <= pr1 Then
				hh = hh & ff
			ElseIf aa > pr1 And aa <= pr2 Then
				ws = Len(ff)
				addstr(hh, ff, ws)
			Else
				okadd = 0
				Exit Sub
			End If
		End Sub
		Public Function CyrazoPolyLineFromVertices(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef polyStr As String, ByRef klisti As Short) As Boolean
			On Error Resume Next
			Dim i, j As Integer
			Dim leng As Integer
			Dim XX1, yy1, XX2, yy2, zz1, zz2 As Single

			i = UboundSngX(xV)
			' The three coordinate arrays must have the same upper bound. Otherwise the function
			' returns False and polyStr is untouched.
			If i <> UboundSngX(yV) Or i <> UboundSngX(zV) Then Exit Function
			' Counts six values per segment between consecutive vertices from index 1. Fewer than
			' two vertices, or more than 1201 (over 7200 values), gives False without touching
			' polyStr.
			leng = (i - 1) * 6
			If leng <= 0 Then Exit Function
			If leng > 7200 Then Exit Function
			polyStr = Nothing
			For j = 1 To i - 1
				XX1 = xV(j)
				yy1 = yV(j)
				zz1 = zV(j)
				XX2 = xV(j + 1)
				yy2 = yV(j + 1)
				zz2 = zV(j + 1)
				polyStr = polyStr & FnMks6(XX1, yy1, zz1, XX2, yy2, zz2)
			Next j
			' With klisti=1 a closing segment from the last vertex back to the first is added
			' unless they already coincide. Four vertices give three segments, plus one if closed.
			If klisti = 1 Then
				If FnSamePoint(xV(i), yV(i), xV(1), yV(1)) = 0 Then polyStr = polyStr _
					& FnMks6(xV(i), yV(i), zV(i), xV(1), yV(1), zV(1))
			End If
			If polyStr <> Nothing Then
				CyrazoPolyLineFromVertices = True
			End If
		End Function

	End Module
End Namespace

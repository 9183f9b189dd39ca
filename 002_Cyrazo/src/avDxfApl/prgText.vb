' Draws text as line strokes from a stroke-font file. LineText keeps one font file open for the
' last style used and loads its header into HeaderSpos. For each character it places a scaled
' cell, transformed by mat2 when Ttransf is 1, and sends every stroke through TextLine to
' prgSxd.AplLine. ReadSxdFont fetches a character's strokes from the open file by its header
' position, or builds them with SpecialSxdChars when that position is zero. The handle, style and
' open flag are module-level, so the file stays open across calls until a call with another style
' or CloseSxdFonts closes it.
Option Strict Off
Option Explicit On
Namespace avDxfApl
	Module prgText
		''' <summary>
		''' Start position of each character's stroke record in the open font file, indexed by
		''' character code and filled by a raw byte copy of the file header; a zero entry means the
		''' glyph comes from SpecialSxdChars.
		''' </summary>
		Private HeaderSpos() As Single
		Private sxdlt() As Short
		''' <summary>
		''' al is the open font file's handle, am the style whose header is loaded, and an is 1
		''' while a file is open and 0 otherwise; LineText tests am and an to decide whether to
		''' reopen.
		''' </summary>
		Private al, am, an As Short
		'
		Public Sub LineText(ByRef Text As String, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef ScX As Single, ByRef ScY As Single, ByRef Xw As Single, ByRef Yw As Single, ByRef atr As Short, ByRef TStyle As Short, ByRef Ttransf As Short, ByRef mat2(,) As Single)
			Dim stl As String
			Dim cx As String
			Dim asci As Short
			Dim drw As String
			Dim ling As Short
			Dim stposit As Single
			Dim ox, oy, blx, bly As Single
			Dim ip, pc2, pc3, fsize, fnum As Single
			Dim MD() As Single
			Dim MF() As Single
			Dim mo(,) As Single
			Dim ra, rb, zb, ws, fh, lh As Single
			Dim lPs, tpus, ips, t2, t3 As Short
			Dim exitOpen, exitClose, iChan As Short
			Dim sNum, sFile, sHdr As String
			Dim lenHdr, segHdr, offHdr, segSp, offSp As Short
			Dim pHdr As Integer
			' CloseSxdFonts passes -1 here, so the test below sees a style change and closes any
			' open file.
			Dim sty As Short = TStyle
			'
			If am <> sty Or an = 0 Then
				' A file still open for another style is closed first. CloseSxdFont_Ret then goes
				' on to OpenSxdFont unless Text is empty.
				If an = 1 Then
					exitClose = 1
					GoTo CloseSxdFont_Ret
				End If
				If Text = vbNullString Then Exit Sub
				GoTo OpenSxdFont
			End If
			'
DrawText:
			If Text = vbNullString Then Exit Sub
			ReDim MF(3)
			ReDim MD(3)
			ReDim mo(3, 3)
			ra = txt1
			rb = tyt1
			' Each character advances the pen by 90% of the scaled cell width, and each line steps
			' down by the scaled cell height; e.g. Xw = 10 and ScX = 2 give zb = 18.
			zb = Xw * ScX * 0.9
			ws = Yw * ScY
			lh = 1
			fh = 1
			' Each line is taken up to and including its Chr(13); once InStr finds no further
			' Chr(13) the loop ends, so characters after the last one are not drawn.
			Do While lh <> 0
				lh = modUpgradeFunctions.InStr(fh, Text, LibMath.Chr(13))
				If lh <> 0 Then
					stl = Mid(Text, fh, lh - fh + 1)
					ips = Len(stl)
					' Reset for each line so that the first character of every line always reloads
					' its strokes; ReadSxdFont reloads only when the code differs from lPs.
					lPs = -1
					For t2 = 1 To ips
						cx = Mid(stl, t2, 1)
						asci = LibMath.Asc(cx)
						' The Chr(13) kept at the end of stl moves the pen back to txt1 and one
						' line down.
						If asci = 13 Then
							ra = txt1
							rb = rb - ws
						Else
							Call LibMath.Equal4Single(ox, oy, blx, bly, ra, rb, ra, rb)
							Call LibMath.MATidn(mo)
							' mo scales by ScX and ScY and puts the pen position as the
							' translation in row 3, mapping cell units to drawing units.
							Call LibMath.Equal4Single(mo(1, 1), mo(2, 2), mo(3, 1), mo(3, 2), ScX, ScY, ox, oy)
							If Ttransf = 1 Then
								tpus = 0
								Call LibMath.MATmul(mo, mat2, tpus)
								Call LibMath.MATputres(mo, tpus)
							End If
							Call LibMath.FastTransForm2xy(blx, bly, mat2)
							' Leaves drw holding ling segments of 16 bytes each, four singles x1,
							' y1, x2, y2 in cell units.
							Call ReadSxdFont(lPs, asci, drw, ling, stposit, al, Xw, Yw)
							For t3 = 1 To ling
								If t3 > 1 Then
									' From the second segment on, if this segment's start bytes
									' equal the previous segment's end bytes, the already
									' transformed end point pc3, pc2 is reused and the 8 start
									' bytes are skipped. The offsets match two 4-byte singles.
									If Mid(drw, ip - 8, 8) <> Mid(drw, ip, 8) Then GoTo ReadFrom
									MF(1) = pc3
									MF(2) = pc2
									ip = ip + 8
									GoTo ReadTo
								End If
								ip = 1
ReadFrom:
								Call LibMath.Rcvs(MF(1), drw, ip)
								Call LibMath.Rcvs(MF(2), drw, ip)
								Call LibMath.FastTransForm2xy(MF(1), MF(2), mo)
ReadTo:
								Call LibMath.Rcvs(MD(1), drw, ip)
								Call LibMath.Rcvs(MD(2), drw, ip)
								Call LibMath.FastTransForm2xy(MD(1), MD(2), mo)
								' The transformed end point is kept for the next segment's reuse
								' check.
								pc3 = MD(1)
								pc2 = MD(2)
								Call TextLine(MF(1), MF(2), MD(1), MD(2))
							Next t3
							ra = ra + zb
						End If
					Next t2
					fh = lh + 1
				End If
			Loop
			'
			drw = vbNullString
			stl = vbNullString
			Erase mo
			Erase MF
			Erase MD
			frmemory()
			Exit Sub
			'
OpenSxdFont:
			exitOpen = 2
			GoTo OpenSxdFont_Ret
			'
LoadHeaderFile:
			am = sty
			lenHdr = Len(sHdr)
			' One single for each 4 header bytes; e.g. a 1024-byte header gives entries 0 to 256,
			' which covers code 256 used for underline.
			ReDim HeaderSpos(CInt(CSng(Len(sHdr) / 4)))
			Call LibMemory.SegOffStr(sHdr, segHdr, offHdr)
			pHdr = modUpgradeFunctions.VarPtr(HeaderSpos, 0)
			Call LibMemory.ptr86(segSp, offSp, pHdr)
			' Copies the header bytes directly into HeaderSpos's memory, so the header must hold
			' 4-byte single positions in character-code order.
			Call LibMemory.MoveBytes(lenHdr, segHdr, offHdr, segSp, offSp, 0)
			sHdr = vbNullString
			frmemory()
			GoTo DrawText
			'
OpenSxdFont_Ret:
			fnum = LibMath.Fnr(sty)
			sNum = LibMath.Fnst(fnum)
			' A single-space result becomes 0, giving file S0.OPT.
			If sNum = " " Then
				sNum = "0"
			End If
			sFile = modGlobals.sDirOpt + "S" + sNum + ".OPT"
			sHdr = vbNullString
			sNum = vbNullString
			' When FnExist returns 1 for the style's file, S1.OPT in the same folder is tried
			' instead.
			If LibFileIO.FnExist(sFile) = 1 Then
				sFile = modGlobals.sDirOpt + "S1.OPT"
			End If
			' If that also returns 1, nothing is drawn and an stays 0, so the next call
			' tries again.
			If LibFileIO.FnExist(sFile) = 1 Then
				LibApi.Beep()
				sFile = vbNullString
				If exitOpen = 2 Then Exit Sub
				MsgBox("OpenSxdFont_Ret error at LineText")
			End If
			Call LibFileIO.FileSize(sFile, fsize)
			Call LibFileIO.Openf(0, 2, sFile, al, iChan, 1, False)
			' Reads the header from offset 0 of the file into sHdr.
			Call LibFileIO.InputStream(al, 0, sHdr)
			sFile = vbNullString
			an = 1
			If exitOpen = 2 Then GoTo LoadHeaderFile
			MsgBox("OpenSxdFont_Ret error at LineText")
			'
CloseSxdFont_Ret:
			Call LibFileIO.Closef(al, iChan)
			an = 0
			Erase HeaderSpos
			frmemory()
			' After closing, empty text ends the call; otherwise control goes on to open the file
			' for the new style.
			If Text = vbNullString Then Exit Sub
			If exitClose = 1 Then GoTo OpenSxdFont
			MsgBox("CloseSxdFont_Ret error at LineText")
		End Sub

		''' <summary>
		''' Fills drw and ling for asci unless it equals oldasci, in which case the previous drw and
		''' ling stay for reuse. A nonzero header position is read from Handle at that offset, and
		''' ling is Len/16 segments, so 48 bytes give 3. A zero position hands the code to
		''' SpecialSxdChars.
		''' </summary>
		Private Sub ReadSxdFont(ByRef oldasci As Short, ByRef asci As Short, ByRef drw As String, ByRef ling As Short, ByRef stposit As Single, ByRef Handle As Short, ByRef Xw As Single, ByRef Yw As Single)
			'
			If oldasci = asci Then Exit Sub
			drw = vbNullString
			ling = 0
			stposit = HeaderSpos(asci)
			If stposit Then
				Call LibFileIO.InputStream(Handle, stposit, drw)
				ling = LibMath.Fni(Len(drw) / 16)
			Else
				Call SpecialSxdChars(asci, Xw, Yw, ling, drw)
			End If
			oldasci = asci
		End Sub

		''' <summary>
		''' Closes the open font file by calling LineText with empty text and style -1; the other
		''' arguments are not read on that path.
		''' </summary>
		Public Sub CloseSxdFonts()
			Dim mo(,) As Single
			Dim ra, rb, zb, ws, fh, lh As Single
			Dim tpus As Short
			Dim exitlt As Short
			Dim ttr As Short
			'
			exitlt = -1
			ReDim mo(3, 3)
			Call LineText(vbNullString, ra, rb, zb, ws, fh, lh, tpus, exitlt, ttr, mo)
			Erase mo
			frmemory()
		End Sub

		''' <summary>
		''' Builds strokes for box-drawing codes 176 to 223 and for the underline code 256 inside an
		''' Xw by Yw cell; other codes return ling 0 and an empty drw. A branch writes its first
		''' segment at Lett, and its ic value then jumps to the label for the next segment until an
		''' ending ic exits. ling must match the chain length: 1 for straight lines, 2 for corners,
		''' tees and crosses, and 4 for dots and underline.
		''' </summary>
		Public Sub SpecialSxdChars(ByRef asci As Short, ByRef Xw As Single, ByRef Yw As Single, ByRef ling As Short, ByRef drw As String)
			Dim dy As Single
			Dim DX4 As Single
			Dim DY16 As Single
			Dim x1, y1, x2, y2, ich As Single
			Dim lsdimm As Short
			Dim ic As Short
			'
			ling = 0
			drw = vbNullString
			If asci <> 256 And (asci < 176 Or asci > 223) Then Exit Sub
			' DX4 is the horizontal centre, dy the vertical centre and DY16 a quarter height below
			' the baseline; for Xw = 8 and Yw = 12, code 218 gives (4,0)-(4,6) then (4,6)-(8,6).
			DX4 = Xw * 0.5
			dy = Yw * 0.5
			DY16 = Yw * 0.25
			lsdimm = 16
			' Two segments is the default for corner, tee and cross branches; the straight, dots
			' and underline branches resize drw.
			ling = 2
			drw = New String(CChar(LibMath.Chr(0)), ling * lsdimm)
			ich = 1
			If asci = 179 Or asci = 186 Then
				'vert
				ling = 1
				drw = New String(CChar(LibMath.Chr(0)), ling * lsdimm)
				ich = 1
				x1 = DX4
				y1 = 0
				x2 = DX4
				y2 = Yw
				'
				ic = 1
				GoTo Lett
			ElseIf asci = 196 Or asci = 205 Then
				'hori
				ling = 1
				drw = New String(CChar(LibMath.Chr(0)), ling * lsdimm)
				ich = 1
				x1 = 0
				y1 = dy
				x2 = Xw
				y2 = dy
				'
				ic = 2
				GoTo Lett
			ElseIf asci = 218 Or asci = 201 Or asci = 213 Or asci = 214 Then
				'right_down
				x1 = DX4
				y1 = 0
				x2 = DX4
				y2 = dy
				'
				ic = 3
				GoTo Lett
			ElseIf asci = 191 Or asci = 183 Or asci = 184 Or asci = 187 Then
				'left_down
				x1 = DX4
				y1 = 0
				x2 = DX4
				y2 = dy
				'
				ic = 5
				GoTo Lett
				'
			ElseIf asci = 197 Or asci = 206 Or asci = 215 Or asci = 216 Then
				'vert_hori
				x1 = DX4
				y1 = 0
				x2 = DX4
				y2 = Yw
				'
				ic = 7
				GoTo Lett
				'
			ElseIf asci = 192 Or asci = 200 Or asci = 211 Or asci = 212 Then
				'right_up
				x1 = DX4
				y1 = Yw
				x2 = DX4
				y2 = dy
				'
				ic = 9
				GoTo Lett
				'
			ElseIf asci = 217 Or asci = 188 Or asci = 189 Or asci = 190 Then
				'left_up
				x1 = DX4
				y1 = Yw
				x2 = DX4
				y2 = dy
				'
				ic = 11
				GoTo Lett
				'
			ElseIf asci = 194 Or asci = 203 Or asci = 209 Or asci = 210 Then
				'down_hori
				x1 = DX4
				y1 = 0
				x2 = DX4
				y2 = dy
				'
				ic = 13
				GoTo Lett
				'
			ElseIf asci = 193 Or asci = 202 Or asci = 207 Or asci = 208 Then
				'up_hori
				x1 = DX4
				y1 = Yw
				x2 = DX4
				y2 = dy
				'
				ic = 15
				GoTo Lett
				'
			ElseIf asci = 195 Or asci = 204 Or asci = 198 Or asci = 199 Then
				't_vert
				x1 = DX4
				y1 = dy
				x2 = Xw
				y2 = dy
				'
				ic = 17
				GoTo Lett
				'
			ElseIf asci = 180 Or asci = 181 Or asci = 182 Or asci = 185 Then
				't_inv
				x1 = DX4
				y1 = dy
				x2 = 0
				y2 = dy
				'
				ic = 19
				GoTo Lett
				'
			ElseIf asci = 178 Or asci = 176 Or asci = 177 Then
				'dots
				ling = 4
				drw = New String(CChar(LibMath.Chr(0)), ling * lsdimm)
				ich = 1
				x1 = 0
				y1 = 0
				x2 = Xw
				y2 = 0
				'
				ic = 21
				GoTo Lett
			ElseIf asci = 256 Then
				'Underline
				ling = 4
				drw = New String(CChar(LibMath.Chr(0)), ling * lsdimm)
				ich = 1
				x1 = 0
				y1 = -DY16
				x2 = Xw
				y2 = -DY16
				'
				ic = 25
				GoTo Lett
			End If
			Exit Sub
			'
RightDown_Hori:
			x1 = DX4
			y1 = dy
			x2 = Xw
			y2 = dy
			ic = 4
			GoTo Lett
			'
LeftDown_Hori:
			x1 = DX4
			y1 = dy
			x2 = 0
			y2 = dy
			ic = 6
			GoTo Lett
			'
VertHori_Hori:
			x1 = 0
			y1 = dy
			x2 = Xw
			y2 = dy
			ic = 8
			GoTo Lett
			'
RightUp_Hori:
			x1 = DX4
			y1 = dy
			x2 = Xw
			y2 = dy
			ic = 10
			GoTo Lett
			'
LeftUp_Hori:
			x1 = DX4
			y1 = dy
			x2 = 0
			y2 = dy
			ic = 12
			GoTo Lett
			'
DownHori_Hori:
			x1 = 0
			y1 = dy
			x2 = Xw
			y2 = dy
			ic = 14
			GoTo Lett
			'
UpHori_Hori:
			x1 = 0
			y1 = dy
			x2 = Xw
			y2 = dy
			ic = 16
			GoTo Lett
			'
TVert_Vert:
			x1 = DX4
			y1 = 0
			x2 = DX4
			y2 = Yw
			ic = 18
			GoTo Lett
			'
TInv_Vert:
			x1 = DX4
			y1 = 0
			x2 = DX4
			y2 = Yw
			ic = 20
			GoTo Lett
			'
Dots_Left:
			x1 = 0
			y1 = 0
			x2 = 0
			y2 = Yw
			ic = 22
			GoTo Lett
			'
Dots_Top:
			x1 = 0
			y1 = Yw
			x2 = Xw
			y2 = Yw
			ic = 23
			GoTo Lett
			'
Dots_Right:
			x1 = Xw
			y1 = 0
			x2 = Xw
			y2 = Yw
			ic = 24
			GoTo Lett
			'
Under_Left:
			x1 = 0
			y1 = -DY16
			x2 = 0
			y2 = Yw
			ic = 26
			GoTo Lett
			'
Under_Top:
			x1 = 0
			y1 = Yw
			x2 = Xw
			y2 = Yw
			ic = 27
			GoTo Lett
			'
Under_Right:
			x1 = Xw
			y1 = -DY16
			x2 = Xw
			y2 = Yw
			ic = 28
			'
Lett:
			' Writes one 16-byte segment at ich and moves ich to the next slot.
			Mid(drw, ich, lsdimm) = LibMath.Mks(x1) + LibMath.Mks(y1) + LibMath.Mks(x2) + LibMath.Mks(y2)
			ich = ich + lsdimm
			Select Case ic
				' These ic values mark the last segment of their chain.
				Case 1, 2, 4, 6, 8, 10, 12, 14, 16, 18, 20, 24, 28
					Exit Sub
				Case 3
					GoTo RightDown_Hori
				Case 5
					GoTo LeftDown_Hori
				Case 7
					GoTo VertHori_Hori
				Case 9
					GoTo RightUp_Hori
				Case 11
					GoTo LeftUp_Hori
				Case 13
					GoTo DownHori_Hori
				Case 15
					GoTo UpHori_Hori
				Case 17
					GoTo TVert_Vert
				Case 19
					GoTo TInv_Vert
				Case 21
					GoTo Dots_Left
				Case 22
					GoTo Dots_Top
				Case 23
					GoTo Dots_Right
				Case 25
					GoTo Under_Left
				Case 26
					GoTo Under_Top
				Case 27
					GoTo Under_Right
			End Select
			MsgBox("SetLetterLine_Ret error at SpecialSxdChars")
		End Sub

		''' <summary>
		''' Sends a 2D stroke to prgSxd.AplLine with both z values set to 0.
		''' </summary>
		Public Sub TextLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
			Dim z1, z2 As Single
			'
			z1 = 0
			z2 = 0
			Call prgSxd.AplLine(x1, y1, z1, x2, y2, z2)
		End Sub

		Public Sub frmemory()
		End Sub
	End Module
End Namespace

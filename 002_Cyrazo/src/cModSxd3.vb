' Builds a glyph file from per-character line files, and also holds drawing helpers for the screen
' object, line intersection and trimming, a macro-line reader and a moving crosshair overlay. For
' the glyph file, MakeSxdFontFile asks for a file name. Makefonts then walks codes 0 to 255 and
' loads each code's .BLK file through LoadOnlyLinesFile, whose header sets the bmin offsets that
' PassSxedioLine subtracts while it appends 24-character line records to passtring. TaxiNomisi
' drops redundant segments and chains touching ones, and MakeTwoDim drops the z values. Each
' result is written after an offset table, which is written again once every code is done. Most
' other members forward to the prgGlobals objects picked by avIndex.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class cModSxd3
	
	''' <summary>
	''' Index into the prgGlobals object arrays; 0 means not yet assigned.
	''' </summary>
	Private m_Index As Integer
	''' <summary>
	''' A zero index is replaced lazily with prgGlobals.o_index on first read, so every later call
	''' made through avIndex uses the same slot.
	''' </summary>
	Public Property avIndex() As Integer
		Get
			If m_Index = 0 Then
				m_Index = prgGlobals.o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal Value As Integer)
			m_Index = Value
		End Set
	End Property
	''' <summary>
	''' Accumulator of line records, 24 characters each. Makefonts clears it before each code,
	''' PassSxedioLine appends to it, and TaxiNomisi and MakeTwoDim rewrite it in place.
	''' </summary>
	Private passtring As String
	''' <summary>
	''' Origin read from the first record of a .BLK file by LoadOnlyLinesFile; PassSxedioLine
	''' subtracts it from every point.
	''' </summary>
	Private bminy, bminx, bminz As Single
	
	''' <summary>
	''' delcmnd is set to 1 before the dialog, so it is 1 whether or not a file is chosen.
	''' </summary>
	Public Sub MakeSxdFontFile(ByRef viewcl As Short, ByRef delcmnd As Short, ByRef sProperties() As String)
		delcmnd = 1
		Dim twra, typw, feoS As Single
		Dim boxans As Short
		Dim FontFile, drk As String
		
		FontFileDialogBox(viewcl, boxans, FontFile)
		' Len(FontFile) is used as a Boolean here, so an empty name skips the build even when the
		' dialog answered 1.
		If boxans = 1 And Len(FontFile) Then
			' The last backslash is looked for, so for "a\b\c" drk is "a\b\". Without a
			' backslash drk is empty.
			typw = InStrRev(FontFile, "\")
			If typw = 0 Then
				drk = vbNullString
			Else
				drk = Mid(FontFile, 1, typw)
			End If
			twra = 0
			' Glyph codes 0 to 255 are built, and each is looked up in the same directory as the
			' output file.
			feoS = 255
			Makefonts(twra, feoS, drk, FontFile, sProperties)
			FontFile = vbNullString : drk = vbNullString
		End If
		
	End Sub
	
	''' <summary>
	''' The arguments are ByRef, so the caller's coordinates are also left shifted. For example,
	''' with bminx 10, an x1 of 15 is stored as 5.
	''' </summary>
	Public Sub PassSxedioLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
		x1 = x1 - bminx : y1 = y1 - bminy : z1 = z1 - bminz
		x2 = x2 - bminx : y2 = y2 - bminy : z2 = z2 - bminz
		
		Dim leftpart As String = LibMath.FnMks6(x1, y1, z1, x2, y2, z2)
		' Each call adds one record to the shared passtring that Makefonts inspects after
		' LoadOnlyLinesFile returns.
		passtring = passtring & leftpart
		leftpart = vbNullString
	End Sub
	
	''' <summary>
	''' Writes a table of 4-character slots, one per code, then each code's line data, then writes
	''' the table again with the filled-in offsets.
	''' </summary>
	Public Sub Makefonts(ByRef fapo As Single, ByRef feos As Single, ByRef drk As String, ByRef FontFile As String, ByRef sProperties() As String)
		Dim fileNumb, sc2, k, slen, m As Single
		Dim openx As Short
		Dim passf As String
		Dim pn, q As Short
		openx = 1
		' Four characters per code. With fapo 0 and feos 255 this gives 1024 null characters.
		slen = (feos - fapo + 1) * 4
		fileNumb = 0
		sc2 = 2
		k = 0
		m = 0
		LibFileIO.Openf(fileNumb, sc2, FontFile, q, pn, k, False)
		Dim leftpart As String = New String(LibMath.Chr(0), CInt(slen))
		passf = leftpart
		' The zeroed table is written first to reserve its space; m, passed by reference, then
		' comes back updated by PrintStream.
		LibFileIO.PrintStream(q, m, passf)
		Dim L As Single
		Dim filespec As String
		For L = fapo To feos
			' Cleared before every code so that records from the previous .BLK file cannot leak
			' into this one.
			passtring = vbNullString
			filespec = drk & LibMath.Fnst(L) & ".BLK"
			LoadOnlyLinesFile(filespec, sProperties)
			If Len(passtring) Then
				' TaxiNomisi can remove every record, so the length is tested again before
				' anything is written.
				TaxiNomisi(passtring)
				If Len(passtring) Then
					' openx is set to 1 above, so the stored data is always in the four-value form
					' made by MakeTwoDim.
					If openx = 1 Then
						MakeTwoDim(passtring)
					End If
					' The slot for code L holds the value m had before this code's data is
					' written. With fapo 0, code 65 uses table characters 261 to 264.
					Mid(leftpart, L * 4 + 1, 4) = LibMath.Mks(m)
					LibFileIO.PrintStream(q, m, passtring)
				End If
			End If
			passtring = vbNullString
		Next L
		' m is reset to 0 so that the final table write goes over the reserved table rather than
		' being appended.
		m = 0
		passf = leftpart
		LibFileIO.PrintStream(q, m, passf)
		LibFileIO.Closef(q, pn)
		passf = vbNullString
		leftpart = vbNullString
		passtring = vbNullString
	End Sub
	
	''' <summary>
	''' Opens a .BLK file, takes its origin from the first record and hands each counted group of
	''' entities to ShowBlocks. It returns early on an empty name, when FnExist returns 1, or when
	''' the size is 0.
	''' </summary>
	Public Sub LoadOnlyLinesFile(ByRef fl As String, ByRef sProperties() As String)
		Dim nR, k As Integer
		Dim sss, st, royh, ones, cf, hlm, ch, showscale As Single
		Dim padot, cnt, numpoint, outt As Short
		Dim entityname, showmode, showstart, pointcount, showflag As Short
		Dim dstr As String
		Dim entt() As Short
		If Len(fl) = 0 Then Exit Sub
		If LibFileIO.FnExist(fl) = 1 Then Exit Sub 'epomenos elegxos
		LibFileIO.FileSizeX(fl, nR)
		ones = 0
		hlm = 2
		royh = 1
		If nR = 0 Then Exit Sub
		LibFileIO.Openf(ones, hlm, fl, padot, cnt, royh, False)
		k = 0 : st = 0
		Do While k < nR
			LibFileIO.InputStreamX(padot, k, dstr)
			st = st + 1
			If st = 1 Then
				' The header values begin 2 + 24 characters past the "]" + Chr(0) marker. Only the
				' second, fourth and sixth of the six values read are kept, as bminx, bminy and
				' bminz.
				outt = InStr(dstr, "]" & LibMath.Chr(0)) + 2 + 24
				LibMath.SixRcvs(dstr, outt, sss, bminx, cf, bminy, ch, bminz)
			ElseIf Len(dstr) = 2 Then
				numpoint = LibMath.cvi(dstr)
				If numpoint Then
					ReDim entt(Int(LibMath.Fnr(numpoint) / 2) + 4)
					LibFileIO.InputArrayStreamX(padot, k, entt, numpoint)
					' These settings are passed to ShowBlocks as they stand; entt is erased after
					' each group so that the next count gets a fresh array.
					showmode = -3
					showstart = 0
					entityname = 1
					pointcount = numpoint
					showflag = 1
					showscale = 1
					prgGlobals.oModSxd(avIndex).ShowBlocks(entt, numpoint, showmode, showstart, entityname, pointcount, sProperties, showflag, showscale, False, vbNullString, False)
					Erase entt
				End If
			End If
		Loop 
		LibFileIO.Closef(padot, cnt)
		fl = vbNullString : dstr = vbNullString
	End Sub
	
	''' <summary>
	''' usrmsg(1) starts as a prompt template of 20 spaces and an underscore, and InputSxdBox
	''' overwrites it with the reply. boxans is preset to 1, and CheckFileName runs only while it is
	''' still 1, so it may clear the answer.
	''' </summary>
	Public Sub FontFileDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef FontFile As String)
		Dim usrmsg(1) As Object
		usrmsg(1) = "Font File: " & Space(20) & "_"
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(usrmsg, boxans, viewcl, 0)
		FontFile = usrmsg(1)
		Erase usrmsg
		LibGen.dejikena(FontFile)
		If boxans = 1 Then
			prgGlobals.oModCyrazo(avIndex).CheckFileName(FontFile, boxans)
		End If
	End Sub
	
	''' <summary>
	''' Static otablets and otabinfile keep one macro file open across calls. The file is reopened
	''' only when a different name is passed.
	''' </summary>
	Public Sub MacroFileEnergeia(ByRef MacroFile As String, ByRef entryX As Single, ByRef entryY As Single, ByRef energty As Short, ByRef mclk As Short, ByRef MacroMs As String)
		Static otablets As String
		Static otabinfile As Short
		Dim MIndic, drs, MCode As String
		Dim dev, otabcounter As Single
		' Both outputs are cleared first, so a caller sees no message and no click unless this
		' call sets them.
		MacroMs = vbNullString
		mclk = 0
		If Len(MacroFile) = 0 Then Exit Sub
		If otablets <> MacroFile Then
			LibFileIO.FileFree(otabinfile)
			FileOpen(otabinfile, MacroFile, OpenMode.Input)
			otablets = MacroFile
		End If
' A single call consumes one line, except for "_MVM" cursor moves (XP=/YP=), which jump back here
' to read the next line in the same call.
TheLoop: 
		If Not EOF(otabinfile) Then
			drs = LineInput(otabinfile)
		Else
			drs = "EOF"
		End If
		LibGen.dejikena(drs) : LibGen.mikra(drs)
		' At the end of the file, the file is closed and MacroFile is cleared through ByRef, so
		' the caller's next call exits early. drs is emptied, which leads to the energty = 0
		' branch below.
		If drs = "EOF" Then
			LibFileIO.FileClose(otabinfile) : MacroFile = vbNullString : otablets = vbNullString : drs = vbNullString
		End If
		dev = Len(drs)
		If dev Then
			MacroMs = drs
			' getdspentolimsg sets energty from the line; the macro tokens are acted on only when
			' it returns 0.
			prgGlobals.oModSxd(avIndex).getdspentolimsg(energty, drs)
			If energty = 0 Then
				MIndic = "_MVM"
				If InStr(drs, MIndic) = 1 Then
					If dev > 6 Then
						' Three characters after "_MVM" give the code, and the rest gives the
						' amount. For "_MVMXP=10", dev is 9, MCode is "XP=", and otabcounter is
						' Val(Right(drs, 2)), which is 10.
						MCode = Mid(drs, Len(MIndic) + 1, 3) : otabcounter = Val(Right(drs, dev - Len(MIndic) - 3))
						If MCode = "XP=" Then
							prgGlobals.oDim(avIndex).AvMouseX = prgGlobals.oDim(avIndex).AvMouseX + otabcounter
							prgGlobals.oModLb1(avIndex).mouseput()
							GoTo TheLoop
						ElseIf MCode = "YP=" Then 
							prgGlobals.oDim(avIndex).AvMouseY = prgGlobals.oDim(avIndex).AvMouseY + otabcounter
							prgGlobals.oModLb1(avIndex).mouseput()
							GoTo TheLoop
						ElseIf MCode = "XA=" Then
							' XA= and YA= shift the caller's entry point and then fall through to
							' the "_MCLK" test, without reading the next line.
							entryX = entryX + otabcounter
						ElseIf MCode = "YA=" Then
							entryY = entryY + otabcounter
						End If
					End If
				End If
				' A line starting with "_MCLK" reports a click through mclk and returns at once.
				MIndic = "_MCLK"
				If InStr(drs, MIndic) = 1 Then
					mclk = 1
					Exit Sub
				End If
			End If
		Else
			energty = 0
		End If
		drs = vbNullString
    End Sub
	
	''' <summary>
	''' Two passes over 24-character records, each read as six values: start x,y,z followed by end
	''' x,y,z. The first pass removes segments and restarts from Top after each removal; the second
	''' reorders records so that touching segments sit next to each other.
	''' </summary>
	Public Sub TaxiNomisi(ByRef passtring As String)
		Dim x1, y1, z1, x2, y2, z2, x3, y3, z3, x4, y4, z4 As Single
		Dim st1, zp3, zp2, st2, pk1, pk2, pk3, pk4 As Single
		Dim sd, ltm1, lnm, tmo As Single
		Dim xmax, xmin, ymax, ymin As Single
		Dim slen, ssm, nn1, ssm1 As Single
		Dim abc3, ltt, coW, ltr, chk As Short
		Dim help, quITEX2 As String
Top:
		slen = Len(passtring) / 24
		If slen > 1 Then
			For ssm = 1 To slen - 1
				abc3 = (ssm - 1) * 24 + 1
				LibMath.SixRcvs(passtring, abc3, x1, y1, z1, x2, y2, z2)
				' The line of segment ssm is taken as st1*x + zp3*y + zp2, evaluated below at the
				' other segment's ends.
				prgGlobals.oMath(avIndex).LineEquation(x1, y1, x2, y2, st1, zp3, zp2)
				For nn1 = ssm + 1 To slen
					ltt = (nn1 - 1) * 24 + 1
					LibMath.SixRcvs(passtring, ltt, x3, y3, z3, x4, y4, z4)
					coW = 0
					' Segment nn1 is marked for removal if it is zero length, or if it has the
					' same two ends as segment ssm in either order.
					If LibMath.Fnzero(x3 - x4) = 1 And LibMath.Fnzero(y3 - y4) = 1 Then coW = 1
					If LibMath.Fnzero(x1 - x3) = 1 And LibMath.Fnzero(y1 - y3) = 1 And LibMath.Fnzero(x2 - x4) = 1 And LibMath.Fnzero(y2 - y4) = 1 Then coW = 1
					If LibMath.Fnzero(x1 - x4) = 1 And LibMath.Fnzero(y1 - y4) = 1 And LibMath.Fnzero(x2 - x3) = 1 And LibMath.Fnzero(y2 - y3) = 1 Then coW = 1
					If coW = 0 Then
						prgGlobals.oMath(avIndex).LineEquation(x3, y3, x4, y4, st2, pk1, pk2)
						sd = st1 * x3 + zp3 * y3 + zp2 : ltm1 = st1 * x4 + zp3 * y4 + zp2
						lnm = st2 * x1 + pk1 * y1 + pk2 : tmo = st2 * x2 + pk1 * y2 + pk2
						' All four endpoints lie on both lines, so the segments are collinear. The
						' coordinates are swapped so that x1..y2 hold the longer segment, and ltr
						' records the swap.
						If LibMath.Fnzero(sd) = 1 And LibMath.Fnzero(ltm1) = 1 And LibMath.Fnzero(lnm) = 1 And LibMath.Fnzero(tmo) = 1 Then
							prgGlobals.oMath(avIndex).Distance(x1, y1, x2, y2, pk4) : prgGlobals.oMath(avIndex).Distance(x3, y3, x4, y4, pk3)
							ltr = 0
							If pk4 < pk3 Then
								LibMath.Swap(x1, x3) : LibMath.Swap(x2, x4)
								LibMath.Swap(y1, y3) : LibMath.Swap(y2, y4)
								ltr = 1
							End If
							xmax = x1 : xmin = x2 : ymax = y1
							ymin = y2 : PrgRest.FindMaxMinXY(x1, y1, xmax, xmin, ymax, ymin)
							PrgRest.FindMaxMinXY(x2, y2, xmax, xmin, ymax, ymin)
							' The strict comparisons drop the shorter segment only when both of
							' its ends fall strictly inside the longer segment's box from
							' FindMaxMinXY.
							If x3 > xmin And x4 > xmin And x3 < xmax And x4 < xmax And y3 > ymin And y4 > ymin And y3 < ymax And y4 < ymax Then
								coW = 1
							End If
							' When removing after a swap, the two records are exchanged so the
							' longer one stays at ssm and the shorter sits at nn1 to be cut. When
							' not removing, the swap is undone so that the later nn1 checks
							' compare against record ssm again.
							If ltr = 1 Then
								If coW = 1 Then
									help = Mid(passtring, (ssm - 1) * 24 + 1, 24)
									quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24)
									Mid(passtring, (ssm - 1) * 24 + 1, 24) = quITEX2
									Mid(passtring, (nn1 - 1) * 24 + 1, 24) = help
								Else
									LibMath.Swap(x1, x3) : LibMath.Swap(x2, x4)
									LibMath.Swap(y1, y3) : LibMath.Swap(y2, y4)
								End If
								ltr = 0
							End If
						End If
					End If
					If coW = 1 Then
						If nn1 <> slen Then
							' Record nn1 is cut out. For slen 3 and nn1 2, characters 1 to 24 and
							' 49 to 72 remain. The last record is simply truncated.
							passtring = Mid(passtring, 1, (nn1 - 1) * 24) & Mid(passtring, nn1 * 24 + 1, Len(passtring) - nn1 * 24)
							GoTo Top
						End If
						passtring = Mid(passtring, 1, (nn1 - 1) * 24) : GoTo Top
					End If
				Next nn1
			Next ssm
			' The second pass looks again at the reduced list and, for each segment, finds a later
			' one sharing an endpoint.
			slen = Len(passtring) / 24
			If slen > 1 Then
				For ssm = 1 To slen - 1
					abc3 = (ssm - 1) * 24 + 1
					LibMath.SixRcvs(passtring, abc3, x1, y1, z1, x2, y2, z2)
					For nn1 = ssm + 1 To slen
						ltt = (nn1 - 1) * 24 + 1
						LibMath.SixRcvs(passtring, ltt, x3, y3, z3, x4, y4, z4)
						chk = 0
						' The record right after ssm is skipped; it is already adjacent, so no
						' reorder is needed.
						If nn1 = ssm + 1 Then GoTo label1
						If LibMath.Fnzero(x1 - x3) = 1 And LibMath.Fnzero(y1 - y3) = 1 Then
							chk = 1 : x3 = x1 : y3 = y1
							' The 8 characters copied are the x and y of the shared point, so both
							' records get exactly the same values there while z is left alone.
							' Swapping the 12-character halves reverses record ssm so that its end
							' is the shared point.
							Mid(passtring, (nn1 - 1) * 24 + 1, 8) = Mid(passtring, (ssm - 1) * 24 + 1, 8)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24) : help = Mid(passtring, (ssm - 1) * 24 + 1, 24) : Mid(passtring, (ssm - 1) * 24 + 1, 24) = Mid(help, 13, 12) & Mid(help, 1, 12)
							help = vbNullString
						ElseIf LibMath.Fnzero(x1 - x4) = 1 And LibMath.Fnzero(y1 - y4) = 1 Then 
							chk = 1 : x4 = x1 : y4 = y1
							' Here both records are reversed, which makes the end of ssm lead into
							' the start of nn1.
							Mid(passtring, (nn1 - 1) * 24 + 13, 8) = Mid(passtring, (ssm - 1) * 24 + 1, 8)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24) : help = Mid(passtring, (ssm - 1) * 24 + 1, 24) : Mid(passtring, (ssm - 1) * 24 + 1, 24) = Mid(help, 13, 12) & Mid(help, 1, 12)
							help = vbNullString
							Mid(passtring, (nn1 - 1) * 24 + 1, 24) = Mid(quITEX2, 13, 12) & Mid(quITEX2, 1, 12)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24)
						ElseIf LibMath.Fnzero(x2 - x3) = 1 And LibMath.Fnzero(y2 - y3) = 1 Then 
							chk = 1 : x3 = x2 : y3 = y2
							' End of ssm meets start of nn1, which is already the wanted order, so
							' only the point is copied.
							Mid(passtring, (nn1 - 1) * 24 + 1, 8) = Mid(passtring, (ssm - 1) * 24 + 13, 8)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24)
						ElseIf LibMath.Fnzero(x2 - x4) = 1 And LibMath.Fnzero(y2 - y4) = 1 Then 
							chk = 1 : x4 = x2 : y4 = y2
							Mid(passtring, (nn1 - 1) * 24 + 13, 8) = Mid(passtring, (ssm - 1) * 24 + 13, 8)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24)
							' End meets end, so only record nn1 is reversed.
							Mid(passtring, (nn1 - 1) * 24 + 1, 24) = Mid(quITEX2, 13, 12) & Mid(quITEX2, 1, 12)
							quITEX2 = Mid(passtring, (nn1 - 1) * 24 + 1, 24)
						End If
						If chk = 1 Then
							' Records ssm+1 to nn1-1 move down one place, and the saved quITEX2
							' goes to ssm+1. For ssm 1 and nn1 4, record 4 takes 3, record 3 takes
							' 2, and record 2 takes the match. quITEX2 was saved first because the
							' shift overwrites slot nn1.
							For ssm1 = nn1 To ssm + 2 Step -1
								help = Mid(passtring, (ssm1 - 2) * 24 + 1, 24)
								Mid(passtring, (ssm1 - 1) * 24 + 1, 24) = help
							Next ssm1
							Mid(passtring, ssm * 24 + 1, 24) = quITEX2
							Exit For
						End If
label1: 
					Next nn1
				Next ssm
				help = vbNullString : quITEX2 = vbNullString
			End If
		End If
	End Sub
	
	''' <summary>
	''' Each pass reads six values at position ltt and keeps the first, second, fourth and fifth,
	''' dropping the z values. The packed result replaces passtring.
	''' </summary>
	Public Sub MakeTwoDim(ByRef passtring As String)
		Dim nn1 As Single
		Dim passf As String
		Dim ltt As Short
		Dim st1, zp3, la, zp2, ypr, lb As Single
		Dim slen As Single
		slen = Len(passtring) / 24
		passf = vbNullString
		ltt = 1
		For nn1 = 1 To slen
			LibMath.SixRcvs(passtring, ltt, st1, zp3, la, zp2, ypr, lb)
			passf = passf & LibMath.FnMks4(st1, zp3, zp2, ypr)
		Next nn1
		passtring = passf
		passf = vbNullString
	End Sub
	
    Public Sub CyrazoArc(ByRef xc As Integer, ByRef yc As Integer, ByVal xStart As Integer, ByVal yStart As Integer, ByRef r As Integer, ByRef eStartAngle As Single, ByRef eEndAngle As Single, ByRef atr As Short, ByRef fIsSel As Boolean)
        Dim xc1 As Integer
        xc1 = 0
        ' A negative atr keeps the current ForeColor; otherwise the palette colour is applied only
        ' when it differs from the current one.
        If atr >= 0 Then
            xc1 = prgGlobals.oProp(avIndex).GetPalColorHdc(atr)
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> xc1 Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(xc1)
            End If
        End If

        prgGlobals.oCyrazo(avIndex).mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
    End Sub
    Public Sub CyrazoLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean)
        ' A zero-length line is drawn as a single point, which also skips the colour update below.
        If x1 = x2 And y1 = y2 Then
            prgGlobals.oCyrazo(avIndex).mPSet(x1, y1, atr, fIsSel)
            Exit Sub
        End If
        If atr >= 0 Then
            Dim zc As Integer
            zc = prgGlobals.oProp(avIndex).GetPalColorHdc(atr)
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> zc Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(zc)
            End If
        End If
        prgGlobals.oCyrazo(avIndex).mLine(x1, y1, x2, y2, atr, fIsSel)
    End Sub
    Public Sub CyrazoPSet(ByRef xmm As Short, ByRef ymm As Short, ByRef atr As Short, ByRef fIsSel As Boolean)
        prgGlobals.oCyrazo(avIndex).mPSet(CInt(xmm), CInt(ymm), atr, fIsSel)
    End Sub

    Public Sub CyrazoNoFilledCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef r As Integer, ByRef atr As Short, ByRef fIsSel As Boolean)
        If atr >= 0 Then
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> prgGlobals.oProp(avIndex).GetPalColorHdc(atr) Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(prgGlobals.oProp(avIndex).GetPalColorHdc(atr))
            End If
        End If
        prgGlobals.oCyrazo(avIndex).mNoFilledCircle(x11, y11, r, atr, fIsSel)
    End Sub
    Public Sub CyrazoEllipse(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean)
        If atr >= 0 Then
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> prgGlobals.oProp(avIndex).GetPalColorHdc(atr) Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(prgGlobals.oProp(avIndex).GetPalColorHdc(atr))
            End If
        End If
        ' Equal radii go to the circle routine instead of the ellipse routine.
        If aR = bR Then
            prgGlobals.oCyrazo(avIndex).mCircle(x11, y11, aR, atr, fIsSel)
            Exit Sub
        End If
        prgGlobals.oCyrazo(avIndex).mEllipse(x11, y11, aR, bR, atr, fIsSel)
    End Sub

    Public Function CyrazoWidthLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef iPaxos As Short, ByRef fIsSel As Boolean) As Boolean
        If atr >= 0 Then
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> prgGlobals.oProp(avIndex).GetPalColorHdc(atr) Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(prgGlobals.oProp(avIndex).GetPalColorHdc(atr))
            End If
        End If

        Dim intX(), intY() As Integer

        ' The result stays False when CalcPolygonWidthPoints fails, because nothing is drawn then.
        If prgSxd4.CalcPolygonWidthPoints(x1, y1, x2, y2, iPaxos, intX, intY, avIndex) Then
            CyrazoWidthLine = prgGlobals.oCyrazo(avIndex).mPlayWidthLine(intX, intY, atr, iPaxos, fIsSel)
        End If
    End Function

    Public Sub CyrazoEllipseSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short)
        If atr >= 0 Then
            If ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).ForeColor) <> prgGlobals.oProp(avIndex).GetPalColorHdc(atr) Then
                prgGlobals.oCyrazo(avIndex).ForeColor = ColorTranslator.FromOle(prgGlobals.oProp(avIndex).GetPalColorHdc(atr))
            End If
        End If

        If aR = bR Then
            prgGlobals.oCyrazo(avIndex).mCircleSolid(x11, y11, aR, atr, fIsSel, fillatr)
            Exit Sub
        End If
        prgGlobals.oCyrazo(avIndex).mEllipseSolid(x11, y11, aR, bR, atr, fIsSel, fillatr)
    End Sub
	
	Public Sub graphlinebox(ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short, ByRef styl As Single)
		' Draws the edges at x1, at y1, at x2 and at y2, in that order, all in one style.
		graphpsetline(x1, y1, x1, y2, styl)
		graphpsetline(x1, y1, x2, y1, styl)
		graphpsetline(x2, y1, x2, y2, styl)
		graphpsetline(x1, y2, x2, y2, styl)
	End Sub
	
	Public Sub graphcolorbox(ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short, ByRef styl() As Single)
		' styl(1) to styl(4) give the styles of the x1, y1, x2 and y2 edges respectively; index 0
		' is not used.
		graphpsetline(x1, y1, x1, y2, styl(1))
		graphpsetline(x1, y1, x2, y1, styl(2))
		graphpsetline(x2, y1, x2, y2, styl(3))
		graphpsetline(x1, y2, x2, y2, styl(4))
	End Sub
	
	Public Sub graphpsetline(ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short, ByRef styl As Single)
		' Draws only while AutoRedraw is on and the zoom bitmap flag is off; the Single style is
		' passed on as the Short colour index.
		If prgGlobals.oProp(avIndex).AutoRedraw And Not prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
			CyrazoLine(CInt(x1), CInt(y1), CInt(x2), CInt(y2), CShort(styl), False)
		End If
	End Sub
	
	Public Sub New()
		MyBase.New()
		m_Index = prgGlobals.o_index
	End Sub
	
    ''' <summary>
    ''' Static state: ejectbuffer is 1 while a shape is shown at oldxms, oldyms, and fdres holds the
    ''' lines that were drawn there. The function returns True only when it draws the shape at a new
    ''' position.
    ''' </summary>
    Public Function ExtraCrossHair(ByRef oldxm As Short, ByRef oldym As Short, ByRef oldstauros As Short, ByRef oldselecton As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef Click As Short) As Boolean
        Dim i As Integer
        Dim xma, yma As Single
        Dim nrm As Single
        Static ejectbuffer As Short ' ypirxan stauros
        Static oldxms, oldyms As Short
        Static fdres(,) As Single
        On Error GoTo Err_
        ' Returns with nothing to do when there are no mouse lines and no shape is shown; a zoom
        ' change or Click = -1 clears the flag without drawing.
        If prgGlobals.oProp(avIndex).MouseDrawingLen = 0 And ejectbuffer = 0 Then Exit Function
        If prgGlobals.oDim(avIndex).ZoomChange Or Click = -1 Then ejectbuffer = 0 : Exit Function
        If oldxms = oldxm And oldyms = oldym Then Exit Function

        Dim line(,) As Single
        line = prgGlobals.oProp(avIndex).MouseDrawing
        ' The saved lines in fdres are drawn a second time at the old position between the same
        ' OverwriteDrawMode switches before the flag is cleared. Rows start at 1, so row 0 is
        ' never drawn.
        If ejectbuffer = 1 Then
            nrm = 0 : prgGlobals.oModSxd(avIndex).SxdMouseXY(oldxms, oldyms, yma, xma, nrm)

            prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(1)
            For i = 1 To UBound(fdres)
                prgGlobals.oModSxd(avIndex).SxdLineEx(fdres(i, 1), fdres(i, 2), fdres(i, 3), fdres(i, 4), CShort(fdres(i, 5)), CShort(fdres(i, 6)), CShort(fdres(i, 7)))
            Next i
            prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(0) : ejectbuffer = 0
        End If

        ' A new shape is drawn only when the cursor lies inside the xminv..xmaxv, yminv..ymaxv
        ' box, bounds included.
        If oldxm >= xminv And oldxm <= xmaxv And oldym >= yminv And oldym <= ymaxv Then
            If ejectbuffer = 0 Then
                nrm = 0 : prgGlobals.oModSxd(avIndex).SxdMouseXY(oldxm, oldym, yma, xma, nrm)

                prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(1)
                For i = 1 To UBound(line)
                    prgGlobals.oModSxd(avIndex).SxdLineEx(line(i, 1), line(i, 2), line(i, 3), line(i, 4), CShort(line(i, 5)), CShort(line(i, 6)), CShort(line(i, 7)))
                Next i
                prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(0)
                oldxms = oldxm : oldyms = oldym : ejectbuffer = 1
                ' A copy is kept, so the next call redraws exactly these lines even if
                ' MouseDrawing has changed by then.
                fdres = VB6.CopyArray(line)
                ExtraCrossHair = True
            End If
        End If
        Exit Function
' Any error resumes at the next statement, so a failed step does not stop the rest of the update.
Err_:
        Resume Next
    End Function

	''' <summary>
	''' Moves the nearer end of the first segment to where its line meets the line through ix1..iy2.
	''' It returns True only when InterSection reports a point.
	''' </summary>
	Public Function ExtendLines(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ix1 As Single, ByRef iy1 As Single, ByRef ix2 As Single, ByRef iy2 As Single) As Boolean
		Dim jg1, sta As Single
		Dim mf2 As Short
		InterSection(x1, y1, x2, y2, ix1, iy1, ix2, iy2, jg1, sta, mf2)
		If mf2 Then
			ExtendLineToPoint(x1, y1, x2, y2, jg1, sta)
			ExtendLines = True
		End If
	End Function
	
	''' <summary>
	''' Intersects the infinite lines through the two segments. dne stays 0 for a zero-length
	''' segment or for parallel lines, is 2 when the lines share an endpoint, and is 1 otherwise.
	''' </summary>
	Public Sub InterSection(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single, ByRef xN As Single, ByRef yN As Single, ByRef dne As Short)
		dne = 0
        Dim ka, lel1, alpha, kb, mne1, cu As Single
        Dim xinter, yinter, ekt, mm, dob, dis, det, ms, md As Double
        prgGlobals.oMath(avIndex).LineEquation(xa1, ya1, xa2, ya2, ka, lel1, alpha)
		' The coefficient pair is the a, b of a*x + b*y + c = 0; if both are zero the segment has
		' no direction and there is no line.
		If Not Math.Abs(ka) + Math.Abs(lel1) = 0 Then
			prgGlobals.oMath(avIndex).LineEquation(xb1, yb1, xb2, yb2, kb, mne1, cu)
			' Mhpws oi duo grammes einai parallhles ?
			If Not Math.Abs(kb) + Math.Abs(mne1) = 0 Then
                Dim oct As Single = ka * mne1 - lel1 * kb
                If LibMath.FnzeroS(oct) <> 1 Then
                    oct = xa1 - xb1 ' Mhpws h prwth grammh meinei sth deuterh ?
                    ' And binds tighter than Or, so this tests whether the first point of line a
                    ' equals either end of line b.
                    If LibMath.FnzeroS(oct) = 1 And LibMath.FnzeroS(ya1 - yb1) = 1 Or LibMath.FnzeroS(xa1 - xb2) = 1 And LibMath.FnzeroS(ya1 - yb2) = 1 Then
                        xN = xa1 : yN = ya1 : dne = 2 : Exit Sub
                    End If
                    ' Mhpws h deyterh grammh meinei sth prwth ?
                    If LibMath.FnzeroS(xa2 - xb1) = 1 And LibMath.FnzeroS(ya2 - yb1) = 1 Or LibMath.FnzeroS(xa2 - xb2) = 1 And LibMath.FnzeroS(ya2 - yb2) = 1 Then
                        xN = xa2 : yN = ya2
                        dne = 2 : Exit Sub
                    End If
                    ' Mhpws IShme grammes einai parallhles tauto zygws sto aksona toY X ?
                    If LibMath.FnzeroS(xa1 - xa2) = 1 And LibMath.FnzeroS(yb1 - yb2) = 1 Then
                        xN = xa1 : yN = yb1 : dne = 1 : Exit Sub
                    End If
                    ' Mhpws Isome grammes einai parallhles tauto zygws sto aksona toY Y ?
                    If LibMath.FnzeroS(xb1 - xb2) = 1 And LibMath.FnzeroS(ya1 - ya2) = 1 Then
                        xN = xb1 : yN = ya1 : dne = 1 : Exit Sub
                    End If
                    ekt = ka : xinter = kb : mm = lel1 : yinter = mne1 : dis = -alpha : dob = -cu

                    ' Cramer's rule on ka*x + lel1*y = -alpha and kb*x + mne1*y = -cu. For x - y =
                    ' 0 and x + y - 2 = 0, det is 2 and the point is (1, 1).
                    det = ekt * yinter - mm * xinter
                    If det <> 0 Then
                        ms = (yinter * dis - mm * dob) / det
                        md = (ekt * dob - xinter * dis) / det : xN = ms : yN = md : dne = 1
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Whichever end is nearer to N is moved onto N. For (0,0)-(4,0) and N at (6,0), ats is 6 and
    ''' cs5 is 2, so x2 becomes 6. On a tie, x2 is the end moved.
    ''' </summary>
    Public Sub ExtendLineToPoint(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xN As Single, ByRef yN As Single)
        Dim ats, cs5 As Single
        prgGlobals.oMath(avIndex).Distance(x1, y1, xN, yN, ats)
        prgGlobals.oMath(avIndex).Distance(x2, y2, xN, yN, cs5)
        If cs5 > ats Then
            x1 = xN : y1 = yN
        Else
            x2 = xN : y2 = yN
        End If
    End Sub
	
    Public Function TrimEllipse(ByRef kx1 As Single, ByRef ky1 As Single, ByRef kx2 As Single, ByRef ky2 As Single, ByRef jx1 As Single, ByRef jy1 As Single, ByRef jx2 As Single, ByRef jy2 As Single, ByRef SelX As Single, ByRef SelY As Single, ByRef TrimCircleHandle As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Boolean
        Dim px As Single
        Dim edh() As Integer

        ' The handle is zeroed before the intersection test, so it is consumed even when the
        ' function returns False.
        If TrimCircleHandle = 0 Then Exit Function
        ReDim edh(1) : edh(1) = TrimCircleHandle : TrimCircleHandle = 0

        Dim cx, cy, ejdwsi As Single
        ' The ellipse is taken from the box jx1..jy2: its centre is the box middle, and its radii
        ' are half the width and half the height.
        prgGlobals.oMath(avIndex).LineCenter(jx1, jy1, jx2, jy2, cx, cy) : ejdwsi = Math.Abs(jx1 - jx2) / 2
        Dim ry As Single = Math.Abs(jy1 - jy2) / 2
        Dim cGeo As New cGeometry
        Dim x1So(), y1So() As Single
        Dim [iN] As Short = cGeo.LineToEllipseIntersection(kx1, ky1, kx2, ky2, cx, cy, ejdwsi, ry, 0.0, True, x1So, y1So)

        ' Trimming goes ahead only when the cutting line meets the ellipse at exactly two points.
        If [iN] <> 2 Then Exit Function


        ' The original item is deleted before the replacement is added.
        prgGlobals.oCyrazo(avIndex).Cancel()
        prgGlobals.oCyrazo(avIndex).DeleteItems(edh)

        Dim iPaxos As Short
        If prgGlobals.oProp(avIndex).CurveArcOn Then iPaxos = 2
        Dim xp2, xp1 As Single

        prgGlobals.oMath(avIndex).LineInclination(x1So(1), y1So(1), cx, cy, xp1)
        prgGlobals.oMath(avIndex).LineInclination(x1So(2), y1So(2), cx, cy, xp2)
        prgGlobals.oMath(avIndex).LineInclination(SelX, SelY, cx, cy, px)

        ' The two hits are ordered by their inclination from the centre, so xp1 is at most xp2 and
        ' the point arrays match that order.
        If xp1 > xp2 Then
            LibMath.Swap(xp1, xp2)
            LibMath.Swap(x1So(1), x1So(2)) : LibMath.Swap(y1So(1), y1So(2))
        End If

        If LibMath.Fnzero(ejdwsi - ry) = 1 Then
            ' Einai kyklos
            If px >= xp1 And px <= xp2 Then
                ' We must add inverted arc.
                prgGlobals.oCyrazo(avIndex).Add_Arc(x1So(2), y1So(2), 0.0, x1So(1), y1So(1), 0.0, cx, cy, 0.0, iClr, iWidth, iStyle, iLayer, sProperties, iPaxos, 0, Nothing)
            Else
                prgGlobals.oCyrazo(avIndex).Add_Arc(x1So(1), y1So(1), 0.0, x1So(2), y1So(2), 0.0, cx, cy, 0.0, iClr, iWidth, iStyle, iLayer, sProperties, iPaxos, 0, Nothing)
            End If

        Else
            Dim iSegments As Integer
            iSegments = prgGlobals.oProp(avIndex).CircleSectors
            ' A non-positive CircleSectors setting falls back to 72 segments.
            If iSegments <= 0 Then iSegments = 24 * 3

            If prgGlobals.oProp(avIndex).ArcSegmentsLength <> 0 Then
                ' The segment count is an approximate perimeter, 2π·sqrt((a² + b²)/2), divided by
                ' the length setting and clamped. For radii 10 and 10 with length 2 this gives
                ' Int(31.4), which is 31.
                iSegments = Int(CSng(6.28318531 * Math.Sqrt((ejdwsi ^ 2 + ry ^ 2) / 2)) / prgGlobals.oProp(avIndex).ArcSegmentsLength)
                If iSegments < prgGlobals.oProp(avIndex).MinCircleSectors Then iSegments = prgGlobals.oProp(avIndex).MinCircleSectors
                If iSegments > prgGlobals.oProp(avIndex).MaxCircleSectors Then iSegments = prgGlobals.oProp(avIndex).MaxCircleSectors
            End If


            Dim a, b, c As Single
            prgGlobals.oMath(avIndex).LineEquation(x1So(1), y1So(1), x1So(2), y1So(2), b, a, c)
            ' iSign is the side of the chord, through the two hits, on which the selection lies.
            Dim iSign As Short = Math.Sign(b * SelX + a * SelY + c)
            Dim xx(), yy(), aaa() As Single
			If prgGlobals.oMath(avIndex).GetEllipseVertices(cx, cy, ejdwsi, ry, iSegments, xx, yy, aaa) Then
				Dim ub As Integer = LibGen.UboundSngX(xx)
                ReDim Preserve xx(ub + 1) : ReDim Preserve yy(ub + 1)
                ReDim Preserve aaa(ub + 1)

                ' The first vertex is repeated at the end so that the loop can always read vertex
                ' i+1.
                xx(ub + 1) = xx(1) : yy(ub + 1) = yy(1) : aaa(ub + 1) = aaa(1)

				Dim TrimX(), TrimY(), TrimBulge(), x4(), y4(), x6() As Single
                ReDim TrimX(ub), TrimY(ub), TrimBulge(ub), x4(ub), y4(ub), x6(ub)

                Dim i, iCount As Integer
                Dim fd11, cy1 As Single
                Dim iok As Short
                Dim corx, cory, sx As Single
                For i = 1 To ub - 1
                    prgGlobals.oMath(avIndex).LineCenter(xx(i), yy(i), xx(i + 1), yy(i + 1), fd11, cy1)
                    ' Segments whose midpoint lies on the other side of the chord from the
                    ' selection are kept.
                    If Math.Sign(b * fd11 + a * cy1 + c) <> iSign Then

                        iok = 0 : sx = 0
                        If prgGlobals.oMath(avIndex).InterSectLines(x1So(1), y1So(1), x1So(2), y1So(2), xx(i), yy(i), xx(i + 1), yy(i + 1), corx, cory, iok) Then
                            prgGlobals.oMath(avIndex).CheckPointOnLine(xx(i), yy(i), xx(i + 1), yy(i + 1), corx, cory, sx)
                            prgGlobals.oMath(avIndex).CheckPointOnLine(x1So(1), y1So(1), x1So(2), y1So(2), corx, cory, sx)
                        End If  ' End if intersectlines
                        iCount += 1
                        ' When sx reaches 2 after both CheckPointOnLine calls, the segment is cut
                        ' at the crossing, keeping the part beyond the chord. Otherwise the whole
                        ' segment is kept.
                        If sx = 2 Then
                            If Math.Sign(b * xx(i) + a * yy(i) + c) = iSign Then
                                TrimX(iCount) = xx(i + 1) : TrimY(iCount) = yy(i + 1) : TrimBulge(iCount) = aaa(i + 1) : x4(iCount) = corx : y4(iCount) = cory : x6(iCount) = aaa(i + 1)
                            Else
                                TrimX(iCount) = xx(i) : TrimY(iCount) = yy(i) : TrimBulge(iCount) = aaa(i) : x4(iCount) = corx : y4(iCount) = cory : x6(iCount) = aaa(i)
                            End If
                        Else
                            TrimX(iCount) = xx(i) : TrimY(iCount) = yy(i) : TrimBulge(iCount) = aaa(i) : x4(iCount) = xx(i + 1) : y4(iCount) = yy(i + 1) : x6(iCount) = aaa(i + 1)
                        End If
                    End If
                Next i
                prgGlobals.oCyrazo(avIndex).Add_BlockLines(TrimX, TrimY, TrimBulge, x4, y4, x6, iClr, iWidth, iStyle, iLayer, sProperties)
            End If
        End If
        ' A redraw is requested after either branch, and True reports that a trim was made.
        prgGlobals.oCyrazo(avIndex).Command = CyrazoCommand.Redraw_c
        TrimEllipse = True

    End Function

End Class

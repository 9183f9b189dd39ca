' Imports a DXF drawing into block files. InsertDXF reads the file as pairs of group-code and
' value lines through getdxfg and tracks the current section, table and entity with integer flags.
' Each finished entity is drawn through prgSxd and prgSxd1 and filed by ObjRecord into a byte
' buffer that is flushed to the open .BLK file. ENTITIES goes to block file 0, each BLOCK
' definition to its own numbered file, with names mapped to numbers through a temporary file of
' fixed-size records. Inside InsertDXF, GoTo labels with return-code variables act as local
' subroutines sharing all its locals.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace avDxfIn
Module prgSxd3

	''' <summary>
	''' Line-type names loaded by GetLtypeNames, 1-based up to maxStyle; a normalized code-6 value
	''' that equals one of them selects that index through prgSxd.SetStyle.
	''' </summary>
	Dim LtypeN() As String
	''' <summary>
	''' Number of line types; it stays 0 when ltype.opt is not read, and then the code-6 lookup in
	''' InsertDXF is not done.
	''' </summary>
	Dim maxStyle As Short
	''' <summary>
	''' Number of swap groups held in SwpStr, four entries per group; 0 turns off swapping in
	''' MetatropiDxfText.
	''' </summary>
	Dim maxswp As Short
	''' <summary>
	''' 1-based, four entries per group: style name, alternate name, source characters, and
	''' replacement characters paired with the source by position.
	''' </summary>
	Dim SwpStr() As String
	''' <summary>
	''' Record handed over by PassWriteStringObject and consumed, then cleared, by ObjRecord
	''' together with objbytes.
	''' </summary>
	Dim ObjectStr As String
	''' <summary>
	''' Folder that receives the .BLK files, set at the start of InsertDXF and used again by
	''' GiveMeBlockfile.
	''' </summary>
	Dim DxfDir As String
	Dim objbytes As Single

	Dim fNoBlock As Boolean 'An einai true den diavazontai ta blocks
	Dim fNoText As Boolean 'An einai true den diavazontai ta text
	Dim fNoDimension As Boolean 'An einai true den diavazontai ta dimensions
	''' <summary>
	''' Forced to True at the start of InsertDXF, which turns off recognition of 3DLINE, SOLID,
	''' 3DFACE and TRACE for that call.
	''' </summary>
	Dim fNo3D As Boolean

	''' <summary>
	''' Sets maxStyle and writes ltype.opt in the layout GetLtypeNames reads back: the style count,
	''' then maxrw1, then two lines per style taken from rows 1 and 2 of sStyleData for columns 1 to
	''' maxStyle1.
	''' </summary>
	Public Sub SetLineStylesData(ByRef maxStyle1 As Short, ByRef maxrw1 As Short, ByRef sStyleData(,) As String, ByRef lType1() As Short, ByRef LtypNum1(,) As Single, ByRef LLn1() As Single)
		Dim lType(maxStyle1) As Short
		Dim i As Short, ikap As Short
		Dim ltypNum(maxStyle1, maxrw1) As Single
		Dim LLn(maxStyle1) As Single

		'Ar.Stoixeiwn Line Styles
		maxStyle = maxStyle1

		'lType() einai arr apo akeraious
		lType = CType(VB6.CopyArray(lType1), Short())

		'ltypNum(maxstyle,maxrw) einai dekadikos
		ltypNum = CType(VB6.CopyArray(LtypNum1), Single(,))

		'LLn(maxstyle) einai dekadikos
		LLn = CType(VB6.CopyArray(LLn1), Single())

		'Grafw sto arxeio Ltype.opt ta dedomena

		ikap = FreeFile
		' Output mode replaces any ltype.opt already in the options folder.
		FileOpen(ikap, sDirOpt & "ltype.opt", OpenMode.Output)

		PrintLine(ikap, maxStyle1)

		PrintLine(ikap, maxrw1)

		For i = 1 To maxStyle1
			PrintLine(ikap, sStyleData(1, i))
			PrintLine(ikap, sStyleData(2, i))
		Next i

		LibFileIO.FileClose(ikap)

	End Sub
	''' <summary>
	''' These module flags persist across calls, so they must be set before InsertDXF for the BLOCK,
	''' TEXT/MTEXT and DIMENSION checks there to honour them.
	''' </summary>
	Public Sub SetInMethods(ByRef NoText As Boolean, ByRef NoBlock As Boolean, ByRef NoDimension As Boolean)
		'Orismos tis fNoText, fNoBlock kai fNoDimension
		'An dw8ei true den diavazoyme ta antistoixa entities.
		fNoText = NoText
		fNoBlock = NoBlock
		fNoDimension = NoDimension

	End Sub
	''' <summary>
	''' Reloads LtypeN from ltype.opt, keeping the first line of each two-line style entry as the
	''' name. maxStyle is reset to 0 first, so a file that is not read leaves no line types to
	''' match.
	''' </summary>
	Public Sub GetLtypeNames()
		Dim Lfile As String
		Dim ikap1 As Short
		Dim l1, l2 As Short
		maxStyle = 0
		Lfile = sDirOpt & "ltype.opt"

		'Elegxos an iparxei to arxeio
		If FnExist(Lfile) = 1 Then
			' FnExist returning 1 is the result that makes this routine give up on the file, while
			' GetDxfSwp opens its own file only on 0.
			Lfile = vbNullString
			Exit Sub
		End If

		FileFree(ikap1)
		FileOpen(ikap1, Lfile, OpenMode.Input)
		Input(ikap1, maxStyle)
		' The second number, the row count written by SetLineStylesData, is read only to move past
		' it.
		Input(ikap1, l1)
		ReDim LtypeN(maxStyle)
		For l2 = 1 To maxStyle
			LtypeN(l2) = LineInput(ikap1)
			' The name passes through dejikena and mikra, the same calls the code-6 handler in
			' InsertDXF applies to its value, so both sides of that comparison are treated alike.
			dejikena(LtypeN(l2))
			mikra(LtypeN(l2))
			' Discards the second line of the style entry.
			LineInput(ikap1)

		Next l2
		LibFileIO.FileClose(ikap1)
	End Sub
	''' <summary>
	''' Fills SwpStr with swap groups, four lines each, from wGrDxf.opt when FnExist returns 0 for
	''' it. Otherwise, when oProp.Language is 30, it builds three built-in groups; in any other case
	''' maxswp stays 0 and MetatropiDxfText swaps nothing.
	''' </summary>
	Public Sub GetDxfSwp()
		Dim iNi As Short
		Dim Tf As String
		Dim itotal As Short
		Dim l1, l2 As Short

		'Diabazw apo to arxeio swapharwn an yparxei

		Tf = sDirOpt & "wGrDxf.opt"
		maxswp = 0
		If FnExist(Tf) = 0 Then
			FileFree(iNi)
			FileOpen(iNi, Tf, OpenMode.Input)
			Input(iNi, maxswp)
			' Example: maxswp = 3 means 12 lines are read into SwpStr(1) to SwpStr(12); index 0 is
			' not used.
			itotal = maxswp * 4
			ReDim SwpStr(itotal)
			For l1 = 1 To itotal
				SwpStr(l1) = LineInput(iNi)
			Next l1

			LibFileIO.FileClose(iNi)
		Else
			If oProp.Language = 30 Then
				maxswp = 3

				itotal = maxswp * 4
				ReDim SwpStr(itotal)

				' l2 advances by 4 per group, so the built-in groups start at indices 1, 5 and 9.
				l2 = 1

				SwpStr(l2) = "gr-simplex"
				SwpStr(l2 + 1) = "gr-simpl"
				' The third entry lists source characters and the fourth their replacements at the
				' same positions; MetatropiDxfText walks both by the length of the third.
				SwpStr(l2 + 2) = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm"
				SwpStr(l2 + 3) = "QWΕΡΤΥΘΙΟΠΑΣΔΦΓΗΞΚΛΖΧΨΩΒΝΜqςερτυθιοπασδφγηξ" & ChrW(129) & "Eζχψωβν" & ChrW(129) & "E"
				l2 = l2 + 4
				SwpStr(l2) = "greek complex"
				SwpStr(l2 + 1) = "greekc"
				SwpStr(l2 + 2) = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm"
				SwpStr(l2 + 3) = "ΘΩΕΡΤΨΥΙΟΠΑΣΔΦΓΗθΚΛΖΞΧVΒΝΜθωερτψυι" & ChrW(129) & "Eασδφγηθκ" & ChrW(129) & "EϊHvβν" & ChrW(129) & "E"
				l2 = l2 + 4
				SwpStr(l2) = "greek simplex"
				SwpStr(l2 + 1) = "greeks"
				SwpStr(l2 + 2) = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm"
				SwpStr(l2 + 3) = "ΘΩΕΡΤΨΥΙΟΠΑΣΔΦΓΗθΚΛΖΞΧVΒΝΜθωερτψυι" & ChrW(129) & "Eασδφγηθκ" & ChrW(129) & "EϊHvβν" & ChrW(129) & "E"
			End If
		End If
		Tf = vbNullString
	End Sub

	''' <summary>
	''' Rewrites a TEXT or MTEXT string in place before it is drawn. It applies the swap group
	''' matching the style, expands caret pairs when oProp.Language is 30, and replaces the %%
	''' codes. It also turns \P into a carriage return when mTextOn is 1 and cuts the text at the
	''' first Chr(0). TextSt may be changed as well.
	''' </summary>
	Public Sub MetatropiDxfText(ByRef TextSt As String, ByRef Text As String, ByRef mTextOn As Short)
		Dim ic, itotal, i As Short
		Dim xx1, xx2 As String
		Dim ikod, ikod1 As Single
		Dim oldapo, newapo As String

		' With On Error Resume Next, a failing statement is passed over and conversion carries on
		' with the next one.
		On Error Resume Next
		' Empty text returns at once, before TextSt can be altered.
		If Text = vbNullString Then Exit Sub

		' An unstyled text in a file whose AcadVer is below 1009 gets the gr-simplex style when
		' oProp.Language is 30, so the first built-in swap group applies to it.
		If TextSt = vbNullString And oProp.Language = 30 And AcadVer < 1009 Then
			'Gia ta ellhnika
			TextSt = "gr-simplex"
		End If

		'Update swapharwn an yparxoun
ArxhMetatropis:
		' The Do loop runs at most once because of the Exit Do; it serves as a block that is
		' skipped when there is no style or no swap group.
		Do While TextSt <> vbNullString And maxswp <> 0
			For i = 1 To maxswp * 4 Step 4
				' Names are upper-cased in SwpStr itself, so the table stays upper case after the
				' first call and the comparison with UCase(TextSt) ignores case.
				SwpStr(i) = UCase(SwpStr(i))
				SwpStr(i + 1) = UCase(SwpStr(i + 1))
				If UCase(TextSt) = SwpStr(i) Or UCase(TextSt) = SwpStr(i + 1) Then

					itotal = Len(SwpStr(i + 2))
					For ic = 1 To itotal
						newapo = Mid(SwpStr(i + 2), ic, 1)
						oldapo = Mid(SwpStr(i + 3), ic, 1)
						' Each position of the source list is paired with the same position of the
						' replacement list and passed to AllagiCha one character at a time, in
						' list order.
						AllagiCha(Text, newapo, oldapo)
					Next ic
					oldapo = vbNullString
					newapo = vbNullString

					' Only the first group whose name or alternate name matches is applied.
					Exit For
				End If
			Next i
			Exit Do
		Loop


		If oProp.Language = 30 Then

			xx2 = "^"
			' DXF caret notation for control characters: ^ followed by a character stands for that
			' character's code minus 64, so ^J gives 74 - 64 = 10 and ^M gives 13.
			If modUpgradeFunctions.InStr(Text, xx2) <> 0 Then

				ikod = 1
				Do Until ikod = 0
					ikod = modUpgradeFunctions.InStr(ikod, Text, xx2)
					' A caret in the last position has no following character, so the search ends
					' there.
					If ikod <> 0 And ikod < Len(Text) Then
						xx1 = Mid(Text, ikod + 1, 1)
						ikod1 = LibMath.Asc(xx1)
						ikod1 = ikod1 - 64
						' A result of 0 or less, such as ^@ (64 - 64 = 0) or a caret followed by a
						' space, becomes a space. So does a result equal to the caret's own code,
						' 94.
						If ikod1 <= 0 Or ikod1 = LibMath.Asc(xx2) Then ikod1 = 32
						oldapo = Mid(Text, ikod, 2)
						newapo = LibMath.Chr(CShort(ikod1))
						Replacement(Text, oldapo, newapo)
						' Jumping back to ArxhMetatropis repeats the swap step and searches again
						' from position 1, so each pass handles the first caret pair still
						' present.
						GoTo ArxhMetatropis
					Else
						ikod = 0
					End If
				Loop
			End If

			xx1 = ""
			xx2 = "άέήίύ" & ChrW(129) & "E"

			For ic = 1 To Len(xx2)
				oldapo = Mid(xx1, (ic - 1) * 2 + 1, 2)
				newapo = Mid(xx2, ic, 1)
				Replacement(Text, oldapo, newapo)
			Next ic

		End If

		' Both %%p and %%d become the same two-character sequence, and %%% becomes a single
		' percent sign.
		Replacement(Text, "%%p", ChrW(129) & "E")
		Replacement(Text, "%%d", ChrW(129) & "E")
		Replacement(Text, "%%%", "%")
		' \P is the MTEXT paragraph break; it becomes Chr(13) only for MTEXT, so the same two
		' characters in plain TEXT stay as they are.
		If mTextOn = 1 Then Replacement(Text, "\P", LibMath.Chr(13))

		' Text from the first Chr(0) onward is dropped; a Chr(0) at position 1 empties the string.
		ikod1 = modUpgradeFunctions.InStr(Text, LibMath.Chr(0))
		If ikod1 Then
			If ikod1 = 1 Then
				Text = vbNullString
			Else
				Text = Mid(Text, 1, ikod1 - 1)
			End If
		End If

		oldapo = vbNullString
		newapo = vbNullString
		xx1 = vbNullString
		xx2 = vbNullString

	End Sub

	''' <summary>
	''' Reads one line of the DXF file. rg receives it unchanged and g a copy passed through mikra
	''' and dejikena. At end of file g becomes EOF and filend 1, and later calls return an empty g
	''' without reading. This lets callers read a code line and a value line back to back without a
	''' second end check.
	''' </summary>
	Public Sub getdxfg(ByRef rg As String, ByRef g As String, ByRef fl As Short, ByRef filend As Short)

		On Error Resume Next
		If filend = 1 Then
			g = vbNullString
		Else

			If EOF(fl) Then
				filend = 1
				g = "EOF"
			Else
				g = LineInput(fl)
				rg = g
				mikra(g)
				dejikena(g)
				' A line reading EOF after normalization also ends the file, which is the DXF end
				' marker.
				If g = "EOF" Then filend = 1
			End If
		End If

	End Sub

	''' <summary>
	''' Stores the record for the next ObjRecord call, which copies objbytes bytes of km into the
	''' buffer and clears the pair.
	''' </summary>
	Public Sub PassWriteStringObject(ByRef km As String, ByRef bytes As Single)
		ObjectStr = km
		objbytes = bytes
	End Sub


	''' <summary>
	''' Imports Fdxf with its entities offset by (xb, yb, zb) and returns in DxfDr the block name,
	''' prefix followed by 0, under which ENTITIES is written. A non-empty LayerW is a list of
	''' [layer] tags; entities on other layers are parsed but not recorded. Returns True unless the
	''' error handler ran, and sets fExit when Escape stops the read.
	''' </summary>
	Public Function InsertDXF(ByRef DxfDr As String, ByRef xb As Single, ByRef yb As Single, ByRef zb As Single, ByRef Fdxf As String, ByRef atr As Short, ByRef LayerW As String, ByRef fExit As Boolean) As Boolean

		Dim DrawClose, iPrefix, GoodLayer, PolyClosed, HeaderVarCount, UseExtents As Short
		Dim StyleCount, MaxTextStyles, LayerCount, BlkNamesOpen, BlockFileOpen, DimVarOn As Short
		Dim DxfFile, InSection, InEntities, dwbSize, PalleteRet, ResetRet, endfil As Short
		Dim InsBaseOn, InHeader, ACadSolid, IsSolid, InBlock, ExtMinOn, ExtMaxOn, InBlocksSec As Short
		Dim ACadLineOn, ACad3DFace, Face4On, UsePoint, ACadPoint, ACadCircle, ukind, ACadArc As Short
		Dim PolyVerts, ACadPline, ACadMtext, ACadText, okadd, StyleIdx, Dim1On, InsertBlockOn As Short
		Dim BlkHandle, BlockNameOn, InStyle, InTables, InTable, BlkStreamNo, InLayer, AcadVerOn As Short
		Dim BlkNamesFile, FBytes, Ap1, ColorInt, ArcOk, ACadLWPline, ACadMline, PointGiven As Short
		Dim AddTojoRet, ErDw1Ret, FindRet, AddBlockRet, TwoRecsRet, SearchRet, Matrix1Ret, MatrixRet As Short
		Dim ArcCount, iStyle, MatOn, iLayer, iLtype, HeaderVarMax, MatRes As Short
		Dim SimbAOx, SimbBOx, SimbFiOx As Short

		Dim BlkNamesRecs, itotalSim, BlockCount, FoundRec, BlkNum, RecCount, iRec, VertMax, VertCount As Integer

		Dim ExtMinX, ExtMinY, ExtMinZ, ExtMaxX, ExtMaxY, ExtMaxZ As Single
		Dim BigValue, BaseX, BaseY, BaseZ, DefZ, SkipCode, MaxBytes, GrCode, GrValue As Single
		Dim gx0, gy0, gz0 As Single   'Prwto shmeio (10,20,30)
		Dim gx1, gy1, gz1 As Single   'Deytero shmeio (11,21,31)
		Dim fx1, fy1, fz1, fx2, fy2, fz2, fx3, fy3, fz3 As Single   'Gwnies solid/3dface
		Dim bminx, bmaxx, bminy, bmaxy, bminz, bmaxz As Single
		Dim sx0, sy0, sz0, sx1, sy1, sz1 As Single
		Dim zr1, zr2, zr3, zr4 As Single
		Dim cx1, cy1, cx2, cy2, cx3, cy3, cx4, cy4, Radius As Single
		Dim ArcStart, ArcStep, ArcSegs, Angle50, ArcAng, Angle51, ArcEnd, CurAng As Single
		Dim StartWidth, EndWidth, FirstX, FirstY, FirstZ, ZeroF As Single
		Dim PrevBulge, PrevX, PrevY, PrevZ, Bulge As Single
		Dim bmesoy_text_ypsos, mitos_xar, TextWd, TextHt, ColorPos As Single
		Dim tbx1, tby1, tbz1, tbx2, tby2, tbz2 As Single
		Dim ibx1, iby1, ibz1, ibx2, iby2, ibz2 As Single
		Dim TfPosit, DotPos, ObjPos, fOpen1, fOpen2, fOpen3, FoundPos, ColorVal, LayerPos As Single
		Dim ScaleX, ScaleY As Single
		Dim Sagitta, midX, midY, HalfLen, SegAng, LeftAng, LeftX, LeftY, RightX, RightY As Single
		Dim EndAng, RightAng, ArcR, ArcCx, ArcCy, ArcZ, MidPtX, MidPtY, MidPtZ, BulgeSign As Single
		Dim p14x, p14y, p14z, ElevationLwPolyline As Single

		Dim BlkPrefix, ProbeFile, SkipValue, FileDxbH, FileDxbP, BlockNm, KeyPressed As String
		Dim sValueRaw, sCodeRaw, sCode, sValue, polyStr, HeaderStr, HeaderName As String
		Dim TextGr, TextSt, VerStr, LayerName, BlkName, FontName, SearchName, InsName As String
		Dim sSpace, sNul, NewRecord, LayerTag, RecStr, sRawDummy, sPart, BlkFilePath As String

		' Vertices of the current LWPOLYLINE or MLINE, 1-based up to VertCount.
		Dim VertX(), VertY(), VertZ() As Single
		Dim ScaleMat(,) As Single
		' Buffer of 16-bit cells holding up to MaxBytes bytes of records before they are flushed
		' to the open block file.
		Dim dwb() As Short
		Dim StyleNames(), StyleFonts(), LayerColors() As String
		Dim gwd(3, 3) As Single

		' On Error GoTo ErrorHandler
		On Error GoTo ErrorHandler
		fNo3D = True

		' Starts True; ErrorHandler sets it False and resumes with the next statement, so an error
		' does not stop the import and only the result reports it.
		InsertDXF = True

		DxfDir = DxfDr
		' DxfDr is cleared here and set at PrefixFound to the name of block 0.
		DxfDr = vbNullString
		If Fdxf = vbNullString Then Exit Function

		' Takes the first prefix, from Fnsti(0) & "~" upward, for which FnExist returns 1 on the
		' *.BLK pattern, the result GetLtypeNames treats as a file it cannot open. This keeps the
		' import from reusing block-file names already in DxfDir. If no prefix of the 10000
		' qualifies, the prefix is just ~.
		For iPrefix = 0 To 9999
			BlkPrefix = Fnsti(iPrefix) & "~"
			ProbeFile = DxfDir & BlkPrefix & "*.BLK"
			If FnExist(ProbeFile) = 1 Then GoTo PrefixFound
		Next iPrefix
		BlkPrefix = "~"
PrefixFound:

		DxfDr = BlkPrefix & "0"
		DrawClose = 0
		ProbeFile = vbNullString
		GoodLayer = 1
		' LayerW is passed through mikra, as each entity's layer name is at code 8, so the InStr
		' test there compares like with like.
		If LayerW <> vbNullString Then mikra(LayerW)

		BaseX = xb
		BaseY = yb
		BaseZ = zb
		DefZ = 0
		' The extents start from BigValue through setdrawmaxmin and are replaced when the header
		' supplies $EXTMIN and $EXTMAX.
		BigValue = 10000000
		prgSxd1.setdrawmaxmin(ExtMinX, ExtMaxX, ExtMinY, ExtMaxY, ExtMinZ, ExtMaxZ, BigValue)
		' SkipCode -1 means no code to skip to; CheckSkip tests both skip targets after every
		' pair.
		SkipCode = -1
		SkipValue = vbNullString
		PolyClosed = 0
		HeaderVarCount = 0
		UseExtents = 0
		StyleCount = 0
		' MaxTextStyles sizes all three arrays and also caps LayerCount; indices 1 to 255 are
		' used.
		MaxTextStyles = 255
		LayerCount = 0
		BlkNamesOpen = 0
		BlkNamesRecs = 0
		BlockFileOpen = 0

		' Temporary file of block-name records, one of itotalSim (300) bytes each: the bracketed
		' name followed by the four-byte Mkl block number, padded by LSet. It is deleted here so
		' numbering starts afresh, and again after the read.
		FileDxbH = sWorkDir & "~blocknm.tmp"
		itotalSim = 300
		FileDxbP = New String(CChar(LibMath.Chr(0)), itotalSim)

		DeleteFile(FileDxbH)

		ReDim StyleNames(MaxTextStyles)
		ReDim StyleFonts(MaxTextStyles)
		ReDim LayerColors(MaxTextStyles)

		' The swap groups and line-type names must be loaded before the first entity, since text
		' conversion and code 6 depend on them.
		GetDxfSwp()
		GetLtypeNames()

		DimVarOn = 0
		FileFree(DxfFile)

		FileOpen(DxfFile, Fdxf, OpenMode.Input)

		InSection = 0
		InEntities = 0
		BlockNm = vbNullString
		BlockCount = 0

		' Example: MaxBytes 60000 gives Int(60000 / 2 + 4) = 30004 cells after Fni, enough Short
		' cells for the 60000-byte record buffer.
		MaxBytes = 60000

		dwbSize = Fni(Int(MaxBytes / 2 + 4))
		ReDim dwb(dwbSize)

		' Each jump into a shared label first sets that label's return variable, such as
		' PalleteRet or ResetRet. The label ends with a Select Case that jumps back to the
		' matching _Ret label.
		PalleteRet = 1
		GoTo SetDefPallete
SetDefPallete_Ret1:
		ResetRet = 2
		GoTo ResetValue

' Main loop: each pass reads one code line and, unless the file has ended, its value line, then
' dispatches on the code. The paths meet at CheckSkip and NextPair, which return here while endfil
' is 0.
ReadNext:
		KeyPressed = inkey()
		If KeyPressed = LibMath.Chr(27) Then
			LibFileIO.FileClose()
			fExit = True
			Exit Function
		End If
		getdxfg(sCodeRaw, sCode, DxfFile, endfil)
		If endfil = 0 Then getdxfg(sValueRaw, sValue, DxfFile, endfil)

		' GrCode is truncated to a whole number and GrValue parsed as a number for every pair,
		' even when the value is text.
		GrCode = FnVal(sCode)
		GrCode = Int(GrCode)
		GrValue = FnDEval(sValue)

		' While DrawClose is 1, set by CLASSES or OBJECTS, pairs are discarded until the ENDSEC
		' value, so those sections produce nothing.
		If sValue <> "ENDSEC" And DrawClose = 1 Then GoTo ReadNext

		' A header point arrives as codes 10/20/30 after its $ name, so it is complete only when
		' the next code 9 or 0 comes; the pending point is applied then.
		If GrCode = 0 Or GrCode = 9 Then
			If InSection = 1 And InHeader = 1 Then
				If InsBaseOn = 1 Then
					'to shmeio eisagwghs
					BaseX = BaseX - gx0
					BaseY = BaseY - gy0
					BaseZ = BaseZ - gz0
					InsBaseOn = 0
				ElseIf ExtMinOn = 1 Then
					ExtMinX = gx0
					ExtMinY = gy0
					ExtMinZ = gz0
					ExtMinOn = 0
				ElseIf ExtMaxOn = 1 Then
					ExtMaxX = gx0
					ExtMaxY = gy0
					ExtMaxZ = gz0
					ExtMaxOn = 0
				End If
			End If
		End If

		' A code 0 begins the next entity, the first moment all values of the previous one are
		' known. So each pending entity flag is drawn and cleared here before CheckEntity reads
		' the new name in sValue.
		If GrCode = 0 Then
			If InSection = 1 And (InEntities = 1 Or InBlock = 1 And InBlocksSec = 1) Then
				If ACadLineOn = 1 Then
					' Each drawing call leaves a record for ObjRecord to file, and LineMinMaxXYZ
					' widens the bounds of the block being written.
					prgSxd.WriteSxdLine(gx0, gy0, gz0, gx1, gy1, gz1)
					ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, gx1, gy1, gz1)
					ACadLineOn = 0
					PalleteRet = 4
					' SetDefPallete restores colour, style and width before the next entity, so
					' one entity's code 62 or code 6 does not carry over.
					GoTo SetDefPallete
				End If

				' The corners are joined 1-2-3-4-1, or 1-2-3-1 when no code 13 gave a fourth
				' corner, into one polyline drawn while SetPlaneOn is 1.
				If ACad3DFace = 1 Then
					prgSxd.SetPlaneOn(1)
					polyStr = vbNullString

					sx0 = gx0
					sy0 = gy0
					sz0 = gz0
					sx1 = fx1
					sy1 = fy1
					sz1 = fz1
					AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)

					sx0 = fx1
					sy0 = fy1
					sz0 = fz1
					sx1 = fx2
					sy1 = fy2
					sz1 = fz2
					AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)

					If Face4On = 1 Then
						sx0 = fx2
						sy0 = fy2
						sz0 = fz2
						sx1 = fx3
						sy1 = fy3
						sz1 = fz3
						AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)

						sx0 = fx3
						sy0 = fy3
						sz0 = fz3
						sx1 = gx0
						sy1 = gy0
						sz1 = gz0
						AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
					Else
						sx0 = fx2
						sy0 = fy2
						sz0 = fz2
						sx1 = gx0
						sy1 = gy0
						sz1 = gz0
						AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
					End If

					PutPolyline(polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)

					prgSxd.SetPlaneOn(0)

					ACad3DFace = 0
					ACadSolid = 0
					Face4On = 0
					PalleteRet = 11
					GoTo SetDefPallete
				End If

				If ACadSolid = 1 Then
					prgSxd.WriteSxdLine(gx0, gy0, gz0, fx1, fy1, fz1)
					ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, fx1, fy1, fz1)

					' A SOLID's third and fourth corners come in the DXF crosswise order, so they
					' are swapped and the outline is drawn 1-2-4-3-1.
					If IsSolid = 1 And Face4On = 1 Then
						Swap(fx2, fx3)
						Swap(fy3, fy2)
						Swap(fz3, fz2)
					End If

					prgSxd.WriteSxdLine(fx1, fy1, fz1, fx2, fy2, fz2)
					ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, fx1, fy1, fz1, fx2, fy2, fz2)
					If Face4On = 1 Then
						prgSxd.WriteSxdLine(fx2, fy2, fz2, fx3, fy3, fz3)
						ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
						LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, fx2, fy2, fz2, fx3, fy3, fz3)
						prgSxd.WriteSxdLine(fx3, fy3, fz3, gx0, gy0, gz0)
						ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
						LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, fx3, fy3, fz3, gx0, gy0, gz0)
					Else
						prgSxd.WriteSxdLine(fx2, fy2, fz2, gx0, gy0, gz0)
						ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
						LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, fx2, fy2, fz2, gx0, gy0, gz0)
					End If
					ACadSolid = 0
					Face4On = 0
					PalleteRet = 17
					GoTo SetDefPallete
				End If

				If ACadPoint = 1 Then
					' A POINT is written as a zero-length line at its position.
					prgSxd.WriteSxdLine(gx0, gy0, gz0, gx0, gy0, gz0)
					ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, gx0, gy0, gz0)
					ACadPoint = 0
					PalleteRet = 19
					GoTo SetDefPallete
				End If

				If ACadCircle = 1 Then
					zr1 = DefZ
					zr2 = DefZ
					zr3 = DefZ
					zr4 = DefZ
					' MakeCircle3Points derives four points from the centre and radius for
					' NewDrawArc; all four lie at DefZ (0).
					prgSxd1.MakeCircle3Points(gx0, gy0, Radius, cx3, cy3, cx4, cy4, cx1, cy1, cx2, cy2)
					ukind = 0
					prgSxd1.NewDrawArc(ukind, cx1, cy1, zr1, cx2, cy2, zr2, cx3, cy3, zr3, cx4, cy4, zr4)
					ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, cx1, cy1, zr1, cx2, cy2, zr2)
					ACadCircle = 0
					PalleteRet = 21
					GoTo SetDefPallete
				End If

				If ACadArc = 1 Then
					sz0 = gz0
					sz1 = gz0
					' Arcs become polylines of 5-degree chords, 72 per full turn, running
					' counter-clockwise from Angle50 to Angle51. Example: start 350 and end 10
					' make ArcEnd 370. The loop visits 350, 355, 360, 365 and 370, wraps the last
					' two to 5 and 10, and joins them with four chords.
					ArcSegs = 72
					ArcStep = 360 / ArcSegs
					ArcStart = Angle50
					ArcEnd = Angle51
					ArcCount = 0
					If ArcEnd < ArcStart Then
						ArcEnd = ArcEnd + 360
					End If
					For ArcAng = ArcStart To ArcEnd Step ArcStep
						ArcCount = ArcCount + 1
						CurAng = ArcAng
						If CurAng > 360 Then
							CurAng = CurAng - 360
						End If
						sx1 = gx0 + Radius * FnCos(CurAng)
						sy1 = gy0 + Radius * FnSin(CurAng)
						If ArcCount > 1 Then
							AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
						End If
						sx0 = sx1
						sy0 = sy1
						sz0 = sz1
					Next ArcAng
					' The closing chord reaches the exact end angle even when the 5-degree steps
					' stop short of it; when the last step already landed exactly there,
					' AddpolyStr drops the zero-length chord.
					sx1 = gx0 + Radius * FnCos(Angle51)
					sy1 = gy0 + Radius * FnSin(Angle51)
					AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
					PutPolyline(polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
					ACadArc = 0
					PalleteRet = 24
					GoTo SetDefPallete
				End If

				' LWPOLYLINE and MLINE vertices were collected in VertX, VertY and VertZ; the
				' arrays are trimmed to VertCount and turned into one polyline, with elevation
				' from the first vertex's Z and code 38.
				If ACadLWPline = 1 Or ACadMline = 1 Then
					If VertCount <> 0 Then
						ReDim Preserve VertX(VertCount), VertY(VertCount), VertZ(VertCount)
						If prgSxd1.CyrazoPolyLineFromVertices(VertX, VertY, VertZ, polyStr, PolyClosed) Then
							prgSxd.SetElevation(VertZ(1), ElevationLwPolyline)
							PutPolyline(polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
							prgSxd.SetElevation(0, 0)
						End If
					End If
					Erase VertX
					Erase VertY
					Erase VertZ
					polyStr = vbNullString
					ACadLWPline = 0
					ACadMline = 0
					ElevationLwPolyline = 0
					VertCount = 0
					' This path goes straight to CheckEntity without passing through
					' SetDefPallete.
					GoTo CheckEntity
				End If

				' For a POLYLINE, each code 0 after a VERTEX completes that vertex. At PolyVerts 1
				' the point is kept as FirstX/Y/Z for closing; from the second vertex on, a
				' segment joins the previous vertex to this one. The first VERTEX's own code 0
				' arrives while PolyVerts is still 0.
				If ACadText = 0 And PolyVerts <> 0 And ACadPline = 1 Then
					' Width 2 is set only when both the code-40 and code-41 widths of the POLYLINE
					' header are non-zero.
					If StartWidth <> 0 And EndWidth <> 0 Then
						prgSxd.SetWidth(2)
					End If
					If PolyVerts = 1 Then
						FirstX = gx0
						FirstY = gy0
						FirstZ = gz0
					Else
						sx0 = PrevX
						sy0 = PrevY
						sz0 = PrevZ
						sx1 = gx0
						sy1 = gy0
						sz1 = gz0
						' A DXF bulge belongs to the vertex where the segment starts, so the
						' previous vertex's bulge decides whether this segment is straight or an
						' arc.
						If PrevBulge = 0 Then
							AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
						Else
							AddTojoRet = 27
							GoTo AddTojo
						End If
					End If
				Else
					GoTo DoText
				End If
			Else
				GoTo CheckEntity
			End If
		Else
			GoTo ParseGroup
		End If
' Also reached by falling through from the PolyVerts = 1 branch. The current vertex and its bulge
' become the start of the next segment, and clearing Bulge makes a vertex without code 42 count as
' straight.
AddTojo_Ret27:
		PrevX = gx0
		PrevY = gy0
		PrevZ = gz0
		PrevBulge = Bulge
		Bulge = 0
		GoTo CheckEntity

DoText:
		'Acad Text se apla Text.
		If ACadText = 1 And TextGr <> vbNullString And Not fNoText Then
			' The code-7 style name is replaced by the font of the matching STYLE table entry; a
			' name with no entry is kept as it is.
			If TextSt <> vbNullString Then
				For iStyle = 1 To StyleCount
					If TextSt = StyleNames(iStyle) Then
						TextSt = StyleFonts(iStyle)
						Exit For
					End If
				Next iStyle
			ElseIf StyleCount <> 1 Then
				TextSt = StyleFonts(1)
			End If

			' Conversion receives the font name, so swap groups are matched by font rather than by
			' style name.
			MetatropiDxfText(TextSt, TextGr, ACadMtext)

			If ACadMtext = 1 Then
				' An MTEXT font change \f...|...; is removed, from the \f through the semicolon,
				' when the first occurrence of each marker comes in that order.
				SimbAOx = modUpgradeFunctions.InStr(TextGr, "\f")
				SimbBOx = modUpgradeFunctions.InStr(TextGr, "|")
				SimbFiOx = modUpgradeFunctions.InStr(TextGr, ";")

				If SimbAOx <> 0 And SimbBOx <> 0 And SimbFiOx <> 0 Then
					If SimbFiOx > SimbAOx And SimbFiOx > SimbBOx And SimbBOx > SimbAOx Then
						sPart = Mid(TextGr, SimbAOx, SimbFiOx - SimbAOx + 1)
						Replacement(TextGr, sPart, vbNullString)
					End If
				End If
			End If

			' Every text gets a trailing Chr(13) before it is drawn.
			TextGr = TextGr & LibMath.Chr(13)

			TextSt = vbNullString

			StyleIdx = 1
			prgSxd.InfoTextStyle(StyleIdx, bmesoy_text_ypsos, mitos_xar)
			' Height is code 40 divided by mitos_xar from style 1's InfoTextStyle, and width is
			' set equal to it.
			TextHt = Radius / mitos_xar
			TextWd = TextHt

			MATidn(gwd)

			MatOn = 0
			' A non-zero code-50 rotation is built into gwd about the insertion point; PutMatrix1
			' then folds in any ScaleX or ScaleY other than 1.
			If FnzeroM(Angle50) <> 1 Then
				Rot2dMat(Angle50, gx0, gy0, 0, gwd)
				MatOn = 1
			End If

			Matrix1Ret = 28
			GoTo PutMatrix1
		Else
			GoTo CheckInsert
		End If
PutMatrix1_Ret28:
		ukind = 0
		' The text's border from GetLastTextBorder, not its insertion point, widens the block
		' bounds.
		prgSxd1.NewDrawText(ukind, StyleIdx, TextGr, gx0, gy0, gz0, TextWd, TextHt, MatOn, gwd)
		prgSxd.GetLastTextBorder(tbx1, tby1, tbz1, tbx2, tby2, tbz2)
		ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
		LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, tbx1, tby1, tbz1, tbx2, tby2, tbz2)

		TextGr = vbNullString

		ACadText = 0
		Dim1On = 0

		PalleteRet = 30
		GoTo SetDefPallete

' Handles INSERT and DIMENSION once the block name is resolved into BlockNm. An INSERT without a
' code-10 point is dropped; otherwise it is placed there with rotation and scale from gwd. A
' DIMENSION is placed at its code-12 point with an identity matrix, and dropped when no code 12
' was read.
CheckInsert:
		If InsertBlockOn = 1 And BlockNm <> vbNullString Then

			MATidn(gwd)

			If Dim1On <> 1 Then
				If PointGiven = 0 Then GoTo InsertDone
				UsePoint = 1
				MatrixRet = 31
				GoTo PutMatrix
			End If

			MatOn = 0
			If UsePoint = 1 Then
				gx0 = fx2
				gy0 = fy2
				gz0 = fz2
			Else
				GoTo InsertDone
			End If
		Else
			GoTo CheckBlockStart
		End If
PutMatrix_Ret31:
		' The inserted block's border from GiveMeInsertBorder widens the bounds of the block being
		' written before the record is filed.
		prgSxd.InsertBLOCK(3, BlockNm, gx0, gy0, gz0, MatOn, gwd, UsePoint)
		prgSxd.GiveMeInsertBorder(ibx1, iby1, ibz1, ibx2, iby2, ibz2)
		LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, ibx1, iby1, ibz1, ibx2, iby2, ibz2)
		ObjRecord(GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
' Every INSERT or DIMENSION path, drawn or dropped, ends here so BlockNm and the point flags do
' not carry into the next entity.
InsertDone:
		BlockNm = vbNullString
		InsertBlockOn = 0
		PalleteRet = 33
		GoTo SetDefPallete
SetDefPallete_Ret33:
		Dim1On = 0
		UsePoint = 0
		PointGiven = 0
		GoTo CheckEntity

CheckBlockStart:
		' At the first code 0 inside a BLOCK definition nothing has been written to its file yet
		' (TfPosit 0), so the header goes out now with the block's code-10 base point, complete
		' only at this moment.
		If InBlock = 1 And TfPosit = 0 And InEntities = 0 Then
			ZeroF = 0
			prgSxd1.SxdFileHeader(HeaderStr, HeaderName, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, gx0, ZeroF, gy0, ZeroF, gz0)
			PrintStream(BlkHandle, TfPosit, HeaderStr)
			HeaderStr = vbNullString
			PalleteRet = 34
		Else
			GoTo CheckEntity
		End If
		GoTo SetDefPallete

' Reads the name of the section, table or entity that this code 0 introduces and sets the matching
' flags. Each entity name first clears the shared coordinates and flags through ResetValue, so the
' previous entity's values cannot leak into the new one.
CheckEntity:
		If sValue = "SECTION" Then
			InSection = 1
			GoTo CheckSkip
		End If
		If sValue = "ENDSEC" Then
			DrawClose = 0
			InSection = 0
			' ENDSEC of ENTITIES closes block file 0 through EndBlock, like the end of any block.
			If InEntities = 1 Then
				InBlocksSec = 0
				InBlock = 0
				InEntities = 0
				GoTo EndBlock
			End If
			If InHeader = 1 Then
				InHeader = 0
			End If
			If InBlocksSec = 1 Then
				InBlocksSec = 0
			End If
			If InTables = 1 Then
				InTables = 0
				InStyle = 0
			End If
			ResetRet = 35
			GoTo ResetValue
		End If
		If sValue = "TABLE" Then
			InTable = 1
			GoTo CheckSkip
		End If
		If sValue = "ENDTAB" Then
			InTable = 0
			GoTo CheckSkip
		End If
		' BLOCK starts a definition whose name arrives with the next code 2, handled at
		' CheckBlockName.
		If sValue = "BLOCK" And Not fNoBlock Then
			InBlock = 1
			BlockNameOn = 1
			UseExtents = 0
			GoTo CheckSkip
		End If
		If Not ((sValue = "ENDBLK" Or sValue = "ENDBLOCK") And Not fNoBlock) Then GoTo CheckPoint
' Flushes the buffer through ErDw1, closes the block file and records its range with
' SetBlocksRange; when UseExtents is set the header extents are merged into that range first.
EndBlock:
		ErDw1Ret = 36
		GoTo ErDw1
ErDw1_Ret36:
		BlockFileOpen = 0
		Closef(BlkHandle, BlkStreamNo)
		If UseExtents = 1 Then
			LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, ExtMinX, ExtMinY, ExtMinZ, ExtMaxX, ExtMaxY, ExtMaxZ)
			UseExtents = 0
		End If
		prgSxd1.SetBlocksRange(BlkFilePath, bmaxx, bminx, bmaxy, bminy, bmaxz, bminz)
		BlkFilePath = vbNullString
		InBlock = 0
		GoTo CheckSkip

CheckPoint:
		If sValue <> "POINT" Then GoTo CheckLine
		ResetRet = 37
		GoTo ResetValue
ResetValue_Ret37:
		ACadPoint = 1
		GoTo CheckSkip

CheckLine:
		If Not (sValue = "LINE" Or sValue = "3DLINE" And Not fNo3D) Then GoTo CheckDimension
		ResetRet = 38
		GoTo ResetValue
ResetValue_Ret38:
		ACadLineOn = 1
		GoTo CheckSkip

CheckDimension:
		' A DIMENSION names a block with code 2, so it is handled as an insertion with Dim1On set,
		' and only while both blocks and dimensions are read. Clearing the POLYLINE state keeps
		' the next code 0 away from the vertex branch, sending it to DoText and CheckInsert.
		If Not (sValue = "DIMENSION" And Not fNoBlock And Not fNoDimension) Then GoTo CheckCircle
		PolyVerts = 0
		ACadPline = 0
		ACadLWPline = 0
		ResetRet = 39
		GoTo ResetValue
ResetValue_Ret39:
		InsertBlockOn = 1
		Dim1On = 1
		GoTo CheckSkip

CheckCircle:
		If sValue <> "CIRCLE" Then GoTo CheckArc
		ResetRet = 40
		GoTo ResetValue
ResetValue_Ret40:
		ACadCircle = 1
		GoTo CheckSkip

CheckArc:
		If sValue <> "ARC" Then GoTo CheckText
		ResetRet = 41
		GoTo ResetValue
ResetValue_Ret41:
		ACadArc = 1
		polyStr = vbNullString
		GoTo CheckSkip

CheckText:
		If Not ((sValue = "TEXT" Or sValue = "MTEXT") And Not fNoText) Then GoTo CheckInsertEnt
		PolyVerts = 0
		ACadPline = 0
		ACadLWPline = 0
		ResetRet = 42
		GoTo ResetValue
ResetValue_Ret42:
		ACadText = 1
		TextGr = vbNullString
		If sValue = "MTEXT" Then
			ACadMtext = 1
		Else
			ACadMtext = 0
		End If
		GoTo CheckSkip

CheckInsertEnt:
		If sValue <> "INSERT" Then GoTo CheckSolid
		PolyVerts = 0
		ACadPline = 0
		ACadLWPline = 0
		ResetRet = 43
		GoTo ResetValue
ResetValue_Ret43:
		InsertBlockOn = 1
		GoTo CheckSkip

CheckSolid:
		If Not ((sValue = "SOLID" Or sValue = "3DFACE" Or sValue = "TRACE") And Not fNo3D) Then GoTo CheckLWPline
		ResetRet = 44
		GoTo ResetValue
ResetValue_Ret44:
		ACadSolid = 1
		IsSolid = 0
		ACad3DFace = 0
		If sValue = "SOLID" Then
			IsSolid = 1
		End If
		If sValue = "3DFACE" Then
			ACad3DFace = 1
		End If
		GoTo CheckSkip

CheckLWPline:
		If Not (sValue = "LWPOLYLINE" Or sValue = "MLINE") Then GoTo CheckPolyline
		ResetRet = 45
		GoTo ResetValue
ResetValue_Ret45:
		PolyClosed = 0
		ElevationLwPolyline = 0
		If sValue = "MLINE" Then
			ACadMline = 1
		Else
			ACadLWPline = 1
		End If
		polyStr = vbNullString
		' The vertex arrays start with one slot; code 90 (code 72 for MLINE) resizes them, and
		' code 10 or 11 grows them when needed.
		VertCount = 0
		VertMax = 0
		ReDim VertX(VertMax)
		ReDim VertY(VertMax)
		ReDim VertZ(VertMax)
		GoTo CheckSkip

CheckPolyline:
		If sValue <> "POLYLINE" Then GoTo CheckVertex
		ResetRet = 46
		GoTo ResetValue
ResetValue_Ret46:
		ACadPline = 1
		StartWidth = 0
		EndWidth = 0
		PolyVerts = 0
		PolyClosed = 0
		polyStr = vbNullString
		GoTo CheckSkip

CheckVertex:
		' VERTEX only counts; its coordinates come afterward and are used at the next code 0.
		If sValue = "VERTEX" Then
			If ACadPline = 1 Then
				PolyVerts = PolyVerts + 1
			End If
			GoTo CheckSkip
		End If
		' SEQEND ends a POLYLINE. When code 70 marked it closed, a last straight or bulged segment
		' runs from the last vertex back to the first, then the polyline is written. A SEQEND
		' outside a POLYLINE is ignored.
		If sValue <> "SEQEND" Then GoTo CheckTable
		If ACadPline <> 1 Then GoTo CheckSkip
		If InSection = 1 And (InEntities = 1 Or InBlock = 1) And PolyClosed = 1 Then
			'kleisth polyline
			sx0 = PrevX
			sy0 = PrevY
			sz0 = PrevZ
			sx1 = FirstX
			sy1 = FirstY
			sz1 = FirstZ
			If PrevBulge = 0 Then
				AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, sx1, sy1, sz1, polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit, okadd)
			Else
				AddTojoRet = 48
				GoTo AddTojo
			End If
		End If
AddTojo_Ret48:
		PutPolyline(polyStr, ukind, GoodLayer, ObjPos, MaxBytes, dwb, dwbSize, FBytes, Ap1, BlkHandle, TfPosit)
		PolyVerts = 0
		ACadPline = 0
		StartWidth = 0
		EndWidth = 0
		PolyClosed = 0
		PrevBulge = 0
		ResetRet = 50
		GoTo ResetValue
ResetValue_Ret50:
		PalleteRet = 51
		GoTo SetDefPallete

CheckTable:
		' Inside a TABLE, later code 2 and 3 values under STYLE fill StyleNames and StyleFonts,
		' and code 2 and 62 under LAYER fill LayerColors.
		If sValue = "STYLE" And InTable = 1 Then
			InStyle = 1
			GoTo CheckSkip
		End If
		If sValue = "LAYER" And InTable = 1 Then
			InLayer = 1
			GoTo CheckSkip
		End If
		' The EOF marker sets endfil so NextPair ends the loop.
		If sValue = "EOF" Then
			endfil = 1
		End If
		GoTo CheckSkip

' Handles every non-zero code. The tests run in order, so an earlier match, such as code 1 for
' $ACADVER, takes the pair before later tests see it.
ParseGroup:
		If GrCode = 1 And AcadVerOn = 1 Then
			AcadVerOn = 0
			VerStr = UCase(Trim(sValueRaw))
			' Example: AC1015 gives AcadVer = 1015; a value without AC, or only two characters
			' long, leaves AcadVer unchanged.
			If modUpgradeFunctions.InStr(VerStr, "AC") <> 0 And Len(VerStr) > 2 Then
				AcadVer = CInt(Val(Mid(VerStr, 3, Len(VerStr) - 2)))
			End If
			GoTo CheckSkip
		End If
		If GrCode = 1 And ACadText = 1 Then
			TextGr = sValueRaw
			GoTo CheckSkip
		End If
		' InLayer moves to 2 once the layer name is known, which lets the following code 62 store
		' that layer's colour.
		If GrCode = 2 And InLayer = 1 Then
			InLayer = 2
			LayerName = sValue
			GoTo CheckSkip
		End If
		If GrCode = 2 And InStyle = 1 And ACadText = 0 Then
			StyleCount = StyleCount + 1
			' Past 255 styles, each further name overwrites the last slot.
			If StyleCount > MaxTextStyles Then StyleCount = MaxTextStyles
			StyleNames(StyleCount) = sValue
			GoTo CheckSkip
		End If
		If GrCode = 3 And InStyle = 1 And ACadText = 0 Then
			FontName = sValue
			DotPos = modUpgradeFunctions.InStr(FontName, ".")
			' Example: romans.shx becomes romans; a name beginning with a dot is kept whole.
			If DotPos > 1 Then FontName = Mid(FontName, 1, DotPos - 1)
			StyleFonts(StyleCount) = FontName
			FontName = vbNullString
			GoTo CheckSkip
		End If
		' Code 2 after SECTION names the section.
		If GrCode = 2 And ACadText = 0 Then
			If sValue = "HEADER" Then
				InHeader = 1
				ResetRet = 52
			ElseIf sValue = "BLOCKS" And Not fNoBlock Then
				InBlocksSec = 1
				ResetRet = 53
			ElseIf sValue = "TABLES" Then
				InTables = 1
				ResetRet = 54
			ElseIf sValue = "ENTITIES" Then
				' The names file is closed on entering ENTITIES; later look-ups reopen it from
				' disk through FindInFile.
				If BlkNamesOpen = 1 Then
					LibFileIO.FileClose(BlkNamesFile)
					BlkNamesOpen = 0
				End If
				If BlockFileOpen = 1 Then
					LibApi.Beep()
					BlockFileOpen = 0
					Closef(BlkHandle, BlkStreamNo)
				End If
				' ENTITIES is written as block number 0 with both InBlock and InEntities set, so
				' the same end-of-block code closes it.
				InBlocksSec = 1
				ResetRet = 55
			Else
				GoTo CheckBlockName
			End If
		Else
			GoTo CheckCodes
		End If
		GoTo ResetValue
ResetValue_Ret55:
		InBlock = 1
		InEntities = 1
		BlockNameOn = 0
		BlkFilePath = DxfDir & BlkPrefix & Fnsti(0) & ".BLK"
		HeaderName = Fdxf
		fOpen1 = 0
		fOpen2 = 2
		fOpen3 = 0
		TfPosit = 0
		' Bounds start crosswise from the extents, minimum at the maximum extent and maximum at
		' the minimum, so the first recorded point moves both ends.
		bminx = ExtMaxX
		bmaxx = ExtMinX
		bminy = ExtMaxY
		bmaxy = ExtMinY
		bminz = ExtMaxZ
		bmaxz = ExtMinZ
		Openf(fOpen1, fOpen2, BlkFilePath, BlkHandle, BlkStreamNo, fOpen3, False)
		Erasedwb1(dwb, dwbSize)
		ObjPos = 1
		ZeroF = 0
		' Block 0's header has a zero base point, unlike named blocks, whose base is written at
		' CheckBlockStart.
		prgSxd1.SxdFileHeader(HeaderStr, HeaderName, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF, ZeroF)
		PrintStream(BlkHandle, TfPosit, HeaderStr)
		HeaderStr = vbNullString
		GoTo CheckSkip

CheckBlockName:
		' A BLOCK definition's name is looked up in the name records. A name already recorded by
		' an earlier INSERT reuses that number; otherwise BlockCount gives a new one. The
		' definition's file is then opened under that number.
		If InBlocksSec = 1 And InBlock = 1 And InEntities = 0 And BlockNameOn = 1 And Not fNoBlock Then
			BlkName = sValue
			' Names are cut to 294 characters so that the brackets and the four-byte number fit in
			' a 300-byte record.
			If Len(BlkName) > itotalSim - 6 Then
				BlkName = Mid(BlkName, 1, itotalSim - 6)
			End If
			' BgalePar turns brackets inside the name into spaces, so they cannot be taken for the
			' brackets that delimit it in a record.
			BgalePar(BlkName)
			BlkName = "[" & BlkName & "]"
			SearchName = BlkName
			FindRet = 57
			GoTo FindBlock
		End If
		GoTo CheckInsertName
FindBlock_Ret57:
		SearchName = vbNullString
		If FoundPos <> 0 Then
			BlkNum = FoundRec
		Else
			BlockCount = BlockCount + 1
			BlkNum = BlockCount
		End If
		BlkFilePath = DxfDir & BlkPrefix & VB6.Format(BlkNum, "") & ".BLK"
		BlkName = vbNullString
		fOpen1 = 0
		fOpen2 = 2
		fOpen3 = 0
		TfPosit = 0
		bminx = ExtMaxX
		bmaxx = ExtMinX
		bminy = ExtMaxY
		bmaxy = ExtMinY
		bminz = ExtMaxZ
		bmaxz = ExtMinZ
		Openf(fOpen1, fOpen2, BlkFilePath, BlkHandle, BlkStreamNo, fOpen3, False)
		BlockFileOpen = 1
		Erasedwb1(dwb, dwbSize)
		ObjPos = 1
		BlockNameOn = 0
		HeaderName = sValue
		BgalePar(HeaderName)
		sNul = LibMath.Chr(0)
		sSpace = LibMath.Chr(32)
		AllagiCha(HeaderName, sNul, sSpace)
		sNul = vbNullString
		sSpace = vbNullString
		NewRecord = "[" & HeaderName & "]" & Mkl(BlkNum)
		AddBlockRet = 59
		GoTo AddNewBlock

CheckInsertName:
		' For INSERT or DIMENSION the code-2 name is looked up. A known name gives its number,
		' while an unknown one reserves the next number and records it, so a BLOCK defined later
		' with that name finds the same number.
		If InsertBlockOn = 1 And (InEntities = 1 Or InBlock = 1 Or Dim1On = 1) And Not fNoBlock Then
			BgalePar(sValue)
			If Len(sValue) > itotalSim - 6 Then
				sValue = Mid(sValue, 1, itotalSim - 6)
			End If
			InsName = "[" & sValue & "]"
			SearchName = InsName
			FindRet = 60
			GoTo FindBlock
		End If
		GoTo CheckClasses
FindBlock_Ret60:
		SearchName = vbNullString
		BlockNm = vbNullString
		If FoundPos <> 0 Then GoTo FoundInsert
		' The beep marks an insertion in ENTITIES of a block that no name record holds.
		If InEntities = 1 Then
			LibApi.Beep()
		End If
		sNul = LibMath.Chr(0)
		sSpace = LibMath.Chr(32)
		AllagiCha(InsName, sNul, sSpace)
		sNul = vbNullString
		sSpace = vbNullString
		BlockCount = BlockCount + 1
		NewRecord = InsName & Mkl(BlockCount)
		AddBlockRet = 61
		GoTo AddNewBlock
AddNewBlock_Ret61:
		BlockNm = BlkPrefix & VB6.Format(BlockCount, "")
		' UseExtents makes EndBlock widen the current block's range by the header extents.
		UseExtents = 1
		GoTo CheckSkip
FoundInsert:
		BlkNum = FoundRec
		BlockNm = BlkPrefix & VB6.Format(BlkNum, "")
		GoTo CheckSkip

CheckClasses:
		If sValue = "CLASSES" Or sValue = "OBJECTS" Then
			' Both sections are discarded through DrawClose until their ENDSEC.
			DrawClose = 1
		End If
		GoTo CheckSkip

CheckCodes:
		' Code 40 right after $DIMTXT, $DIMSCALE or $DIMTSZ only clears DimVarOn, so that value is
		' kept neither as a width nor as a radius.
		If GrCode = 40 And DimVarOn = 1 Then
			DimVarOn = 0
		ElseIf GrCode = 40 And DimVarOn = 2 Then
			DimVarOn = 0
		ElseIf GrCode = 40 And DimVarOn = 3 Then
			DimVarOn = 0
		ElseIf GrCode = 40 And ACadPline = 1 Then
			StartWidth = GrValue
		ElseIf GrCode = 41 And ACadPline = 1 Then
			EndWidth = GrValue
		ElseIf GrCode = 62 Then
			If InLayer = 2 Then
				LayerCount = LayerCount + 1
				If LayerCount > MaxTextStyles Then LayerCount = MaxTextStyles
				dejikena(LayerName)
				mikra(LayerName)
				' Stored as the colour number's text followed by the tag; colour 3 on layer walls
				' is kept as " 3[walls]", which the code-8 handler splits at the bracket.
				LayerColors(LayerCount) = Str(GrValue) & "[" & LayerName & "]"
			Else
				ColorVal = GrValue
				ColorDxf(ColorVal, ColorInt)
			End If
		ElseIf GrCode = 6 And ACadLineOn = 1 And maxStyle <> 0 Then
			dejikena(sValue)
			mikra(sValue)
			For iLtype = 1 To maxStyle
				' Every matching name sets the style, so with duplicate names the last match wins.
				If LtypeN(iLtype) = sValue Then prgSxd.SetStyle(iLtype)
			Next iLtype
		ElseIf GrCode = 7 And ACadText = 1 Then
			TextSt = sValue
		ElseIf GrCode = 8 And InEntities = 1 Then
			' The layer decides GoodLayer only in ENTITIES; inside block definitions GoodLayer
			' keeps its last value.
			GoodLayer = 1
			dejikena(sValue)
			mikra(sValue)
			LayerTag = "[" & sValue & "]"
			If LayerW <> vbNullString Then
				LayerPos = modUpgradeFunctions.InStr(LayerW, LayerTag)
				' With a filter list, an entity whose [layer] tag is missing from it gets
				' GoodLayer 0, and ObjRecord discards its records.
				If LayerPos = 0 Then GoodLayer = 0
			End If
			If GoodLayer = 1 Then
				For iLayer = 1 To LayerCount
					ColorPos = modUpgradeFunctions.InStr(LayerColors(iLayer), LayerTag)
					' ColorPos above 1 requires a colour number before the tag; every matching
					' entry applies, so the last one wins.
					If ColorPos > 1 Then
						ColorVal = Val(Mid(LayerColors(iLayer), 1, ColorPos - 1))
						ColorDxf(ColorVal, ColorInt)
					End If
				Next iLayer
			End If
		ElseIf GrCode = 9 Then
			' Seven header variables are tracked. Once all have been counted and another $
			' variable appears, CheckSkip skips pairs until code 0 or the ENDSEC value, ending
			' header parsing early.
			HeaderVarMax = 7
			If sValue = "$DIMTXT" Then
				DimVarOn = 1
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$DIMSCALE" Then
				DimVarOn = 2
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$DIMTSZ" Then
				DimVarOn = 3
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$EXTMIN" Then
				ExtMinOn = 1
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$EXTMAX" Then
				ExtMaxOn = 1
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$INSBASE" Then
				InsBaseOn = 1
				HeaderVarCount = HeaderVarCount + 1
			ElseIf sValue = "$ACADVER" Then
				AcadVerOn = 1
				HeaderVarCount = HeaderVarCount + 1
			ElseIf HeaderVarCount = HeaderVarMax And Mid(sValue, 1, 1) = "$" Then
				'Ola ta header pou xreiazontai diavasthkan, pame sto ENDSEC
				SkipCode = 0
				SkipValue = "ENDSEC"
			End If
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 12 Then
			' Codes 11/21/31, 12/22/32 and 13/23/33 fill the f points for SOLID corners or for a
			' DIMENSION, where code 12 also sets UsePoint for CheckInsert.
			If Dim1On = 1 Then
				UsePoint = 1
			End If
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, fx2)
			' Each X code resets Y and Z to DefZ, so a point given in two dimensions keeps zero
			' for the missing coordinate.
			fy2 = DefZ
			fz2 = DefZ
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 22 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, fy2)
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 32 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, fz2)
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 11 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, fx1)
			fy1 = DefZ
			fz1 = DefZ
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 21 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, fy1)
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 31 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, fz1)
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 13 Then
			' Code 13 marks a SOLID, TRACE or 3DFACE as four-cornered.
			If ACadSolid = 1 Then
				Face4On = 1
			End If
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, fx3)
			fy3 = DefZ
			fz3 = DefZ
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 23 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, fy3)
		ElseIf (Dim1On = 1 Or ACadSolid = 1) And GrCode = 33 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, fz3)
		ElseIf GrCode = 14 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, p14x)
			p14y = DefZ
			p14z = DefZ
		ElseIf GrCode = 24 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, p14y)
		ElseIf GrCode = 34 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, p14z)
		ElseIf GrCode = 10 And ACadLWPline = 1 Or GrCode = 11 And ACadMline = 1 Then
			' For LWPOLYLINE (code 10) and MLINE (code 11), each X opens a new vertex slot and
			' grows the arrays past VertMax; the Y and Z codes that follow fill that same slot.
			PointGiven = 1
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, gx0)
			gy0 = DefZ
			gz0 = DefZ
			VertCount = VertCount + 1
			If VertCount > VertMax Then
				ReDim Preserve VertX(VertCount), VertY(VertCount), VertZ(VertCount)
			End If
			VertX(VertCount) = gx0
			VertY(VertCount) = gy0
			VertZ(VertCount) = gz0
		ElseIf GrCode = 20 And ACadLWPline = 1 Or GrCode = 21 And ACadMline = 1 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, gy0)
			VertY(VertCount) = gy0
		ElseIf GrCode = 30 And ACadLWPline = 1 Or GrCode = 31 And ACadMline = 1 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, gz0)
			VertZ(VertCount) = gz0
		ElseIf GrCode = 10 Then
			' Generic points: code 10 is the first point of most entities and the one that makes
			' an INSERT drawable; code 11 is the second point, such as a LINE's end.
			PointGiven = 1
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, gx0)
			gy0 = DefZ
			gz0 = DefZ
		ElseIf GrCode = 20 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, gy0)
		ElseIf GrCode = 30 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, gz0)
		ElseIf GrCode = 11 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseX, gx1)
			gy1 = DefZ
			gz1 = DefZ
		ElseIf GrCode = 21 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseY, gy1)
		ElseIf GrCode = 31 Then
			getvalue(InBlock, InEntities, InsBaseOn, GrValue, BaseZ, gz1)
		ElseIf GrCode = 40 Then
			' Code 40 is the radius for CIRCLE and ARC and the height for TEXT, all read from
			' Radius.
			Radius = GrValue
		ElseIf GrCode = 41 And ACadMtext = 0 Then
			ScaleX = GrValue
		ElseIf GrCode = 42 And ACadPline = 1 Then
			' Inside a POLYLINE code 42 is a vertex bulge; elsewhere, outside MTEXT, it is taken
			' as ScaleY.
			Bulge = GrValue
		ElseIf GrCode = 42 And ACadMtext = 0 Then
			ScaleY = GrValue
		ElseIf GrCode = 43 And ACadMtext = 0 Then
		ElseIf GrCode = 50 Then
			Angle50 = GrValue
		ElseIf GrCode = 51 Then
			Angle51 = GrValue
		ElseIf GrCode = 52 Then
		ElseIf GrCode = 70 And (ACadPline = 1 And PolyVerts = 0 Or ACadLWPline = 1) Then
			' Bit 1 of the flags marks a closed polyline; for POLYLINE only the header's flags
			' count, since PolyVerts is 0 until the first VERTEX.
			If (GrValue And 1) <> 0 Then PolyClosed = 1
		ElseIf GrCode = 72 And ACadText = 1 Then
		ElseIf GrCode = 90 And ACadLWPline = 1 Then
			VertMax = CInt(Int(GrValue))
			' A count of 0 or less, or one larger than the file's length, is replaced by 4; code
			' 10 still grows the arrays if more vertices come.
			If VertMax <= 0 Or VertMax > LOF(DxfFile) Then VertMax = 4
			ReDim VertX(VertMax), VertY(VertMax), VertZ(VertMax)
		ElseIf GrCode = 72 And ACadMline = 1 Then
			VertMax = CInt(Int(GrValue))
			If VertMax <= 0 Or VertMax > LOF(DxfFile) Then VertMax = 4
			ReDim VertX(VertMax), VertY(VertMax), VertZ(VertMax)
		ElseIf GrCode = 38 And ACadLWPline = 1 Then
			ElevationLwPolyline = GrValue
		End If

' While a skip target is pending, TwoRecs reads further pairs without processing them. For
' SkipBoth it stops at a code equal to SkipCode or a value equal to SkipValue; the target is then
' cleared.
CheckSkip:
		If SkipCode <> -1 And SkipValue <> vbNullString Then GoTo SkipBoth
		If SkipCode <> -1 Then GoTo SkipCodeOnly
		If SkipValue <> vbNullString Then GoTo SkipValueOnly
		GoTo NextPair
SkipBoth:
		If FnVal(sCode) <> SkipCode And sValue <> SkipValue Then
			TwoRecsRet = 64
			GoTo TwoRecs
		End If
		SkipCode = -1
		SkipValue = vbNullString
		GoTo NextPair
SkipCodeOnly:
		If FnVal(sCode) <> SkipCode Then
			TwoRecsRet = 65
			GoTo TwoRecs
		End If
		SkipCode = -1
		GoTo NextPair
SkipValueOnly:
		If sValue <> SkipValue Then
			TwoRecsRet = 66
			GoTo TwoRecs
		End If
		SkipValue = vbNullString
NextPair:
		If endfil = 0 Then GoTo ReadNext

		' After the last pair the files are closed, the names file deleted and the module tables
		' emptied, so the next call reloads swap groups and line types.
		LibFileIO.FileClose(DxfFile)
		InsName = vbNullString
		FileDxbP = vbNullString
		ObjectStr = vbNullString
		TextSt = vbNullString
		HeaderName = vbNullString
		If BlkNamesOpen = 1 Then
			LibFileIO.FileClose(BlkNamesFile)
			BlkNamesOpen = 0
		End If

		DeleteFile(FileDxbH)

		If maxswp <> 0 Then
			Erase SwpStr
			maxswp = 0
		End If

		If maxStyle <> 0 Then Erase LtypeN

		Erase StyleNames
		Erase StyleFonts
		Erase LayerColors

		Erase gwd
		Exit Function

' Writes the ObjPos - 1 bytes held in dwb to the block file and empties the buffer; ObjPos is left
' at 0.
ErDw1:
		If ObjPos > 1 Then
			FBytes = Fni(ObjPos - 1)
			Ap1 = 1
			PrintArrayStream(BlkHandle, TfPosit, dwb, Ap1, FBytes)
		End If
		Erasedwb1(dwb, dwbSize)
		ObjPos = 0
		If ErDw1Ret = 36 Then GoTo ErDw1_Ret36
		MsgBox("ErDw1_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Puts a non-zero code-50 rotation into gwd, then continues to PutMatrix1 for the scale.
PutMatrix:
		MatOn = 0
		If FnzeroM(Angle50) <> 1 Then
			PutAngle2Matrix(gwd, Angle50)
			MatOn = 1
		End If
		Matrix1Ret = 68
		GoTo PutMatrix1
PutMatrix1_Ret68:
		If MatrixRet = 31 Then GoTo PutMatrix_Ret31
		MsgBox("PutMatrix_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

PutMatrix1:
		' Scale applies only when Fnzero does not report ScaleX - 1 or ScaleY - 1 as zero; gwd
		' times a diagonal scale matrix then replaces gwd through MATputres.
		If Fnzero(ScaleX - 1) <> 1 Or Fnzero(ScaleY - 1) <> 1 Then
			ReDim ScaleMat(3, 3)
			MATidn(ScaleMat)
			ScaleMat(1, 1) = ScaleX
			ScaleMat(2, 2) = ScaleY
			MatRes = 0
			MATmul(gwd, ScaleMat, MatRes)
			MATputres(gwd, MatRes)
			Erase ScaleMat
			MatOn = 1
		End If
		Select Case Matrix1Ret
			Case 28
				GoTo PutMatrix1_Ret28
			Case 68
				GoTo PutMatrix1_Ret68
		End Select
		MsgBox("PutMatrix1_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Appends NewRecord as the next 300-byte record, opening the names file in binary mode on first
' use; record n starts at byte (n - 1) * 300 + 1, so record 3 starts at 601.
AddNewBlock:
		If NewRecord <> vbNullString Then
			If BlkNamesOpen = 0 Then
				FileFree(BlkNamesFile)
				FileOpen(BlkNamesFile, FileDxbH, OpenMode.Binary)
				FileDxbP = New String(CChar(LibMath.Chr(0)), itotalSim)
				BlkNamesOpen = 1
			End If
			FileDxbP = New String(CChar(LibMath.Chr(0)), itotalSim)
			BlkNamesRecs = BlkNamesRecs + 1
			FileDxbP = LSet(NewRecord, Len(FileDxbP))
			FilePut(BlkNamesFile, FileDxbP, (BlkNamesRecs - 1) * itotalSim + 1)
			NewRecord = vbNullString
		End If
		Select Case AddBlockRet
			Case 59
				GoTo CheckSkip
			Case 61
				GoTo AddNewBlock_Ret61
		End Select
		MsgBox("AddNewBlock_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Looks SearchName up in the name records, in the open file or else, when FnExist returns 0, by
' opening it from disk. FoundPos stays 0 when nothing matches; on a match FoundRec holds the
' stored number.
FindBlock:
		FoundRec = 0
		FoundPos = 0
		If SearchName = vbNullString Then GoTo FindBlockEnd
		sNul = LibMath.Chr(0)
		sSpace = LibMath.Chr(32)
		AllagiCha(SearchName, sNul, sSpace)
		sNul = vbNullString
		sSpace = vbNullString
		If BlkNamesOpen <> 1 Then GoTo FindInFile
		RecCount = BlkNamesRecs
		SearchRet = 69
		GoTo SearchRecs
SearchRecs_Ret69:
		If FoundPos = 0 Then GoTo FindBlockEnd
		Select Case FindRet
			Case 57
				GoTo FindBlock_Ret57
			Case 60
				GoTo FindBlock_Ret60
		End Select
		MsgBox("FindBlock_Ret error at InsertDXF", MsgBoxStyle.OkOnly)
		GoTo FindBlockEnd
FindInFile:
		If FnExist(FileDxbH) <> 0 Then GoTo FindBlockEnd
		FileFree(BlkNamesFile)
		FileOpen(BlkNamesFile, FileDxbH, OpenMode.Binary)
		FileDxbP = New String(CChar(LibMath.Chr(0)), itotalSim)
		' The record count comes from the file length: a 900-byte file holds 3 records.
		RecCount = CInt(LOF(BlkNamesFile) / itotalSim)
		SearchRet = 70
		GoTo SearchRecs
SearchRecs_Ret70:
		LibFileIO.FileClose(BlkNamesFile)
		If FoundPos <> 0 Then
			Select Case FindRet
				Case 57
					GoTo FindBlock_Ret57
				Case 60
					GoTo FindBlock_Ret60
			End Select
			MsgBox("FindBlock_Ret error at InsertDXF", MsgBoxStyle.OkOnly)
		End If
FindBlockEnd:
		Select Case FindRet
			Case 57
				GoTo FindBlock_Ret57
			Case 60
				GoTo FindBlock_Ret60
		End Select
		MsgBox("FindBlock_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

SearchRecs:
		If RecCount <> 0 Then
			For iRec = 1 To RecCount
				FileDxbP = New String(CChar(LibMath.Chr(0)), itotalSim)
				FileGet(BlkNamesFile, FileDxbP, (iRec - 1) * itotalSim + 1)
				' SearchName includes its brackets, so [A] is not found inside [AB]. The number is
				' read from the four bytes after the name's length, since each record begins with
				' its bracketed name.
				FoundPos = modUpgradeFunctions.InStr(FileDxbP, SearchName)
				If FoundPos <> 0 Then
					RecStr = FileDxbP
					FoundRec = cvl(Mid(RecStr, Len(SearchName) + 1, 4))
					RecStr = vbNullString
					Select Case SearchRet
						Case 69
							GoTo SearchRecs_Ret69
						Case 70
							GoTo SearchRecs_Ret70
					End Select
					MsgBox("SearchRecs_Ret error at InsertDXF", MsgBoxStyle.OkOnly)
				End If
			Next iRec
		End If
		Select Case SearchRet
			Case 69
				GoTo SearchRecs_Ret69
			Case 70
				GoTo SearchRecs_Ret70
		End Select
		MsgBox("SearchRecs_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Reads and discards one code/value pair, keeping only the normalized text for the skip test.
TwoRecs:
		getdxfg(sRawDummy, sCode, DxfFile, endfil)
		If endfil = 0 Then getdxfg(sRawDummy, sValue, DxfFile, endfil)
		Select Case TwoRecsRet
			Case 64
				GoTo SkipBoth
			Case 65
				GoTo SkipCodeOnly
			Case 66
				GoTo SkipValueOnly
		End Select
		MsgBox("TwoRecs_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Clears every per-entity point, angle and flag and sets both scales to 1. The POLYLINE state
' (ACadPline, PolyVerts, widths, bulges) is left alone and cleared where a polyline starts or
' ends.
ResetValue:
		gx0 = 0
		gy0 = 0
		gz0 = 0
		gx1 = 0
		gy1 = 0
		gz1 = 0
		Radius = 0
		fx2 = 0
		fy2 = 0
		fz2 = 0
		fx1 = 0
		fy1 = 0
		fz1 = 0
		fx3 = 0
		fy3 = 0
		fz3 = 0
		Face4On = 0
		ScaleX = 1
		ScaleY = 1
		Angle50 = 0
		Angle51 = 0
		ACadPoint = 0
		ACadLineOn = 0
		ACadCircle = 0
		ACadArc = 0
		InsertBlockOn = 0
		ACadText = 0
		Dim1On = 0
		ACadSolid = 0
		ACad3DFace = 0
		InLayer = 0
		LayerName = vbNullString
		ACadMtext = 0
		p14x = 0
		p14y = 0
		p14z = 0
		ACadLWPline = 0
		VertCount = 0
		ElevationLwPolyline = 0
		ACadMline = 0
		PointGiven = 0
		Select Case ResetRet
			Case 2
				GoTo NextPair
			Case 35
				GoTo CheckSkip
			Case 37
				GoTo ResetValue_Ret37
			Case 38
				GoTo ResetValue_Ret38
			Case 39
				GoTo ResetValue_Ret39
			Case 40
				GoTo ResetValue_Ret40
			Case 41
				GoTo ResetValue_Ret41
			Case 42
				GoTo ResetValue_Ret42
			Case 43
				GoTo ResetValue_Ret43
			Case 44
				GoTo ResetValue_Ret44
			Case 45
				GoTo ResetValue_Ret45
			Case 46
				GoTo ResetValue_Ret46
			Case 50
				GoTo ResetValue_Ret50
			Case 52, 53, 54
				GoTo CheckSkip
			Case 55
				GoTo ResetValue_Ret55
		End Select
		MsgBox("ResetValue_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

AddTojo:
		'Tojo apo bulge
		If sx0 = sx1 And sy0 = sy1 Then
			' A segment whose ends coincide returns at once without adding anything.
			Select Case AddTojoRet
				Case 27
					GoTo AddTojo_Ret27
				Case 48
					GoTo AddTojo_Ret48
			End Select
			MsgBox("AddTojo_Ret error at InsertDXF", MsgBoxStyle.OkOnly)
		End If
		' The sagitta is the bulge times half the chord, the DXF bulge relation; the two points at
		' that distance on either side of the chord's midpoint are the candidates for the arc's
		' middle.
		prgSxd1.LineCenter(sx0, sy0, sx1, sy1, midX, midY)
		prgSxd1.Distance(sx0, sy0, midX, midY, HalfLen)
		Sagitta = PrevBulge * HalfLen
		' Example: from (0,0) to (2,0) with bulge 1, the midpoint is (1,0) and midY - sy0 is 0, so
		' SegAng is 90. Half chord and sagitta are 1, giving candidates (1,-1) and (1,1), the
		' middles of the two half circles.
		If Fnzero(midY - sy0) = 1 Then
			SegAng = 90
		Else
			SegAng = FnArcTan((midX - sx0) / (midY - sy0))
		End If
		LeftX = midX + Sagitta * FnSin(SegAng + 90)
		LeftY = midY + Sagitta * FnCos(SegAng + 90)
		RightX = midX + Sagitta * FnSin(SegAng - 90)
		RightY = midY + Sagitta * FnCos(SegAng - 90)
		prgSxd1.FindRealAngle(sx1, sy1, sx0, sy0, EndAng)
		prgSxd1.FindRealAngle(LeftX, LeftY, sx0, sy0, LeftAng)
		prgSxd1.FindRealAngle(RightX, RightY, sx0, sy0, RightAng)
		MidPtX = LeftX
		MidPtY = LeftY
		' The bulge's sign, compared with the FindRealAngle directions seen from the start point,
		' decides whether the right candidate replaces the left one as the arc's middle.
		BulgeSign = Math.Sign(PrevBulge)
		If BulgeSign = 1 And RightAng < EndAng Or BulgeSign = -1 And LeftAng < EndAng Then
			MidPtX = RightX
			MidPtY = RightY
		End If
		prgSxd1.CircleFromThreePoints(sx0, sy0, sx1, sy1, MidPtX, MidPtY, ArcCx, ArcCy, ArcR, ArcOk)
		If ArcOk = 1 Then
			ArcZ = gz0
			MidPtZ = gz0
			okadd = -2
			' When MakeArc3Points reports okadd 1, the bounds are widened through the start,
			' middle and end points.
			prgSxd1.MakeArc3Points(ArcCx, ArcCy, ArcZ, ArcR, sx0, sy0, sx1, sy1, MidPtX, MidPtY, ArcSegs, polyStr, okadd, atr)
			If okadd = 1 Then
				LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, sx0, sy0, sz0, MidPtX, MidPtY, MidPtZ)
				LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, MidPtX, MidPtY, MidPtZ, sx1, sy1, sz1)
			End If
		End If
		Select Case AddTojoRet
			Case 27
				GoTo AddTojo_Ret27
			Case 48
				GoTo AddTojo_Ret48
		End Select
		MsgBox("AddTojo_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' Restores colour, style and width to atr, 1 and 0 before control returns to the caller's label.
SetDefPallete:
		prgSxd.SetColorStyleWidth(atr, 1, 0)
		Select Case PalleteRet
			Case 1
				GoTo SetDefPallete_Ret1
			Case 4, 11, 17, 19, 21, 24, 30, 34
				GoTo CheckEntity
			Case 33
				GoTo SetDefPallete_Ret33
			Case 51
				GoTo CheckSkip
		End Select
		MsgBox("SetDefPallete_Ret error at InsertDXF", MsgBoxStyle.OkOnly)

' An error marks the result False and resumes after the failing statement, so parsing continues.
ErrorHandler:
		InsertDXF = False
		Resume Next
	End Function

	''' <summary>
	''' Adds one segment to polyStr and widens the bounds, skipping segments whose ends match in X
	''' and Y. When AddInPolyline returns okadd1 0, the full polyline is written through PutPolyline
	''' and the same segment is added again to the emptied polyStr.
	''' </summary>
	Private Sub AddpolyStr(ByRef bminx As Single, ByRef bmaxx As Single, ByRef bminy As Single, ByRef bmaxy As Single, ByRef bminz As Single, ByRef bmaxz As Single, ByRef gx0 As Single, ByRef gy0 As Single, ByRef gz0 As Single, ByRef gx1 As Single, ByRef gy1 As Single, ByRef gz1 As Single, ByRef polyStr As String, ByRef ukind As Short, ByRef goodlay As Short, ByRef objpoi1 As Single, ByRef maxbts1 As Single, ByRef dwb1() As Short, ByRef dwbDiast As Short, ByRef fbytes As Short, ByRef ap1 As Short, ByRef bhndl As Short, ByRef TfPosit As Single, ByRef okadd1 As Short)
		If Not (gx0 = gx1 And gy0 = gy1) Then
			LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, gx1, gy1, gz1)
			prgSxd1.AddInPolyline(polyStr, gx0, gy0, gz0, gx1, gy1, gz1, okadd1)
			If okadd1 = 0 Then
				'H polyline gemise, grafetai kai ksekinaei nea
				PutPolyline(polyStr, ukind, goodlay, objpoi1, maxbts1, dwb1, dwbDiast, fbytes, ap1, bhndl, TfPosit)
				AddpolyStr(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, gx1, gy1, gz1, polyStr, ukind, goodlay, objpoi1, maxbts1, dwb1, dwbDiast, fbytes, ap1, bhndl, TfPosit, okadd1)
			End If
		End If
	End Sub

	''' <summary>
	''' Files ObjectStr into the buffer at objpoi1 and advances it by objbytes. When the record
	''' would run past maxbts1, the objpoi1 - 1 bytes already held are flushed, the buffer cleared
	''' and the record filed from position 1. Example: objpoi1 59990 with 20 bytes ends at 60009
	''' &gt; 60000, so 59989 bytes are flushed first.
	''' </summary>
	Private Sub ObjRecord(ByRef goodlay As Short, ByRef objpoi1 As Single, ByRef maxbts1 As Single, ByRef dwb1() As Short, ByRef dwbDiast As Short, ByRef fbytes As Short, ByRef ap1 As Short, ByRef bhndl As Short, ByRef TfPosit As Single)
		' On a filtered-out layer the pending record is dropped.
		If goodlay = 0 Then
			objbytes = 0
			ObjectStr = vbNullString
			Exit Sub
		End If

		If objpoi1 + objbytes - 1 <= maxbts1 Then
			If objpoi1 = 0 Then
				Erasedwb1(dwb1, dwbDiast)
			End If
			StoArrString(dwb1, objpoi1, objbytes, ObjectStr)
			objpoi1 = objpoi1 + objbytes
			ObjectStr = vbNullString
			Exit Sub
		End If

		fbytes = Fni(objpoi1 - 1)
		ap1 = 1
		PrintArrayStream(bhndl, TfPosit, dwb1, ap1, fbytes)
		Erasedwb1(dwb1, dwbDiast)
		objpoi1 = 1
		ObjRecord(goodlay, objpoi1, maxbts1, dwb1, dwbDiast, fbytes, ap1, bhndl, TfPosit)
	End Sub

	''' <summary>
	''' Replaces dwb1 with a fresh zeroed array of cells 0 to dwbDiast.
	''' </summary>
	Private Sub Erasedwb1(ByRef dwb1() As Short, ByRef dwbDiast As Short)
		Erase dwb1
		ReDim dwb1(dwbDiast)
	End Sub

	''' <summary>
	''' Draws polyStr, if any, as one polyline, files its record and empties polyStr for the next
	''' one.
	''' </summary>
	Private Sub PutPolyline(ByRef polyStr As String, ByRef ukind As Short, ByRef goodlay As Short, ByRef objpoi1 As Single, ByRef maxbts1 As Single, ByRef dwb1() As Short, ByRef dwbDiast As Short, ByRef fbytes As Short, ByRef ap1 As Short, ByRef bhndl As Short, ByRef TfPosit As Single)
		If polyStr <> vbNullString Then
			ukind = 0
			prgSxd1.NewDrawPolyLine(ukind, polyStr)
			polyStr = vbNullString
			ObjRecord(goodlay, objpoi1, maxbts1, dwb1, dwbDiast, fbytes, ap1, bhndl, TfPosit)
		End If
	End Sub

	''' <summary>
	''' Folds the DXF colour number into 0 to 15 with Mod 16 and makes it the current colour; 21
	''' becomes 5. sMyClr is changed for the caller too.
	''' </summary>
	Private Sub ColorDxf(ByRef sMyClr As Single, ByRef iCl As Short)
		sMyClr = sMyClr Mod 16
		iCl = CShort(sMyClr)
		prgSxd.SetColor(iCl)
	End Sub

	''' <summary>
	''' Widens the six bounds by both end points, one axis at a time through prgSxd1.findmaxmin.
	''' </summary>
	Public Sub LineMinMaxXYZ(ByRef dminx As Single, ByRef dmaxx As Single, ByRef dminy As Single, ByRef dmaxy As Single, ByRef dminz As Single, ByRef dmaxz As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
		prgSxd1.findmaxmin(x1, dmaxx, dminx)
		prgSxd1.findmaxmin(y1, dmaxy, dminy)
		prgSxd1.findmaxmin(z1, dmaxz, dminz)
		prgSxd1.findmaxmin(x2, dmaxx, dminx)
		prgSxd1.findmaxmin(y2, dmaxy, dminy)
		prgSxd1.findmaxmin(z2, dmaxz, dminz)
	End Sub

	''' <summary>
	''' Writes the cosine and sine of angleX into entries (1,1), (1,2), (2,1) and (2,2) and leaves
	''' the rest of mat2 untouched, so InsertDXF resets gwd with MATidn before calling it.
	''' </summary>
	Public Sub PutAngle2Matrix(ByRef mat2(,) As Single, ByRef angleX As Single)
		mat2(1, 1) = FnCos(angleX)
		mat2(2, 2) = FnCos(angleX)
		mat2(2, 1) = -FnSin(angleX)
		mat2(1, 2) = FnSin(angleX)
	End Sub

	''' <summary>
	''' Builds a block file's path in DxfDir, the folder set by the last InsertDXF call, by
	''' appending .BLK to the block name.
	''' </summary>
	Public Sub GiveMeBlockfile(ByRef sxdfl As String, ByRef fl As String)
		fl = DxfDir & sxdfl & ".BLK"
	End Sub

	''' <summary>
	''' Replaces [ and ] in a block name with spaces, so the name can be wrapped in brackets for the
	''' name records without clashing.
	''' </summary>
	Public Sub BgalePar(ByRef blockname As String)
		Dim sApo, sSe As String
		On Error Resume Next
		sApo = "["
		sSe = " "
		AllagiCha(blockname, sApo, sSe)
		sApo = "]"
		sSe = " "
		AllagiCha(blockname, sApo, sSe)
		sApo = vbNullString
		sSe = vbNullString
	End Sub

	''' <summary>
	''' Returns the coordinate in x1. Inside a BLOCK definition (block flag on, entities flag off)
	''' or while $INSBASE is read, the value is kept as is; otherwise BaX is added. Example: BaX 90
	''' and value 10 give 100 in ENTITIES but 10 inside a block.
	''' </summary>
	Public Sub getvalue(ByRef blockOn As Short, ByRef entitiesOn As Short, ByRef inbaseOn As Short, ByRef vb2 As Single, ByRef BaX As Single, ByRef x1 As Single)
		If blockOn = 1 And entitiesOn = 0 Or inbaseOn = 1 Then
			x1 = vb2
			Exit Sub
		End If
		x1 = vb2 + BaX
	End Sub

	Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
	End Sub

	Public Function inkey() As String
	End Function

End Module
End Namespace

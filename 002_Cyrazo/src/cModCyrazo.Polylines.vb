' Collects polyline segments in the shared PolyDataXYZ buffer and draws them, writes arc records
' into an object string, and handles several text and file helpers. For polylines,
' PushPolyLineVertices is called with iPolyCnt starting at 1 to fill the buffer and CurPolyLine.
' ShowPolylineByStyle then calls IsContPolyline, which may turn segments around in place, draws
' them, and clears the buffer. For labels, ChangeBlockLabel reads a bracketed label through
' GetFileLabel and GiveMeLabel, asks the user for a new one, and writes it back with SetFileLabel.
' The other routines parse "@F:" and "@E:" text prefixes, rasterise a metafile, and support
' selection and drag boxes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO

Partial Friend Class cModCyrazo

	''' <summary>
	''' Writes one arc record. After BeginObjpoints it writes three point pairs: the first pair, the
	''' second pair, then the first pair again. A 4x4 transform follows, which is the identity
	''' unless mat is passed, and then the properties. Chr(telch) is appended only when properties
	''' are on.
	''' </summary>
	Public Sub NearWriteSxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single, ByRef telch As Short, ByRef sObjStr As cAddString, ByRef BLKlen As Short, ByRef sProperties() As String, Optional ByVal mat(,) As Single = Nothing) 'UPGRADE_WARNING: Arrays in parameter 'sProperties' may need to be declared with an explicit bound. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="92AFA7C3-DA73-4645-8DAA-8483B4BD5F24"'
		Dim AVec4(,) As Single
		Dim ACodAlik2, AOpCodAlik As Short
		ACodAlik2 = 5
		BeginObjpoints(sObjStr, ACodAlik2)
		prgGlobals.oModSxd1(avIndex).WriteLinesPoints(x1, y1, z1, x2, y2, z2)
		prgGlobals.oModSxd1(avIndex).WriteLinesPoints(xc1, yc1, zc1, xr1, yr1, zr1)
		prgGlobals.oModSxd1(avIndex).WriteLinesPoints(x1, y1, z1, x2, y2, z2)
		' Bounds 0..3 give a 4x4 array.
		ReDim AVec4(3, 3)
		LibMath.MATidn(AVec4)
		' An ellipse with a matrix of its own (its axes turned) keeps it.
		If Not mat Is Nothing Then AVec4 = mat.Clone()
		AOpCodAlik = 0
		' The second argument is 0 when no matrix is passed and 1 when one is, so the record notes
		' whether AVec4 is a real transform.
		sObjStr.AddString(sBinaryTrans(AOpCodAlik, If(mat Is Nothing, 0S, 1S), telch, AVec4, Space(8)))
		prgSxd4.SetProperties(sObjStr, sProperties, avIndex)
		If prgGlobals.oDim(avIndex).Properties_On Then sObjStr.AddString(Chr(telch))
		Erase AVec4

	End Sub

	''' <summary>
	''' Column 0 of PolyDataXYZ is unused. Rows 1-3 hold a segment's start and rows 4-6 its end. On
	''' any runtime error the failing statement is skipped and the routine goes on.
	''' </summary>
	Public Sub PushPolyLineVertices(ByRef iPolyCnt As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef atr As Short, ByRef pax As Short, ByRef iDrawStyle As Short)

		On Error GoTo efiasd1
		' Index 1 starts a new polyline: it resets the stored attributes and the count, and
		' allocates 500 columns.
		If iPolyCnt = 1 Then
			CurPolyLineAtr = atr
			CurPolyLinePax = pax
			CurPolyLineStyle = iDrawStyle
			CurPolyLine = 0
			ReDim PolyDataXYZ(6, 500)
		End If
		' Grows the buffer to exactly iPolyCnt, so past column 500 every push does its own ReDim
		' Preserve.
		If iPolyCnt > UBound(PolyDataXYZ, 2) Then ReDim Preserve PolyDataXYZ(6, iPolyCnt)

		PolyDataXYZ(1, iPolyCnt) = x1
		PolyDataXYZ(2, iPolyCnt) = y1
		PolyDataXYZ(3, iPolyCnt) = z1
		PolyDataXYZ(4, iPolyCnt) = x2
		PolyDataXYZ(5, iPolyCnt) = y2
		PolyDataXYZ(6, iPolyCnt) = z2

		CurPolyLine = iPolyCnt


		Exit Sub

efiasd1: 
		Resume Next
	End Sub

	Public Sub ShowPolylineByStyle(ByRef BakRnd As Short)

		Dim outterPoints(,) As Single
		Dim dScale As Single
		Dim telch As Short
		Dim iiol As Short
		Dim atr As Short
		Dim pax As Short
		Dim visflag As Short
		Dim i As Short
		' Trims the buffer to the last pushed column before the count is checked.
		ReDim Preserve PolyDataXYZ(6, CurPolyLine)

		If CurPolyLine = 0 Then Exit Sub

		' Must run before the vertex copy below, because IsContPolyline turns segments around so
		' that each start meets the previous end.
		Dim BCountinouosPolyline As Boolean = IsContPolyline()

		atr = CurPolyLineAtr
		pax = CurPolyLinePax
		visflag = CurPolyLineStyle

		' Disconnected runs and complex line styles are drawn one segment at a time, and
		' zero-length segments are skipped.
		If Not BCountinouosPolyline Or prgGlobals.oProp(avIndex).IsComplexLineStyle(visflag) Then

			For i = 1 To CurPolyLine

				If Not LibMath.fSamePoint(PolyDataXYZ(1, i), PolyDataXYZ(2, i), PolyDataXYZ(4, i), PolyDataXYZ(5, i)) Then prgGlobals.oModSxd(avIndex).SxdLineEx(PolyDataXYZ(1, i), PolyDataXYZ(2, i), PolyDataXYZ(4, i), PolyDataXYZ(5, i), atr, pax, visflag)

			Next i

		Else

			' Holds n+1 vertices: the start of each segment, then the end of the last one. For
			' example, 3 segments fill xx(1..4). Index 0 is unused and z is dropped.
			Dim xx(CurPolyLine + 1) As Single, yy(CurPolyLine + 1) As Single
			For i = 1 To CurPolyLine
				xx(i) = PolyDataXYZ(1, i)
				yy(i) = PolyDataXYZ(2, i)
			Next i

			xx(CurPolyLine + 1) = PolyDataXYZ(4, CurPolyLine)
			yy(CurPolyLine + 1) = PolyDataXYZ(5, CurPolyLine)

			For i = 1 To CurPolyLine
				' Each segment is drawn first with BakRnd in the atr position and style 0, before
				' the styled shape is drawn over the joined path.
				If Not LibMath.fSamePoint(PolyDataXYZ(1, i), PolyDataXYZ(2, i), PolyDataXYZ(4, i), PolyDataXYZ(5, i)) Then prgGlobals.oModSxd(avIndex).SxdLineEx(PolyDataXYZ(1, i), PolyDataXYZ(2, i), PolyDataXYZ(4, i), PolyDataXYZ(5, i), BakRnd, pax, 0)
			Next i

			' Auto object snap is set to 0 only for the shape call and then restored.
			Dim oldAutoOsnp As Integer = prgGlobals.oProp(avIndex).AutoOSnap
			prgGlobals.oProp(avIndex).AutoOSnap = 0
			prgGlobals.oModSxd2(avIndex).DrawStyleShape(xx, yy, atr, pax, visflag, iiol, outterPoints, False, False)
			prgGlobals.oProp(avIndex).AutoOSnap = oldAutoOsnp
		End If

		' Empties the buffer so that the next push with index 1 starts fresh.
		CurPolyLine = 0
		Erase PolyDataXYZ

	End Sub

	''' <summary>
	''' Returns False for an empty buffer and True for a single segment. Joints are checked with
	''' exact equality and no tolerance.
	''' </summary>
	Public Function IsContPolyline() As Boolean
		Dim fok As Boolean
		Dim i As Integer
		If CurPolyLine = 0 Then Exit Function
		fok = True
		' One segment counts as continuous without any check.
		If CurPolyLine > 1 Then
			For i = 1 To CurPolyLine
				If i > 1 Then
					' There are four cases: the start meets the previous end, which is fine; the
					' starts match, so the previous segment is flipped; the end meets the previous
					' start, so both are flipped; the ends match, so the current one is flipped.
					' For example, (0,0)->(1,0) then (2,0)->(1,0) becomes (1,0)->(2,0).
					If (PolyDataXYZ(1, i) = PolyDataXYZ(4, i - 1)) And (PolyDataXYZ(2, i) = PolyDataXYZ(5, i - 1)) And (PolyDataXYZ(3, i) = PolyDataXYZ(6, i - 1)) Then
					ElseIf (PolyDataXYZ(1, i) = PolyDataXYZ(1, i - 1)) And (PolyDataXYZ(2, i) = PolyDataXYZ(2, i - 1)) And (PolyDataXYZ(3, i) = PolyDataXYZ(3, i - 1)) Then
						Swap(PolyDataXYZ(1, i - 1), PolyDataXYZ(4, i - 1))
						Swap(PolyDataXYZ(2, i - 1), PolyDataXYZ(5, i - 1))
						Swap(PolyDataXYZ(3, i - 1), PolyDataXYZ(6, i - 1))
					ElseIf (PolyDataXYZ(4, i) = PolyDataXYZ(1, i - 1)) And (PolyDataXYZ(5, i) = PolyDataXYZ(2, i - 1)) And (PolyDataXYZ(6, i) = PolyDataXYZ(3, i - 1)) Then
						Swap(PolyDataXYZ(1, i), PolyDataXYZ(4, i))
						Swap(PolyDataXYZ(2, i), PolyDataXYZ(5, i))
						Swap(PolyDataXYZ(3, i), PolyDataXYZ(6, i))
						Swap(PolyDataXYZ(1, i - 1), PolyDataXYZ(4, i - 1))
						Swap(PolyDataXYZ(2, i - 1), PolyDataXYZ(5, i - 1))
						Swap(PolyDataXYZ(3, i - 1), PolyDataXYZ(6, i - 1))
					ElseIf (PolyDataXYZ(4, i) = PolyDataXYZ(4, i - 1)) And (PolyDataXYZ(5, i) = PolyDataXYZ(5, i - 1)) And (PolyDataXYZ(6, i) = PolyDataXYZ(6, i - 1)) Then
						Swap(PolyDataXYZ(1, i), PolyDataXYZ(4, i))
						Swap(PolyDataXYZ(2, i), PolyDataXYZ(5, i))
						Swap(PolyDataXYZ(3, i), PolyDataXYZ(6, i))
					Else
						fok = False
						Exit For
					End If
				End If
			Next
		End If
		IsContPolyline = fok
	End Function

	''' <summary>
	''' Returns False when the source file is missing, the target name is empty or a size is zero.
	''' The image is resampled to the scaled size, copied again into Bitmap1 and saved. The result
	''' is whether the BMP exists afterwards.
	''' </summary>
	Private Function WMF2BMP(ByRef WMFFilename As String, ByRef BMPFilename As String, ByRef mWidth As Integer, ByRef mHeight As Integer) As Boolean
		On Error GoTo err1
		Dim dWidth As Integer
		Dim dHeight As Integer
		Dim Bitmap1 As System.Drawing.Bitmap = Nothing
		Dim srcImage As System.Drawing.Image = Nothing

		If Not IsFile(WMFFilename) Or Len(BMPFilename) = 0 Or mWidth = 0 Or mHeight = 0 Then Exit Function

		Dim MdiForm1 As New FrmImageX

		' The value is stored as an Integer, so mWidth 1000 gives 66.6, which is kept as 67.
		dWidth = mWidth * 1.11 * 6 / 100
		dHeight = mHeight * 1.11 * 6 / 100

		MdiForm1.Picture1.SizeMode = PictureBoxSizeMode.Normal
		MdiForm1.Picture1.Width = dWidth
		MdiForm1.Picture1.Height = dHeight

		srcImage = Image.FromFile(WMFFilename)
		MdiForm1.Picture1.Image = New Bitmap(srcImage, MdiForm1.Picture1.Width, MdiForm1.Picture1.Height)

		' Removes any old output so that the IsFile check afterwards can only see the newly saved
		' file.
		DeleteFile(BMPFilename)

		Bitmap1 = New Bitmap(MdiForm1.Picture1.Image, MdiForm1.Picture1.Width, MdiForm1.Picture1.Height)
		Bitmap1.Save(BMPFilename)
		Bitmap1.Dispose()

		WMF2BMP = IsFile(BMPFilename)

' On success control also falls through to this label, so the cleanup runs on both paths.
err1:

		Console.WriteLine(Err.Description)

		If Not Bitmap1 Is Nothing Then Bitmap1.Dispose()
		If Not srcImage Is Nothing Then srcImage.Dispose()
		If Not MdiForm1.Picture1.Image Is Nothing Then MdiForm1.Picture1.Image.Dispose()
		MdiForm1.Dispose()


	End Function

	''' <summary>
	''' Counts the fields of width llnff in SelectStr. With llnff 4, a length of 8 gives 2 fields:
	''' when RangeSel is 1, AllSel becomes 1 and the whole string is parsed as a range. A length of
	''' 12 gives 3 fields: when the first field equals AllSp, AllSel becomes 2 and the last two
	''' fields are parsed. In every other case AllSel stays 0.
	''' </summary>
	Public Sub NearSel1(ByRef AllSel As Short, ByRef SelectStr As String, ByRef llnff As Short, ByRef RangeSel As Short, ByRef RangeI1 As Short, ByRef RangeR1 As Single, ByRef RangeI2 As Short, ByRef RangeR2 As Single, ByRef SelectAll As Short, ByRef mselect As Short, ByRef AllSp As String)

		Dim ActSel As Single
		AllSel = 0
		ActSel = Len(SelectStr) / llnff
		If ActSel = 2 And RangeSel = 1 Then
			AllSel = 1
			prgGlobals.oModSxd1(avIndex).FindRangeSel(SelectStr, RangeI1, RangeR1, RangeI2, RangeR2)
		ElseIf ActSel = 3 Then
			If Mid(SelectStr, 1, llnff) = AllSp Then
				AllSel = 2
				prgGlobals.oModSxd1(avIndex).FindRangeSel(Right(SelectStr, 2 * llnff), RangeI1, RangeR1, RangeI2, RangeR2)
				If SelectAll = 1 Then mselect = -1
			End If
		End If

	End Sub

	''' <summary>
	''' Zoom mode clears stauroson. When any corner has moved, the box is drawn with the old
	''' corners. If CheckOldXYm then returns relval 1, the new corners are copied into the old ones
	''' and the box is drawn again.
	''' </summary>
	Public Sub NearDragOn1(ByRef selectw As Short, ByRef zoomon As Short, ByRef stauroson As Short, ByRef oldx1m As Short, ByRef drgx1m As Short, ByRef oldy1m As Short, ByRef drgy1m As Short, ByRef oldx2m As Short, ByRef drgx2m As Short, ByRef oldy2m As Short, ByRef drgy2m As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef Stclr As Short, ByVal selecton As Short)

		Dim relval As Short
		If zoomon <> 0 Then stauroson = 0
		If oldx1m <> drgx1m Or oldy1m <> drgy1m Or oldx2m <> drgx2m Or oldy2m <> drgy2m Then
			prgGlobals.oModSxd2(avIndex).MakeDragSxdBox(selectw, oldx1m, oldy1m, oldx2m, oldy2m, xminv, yminv, xmaxv, ymaxv, Stclr, selecton, zoomon)
			CheckOldXYm(drgx1m, drgy1m, drgx2m, drgy2m, relval)
			If relval = 1 Then
				oldx1m = drgx1m
				oldy1m = drgy1m
				oldx2m = drgx2m
				oldy2m = drgy2m
				prgGlobals.oModSxd2(avIndex).MakeDragSxdBox(selectw, oldx1m, oldy1m, oldx2m, oldy2m, xminv, yminv, xmaxv, ymaxv, Stclr, selecton, zoomon)
			End If
		End If

	End Sub

	''' <summary>
	''' An optional header framed by Chr(1) carries text parameters. The function returns True only
	''' when GetApiTextParam accepts them, and lStart then points just past the header.
	''' </summary>
	Public Function GiveMeTextAsciiFile(ByRef Text As String, ByRef asciifl As String, Optional ByRef TStyle As Short = 0, Optional ByRef sFontName As String = Nothing, Optional ByRef fItalic As Boolean = False, Optional ByRef fUnderline As Boolean = False, Optional ByRef fStrikeOut As Boolean = False, Optional ByRef fBold As Boolean = False, Optional ByRef lCharSet As Integer = 0, Optional ByRef lStart As Integer = 0, Optional ByRef lFixedSizeText As Integer = 0) As Boolean
		Dim ChrTxt As Short
		Dim lpos As Integer = 0

		asciifl = Nothing

		Dim Hchar As String
		Hchar = Chr(1)

		lpos = 0

		If Mid(Text, 1, 1) = Hchar Then
			lpos = InStr(2, Text, Hchar)
			If lpos > 1 Then
				If prgSxd4.GetApiTextParam(Mid(Text, 2, lpos - 2), TStyle, sFontName, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, lFixedSizeText, avIndex) Then
					GiveMeTextAsciiFile = True
					lStart = lpos + 1
				End If
			End If
		End If

		' Points at the first character after the header, or at position 1 when there is no
		' header.
		lpos = lpos + 1
		If Mid(Text, lpos, 1) = "@" Then
			If Len(Text) > lpos + 3 And (Mid(Text, lpos + 1, 2) = "F:" Or Mid(Text, lpos + 1, 2) = "f:") Then
				' Drops the final character. For example, "@F:notes.txt" followed by a CR has
				' length 13, so Mid(4, 9) gives "notes.txt". Finding a file name resets lStart but
				' does not change the return value.
				asciifl = Mid(Text, lpos + 3, Len(Text) - (lpos + 3))
				lStart = 0
			End If
		End If

	End Function

	Public Sub GiveMeTextEXEFile(ByRef Text As String, ByRef TextExefl As String)


		Dim i As Single, j As Single

		TextExefl = Nothing
		' The name runs from position 4 up to the first "<", or the first space when there is no
		' "<", or the first CR if that comes earlier. A name is taken only when a CR exists. For
		' example, "@E:calc<x>" followed by a CR ends at position 8, which gives "calc", then
		' "calc.exe".
		If Mid(Text, 1, 1) = "@" Then
			If Len(Text) > 4 And (Mid(Text, 2, 2) = "E:" Or Mid(Text, 2, 2) = "e:") Then
				j = 0
				i = InStr(4, Text, Chr(13))
				j = InStr(4, Text, "<")
				If j = 0 Then j = InStr(4, Text, " ")
				If (i <> 0) And (j <> 0) Then
					If i < j Then j = i
					If j < i Then i = j
				Else
					j = i
				End If

				If j Then
					TextExefl = Mid(Text, 4, j - 4)
					dejikena(TextExefl)
					If Len(TextExefl) Then
						If (InStr(TextExefl, ".") = 0) Then TextExefl = TextExefl & ".exe"
					End If
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' With knf 1 only FLabel in memory is edited. Otherwise the label comes from the block file
	''' resolved by GiveMeBlock. An answer of 1 commits the change.
	''' </summary>
	Public Sub ChangeBlockLabel(ByRef viewcl As Short, ByRef knf As Short, ByRef blkfile As String, ByRef FLabel As String)

		Dim Bfl As String, Label As String
		If knf = 1 Then
			Label = FLabel
		Else
			prgGlobals.oModSxd1(avIndex).GiveMeBlock(blkfile, Bfl)
			GetFileLabel(Bfl, Label)
		End If
		Dim msg As String
		'UPGRADE_WARNING: Couldn't resolve default property of object msg. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		GetMessage(70, msg, avIndex)
		Dim Answer As Short
		StringDialogBox(viewcl, Answer, msg, Label)
		If Answer = 1 Then
			If knf = 1 Then
				FLabel = Label
			Else
				' The label is written to the file resolved at the start, then to the one resolved
				' with SetBlockLib(1). The setting is always left at 0 afterwards.
				SetFileLabel(Bfl, Label)
				prgGlobals.oModSxd1(avIndex).SetBlockLib(1)
				prgGlobals.oModSxd1(avIndex).GiveMeBlock(blkfile, Bfl)
				SetFileLabel(Bfl, Label)
				prgGlobals.oModSxd1(avIndex).SetBlockLib(0)
			End If
		End If
		msg = Nothing
		Label = Nothing : Bfl = Nothing

	End Sub

	Public Sub GetFileLabel(ByRef Bfl As String, ByRef Label As String)

		Dim dl As Integer

		Label = Nothing
		If FnExist(Bfl) <> 1 Then
			'opens file
			Dim ln As Integer, dhl As Single

			' Only the first 12000 bytes are read, or the whole file if it is shorter.
			ln = 12000
			dl = FileLen(Bfl)
			If dl < ln Then ln = dl
			Call FileFree(dxffl)

			Dim rd As String
			rd = Space(ln)

			FileOpen(dxffl, Bfl, OpenMode.Binary)
			'UPGRADE_WARNING: Get has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
			FileGet(dxffl, rd)

			' The +1 points at the Chr(0), so GiveMeLabel finds "]" just before it. When there is
			' no marker, dhl is 1 and the label stays Nothing.
			dhl = InStr(3, rd, "]" & Chr(0)) + 1

			GiveMeLabel(rd, dhl, Label)

			'closes the file
			FileClose(dxffl)
			'UPGRADE_WARNING: Couldn't resolve default property of object rd. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			rd = Nothing
		End If

	End Sub

	Public Sub SetFileLabel(ByRef Bfl As String, ByRef Label As String)


		Dim Holdstr As String

		If FnExist(Bfl) <> 1 Then

			Dim ln As Integer, dl As Integer, dhl As Single, dp As Single, s1 As Single, s2 As Single

			ln = 12000 : dl = FileLen(Bfl)
			If dl < ln Then ln = dl
			Call FileFree(dxffl)
			FileOpen(dxffl, Bfl, OpenMode.Binary)

			Dim rd As String
			Dim temp_s As String
			rd = Space(ln)
			'UPGRADE_WARNING: Get has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
			FileGet(dxffl, rd, 1)

			dhl = InStr(3, rd, "]" & Chr(0))
			If dhl Then

				Holdstr = Label

				s1 = 40 : s2 = 32
				elegmhkos(Holdstr, s1, s2)
				Holdstr = "[" & Holdstr & "]"
				' With the marker at 100 and s1 40, dp is 59, so the 42 characters ending at
				' position 100 are replaced and the new "]" lands on the old one. The s1 used here
				' is the value left by elegmhkos, because it is passed by reference.
				dp = dhl - s1 - 1

				temp_s = rd
				Mid(temp_s, dp, s1 + 2) = Holdstr

				' Keeps the buffer at its original length, so the write at position 1 covers
				' exactly the bytes that were read.
				rd = LSet(temp_s, Len(rd))
				'UPGRADE_WARNING: Put has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
				FilePut(dxffl, rd, 1)

			End If

			FileClose(dxffl)
			'UPGRADE_WARNING: Couldn't resolve default property of object rd. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			rd = Nothing : temp_s = Nothing : Holdstr = Nothing
		End If

	End Sub

	''' <summary>
	''' p0 is the position just after "]". The loop scans back for "[", returns the text in between
	''' and moves p0 to the "[". For example, "[" at 10 and "]" at 15 with p0 16 gives Mid(11, 4),
	''' which is "Door", and p0 becomes 10.
	''' </summary>
	Public Sub GiveMeLabel(ByRef vav As String, ByRef p0 As Single, ByRef Lab As String)

		Dim i As Single

		Lab = Nothing
		If p0 <= 1 Or vav = Nothing Then Exit Sub
		If Not (Mid(vav, p0 - 1, 1) = "]") Then Exit Sub
		For i = p0 - 1 To 1 Step -1
			If Mid(vav, i, 1) = "[" Then
				Lab = Mid(vav, i + 1, p0 - i - 2)
				dejikena(Lab)
				p0 = i
				Exit Sub
			End If
		Next i


	End Sub
End Class

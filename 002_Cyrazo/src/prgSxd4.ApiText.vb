' Helpers for GDI text, curve vertices, byte-buffer markers, vertex cleanup, simple geometry,
' code-page checks and zoom fitting. The two text functions build a LOGFONT from their parameters
' and select the font into the caller's DC. They then draw or measure the text and reselect the
' previous font before deleting their own. CulbeVertices passes its points to CreateCulbeVertices,
' which writes a request file and a data file, runs cVertex.DoVertex on the request file, and
' reads the result back from the same two files. Per-drawing state comes from oDim, oHandle and
' oMath, indexed by mIndex, and RegionalSettingsTest sets g_CurrentLCID and g_LCIDProblem.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module prgSxd4
	
	''' <summary>
	''' Returns True only when the text was drawn; empty name or text, a failed font creation or any
	''' trapped error give False. The colour is snapped to the nearest one the DC can show, and the
	''' previous text colour and background mode are put back afterwards.
	''' </summary>
	Public Function DrawApiText(ByRef hDC As Integer, ByRef sText As String, ByRef sFontName As String, ByVal xPos As Integer, ByVal yPos As Integer, ByVal TxtHeight As Integer, ByVal TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef lColor As System.Drawing.Color) As Boolean
		Dim lL As Integer
		Dim mFont As Integer
		Dim mRetFont As Integer
		Dim fntStruct As LibApi.LOGFONT
		Dim hFontByte() As Byte
		Dim nC As System.Drawing.Color
		Dim xRet As Integer
		Dim oOLD_BKMODE As Integer
		
		On Error GoTo DrawApiTextErr
		
		' Exits with the Boolean default False before any GDI object is created, so nothing needs
		' cleanup.
		If Len(sFontName) = 0 Or Len(sText) = 0 Then Exit Function
		
		fntStruct.lfHeight = TxtHeight
		fntStruct.lfWidth = TxtWidth
		fntStruct.lfEscapement = TxtEscapement
		fntStruct.lfWeight = TxtWeight
		
		' The italic, underline and strike-out bytes stay at the structure's default of zero
		' unless their flag is True.
		If fItalic Then
			fntStruct.lfItalic = 1
		End If
		If fUnderline Then
			fntStruct.lfUnderline = 1
		End If
		If fStrikeOut Then
			fntStruct.lfStrikeOut = 1
		End If
		
		fntStruct.lfOutPrecision = 0
		fntStruct.lfClipPrecision = 0
		fntStruct.lfQuality = 0
		fntStruct.lfPitchAndFamily = 0
		' A char set of -1 is replaced with 1; any other value is passed to GDI unchanged.
		If lCharSet = - 1 Then
			fntStruct.lfCharSet = 1
		Else
			fntStruct.lfCharSet = lCharSet
		End If
		
		
		' The name becomes ANSI bytes plus a trailing NUL, and each byte goes into the lfFacename
		' field of the same index. For example, "Arial" yields six bytes that fill fields 0 to 5.
		' Bytes past index 31 match no Case and are not copied.
		hFontByte = StrConv(sFontName & Chr(0), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
		For lL = 0 To UBound(hFontByte)
			Select Case lL
				Case 0
					fntStruct.lfFacename0 = hFontByte(lL)
				Case 1 
					fntStruct.lfFacename1 = hFontByte(lL)
				Case 2 
					fntStruct.lfFacename2 = hFontByte(lL)
				Case 3 
					fntStruct.lfFacename3 = hFontByte(lL)
				Case 4 
					fntStruct.lfFacename4 = hFontByte(lL)
				Case 5 
					fntStruct.lfFacename5 = hFontByte(lL)
				Case 6 
					fntStruct.lfFacename6 = hFontByte(lL)
				Case 7 
					fntStruct.lfFacename7 = hFontByte(lL)
				Case 8 
					fntStruct.lfFacename8 = hFontByte(lL)
				Case 9 
					fntStruct.lfFacename9 = hFontByte(lL)
				Case 10 
					fntStruct.lfFacename10 = hFontByte(lL)
				Case 11 
					fntStruct.lfFacename11 = hFontByte(lL)
				Case 12 
					fntStruct.lfFacename12 = hFontByte(lL)
				Case 13 
					fntStruct.lfFacename13 = hFontByte(lL)
				Case 14 
					fntStruct.lfFacename14 = hFontByte(lL)
				Case 15 
					fntStruct.lfFacename15 = hFontByte(lL)
				Case 16 
					fntStruct.lfFacename16 = hFontByte(lL)
				Case 17 
					fntStruct.lfFacename17 = hFontByte(lL)
				Case 18 
					fntStruct.lfFacename18 = hFontByte(lL)
				Case 19 
					fntStruct.lfFacename19 = hFontByte(lL)
				Case 20 
					fntStruct.lfFacename20 = hFontByte(lL)
				Case 21 
					fntStruct.lfFacename21 = hFontByte(lL)
				Case 22 
					fntStruct.lfFacename22 = hFontByte(lL)
				Case 23 
					fntStruct.lfFacename23 = hFontByte(lL)
				Case 24 
					fntStruct.lfFacename24 = hFontByte(lL)
				Case 25 
					fntStruct.lfFacename25 = hFontByte(lL)
				Case 26 
					fntStruct.lfFacename26 = hFontByte(lL)
				Case 27 
					fntStruct.lfFacename27 = hFontByte(lL)
				Case 28 
					fntStruct.lfFacename28 = hFontByte(lL)
				Case 29 
					fntStruct.lfFacename29 = hFontByte(lL)
				Case 30 
					fntStruct.lfFacename30 = hFontByte(lL)
				Case 31 
					fntStruct.lfFacename31 = hFontByte(lL)
			End Select
		Next lL
		
		
		mFont = LibApi.CreateFontIndirect(fntStruct)
		
		' CreateFontIndirect returns 0 on failure; no DC state has been changed yet at this point.
		If mFont = 0 Then DrawApiText = False : Exit Function
		
		' The colour is converted to an OLE value for GethDCNearestColor, and the result is
		' converted back before use.
		nC = System.Drawing.ColorTranslator.FromOle(GethDCNearestColor(hDC, System.Drawing.ColorTranslator.ToOle(lColor)))
		
		' SetTextColor returns the previous colour, kept in xRet so it can be restored after
		' drawing.
		xRet = LibApi.SetTextColor(hDC, System.Drawing.ColorTranslator.ToOle(nC))
		
		' SelectObject returns the font that was selected before; reselecting it later releases
		' mFont from the DC so it can be deleted.
		mRetFont = LibApi.SelectObject(hDC, mFont)
		
		' The background mode is switched to transparent only when it differs, and only in that
		' case is it restored afterwards.
		oOLD_BKMODE = LibApi.GetBkMode(hDC)
		
		If oOLD_BKMODE <> LibApi.TRANSPARENT Then
			LibApi.SetBkMode(hDC, LibApi.TRANSPARENT)
		End If
		
		LibApi.pTextOut(hDC, xPos, yPos, sText)
		
		mRetFont = LibApi.SelectObject(hDC, mRetFont)
		
		LibApi.DeleteObject(mFont)
		
		LibApi.SetTextColor(hDC, xRet)
		
		If oOLD_BKMODE <> LibApi.TRANSPARENT Then
			LibApi.SetBkMode(hDC, oOLD_BKMODE)
		End If
		
		DrawApiText = True
		
		Exit Function
		
DrawApiTextErr: 
		' Deletes the created font, if one exists, and reports failure.
		If mFont Then LibApi.DeleteObject(mFont)
		DrawApiText = False
	End Function
	
	''' <summary>
	''' Measures the text instead of drawing it, using the same font construction as DrawApiText. dX
	''' and dY receive the extent only when GetTextExtentPoint32 returns 1; otherwise they keep
	''' their incoming values, and the function still returns True.
	''' </summary>
	Public Function DrawApiTextDxDy(ByRef hDC As Integer, ByRef sText As String, ByRef sFontName As String, ByVal xPos As Integer, ByVal yPos As Integer, ByVal TxtHeight As Integer, ByVal TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef dX As Integer, ByRef dY As Integer) As Boolean
		Dim lL As Integer
		Dim mFont As Integer
		Dim mRetFont As Integer
		Dim fntStruct As LibApi.LOGFONT
		Dim hFontByte() As Byte
		Dim csSize As Win.Size
		On Error GoTo DrawApiTextDxDyErr
		
		If Len(sFontName) = 0 Or Len(sText) = 0 Then Exit Function
		
		fntStruct.lfHeight = TxtHeight
		fntStruct.lfWidth = TxtWidth
		fntStruct.lfEscapement = TxtEscapement
		fntStruct.lfWeight = TxtWeight
		
		If fItalic Then
			fntStruct.lfItalic = 1
		End If
		If fUnderline Then
			fntStruct.lfUnderline = 1
		End If
		If fStrikeOut Then
			fntStruct.lfStrikeOut = 1
		End If
		
		fntStruct.lfOutPrecision = 0
		fntStruct.lfClipPrecision = 0
		fntStruct.lfQuality = 0
		fntStruct.lfPitchAndFamily = 0
		If lCharSet = - 1 Then
			fntStruct.lfCharSet = 1
		Else
			fntStruct.lfCharSet = lCharSet
		End If
		
		
		hFontByte = StrConv(sFontName & Chr(0), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
		For lL = 0 To UBound(hFontByte)
			Select Case lL
				Case 0
					fntStruct.lfFacename0 = hFontByte(lL)
				Case 1 
					fntStruct.lfFacename1 = hFontByte(lL)
				Case 2 
					fntStruct.lfFacename2 = hFontByte(lL)
				Case 3 
					fntStruct.lfFacename3 = hFontByte(lL)
				Case 4 
					fntStruct.lfFacename4 = hFontByte(lL)
				Case 5 
					fntStruct.lfFacename5 = hFontByte(lL)
				Case 6 
					fntStruct.lfFacename6 = hFontByte(lL)
				Case 7 
					fntStruct.lfFacename7 = hFontByte(lL)
				Case 8 
					fntStruct.lfFacename8 = hFontByte(lL)
				Case 9 
					fntStruct.lfFacename9 = hFontByte(lL)
				Case 10 
					fntStruct.lfFacename10 = hFontByte(lL)
				Case 11 
					fntStruct.lfFacename11 = hFontByte(lL)
				Case 12 
					fntStruct.lfFacename12 = hFontByte(lL)
				Case 13 
					fntStruct.lfFacename13 = hFontByte(lL)
				Case 14 
					fntStruct.lfFacename14 = hFontByte(lL)
				Case 15 
					fntStruct.lfFacename15 = hFontByte(lL)
				Case 16 
					fntStruct.lfFacename16 = hFontByte(lL)
				Case 17 
					fntStruct.lfFacename17 = hFontByte(lL)
				Case 18 
					fntStruct.lfFacename18 = hFontByte(lL)
				Case 19 
					fntStruct.lfFacename19 = hFontByte(lL)
				Case 20 
					fntStruct.lfFacename20 = hFontByte(lL)
				Case 21 
					fntStruct.lfFacename21 = hFontByte(lL)
				Case 22 
					fntStruct.lfFacename22 = hFontByte(lL)
				Case 23 
					fntStruct.lfFacename23 = hFontByte(lL)
				Case 24 
					fntStruct.lfFacename24 = hFontByte(lL)
				Case 25 
					fntStruct.lfFacename25 = hFontByte(lL)
				Case 26 
					fntStruct.lfFacename26 = hFontByte(lL)
				Case 27 
					fntStruct.lfFacename27 = hFontByte(lL)
				Case 28 
					fntStruct.lfFacename28 = hFontByte(lL)
				Case 29 
					fntStruct.lfFacename29 = hFontByte(lL)
				Case 30 
					fntStruct.lfFacename30 = hFontByte(lL)
				Case 31 
					fntStruct.lfFacename31 = hFontByte(lL)
			End Select
		Next lL
		
		
		mFont = LibApi.CreateFontIndirect(fntStruct)
		
		If mFont = 0 Then DrawApiTextDxDy = False : Exit Function
		
		mRetFont = LibApi.SelectObject(hDC, mFont)
		
		If LibApi.GetTextExtentPoint32(hDC, sText, Len(sText), csSize) = 1 Then
			
			dX = csSize.cx
			dY = csSize.cy
			
		End If
		
		' Puts back the DC's previous font so the temporary font is no longer selected when it is
		' deleted.
		mRetFont = LibApi.SelectObject(hDC, mRetFont)
		
		LibApi.DeleteObject(mFont)
		
		DrawApiTextDxDy = True
		
		Exit Function
		
DrawApiTextDxDyErr: 
		If mFont Then LibApi.DeleteObject(mFont)
		DrawApiTextDxDy = False
	End Function
	
	''' <summary>
	''' Maps each supported polyline type to a code from 506 to 510, which is passed on as energty.
	''' Any other type returns False and leaves the output arrays untouched.
	''' </summary>
	Public Function CulbeVertices(ByRef PolylineType As CyrazoPolylineType, ByRef pxV() As Single, ByRef pyV() As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef mIndex As Integer) As Boolean
		Dim VertInfo As String
		Dim VertexSel As String
		Dim VertRec As Short
		Dim energty As Short
		
		Select Case PolylineType
			Case CyrazoPolylineType.CSpline1_pt
				energty = 506
			Case CyrazoPolylineType.CSpline2_pt
				energty = 507
			Case CyrazoPolylineType.OBSpline_pt
				energty = 508
			Case CyrazoPolylineType.Bezier_pt
				energty = 509
			Case CyrazoPolylineType.CBSpline_pt
				energty = 510
			Case Else
				CulbeVertices = False
				Exit Function
		End Select
		
		' Uses a record size of 8 and an empty VertInfo. The points are flattened into a string by
		' VertexString.
		VertRec = 8
		VertexSel = VertexString(pxV, pyV)
		CulbeVertices = CreateCulbeVertices(energty, VertInfo, VertexSel, VertRec, xV, yV, mIndex)
		' zV is only sized to match xV's upper bound, so every Z value is zero.
		ReDim zV(UboundSngX(xV))
		
	End Function
	
	''' <summary>
	''' Sends a request to cVertex.DoVertex through two work-directory files. ~vert1.tmp carries
	''' five lines: code, record size, length of VertexSel, data file path and VertInfo. ~vert2.tmp
	''' carries VertexSel as ANSI bytes. The reply overwrites ~vert1.tmp with a success flag, a
	''' mode, a record size and an optional info line. Mode 2 means records of points are in
	''' ~vert2.tmp.
	''' </summary>
	Public Function CreateCulbeVertices(ByRef energty As Short, ByRef VertInfo As String, ByRef VertexSel As String, ByRef VertRec As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef mIndex As Integer) As Boolean
		Dim VertexTMP1 As String
		Dim VertexTMP2 As String
		Dim xTMP1 As Single
		Dim yTMP1 As Single
		Dim zTMP1 As Single
		Dim FlgsTMP1 As Single
		Dim StartWidth As Single
		Dim EndWidth As Single
		Dim Bulge As Single
		Dim VectorX As Single
		Dim VectorY As Single
		Dim ErrorFileErr As Short
		Dim ErrorFile As Short
		Dim PolySize As Single
		Dim VertRecTMP1 As Short
		Dim indx As Short
		Dim VertIdx As Short
		Dim vRange As Integer
		Dim VertexTMP3 As String
		Dim VertexTMP4 As String
		
		' Both files are deleted first so that a leftover reply cannot be read as this call's
		' result.
		VertexTMP1 = oDim(mIndex).sWorkDir & "~vert1.tmp"
		DeleteFile(VertexTMP1)
		VertexTMP2 = oDim(mIndex).sWorkDir & "~vert2.tmp"
		DeleteFile(VertexTMP2)
		PolySize = VB.Len(VertexSel)
		OpenForOutAsciiFile(VertexTMP1, ErrorFile)
		PrintLine(ErrorFile, sNumber(energty))
		PrintLine(ErrorFile, sNumber(VertRec))
		PrintLine(ErrorFile, sNumber(PolySize))
		PrintLine(ErrorFile, VertexTMP2)
		PrintLine(ErrorFile, VertInfo)
		FileClose(ErrorFile)
		' The data file is written only when VertexSel is not empty; LSet pads or cuts it to
		' exactly PolySize characters.
		If PolySize Then
			VertexTMP3 = Space(PolySize)
			FileOpen(ErrorFile, VertexTMP2, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
			VertexTMP3 = LSet(VertexSel, VB.Len(VertexTMP3))
			FilePut(ErrorFile, StrConv(VertexTMP3, modUpgradeFunctions.Vb6StrConv.vbFromUnicode))
			FileClose(ErrorFile)
			VertexTMP3 = vbNullString
		End If
		
		' Errors raised while writing the request reach the caller. From here on, errors close the
		' file and return False.
		On Error GoTo ErrorFileItWasErr
		Dim cVert As Cyrazo.avVertex.cVertex
		cVert = New Cyrazo.avVertex.cVertex()
		If cVert.DoVertex(VertexTMP1) Then
			ErrorFileErr = 0
		Else
			ErrorFileErr = 1
		End If
		If ErrorFileErr = 0 Then
			FileOpen(ErrorFile, VertexTMP1, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
			Input(ErrorFile, VectorX)
			Input(ErrorFile, zTMP1)
			Input(ErrorFile, PolySize)
			' Mode 4 replies have no info line, so none is read and VertInfo is emptied.
			If zTMP1 = 4 Then
				VertInfo = vbNullString
			Else
				VertInfo = LineInput(ErrorFile)
			End If
			FileClose(ErrorFile)
			DeleteFile(VertexTMP1)
			
			If VectorX Then
				
				If zTMP1 = 2 Then
					
					FileOpen(ErrorFile, VertexTMP2, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
					
					
					' The data file is read as LOF / PolySize records. Each vertex takes 24
					' characters, so a 480-byte record gives indx = 20 vertices.
					For VertRecTMP1 = 1 To LOF(ErrorFile) / PolySize
						
						Dim VertexTMP5(PolySize - 1) As Byte
						
						FileGet(ErrorFile, VertexTMP5, ((VertRecTMP1 - 1) * PolySize) + 1)
						
						VertexTMP4 = StrConv(VertexTMP5, modUpgradeFunctions.Vb6StrConv.vbUnicode)
						indx = Len(VertexTMP4) / 24
						' The parse position is reset to 1 for every record before SixRcvs reads
						' from it.
						VectorY = 1
						
						' Arrays are 1-based with slot 0 unused, and they are sized for every
						' vertex plus one extra entry.
						ReDim xV(indx + 1)
						ReDim yV(indx + 1)
						vRange = 0
						
						For VertIdx = 1 To indx
							Call SixRcvs(VertexTMP4, VectorY, xTMP1, yTMP1, StartWidth, Bulge, EndWidth, FlgsTMP1)
							' A point is skipped when FnzeroK reports both coordinate differences
							' from the last kept point as 1. For example, (0,0),(0,0),(5,0) keeps
							' only two points.
							If vRange > 0 Then
								If FnzeroK(xTMP1 - xV(vRange)) = 1 And FnzeroK(yTMP1 - yV(vRange)) = 1 Then GoTo SkipIndx
							End If
							vRange = vRange + 1
							xV(vRange) = xTMP1
							yV(vRange) = yTMP1
SkipIndx: 
							' After the last vertex, one more entry is appended that holds that
							' vertex's Bulge in xV and its EndWidth in yV.
							If VertIdx = indx Then
								vRange = vRange + 1
								xV(vRange) = Bulge
								yV(vRange) = EndWidth
							End If
						Next VertIdx
						
						' The arrays are trimmed to the points actually kept. Because each record
						' re-dimensions them, the caller receives the last record read.
						ReDim Preserve xV(vRange)
						ReDim Preserve yV(vRange)
						
						VertexTMP4 = vbNullString
					Next VertRecTMP1
				End If
				' Any other mode skips reading but still returns True whenever the success flag
				' was nonzero.
				FileClose(ErrorFile)
				DeleteFile(VertexTMP2)
				CreateCulbeVertices = True
			End If
		End If
		VertexTMP1 = vbNullString
		VertexTMP2 = vbNullString
		VertexTMP3 = vbNullString
		Exit Function
		
ErrorFileItWasErr: 
		FileClose(ErrorFile)
		Exit Function
	End Function
	
	''' <summary>
	''' Splits the text on carriage returns, returns the number of lines and copies the longest
	''' line. On ties the first such line wins. sLongerText is not cleared first, so a longer
	''' incoming value is kept. Empty text counts as one line holding a single space.
	''' </summary>
	Public Sub GetTextExt(ByRef sText As String, ByRef sLongerText As String, ByRef lTextLines As Integer)
		Dim CharHex0D As String
		Dim lI As Integer
		Dim nT As Integer
		Dim TextStringArray() As String
		
		If Len(sText) = 0 Then
			lTextLines = 1
			sLongerText = " "
			Exit Sub
		End If
		
		CharHex0D = Chr(13)
		nT = GetToken(sText, TextStringArray, CharHex0D)
		
		For lI = 1 To nT
			If Len(TextStringArray(lI)) > Len(sLongerText) Then
				sLongerText = TextStringArray(lI)
			End If
		Next lI
		
		lTextLines = nT
		
	End Sub
	
	''' <summary>
	''' Restores keys saved for Handle. The first character of the popped block is dropped, and the
	''' rest is split on Chr(1). Each "n=data" token is pushed under the base key plus n. For
	''' example, a base of 100 and the token "3=abc" give PushData(103, "abc").
	''' </summary>
	Public Sub SetBlockKeys(ByRef Handle As Integer, ByRef mIndex As Integer)
		Dim StringPop As String
		Dim StringPushIdx As Integer
		Dim StartingKeyIndex As Integer
		Dim lI As Integer
		Dim nT As Integer
		Dim KeyArray() As String
		Dim KeyToken As String
		Dim ThisKeyValue As Integer
		Dim DataStream As String
		
		' The base key index is read from oHandle before the pop.
		StartingKeyIndex = oHandle(mIndex).Handle
		
		If oHandle(mIndex).oKeys.PopBlockData(Handle, StringPop) = True Then
			If StringPop <> vbNullString Then
				
				StringPop = Mid(StringPop, 2, Len(StringPop) - 1)
				
				KeyToken = Chr(1)
				nT = GetToken(StringPop, KeyArray, KeyToken)
				
				For lI = 1 To nT
					StringPushIdx = InStr(KeyArray(lI), "=")
					' Tokens with no "=", an empty key or empty data are skipped.
					If StringPushIdx > 1 And StringPushIdx < Len(KeyArray(lI)) Then
						ThisKeyValue = Val(Mid(KeyArray(lI), 1, StringPushIdx - 1))
						DataStream = Mid(KeyArray(lI), StringPushIdx + 1, Len(KeyArray(lI)) - StringPushIdx)
						oHandle(mIndex).oKeys.PushData(StartingKeyIndex + (ThisKeyValue), DataStream)
					End If
				Next lI
				
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Returns the index just past the NUL of the last "\ENDHEADER" marker; the loop never exits
	''' early. A marker at 100 yields 111. Returns 0 when none is found or the buffer's upper bound
	''' is 0.
	''' </summary>
	Public Function FindEndHeader(ByRef MyBytes() As Byte) As Integer
		Dim MaxBytesIdx As Integer
		Dim lN As Integer
		Dim lJ As Integer
		Dim NewString As String
		Dim NewBytes(19) As Byte
		Dim lFindEndHeaderFlag As Integer
		
		
		MaxBytesIdx = UboundByteX(MyBytes)
		
		If MaxBytesIdx Then
			
			'********* search for end header **********
			NewString = "\ENDHEADER" & Chr(0)
			
			For lJ = 0 To MaxBytesIdx
				If MyBytes(lJ) = Asc("\") Then
					' A candidate needs 20 bytes from its start. The NUL at offset 10 is checked
					' as a quick filter before the 20 bytes are decoded and compared.
					If lJ <= MaxBytesIdx - 20 Then
						If MyBytes(lJ + Len(NewString) - 1) = 0 Then
							For lN = 0 To 19
								NewBytes(lN) = MyBytes(lJ + lN)
							Next lN
							If InStr(StrConv(NewBytes, modUpgradeFunctions.Vb6StrConv.vbUnicode), NewString) = 1 Then
								'start of the object data found
								lFindEndHeaderFlag = lJ + Len(NewString)
							End If
						End If
					End If
				End If
			Next lJ
			
			FindEndHeader = lFindEndHeaderFlag
		End If
		
	End Function
	
	''' <summary>
	''' Returns the start index of the first "\STARTHEADER" marker, or 0 if none is found. The NUL
	''' is expected at offset 12, and each candidate needs 20 readable bytes.
	''' </summary>
	Public Function FindStartHeader(ByRef MyBytes() As Byte) As Integer
		Dim MaxBytesIdx As Integer
		Dim lI As Integer
		Dim lN As Integer
		Dim NewString As String
		Dim NewBytes(19) As Byte
		
		MaxBytesIdx = UboundByteX(MyBytes)
		
		If MaxBytesIdx Then
			
			'********* search for start header **********
			NewString = "\STARTHEADER" & Chr(0)
			
			For lI = 0 To MaxBytesIdx - Len(NewString) - 1
				If MyBytes(lI) = Asc("\") Then
					If lI <= MaxBytesIdx - 20 Then
						If MyBytes(lI + Len(NewString) - 1) = 0 Then
							For lN = 0 To 19
								NewBytes(lN) = MyBytes(lI + lN)
							Next lN
							If InStr(StrConv(NewBytes, modUpgradeFunctions.Vb6StrConv.vbUnicode), NewString) = 1 Then
								
								'start of the object data found
								FindStartHeader = lI
								Exit Function
								
							End If
						End If
					End If
				End If
			Next lI
			
			
		End If
		
	End Function
	
	''' <summary>
	''' Copies 1-based vertices into the Shape arrays and returns the new count, or 0 when xV's
	''' upper bound is 0. Unless the flags mark a polyline, a point equal to its successor is
	''' dropped, and the last point is dropped when it equals the first. With fCloseIt, the first
	''' point is appended again. Example: (0,0),(1,0),(1,0),(0,0) yields 2 points, or 3 when closed.
	''' </summary>
	Function ExtractSameVertices(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef mShape As CyrazoFill_t, ByRef fCloseIt As Boolean, ByRef mIndex As Integer) As Integer
		Dim fClosed As Boolean
		Dim fNofill As Boolean
		Dim fPline As Boolean
		Dim fSplined As Boolean
		Dim fSolid As Boolean
		Dim maxShape As Short
		Dim lStartPoly As Integer
		Dim lEndPoly As Integer
		
		DescriptFlags(mShape.lFlags, fClosed, fNofill, fSplined, fSolid, fPline)
		
		maxShape = UboundSngX(xV)
		
		If maxShape Then
			
			lStartPoly = 0
			
			ReDim ShapeX(maxShape), ShapeY(maxShape), ShapeZ(maxShape)
			
			For lEndPoly = 1 To maxShape
				
				If fPline = False Then
					
					If lEndPoly = maxShape Then
						If oMath(mIndex).IsSamePoint(xV(1), yV(1), xV(maxShape), yV(maxShape)) Then
							'same point
							GoTo SameVertice
						End If
					Else
						If oMath(mIndex).IsSamePoint(xV(lEndPoly), yV(lEndPoly), xV(lEndPoly + 1), yV(lEndPoly + 1)) Then
							'same point
							GoTo SameVertice
						End If
					End If
					
				End If
				
				lStartPoly = lStartPoly + 1
				
				ShapeX(lStartPoly) = xV(lEndPoly)
				ShapeY(lStartPoly) = yV(lEndPoly)
				ShapeZ(lStartPoly) = zV(lEndPoly)
				
SameVertice: 
			Next lEndPoly
			
			maxShape = lStartPoly
			
			' For polylines the Shape arrays keep their full size, and fCloseIt is ignored.
			If fPline = False Then
				If fCloseIt = False Then
					ReDim Preserve ShapeX(maxShape), ShapeY(maxShape), ShapeZ(maxShape)
				Else
					maxShape = maxShape + 1
					ReDim Preserve ShapeX(maxShape), ShapeY(maxShape), ShapeZ(maxShape)
					ShapeX(maxShape) = ShapeX(1)
					ShapeY(maxShape) = ShapeY(1)
					ShapeZ(maxShape) = ShapeZ(1)
				End If
			End If
			
			ExtractSameVertices = maxShape
			
		End If
	End Function
	
	
	''' <summary>
	''' Compares the two cross-product terms to tell which side of the line (x1,y1)-(x2,y2) the
	''' point lies on. It returns 1 or 2 for the two sides and 0 when the point is on the line. For
	''' the line (0,0)-(1,0), the point (0,1) gives 2 and (0,-1) gives 1.
	''' </summary>
	Public Function PointPosition(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef X As Single, ByRef Y As Single) As Short
		Dim Lim As Single
		Dim Lim2 As Single
		
		Lim = (X - x1) * (y2 - y1)
		Lim2 = (x2 - x1) * (Y - y1)
		
		If Lim > Lim2 Then
			PointPosition = 1
		ElseIf Lim < Lim2 Then 
			PointPosition = 2
		Else
			PointPosition = 0
		End If
		
	End Function
	
	''' <summary>
	''' Sets pixels one at a time from the start point toward the end point and always returns True.
	''' The end pixel itself is not set, because the loop stops on reaching it. When selected, only
	''' every fourth pixel is set, which gives a dotted line.
	''' </summary>
	Function avLine(ByRef hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByRef cColor As Integer, ByRef fIsSel As Boolean) As Boolean
		
		Dim n As Short
		Dim dxAbs As Integer
		Dim dyAbs As Integer
		Dim dx1 As Integer
		Dim dy1 As Integer
		Dim i As Integer
		Dim J As Integer
		
		n = 0
		
		dxAbs = x2 - x1
		dyAbs = y2 - y1
		
		If x2 > x1 Then
			dx1 = 1
		ElseIf x2 < x1 Then 
			dx1 = -1
		Else
			dx1 = 0
		End If
		
		If y2 > y1 Then
			dy1 = 1
		ElseIf y2 < y1 Then 
			dy1 = -1
		Else
			dy1 = 0
		End If
		
		i = x1
		J = y1
		
		Do 
			If fIsSel = True Then
				If n = 0 Then
					Call LibApi.SetPixelV(hDC, i, J, cColor)
					n = n + 1
				ElseIf n = 3 Then 
					n = 0
				Else
					n = n + 1
				End If
			Else
				Call LibApi.SetPixelV(hDC, i, J, cColor)
			End If
			
			Dim p3 As Integer
			Dim p4 As Integer
			' p3 and p4 compare the current pixel with the ideal line, and the step goes toward
			' it. For (0,0)-(2,1), the pixels set are (0,0) and (1,1).
			p3 = dyAbs * (i - x1)
			p4 = dxAbs * (J - y1)
			If p3 <> p4 Then
				If dx1 = dy1 Then
					If p3 > p4 Then
						J = J + dy1
					ElseIf p3 < p4 Then 
						i = i + dx1
					End If
				Else
					If p3 < p4 Then
						J = J + dy1
					ElseIf p3 > p4 Then 
						i = i + dx1
					End If
				End If
			Else
				i = i + dx1
				J = J + dy1
			End If
		Loop Until i = x2 And J = y2
		
		avLine = True
	End Function
	''' <summary>
	''' Builds a closed seven-point outline of the segment widened by iPaxos: start, start+offset,
	''' end+offset, end, end-offset, start-offset, start. Vertical and horizontal segments use half
	''' the width directly. For example, (0,0)-(0,10) with width 4 gives offset (2,0).
	''' </summary>
	Public Function CalcPolygonWidthPoints(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef iPaxos As Short, ByRef xV() As Integer, ByRef yV() As Integer, ByRef mIndex As Integer) As Boolean
		Dim dx As Single
		Dim dy As Single
		Dim dRadius As Single
		
		dRadius = iPaxos / 2
		
		If x1 = x2 Then
			dx = Math.Round(dRadius, 0)
		ElseIf y1 = y2 Then 
			dy = Math.Round(dRadius, 0)
		Else
			Call oMath(mIndex).OffsetLinePoint(CSng(x1), CSng(y1), CSng(x2), CSng(y2), dRadius, CSng(x1), CSng(y1 - 1), dx, dy)
		End If
		
		ReDim xV(7), yV(7)
		
		xV(1) = x1
		yV(1) = y1
		xV(2) = x1 + dx
		yV(2) = y1 + dy
		xV(3) = x2 + dx
		yV(3) = y2 + dy
		xV(4) = x2
		yV(4) = y2
		xV(5) = x2 - dx
		yV(5) = y2 - dy
		xV(6) = x1 - dx
		yV(6) = y1 - dy
		xV(7) = x1
		yV(7) = y1
		
		CalcPolygonWidthPoints = True
		
	End Function
	Public Sub RegionalSettingsTest()
		Dim lI As Short
		Dim sStr As String
		Dim BytesINIT(0) As Byte
		Dim BytesMIRR() As Byte
		
		g_CurrentLCID = GetSystemDefaultLCID()
		
		' Each byte from 0 to 255 is decoded with the ANSI code page and compared with Chr1. The
		' first mismatch shows the message, falls back to LibMath.C_DefaultLCID and sets g_LCIDProblem.
		For lI = 0 To 255
			BytesINIT(0) = lI
			sStr = Chr1(lI)
			If sStr <> StrConv(BytesINIT, modUpgradeFunctions.Vb6StrConv.vbUnicode) Then
				'If Language changes occured
				MsgBox("The language of the non-Unicode programs doesn't match to the language of the" & vbCrLf & "Unicode programs. CYRAZO is using dlls written in C++ and passing strings to them the" & vbCrLf & "characters are in wrong positions. Please change the language of the non-Unicode " & vbCrLf & "programs at: Control Panel -> Regional and Language Options -> Advanced form.", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Cyrazo.DLL - Serious Regional Settings Error")
				g_CurrentLCID = LibMath.C_DefaultLCID
				g_LCIDProblem = True
				Exit Sub
			End If
		Next lI
		' Each byte is also round-tripped through Unicode back to ANSI; any change sets the same
		' fallback, but without showing a message.
		For lI = 0 To 255
			BytesINIT(0) = lI
			BytesMIRR = StrConv(StrConv(BytesINIT, modUpgradeFunctions.Vb6StrConv.vbUnicode), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
			If BytesINIT(0) <> BytesMIRR(0) Then
				g_CurrentLCID = LibMath.C_DefaultLCID
				g_LCIDProblem = True
				Exit Sub
			End If
		Next lI
	End Sub
	''' <summary>
	''' Widens the zoom window along one axis to match the screen's aspect ratio, then keeps it
	''' inside the drawing extents. Zero-width or zero-height windows are left unchanged. For
	''' example, a screen of 800x400 and a window of 0..100 by 0..100 give ZmX=4, RatX=2 and
	''' ZoomX2=200.
	''' </summary>
	Public Sub CheckZoomBounds(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single, ByRef pdminx As Single, ByRef pdminy As Single, ByRef pdmaxx As Single, ByRef pdmaxy As Single, ByRef scrwx1 As Integer, ByRef scrwy1 As Integer)
		Dim scrwx2 As Single
		Dim scrwy2 As Single
		Dim ZmX As Single
		Dim RatX As Single
		Dim RatY As Single
		Dim XRat As Single
		Dim YRat As Single
		Dim xDif As Single
		Dim yDif As Single
		
		If Not (ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2) Then
			
			scrwx2 = scrwx1
			scrwy2 = scrwy1
			XRat = scrwx2 / (ZoomX2 - ZoomX1)
			YRat = scrwy2 / (ZoomY2 - ZoomY1)
			If XRat < YRat Then
				ZmX = XRat
			Else
				ZmX = YRat
			End If
			
			RatX = scrwx2 / ((ZoomX2 - ZoomX1) * ZmX)
			RatY = scrwy2 / ((ZoomY2 - ZoomY1) * ZmX)
			yDif = (ZoomY2 - ZoomY1) * RatY
			ZoomY2 = ZoomY1 + yDif
			xDif = (ZoomX2 - ZoomX1) * RatX
			ZoomX2 = ZoomX1 + xDif
			
			Call SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
			
			' If the window spills past both ends of either axis, the whole extent replaces it.
			If (ZoomX1 < pdminx And ZoomX2 > pdmaxx) Or (ZoomY1 < pdminy And ZoomY2 > pdmaxy) Then
				ZoomX1 = pdminx
				ZoomY1 = pdminy
				ZoomX2 = pdmaxx
				ZoomY2 = pdmaxy
				Exit Sub
			End If
			
			' Otherwise each overflowing side is pinned to its extent and the window is shifted,
			' keeping the xDif and yDif sizes.
			If ZoomX1 < pdminx Then
				ZoomX1 = pdminx
				ZoomX2 = ZoomX1 + xDif
			End If
			
			If ZoomY1 < pdminy Then
				ZoomY1 = pdminy
				ZoomY2 = ZoomY1 + yDif
			End If
			
			If ZoomX2 > pdmaxx Then
				ZoomX2 = pdmaxx
				ZoomX1 = ZoomX2 - xDif
			End If
			
			If ZoomY2 > pdmaxy Then
				ZoomY2 = pdmaxy
				ZoomY1 = ZoomY2 - yDif
			End If
			
		End If
		
	End Sub
End Module

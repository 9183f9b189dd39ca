' Gathers the editor's input dialogs and a few drawing helpers, all working through the
' per-instance objects selected by avIndex. Each dialog routine builds a 1-based array of entries,
' each made of a label, a default value and a trailing "_". It passes that array to InputSxdBox
' and parses the edited entries back, mostly with Val. It reports acceptance in boxans, where 1
' means accepted and 0 means rejected or cancelled. The other routines delete block files, search
' for an accepted intersection between entities, reset draw positions and write hatch parameters
' to a work file. SetBlockName leaves a name in my_BlockName, and the next BlockDialogBox call
' uses that name once instead of prompting.
Option Strict Off
Option Explicit On

Partial Friend Class cModCyrazo
	
	''' <summary>
	''' Deletes the block file that GiveMeBlock resolves for fl. fl is ByRef, so the caller also
	''' sees the change dejikena makes to it. An empty name does nothing.
	''' </summary>
	Public Sub KillBlockFiles(ByRef fl As String)
		
		LibGen.dejikena(fl)
		Dim finalfile As String
		Dim fileName As String = Nothing
		
		If Len(fl) = 0 Then Exit Sub 'KILL EMPTY CASE
		
		finalfile = fl
		
		Dim spfi As Single
		' spfi stays 0 when "~0" is not found, which the second deletion below relies on.
		spfi = modUpgradeFunctions.InStr(finalfile, "~0")
		
		'IF FINAL FL IS ALL SELECTION
		If spfi = (Len(finalfile) - 1) Then
			' A name ending in "~0" gets its last character replaced by "*". For example, "abc~0"
			' has length 5 and "~0" found at 4 = 5 - 1, so it becomes "abc~*".
			finalfile = Mid(finalfile, 1, Len(finalfile) - 1) & "*" '(*.blk)
		End If
		
		'MARK clean only lib directory
		prgGlobals.oModSxd1(avIndex).GiveMeBlock(finalfile, fileName)
		LibFileIO.DeleteFile(fileName)
		
		'MARK even file isn't blk, but it existed
		If spfi = 0 Then
			finalfile = fl
			' SetBlockLib(1) is in force only for this second lookup. It is reset to 0 afterwards
			' so later GiveMeBlock calls are not affected.
			prgGlobals.oModSxd1(avIndex).SetBlockLib(CShort(1))
			prgGlobals.oModSxd1(avIndex).GiveMeBlock(finalfile, fileName)
			LibFileIO.DeleteFile(fileName)
			prgGlobals.oModSxd1(avIndex).SetBlockLib(CShort(0))
		End If
		
		fileName = Nothing
		finalfile = Nothing
	End Sub
	
	''' <summary>
	''' Asks through SaveDialog kind 1, which inserts nowfile into the message. The drawing is saved
	''' to nowfile only when the user confirmed, that is when file_copied comes back as 1.
	''' </summary>
	Public Sub SaveFileDialog(ByRef nowfile As String)
		Dim file_copied As Short
		Dim fromauto As Short
		
		fromauto = 1
		SaveDialog(fromauto, nowfile, file_copied)
		
		If file_copied = 1 Then prgGlobals.oModSxd(avIndex).SAVEsxdFile(nowfile, Nothing)
	End Sub
	
	''' <summary>
	''' Shows a yes/no style message and sets dlok to 1 only when apnaioxi returns ksum = 1. Kinds
	''' other than 1, 2 or 3 leave dlok at 0 and show nothing.
	''' </summary>
	Public Sub SaveDialog(ByRef dknd As Short, ByRef nowfile As String, ByRef dlok As Short)
		Dim x As String
		Dim xar As String
		Dim ksum As Single
		Dim mynumber As Short
		Dim fname As String
		
		dlok = 0 'sizing case
		
		If dknd = 1 Or dknd = 2 Or dknd = 3 Then
			
			' Kinds 1, 2 and 3 select messages 59, 60 and 61.
			mynumber = 58 + dknd
			Call PrgRest.GetMessage(mynumber, x, avIndex)
			
			If dknd = 1 Or dknd = 3 Then
				fname = "!"
				xar = nowfile
				' For kinds 1 and 3 the "!" placeholder in the message text is replaced by
				' nowfile.
				Call LibGen.Replacement(x, fname, xar)
			End If
			prgGlobals.oModSxd(avIndex).sxdmsg(x, CShort(1))
			
			If dknd = 1 Or dknd = 2 Or dknd = 3 Then
				
				LibGen.wingreek(x)
				
				' fFormOn is True only while apnaioxi runs and is switched back off as soon as it
				' returns.
				prgGlobals.oCyrazo(avIndex).fFormOn = True
				LibGen.apnaioxi(x, ksum)
				prgGlobals.oCyrazo(avIndex).fFormOn = False
				
				If ksum = 1 Then dlok = 1
			End If
			x = Nothing
			fname = Nothing
			xar = Nothing
		End If
		
	End Sub 'SaveDialog
	
	''' <summary>
	''' Tests entity cnmint against every earlier entity 1 to cnmint-1 and stops at the first
	''' intersection point that lies inside the selection box. Each entity is one segment from the
	''' coordinate arrays, or exnber pieces of width mh = 8 taken from its ExpEllStr entry when that
	''' entry is non-empty. On success, dne = 2, xN and yN hold the point, and qi holds the other
	''' entity's index. Otherwise dne is 0.
	''' </summary>
	Public Sub InterSectionNear(ByRef x1ps() As Single, ByRef y1ps() As Single, ByRef x2ps() As Single, ByRef y2ps() As Single, ByRef ExpEllStr() As String, ByRef cnmint As Short, ByRef exnber As Single, ByRef xN As Single, ByRef yN As Single, ByRef dne As Short, ByRef qi As Short, ByRef selx1m As Single, ByRef selx2m As Single, ByRef sely1m As Single, ByRef sely2m As Single)
		Dim x11 As Single
		Dim x22 As Single
		Dim y11 As Single
		Dim y22 As Single
		Dim xv1 As Single
		Dim xv2 As Single
		Dim yv1 As Single
		Dim yv2 As Single
		Dim xw1 As Single
		Dim xw2 As Single
		Dim yw1 As Single
		Dim yw2 As Single
		Dim i As Short
		Dim r As Short
		Dim j As Short
		Dim k As Short
		Dim SitN As Short
		Dim oj As Short
		Dim mh As Short = 8
		
		dne = 0
		
		If Len(ExpEllStr(cnmint)) <> 0 Then
			oj = CShort(exnber)
		Else
			oj = 1
		End If
		
		' The box test below accepts a point only when x11 <= x22 and y11 <= y22.
		LibMath.Equal4Single(x11, x22, y11, y22, selx1m, selx2m, sely1m, sely2m)
		
		LibMath.SwapSingle(x11, y11, x22, y22)
		' The same exnber gives the piece count for every expanded entity, both the outer one and
		' the inner ones.
		For i = 1 To oj
			If Len(ExpEllStr(cnmint)) <> 0 Then
				GiveMeVline(ExpEllStr(cnmint), mh, oj, i, xv1, yv1, xv2, yv2)
			Else 
				LibMath.Equal4Single(xv1, yv1, xv2, yv2, x1ps(cnmint), y1ps(cnmint), x2ps(cnmint), y2ps(cnmint))
			End If
			
			' qi is ByRef and is also the loop variable, so the caller receives the index of the
			' matching entity.
			For qi = 1 To (cnmint - 1)
				If Len(ExpEllStr(qi)) <> 0 Then
					SitN = CShort(exnber)
				Else
					SitN = 1
				End If
				
				For r = 1 To SitN
					If Len(ExpEllStr(qi)) <> 0 Then
						GiveMeVline(ExpEllStr(qi), mh, SitN, r, xw1, yw1, xw2, yw2)
					Else 
						LibMath.Equal4Single(xw1, yw1, xw2, yw2, x1ps(qi), y1ps(qi), x2ps(qi), y2ps(qi))
					End If
					
					j = 0
					k = 0
					' CheckPsalidisi is consulted for each piece in turn. A result of 2 from
					' either call skips InterSectLines for this pair of pieces.
					If LibMath.FnzeroM(xw1 - xw2) = 0 And LibMath.FnzeroM(yw1 - yw2) = 0 Then CheckPsalidisi(xw1, yw1, xw2, yw2, xv1, yv1, xv2, yv2, j)
					If j <> 2 Then
						If LibMath.FnzeroM(xv1 - xv2) = 0 And LibMath.FnzeroM(yv1 - yv2) = 0 Then CheckPsalidisi(xv1, yv1, xv2, yv2, xw1, yw1, xw2, yw2, k)
						If k <> 2 Then
							prgGlobals.oMath(avIndex).InterSectLines(xw1, yw1, xw2, yw2, xv1, yv1, xv2, yv2, xN, yN, dne)
							' Only dne = 2 with the point inside the box ends the search. The GoTo
							' leaves all three loops with dne, xN, yN and qi intact.
							If dne = 2 Then
								If xN >= x11 And xN <= x22 Then '3 24 08
									If yN >= y11 And yN <= y22 Then GoTo jmpInters
								End If
							End If
						End If
					End If
					' Clears dne so that a rejected or missing intersection is not reported to the
					' caller.
					dne = 0
				Next r
			Next qi
		Next i
jmpInters: 
	End Sub
	
	
	Public Sub MiniNearExpEllipse(ByRef psEndp As Short, ByRef mselect As Short, ByRef ExpEllStr As String, ByRef xyzC1 As Single, ByRef xyzC2 As Single, ByRef xyzR1 As Single, ByRef xyzR2 As Single, ByRef BLKtrans As Short, ByRef BLKT2(,) As Single, ByRef exnber As Single, ByRef sProperties() As String, ByRef sKey As String)
		'################### POLYGONIKO MELO !!!!!!!!!!!!!
		'destroys polypolu
		'stamataei kataxorisi tmimaton ektos an en tw metaksi ektelesei psalidi
		
		Dim ix1 As Single
		Dim ix2 As Single
		Dim iy1 As Single
		Dim iy2 As Single
		Dim i As Short
		Dim bnber As Short
		Dim SitN As Short
		
		' Registration is switched to mode 2 for the ShowPolygonEllipse redraw and set back to 0
		' right after. The order of these three calls matters.
		Call prgGlobals.oModSxd2(avIndex).SetPolygDivIsOn(CShort(2), ExpEllStr) 'stamatima kataxorisi
		
		Call prgGlobals.oModSxd2(avIndex).ShowPolygonEllipse(xyzC1, xyzC2, xyzR1, xyzR2, BLKtrans, BLKT2, exnber, Nothing, CShort(1), CShort(0), sProperties, sKey, CShort(0), 0, 0, 0, 0) 'reset elips
		
		Call prgGlobals.oModSxd2(avIndex).SetPolygDivIsOn(CShort(0), ExpEllStr) 'ksekinima kataxorisi tmimaton
		
		If psEndp = 1 Then 'ean einai psalidi
			
			' The piece count is the string length divided by the field width 8. For example, 40
			' characters give 5 pieces, each passed to SxdSelectLine as one line.
			mselect = 1
			Dim mh As Short = 8
			bnber = Len(ExpEllStr) / mh
			For i = 1 To bnber
				GiveMeVline(ExpEllStr, mh, bnber, i, ix1, iy1, ix2, iy2)
				Call prgGlobals.oModSxd(avIndex).SxdSelectLine(ix1, iy1, ix2, iy2, SitN)
				'dipla elegxos mselect
				If mselect = 0 Then
					ExpEllStr = Nothing
					Exit Sub
				End If
			Next i
			' ExpEllStr is cleared on both exits of this branch. Callers must not reuse it after
			' psEndp = 1.
			ExpEllStr = Nothing
		End If
		
	End Sub
	
	
	Public Sub KindLineInfo(ByRef IsLine As Short, ByRef IsPoint As Short, ByRef IsArc As Short, ByRef isBlock As Short, ByRef IsText As Short, ByRef IsShape As Short, ByRef DrawLay As Short, ByRef DrawClr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef kindline As Short)
		Dim strin As String
		Dim mggnum As Short
		Dim mstyle As Short
		
		mggnum = 0
		mstyle = DrawStyle
		If IsPoint = 1 Then '2close
			mggnum = 21
		ElseIf IsArc = 1 And IsText = 0 Then  'Arc..
			mggnum = 22
			' Arcs, text and blocks always report style 0 instead of DrawStyle.
			mstyle = 0
		ElseIf IsArc = 1 And IsText = 1 Then  'Text..
			mggnum = 23
			mstyle = 0
		ElseIf isBlock = 1 And IsArc = 0 Then  'block symbol
			mggnum = 24
			mstyle = 0
		ElseIf IsLine = 2 Then  'edge line
			mggnum = 25
		ElseIf IsLine = 1 Then  'edge line
			mggnum = 26
		End If
		
		If mggnum <> 0 Then
			
			Call PrgRest.GetMessage(mggnum, strin, avIndex)
			
			If prgGlobals.oProp(avIndex).Language = 30 Then 'Greek windows
				LibGen.wingreek(strin)
			End If
			
		Else 
			
			' When no flag matches, kindline 7, 8, 11 and 9 get fixed English names. Any other
			' kindline leaves strin Nothing, so only the "/L.../T..." suffix is shown.
			If kindline = 7 Then
				strin = "Shape"
			ElseIf kindline = 8 Then 
				strin = "External lines"
			ElseIf kindline = 11 Then 
				strin = "Curve"
			ElseIf kindline = 9 Then 
				strin = "Data"
			End If
		End If
		
		strin = strin & "/L" & LibMath.Fnsti(DrawLay) & "/C" & LibMath.Fnsti(DrawClr) & "/W" & LibMath.Fnsti(DrawPax) & "/T" & LibMath.Fnsti(mstyle)
		' The same text goes to sxdmsg and to a message box.
		prgGlobals.oModSxd(avIndex).sxdmsg(strin, CShort(0))
		MsgBox((strin), MsgBoxStyle.Information)
		strin = Nothing
	End Sub
	
	''' <summary>
	''' When extstr is non-empty, reads four values from position 1 into ix1, iy1, ix2 and iy2 and
	''' copies them to the chx and chy outputs. It also resets both olddxy values to ze. An empty
	''' extstr leaves every argument untouched.
	''' </summary>
	Public Sub NearExtendixiy(ByRef extstr As String, ByRef chx1 As Single, ByRef ix1 As Single, ByRef chy1 As Single, ByRef iy1 As Single, ByRef chx2 As Single, ByRef ix2 As Single, ByRef chy2 As Single, ByRef iy2 As Single, ByRef olddxy1 As Single, ByRef olddxy2 As Single, ByRef ze As Single)
		
		If Len(extstr) <> 0 Then
			Dim lp As Single
			lp = 1
			LibMath.FourRcvs(extstr, lp, ix1, iy1, ix2, iy2)
			chx1 = ix1
			chy1 = iy1
			chx2 = ix2
			chy2 = iy2
			olddxy1 = ze
			olddxy2 = ze
		End If
		
	End Sub
	
	
	Public Sub NearCheckEnergTy(ByRef energty As Short, ByRef oldenergty As Short, ByRef nogood As Short, ByRef delcmnd As Short, ByRef eraseon As Short, ByRef selecton As Short, ByRef selectoff As Short, ByRef lineon As Short, ByRef extendon As Short, ByRef energbuf As String)
		
		'SPECIAL CASE : characters (in text & arc) are coming like mht(204), but they aren't control characters
		If energty <> 204 Then oldenergty = energty
		
		' nogood is recomputed on every call, so a rejection lasts for one command only.
		nogood = 0
		If eraseon <> 0 Then
			selecton = 0 'ertyxaion EROR subr.
			selectoff = 0
			' Erase cannot run while lineon is 2 or extend is active. In that case erase is
			' switched off and the command is refused.
			If lineon = 2 Or extendon <> 0 Then
				nogood = 1
				eraseon = 0
			End If
		End If
		
		If nogood = 1 Then
			prgGlobals.oModSxd1(avIndex).UnableComMsg(delcmnd)
			' The command is replaced by code 1, and energbuf is re-encoded with Mki so that the
			' buffer matches energty.
			energty = 1
			energbuf = LibMath.Mki(energty)
		End If
		
	End Sub
	
	Public Sub ResetDrawPositions(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef newpos As Short, ByRef selpos As Short, ByRef zompos As Short, ByRef clippos As Short, ByRef mhden As Short, ByRef one As Short, ByRef arxcc As Short, ByRef inonew As Short, ByRef drawtrans As Short)
		
		' Resets four positions through ResetDrawPos. Their last arguments are mhden, mhden, one
		' and arxcc, for the new, select, zoom and clip positions in that order.
		Call LibMemory.ResetDrawPos(ssegkm, soff0, newpos, mhden)
		Call LibMemory.ResetDrawPos(ssegkm, soff0, selpos, mhden)
		Call LibMemory.ResetDrawPos(ssegkm, soff0, zompos, one)
		Call LibMemory.ResetDrawPos(ssegkm, soff0, clippos, arxcc) 'zoomarisma office 37 342 OK!!
		inonew = 0 'change uni
		drawtrans = 1 'arxicopoisi trasaron pausis (katw aristera)
		
	End Sub
	
	
	''' <summary>
	''' Edits the drawing limits in a six-field dialog. Z is always 0, being forced to 0 both on
	''' entry and on exit. X and Y change only when the dialog is accepted and at least one field is
	''' non-zero.
	''' </summary>
	Public Sub LimitsDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef wdmaxx As Single, ByRef wdminx As Single, ByRef wdmaxy As Single, ByRef wdminy As Single, ByRef wdmaxz As Single, ByRef wdminz As Single)
		
		Dim mhboxe As Short
		Dim mytag As String
		Dim mylinp As String
		Dim mynumber As String
		Dim inboxe() As String
		Dim ksi As Single
		Dim ks() As Single
		Dim boxcount As Single
		Dim mh As Single
		' Arrays are sized 0 to 6 and used from index 1, so ks(1..6) line up with inboxe(1..6).
		ReDim inboxe(6)
		ReDim ks(6)
		
		mh = 8
		
		wdminz = 0
		wdmaxz = 0
		ks(1) = wdminx
		ks(2) = wdminy
		ks(3) = wdminz
		ks(4) = wdmaxx
		ks(5) = wdmaxy
		ks(6) = wdmaxz
		
		mylinp = "Xmin= Ymin= Zmin= Xmax= Ymax= Zmax= "
		For mhboxe = 1 To 6
			' Each label is a 6-character slice of mylinp. For example, mhboxe = 4 gives
			' Mid(mylinp, 19, 6), which is "Xmax= ".
			mytag = Mid(mylinp, (mhboxe - 1) * 6 + 1, 6)
			Call MakeOneNumber(mh, ks(mhboxe), mynumber)
			inboxe(mhboxe) = mytag & mynumber & "_"
		Next mhboxe
		
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		
		For mhboxe = 1 To 6
			' Val reads the leading number and yields 0 when there is none, so blank fields become
			' 0.
			ks(mhboxe) = CSng(Val(inboxe(mhboxe)))
		Next mhboxe
		
		' All six values being 0 is treated as a cancel, and the limits stay as they were.
		If ks(1) = 0 And ks(2) = 0 And ks(3) = 0 And ks(4) = 0 And ks(5) = 0 And ks(6) = 0 Then boxans = 0
		
		If boxans = 1 Then
			wdminx = ks(1)
			wdminy = ks(2)
			wdminz = ks(3)
			wdmaxx = ks(4)
			wdmaxy = ks(5)
			wdmaxz = ks(6)
			LibMath.SwapSingle(wdminx, wdminy, wdmaxx, wdmaxy)
		End If
		
		inboxe = Nothing
		ks = Nothing
		mytag = Nothing
		mylinp = Nothing
		mynumber = Nothing
		wdminz = 0
		wdmaxz = 0
		
	End Sub
	
	''' <summary>
	''' Edits one property value. energty 119 edits ChPstyle. Any other energty maps to a field
	''' index with Changen = energty - 94; for example, energty 96 gives Changen 2.
	''' </summary>
	Public Sub ChangeDialogBox(ByRef BakRnd As Short, ByRef viewcl As Short, ByRef boxans As Short, ByRef energty As Short, ByRef Changen As Short, ByRef ChangeW As Single, ByRef ChPstyle As Short)
		'sxo22 to class
		'--------------
		Dim ChangeW2 As Single
		Dim ChangeW3 As Single
		Dim mh As Single
		Dim lensei As Short
		Dim mynumber As String
		Dim ChangeN2 As String
		Dim kpou As Short
		Dim inboxe() As String
		Dim mynumber2 As Short
		
		mh = 8
		
		If energty <> 119 Then
			Changen = energty - 94 'giving 1,2,3,4...
			mynumber2 = 42
			Call PrgRest.GetMessage(mynumber2, mynumber, avIndex) 'first line of labels
			' Message 42 holds seven equal-width labels. If it is 70 characters long, each label
			' is 10 wide, and Changen 2 takes Mid(mynumber, 11, 10).
			lensei = Len(mynumber) / 7 'includes typical spaces..
			mynumber = Mid(mynumber, (Changen - 1) * lensei + 1, lensei)
			LibGen.dejikena(mynumber)
			ChangeN2 = Space(mh)
		Else
			mynumber2 = 62
			Call PrgRest.GetMessage(mynumber2, mynumber, avIndex) 'first line of labels
			ChangeW2 = CSng(ChPstyle)
			Call MakeOneNumber(mh, ChangeW2, ChangeN2)
		End If
		ReDim inboxe(1)
		inboxe(1) = mynumber & " = " & ChangeN2 & "_"
		mynumber = Nothing
		
		boxans = 1
		'================= parmeno synolo lepton change
		If prgGlobals.oDirect(avIndex).Get_DirectChange(ChangeW3) Then
			ChangeW = ChangeW3
		Else
			prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
			ChangeN2 = inboxe(1)
			ChangeW = CSng(Val(ChangeN2))
			ChangeN2 = Nothing
		End If
		inboxe = Nothing
		
		'ALL NUMBERS AS INTEGERS
		If ((Changen < 6) Or (energty = 119)) And boxans = 1 Then
			' Int rounds toward negative infinity, so 2.7 gives 2 and -2.5 gives -3.
			ChangeW = Int(ChangeW)
			' And binds tighter than Or. The value is rejected when Changen is 3 and the value is
			' 0, or in every integer case when it lies outside 0 to 255.
			If Changen = 3 And ChangeW = 0 Or (ChangeW < 0 Or ChangeW > 255) Then 'linestyle
				LibApi.Beep()
				boxans = 0
			End If
			If Changen = 2 Then 'colorq
				If ChangeW > 255 Then
					LibApi.Beep()
					boxans = 0
				End If
			End If
		End If
		
		If boxans = 1 Then
			If energty = 119 Then 'pstyle
				' An unchanged style is reported as boxans 0, so the caller does nothing.
				If ChPstyle = ChangeW Then
					boxans = 0
					Exit Sub
				Else
					ChPstyle = CShort(ChangeW)
				End If
			Else 
				'VARFOs SIMBOLAIOxeEPNO ksekinaei to eitandak apo to 2 allios h thesi tou ksekinaei apo to 1..
				If Changen = 5 Then
					ChPstyle = 1
				Else
					ChPstyle = 0
				End If
				' Fields above 4 shift down one place: Changen 5 becomes 4 with ChPstyle 1, and
				' Changen 6 becomes 5 with ChPstyle 0. The shift happens only when boxans is 1.
				If Changen > 4 Then Changen = Changen - 1
			End If
		End If
		
	End Sub
	
	
	''' <summary>
	''' Prompts for two numbers labelled Dx/Dy when poio is 0 or A1/A2 when poio is 1. Any other
	''' poio shows no labels.
	''' </summary>
	Public Sub GridDialogBox(ByRef poio As Short, ByRef viewcl As Short, ByRef boxans As Short, ByRef GridDX As Single, ByRef GridDY As Single)
		'--------------------
		'IN & OUT viewcl
		Dim mhny As Single
		Dim ltag As String
		Dim ltag2 As String
		Dim lnumber2 As String
		
		mhny = 8
		
		If poio = 0 Then
			'Line Dx/Dy
			ltag = "Dx= "
			ltag2 = "Dy= "
		End If
		If poio = 1 Then
			'Arc Angle1/Angle2
			ltag = "A1= "
			ltag2 = "A2= "
		End If
		
		Dim lnumber As String
		Call MakeTwoNumbers(mhny, GridDX, GridDY, lnumber, lnumber2)
		
		' Index 0 is unused, as in the other dialogs.
		Dim inboxe(2) As String
		inboxe(1) = ltag & lnumber & "_"
		inboxe(2) = ltag2 & lnumber2 & "_"
		
		boxans = 1
		
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		
		lnumber = inboxe(1)
		lnumber2 = inboxe(2)
		inboxe = Nothing
		
		' GridDX and GridDY are reassigned from the returned entries whatever boxans comes back
		' as.
		GridDX = CSng(Val(lnumber))
		GridDY = CSng(Val(lnumber2))
		
		lnumber = Nothing
		lnumber2 = Nothing
		ltag = Nothing
		ltag2 = Nothing
	End Sub
	
	
	'@ 07 04 10
	Public Sub DimDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef Arrdst As Single)
		'-----------------------
		'IN & OUT viewcl
		Dim mh As Single
		Dim ltag2 As String
		
		mh = 8
		
		Call MakeOneNumber(mh, Arrdst, ltag2)
		' A zero distance is shown as a blank 8-character field instead of a number.
		If Arrdst = 0 Then ltag2 = Space(mh)
		
		Dim ltag As String
		Call PrgRest.GetMessage(43, ltag, avIndex)
		Dim inboxe(1) As String
		inboxe(1) = ltag & ltag2 & "_"
		ltag = Nothing
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		ltag2 = inboxe(1)
		inboxe = Nothing
		Arrdst = CSng(Val(ltag2))
		ltag2 = Nothing
	End Sub
	
	
	''' <summary>
	''' Collects the hatch spacing, angle, the two small integer settings and a mask name in one
	''' five-field dialog. Hin, Hbrd and Htheta are clamped after the dialog.
	''' </summary>
	Public Sub HatchDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String)
		
		Dim Hin2 As Single
		Dim Hbrd2 As Single
		Dim tag As String
		Dim mh As Single
		Dim ltag As String
		Dim ltag2 As String
		Dim mltag As String
		Dim mltag2 As String
		Dim lnumber As String
		Dim lnumber2 As String
		Dim inboxe(5) As String
		Dim reply As Single
		Dim ok As Short
		
		Hin2 = CSng(Hin)
		Hbrd2 = CSng(Hbrd)
		
		mh = 8
		
		Call MakeTwoNumbers(mh, Hdist, Htheta, ltag, ltag2)
		
		' Hin and Hbrd are converted to Single only so that MakeTwoNumbers can format them.
		Call MakeTwoNumbers(mh, Hin2, Hbrd2, mltag, mltag2)
		
		'Half Distance Between Parallel Lines
		Call PrgRest.GetMessage(44, tag, avIndex)
		inboxe(1) = tag & ltag & "_"
		Call PrgRest.GetMessage(45, tag, avIndex) 'angle from (-90, 360)
		inboxe(2) = tag & ltag2 & "_"
		Call PrgRest.GetMessage(46, tag, avIndex)
		inboxe(3) = tag & mltag & "_"
		Call PrgRest.GetMessage(47, tag, avIndex)
		inboxe(4) = tag & mltag2 & "_"
		lnumber = Space(mh)
		Call PrgRest.GetMessage(72, tag, avIndex)
		' The mask field always starts blank.
		inboxe(5) = tag & lnumber & "_"
		
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 120)
		
		ltag = inboxe(1)
		ltag2 = inboxe(2)
		mltag = inboxe(3)
		mltag2 = inboxe(4)
		HMask = inboxe(5)
		LibGen.dejikena(HMask)
		
		inboxe = Nothing
		
		ok = 1
		GetDtByteValue(Hin, ok, mltag)
		' Hin is kept to 0 or 1, and anything else becomes 1. Hbrd is kept to 0 to 3, and anything
		' else becomes 0.
		If Hin > 1 Or Hin < 0 Then Hin = 1
		
		ok = 0
		GetDtByteValue(Hbrd, ok, mltag2)
		If Hbrd > 3 Or Hbrd < 0 Then Hbrd = 0
		
		Hdist = CSng(Val(ltag))
		Htheta = CSng(Val(ltag2))
		ltag = Nothing
		ltag2 = Nothing
		mltag = Nothing
		mltag2 = Nothing
		tag = Nothing
		lnumber = Nothing
		
		' if bksf don't apostoli toso mikro theta k meta den plisiazei
		If Htheta > 360 Or Htheta < -90 Then
			PrgRest.hxos()
			Htheta = 0
		End If
		
	End Sub
	
	''' <summary>
	''' Writes the five hatch values, one per line, to "hatch.tmp" in the work directory. The order
	''' is distance, angle, Hin, Hbrd, mask. The file path is returned in VertInfo and HMask is
	''' cleared, so any reader must follow this line order.
	''' </summary>
	Public Sub MakeHatchAsciiFile(ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef VertInfo As String, ByRef HMask As String)
		Dim aesio As Short
		
		VertInfo = prgGlobals.oDim(avIndex).sWorkDir & "hatch.tmp"
		Call PrgRest.OpenForOutAsciiFile(VertInfo, aesio)
		PrintLine(aesio, LibGen.sNumber(Hdist))
		PrintLine(aesio, LibGen.sNumber(Htheta))
		PrintLine(aesio, LibGen.sNumber(Hin))
		PrintLine(aesio, LibGen.sNumber(Hbrd))
		PrintLine(aesio, HMask)
		LibFileIO.FileClose(aesio)
		HMask = Nothing
	End Sub
	
	Public Sub DxfDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef Dxffile As String, ByRef energty As Short, ByRef Lay As String)
		Dim ggh As Short
		
		Dim mynumber As String
		' Codes 68 and 214 ask for a second field holding the layer. All other codes ask for the
		' file name only.
		If energty = 68 Or energty = 214 Then 'grapse ena or dyo gramates
			ggh = 2
		Else 
			ggh = 1
		End If
		
		Dim inboxe() As String
		ReDim inboxe(ggh)
		
		Dim mhny As Short
		If energty = 127 Then ' new layer
			mhny = 68
		Else 
			mhny = 48
		End If
		
		Call PrgRest.GetMessage(mhny, mynumber, avIndex)
		inboxe(1) = mynumber & Space(50) & "_"
		' Codes 214 and 215 change "DXF" to "DWG" in the file label.
		If energty = 214 Or energty = 215 Then LibGen.Replacement(inboxe(1), "DXF", "DWG")
		
		If energty = 68 Or energty = 214 Then
			Call PrgRest.GetMessage(63, mynumber, avIndex) 'export DXF ...
			inboxe(2) = mynumber & Space(50) & "_"
		End If
		
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		Dxffile = inboxe(1)
		If energty = 68 Or energty = 214 Then
			Lay = inboxe(2)
			LibGen.dejikena(Lay)
		End If
		inboxe = Nothing
		
		LibGen.dejikena(Dxffile)
		
		mynumber = Nothing
		' The name goes through CheckFileName only if the dialog was accepted. Any rejection
		' clears Lay, so the caller never keeps a stale layer.
		If boxans = 1 Then CheckFileName(Dxffile, boxans)
		If boxans = 0 Then Lay = Nothing
	End Sub
	
	Public Sub SetBlockName(ByRef sBlockName As String)
		' The stored name is consumed by the next BlockDialogBox call, which then skips the
		' prompt.
		my_BlockName = sBlockName
	End Sub
	
	Public Sub BlockDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef blockname As String)
		'bug@120209 When block begins with a '-' char the name cannot be read from the dialogbox.
		'--------------------
		'IN & OUT viewcl
		
		If Len(my_BlockName) <> 0 Then
			
			' A preset name is cut to 8 characters and accepted as it is, without the character or
			' CheckFileName checks applied below.
			blockname = my_BlockName
			If Len(blockname) > 8 Then blockname = Mid(blockname, 1, 8)
			boxans = 1
			my_BlockName = Nothing
			Exit Sub
		End If
		
		Dim mynumber As String
		Dim inboxe(1) As String
		
		Call PrgRest.GetMessage(49, mynumber, avIndex) 'Block Name, Shape Name
		If mynumber = vbNullString Then mynumber = "Block name:"
		
		inboxe(1) = mynumber & Space(8) & "_"
		
		boxans = 1
		
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		
		blockname = inboxe(1)
		inboxe = Nothing
		LibGen.dejikena(blockname)
		
		mynumber = Nothing
		
		' Typed names longer than 8 characters are refused with boxans 0.
		If Len(blockname) > 8 Then
			blockname = Nothing
			boxans = 0
			LibApi.Beep()
		End If
		
		Dim tildes As Single
		Dim disti As Single
		tildes = modUpgradeFunctions.InStr(blockname, "~")
		disti = modUpgradeFunctions.InStr(blockname, ":")
		
		' A name with "~" or ":" is blanked, but boxans stays 1, so CheckFileName receives an
		' empty name. KillBlockFiles treats "~0" in a name specially.
		If tildes <> 0 Or disti <> 0 Then
			LibApi.Beep()
			blockname = Nothing
		End If
		
		If boxans = 1 Then CheckFileName(blockname, boxans)
		
	End Sub
	
	''' <summary>
	''' Asks for a file name using message 65 when knd is 0 and message 71 otherwise. h changes only
	''' when the dialog is accepted.
	''' </summary>
	Public Sub GetFileDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef knd As Short, ByRef h As String)
		Dim mhny As Short
		Dim mynumber As String
		Dim inboxe(1) As String
		
		If knd = 0 Then ' 0=png, 1=jpg
			mhny = 65
		Else 
			mhny = 71
		End If
		
		Call PrgRest.GetMessage(mhny, mynumber, avIndex) 'file name
		
		inboxe(1) = mynumber & Space(10) & "_" 'file name
		
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		
		If boxans = 1 Then
			h = inboxe(1)
			LibGen.dejikena(h)
		End If
		
	End Sub
	
	Public Sub StringDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef t As String, ByRef h As String)
		
		Dim inboxe(1) As String
		' h is passed through elegmhkos before it is shown as the default.
		LibGen.elegmhkos(h, 40, 32) 'ena mhkos piskoy
		
		inboxe(1) = t & ": " & h & "_"
		
		boxans = 1
		prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 0)
		
		If boxans = 1 Then
			' Text containing "[" or "]" is refused with a tone. h keeps its previous value while
			' boxans stays 1.
			If modUpgradeFunctions.InStr(inboxe(1), "]") = 0 And modUpgradeFunctions.InStr(inboxe(1), "[") = 0 Then ' Check brackets
				h = inboxe(1)
				LibGen.dejikena(h)
			Else
				LibApi.Beep()
			End If
		End If
		
		inboxe = Nothing
		
	End Sub
	
	''' <summary>
	''' Gets a text string from the dialog or from a pending direct change. boxans = -1 on entry
	''' instead writes Text to "~text.tmp" and opens help on it, then reads the edited text back.
	''' </summary>
	Public Sub TextDialogBox(ByRef Tools As Short, ByRef viewcl As Short, ByRef boxans As Short, ByRef Text As String)
		'in & out BAKRND
		Dim bakrnd As String 'helpful when sxo not active
		Dim tmpstr As String
		Dim tmpstr2 As String
		Dim tmpstr3 As String
		Dim aesio As Short
		Dim erriki As Short
		
		tmpstr = prgGlobals.oDim(avIndex).sWorkDir & "~text.tmp"
		
		If boxans = -1 And Not prgGlobals.oDirect(avIndex).Has_DirectChange() Then
			Call PrgRest.OpenForOutAsciiFile(tmpstr, aesio)
			PrintLine(aesio, Text)
			LibFileIO.FileClose(aesio)
			' Setting Text to "@T:" with boxans 1 steers execution into the help branch below.
			Text = "@T:" 'ortwsia
			boxans = 1 'PALI ORTHOGRAFIA
		Else
			Dim inboxe(1) As String
			Call PrgRest.GetMessage(50, tmpstr3, avIndex) 'TEXT
			inboxe(1) = tmpstr3 & Space(58) & "_"
			boxans = 1
			
			'================= parmeno synolo leptwn change
			If prgGlobals.oDirect(avIndex).Get_DirectChange(bakrnd) Then
				Text = bakrnd
			Else
				prgGlobals.oModSxd1(avIndex).InputSxdBox(inboxe, boxans, viewcl, 200) 'lines
				Text = inboxe(1)
			End If
			inboxe = Nothing
			tmpstr3 = Nothing
		End If
		
		'exod apo to help kai delete file
		If boxans = 1 And Len(Text) = 3 Then
			tmpstr2 = Mid(Text, 1, 4)
			LibGen.mikra(tmpstr2)
			If tmpstr2 = "@T:" Then
				erriki = 0
				prgGlobals.oModLb1(avIndex).ExecHelp(Tools, erriki, tmpstr, Nothing)
				' boxans 2 tells the caller that the text came from help and not from the dialog.
				boxans = 2 'gia na min sbisei tempul..H
				Text = Nothing
				If erriki = 1 Then 'petixame to help kleinontas to
					GetTextFromFile(tmpstr, Text)
					'find dyo eneraia menta shmata stelnei to helpkey
					If Len(Text) > 1 Then If Right(Text, 2) = LibMath.Chr(13) & LibMath.Chr(13) Then Text = Mid(Text, 1, Len(Text) - 2)
				End If
			End If
			LibFileIO.DeleteFile(tmpstr)
		End If
		
		tmpstr = Nothing
		tmpstr2 = Nothing
		
	End Sub
End Class

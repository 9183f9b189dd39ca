' Connects callers that describe buffers as Short segment/offset pairs or as strings to routines
' that take one Integer address. The usual path converts a string to ANSI bytes, gets its address
' through SegOffByte and mLong (or mLong alone for a pair), and passes the addresses to the
' routine whose name ends in C. The methods ending in VB do their searching in managed code
' instead. The select string they scan is a run of 3-byte records whose first byte is compared
' with nowi. A string changes for the caller only where it is reassigned after the call.
Option Strict Off
Option Explicit On
Module prgNew1
	
    Sub WriteInSxd(ByRef drawtrans As Short, ByRef sseg As Short, ByRef soff As Short, ByRef iPos As Short, ByRef num As Short)
        BytePutMidArr(sseg, soff, iPos, num)
        ' Set to 1 whatever its earlier value, so the caller learns that the buffer was written.
        drawtrans = 1
    End Sub
	
	
	Sub AsmAscGetDrawVals(ByRef BakRnd As Short, ByRef sseg As Short, ByRef soff As Short, ByRef kindpos As Short, ByRef kindline As Short, ByRef DrawLay As Short, ByRef DrawClr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef DrawHandle As Integer)
		Dim lathi As Integer
		mLong(sseg, soff, lathi)
		AscGetDrawValsC(BakRnd, lathi, kindpos, kindline, DrawLay, DrawClr, DrawPax, DrawStyle, DrawHandle)
    End Sub
	
	
	
	Sub FindStartEndCont(ByRef sseg As Short, ByRef soff As Short, ByRef zompos As Short, ByRef one As Short, ByRef ap1 As Short, ByRef ap1end As Short)
		Dim sova As Integer
		Dim lathi As Integer
		mLong(sseg, soff, lathi)
		Dim apo As Integer
		FindStartEndContC(lathi, zompos, one, apo, sova)
		' Both results 0 means nothing was found and yields 0 and 0. Otherwise each result becomes
		' an offset from the base lathi: a base of 5000 with apo 5012 and sova 5090 gives ap1 12
		' and ap1end 90.
		If apo = 0 And sova = 0 Then
			ap1 = 0
			ap1end = 0
		Else
			ap1 = Fni(apo - lathi)
			ap1end = Fni(sova - lathi)
		End If
    End Sub
	
	Sub AsmTransIEEE(ByRef nowlns As Short, ByRef sseg As Short, ByRef soff As Short)
        Dim latk As Integer
        mLong(sseg, soff, latk)
		CTransIEEE(nowlns, latk)
    End Sub
	
	Sub AsmTransMBF(ByRef nowlns As Short, ByRef sseg As Short, ByRef soff As Short)
        Dim latk As Integer
        mLong(sseg, soff, latk)
        CTransMBF(nowlns, latk)
    End Sub
	
	
    ''' <summary>
    ''' Walks arr as a chain of byte records, each starting with a 2-byte length, beginning at the
    ''' 1-based byte position ap1. vCount returns the 1-based position of the first record whose
    ''' body matches findstr, and ap returns that record's length. Both are 0 when a zero length
    ''' word ends the chain or fewer than 2 bytes remain.
    ''' </summary>
    Sub DrawFastInstrVB(ByRef ignch As Short, ByRef ap1 As Short, ByRef arr() As Short, ByRef vCount As Short, ByRef findstr As String, ByRef lefnd As Short, ByRef ap As Short)
		Dim takt As Short
		Dim npoint As Integer
		Dim addr As Integer
		Dim apo As Integer
		Dim pos As Integer
		Dim abt As Byte
        Dim lath As Integer
        Dim looks As Short = Asc("]")
        Dim finds() As Byte = StrConv(findstr, Vb6StrConv.vbFromUnicode)
        ' Size in bytes: an upper bound of 99 means 100 Shorts, so 200 bytes.
        npoint = (Fnr(UboundIntX(arr)) + 1) * 2


        pos = Fnr(ap1) - Fnr(1)

		apo = 0
		Do
			If pos + 2 > npoint Then
				pos = 0
				apo = 0
				Exit Do
			End If
			addr = VarPtr(arr, 0)
			addr = addr + pos
			Call CopyMemory(VarPtr(takt), addr, 2)
			apo = Fnr(takt)
			If takt <> 0 Then
				' A visited record's last byte is overwritten with ']' when it differs, so arr
				' changes even when that record does not match.
				Call CopyMemory(VarPtr(abt), addr + apo - 1, 1)
				If abt <> looks Then
					abt = looks
					Call CopyMemory(addr + apo - 1, VarPtr(abt), 1)
				End If
				addr = addr + 2
				' Compares the first lefnd body bytes with findstr, where a findstr byte equal to
				' ignch matches any byte. lefnd must not exceed the byte length of findstr, or
				' finds(lath - 1) is out of range.
				For lath = 1 To lefnd
					Call CopyMemory(VarPtr(abt), addr, 1)
                    addr = addr + 1
                    If Not (abt = finds(lath - 1) Or finds(lath - 1) = ignch) Then
                        Exit For
                    End If
                Next lath
                ' lath ends at lefnd + 1 only if no byte differed. Example: a non-matching record
                ' of length 12 at offset 0 followed by a matching record of length 20 gives vCount
                ' 13 and ap 20.
                If lath > lefnd Then
                    pos = pos + 1
                    Exit Do
                Else
                    pos = pos + apo
                End If
            Else
                pos = 0
                Exit Do
            End If
        Loop
		vCount = Fni(pos)
		ap = Fni(apo)
    End Sub
	
	''' <summary>
	''' Takes the same parameters as DrawFastInstrVB and passes DrawFastInstrC the addresses of the
	''' ANSI bytes of finds and of s.
	''' </summary>
	Sub DrawFastInstr(ByRef ignch As Short, ByRef ap1 As Short, ByRef s() As Short, ByRef vCount As Short, ByRef finds As String, ByRef lefnd As Short, ByRef ap As Short)
		Dim finda() As Byte
		Dim soff As Integer
		Dim sseg As Integer
		finda = StrConv(finds, Vb6StrConv.vbFromUnicode)
		sseg = VarPtr(finda, 0)
		soff = VarPtr(s, 0)
		DrawFastInstrC(ignch, ap1, soff, vCount, sseg, lefnd, ap)
	End Sub
	
	Sub RefreshZoom(ByRef cnrt As Short, ByRef inwsel As Short, ByRef refreshz As Short, ByRef clippos As Short, ByRef epos As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef zompos As Short, ByRef StartPos As Short, ByRef telch As Short, ByRef minmaxXY As String)
        Dim latk As Integer
        Dim latos As Integer
        Dim soffwork As Short
        Dim ssegwork As Short
		Dim bytework() As Byte
		' RefreshZoomC receives the address of an ANSI copy; nothing is converted back, so
		' minmaxXY itself is left as passed.
		bytework = StrConv(minmaxXY, Vb6StrConv.vbFromUnicode)
		SegOffByte(bytework, ssegwork, soffwork)
        mLong(ssegwork, soffwork, latos)
        mLong(ssegkm, soff0, latk)
		RefreshZoomC(cnrt, inwsel, refreshz, clippos, epos, ap1, ap1end, latk, zompos, StartPos, telch, latos)
    End Sub
	
	Sub FindStrRecordVB(ByRef sSelectStr As String, ByRef maxre As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef okap As Short)
		Dim ap As Short
		Dim findstr As String
		If Len(sSelectStr) = 0 Then
			okap = 0
			Exit Sub
		End If
		' The string must hold exactly maxre 3-character records, or okap is 0. A match returns
		' the 1-based record number, so with maxre 2 record 2 starts at character 4. On a miss
		' okap is not assigned and keeps the caller's value.
		If Len(sSelectStr) <> (Fnr(maxre) * 3) Then
			okap = 0
			Exit Sub
		End If
		findstr = Chr(nowi) & Mki(vCount)
		For ap = 1 To maxre
			If Mid(sSelectStr, (ap - 1) * 3 + 1, 3) = findstr Then
				okap = ap
				Exit Sub
			End If
		Next ap
    End Sub
	
	Sub FindStrRecord(ByRef sSelectStr As String, ByRef maxre As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef okap As Short)
		Dim soff As Short
		Dim i As Integer
		Dim sseg As Short
		Dim sF() As Byte
		
		If Len(sSelectStr) = 0 Then
			okap = 0
			Exit Sub
		End If
		' Unlike FindStrRecordVB, no length check against maxre happens here.
		sF = StrConv(sSelectStr, Vb6StrConv.vbFromUnicode)
		SegOffByte(sF, sseg, soff)
		mLong(sseg, soff, i)
		
		FindStrRecordC(i, maxre, nowi, vCount, okap)
	End Sub
	
	Sub FindStartEndContSelect(ByRef nowi As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef sseg0 As Short, ByRef soff0 As Short, ByRef maxre As Short, ByRef SelectStr As String)
		Dim lathi As Integer
		Dim latbyte As Integer
		Dim soff As Short
		Dim sseg As Short
		Dim bytework() As Byte
		' An address stays 0 when its source is not needed: lathi is set only when maxre is
		' nonzero, and latbyte only when ap1 is -1 on entry.
		If maxre <> 0 Then
			bytework = StrConv(SelectStr, Vb6StrConv.vbFromUnicode)
			SegOffByte(bytework, sseg, soff)
			mLong(sseg, soff, lathi)
		End If
		If ap1 = -1 Then
			mLong(sseg0, soff0, latbyte)
		End If
		FindStartEndContSelectC(nowi, ap1, ap1end, latbyte, maxre, lathi)
    End Sub

    Sub FindStartEndContSelectVB(ByRef nowi As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef maxre As Short, ByRef SelectStr As String)
        Dim s1start As Single
		Dim sEnd As Single
        Dim s1s As Short
        Dim sAll As Boolean
        Dim ap As Short
        Dim bytework() As Byte
        Dim EndByte As Short = 91
        ' These starting values make the first matching record set both bounds. With no match, ap1
        ' returns as Fni(65535) and ap1end as 0.
        s1start = 65535
        sEnd = 0
		If ap1 = -1 Then
			sAll = True
		End If
		bytework = StrConv(SelectStr, Vb6StrConv.vbFromUnicode)
		' SelectStr needs at least maxre * 3 characters, or bytework is indexed past its end.
		For ap = 1 To maxre
			If bytework((ap - 1) * 3) = nowi Then
				' Entry bytes 2 and 3 hold a little-endian position. For example, bytes 16 and 2
				' give 16 + 2 * 256 = 528. Fni stores positions above 32767 in the Short.
				s1s = Fni(bytework((ap - 1) * 3 + 1) + bytework((ap - 1) * 3 + 2) * 256)
                If Fnr(s1s) > sEnd Then sEnd = Fnr(s1s)
                If Fnr(s1s) < s1start Then s1start = Fnr(s1s)
                ' Only when ap1 was -1 on entry: byte 91, the code of '[', goes 2 past each
                ' matching position in the ssegkm:soff0 buffer.
                If sAll Then BytePutMidArr(ssegkm, soff0, Fni(Fnr(s1s) + 2), EndByte)
            End If
		Next ap
		ap1 = Fni(s1start)
		ap1end = Fni(sEnd)
    End Sub

    Sub AsmGetBlocksParam(ByRef sseg As Short, ByRef soff As Short, ByRef fbts As Short, ByRef blkfl As String, ByRef BLKlen As Short, ByRef transBl As String, ByRef BLKdim3 As Short, ByRef BLKtrans As Short)

        Dim latblk As Integer
        Dim latind As Integer
        Dim latins As Integer
        Dim soffTemp As Short
        Dim ssegTemp As Short
        Dim bytework() As Byte
        Dim bytework1() As Byte
        bytework = StrConv(blkfl, Vb6StrConv.vbFromUnicode)

        ' ssegTemp and soffTemp are reused, so each mLong must run before the next SegOffByte call
        ' replaces the pair.
        SegOffByte(bytework, ssegTemp, soffTemp)
        mLong(ssegTemp, soffTemp, latblk)
        bytework1 = StrConv(transBl, Vb6StrConv.vbFromUnicode)

        SegOffByte(bytework1, ssegTemp, soffTemp)
        mLong(ssegTemp, soffTemp, latins)
        mLong(sseg, soff, latind)

        GetBlocksParamC(latind, fbts, latblk, BLKlen, latins, BLKdim3, BLKtrans)
        ' Converting the byte arrays back returns whatever GetBlocksParamC wrote through the ByRef
        ' strings, with their lengths unchanged.
        blkfl = StrConv(bytework, Vb6StrConv.vbUnicode)
        ' A result made only of NUL characters becomes the same number of spaces, so 8 NULs give 8
        ' spaces.
        If blkfl = New String(Chr(0), Len(blkfl)) Then blkfl = New String(Chr(32), Len(blkfl))
        transBl = StrConv(bytework1, Vb6StrConv.vbUnicode)
		
    End Sub
	
	Sub MakeSelectStr(ByRef selecton As Short, ByRef clippos As Short, ByRef selpos As Short, ByRef nowi As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef SelectStr As String, ByRef maxre As Short, ByRef rsseg As Short, ByRef rsoff As Short, ByRef seladd As Short, ByRef bncnrt As Short)
        Dim lathi As Integer
        Dim latkms As Integer
        Dim latrs As Integer
        Dim sseg0 As Short
        Dim soff As Short
        Dim bytework() As Byte
		' With maxre 0, sseg0 and soff keep their default 0, lathi is read from that pair, and
		' SelectStr is not rewritten after the call.
		If maxre <> 0 Then
            bytework = StrConv(SelectStr, Vb6StrConv.vbFromUnicode)
            SegOffByte(bytework, sseg0, soff)
		End If
		mLong(sseg0, soff, lathi)
		mLong(ssegkm, soff0, latkms)
        mLong(rsseg, rsoff, latrs)
		MakeSelectStrC(selecton, clippos, selpos, nowi, latkms, lathi, maxre, latrs, seladd, bncnrt)
        If maxre <> 0 Then SelectStr = StrConv(bytework, Vb6StrConv.vbUnicode)


    End Sub
	
	Sub SetScrollLock(ByRef ScOn As Short)
		
    End Sub
	
	Sub GetScrollLock(ByRef ScOn As Short)

    End Sub
	
	Sub putbox(ByRef lex As Short, ByRef ley As Short, ByRef x1 As Short, ByRef y1 As Short, ByRef aseinit As Short, ByRef hx As String, ByRef xrh As String)
    End Sub
	
	Sub colorscrdsp(ByRef x1 As Short, ByRef y1 As Short, ByRef aseinit As Short, ByRef hx As String, ByRef xrh As String)
    End Sub
	
	Sub colorscrget(ByRef x1 As Short, ByRef y1 As Short, ByRef aseinit As Short, ByRef hx As String, ByRef xrh As String)
    End Sub
	

    Sub scrdsp(ByRef h As String, ByRef X As Short, ByRef Y As Short, ByRef a As Short)
    End Sub
	
	Sub scrget(ByRef h As String, ByRef X As Short, ByRef Y As Short, ByRef l As Short)
    End Sub
	
	Sub AsmSetTransData(ByRef t11 As Single, ByRef t21 As Single, ByRef t31 As Single, ByRef t12 As Single, ByRef t22 As Single, ByRef t32 As Single)
    End Sub
	
	Sub AsmTransForm2xy(ByRef xyz11 As Single, ByRef xyz12 As Single)
    End Sub
End Module

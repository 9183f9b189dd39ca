' Keeps temporary data either in movable global memory blocks or, when memory is unavailable or an
' allocation fails, in numbered push files in the work directory. Stream also maintains a keyed
' record file. Allocated handles are kept in handlstr: openXmem appends to it, closeXmem and
' KillXmemHandle consult it, and CloseAllXmem clears it. A push returns either pou 0 with a memory
' handle, or pou 1 with Handle 0, and the matching pop must be given those same values.
' InstallXmem must run first, because openXmem refuses to allocate and pushes go to files while
' initXmem is 0.
Option Strict Off
Option Explicit On
Friend Class cXmem
	
	Dim m_Index As Integer
	
	''' <summary>
	''' Falls back to prgGlobals.o_index whenever the stored index is 0, so setting 0 from outside
	''' is replaced on the next read. The index selects the work directory used for push files.
	''' </summary>
	Public Property avIndex() As Integer
		Get
			If m_Index = 0 Then
                m_Index = Cyrazo.prgGlobals.o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal x As Integer)
			m_Index = x
		End Set
	End Property
	''' <summary>
	''' Set to 1 by InstallXmem when enough memory is reported, and 0 otherwise. The push, open and
	''' close routines test it.
	''' </summary>
	Dim initXmem As Short
	' Number of the newest push file, shared by the push and pop routines.
	Dim hx As Single
	''' <summary>
	''' Table of allocated handles, each stored as a 4-character chunk made by LibMath.Mkl and read
	''' back with LibMath.cvl, stepping 4 characters at a time. An empty string means no block is
	''' listed.
	''' </summary>
	Dim handlstr As String
	''' <summary>
	''' In-memory copy of the Stream file header, dimensioned when Stream opens the file and erased
	''' when it closes it.
	''' </summary>
	Dim headh() As Short
	
	
	' CYRAZO-Extended Memory Handler
	
	Public Sub GetXmem(ByRef ans As Short)
		' Get length of expaned memory
		
		ans = 2 'maximal 2 MB
		
	End Sub
	
	Public Sub HasXmem(ByRef yes As Short)
		' Check existence of expanded memory
		
		yes = initXmem
		
	End Sub
	
	''' <summary>
	''' GetXmem reports 2 here, so initXmem becomes 1, and the -1/255 test below only matters if
	''' GetXmem reports something else. Emptying handlstr forgets any listed blocks without freeing
	''' them.
	''' </summary>
	Public Sub InstallXmem()
		' Check and Initialization of  expanded memory
		
		Dim keins As Short
		
		
		GetXmem(keins)
		If keins >= 2 Then
			initXmem = 1
		Else
			initXmem = 0
		End If
		
		' correct if xms driver has error
		If (keins = - 1) Or (keins = 255) Then
			initXmem = 0
		End If
		handlstr = vbNullString
		
	End Sub
	
	''' <summary>
	''' Returns True only when xhandle is found in the table and closeXmem reports 0. A zero handle,
	''' an uninitialized state, an empty table, an absent handle or a failed free all return False.
	''' </summary>
	Public Function KillXmemHandle(ByVal xhandle As Integer) As Boolean
		' erase one  xmem handle from internal table
		
		Dim i, erk As Integer
		Dim kAns As Short
		
		
		If (xhandle = 0) Or (initXmem = 0) Or (Len(handlstr) = 0) Then
			Exit Function
		End If
		
		For i = 1 To Len(handlstr) Step 4
			
			If LibMath.cvl(Mid(handlstr, i, 4)) = xhandle Then
				closeXmem(xhandle, kAns)
				If kAns <> 0 Then
					Exit For
				End If
				KillXmemHandle = True
				Exit For
			End If
		Next 
		
	End Function
	
	''' <summary>
	''' Frees the block, then rebuilds handlstr through cAddString, keeping every 4-character chunk
	''' except the closed handle. erk 2 means not initialized, 1 means the free returned nonzero and
	''' the table is left as it is, and 0 means success. Except for erk 2 or an empty table, the
	''' caller's handle is set to 0.
	''' </summary>
	Public Sub closeXmem(ByRef xhandle As Integer, ByRef erk As Short)
		Dim eins As Integer
		Dim i As Single
		Dim kx As New cAddString
		
		
		If initXmem = 0 Then
			erk = 2
			Exit Sub
		End If
		
		If Len(handlstr) = 0 Then
			Exit Sub
		End If
		
		eins = xhandle
		DeallocXmem(eins)
		If eins <> 0 Then
			erk = 1
		Else
			erk = 0
			For i = 1 To Len(handlstr) Step 4
				If LibMath.cvl(Mid(handlstr, i, 4)) <> xhandle Then
					kx.AddString(Mid(handlstr, i, 4))
				End If
			Next 
			handlstr = kx.EndAdd
			kx = Nothing
		End If
		
		xhandle = 0 ' Invalidate handle
		
	End Sub
	
	''' <summary>
	''' Frees every listed handle without checking the results, then clears the table.
	''' </summary>
	Public Sub CloseAllXmem()
		' Close All Xmem Blocks
		
		Dim i, j As Integer
		
		
		If (initXmem = 0) Or (Len(handlstr) = 0) Then
			Exit Sub
		End If
		
		For i = 1 To Len(handlstr) Step 4
			
			j = LibMath.cvl(Mid(handlstr, i, 4))
			DeallocXmem(j)
			If (j = - 1) Or (j = 255) Then
				
			End If
		Next 
		
		handlstr = vbNullString
		
	End Sub
	
	''' <summary>
	''' Locks the block, adds xdoffs to its address and splits the sum into offs and segm;
	''' SegofDynar gives the array's first element the same way. energ only swaps which pair goes
	''' first to MoveBytes, so PushArray (energ 0) and PopArray (energ 1) must stay opposite.
	''' Counter is a Short, and erk is not written.
	''' </summary>
	Public Sub moveFromToXmem(ByRef energ As Short, ByRef xhandle As Integer, ByRef xdoffs As Single, ByRef bytes As Single, ByRef s() As Short, ByRef erk As Short, Optional ByRef iStrPos As Short = 0)
		' Move Bytes from Xmem into ArraySingle or versa
		' energ = 0: XMEM -> S--- energ = 1: XMEM <- S   xdoffs am entfernteren Ende
		
		Dim offs8, zaddr As Integer
		Dim offs, segm, Xzaddr As Short
		Dim i, Counter, j As Short
		Dim hsegm, loffs, hoffs As Short
		
		
        zaddr = Cyrazo.LibApi.GlobalLock(xhandle)
        Cyrazo.LibApi.AddLong(offs8, zaddr, CInt(xdoffs))
        Cyrazo.LibMath.mIntegers(offs8, offs, segm)
        Counter = LibMath.Fni(bytes) '
		
        Cyrazo.LibMemory.SegofDynar(VarPtr(s, 0), hsegm, hoffs)
		
		' Move ARRAY from Memory to S   ---
		If energ = 0 Then
            Cyrazo.LibMemory.MoveBytes(Counter, hsegm, hoffs, offs, segm, iStrPos)
		Else
            Cyrazo.LibMemory.MoveBytes(Counter, offs, segm, hsegm, hoffs, iStrPos)
		End If
		
		' Ender ASM-Procs
        Cyrazo.LibApi.GlobalUnlock(xhandle)
		
	End Sub

    ''' <summary>
    ''' Same copy as above for a Byte array; the overload is picked by the array's element type.
    ''' </summary>
    Public Sub moveFromToXmem(ByRef energ As Short, ByRef xhandle As Integer, ByRef xdoffs As Single, ByRef bytes As Single, ByRef b() As Byte, ByRef erk As Short, Optional ByRef iStrPos As Short = 0)
        Dim offs8, zaddr As Integer
        Dim offs, segm, Xzaddr As Short
        Dim i, Counter, j As Short
        Dim hsegm, loffs, hoffs As Short

        zaddr = Cyrazo.LibApi.GlobalLock(xhandle)
        Cyrazo.LibApi.AddLong(offs8, zaddr, CInt(xdoffs))
        Cyrazo.LibMath.mIntegers(offs8, offs, segm)
        Counter = LibMath.Fni(bytes) '
        Cyrazo.LibMemory.SegofDynar(VarPtr(b, 0), hsegm, hoffs)

        ' Move ARRAY from Memory to S   ---
        If energ = 0 Then
            Cyrazo.LibMemory.MoveBytes(Counter, hsegm, hoffs, offs, segm, iStrPos)
        Else
            Cyrazo.LibMemory.MoveBytes(Counter, offs, segm, hsegm, hoffs, iStrPos)
        End If

        ' Ender ASM-Procs
        Cyrazo.LibApi.GlobalUnlock(xhandle)

    End Sub

	''' <summary>
	''' Same copy, but the other end is the address of a single Integer, split by mIntegers instead
	''' of SegofDynar.
	''' </summary>
	Public Sub moveFromToXmemInteger(ByRef energ As Short, ByRef xhandle As Integer, ByRef xdoffs As Single, ByRef bytes As Single, ByRef int As Integer, ByRef erk As Short, Optional ByRef iStrPos As Short = 0)
		' Move Bytes from Xmem into an Integer or versa
		' energ = 0: XMEM -> S--- energ = 1: XMEM <- S   xdoffs am entfernteren Ende
		
		Dim offs8, zaddr As Integer
		Dim offs, segm, Xzaddr As Short
		Dim i, Counter, j As Short
		Dim hsegm, loffs, hoffs As Short
		
		
        zaddr = Cyrazo.LibApi.GlobalLock(xhandle)
        Cyrazo.LibApi.AddLong(offs8, zaddr, CInt(xdoffs))
        Cyrazo.LibMath.mIntegers(offs8, offs, segm)
		Counter = LibMath.Fni(bytes) ' 
        Cyrazo.LibMath.mIntegers(VarPtr(int), hsegm, hoffs)

		' Move ARRAY from Memory to S   ---
		If energ = 0 Then
            Cyrazo.LibMemory.MoveBytes(Counter, hsegm, hoffs, offs, segm, iStrPos)
		Else
            Cyrazo.LibMemory.MoveBytes(Counter, offs, segm, hsegm, hoffs, iStrPos)
		End If

		' Ender ASM-Procs
        Cyrazo.LibApi.GlobalUnlock(xhandle)
		
	End Sub
	
	''' <summary>
	''' String variant. SegOffStr supplies the string's address, and iStrPos is passed through to
	''' MoveBytes.
	''' </summary>
	Public Sub moveFromToXmemString(ByRef energ As Short, ByRef xhandle As Integer, ByRef xdoffs As Single, ByRef bytes As Single, ByRef str As String, ByRef erk As Short, Optional ByRef iStrPos As Short = 0)
		' Move Bytes from Xmem into ARRAY or versa
		' energ = 0: XMEM -> S--- energ = 1: XMEM <- S   xdoffs am entfernteren Ende


		Dim offs8, zaddr As Integer
		Dim offs, segm, Xzaddr As Short
		Dim i, Counter, j As Short
		Dim hsegm, loffs, hoffs As Short
		
		
        zaddr = Cyrazo.LibApi.GlobalLock(xhandle)
        Cyrazo.LibApi.AddLong(offs8, zaddr, CInt(xdoffs))
        Cyrazo.LibMath.mIntegers(offs8, offs, segm)
		Counter = LibMath.Fni(bytes) ' 
        Cyrazo.LibMemory.SegOffStr(str, hsegm, hoffs)
		
		' Move ARRAY from Memory to S   ---
		If energ = 0 Then
            Cyrazo.LibMemory.MoveBytes(Counter, hsegm, hoffs, offs, segm, iStrPos)
		Else
            Cyrazo.LibMemory.MoveBytes(Counter, offs, segm, hsegm, hoffs, iStrPos)
		End If
		
		' Ender ASM-Procs
        Cyrazo.LibApi.GlobalUnlock(xhandle)
		
	End Sub
	
	''' <summary>
	''' On success erk is 0 and the handle is appended to the table. On allocation failure erk is 1
	''' and xhandle is 0. When not initialized, erk is 2 and xhandle is untouched. AllocXmem also
	''' overwrites the caller's Kbytes with the handle.
	''' </summary>
	Public Sub openXmem(ByRef Kbytes As Integer, ByRef xhandle As Integer, ByRef erk As Short)
		
		If initXmem = 0 Then
			erk = 2
			Exit Sub
		End If
		
		AllocXmem(Kbytes)
		xhandle = Kbytes
		
		If xhandle = - 1 Then
			erk = 1
		Else
			erk = 0
		End If
		
		If erk = 1 Then
			xhandle = 0 ' Reset
		Else
			handlstr = handlstr & LibMath.Mkl(xhandle)
		End If
		
	End Sub
	
	''' <summary>
	''' Stores GlobalFree's result back into kx; callers treat 0 as success.
	''' </summary>
	Public Sub DeallocXmem(ByRef kx As Integer)
        kx = Cyrazo.LibApi.GlobalFree(kx)
	End Sub
	
	''' <summary>
	''' Rounds the requested size up to an even number (1301 becomes 1302) and allocates a movable,
	''' zero-filled block. A failed allocation, which returns 0, is reported as -1; openXmem checks
	''' for that value.
	''' </summary>
	Public Sub AllocXmem(ByRef Kbytes As Integer)
		' Allocate memory
		

		
		Dim kamen, GMEM_ZEROINIT, GMEM_MOVEABLE As Integer
        Dim hlpe, kx, hlpd As Integer

        kx = Kbytes
		
		' re-adjust in multiples of 2
		If kx Mod 2 <> 0 Then
			kx = kx + 1
		End If
		
		' Set allocation parameters
		GMEM_MOVEABLE = 2 'AllocFlag
		GMEM_ZEROINIT = &H40 'AllocFlag
		
		' CallAllocation
        kamen = Cyrazo.LibApi.GlobalAlloc(GMEM_MOVEABLE Or GMEM_ZEROINIT, kx)
		If kamen = 0 Then
			kamen = - 1
		End If
		
		Kbytes = kamen
		
	End Sub
	
	''' <summary>
	''' Memory is tried only when it is installed and the byte count is even. The loop body runs at
	''' most once, since both failure branches set Xa to 0 and success jumps to L_0. Example: bytes
	''' 300 asks openXmem for 1300, while bytes 301 skips memory and goes straight to a file.
	''' </summary>
	Public Sub PushArray(ByRef s() As Short, ByRef pou As Short, ByRef Handle As Integer, ByRef bytes As Short, ByRef erkd As Short)
		' Push byte into  expanded memory in addressable
		' segments

        Dim bb, pxkb As Single
        Dim segm, offs, Erk, ym As Short
        Dim hstr As String
        Dim kx, kamen As Integer
        Dim iStrPos As Short
        Dim Xa, ikx As Short

        erkd = 0

        HasXmem(Xa)
        pou = 0
        '** segments of 64kb bytes


        bb = LibMath.Fnr(bytes)

        kx = LibMath.Fnr(bytes) + 1000
        pxkb = LibMath.FnModulo(bb, 2)

        If pxkb <> 0 Then
            kx = kx + 1
        End If

        Do While ((Xa = 1) And (pxkb = 0))

            openXmem(kx, Handle, erkd)
            If erkd <> 0 Then
                Xa = 0
                erkd = 0
            Else

                Erk = 0
                ' erkd still holds openXmem's 0 here because the copy routine does not change it,
                ' so this normally takes the L_0 exit with the data held in memory.
                moveFromToXmem(Erk, Handle, 0, bb, s, erkd)
                If erkd <> 0 Then
                    closeXmem(Handle, erkd)
                    Xa = 0
                    erkd = 0
                    '*** Xmem full, push data structure onto file
                Else
                    GoTo L_0
                End If
            End If

        Loop

        pou = 1

        ' hx numbers the push files; each file push takes the next number, so the files form a
        ' stack that the pop routines unwind from the newest.
        hx = hx + 1
        hstr = prgGlobals.oDim(avIndex).sWorkDir & "push" & LibMath.Fnst(hx) & ".tmp"

        LibFileIO.Openf(0, 2, hstr, ikx, erkd, 0, False)

        LibFileIO.WriteStream(ikx, 0, erkd, s, bytes, 0, 0)
        LibFileIO.Closef(ikx, erkd)
        hstr = vbNullString
        ' Handle 0 together with pou 1 tells the pop routine to read the file instead of memory.
        Handle = 0 ' File PushDatei

L_0:

    End Sub

    ''' <summary>
    ''' String version of PushArray, with the same even-count rule, handle handling and file
    ''' numbering; the file is written with WriteStreamFromString.
    ''' </summary>
    Public Sub PushArrayString(ByRef str As String, ByRef pou As Short, ByRef Handle As Integer, ByRef bytes As Short, ByRef erkd As Short)
        ' Push byte into  expanded memory in addressable
        ' segments

        Dim bb, pxkb As Single
        Dim segm, offs, Erk, ym As Short
        Dim hstr As String
        Dim kx, kamen As Integer
        Dim iStrPos As Short
        Dim Xa, ikx As Short

        erkd = 0

        HasXmem(Xa)
        pou = 0
        '** segments of 64kb bytes


        bb = LibMath.Fnr(bytes)

        kx = LibMath.Fnr(bytes) + 1000
        pxkb = LibMath.FnModulo(bb, 2)

        If pxkb <> 0 Then
            kx = kx + 1
        End If

        Do While ((Xa = 1) And (pxkb = 0))

            openXmem(kx, Handle, erkd)
            If erkd <> 0 Then
                Xa = 0
                erkd = 0
            Else

                Erk = 0
                moveFromToXmemString(Erk, Handle, 0, bb, str, erkd)
                If erkd <> 0 Then
                    closeXmem(Handle, erkd)
                    Xa = 0
                    erkd = 0
                    '*** Xmem full, push data structure onto file
                Else
                    GoTo L_0
                End If
            End If

        Loop

        pou = 1

        hx = hx + 1
        hstr = prgGlobals.oDim(avIndex).sWorkDir & "push" & LibMath.Fnst(hx) & ".tmp"

        LibFileIO.Openf(0, 2, hstr, ikx, erkd, 0, False)

        LibFileIO.WriteStreamFromString(ikx, 0, erkd, str, bytes)
        LibFileIO.Closef(ikx, erkd)
        hstr = vbNullString
        Handle = 0 ' File PushDatei

L_0:

    End Sub

	''' <summary>
	''' With pou 0, copies the block back into s and frees it, which removes it from the table and
	''' zeroes Handle. With pou 1, reads file number hx, deletes it and decrements hx, so it takes
	''' the latest file push whatever Handle holds. File pops must therefore come in reverse push
	''' order.
	''' </summary>
	Public Sub PopArray(ByRef s() As Short, ByRef pou As Short, ByRef Handle As Integer, ByRef bytes As Short, ByRef erkd As Short)
		' Pop byte into  expanded memory in addressable
		' segments
		
		Dim bb As Single
		Dim Erk As Short
		Dim hstr As String
		Dim kamen, ym, ana As Short
		Dim kx, ikx As Short
		Dim iStrPos As Short
		
		If pou = 0 Then
			bb = LibMath.Fnr(bytes)
			Erk = 1 ' READ
            moveFromToXmem(Erk, Handle, 0, bb, s, erkd)
			closeXmem(Handle, erkd)
			
			
			Exit Sub
			
		End If
		
        hstr = prgGlobals.oDim(avIndex).sWorkDir & "push" & LibMath.Fnst(hx) & ".tmp"

        LibFileIO.Openf(0, 2, hstr, ikx, erkd, 1, False)
		LibFileIO.ReadDataf(ikx, s, bytes, erkd, 0)
		
		LibFileIO.Closef(ikx, erkd)
		Kill(hstr)
		hstr = vbNullString
		hx = hx - 1
		
	End Sub

	''' <summary>
	''' String counterpart of PopArray, following the same memory and file rules.
	''' </summary>
	Public Sub PopArrayString(ByRef str As String, ByRef pou As Short, ByRef Handle As Integer, ByRef bytes As Short, ByRef erkd As Short)
		' Pop byte into  expanded memory in addressable
		' segments
		
		Dim bb As Single
		Dim Erk As Short
		Dim hstr As String
		Dim kamen, ym, ana As Short
		Dim kx, ikx As Short
		Dim iStrPos As Short
		
		If pou = 0 Then
			bb = LibMath.Fnr(bytes)
			Erk = 1 ' READ
            moveFromToXmemString(Erk, Handle, 0, bb, str, erkd)
			closeXmem(Handle, erkd)
			
			
			Exit Sub
			
		End If
		
        hstr = prgGlobals.oDim(avIndex).sWorkDir & "push" & LibMath.Fnst(hx) & ".tmp"
        LibFileIO.Openf(0, 2, hstr, ikx, erkd, 1, False)
		
		LibFileIO.ReadDatafToString(ikx, str, bytes, erkd)
		LibFileIO.Closef(ikx, erkd)
		Kill(hstr)
		hstr = vbNullString
		hx = hx - 1
		
	End Sub

	''' <summary>
	''' Keyed record store: a header of pc entries, each sizeofheader (10) characters, sits at
	''' offset 0 of sfil. Each entry holds a 4-character ident, the data offset as a Single at
	''' position 5 and the length as a Short at position 9. apy is both command and result: 3 opens,
	''' 7 sizes the header and then opens, 4 closes, 8 sets pc, 9 deletes an entry, 6 copies the
	''' header into ttg, 0 reads, 1 writes, 2 writes new idents only, and 5 returns a length without
	''' reading.
	''' </summary>
	Public Sub Stream(ByRef sfil As String, ByRef sbytes As Short, ByRef ident As String, ByRef apy As Object, ByRef isStr As Short, ByRef ttg() As Short)
        ' ttg Integer, Array, String --> Doku siehe Hilfe

        Static pb As Short
        Static pc As Single
        Static pd As Boolean

        Dim ident9, iStrPos As Short
        Dim identpos, on_from_none As Single


        Dim ffd, idO, idNexZ, j, ssum, akl As String
        Dim adrx, offs, alen, dgh As Single
        Dim fidx, xkl, gdh As Short
        Dim sizeofheader, sizeofdat, offsh, lmod, lmask As Single
        Dim i, l, k, ym As Short

        ' After a failed open, every later call on this instance returns at once, since pd is
        ' never cleared.
        If pd Then
            GoTo L_0
        End If

        on_from_none = 1
        sizeofheader = 10
        lmask = 0

        ' Incoming 5 proceeds as a read but with on_from_none 0, so only the stored length reaches
        ' sbytes.
        If apy = 5 Then
            apy = 0
            on_from_none = 0
        End If

        If apy = 8 Then
            ' Sets the entry count for the next open; for example, sbytes 50 gives a 500-character
            ' header.
            pc = LibMath.Fnr(sbytes)
            apy = 0
            Exit Sub
        End If


        If apy = 7 Then
            PrgRest.sizeofheader(sfil, sizeofheader, pc)
            apy = 3
        End If

        ' The default of 200 entries gives offsh 2000 characters; headh is dimensioned from gdh /
        ' 2 because it holds Shorts.
        If pc = 0 Then
            pc = 200
        End If

        ' An entry made entirely of lmask characters marks a free slot, which is searched for
        ' below.
        ffd = New String(LibMath.Chr(lmask), sizeofheader)
        offsh = sizeofheader * pc

        gdh = LibMath.Fni(offsh)

        If apy = 3 Then
            ReDim headh(LibMath.Fnr(gdh / 2))
            If Not (LibFileIO.IsFile(sfil)) Then
                LibFileIO.SaveNewHeader(sfil, headh, gdh)
            End If
            LibFileIO.Openf(0, 2, sfil, pb, fidx, 1, False)
            ' pb 0 after the open is treated as failure and sets pd.
            If pb = 0 Then
                pd = True ' Deadlock
            End If
            apy = 0    '  init
        Else
            '- 4: Datei schließen
            If apy = 4 Then
                LibFileIO.Closef(pb, fidx)
                Erase headh
                pb = 0
                pc = 0
                apy = 0

                ' 9 --> lösche  Feld Kommentartext
            Else

                If apy = 9 Then
                    alen = LibMath.Fnr(sbytes)
                    LibFileIO.DeleteField(headh, sizeofheader, alen, lmask)
                Else

                    ' ttg-Integer-String
                    If apy = 6 Then

                        '  Datei sichern
                        LibFileIO.ReadStream(pb, 0, fidx, ttg, gdh, isStr)
                        apy = 0
                        GoTo L_norw
                    End If
                    ' Every lookup rereads the header from the file, so headh matches the disk
                    ' copy before it is matched and written back.
                    LibFileIO.ReadStream(pb, 0, fidx, headh, gdh, 0)
                    ' xident(olen...)

                    Dim idl As Single
                    idl = 1
                    alen = 1
                    ' MatchField returns the slot in alen, or -1 when ident is absent, and the
                    ' entry text in idNexZ.
                    LibFileIO.MatchField(headh, sizeofheader, idl, ident, idNexZ, alen)
                    If alen <> - 1 Then
                        If apy = 2 Then
                            GoTo L_norw
                        End If

                        ' Itemlänge und  Oldpos aus idO lesen
                        akl = Mid(idNexZ, 5, 4)
                        adrx = LibMath.cvs(akl)
                        akl = Mid(idNexZ, 9, 2)
                        xkl = LibMath.cvi(akl)

                        ' apy = 1 schreiben
                        If apy = 1 Then
                            ' A larger record no longer fits at its old offset, so FileSizeOpen
                            ' supplies a new adrx; a smaller or equal write reuses the old place.
                            If sbytes > xkl Then
                                LibFileIO.FileSizeOpen(pb, adrx)
                            End If

                            ' Writing 0 bytes returns apy 4 without transferring data.
                            If sbytes = 0 Then
                                apy = 4
                                GoTo L_norw
                            End If

                            GoTo L_Str
                        End If

                        ' Lesen
                        sbytes = xkl
                    Else

                        ' Ende Itemsuche
                        If apy = 0 Then
                            ' A read of an absent ident comes back as apy 1 with nothing
                            ' transferred.
                            apy = 1 ' No Lesen mehr
                            GoTo L_norw
                        End If

                        Dim idl9 As Single
                        idl = 1
                        idl9 = 1

                        ' Otherwise a free slot is looked for; if none is left the call returns
                        ' apy 3.
                        LibFileIO.MatchField(headh, sizeofheader, idl, ffd, idO, idl9)

                        If idl9 <> - 1 Then
                            alen = idl9
                            LibFileIO.FileSizeOpen(pb, adrx)
                            If sbytes = 0 Then
                                apy = 4
                                GoTo L_norw
                            End If
                        Else

                            apy = 3
                            GoTo L_norw
                        End If
                    End If
L_Str:

                    '** Restlicher Write oder Read
                    If (LibMath.Fnr(sbytes) > 65000) Then
                        ' Records above 65000 bytes are refused with apy 5.
                        apy = 5
                        GoTo L_norw
                    End If

                    ' A read fills ttg from adrx unless the call came in as apy 5.
                    If (apy = 0) And (on_from_none = 1) Then
                        LibFileIO.ReadStream(pb, adrx, fidx, ttg, sbytes, isStr)
                    Else
                        If (apy = 1) Or (apy = 2) Then
                            LibFileIO.WriteStream(pb, adrx, fidx, ttg, sbytes, isStr, 0)
                        End If
                    End If
                    ' The entry is rewritten with ident, offset and length even after a read, and
                    ' then the whole header is written back at offset 0.
                    LibFileIO.WriteField(headh, sizeofheader, alen, ident & LibMath.Mks(adrx) & LibMath.Mki(sbytes))
                End If

                LibFileIO.WriteStream(pb, 0, fidx, headh, gdh, 0, 0)
                ' Speicherkopie  restore
                apy = 0
            End If
        End If

L_norw:
        ' Any nonzero fidx from the file routines replaces the result with apy 6.
        If fidx <> 0 Then
            apy = 6
        End If

L_0: ' AbortClean
        ffd = vbNullString
        idO = vbNullString
    End Sub

	Private Sub Class_Initialize_Renamed()
		avIndex = prgGlobals.o_index
	End Sub
	
	Public Sub New()
		MyBase.New()
		Call Class_Initialize_Renamed()
	End Sub
End Class

Option Strict Off
Option Explicit On

Module LibMemory

    ''' <summary>
    ''' This is 1 only after InstallXmem runs. While it is 0, openXmem, closeXmem,
    ''' KillXmemHandle and CloseAllXmem do nothing.
    ''' </summary>
    Private initXmem As Short
    ''' <summary>
    ''' The list of open handles, each stored as 4 characters made by LibMath.Mkl. openXmem
    ''' appends to it, closeXmem removes from it, and searches step through it 4 characters at a
    ''' time.
    ''' </summary>
    Private handlstr As String

    Public Sub SegofDynar(ByRef add1 As Integer, ByRef sseg As Short, ByRef soff As Short)
        'mem: add1
        'out: sseg,soff

        LibMath.mIntegers(add1, sseg, soff)
    End Sub

    Public Sub ptr86(ByRef ssegq As Short, ByRef soffq As Short, ByRef add1 As Integer)
        'sseg,soff: 86 variables returned
        'add1: var to be put
        LibMath.mIntegers(add1, ssegq, soffq)
    End Sub

    Public Sub segofSth(ByRef ssegb As Short, ByRef soffc As Short, ByRef keim As String)
        'ssego
        'soffc
        'keim: string variable

        SegOffStr(keim, ssegb, soffc)
    End Sub

    Public Sub SegOffStr(ByRef nb As String, ByRef sseg As Short, ByRef soff As Short)

        LibMath.mIntegers(modUpgradeFunctions.StrPtr(nb), sseg, soff)

    End Sub

    Public Sub SegOffInt(ByRef a As Short, ByRef sseg As Short, ByRef soff As Short)

        LibMath.mIntegers(modUpgradeFunctions.VarPtr(a), sseg, soff)

    End Sub

    Public Sub SegOffByte(ByRef nb() As Byte, ByRef sseg As Short, ByRef soff As Short)
        LibMath.mIntegers(modUpgradeFunctions.VarPtr(nb, 0), sseg, soff)

    End Sub

    Public Sub SegOffVariant(ByRef v As Object, ByRef sseg As Short, ByRef soff As Short)
        LibMath.mIntegers(modUpgradeFunctions.VarPtr(v), sseg, soff)

    End Sub

    ''' <summary>
    ''' long1 keeps the base address, so the sum can be written into wort without passing the
    ''' same variable as both input and result.
    ''' </summary>
    Public Sub AddToOffset(ByRef sseg As Short, ByRef soff As Short, ByRef addOff As Short, ByRef NewSeg As Short, ByRef NewOff As Short)
        Dim wort As Integer
        LibMath.mLong(sseg, soff, wort)
        Dim long1 As Integer
        long1 = wort
        Dim arg1 As Integer
        arg1 = LibMath.Fnr(addOff)
        LibApi.AddLong(wort, long1, arg1)
        LibMath.mIntegers(wort, NewSeg, NewOff)
    End Sub

    Public Sub AddToOffsetLong(ByRef sseg As Short, ByRef soff As Short, ByRef addOff As Integer, ByRef NewSeg As Short, ByRef NewOff As Short)
        Dim wort As Integer
        LibMath.mLong(sseg, soff, wort)

        Dim long1 As Integer
        long1 = wort
        'addOff is a Long.
        LibApi.AddLong(wort, long1, addOff)
        LibMath.mIntegers(wort, NewSeg, NewOff)
    End Sub

    Public Sub MoveBytesToString(ByRef NBytes As Short, ByRef sseg As Short, ByRef soff As Short, ByRef DestString As String)

        Dim wort As Integer
        LibMath.mLong(sseg, soff, wort)

        Dim Lng3 As Integer = LibMath.Fnr(NBytes)
        Dim mypoint(Lng3 - 1) As Byte
        modUpgradeFunctions.CopyMemory(modUpgradeFunctions.VarPtr(mypoint, 0), wort, Lng3)
        DestString = modUpgradeFunctions.StrConv(mypoint, modUpgradeFunctions.Vb6StrConv.vbUnicode)

    End Sub

    Public Sub MoveBytesFromString(ByRef NBytes As Short, ByRef SourceString As String, ByRef dSeg As Short, ByRef dOff As Short)

        ' An empty source writes nothing and leaves the destination as it was.
        If Len(SourceString) = 0 Then Exit Sub
        Dim wort As Integer
        LibMath.mLong(dSeg, dOff, wort)
        Dim Lng3 As Integer = LibMath.Fnr(NBytes)
        Dim mypoint(Lng3) As Byte
        ' mypoint is replaced by the converted bytes, so the size in the Dim above does not
        ' set its length.
        mypoint = modUpgradeFunctions.StrConv(SourceString, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
        If Lng3 > mypoint.Length Then Lng3 = mypoint.Length
        modUpgradeFunctions.CopyMemory(wort, modUpgradeFunctions.VarPtr(mypoint, 0), Lng3)
    End Sub

    ''' <summary>
    ''' iStrPos picks the copy: 0 copies n bytes as they are; 1 reads 2n bytes, converts them
    ''' from Unicode and writes n bytes; 2 reads n bytes, converts them to Unicode and writes 2n
    ''' bytes; 3 copies 2n bytes as they are. Any other value copies nothing. For example, n =
    ''' 10 with iStrPos = 2 writes 20 bytes, so the destination needs room for 2n.
    ''' </summary>
    Public Sub MoveBytes(ByRef NBytes As Short, ByRef sseg As Short, ByRef soff As Short, ByRef dSeg As Short, ByRef dOff As Short, Optional ByRef iStrPos As Short = 0)
        'copy NBytes from sseg,soff to dSeg,dOff
        'Compare MoveBytes2, line14 of tstMemoryProcedure.frm

        Try

            Dim wort1 As Integer
            Dim wort2 As Integer

            LibMath.mLong(sseg, soff, wort1)
            'Do not overwrite soff and sseg, their values will be messed
            LibMath.mLong(dSeg, dOff, wort2)
            Dim n As Integer
            n = LibMath.Fnr(NBytes)

            'If one move bytes from RTC BUF to STRING
            '    NO CONVERSION SHOULD BE USED
            'Otherwise the two dimentional string will be messed up

            '(not yet tested)
            'But the one above is not enough
            'If string has Mota Msel variables must be separated from other data properly.
            'How to do that?
            'Will this also be messed up if it has characters such as "%" "|" ","
            '....Another problem
            'Do not lose anything with conversion


            If iStrPos = 0 Then
                modUpgradeFunctions.CopyMemory(wort2, wort1, n)
            Else
                Dim mypoint1(), mypoint2() As Byte
                If iStrPos = 1 Then
                    Console.WriteLine("MoveBytes1")
                    'From ARRAY Of STRING to STRING
                    'It's wrong
                    ReDim mypoint1(n * 2 - 1)
                    modUpgradeFunctions.CopyMemory2(modUpgradeFunctions.VarPtr(mypoint1, 0), wort1, n * 2)

                    'ALWAYS 
                    ReDim mypoint2(n)
                    mypoint2 = modUpgradeFunctions.StrConv2(mypoint1, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                    modUpgradeFunctions.CopyMemory2(wort2, modUpgradeFunctions.VarPtr(mypoint2, 0), n)

                ElseIf iStrPos = 2 Then
                    Console.WriteLine("MoveBytes2")
                    'From STRING to ARRAY of STRING
                    ReDim mypoint1(n - 1)
                    modUpgradeFunctions.CopyMemory(modUpgradeFunctions.VarPtr(mypoint1, 0), wort1, n)

                    ReDim mypoint2(n * 2 - 1)
                    mypoint2 = modUpgradeFunctions.StrConv2(mypoint1, modUpgradeFunctions.Vb6StrConv.vbUnicode)
                    modUpgradeFunctions.CopyMemory2(wort2, modUpgradeFunctions.VarPtr(mypoint2, 0), n * 2)
                ElseIf iStrPos = 3 Then
                    'From ARRAY of STRING to ARRAY of STRING
                    modUpgradeFunctions.CopyMemory2(wort2, wort1, n * 2)
                End If
            End If


        Catch m8 As Exception
            Console.WriteLine(m8.Message)
        End Try


    End Sub

    Public Sub StoArrLongString(ByRef Temp() As Integer, ByRef apo As Single, ByRef bytes As Single, ByRef km As String)
        'stores last (bytes) of k$ to tmp(apo)

        If Len(km) < bytes Then Exit Sub
        Dim x0 As Short
        Dim x1 As Short
        Dim mypoint(Len(km) - 1) As Byte
        mypoint = modUpgradeFunctions.StrConv(km, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)

        Dim n As Short
        n = LibMath.Fni(bytes)

        Dim s1 As Short
        Dim o1 As Short
        Dim s2 As Short
        Dim o2 As Short
        LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), s1, o1)
        ' The target is the array start plus apo - 1 bytes, so apo is a 1-based byte position,
        ' not an element index. For example, apo = 5 starts at byte 4, which is Temp(1) in an
        ' Integer array and Temp(2) in a Short array.
        LibMemory.AddToOffset(s1, o1, LibMath.Fni(apo - 1), s2, o2)
        ' The copy starts at the first byte of the converted string.
        LibMemory.SegOffByte(mypoint, x0, x1)
        'copy N bytes from X0,X1
        'to s2,o2 offset within array
        LibMemory.MoveBytes(n, x0, x1, s2, o2)

    End Sub
    Public Sub StoArrString(ByRef Temp() As Short, ByRef apo As Single, ByRef bytes As Single, ByRef km As String)
        'stores last (bytes) of k$ to tmp(apo)


        If Len(km) < bytes Then Exit Sub
        Dim x0 As Short
        Dim x1 As Short
        Dim mypoint(Len(km) - 1) As Byte
        mypoint = modUpgradeFunctions.StrConv(km, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)

        Dim n As Short
        n = LibMath.Fni(bytes)

        Dim s1 As Short
        Dim o1 As Short
        Dim s2 As Short
        Dim o2 As Short
        LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), s1, o1)
        LibMemory.AddToOffset(s1, o1, LibMath.Fni(apo - 1), s2, o2)
        LibMemory.SegOffByte(mypoint, x0, x1)
        'copy N bytes from X0,X1
        'to s2,o2 offset within array
        LibMemory.MoveBytes(n, x0, x1, s2, o2)
    End Sub
    Public Sub ApoArrLongString(ByRef Temp() As Integer, ByRef apo As Single, ByRef bytes As Single, ByRef km As String)
        ' When bytes is zero, km becomes empty and no memory is read.
        If bytes = 0 Then
            km = vbNullString
            Exit Sub
        End If
        Dim x0 As Short
        Dim x1 As Short
        Dim mypoint(bytes - 1) As Byte


        Dim n As Short
        n = LibMath.Fni(bytes)

        Dim s1 As Short
        Dim o1 As Short
        Dim s2 As Short
        Dim o2 As Short
        LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), s1, o1)
        ' The source is the array start plus apo - 1 bytes, counted the same way as in
        ' StoArrLongString, so the store and read pairs match.
        LibMemory.AddToOffset(s1, o1, LibMath.Fni(apo - 1), s2, o2)
        LibMemory.SegOffByte(mypoint, x0, x1)
        'copy N bytes from S2,O2
        'to X0,X1 (MEMORY)
        LibMemory.MoveBytes(n, s2, o2, x0, x1)
        km = modUpgradeFunctions.StrConv(mypoint, modUpgradeFunctions.Vb6StrConv.vbUnicode)
    End Sub

    Public Sub ApoArrString(ByRef Temp() As Short, ByRef apo As Single, ByRef bytes As Single, ByRef km As String)
        If bytes = 0 Then
            km = vbNullString
            Exit Sub
        End If
        Dim x0 As Short
        Dim x1 As Short
        Dim mypoint(bytes - 1) As Byte


        Dim n As Short
        n = LibMath.Fni(bytes)

        Dim s1 As Short
        Dim o1 As Short
        Dim s2 As Short
        Dim o2 As Short
        LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), s1, o1)
        LibMemory.AddToOffset(s1, o1, LibMath.Fni(apo - 1), s2, o2)
        LibMemory.SegOffByte(mypoint, x0, x1)
        'copy N bytes from S2,O2
        'to X0,X1 (MEMORY)
        LibMemory.MoveBytes(n, s2, o2, x0, x1)
        km = modUpgradeFunctions.StrConv(mypoint, modUpgradeFunctions.Vb6StrConv.vbUnicode)
    End Sub

    Public Sub GetXmem(ByRef ans As Short)
        'Microsoft will remove EMM386 and EMM support
        'from Win XP
        ans = 2
        '            [msd.exe -a ]
        '            [xmdmp.com -emm]
        '            [exist device=emm.sys]
        '            [a:\emm386 /noems]
        '    again: 10.1.06

    End Sub

    Public Sub HasXmem(ByRef yes As Short)
        yes = initXmem
    End Sub

    Public Sub InstallXmem()
        Dim xms As Short
        GetXmem(xms)
        If xms >= 2 Then
            initXmem = 1
        Else
            initXmem = 0
        End If
        ' in MSdos:
        '     XMS installed: except himem.sys absence during win 3.11 run in exclusive mode
        If xms = -1 Or xms = 255 Then initXmem = 0
        ' This clears the handle list without freeing any block that was already listed.
        handlstr = vbNullString
    End Sub

    ''' <summary>
    ''' Returns False for a zero handle, a disabled state, an empty list, a handle not in the
    ''' list, or a failed close. Only handles recorded by openXmem are ever closed here.
    ''' </summary>
    Public Function KillXmemHandle(ByVal xhandle As Integer) As Boolean
        If xhandle = 0 Or initXmem = 0 Or Len(handlstr) = 0 Then Exit Function
        Dim a As Integer
        For a = 1 To Len(handlstr) Step 4
            If LibMath.cvl(Mid(handlstr, a, 4)) = xhandle Then
                Dim erk As Short
                closeXmem(xhandle, erk)
                If erk Then Exit For
                KillXmemHandle = True
                Exit For
            End If
        Next a
    End Function

    Public Sub closeXmem(ByRef xhandle As Integer, ByRef erk As Short)
        ' erk = 0:  closed ok
        '       1:    DOS gave error
        '       2:    xms not initiated
        '   x n  8.3.98
        If initXmem = 0 Then
            erk = 2 : Exit Sub
        End If
        ' With an empty list nothing is freed, and erk and xhandle keep the values they came
        ' in with.
        If Len(handlstr) Then
            ' The copy lets DeallocXmem overwrite its own argument while xhandle still holds
            ' the value to match against the list below.
            Dim xx As Integer = xhandle
            DeallocXmem(xx)
            If xx <> 0 Then
                erk = 1
            Else
                erk = 0
                Dim j As String = vbNullString
                Dim i As Single
                ' The list is rebuilt without every entry equal to xhandle, so duplicate
                ' entries are removed as well.
                For i = 1 To Len(handlstr) Step 4
                    If LibMath.cvl(Mid(handlstr, i, 4)) <> xhandle Then _
                        j = j & Mid(handlstr, i, 4)
                Next i
                handlstr = j
                j = vbNullString
            End If
            ' xhandle is cleared after an error as well as after a success.
            xhandle = 0
        End If
    End Sub

    Public Sub CloseAllXmem()
        'euresis apo ta kala    19.3.96
        If initXmem = 0 Or Len(handlstr) = 0 Then Exit Sub
        Dim i As Short
        Dim handle As Integer
        ' Each pass closes the first listed handle. The loop ends only when closeXmem has
        ' taken every entry out of handlstr.
        While Len(handlstr)
            handle = LibMath.cvl(Mid(handlstr, 1, 4))
            closeXmem(handle, i)
        End While
    End Sub


    ''' <summary>
    ''' A nonzero energ copies from the block to sseg,soff. Zero copies from sseg,soff into the
    ''' block. The address used is the locked block pointer plus xdoffs.
    ''' </summary>
    Public Sub moveFromToXmem(ByRef energ As Short, ByRef xhandle As Integer, ByRef xdoffs As Single, ByRef bytes As Single, ByRef sseg As Short, ByRef soff As Short, ByRef erk As Short, Optional ByRef iStrPos As Short = 0)

        '   energ=0: from normal to xmem    x n 3.3.98
        '   energ=1:        "    xmem to normal
        'miltiek

        Dim Seg1, off1 As Short
        Dim Lng1, plast As Integer
        Lng1 = LibApi.GlobalLock(xhandle)
        Dim arg1 As Integer
        arg1 = xdoffs
        LibApi.AddLong(plast, Lng1, arg1)
        LibMath.mIntegers(plast, Seg1, off1)

        Dim NBytes2 As Short
        NBytes2 = LibMath.Fni(bytes)
        If energ Then
            'miltiek
            MoveBytes(NBytes2, Seg1, off1, sseg, soff, iStrPos)
        Else
            MoveBytes(NBytes2, sseg, soff, Seg1, off1, iStrPos)
        End If

        ' The unlock pairs with the GlobalLock above. MoveBytes catches its own errors, so
        ' this line is always reached after the move.
        LibApi.GlobalUnlock(xhandle)
    End Sub

    Public Sub openXmem(ByRef Kbytes As Integer, ByRef xhandle As Integer, ByRef erk As Short)
        'easy block transfer x n  8.3.98
        ' erk = 0: ok
        '       1: error in Dos
        '       2: not initiated
        '   Kbytes: (returns error code) must be even

        If initXmem = 0 Then
            erk = 2
            Exit Sub
        End If
        ' Kbytes is passed ByRef and overwritten with the handle or -1, so the caller's size
        ' variable is changed. The value reaches GlobalAlloc as a byte count.
        AllocXmem(Kbytes)
        xhandle = Kbytes
        If xhandle = -1 Then
            erk = 1
        Else
            erk = 0
        End If
        If erk = 1 Then
            xhandle = 0
            Exit Sub
        End If

        ' Only handles that were allocated are recorded, so a failed open leaves the list
        ' unchanged.
        handlstr = handlstr & LibMath.Mkl(xhandle)
    End Sub

    Public Sub DeallocXmem(ByRef kx As Integer)
        kx = LibApi.GlobalFree(kx)
    End Sub

    Public Sub AllocXmem(ByRef Kbytes As Integer)
        'kbytes must be even
        '  returns the handle or -1

        'if kbytes is odd add 1  x n  5.3.98
        Dim ax As Integer
        ax = Kbytes
        ' An odd size is rounded up, for example 101 becomes 102.
        If ax Mod 2 <> 0 Then ax = ax + 1
        Dim ki As Integer
        ki = LibApi.GlobalAlloc(&H42S, ax)
        ' A zero result from GlobalAlloc is turned into -1, which openXmem checks for.
        If ki = 0 Then ki = -1
        Kbytes = ki
    End Sub

    Public Sub HasValue(ByRef post As Short, ByRef vCount As Short, ByRef sseg As Short, ByRef soff As Short, ByRef Char1 As Short)

        ' find post and vcount

        Dim Lng1 As Integer
        LibMath.mLong(sseg, soff, Lng1)
        LibApi.HasValueC(post, vCount, Lng1, Char1)
    End Sub


    Public Sub WordGetMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Short)
        ' mem + pos gives the position 0f first byte to be taken
        ' usual pos1 = 0
        Dim Lng1 As Integer
        LibMath.mLong(sseg, soff, Lng1)
        Dim pos11 As Integer
        pos11 = LibMath.Fnr(pos1)
        LibApi.WordGetMidArrC(Lng1, pos11, vav)
    End Sub

    Public Sub DWordGetMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Integer)
        ' mem + pos gives the position 0f first byte to be taken
        ' usual pos1 = 0
        Dim ChWord1 As Short
        Dim ChWord2 As Short
        WordGetMidArr(sseg, soff, pos1, ChWord2)
        Dim Pos11 As Short
        Pos11 = LibMath.Fni(LibMath.Fnr(pos1) + 2)
        WordGetMidArr(sseg, soff, Pos11, ChWord1)
        ' The word at pos1 goes in as the first part and the word at pos1 + 2 as the second.
        ' DWordPutMidArr splits the value in the same order, so a put followed by a get
        ' returns the same value.
        LibMath.mLong(ChWord2, ChWord1, vav)
    End Sub

    Public Sub DWordPutMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Integer)
        ' mem + pos1 gives the position 0f first byte to assign a value
        ' usual pos1 = 0
        Dim vav1 As Short
        Dim vav2 As Short
        LibMath.mIntegers(vav, vav2, vav1)
        WordPutMidArr(sseg, soff, pos1, vav2)
        Dim Pos11 As Short
        Pos11 = LibMath.Fni(LibMath.Fnr(pos1) + 2)
        WordPutMidArr(sseg, soff, Pos11, vav1)

    End Sub
    Public Sub WordPutMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Short)
        ' mem + pos gives the position 0f first byte to assign a value
        ' usual pos1 = 0
        Dim Lng1 As Integer
        LibMath.mLong(sseg, soff, Lng1)
        Dim pos11 As Integer
        pos11 = LibMath.Fnr(pos1)
        LibApi.WordPutMidArrC(Lng1, pos11, vav)
    End Sub
    Public Sub ByteGetMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Short)
        ' mem + pos gives the position 0f first byte to get a value
        ' usual pos1 = 0
        Dim Lng1 As Integer
        LibMath.mLong(sseg, soff, Lng1)
        Dim pos11 As Integer
        pos11 = LibMath.Fnr(pos1)
        LibApi.ByteGetMidArrC(Lng1, pos11, vav)
    End Sub
    Public Sub BytePutMidArr(ByRef sseg As Short, ByRef soff As Short, ByRef pos1 As Short, ByRef vav As Short)
        ' mem + pos gives the position 0f first byte to assign a value
        ' usual pos1 = 0
        Dim Lng1 As Integer
        LibMath.mLong(sseg, soff, Lng1)
        Dim pos11 As Integer
        pos11 = LibMath.Fnr(pos1)
        LibApi.BytePutMidArrC(Lng1, pos11, vav)
    End Sub

    Public Sub ResetDrawPos(ByRef sseg As Short, ByRef soff As Short, ByRef Pos As Short, ByRef iVal As Short)
        'pos: position of first array element Do not use "0"...> Error
        'usually main menu at earlier years
        Dim a As Integer
        a = 0
        LibMath.mLong(sseg, soff, a)
        LibApi.ResetDrawPosC(a, LibMath.Fnr(Pos), iVal)
    End Sub

    Public Sub FilChar(ByRef iBytes As Short, ByRef iStart As Short, ByRef sseg As Short, ByRef soff As Short, ByRef [Char] As Short)
        Dim Lng1 As Integer

        LibMath.mLong(sseg, soff, Lng1)
        LibApi.FilCharC(iBytes, iStart, Lng1, [Char])
    End Sub

    Public Sub InstrAsm(ByRef start1 As Short, ByRef s1 As Short, ByRef o1 As Short, ByRef len1 As Short, ByRef s2 As Short, ByRef o2 As Short, ByRef len2 As Short)
        ' find sub-string s2 in string1 but starting after j (string positions)

        Dim Lng1 As Integer
        Dim Lng2 As Integer
        LibMath.mLong(s1, o1, Lng1)
        LibMath.mLong(s2, o2, Lng2)
        LibApi.InstrC(start1, Lng1, len1, Lng2, len2)
    End Sub

    Public Function PrintAllFileBytes(ByRef sFile As String, ByRef myByte() As Byte) As Boolean
        'copy all bytes of myByte to a file
        'file MUST be the full path

        On Error GoTo Mex

        ' The old file is deleted first because opening in Binary mode does not shorten an
        ' existing file. Without this, a shorter array would leave old bytes at the end.
        Call LibFileIO.DeleteFile(sFile)
        Dim fil1 As Short
        fil1 = FreeFile()
        FileOpen(fil1, sFile, OpenMode.Binary)
        FilePut(fil1, myByte)
        LibFileIO.FileClose(fil1)
        PrintAllFileBytes = True
        Exit Function
Mex:        'Note that function must be false if this part of code is executed
        If fil1 <> 0 Then LibFileIO.FileClose(fil1)
    End Function


    Public Function InputAllFileBytes(ByRef sFile As String, ByRef myByte() As Byte) As Boolean
        'copy filelen() bytes from a file to memory
        'to be used in InputFileStream()
        'to be understood easier, see InputFileStream()

        'The file MUST be the full path

        'ATTENTION: Next subs assign values DIFFERENTLY 
        '           initiate myFile & myfileLen() before assign them
        'SubName, line
        'InputMyFileSetValStr1, 304          arrays
        'InputFileStreamSt, 614              simple variables
        'TestTransfData.frm, line 184
        'InputMyFileSetValStr0, 174         <========<<<

        On Error GoTo mex
        If Not LibFileIO.IsFile(sFile) Then Exit Function
        Dim AddLen As Integer
        AddLen = FileLen(sFile)
        ' A missing or empty file returns False and leaves myByte as it was.
        If AddLen = 0 Then Exit Function
        Dim fil1 As Short
        fil1 = FreeFile()
        FileOpen(fil1, sFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Shared)
        ' The array is sized to the file length, so FileGet fills it with the whole file.
        ReDim myByte(AddLen - 1)
        'Check function-> function must be false at any exiting point
        FileGet(fil1, myByte)
        LibFileIO.FileClose((fil1))
        InputAllFileBytes = True
        Exit Function
mex:        'Note that function must be false if this part of code is executed
        If fil1 <> 0 Then LibFileIO.FileClose((fil1))
    End Function
    Public Sub InputByteStream(ByRef myByte() As Byte, ByRef Offset0 As Integer, ByRef h As String)
        'input a string from byte stream myByte0 (copy from file)
        'these bytes will be write into a string until the first max(0,cvl)
        'offset0 is increased by num bytes as many as the #bytes written + num the string length written on the stream
        'see relative subs
        On Error GoTo Mex0

        'num of bytes for string length
        Dim sea As Short
        sea = 2
        ' At least 2 bytes must remain from Offset0 for the length field, or h is returned
        ' empty and Offset0 is unchanged.
        If myByte Is Nothing OrElse Offset0 < 0 OrElse Offset0 > myByte.Length - 2 Then
            h = vbNullString
            Exit Sub
        End If
        h = Space(sea)
        Dim c As Short
        Dim l1 As Integer

        Dim s1, o1 As Short
        l1 = modUpgradeFunctions.VarPtr(myByte, 0)
        LibMath.mIntegers(l1, s1, o1)
        Dim s2, o2 As Short
        LibMemory.AddToOffsetLong(s1, o1, Offset0, s2, o2)
        Dim o3 As Short
        LibMemory.SegOffStr(h, c, o3)
        LibMemory.MoveBytesToString(sea, s2, o2, h)
        Offset0 = Offset0 + 2
        ' The 2-byte length field counts itself, so the body is the field value minus 2. For
        ' example, a field of 7 reads 5 characters, and Offset0 moves on by 2 + 5 = 7.
        sea = LibMath.cvi(h) - 2
        ' A body length of zero or less, or one that runs past the end of myByte, gives an
        ' empty h. Offset0 has already moved past the length field at this point.
        If sea <= 0 OrElse LibMath.Fnr(sea) > myByte.Length - Offset0 Then
            h = vbNullString
            Exit Sub
        Else
            LibMemory.AddToOffsetLong(s1, o1, Offset0, s2, o2)
            h = Space(sea)
            LibMemory.SegOffStr(h, c, o3)
            LibMemory.MoveBytesToString(sea, s2, o2, h)
            Offset0 = Offset0 + LibMath.Fnr(sea)
        End If
        Exit Sub
Mex0:
        ' Resume Next carries on after any error, so a failing step does not stop the routine.
        Resume Next
    End Sub

    Public Sub InputByteArrayStream(ByRef myByte() As Byte, ByRef Offset0 As Integer, ByRef Temp() As Short, ByRef NBytes As Integer)
        'copy NBytes from the byte stream myByte0 to the array of the string (new RTC format) 
        '(copy from the file TSTFILE4.DAT (RtcBuf.LPB))
        'LONG String
        'offset0 is increased by NBytes
        'see also:memory.bas, file.bas,  MEMORY of xxxx_RTC_Manual_Intake
        'Subs must be called in the SAME order
        ' offset0 must be in the left-most position

        On Error GoTo Mex1
        If NBytes = 0 Then Exit Sub
        If myByte Is Nothing OrElse Temp Is Nothing Then Exit Sub
        ' NBytes must fit in the bytes left after Offset0. Any failed check returns with
        ' Offset0 unchanged.
        If Offset0 < 0 OrElse NBytes < 0 OrElse NBytes > myByte.Length - Offset0 Then Exit Sub
        ' Each Short element holds 2 bytes. For example, Temp(0 To 9) takes at most 20 bytes.
        If CLng(NBytes) > CLng(Temp.Length) * 2 Then Exit Sub
        Dim a, c As Short
        Dim d, e As Integer
        Dim s1, o1 As Short

        Dim l1 As Integer
        l1 = modUpgradeFunctions.VarPtr(Temp, 0)
        LibMemory.SegofDynar(l1, c, a)

        Dim s2, o2 As Short
        l1 = modUpgradeFunctions.VarPtr(myByte, 0)
        LibMath.mIntegers(l1, s1, o1)

        LibMemory.AddToOffsetLong(s1, o1, Offset0, s2, o2)
        LibMath.mLong(s2, o2, e)
        LibMath.mLong(c, a, d)
        modUpgradeFunctions.CopyMemory(d, e, NBytes)
        ' Offset0 moves forward only after the copy, so callers must read fields in the same
        ' order they were written.
        Offset0 = Offset0 + NBytes
        Exit Sub
Mex1:
        Resume Next
    End Sub

End Module

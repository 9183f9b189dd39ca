''' <summary>
''' Wraps VB file I/O for binary files opened by handle. Openf picks the access mode, Movefp or
''' MovefpX place the file pointer, and ReadDataf, WriteDataf and their string twins move a byte
''' count between the file and a Short array or a String. The Stream wrappers pair an absolute seek
''' with a read or write, and the Input/Print stream routines add a two-byte length prefix and
''' advance a position held by the caller, so consecutive calls walk through the file. Routines
''' without the X suffix keep positions in Single, and the X routines keep them in Integer. Further
''' helpers index fixed-length records held in a Short array, and test, normalise, rename, copy and
''' delete files and folders.
''' </summary>
Module LibFileIO
    ''' <summary>
    ''' The file is marked for archiving.
    ''' </summary>
    Const FILE_ATTRIBUTE_ARCHIVE As Short = 32
    ' The file or directory is compressed.
    Const FILE_ATTRIBUTE_COMPRESSED As Short = 2048
    ' The handle identifies a directory.
    Const FILE_ATTRIBUTE_DIRECTORY As Short = 16
    ' The file or directory is hidden.
    Const FILE_ATTRIBUTE_HIDDEN As Short = 2
    ' The file has no special attributes.
    Const FILE_ATTRIBUTE_NORMAL As Short = 128
    ' The file is a read-only file.
    Const FILE_ATTRIBUTE_READONLY As Short = 1
    ''' <summary>
    ''' The file is part of or used by the operating system.
    ''' </summary>
    Const FILE_ATTRIBUTE_SYSTEM As Short = 4
    ''' <summary>
    ''' ANSI entry points of kernel32; GetDiskFreeSpace and SetFileAttributes return nonzero on
    ''' success, and GetFileAttributes returns -1 on failure.
    ''' </summary>
    Private Declare Function GetDiskFreeSpace Lib "kernel32" Alias "GetDiskFreeSpaceA" (ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As Integer, ByRef lpBytesPerSector As Integer, ByRef lpNumberOfFreeClusters As Integer, ByRef lpTotalNumberOfClusters As Integer) As Integer
    Private Declare Function SetFileAttributes Lib "kernel32.dll" Alias "SetFileAttributesA" (ByVal lpFileName As String, ByVal dwFileAttributes As Integer) As Integer
    Private Declare Function GetFileAttributes Lib "kernel32.dll" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
    Private headh() As Short
    ''' <summary>
    ''' Tries three candidates in turn: the name as given, the name under sCurrentPath, and a name
    ''' rebuilt from prgSxd4.sTrimFName plus the extension under sCurrentPath. If none exists, the
    ''' result stays Nothing.
    ''' </summary>
    Public Function CorrectFilePath(sFile As String, ByRef sCurrentPath As String) As String
        If IsFile(sFile) Then
            CorrectFilePath = sFile
        Else
            Dim sTmpFile As String
            sTmpFile = NormalizePath(sCurrentPath) & sFile
            If IsFile(sTmpFile) Then
                CorrectFilePath = sTmpFile
            Else

                ' The rebuilt name keeps the extension that GetFileExt finds after the last dot.
                sTmpFile = prgSxd4.sTrimFName(sFile) & "." & GetFileExt(sFile)
                sTmpFile = NormalizePath(sCurrentPath) & sTmpFile
                If IsFile(sTmpFile) Then
                    CorrectFilePath = sTmpFile
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Cuts everything up to each dot in turn, so only the text after the last dot remains. For
    ''' example, "a.b.txt" gives "txt", a name with no dot comes back whole, and an empty input
    ''' leaves the result Nothing.
    ''' </summary>
    Public Function GetFileExt(ByVal sFile As String) As String
        Dim tPos As Integer, tsfile As String
        If sFile <> vbNullString Then
            tsfile = sFile
            tPos = InStr(tsfile, ".")
            Do While tPos > 0
                tsfile = Mid$(tsfile, tPos + 1)
                tPos = InStr(tsfile, ".")
            Loop
            GetFileExt = tsfile
        End If
    End Function

    ''' <summary>
    ''' Any error is swallowed, so the result is the raw attribute bits from kernel32, or -1
    ''' narrowed into Short when the path is missing.
    ''' </summary>
    Public Function GetFileAttr(FullFilePath As String) As Short
        On Error Resume Next
        GetFileAttr = GetFileAttributes(FullFilePath)
    End Function
    ''' <summary>
    ''' Uses an inverted convention: 0 means the target exists and 1 means it does not. Any runtime
    ''' error jumps to noexist1 and also gives 1.
    ''' </summary>
    Public Function FnExist(ByRef sFile As String) As Single
        On Error GoTo noexist1

        ' A path containing "\NUL" after its first character is treated as a folder test; the last
        ' four characters are cut off and the folder is checked instead.
        If InStr(UCase$(sFile), "\NUL") > 1 Then
            If isDirectory(Mid$(sFile, 1, Len(sFile) - 4)) Then
                FnExist = 0
            Else
                FnExist = 1
            End If
            Exit Function
        End If
        ' A "*." pattern counts as existing when Dir$ finds at least one match.
        If InStr(sFile, "*.") Then
            If Len(Dir$(sFile, vbNormal)) Then
                FnExist = 0
            Else
                FnExist = 1
            End If
            Exit Function
        End If

        If IsFile(sFile) = False Then FnExist = 1 : Exit Function

        ' An existing file returns 0 from here whether or not it has attributes set, because
        ' FnExist is still at its default.
        If GetAttr(sFile) Then Exit Function
        FnExist = 0
        Exit Function

noexist1:
        FnExist = 1
    End Function

    ''' <summary>
    ''' Checks elements 1 to the bound reported by UboundStrX and skips element 0. A bound of 0
    ''' returns False, and the first missing file also returns False.
    ''' </summary>
    Public Function IsManyFiles(ByRef sFiles() As String) As Boolean
        Dim uBo As Integer, i As Integer
        uBo = UboundStrX(sFiles)
        If uBo Then
            For i = 1 To uBo
                If Not IsFile(sFiles(i)) Then Exit Function
            Next
            IsManyFiles = True
        End If
    End Function

    ''' <summary>
    ''' Fills a 1024-character buffer and keeps as many characters as the call reports. A return of
    ''' 0 gives an empty string.
    ''' </summary>
    Public Function FShortPathName(ByRef sFileName As String) As String
        Dim sShortPath As String, iReturnValue As Integer
        sShortPath = Space(1024)
        iReturnValue = GetShortPathName(StrPtr(sFileName), sShortPath, 1024)
        FShortPathName = Left(sShortPath, iReturnValue)
    End Function

    ''' <summary>
    ''' On Error Resume Next turns any exception from File.Exists into False.
    ''' </summary>
    Public Function IsFile(ByRef sFile As String) As Boolean
        On Error Resume Next
        IsFile = System.IO.File.Exists(sFile)
    End Function
    ''' <summary>
    ''' A lone "\" is replaced by the first three characters of CurDir, i.e. the current drive root.
    ''' One trailing backslash is removed before the check, and blank input or an error gives False.
    ''' </summary>
    Public Function isDirectory(ByRef myDir As String) As Boolean
        Dim s As String
        s = Trim$(myDir)
        If Len(s) = 0 Then Exit Function
        If s = "\" Then s = Mid$(CurDir, 1, 3)

        If Right$(s, 1) = "\" Then s = Mid$(s, 1, Len(s) - 1)

        isDirectory = False
        If Len(s) = 0 Then Exit Function

        On Error GoTo fehleresd
        isDirectory = System.IO.Directory.Exists(s)
        Exit Function
fehleresd:

        Exit Function
    End Function

    ''' <summary>
    ''' Stores FnExist's 0/1 result in Latos.
    ''' </summary>
    Public Sub ExistFile(ByRef fl As String)
        Latos = FnExist(fl)
    End Sub
    ''' <summary>
    ''' fs receives the length from FileLen, or 0 when the path is not an existing file.
    ''' </summary>
    Public Sub FileSize(ByRef fil As String, ByRef fs As Object)
        If IsFile(fil) Then
            fs = FileLen(fil)
        Else
            fs = 0
        End If
    End Sub
    ''' <summary>
    ''' prosbasi chooses the access mode: 0 is read, 1 is write and 2 is read/write. old = 0 deletes
    ''' the file first, so a write starts from an empty file. An empty name or a failed open sets
    ''' erkod to 1, and Resume Next then carries on.
    ''' </summary>
    Public Sub Openf(ByRef mKind As Single, ByRef prosbasi As Single, ByRef fil As String, ByRef Handle As Short, ByRef erkod As Short, ByRef old As Single, Optional openShared As Boolean = False)
        On Error GoTo openp1
        If Len(fil) = 0 Then erkod = 1 : Exit Sub
        If old = 0 Then DeleteFile(fil)

        Handle = FreeFile

        ' openShared lets other openers share the file; otherwise FileOpen's default locking
        ' applies.
        Dim tShare As OpenShare
        tShare = OpenShare.Default
        If openShared Then tShare = OpenShare.Shared

453:    If prosbasi = 0 Then FileOpen(Handle, fil, OpenMode.Binary, OpenAccess.Read, tShare)
452:    If prosbasi = 1 Then FileOpen(Handle, fil, OpenMode.Binary, OpenAccess.Write, tShare)
        ' Any prosbasi other than 0, 1 or 2 opens nothing, although Handle already holds the
        ' FreeFile number.
        If prosbasi = 2 Then FileOpen(Handle, fil, OpenMode.Binary, OpenAccess.ReadWrite, tShare)
        Exit Sub
openp1:
        erkod = 1 : Resume Next
    End Sub

    ''' <summary>
    ''' Positions with method 0 at byte Dist, counted from 0, then reads NBytes characters as a
    ''' string. Tmp is not touched.
    ''' </summary>
    Public Sub ReadStrFromFile(ByRef Handle As Short, ByRef Dist As Single, ByRef sh As String, ByRef Tmp() As Short, ByRef NBytes As Short)
        Dim erkod As Short
        Dim method As Single
        Dim posit As Single

        method = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
        sh = InputString(Handle, NBytes)
    End Sub

    ''' <summary>
    ''' Dist is counted from 0, while VB's Seek is 1-based, hence the +1 and -1. Method 0 is
    ''' absolute, so Dist 10 seeks to 11 and returns posit 10. Method 1 is relative to the current
    ''' place. Method 2 counts back from the end, so Dist 0 on a 100-byte file seeks to 101 and
    ''' returns posit 100.
    ''' </summary>
    Public Sub Movefp(ByRef Handle As Short, ByRef Dist As Single, ByRef method As Single, ByRef erkod As Short, ByRef posit As Single)
        Dim tad As Integer

        On Error GoTo movf1

        If method = 0 Then
            Seek(Handle, Dist + 1)
        Else
            If method = 1 Then
                tad = Seek(Handle) + Dist
                ' A computed position of 0 is skipped, because Seek would reject it.
                If tad Then Seek(Handle, tad)
            Else
                If method = 2 Then
                    tad = LOF(Handle) - (Dist) + 1
                    If tad Then Seek(Handle, tad)
                End If
            End If
        End If
        ' posit reports the pointer counted from 0 even when no seek happened.
        posit = Seek(Handle) - 1
        Exit Sub

' An error sets erkod to 1 and continues at the next statement, so posit is still filled in.
movf1:
        erkod = 1 : Resume Next
    End Sub


    ''' <summary>
    ''' A relative move of 0 leaves the pointer in place and only reports its position, counted from
    ''' 0.
    ''' </summary>
    Public Sub Seekf(ByRef Handle As Short, ByRef posit As Single)
        Dim erkod As Short
        Dim method As Single
        Dim Dist As Single

        method = 1 : Dist = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
    End Sub

    Public Sub Closef(ByRef Handle As Short, ByRef erkod As Short)
        FileClose(Handle)
    End Sub
    ''' <summary>
    ''' Reads Fnr(NBytes) bytes at the current file position into a byte buffer, then copies them
    ''' into s. With isStr = 1 the copy goes through MoveBytes with mode 2; otherwise it is a plain
    ''' copy into s. A Handle of 0 returns at once, and errors set erkod.
    ''' </summary>
    Public Sub ReadDataf(ByRef Handle As Short, ByRef s() As Short, ByRef NBytes As Short, ByRef erkod As Short, ByRef isStr As Short)
        Dim BYTE_Renamed() As Byte
        Dim segBB As Short
        Dim regBB As Short
        Dim segA As Short
        Dim regA As Short
        Dim pp As Integer
        Dim msg As Short
        If Handle = 0 Then Exit Sub
        On Error GoTo readf1
        ' The buffer size decides how many bytes FileGet reads, so s must hold at least that many
        ' bytes.
        ReDim BYTE_Renamed(Fnr(NBytes) - 1)

        FileGet(Handle, BYTE_Renamed)

        SegOffByte(BYTE_Renamed, segBB, regBB)
        pp = VarPtr(s, 0)
        SegofDynar(pp, segA, regA)
        If isStr = 1 Then msg = 2 Else msg = 0
        ' A plain copy is made between the arrays themselves: under Mono a small array can move
        ' between VarPtr and the copy, and its address no longer holds it.
        If msg = 0 Then System.Buffer.BlockCopy(BYTE_Renamed, 0, s, 0, Fnr(NBytes)) Else MoveBytes(NBytes, segBB, regBB, segA, regA, msg)
        ' Releases the buffer by resizing it to an empty array.
        ReDim BYTE_Renamed(-1)

        Exit Sub
readf1:
        erkod = 1 : Resume Next
    End Sub


    ''' <summary>
    ''' Reads the byte count at the current position and hands it to MoveBytesToString to fill
    ''' DestString. Callers size DestString with Space first.
    ''' </summary>
    Public Sub ReadDatafToString(ByRef Handle As Short, ByRef DestString As String, ByRef NBytes As Short, ByRef erkod As Short)
        Dim BYTE_Renamed() As Byte
        Dim segBB As Short
        Dim regBB As Short
        If Handle = 0 Then Exit Sub
        ReDim BYTE_Renamed(Fnr(NBytes) - 1)

        FileGet(Handle, BYTE_Renamed)

        SegOffByte(BYTE_Renamed, segBB, regBB)
        MoveBytesToString(NBytes, segBB, regBB, DestString)

        Erase BYTE_Renamed

    End Sub

    ''' <summary>
    ''' Writes Fnr(NBytes) bytes taken from s at the current file position. addOff is a byte offset
    ''' into s: the BlockCopy path skips that many bytes, and the string path moves the
    ''' segment/offset pair forward by the same amount through mLong and mIntegers.
    ''' </summary>
    Public Sub WriteDataf(ByRef Handle As Short, ByRef s() As Short, ByRef NBytes As Short, ByRef erkod As Short, ByRef isStr As Short, Optional ByRef addOff As Short = 0)
        Dim BYTE_Renamed() As Byte
        Dim segBB As Short
        Dim regBB As Short
        Dim sseg As Short
        Dim sreg As Short
        Dim pp As Integer
        If Handle = 0 Then Exit Sub

        ReDim BYTE_Renamed(Fnr(NBytes) - 1)
        SegOffByte(BYTE_Renamed, segBB, regBB)

        SegofDynar(VarPtr(s, 0), sseg, sreg)
        mLong(sseg, sreg, pp)

        pp = pp + Fnr(addOff)
        mIntegers(pp, sseg, sreg)

        ' With isStr = 1 the buffer is filled by MoveBytes in mode 1; otherwise BlockCopy copies
        ' straight from s.
        If isStr = 1 Then
            SegOffByte(BYTE_Renamed, segBB, regBB)
            MoveBytes(NBytes, sseg, sreg, segBB, regBB, 1)
        Else
            System.Buffer.BlockCopy(s, Fnr(addOff), BYTE_Renamed, 0, Fnr(NBytes))
        End If

        ' FilePut writes the whole buffer, so the byte count written is the buffer length.
        FilePut(Handle, BYTE_Renamed)

        Erase BYTE_Renamed

    End Sub

    ''' <summary>
    ''' Builds a byte buffer of the requested size from SourceString with MoveBytesFromString and
    ''' writes it at the current position.
    ''' </summary>
    Public Sub WriteDatafFromString(ByRef Handle As Short, ByRef SourceString As String, ByRef NBytes As Short, ByRef erkod As Short)
        Dim BYTE_Renamed() As Byte
        Dim segBB As Short
        Dim regBB As Short

        If Handle = 0 Then Exit Sub

        ReDim BYTE_Renamed(Fnr(NBytes) - 1)
        SegOffByte(BYTE_Renamed, segBB, regBB)

        MoveBytesFromString(NBytes, SourceString, segBB, regBB)

        FilePut(Handle, BYTE_Renamed)
        Erase BYTE_Renamed

    End Sub

    ''' <summary>
    ''' The four asm routines call the Data routines with a local erkod, so callers never see the
    ''' error flag.
    ''' </summary>
    Public Sub asmreadf(ByRef Handle As Short, ByRef s() As Short, ByRef NBytes As Short, ByRef isStr As Short)
        Dim erkod As Short
        Call ReadDataf(Handle, s, NBytes, erkod, isStr)
    End Sub
    Public Sub asmreadfToString(ByRef Handle As Short, ByRef DestString As String, ByRef NBytes As Short)
        Dim erkod As Short
        Call ReadDatafToString(Handle, DestString, NBytes, erkod)
    End Sub

    Public Sub asmwritef(ByRef Handle As Short, ByRef s() As Short, ByRef NBytes As Short, ByRef isStr As Short)
        Dim erkod As Short
        Dim addOff As Short
        addOff = 0
        Call WriteDataf(Handle, s, NBytes, erkod, isStr, addOff)
    End Sub

    Public Sub asmwritefFromString(ByRef Handle As Short, ByRef SourceString As String, ByRef NBytes As Short)
        Dim erkod As Short
        Call WriteDatafFromString(Handle, SourceString, NBytes, erkod)
    End Sub

    ''' <summary>
    ''' Copying onto itself or from a missing source is skipped. Copy errors beep and are otherwise
    ''' ignored.
    ''' </summary>
    Public Sub BinCopyFiles(ByRef Source As String, ByRef Dest As String)
        On Error GoTo binc1
        If Source = Dest Then Exit Sub
        If FnExist(Source) = 1 Then Exit Sub
        FileCopy(Source, Dest)

        Exit Sub
binc1:
        Beep() : Resume Next
    End Sub
    ''' <summary>
    ''' Searches Temp for myS, starting at field offset posit of record recno. It stops at the first
    ''' hit whose offset within its record equals posit and then reads that whole record into fld.
    ''' When nothing matches, recno becomes -1.
    ''' </summary>
    Public Sub MatchField(ByRef Temp() As Short, ByRef reclen As Single, ByRef posit As Single, ByRef myS As String, ByRef fld As String, ByRef recno As Single)
        Dim segB As Short
        Dim regB As Short
        Dim segA As Short
        Dim regA As Short
        Dim Found As Single
        Dim off As Short
        Dim encr As Single
        Dim encrI As Short
        Dim Tmpstpos As Short
        Dim Tmpstlen As Single
        Dim stpos As Single
        Dim fldpos As Single
        Dim mysbs() As Byte

        ' An offset beyond the record length is refused with a beep, leaving recno and fld
        ' untouched.
        If posit > reclen Then Beep() : Exit Sub
        mysbs = modUpgradeFunctions.StrConv(myS, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
        SegOffByte(mysbs, segB, regB)

        off = Len(myS)

        'seg and reg in Temp()
        SegofDynar(VarPtr(Temp, 0), segA, regA)

        ' encr is the byte size of Temp, taken as twice its upper bound.
        encr = UBound(Temp)
        encr = encr * 2
        'encr is size of Temp()
        encrI = Fni(encr)

452:    Found = 0
        Do While Found = 0
            ' The search start is the record base plus posit; for example, recno 3, reclen 20 and
            ' posit 5 give 45.
            stpos = (recno - 1) * reclen + posit
            Do
                ' A match that would run past encr cannot exist, so the search ends as not found.
                If ((stpos + Len(myS)) - 1) > encr Then
                    Found = -1 : recno = -1
                    Exit Do
                End If

                Tmpstpos = Fni(stpos)
                InstrAsm(Tmpstpos, segB, regB, off, segA, regA, encrI)
                ' InstrAsm puts the hit offset in Tmpstpos, and 0 means no hit, which the
                ' following test turns into recno = -1.
                If Tmpstpos = 0 Then Exit Do

                Tmpstlen = Fnr(Tmpstpos)
                ' PoiaGrammi updates recno and PoiaSthlh yields fldpos from the hit offset and
                ' reclen. A hit at another field offset restarts the search just past it.
                PoiaGrammi(Tmpstlen, reclen, recno)
                PoiaSthlh(Tmpstlen, reclen, fldpos)

                If posit <> fldpos Then
                    stpos = Tmpstlen + 1
                Else
                    Found = 1
                    Exit Do
                End If
            Loop
            If Found = 0 Then
                Found = -1 : recno = -1
            End If
        Loop
        If Found = 1 Then GetLibField(Temp, reclen, recno, fld)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Record recno starts at byte (recno - 1) * reclen + 1; for example, record 3 of 20-byte
    ''' records starts at 41. ApoArrString copies reclen bytes from there into fld.
    ''' </summary>
    Public Sub GetLibField(ByRef Temp() As Short, ByRef reclen As Single, ByRef recno As Single, ByRef fld As String)
        Dim dat As Single

        'we get the seg offset A
        dat = (recno - 1) * reclen + 1

        ApoArrString(Temp, dat, reclen, fld)
    End Sub

    ''' <summary>
    ''' Overwrites the whole record with reclen copies of the character with code chc.
    ''' </summary>
    Public Sub DeleteField(ByRef Temp() As Short, ByRef reclen As Single, ByRef recno As Single, ByRef chc As Single)
        Dim varap As String

        varap = New String(LibMath.Chr(chc), reclen)
        WriteField(Temp, reclen, recno, varap)
        varap = vbNullString

    End Sub
    ''' <summary>
    ''' Uses the same 1-based record start as GetLibField and stores ss there over reclen bytes.
    ''' </summary>
    Public Sub WriteField(ByRef Temp() As Short, ByRef reclen As Single, ByRef recno As Single, ByRef ss As String)
        Dim dat As Single

        'we get the seg offset A
        dat = (recno - 1) * reclen + 1

        StoArrString(Temp, dat, reclen, ss)
    End Sub
    ''' <summary>
    ''' The four Stream routines first seek absolutely to Dist, counted from 0, and then do the
    ''' matching Data read or write. A failed seek still sets erkod, and the transfer then runs.
    ''' </summary>
    Public Sub ReadStream(ByRef Handle As Short, ByRef Dist As Single, ByRef erkod As Short, ByRef tms() As Short, ByRef NBytes As Short, ByRef isStr As Short)
        Dim method As Single
        Dim posit As Single
        'posit is not important here

        method = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
        ReadDataf(Handle, tms, NBytes, erkod, isStr)
    End Sub

    Public Sub ReadStreamToString(ByRef Handle As Short, ByRef Dist As Single, ByRef erkod As Short, ByRef DestString As String, ByRef NBytes As Short)
        Dim method As Single
        Dim posit As Single
        'posit is not important here

        method = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
        ReadDatafToString(Handle, DestString, NBytes, erkod)
    End Sub

    Public Sub WriteStream(ByRef Handle As Short, ByRef Dist As Single, ByRef erkod As Short, ByRef tms() As Short, ByRef NBytes As Short, ByRef isStr As Short, Optional ByRef addOff As Short = 0)
        Dim method As Single
        Dim posit As Single
        'posit is not important here

        method = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
        WriteDataf(Handle, tms, NBytes, erkod, isStr, addOff)
    End Sub

    Public Sub WriteStreamFromString(ByRef Handle As Short, ByRef Dist As Single, ByRef erkod As Short, ByRef SourceString As String, ByRef NBytes As Short)
        Dim method As Single
        Dim posit As Single
        'posit is not important here

        method = 0 : Call Movefp(Handle, Dist, method, erkod, posit)
        WriteDatafFromString(Handle, SourceString, NBytes, erkod)
    End Sub

    ''' <summary>
    ''' Saves the current position, seeks to the end to read the length into fsize, then seeks back
    ''' to the saved position. The handle's pointer is therefore unchanged afterwards.
    ''' </summary>
    Public Sub FileSizeOpen(ByRef Handle As Short, ByRef fsize As Single)
        Dim end2 As Single
        Dim method As Single
        Dim erkod As Short
        Dim Dist As Single
        Dim posit As Single

        Seekf(Handle, end2)
        method = 2 : Dist = 0 : Call Movefp(Handle, Dist, method, erkod, fsize)
        'Seek back to the original position
        method = 0 : Call Movefp(Handle, end2, method, erkod, posit)

    End Sub
    ''' <summary>
    ''' Openf is called with old = 0, so an existing file is deleted and rewritten write-only with
    ''' hbytes bytes from Temp.
    ''' </summary>
    Public Sub SaveNewHeader(ByRef fil As String, ByRef Temp() As Short, ByRef hbytes As Short)
        Dim Handle As Short, erkod As Short, old As Single
        Openf(0, 1, fil, Handle, erkod, old)
        WriteDataf(Handle, Temp, hbytes, erkod, 0)
        Closef(Handle, erkod)
    End Sub

    ''' <summary>
    ''' Renames every file in sMyPath ending in "." &amp; sFrom so that it ends in "." &amp; sTo.
    ''' The new name is made by sTrimExt3, so only a three-character old extension is removed.
    ''' Errors are skipped file by file.
    ''' </summary>
    Public Sub RenameFilesAllToAll(ByRef sMyPath As String, ByRef sFrom As String, ByRef sTo As String)
        On Error GoTo sd676542

        Dim sFile As String, sTmpFile As String

        sTmpFile = sMyPath & "*" & "." & sFrom

        sFile = Dir$(sTmpFile, vbNormal)
        Do Until Len(sFile) = 0
            'Build the complete file name.
            sTmpFile = sMyPath & sFile
            If IsFile(sTmpFile) Then
                Rename(NormalizePath(sMyPath) & sFile, sTrimExt3(sMyPath & sFile) & "." & sTo)
            End If
            'Get next file name.
            sFile = Dir$
        Loop
        Exit Sub
sd676542:
        Resume Next

    End Sub

    ''' <summary>
    ''' Removes a final ".xxx" only when the dot sits exactly four characters from the end and more
    ''' than one character precedes it. For example, "a\b.txt" gives "a\b", while "x.jpeg" comes
    ''' back unchanged.
    ''' </summary>
    Public Function sTrimExt3(ByRef sFile As String) As String
        Dim tnI As String
        Dim iExtLen As Short
        iExtLen = 3
        tnI = Trim$(sFile)
        sTrimExt3 = tnI
        If InStr(tnI, ".") Then
            If ((Len(tnI) - iExtLen) - 1) > 1 Then
                If (Mid$(tnI, (Len(tnI) - iExtLen), 1) = ".") Then
                    sTrimExt3 = Mid$(tnI, 1, (Len(tnI) - iExtLen) - 1)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the file to a "~1" twin and tries to delete the original. Error 5 (access denied)
    ''' means the file is in use, so the twin is removed and True is returned. Otherwise the twin is
    ''' renamed back into place.
    ''' </summary>
    Public Function ProgramIsRunning(ByRef FullFilePath As String) As Boolean
        On Error Resume Next
        If IsFile(FullFilePath) = False Then Exit Function

        Err().Clear()
        FileCopy(FullFilePath, FullFilePath & "~1")
        Kill(FullFilePath)
        If Err().Number = 5 Then 'access denied => program is still running
            ProgramIsRunning = True
            Kill(FullFilePath & "~1") ' delete temp file just in case we dont want to restore this
        Else
            Rename(FullFilePath & "~1", FullFilePath) 'restore the original file
        End If
    End Function
    ''' <summary>
    ''' Copies each match of sMyPath &amp; "*." &amp; sFrom into sDest under the same name. Errors
    ''' are skipped, and existing targets are handled as FileCopy handles them.
    ''' </summary>
    Public Sub CopyFilesAllToDest(ByRef sMyPath As String, ByRef sDest As String, ByRef sFrom As String)
        On Error GoTo sd67001

        Dim sFile As String, sTmpFile As String

        sTmpFile = sMyPath & "*" & "." & sFrom

        sFile = Dir$(sTmpFile)
        Do Until Len(sFile) = 0
            sTmpFile = sMyPath & sFile
            If IsFile(sTmpFile) Then
                FileCopy(NormalizePath(sMyPath) & sFile, NormalizePath(sDest) & sFile)
            End If
            'Get next file name.
            sFile = Dir()
        Loop
        Exit Sub
sd67001:

        Resume Next
    End Sub

    ''' <summary>
    ''' Appends one "\" unless the path already ends with one. An empty path stays empty.
    ''' </summary>
    Public Function NormalizePath(ByRef sPath As String) As String
        NormalizePath = sPath
        If Len(sPath) Then
            If Right$(sPath, 1) <> "\" Then NormalizePath = sPath & "\"
        End If
    End Function
    ''' <summary>
    ''' Drops a single trailing "\", and an empty path stays empty.
    ''' </summary>
    Public Function DeNormalizePath(ByRef sPath As String) As String
        DeNormalizePath = sPath
        If Len(sPath) Then
            If Right$(sPath, 1) = "\" Then DeNormalizePath = Mid$(sPath, 1, Len(sPath) - 1)
        End If
    End Function

    ''' <summary>
    ''' Writes each name that Dir$ returns for the pattern sMyPath as one line of sTmpFile and
    ''' returns the count. The file is overwritten, and no match gives 0 and an empty file.
    ''' </summary>
    Public Function DirToFile(ByRef sMyPath As String, ByRef sTmpFile As String) As Integer
        Dim sFile As String, iFr As Short, Cnt As Integer
        iFr = FreeFile()
        FileOpen(iFr, sTmpFile, OpenMode.Output)
        'Get first file name.
        sFile = Dir$(sMyPath, vbNormal)
        Do While Len(sFile)
            Cnt = Cnt + 1
            PrintLine(iFr, sFile)

            'Get next file name.
            sFile = Dir$()
        Loop
        FileClose(iFr)
        DirToFile = Cnt
    End Function

    ''' <summary>
    ''' Replaces the library FileClose in this program, so a handle of 0 is ignored instead of
    ''' raising an error.
    ''' </summary>
    Public Sub FileClose(ByVal iFr As Integer)
        If iFr Then FileSystem.FileClose(iFr)
    End Sub
    ''' <summary>
    ''' With no handle, every file opened through FileOpen is closed.
    ''' </summary>
    Public Sub FileClose()
        FileSystem.FileClose()
    End Sub
    ''' <summary>
    ''' Blank names and RmDir errors, such as a folder that is not empty, return silently.
    ''' </summary>
    Public Sub RemoveDirectory(ByRef sDir As String)
        If Len(sDir) = 0 Then Exit Sub
        On Error GoTo RD1
        RmDir(sDir)
        Exit Sub
RD1:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Drops one trailing "\", creates the folder when needed and reports whether it exists
    ''' afterwards. Any exception gives False.
    ''' </summary>
    Public Function MakeDirectory(ByRef myDir As String) As Boolean
        Dim s As String
        Try
            s = Trim$(myDir)
            If Right$(s, 1) = "\" Then s = Mid$(s, 1, Len(s) - 1)

            If Not System.IO.Directory.Exists(s) Then
                System.IO.Directory.CreateDirectory(s)
            End If
            MakeDirectory = System.IO.Directory.Exists(s)

        Catch
            MakeDirectory = False
        End Try
    End Function

    Public Sub FileFree(ByRef iFr As Short)
        iFr = FreeFile()
    End Sub
    ''' <summary>
    ''' When File.Open raises, Resume Next leaves fs as Nothing, so the delete is skipped.
    ''' </summary>
    Public Sub DeleteFile(ByRef sFile As String)
        On Error Resume Next
        If System.IO.File.Exists(sFile) Then
            ' A file this program holds open is kept, as on Windows: the open without sharing fails.
            Dim fs As System.IO.FileStream = System.IO.File.Open(sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
            If fs IsNot Nothing Then fs.Close() : System.IO.File.Delete(sFile)
        End If
    End Sub

    ''' <summary>
    ''' Deletes every file in dirPath that matches fileFilter, using the .NET wildcard rules of
    ''' GetFiles.
    ''' </summary>
    Public Sub DeleteWildcardedFiles(ByVal dirPath As String, ByVal fileFilter As String)
        If dirPath IsNot Nothing Then
            Dim file As String
            Dim results() As String = System.IO.Directory.GetFiles(dirPath, fileFilter)
            If results.Length > 0 Then
                For Each file In results
                    Kill(file)
                Next file
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads a string stored by PrintStream at stposit. The two-byte prefix holds the text length
    ''' plus 2, so 2 is subtracted from cvi's value. A result of 0 or less gives an empty string and
    ''' advances 2 bytes; otherwise stposit moves past both the prefix and the text.
    ''' </summary>
    Public Sub InputStream(ByRef Handle As Short, ByRef stposit As Single, ByRef h As String)
        Dim erkod As Short, FcLen As Short, p As Short, s As Short
        On Error GoTo InputStr1
        p = 2
        h = Space(p)
        SegOffStr(h, s, erkod)
        ReadStreamToString(Handle, stposit, erkod, h, p) : p = cvi(h) - 2
        If p <= 0 Then stposit = stposit + 2 : h = vbNullString : Exit Sub
        h = Space(p)
        SegOffStr(h, s, erkod)
        ReadStreamToString(Handle, stposit + 2, erkod, h, p) : stposit = stposit + Fnr(p) + 2
        Exit Sub

InputStr1:
        Resume Next
    End Sub
    ''' <summary>
    ''' Reads tbytes bytes at stposit into Temp and advances stposit by the same count. A count of 0
    ''' reads nothing and leaves stposit as it is.
    ''' </summary>
    Public Sub InputArrayStream(ByRef Handle As Short, ByRef stposit As Single, ByRef Temp() As Short, ByRef tbytes As Short)
        Dim erkod As Short
        On Error GoTo InputArr1
        If tbytes = 0 Then Exit Sub

354:    ReadStream(Handle, stposit, erkod, Temp, tbytes, 0) : stposit = stposit + Fnr(tbytes)
        Exit Sub
InputArr1:
        Resume Next
    End Sub


    ''' <summary>
    ''' Writes a two-byte Mki prefix of the length plus 2, then the text, and each write advances
    ''' stposit. This is the layout InputStream reads back. h is cleared on return.
    ''' </summary>
    Public Sub PrintStream(ByRef Handle As Short, ByRef stposit As Single, ByRef h As String)
        Dim htemp As String
        Dim hlen As Short

        hlen = Fni(Len(h)) + 2
        htemp = Mki(hlen)
        PrintStringInFile(Handle, stposit, htemp)
        htemp = vbNullString
        PrintStringInFile(Handle, stposit, h)

        h = vbNullString
    End Sub

    ''' <summary>
    ''' Writes hs at stposit and moves stposit past it. An empty string writes nothing and leaves
    ''' stposit unchanged.
    ''' </summary>
    Public Sub PrintStringInFile(ByRef Handle As Short, ByRef stposit As Single, ByRef hs As String)
        Dim hlen As Short, s As Short, sOff As Short, erkod As Short
        If Len(hs) = 0 Then Exit Sub
        SegOffStr(hs, s, sOff)
        hlen = Len(hs)

        WriteStreamFromString(Handle, stposit, erkod, hs, hlen)
        stposit = stposit + Fnr(hlen)
    End Sub

    ''' <summary>
    ''' Writes the inclusive range from byte apo to byte eos of Temp. The count goes first, packed
    ''' with Mki and passed through PrintStream, so it carries that routine's own length prefix. The
    ''' bytes follow, taken from the 0-based offset apo - 1.
    ''' </summary>
    Public Sub PrintArrayStream(ByRef Handle As Short, ByRef stposit As Single, ByRef Temp() As Short, ByRef apo As Short, ByRef eos As Short)
        Dim erkod As Short
        Dim bytes As Short
        Dim bytesT As Short
        Dim sseg As Short
        Dim sreg As Short
        Dim dseg As Short
        Dim dreg As Short
        Dim h As Single
        Dim htemp As String
        h = Fnr(eos) - Fnr(apo) + Fnr(1)
        bytes = Fni(h)
        htemp = Mki(bytes)
        PrintStream(Handle, stposit, htemp)
        ' A count of 0 writes only the header.
        If bytes Then
            SegofDynar(VarPtr(Temp, 0), sseg, sreg)
            h = Fnr(apo) - Fnr(1)
            bytesT = Fni(h)
            AddToOffset(sseg, sreg, bytesT, dseg, dreg)
            WriteStream(Handle, stposit, erkod, Temp, bytes, 0, bytesT)
            stposit = stposit + Fnr(bytes) : htemp = vbNullString
        End If
    End Sub
    ''' <summary>
    ''' Opens the file read/write without deleting it (old = 1) and reads NBytes bytes from its
    ''' start into Temp.
    ''' </summary>
    Public Sub LoadArrFromFile(ByRef filefnt As String, ByRef Temp() As Short, ByRef NBytes As Short)
        Dim prosbasi As Single, mKind As Single
        Dim Handle As Short, erkod As Short
        Dim old As Single
        mKind = 0 : prosbasi = 2
        old = 1
        Openf(mKind, prosbasi, filefnt, Handle, erkod, old)
452:    ReadDataf(Handle, Temp, NBytes, erkod, 0)
        Closef(Handle, erkod)
    End Sub

    ''' <summary>
    ''' Totals are sectors per cluster × clusters × bytes per sector. CDec makes the product
    ''' Decimal, because for example 8 × 1,000,000 × 512 = 4,096,000,000 would overflow Integer. A
    ''' failed call leaves all counts 0 and both totals 0.
    ''' </summary>
    Public Sub GetDiskBytes(ByRef lpRootPathName As String, ByRef totalbytes As Decimal, ByRef bytesfree As Decimal)
        Dim SpC As Integer, BpS As Integer, NoFc As Integer, TNoC As Integer
        Call GetDiskFreeSpace(lpRootPathName, SpC, BpS, NoFc, TNoC)

        totalbytes = CDec(SpC) * TNoC * BpS
        bytesfree = CDec(SpC) * NoFc * BpS
    End Sub
    ''' <summary>
    ''' Keeps the part after the last path separator and cuts it at the position of "." that
    ''' findinstrlast reports. A name that starts with that dot gives an empty result, and a blank
    ''' input leaves the result Nothing.
    ''' </summary>
    Public Function sTrimFileName(ByVal sFile As String) As String
        Dim sTmp As String, t As Single, t_prime As String, pos_sTmp As Single
        ' "/" parts a path as "\" does.
        sTmp = Trim$(sFile).Replace("/"c, "\"c)
        If Len(sTmp) Then
            pos_sTmp = 0 : t = 1 : t_prime = "\" : findinstrlast(t, sTmp, t_prime, pos_sTmp)
            If pos_sTmp Then sTmp = Mid$(sTmp, pos_sTmp + 1, Len(sTmp) - pos_sTmp)

            pos_sTmp = 0 : t = 1 : t_prime = "." : findinstrlast(t, sTmp, t_prime, pos_sTmp)
            If pos_sTmp Then
                If pos_sTmp = 1 Then
                    sTmp = vbNullString
                Else
                    sTmp = Mid$(sTmp, 1, pos_sTmp - 1)
                End If
            End If

            sTrimFileName = sTmp
        End If
    End Function
    ''' <summary>
    ''' Same as Movefp, but with Integer distance and position.
    ''' </summary>
    Public Sub MovefpX(ByRef Handle As Short, ByRef Dist As Integer, ByRef method As Single, ByRef erkod As Short, ByRef posit As Integer)
        Dim tad As Integer

        On Error GoTo movf1

        If method = 0 Then
            Seek(Handle, Dist + 1)
        Else
            If method = 1 Then
                tad = Seek(Handle) + Dist
                If tad Then Seek(Handle, tad)
            Else
                If method = 2 Then
                    tad = LOF(Handle) - (Dist) + 1
                    If tad Then Seek(Handle, tad)
                End If
            End If
        End If
        posit = Seek(Handle) - 1
        Exit Sub

movf1:
        erkod = 1 : Resume Next
    End Sub


    Public Sub SeekfX(ByRef Handle As Short, ByRef posit As Integer)
        Dim erkod As Short
        Dim method As Single
        Dim Dist As Integer

        method = 1 : Dist = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)
    End Sub

    Public Sub ReadStreamX(ByRef Handle As Short, ByRef Dist As Integer, ByRef erkod As Short, ByRef tms() As Short, ByRef NBytes As Short, ByRef isStr As Short)
        Dim method As Single
        Dim posit As Integer
        'posit is not important here

        method = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)
        ReadDataf(Handle, tms, NBytes, erkod, isStr)
    End Sub

    ''' <summary>
    ''' FileGet fills tmArray from its current size, so the array length sets how many Shorts are
    ''' read.
    ''' </summary>
    Public Sub ReadStreamXShortArray(ByRef Handle As Short, ByRef Dist As Integer, ByRef erkod As Short, ByRef tmArray() As Short)
        Dim method As Single
        Dim posit As Integer

        ' The number of items in TemArray must be < or equal UBound(Temp()) in Dim Temp(Ubound)
        method = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)

        FileGet(Handle, tmArray)
    End Sub
    Public Sub ReadStreamXToString(ByRef Handle As Short, ByRef Dist As Integer, ByRef erkod As Short, ByRef DestString As String, ByRef NBytes As Short)
        Dim method As Single
        Dim posit As Integer
        'posit is not important here

        method = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)
        ReadDatafToString(Handle, DestString, NBytes, erkod)
    End Sub
    Public Sub WriteStreamX(ByRef Handle As Short, ByRef Dist As Integer, ByRef erkod As Short, ByRef tms() As Short, ByRef NBytes As Short, ByRef isStr As Short, Optional ByRef addOff As Short = 0)
        Dim method As Single
        Dim posit As Integer
        'posit is not important here

        method = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)
        WriteDataf(Handle, tms, NBytes, erkod, isStr, addOff)
    End Sub
    Public Sub WriteStreamXFromString(ByRef Handle As Short, ByRef Dist As Integer, ByRef erkod As Short, ByRef SourceString As String, ByRef NBytes As Short)
        Dim method As Single
        Dim posit As Integer
        'posit is not important here

        method = 0 : Call MovefpX(Handle, Dist, method, erkod, posit)
        WriteDatafFromString(Handle, SourceString, NBytes, erkod)
    End Sub
    ''' <summary>
    ''' Same layout as InputStream, with Integer positions and no SegOffStr calls.
    ''' </summary>
    Public Sub InputStreamX(ByRef Handle As Short, ByRef stposit As Integer, ByRef h As String)
        Dim erkod As Short, FcLen As Short, p As Short
        On Error GoTo InputStr1
        p = 2
        h = Space(p)
        ReadStreamXToString(Handle, stposit, erkod, h, p) : p = cvi(h) - 2
        If p <= 0 Then stposit = stposit + 2 : h = vbNullString : Exit Sub
        h = Space(p)
        ReadStreamXToString(Handle, stposit + 2, erkod, h, p) : stposit = stposit + Fnr(p) + 2
        Exit Sub

InputStr1:
        Resume Next
    End Sub
    Public Sub InputArrayStreamX(ByRef Handle As Short, ByRef stposit As Integer, ByRef Temp() As Short, ByRef tbytes As Short)
        Dim erkod As Short
        On Error GoTo InputArr1
        If tbytes = 0 Then Exit Sub

354:    ReadStreamX(Handle, stposit, erkod, Temp, tbytes, 0) : stposit = stposit + Fnr(tbytes)
        Exit Sub
InputArr1:
        Resume Next
    End Sub


    ''' <summary>
    ''' Builds the length prefix as the text length plus 2, matching PrintStream, and advances
    ''' stposit past the prefix and the text.
    ''' </summary>
    Public Sub PrintStreamX(ByRef Handle As Short, ByRef stposit As Integer, ByRef h As String)
        Dim htemp As String
        Dim hlen As Short

        hlen = Fni(Len(h) + 2)
        htemp = Mki(hlen)
        PrintStringInFileX(Handle, stposit, htemp)
        htemp = vbNullString
        PrintStringInFileX(Handle, stposit, h)

        h = vbNullString
    End Sub
    ''' <summary>
    ''' Writes nothing and leaves stposit when hs is empty.
    ''' </summary>
    Public Sub PrintStringInFileX(ByRef Handle As Short, ByRef stposit As Integer, ByRef hs As String)
        Dim hlen As Short, erkod As Short
        If Len(hs) Then
            hlen = Len(hs)
            WriteStreamXFromString(Handle, stposit, erkod, hs, hlen)
            stposit = stposit + Fnr(hlen)
        End If
    End Sub
    ''' <summary>
    ''' Same layout as PrintArrayStream, with the byte offset apo - 1 passed straight to
    ''' WriteStreamX.
    ''' </summary>
    Public Sub PrintArrayStreamX(ByRef Handle As Short, ByRef stposit As Integer, ByRef Temp() As Short, ByRef apo As Short, ByRef eos As Short)
        Dim erkod As Short
        Dim bytes As Short
        Dim bytesT As Short
        Dim h As Single
        Dim htemp As String
        h = Fnr(eos) - Fnr(apo) + Fnr(1)
        bytes = Fni(h)
        htemp = Mki(bytes)
        PrintStreamX(Handle, stposit, htemp)
        If bytes Then
            h = Fnr(apo) - Fnr(1)
            bytesT = Fni(h)
            WriteStreamX(Handle, stposit, erkod, Temp, bytes, 0, bytesT)
            stposit = stposit + Fnr(bytes) : htemp = vbNullString
        End If
    End Sub

    ''' <summary>
    ''' Same as FileSize, but it returns the length as Integer and gives 0 for a missing file.
    ''' </summary>
    Public Sub FileSizeX(ByRef fil As String, ByRef fs As Integer)
        If IsFile(fil) Then
            fs = FileLen(fil)
        Else
            fs = 0
        End If
    End Sub

End Module

' Provides the block-library and drawing helpers of cModCyrazo: it parses typed point input into
' coordinates, draws a packed polyline, saves and restores one set of screen parameters, tracks
' XYZ bounds, and moves block files between the library and the working location. Block insertion
' runs through InsertBlockMeth. It resolves paths with oModSxd1.GiveMeBlock or GiveMeFile, calls
' GetExternalData to load the tagged streams embedded in a file into the per-document memory
' stores, then calls CopyAndConvertToBlockFile to write a copy with that embedded section cut out.
' Every per-document object is reached through prgGlobals collections indexed by avIndex, so these
' methods act on whichever document avIndex selects at call time. The block-library mode set
' through SetBlockLib is shared state: BlockLibCopyFiles and BlockLibExist change it and leave it
' at a fixed value afterward.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cModCyrazo
	
    'Icon
	
	'Scren parameters
	
    Public Sub ShowPolyLine(ByRef polyStr As String, ByRef atr As Short)
		
		Dim i, j As Short
		Dim xx1, xx2, yy1, yy2, zz1, zz2 As Single
		Dim start As Short
		' Each segment takes 24 characters of polyStr and is read by SixRcvs as six coordinates
		' starting at start. CShort rounds the quotient, so 48 characters give 2 segments. Only X
		' and Y of both endpoints are drawn with attribute atr; the Z values are read but not
		' used.
		j = CShort(Len(polyStr) / 24)
		start = 1
		For i = 1 To j
			LibMath.SixRcvs(polyStr, start, xx1, yy1, zz1, xx2, yy2, zz2)
			prgGlobals.oModSxd(avIndex).SxdLine(xx1, yy1, xx2, yy2, atr)
		Next i
		
	End Sub
	
    Public Sub GetLineNewXYZ(ByRef entermsg As String, ByRef firstsec As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef FirstZ As Single, ByRef Secndx As Single, ByRef Secndy As Single, ByRef Secndz As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef newz As Single, ByRef rotateon As Short, ByRef oknew As Short)
		
		Dim longitude, latitude, startc, pointerc As Single
		Dim abstr, rlongitude, rz As String
		Dim i As Short
		Dim pointstr As String
        pointstr = entermsg
		oknew = 0
		i = 0
		' The "@" test runs before the "#" test, so text such as "@#..." loses both prefixes and
		' ends up as polar (i = 2).
		If (Mid(pointstr, 1, 1) = "@") Then
			i = 1
            pointstr = Right(pointstr, Len(pointstr) - 1)
        End If
		If (Mid(pointstr, 1, 1) = "#") Then
			i = 2
            pointstr = Right(pointstr, Len(pointstr) - 1)
        End If

        'check for coordinates in number level.
        If Len(pointstr) <> 0 Then
            Dim errorFound As Short
            ' The method goes on only when CheckIfStrIsNumber sets errorFound to a nonzero value
            ' for text made of number characters plus ",", "-" and "+". Otherwise it exits with
            ' oknew still 0 and the outputs untouched.
            PrgRest.CheckIfStrIsNumber(pointstr, errorFound, ",-" & "+")
            If errorFound = False Then
                pointstr = ""
                Exit Sub
            End If
            ' Adding a trailing comma lets every field, including the last, be found by searching
            ' for the next comma.
            If VB.Right(pointstr, 1) <> "," Then pointstr = pointstr + ","
            abstr = ""
            rz = ""
            pointerc = modUpgradeFunctions.InStr(pointstr, ",")
            rlongitude = Mid(pointstr, 1, pointerc - 1)
            startc = pointerc + 1
            pointerc = modUpgradeFunctions.InStr(startc, pointstr, ",")
            If pointerc Then
                ' The text taken here can run past the next comma, but Val reads only the leading
                ' number, so "5,2," still yields 5. A missing third field leaves rz empty, which
                ' Val turns into 0.
                abstr = Mid(pointstr, CInt(startc), CInt(pointerc - 1))
                startc = pointerc + 1
                pointerc = modUpgradeFunctions.InStr(startc, pointstr, ",")
                If pointerc Then rz = Mid(pointstr, CInt(startc), CInt(pointerc - 1))
            End If
            ' Example: "@10,5" strips to "10,5,", so oknew = 2, longitude = 10, latitude = 5 and
            ' rz = 0.
            oknew = i + 1
            longitude = CSng(Val(rlongitude))
            latitude = CSng(Val(abstr))
            rz = CStr(Val(rz))
            ' With no base point (firstsec 0), relative input is used as absolute coordinates.
            ' Polar input is rejected because it has no origin.
            If ((firstsec = 0) Or (oknew = 1)) Then
                If (oknew = 3) Then
                    oknew = 0
                    Exit Sub
                End If
                NewX = longitude
                NewY = latitude
                newz = CSng(rz)
            ElseIf (firstsec = 1) Then
                If (oknew <> 3) Then
                    NewX = FirstX + longitude
                    NewY = FirstY + latitude
                    newz = FirstZ + CDbl(rz)
                Else
                    ' The angle must lie within -360..360; anything outside sets oknew to 0 and
                    ' leaves the outputs unchanged.
                    If (longitude > 360) Or (longitude < -360) Then
                        oknew = 0
                        Exit Sub
                    End If
                    ' With rotation on, a zero distance becomes 1, so the new point lies off the
                    ' base point in the typed direction. Example: "#90,0" from (0,0) gives
                    ' (FnCos(90), FnSin(90)) times 1 instead of the base point itself.
                    If (latitude = 0) And (rotateon = 1) Then latitude = 1
                    NewX = FirstX + LibMath.FnCos(longitude) * latitude
                    NewY = FirstY + LibMath.FnSin(longitude) * latitude
                    newz = FirstZ
                End If
            ElseIf (firstsec = 2) Then
                ' Same as the first-point case but measured from the second point. Here a zero
                ' polar distance is kept, so the result equals the second point.
                If (oknew <> 3) Then
                    NewX = Secndx + longitude
                    NewY = Secndy + latitude
                    newz = Secndz + CDbl(rz)
                Else
                    If (longitude > 360) Or (longitude < -360) Then
                        oknew = 0
                        Exit Sub
                    End If
                    NewX = Secndx + LibMath.FnCos(longitude) * latitude
                    NewY = Secndy + LibMath.FnSin(longitude) * latitude
                    newz = Secndz
                End If
            End If
            abstr = ""
            rz = ""
            pointstr = ""
        End If
    End Sub
	
    'icon
	Public Sub SetObjPointsStr(ByRef Objp As String)
		Objpoint = Objp
	End Sub
	
	'screen pars
    Public Sub PushScreenPar(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef synt As Single, ByRef wdmaxx As Single, ByRef wdmaxy As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef ZoomDx As Single, ByRef ZoomDy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer)
		
		' These copies go into one set of fields only, so a second PushScreenPar overwrites the
		' first. PopScreenPar restores whatever was pushed last.
		LibMath.Equal4Single(pzX1, pzY1, pzX2, pzY2, zx1, zy1, zx2, zy2)
		LibMath.Equal4Single(pMinx, pMiny, pMaxx, pMaxy, Minx, Miny, Maxx, Maxy)
		LibMath.Equal4Single(pwdmaxx, pwdmaxy, pzoomdx, pzoomdy, wdmaxx, wdmaxy, ZoomDx, ZoomDy)
		
		pScrWx = scrwx
		pScrWy = scrwy
		pSynt = synt
		
		pxminv = xminv
		pyminv = yminv
		pxmaxv = xmaxv
		pymaxv = ymaxv
		pminscrx = minscrx
		pminscry = minscry
		
	End Sub
	
	'screen pars
    Public Sub PopScreenPar(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef synt As Single, ByRef wdmaxx As Single, ByRef wdmaxy As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef ZoomDx As Single, ByRef ZoomDy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer)
		
		' Equal4Single copies its last four arguments into its first four, so this runs the
		' PushScreenPar copies in reverse.
		LibMath.Equal4Single(zx1, zy1, zx2, zy2, pzX1, pzY1, pzX2, pzY2)
		LibMath.Equal4Single(Minx, Miny, Maxx, Maxy, pMinx, pMiny, pMaxx, pMaxy)
		LibMath.Equal4Single(wdmaxx, wdmaxy, ZoomDx, ZoomDy, pwdmaxx, pwdmaxy, pzoomdx, pzoomdy)
		scrwx = pScrWx
		scrwy = pScrWy
		synt = pSynt
		
		xminv = pxminv
		yminv = pyminv
		xmaxv = pxmaxv
		ymaxv = pymaxv
		minscrx = pminscrx
		minscry = pminscry
		
	End Sub
	
	'end of program screen pars.
    Public Sub SetMTFScreenPar(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef synt As Single, ByRef wdmaxx As Single, ByRef wdmaxy As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef ZoomDx As Single, ByRef ZoomDy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer)
		
		' Only the integer screen and view extents are reset to a fixed 32000 square, with minscry
		' at 32000. Zoom, world limits and synt keep the caller's values.
		scrwx = 32000
		scrwy = 32000
		minscrx = 0
		minscry = 32000
		xminv = 0
		yminv = 0
		xmaxv = 32000
		ymaxv = 32000
		
    End Sub
	
    Public Sub CaseLineMinMaxXYZ(ByRef noshstr As Short, ByRef dminx As Single, ByRef dmaxx As Single, ByRef dminy As Single, ByRef dmaxy As Single, ByRef dminz As Single, ByRef dmaxz As Single, ByRef xyz11 As Single, ByRef xyz12 As Single, ByRef xyz13 As Single, ByRef xyz21 As Single, ByRef xyz22 As Single, ByRef xyz23 As Single)
		
		If (noshstr = 0) Then
			LibMath.Equal4Single(dminx, dmaxx, dminy, dmaxy, xyz11, xyz11, xyz12, xyz12)
			dminz = xyz13
			dmaxz = xyz13
			noshstr = 1
		End If
        PrgRest.LineMinMaxXYZ(dminx, dmaxx, dminy, dmaxy, dminz, dmaxz, xyz11, xyz12, xyz13, xyz21, xyz22, xyz23)

    End Sub
	
    ''' <summary>
    ''' Copies a block's file from the library location into the path GiveMeBlock gives once the
    ''' block-library mode is 0. It does nothing when BlockLib is 0 or the name is empty. It always
    ''' leaves the mode at 1, whatever it was on entry.
    ''' </summary>
    Public Sub BlockLibCopyFiles(ByRef blockname As String, ByRef BlockLib As Short)
		
		Dim BlockF2, BlockF1, d3tmpbl As String
        If (BlockLib = 0 Or Len(blockname) = 0) Then Exit Sub
        prgGlobals.oModSxd1(avIndex).GiveMeBlock(blockname, BlockF2)
        Dim i As Short = 0
        prgGlobals.oModSxd1(avIndex).SetBlockLib(i)
        prgGlobals.oModSxd1(avIndex).GiveMeBlock(blockname, BlockF1)
        ' A pending working copy has the same name with its three-character extension replaced.
        ' For example, "DOOR.BLK" becomes "DOOR.~lk". When that file exists, it is copied instead
        ' of the library file.
        d3tmpbl = Mid(BlockF2, 1, Len(BlockF2) - 3) & "~lk"
        If LibFileIO.IsFile(d3tmpbl) Then BlockF2 = d3tmpbl
        LibFileIO.BinCopyFiles(BlockF2, BlockF1)
        ' The ~lk copy is removed after being used, so it can be taken only once.
        LibFileIO.DeleteFile(d3tmpbl)
        i = 1
        prgGlobals.oModSxd1(avIndex).SetBlockLib(i)
        BlockF2 = ""
        BlockF1 = ""
    End Sub
	
    ''' <summary>
    ''' bsize stays 0 when the name is empty or no copy can be found. The block's size comes first
    ''' from the in-memory block store, then from the file on disk. Failing both, the file is copied
    ''' in from the library and its size is checked again.
    ''' </summary>
    Public Sub BlockLibExist(ByRef blkfl As String, ByRef bsize As Single)
		
		Dim blockid As String
		Dim bl As Integer
		Dim i As Single
		Dim j As Single
		Dim basep1 As String
		Dim basep2 As String
		
		bsize = 0
		If (Len(blkfl) = 0) Then Exit Sub
		blockid = prgSxd4.sBlockId(blkfl)
        If (prgGlobals.oMemBLK(avIndex).ExistData(blockid, bl)) Then
            bsize = bl
        Else
            If LibFileIO.FnExist(blkfl) = 0 Then
                LibFileIO.FileSize(blkfl, bsize)
            Else
                i = 1
                basep1 = "\"
                ' findinstrlast gives in j the position of the last "\" in the path. j = 0 means
                ' there is no directory part, so no library lookup is tried.
                LibGen.findinstrlast(i, blkfl, basep1, j)
                basep1 = ""
                If (j) Then
                    ' This takes the bare name between the last backslash and a four-character
                    ' extension. For example, "C:\A\DOOR.BLK" with j = 5 gives Mid(..., 6, 4) =
                    ' "DOOR".
                    basep2 = Mid(blkfl, CInt(j + 1), CInt(Len(blkfl) - j - 4))
                    Dim k As Short
                    k = 1
                    ' BlockLibCopyFiles runs with the mode set to 1 and switches it to 1 again on
                    ' exit. The mode is then set back to 0 here.
                    prgGlobals.oModSxd1(avIndex).SetBlockLib(k)
                    BlockLibCopyFiles(basep2, k)
                    k = 0
                    prgGlobals.oModSxd1(avIndex).SetBlockLib(k)
                    If LibFileIO.FnExist(blkfl) = 0 Then LibFileIO.FileSize(blkfl, bsize)
                End If
            End If
        End If
	End Sub
	
    ''' <summary>
    ''' Copies sFile to savefile. When fConv is set and the data holds a header region found by
    ''' FindStartHeader/FindEndHeader, that region is left out of the copy. The result tells only
    ''' whether savefile exists afterward.
    ''' </summary>
    Public Function CopyAndConvertToBlockFile(ByRef sFile As String, ByRef savefile As String, ByRef fConv As Boolean) As Boolean
        CopyAndConvertToBlockFile = False
        If Not (LibFileIO.IsFile(sFile)) Then Exit Function
        Dim lLen As Integer
        Dim iDataStart, iDataEnd As Integer
        Dim bData(), bOutData() As Byte
        Dim iFile As Short
        Dim i, k As Integer
        If fConv = True Then
            lLen = FileLen(sFile)
            If (lLen <> 0) Then
                ReDim bData(lLen - 1)
                iFile = FreeFile()
                FileOpen(iFile, sFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                FileGet(iFile, bData)
                LibFileIO.FileClose(iFile)

                iDataStart = prgSxd4.FindStartHeader(bData)
                iDataEnd = prgSxd4.FindEndHeader(bData)

                ' An end at or before the start, a zero end, or a start below 2 counts as no valid
                ' header, so the file is copied unchanged.
                If iDataEnd <= iDataStart Or iDataEnd = 0 Or iDataStart < 2 Then
                    LibFileIO.BinCopyFiles(sFile, savefile)
                Else
                    ' Bytes from index iDataStart-2 through iDataEnd-1 are dropped. Example: lLen
                    ' 100, start 10, end 30 removes indexes 8..29 (22 bytes), leaving 78 bytes
                    ' with upper bound 100-30+10-3 = 77.
                    ReDim bOutData(lLen - iDataEnd + iDataStart - 3)
                    k = 0
                    For i = 0 To lLen - 1
                        If i < iDataStart - 2 Or i >= iDataEnd Then
                            bOutData(k) = bData(i)
                            k = k + 1
                        End If
                    Next i

                    ' The target is deleted first because Binary-mode FilePut overwrites without
                    ' truncating, so a longer old file would keep stale trailing bytes.
                    LibFileIO.DeleteFile(savefile)
                    iFile = FreeFile()
                    FileOpen(iFile, savefile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                    FilePut(iFile, bOutData)
                    LibFileIO.FileClose(iFile)
                End If
            End If
        Else
            LibFileIO.BinCopyFiles(sFile, savefile)
        End If

        ' An empty source writes nothing, so the result then reflects only whether savefile
        ' already existed.
        CopyAndConvertToBlockFile = LibFileIO.IsFile(savefile)
    End Function
	
    ''' <summary>
    ''' Prepares savefile for a block insert and reports the outcome in problem: 0 ok, 9 no file to
    ''' save, 10 already exists, 58 copy or directory failure. BlockLib = 2 imports from an external
    ''' file, reset to library mode 1. Any other value just resolves the block path and, for an
    ''' existing block (newblk 0), prepares a header-stripped ~lk copy.
    ''' </summary>
    Public Sub InsertBlockMeth(ByRef BFKill As String, ByRef blockname As String, ByRef savefile As String, ByRef problem As Short, ByRef newblk As Short, ByRef BlockLib As Short)

        Dim k As Single
        Dim blkfileDir, blkfile, str1, str2, str3 As String
        Dim pntm As Short
        Dim avhandle As Integer
        Dim bIsAvf As Boolean
        avhandle = prgGlobals.oHandle(avIndex).Handle
        Call LibGen.mikra(blockname)
        If BlockLib = 2 Then
            BlockLib = 1
            If Not (LibFileIO.IsFile(savefile)) Then
                prgGlobals.oModSxd1(avIndex).GiveMeFile(blockname, blkfile)
            Else
                blkfile = savefile
                ' A source path containing ".AVX" (case-insensitive) sets bIsAvf, which later
                ' forces the embedded-data import.
                If modUpgradeFunctions.InStr(UCase(blkfile), ".AVX") <> 0 Then bIsAvf = True
            End If
            'ckeck if it is double.
            If LibFileIO.FnExist(blkfile) = 1 Then
                blkfile = ""
                problem = 10
                Exit Sub
            Else
                prgGlobals.oModSxd1(avIndex).GiveMeBlock(blockname, savefile)
            End If

            ' The import branch runs only for ".AVX" sources. It loads embedded streams into
            ' memory, writes a stripped copy to the block path, then copies related .BLK files
            ' into the library directory.
            If (LibFileIO.FnExist(savefile) = 1 Or bIsAvf) AndAlso modUpgradeFunctions.InStr(UCase(blkfile), ".AVX") <> 0 Then
                blkfileDir = prgGlobals.oDim(avIndex).sAVFDir() & "0~*.BLK"
                If LibFileIO.FnExist(blkfileDir) = 0 Then
                    problem = 58 'no space in disk.
                    blkfileDir = ""
                    Exit Sub
                End If

                ' Embedded keys are attached to handle avhandle + 1 as one combined entry, because
                ' fIsBlock is True.
                GetExternalData(blkfile, avhandle, True)
                If Not (CopyAndConvertToBlockFile(blkfile, savefile, True)) Then
                    problem = 58 'no space in disk.
                    blkfileDir = ""
                    Exit Sub
                End If

                blkfileDir = prgGlobals.oDim(avIndex).sAVFDir() & "*.BLK"
                If LibFileIO.FnExist(blkfileDir) = 0 Or bIsAvf Then
                    ' The directory listing is written to dirblk.tmp in the work directory, read
                    ' line by line, and then deleted. Only lines containing ".BLK" are used.
                    LibFileIO.DirToFile(blkfileDir, prgGlobals.oDim(avIndex).sWorkDir & "dirblk.tmp") 'Get Directory.
                    PrgRest.OpenForInAsciiFile(prgGlobals.oDim(avIndex).sWorkDir & "dirblk.tmp", pntm)
                    Do While Not EOF(pntm)
                        str1 = LineInput(pntm)
                        str1 = Trim(str1)
                        If Len(str1) <> 0 AndAlso modUpgradeFunctions.InStr(UCase(str1), ".BLK") <> 0 Then
                            str3 = LibFileIO.sTrimExt3(str1)
                            ' The last five characters ("*.BLK") are cut from the search pattern
                            ' to leave its directory prefix, and "<name>.BLK" is appended to form
                            ' the source path. The copy into the library directory happens only
                            ' when FnExist returns 1 for the library path.
                            str2 = prgGlobals.oDim(avIndex).sWorkDir & Mid(blkfileDir, 1, Len(blkfileDir) - 5) & str3 & ".BLK"
                            str1 = prgGlobals.oDim(avIndex).sLibDir & str3 & ".BLK"
                            If LibFileIO.FnExist(str1) = 1 Then LibFileIO.BinCopyFiles(str2, str1)
                        End If
                    Loop
                    LibFileIO.FileClose(pntm)
                    LibFileIO.DeleteFile(prgGlobals.oDim(avIndex).sWorkDir & "dirblk.tmp")
                End If
            End If
            str3 = ""
            str2 = ""
            str1 = ""
            blkfileDir = ""
            ' savefile is resolved again from the block name, so callers always get the block path
            ' and not the source they passed in.
            prgGlobals.oModSxd1(avIndex).GiveMeBlock(blockname, savefile)
            problem = 0 'no problem
        Else
            prgGlobals.oModSxd1(avIndex).GiveMeBlock(blockname, savefile)
            problem = 0 'no problem
            ' For an existing block, any old ~lk copy is deleted first. If the block holds an
            ' embedded header, a stripped copy is written to the ~lk name and returned in
            ' savefile. BlockLibCopyFiles later picks that file up.
            If (newblk = 0) Then
                If savefile <> vbNullString Then
                    blkfile = Mid(savefile, 1, Len(savefile) - 3) & "~lk"
                    LibFileIO.DeleteFile(blkfile)
                End If
                If (GetExternalData(savefile, avhandle, True)) Then
                    If (CopyAndConvertToBlockFile(savefile, blkfile, True)) Then
                        savefile = blkfile
                    End If
                End If
            End If
        End If

        ' When a new block replaces one, files of the block named by the first 8 characters of
        ' BFKill are removed, and BFKill is cleared so this runs once.
        If Len(BFKill) <> 0 And newblk = 1 Then
            str1 = Mid(BFKill, 1, 8)
            Call KillBlockFiles(str1)
            BFKill = vbNullString
        End If

        ' These final checks can override the earlier problem = 0: a new block needs its file to
        ' exist, and an existing block whose file exists reports 10.
        k = LibFileIO.FnExist(savefile)
        If ((k = 0) And newblk = 1) Then
            problem = 9 'no file to save.
            Exit Sub
        End If
        If ((k = 1) And newblk = 0) Then problem = 10 'File already exist.
    End Sub	
	
    ''' <summary>
    ''' Scans sFile for tagged sections ("\BMP", "\WMF", "\COORDINATES", "\KEYS", "\BLOCKS", each
    ''' followed by Chr(1)) and loads their items into the matching memory stores. An item is added
    ''' only when its id is not already stored. It returns True only when "\ENDHEADER" followed by
    ''' Chr(0) is reached.
    ''' </summary>
    Public Function GetExternalData(ByVal sFile As String, ByRef lLastHandle As Integer, ByRef fIsBlock As Boolean) As Boolean
        Dim lLen As Integer
        Dim bData(), bData1(), bItem() As Byte
        Dim sBlockKey As String
        Dim sKeys As String
        GetExternalData = False
        ' A missing file is first rebuilt from the in-memory block store under its block id, so
        ' blocks held only in memory can still be scanned.
        If Not (LibFileIO.IsFile(sFile)) Then
            sBlockKey = prgSxd4.sBlockId(sFile)
            If prgGlobals.oMemBLK(avIndex).ExistData(sBlockKey, lLen) Then
                ReDim bData1(lLen - 1)
                If (prgGlobals.oMemBLK(avIndex).PopData(sBlockKey, bData1)) Then
                    Dim iRetFile As Short
                    iRetFile = FreeFile()
                    FileOpen(iRetFile, sFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                    FilePut(iRetFile, bData1)
                    LibFileIO.FileClose(iRetFile)
                End If
            End If
        End If
        ' A missing or empty file returns False without reading anything.
        If LibFileIO.IsFile(sFile) Then
            lLen = FileLen(sFile)
            If lLen = 0 Then Exit Function
            ReDim bData(19)
            Dim iFile As Short
            iFile = FreeFile()
            FileOpen(iFile, sFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)

            Dim abData() As Byte
            Dim lPos, i, j As Integer
            Dim d As Short   'count of chars.
            Dim ssBuff, sId As String
            Dim k As Short
            Dim m As Integer
            Dim toDelId() As MemField
            ReDim abData(lLen - 1)
            FileGet(iFile, abData)
            ' Each "\" byte with at least 20 bytes after it is a possible tag. Those 20 bytes
            ' become a string, one character per byte, and tags must match at its start.
            For lPos = 0 To lLen - 1
                If abData(lPos) = Asc("\") Then
                    If lPos <= lLen - 20 Then
                        'extract 20 characters and see if it is a data stream.
                        For i = 0 To 19
                            bData(i) = abData(lPos + i)
                        Next i
                        ssBuff = modUpgradeFunctions.StrConv(bData, modUpgradeFunctions.Vb6StrConv.vbUnicode)
                        'bmp
                        sId = "\BMP" & Chr(1)
                        If InStr(ssBuff, sId) = 1 Then
                            'yes it is. re-read as fileobject and empty the file.
                            Seek(iFile, lPos + Len(sId) + 1)
                            FileGet(iFile, i)
                            ' A count larger than the bytes left in the file stops the whole scan,
                            ' so a damaged count cannot force a huge ReDim. The result is then
                            ' False.
                            If Not RecordCountFits(iFile, i, 1, lLen) Then Exit For
                            ReDim toDelId(i)
                            Dim bData2() As Object
                            ReDim bData2(i)
                            For j = 1 To i
                                ' Items use indexes 1..i; index 0 of both arrays stays unused.
                                FileGet(iFile, toDelId(j))
                                FileGetObject(iFile, bData2(j))
                                If Not (prgGlobals.oMemBMP(avIndex).ExistData(toDelId(j).msId, m)) Then 'if bmp is not exists then import it.
                                    bItem = CType(bData2(j), Byte())
                                    prgGlobals.oMemBMP(avIndex).AddData(toDelId(j).msId, bItem)
                                End If
                            Next j
                            ' Seek returns the next 1-based read position. Subtracting 2 makes it
                            ' 0-based and allows for the loop's own increment. Example: Seek 501
                            ' gives lPos 499, so scanning resumes at index 500, right after the
                            ' section.
                            lPos = Seek(iFile) - 2
                        End If
                        'wmf
                        sId = "\WMF" & Chr(1)
                        If InStr(ssBuff, sId) = 1 Then
                            'yes it is. re-read as fileobject and empty the file.
                            Seek(iFile, lPos + Len(sId) + 1)
                            FileGet(iFile, i)
                            If Not RecordCountFits(iFile, i, 1, lLen) Then Exit For
                            ReDim toDelId(i)
                            Dim bData2() As Object
                            ReDim bData2(i)
                            For j = 1 To i
                                FileGet(iFile, toDelId(j))
                                FileGetObject(iFile, bData2(j))
                                If Not (prgGlobals.oMemWMF(avIndex).ExistData(toDelId(j).msId, m)) Then 'if bmp is not exists then import it.
                                    bItem = CType(bData2(j), Byte())
                                    prgGlobals.oMemWMF(avIndex).AddData(toDelId(j).msId, bItem)
                                End If
                            Next j
                            lPos = Seek(iFile) - 2
                        End If
                        'SKARA.
                        sId = "\COORDINATES" & Chr(1)
                        If InStr(ssBuff, sId) = 1 Then
                            'yes it is. re-read as fileobject and empty the file.
                            Seek(iFile, lPos + Len(sId) + 1)
                            FileGet(iFile, i)
                            If Not RecordCountFits(iFile, i, 1, lLen) Then Exit For
                            ReDim toDelId(i)
                            Dim bData2() As Object
                            ReDim bData2(i)
                            For j = 1 To i
                                FileGet(iFile, toDelId(j))
                                FileGetObject(iFile, bData2(j))
                                If Not (prgGlobals.oMemCoordinate(avIndex).ExistData(toDelId(j).msId, m)) Then 'if bmp is not exists then import it.
                                    bItem = CType(bData2(j), Byte())
                                    prgGlobals.oMemCoordinate(avIndex).AddData(toDelId(j).msId, bItem)
                                End If
                            Next j
                            lPos = Seek(iFile) - 2
                        End If
                        'keys. add to handle only, don't add any other info(coordinate stream. bock stream).
                        sId = "\KEYS" & Chr(1)
                        If InStr(ssBuff, sId) = 1 Then
                            'yes it is. re-read as fileobject and empty the file.
                            Seek(iFile, lPos + Len(sId) + 1)
                            FileGet(iFile, i)
                            If i <> 0 Then
                                FileGet(iFile, k) 'number of keys.
                                ' Each record holds k+1 strings, each starting with at least a
                                ' 2-byte length, so a record needs at least (k+1)*2 bytes. For
                                ' example, k = 4 means 10 bytes per record.
                                If Not RecordCountFits(iFile, i, (CLng(k) + 1) * 2, lLen) Then Exit For
                                For j = 1 To i
                                    For m = 0 To k
                                        FileGet(iFile, d)
                                        If d <> 0 Then
                                            sId = Space(d)
                                            FileGet(iFile, sId, , False)
                                            ' In document mode, each key goes to its own handle,
                                            ' lLastHandle + j. In block mode, all keys are joined
                                            ' as Chr(1) & j & "=" & key and stored once under
                                            ' lLastHandle + 1. Zero-length keys are skipped.
                                            If Not (fIsBlock) Then
                                                prgGlobals.oHandle(avIndex).oKeys.PushData(lLastHandle + j, sId)
                                            Else
                                                sKeys = sKeys & Chr(1) & Format(j, "") & "=" & sId
                                            End If
                                        End If
                                    Next m
                                Next j
                                If fIsBlock And sKeys <> vbNullString Then
                                    prgGlobals.oHandle(avIndex).oKeys.PushData(lLastHandle + 1, sKeys)
                                End If
                                ' A KEYS section with a zero count does not move lPos, so scanning
                                ' continues from the tag itself.
                                lPos = Seek(iFile) - 2
                            End If
                        End If
                        'BLOCKS. add to handle only, don't add any other info(coordinate stream. keys stream).
                        sId = "\BLOCKS" & Chr(1)
                        If InStr(ssBuff, sId) = 1 Then
                            'yes it is. re-read as fileobject and empty the file.
                            Seek(iFile, lPos + Len(sId) + 1)
                            FileGet(iFile, i)
                            If Not RecordCountFits(iFile, i, 1, lLen) Then Exit For
                            ReDim toDelId(i)
                            Dim bData2() As Object
                            ReDim bData2(i)
                            For j = 1 To i
                                FileGet(iFile, toDelId(j))
                                FileGetObject(iFile, bData2(j))
                                If Not (prgGlobals.oMemBLK(avIndex).ExistData(toDelId(j).msId, m)) Then 'if bmp is not exists then import it.
                                    bItem = CType(bData2(j), Byte())
                                    prgGlobals.oMemBLK(avIndex).AddData(toDelId(j).msId, bItem)
                                End If
                            Next j
                            lPos = Seek(iFile) - 2
                        End If
                        'now, check if it is the end of file.
                        sId = "\ENDHEADER" & Chr(0)
                        If InStr(ssBuff, sId) = 1 Then
                            GetExternalData = True
                            Exit For
                        End If
                    End If
                End If
            Next lPos
            LibFileIO.FileClose(iFile)
        End If


    End Function
	
    ''' <summary>
    ''' Checks that lCount records of at least lRecordSize bytes fit in the bytes left after the
    ''' current Seek position. Example: lLen 1000 and Seek 901 leave 100 bytes, so at most 100
    ''' one-byte or 10 ten-byte records pass. A negative count or a non-positive size fails.
    ''' </summary>
    Private Function RecordCountFits(ByVal iFile As Short, ByVal lCount As Long, ByVal lRecordSize As Long, ByVal lLen As Integer) As Boolean
        If lCount < 0 OrElse lRecordSize <= 0 Then Return False
        Return lCount <= (CLng(lLen) - Seek(iFile) + 1) \ lRecordSize
    End Function

    Public Sub SaveSxdIcon(ByRef BakRnd As Short, ByRef savef As String, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer)

    End Sub

    ''' <summary>
    ''' Turns the scroll lock off, then runs the Mouseins and ReSetClick routines for the current
    ''' document.
    ''' </summary>
    Public Sub ScrollOff()
        Dim zero As Short
        zero = 0
        prgNew1.SetScrollLock(zero)
        prgGlobals.oModLB1(avIndex).Mouseins()
        prgGlobals.oModSxd(avIndex).ReSetClick()
    End Sub
End Class

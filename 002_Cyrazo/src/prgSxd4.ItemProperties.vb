' Reads and writes the packed string records that carry a drawing item's extra data: layer status
' words, tag keys and file paths for blocks, metafiles, bitmaps and animations, a version number,
' a property list, arc geometry and fill shapes. Shape points are written by ShapeDataString as
' bounds, a 27-byte header, an optional pattern, planar X, Y and Z blocks and a two-byte end mark.
' GetShapeDataFromStr strips a 31-byte trailer from such a record and passes the rest to
' GetShapeData, which rebuilds the arrays. GetArcProp/SetArcProp and GetShapeProp/SetShapeProp are
' mirror pairs that flatten geometry into one 1-based Single array and rebuild it from that array.
Partial Module prgSxd4

    ''' <summary>
    ''' Finds the "\LAYERSSTATUS " tag, reads a two-byte length after it, then decodes that many
    ''' bytes as two-byte words into iStatusLayers. Returns True only when at least one word was
    ''' decoded; an empty input, a missing tag or a non-positive length leave iStatusLayers
    ''' untouched and return False.
    ''' </summary>
    Function GiveMeFileLayersStatus(ByVal vav As String, ByRef iStatusLayers() As Short) As Boolean
        Dim sString As String
        Dim myKey As String
        Dim iBufferLen As Short
        Dim iStart As Integer
        Dim i As Integer

        If Len(vav) = 0 Then
            Exit Function
        Else
            myKey = "\LAYERSSTATUS "
            iStart = modUpgradeFunctions.InStr(vav, myKey)
            If iStart = 0 Then
                Exit Function
            Else
                ' The length counts bytes, not entries, and sits directly after the tag text; the
                ' data starts two characters later.
                iBufferLen = cvi(Mid(vav, iStart + Len(myKey), 2))
                If iBufferLen > 0 Then
                    sString = Mid(vav, iStart + Len(myKey) + 2, iBufferLen)
                    ' Bytes become entries: a length of 6 gives 3 words. A length of 1 gives 0
                    ' entries, so the array is sized to nothing and the guard below returns False.
                    i = iBufferLen / 2
                    ReDim iStatusLayers(i - 1)
                    ' Entry k is read from characters 2k+1 and 2k+2 of the data, so entry 0 uses
                    ' characters 1–2.
                    If i <> 0 Then
                        For iStart = 0 To i - 1
                            iStatusLayers(iStart) = cvi(Mid(sString, 2 * (iStart + 1) - 1, 2))
                        Next
                        GiveMeFileLayersStatus = True
                    End If
                End If
            End If
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Returns the .WMF path for a metafile inside the document's block directory, or an empty
    ''' result when no name is given.
    ''' </summary>
    Function sWMFfileAVF(ByRef sMetaFile As String, ByRef mIndex As Integer) As String
        Dim sDir As String
        If Len(sMetaFile) = 0 Then
            Exit Function
        End If
        ' The directory is created before its path is asked for, so the returned path points into
        ' a folder that exists.
        Call oModSxd1(mIndex).MakeBlockDirectory()
        Call oModSxd1(mIndex).BlockDir(sDir)
        sWMFfileAVF = sDir & _
            LibFileIO.sTrimFileName(sMetaFile) & _
            ".WMF"
    End Function
    ''' <summary>
    ''' Same as sWMFfileAVF but with a .BMP extension; both use the same block directory, so the two
    ''' files of one item sit side by side.
    ''' </summary>
    Function sBMPfileAVF(ByRef sMetaFile As String, ByRef mIndex As Integer) As String
        Dim sDir As String
        If Len(sMetaFile) = 0 Then
            Exit Function
        End If
        Call oModSxd1(mIndex).MakeBlockDirectory()
        Call oModSxd1(mIndex).BlockDir(sDir)
        sBMPfileAVF = sDir & _
            LibFileIO.sTrimFileName(sMetaFile) & _
            ".BMP"
    End Function
    ''' <summary>
    ''' Builds an upper-case lookup key from the trimmed file name, e.g. a trimmed name "door" gives
    ''' "[BLK][DOOR]". Blank input or a name that trims to nothing gives an empty key. sWMFId and
    ''' sBMPId follow the same pattern with their own prefix.
    ''' </summary>
    Function sBlockId(ByVal sFile As String) As String
        Dim sBlock As String
        If Len(Trim(sFile)) = 0 Then Exit Function
        sBlock = UCase(LibFileIO.sTrimFileName(sFile))
        If Len(sBlock) = 0 Then
            Exit Function
        End If
        sBlockId = "[BLK]" & "[" & sBlock & "]"
    End Function
    Function sWMFId(ByVal sFile As String) As String
        Dim sBlock As String
        If Len(Trim(sFile)) = 0 Then Exit Function
        sBlock = UCase(LibFileIO.sTrimFileName(sFile))
        If Len(sBlock) = 0 Then
            Exit Function
        End If
        sWMFId = "[WMF]" & "[" & sBlock & "]"
    End Function
    Function sBMPId(ByVal sFile As String) As String
        Dim sBlock As String
        If Len(Trim(sFile)) = 0 Then Exit Function
        sBlock = UCase(LibFileIO.sTrimFileName(sFile))
        If Len(sBlock) = 0 Then
            Exit Function
        End If
        sBMPId = "[BMP]" & "[" & sBlock & "]"
    End Function
    ''' <summary>
    ''' Unlike the file keys, the animation name is used exactly as given: not trimmed and not
    ''' upper-cased, so keys differing only in case stay distinct.
    ''' </summary>
    Function sAnimId(ByVal sAnim As String) As String
        If Len(sAnim) = 0 Then Exit Function
        sAnimId = "[AAF]" & "[" & sAnim & "]"
    End Function
    ''' <summary>
    ''' Returns a fixed three-character marker: one NUL followed by two characters of code 255.
    ''' </summary>
    Function GetAllSp() As String
        GetAllSp = LibMath.Chr(0) & Chr(255) & Chr(255)
    End Function
    ''' <summary>
    ''' Reads the number after "AVX v." up to the next space, e.g. "AVX v.2.5 rest" gives 2.5.
    ''' Returns 0 when the tag is missing or no space follows it.
    ''' </summary>
    Function sxdVer(ByRef vav As String) As Single

        Dim iStart As Single
        Dim sBlock As String
        Dim ChrPos As Single
        Dim iBufferLen As Short
        Dim sVer As String


        sBlock = UCase("AVX") & " " & "v."
        iStart = modUpgradeFunctions.InStr(vav, sBlock)
        If iStart = 0 Then Exit Function
        ChrPos = modUpgradeFunctions.InStr(iStart + Len(sBlock), vav, " ")
        If ChrPos = 0 Then Exit Function
        sVer = Mid(vav, iStart + Len(sBlock), ChrPos - iStart - Len(sBlock))
        sxdVer = Val(sVer)
    End Function
    ''' <summary>
    ''' Predicts the byte size SetProperties writes for the list: each property costs its length
    ''' plus 3 (one "*" and a two-byte length word), so "ab" and "xyz" give 5 + 6 = 11. The two-byte
    ''' terminator is not counted, and the result is 0 when properties are switched off.
    ''' </summary>
    Function PropLen(ByRef sProperties() As String, ByRef myIndex As Integer) As Short
        Dim j As Short
        Dim tLen As Short
        Dim i As Short
        With oDim(myIndex)
            If .Properties_On Then
                tLen = 0
                For i = 1 To LibGen.UboundStrX(sProperties)
                    tLen = tLen + Len(sProperties(i)) + 3
                Next i
                PropLen = tLen
            End If
        End With
    End Function
    ''' <summary>
    ''' Appends the property list to sObjStr as "*", the text and a two-byte length word per entry,
    ''' then a two-byte NUL terminator. An empty list, or any property that would push sObjStr past
    ''' 16000 characters, writes only the terminator, so the record stays readable. Nothing is
    ''' written when properties are off.
    ''' </summary>
    Sub SetProperties(ByRef sObjStr As cAddString, ByRef sProperties() As String, ByRef myIndex As Integer)
        '>> do not put a beginning and end string to this function but bottom
        Dim MyCdim As cAddString
        Dim i As Short
        Dim iMyLen As Short
        Dim iPropCnt As Short

        With oDim(myIndex)
            If .Properties_On Then
                iPropCnt = LibGen.UboundStrX(sProperties)
                If iPropCnt = 0 Then
                    ' don't add empty properties
                    Call sObjStr.AddString(New String(Chr(0), 2))
                    Exit Sub
                End If
                System.Diagnostics.Debug.Print(CStr(iPropCnt))
                MyCdim = New cAddString
                For i = 1 To iPropCnt
                    ' The limit is tested against sObjStr's current length plus this single
                    ' property, not against the entries gathered so far in MyCdim.
                    If Len(sProperties(i)) + sObjStr.Length <= 16000 Then
                        ' The stored length is the text length plus one, e.g. "abc" is written as
                        ' "*abc" followed by the word 4.
                        iMyLen = LibMath.Fni(Len(sProperties(i))) + 1
                        Call MyCdim.Add4Strings("*", sProperties(i), Mki(iMyLen), MyCdim.EndAdd)
                    Else
                        Call MyCdim.Terminate()
                        MyCdim = Nothing
                        Call sObjStr.AddString(New String(Chr(0), 2))
                        Exit Sub
                    End If
                Next i
                ' The two NULs close the list; they are also what the empty and overflow paths
                ' write, so a reader sees the same end mark in every case.
                Call MyCdim.Add2Strings(New String(Chr(0), 2), MyCdim.EndAdd)
                Call sObjStr.AddString(MyCdim.EndAdd)
                Call MyCdim.Terminate()
                MyCdim = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Flattens arc data into xyzAns(1..27), leaving slot 0 unused: 1–6 from xyz1, 7–9 centre,
    ''' 10–12 xyzR, 13–15 xyzE1, 16–18 xyzE2 and 19–27 the 3×3 matrix row by row. SetArcProp reads
    ''' the same layout back, so the two must change together.
    ''' </summary>
    Sub GetArcProp(ByRef xyzC() As Single, ByRef xyzR() As Single, ByRef xyzE1() As Single, ByRef xyzE2() As Single, ByRef xyz1() As Single, ByRef mat2d(,) As Single, ByRef xyzAns() As Single)
        ' <<<<

        Dim i As Short
        Dim iSize As Short
        Dim iStart As Short
        Dim iOffset As Short
        ' Resizing here discards any previous content; the caller's array is replaced by a fresh
        ' 28-element one.
        ReDim xyzAns(27)
        iStart = 1
        iSize = 6
        iOffset = 0


        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzAns(i) = xyz1(iOffset)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0


        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzAns(i) = xyzC(iOffset)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0


        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzAns(i) = xyzR(iOffset)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0


        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzAns(i) = xyzE1(iOffset)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0


        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzAns(i) = xyzE2(iOffset)
        Next
        iStart = iStart + iSize


        ' The matrix is stored row-major starting at index 19, so mat2d(2,1) lands at 22 and
        ' mat2d(3,3) at 27.
        xyzAns(iStart) = mat2d(1, 1)
        xyzAns(iStart + 1) = mat2d(1, 2)
        xyzAns(iStart + 2) = mat2d(1, 3)
        xyzAns(iStart + 3) = mat2d(2, 1)
        xyzAns(iStart + 4) = mat2d(2, 2)
        xyzAns(iStart + 5) = mat2d(2, 3)
        xyzAns(iStart + 6) = mat2d(3, 1)
        xyzAns(iStart + 7) = mat2d(3, 2)
        xyzAns(iStart + 8) = mat2d(3, 3)
    End Sub
    ''' <summary>
    ''' Reverse of GetArcProp: xyzAns must already hold at least indices 1–27, and every target
    ''' array must already be sized, because nothing here resizes them.
    ''' </summary>
    Sub SetArcProp(ByRef xyzAns() As Single, ByRef xyzC() As Single, ByRef xyzR() As Single, ByRef xyzE1() As Single, ByRef xyzE2() As Single, ByRef xyz1() As Single, ByRef mat2d(,) As Single)
        '<<<
        ' from properties set to attributes
        ' don t put a redim on the xyzAns() array, Resizing is done before inserting
        Dim i As Short
        Dim iSize As Short
        Dim iStart As Short
        Dim iOffset As Short

        ' xyz1
        iStart = 1
        iSize = 6
        iOffset = 0

        ' The first six values go to xyz1(1..6); iStart ends at 7, where the centre block begins.
        For i = 1 To 6

            iOffset = iOffset + 1
            xyz1(iOffset) = xyzAns(iStart)
            iStart = iStart + 1
        Next
        iSize = 3

        iOffset = 0

        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzC(iOffset) = xyzAns(i)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0

        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzR(iOffset) = xyzAns(i)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0

        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzE1(iOffset) = xyzAns(i)
        Next
        iStart = iStart + iSize
        iSize = 3

        iOffset = 0

        For i = iStart To (iStart + iSize) - 1
            iOffset = iOffset + 1
            xyzE2(iOffset) = xyzAns(i)
        Next
        iStart = iStart + iSize


        ' After the four three-value blocks iStart is 19, the first matrix slot written by
        ' GetArcProp.
        mat2d(1, 1) = xyzAns(iStart)
        mat2d(1, 2) = xyzAns(iStart + 1)
        mat2d(1, 3) = xyzAns(iStart + 2)
        mat2d(2, 1) = xyzAns(iStart + 3)
        mat2d(2, 2) = xyzAns(iStart + 4)
        mat2d(2, 3) = xyzAns(iStart + 5)
        mat2d(3, 1) = xyzAns(iStart + 6)
        mat2d(3, 2) = xyzAns(iStart + 7)
        mat2d(3, 3) = xyzAns(iStart + 8)

    End Sub
    ''' <summary>
    ''' Interleaves the points as x, y, z triples from index 1, e.g. two points give xyzAns(1..6) =
    ''' x1, y1, z1, x2, y2, z2. A count of 0 leaves a single-slot array and returns False, which
    ''' SetShapeProp treats as empty.
    ''' </summary>
    Function GetShapeProp(ByRef iShapeCnt As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef xyzAns() As Single) As Boolean
        ' get the shape properties
        Dim i As Short
        Dim iStart As Integer
        If iShapeCnt = 0 Then
            ReDim xyzAns(0)
        Else
            ' Upper bound 3·count keeps index 0 unused, matching the 1-based point arrays.
            ReDim xyzAns(LibMath.Fnr(iShapeCnt) * 3)

            iStart = 0
            For i = 1 To iShapeCnt
                iStart = iStart + 1
                xyzAns(iStart) = ShapeX(i)
                iStart = iStart + 1
                xyzAns(iStart) = ShapeY(i)
                iStart = iStart + 1
                xyzAns(iStart) = ShapeZ(i)
            Next
            GetShapeProp = True
        End If
    End Function
    ''' <summary>
    ''' Packs each 2D vertex with FnMks2 into VertexSel. The count is taken by value, so trimming it
    ''' here does not change the caller's count; a count of 0 or less leaves VertexSel empty, and
    ''' the function always returns True.
    ''' </summary>
    Function CreateShapeVertexSel(ByRef VertexSel As String, ByVal iShapeCnt As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeT As CyrazoFill_t) As Boolean
        '<<<

        Dim i As Short

        VertexSel = Nothing
        ' For type 7 the loop stops one point early, so the repeated closing point is not packed
        ' twice.
        If ShapeT.iType = 7 Then
            iShapeCnt = iShapeCnt - 1
        End If
        ' I need to remove the first point ,because the first last point is the same
        If ShapeT.iType = 9 Then iShapeCnt = iShapeCnt - 2
        ' anti for x,five point ,two special vertices for my purposes. checks in ready command

        If (iShapeCnt > 1200) Then iShapeCnt = 1200
        ' At most 1200 vertices are packed; points beyond that are ignored without notice.
        For i = 1 To iShapeCnt
            VertexSel = VertexSel & LibMath.FnMks2(ShapeX(i), ShapeY(i))
        Next
        CreateShapeVertexSel = True
    End Function

    ''' <summary>
    ''' Reverse of GetShapeProp: the point count is the upper bound of xyzAns divided by 3, e.g. 6
    ''' gives two points. It also returns the bounding box of the rebuilt points through the
    ''' optional min/max arguments.
    ''' </summary>
    Function SetShapeProp(ByRef iShapeCnt As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef xyzAns() As Single, ByRef myIndex As Integer, Optional ByRef dminx As Single = 0, Optional ByRef dminy As Single = 0, Optional ByRef dminz As Single = 0, Optional ByRef dmaxx As Single = 0, Optional ByRef dmaxy As Single = 0, Optional ByRef dmaxz As Single = 0) As Boolean
        Dim i As Short
        Dim iStart As Integer
        Dim sngHalf As Single

        ' An upper bound of 0 is the empty form GetShapeProp produces; the shape arrays and bounds
        ' are left untouched and False is returned.
        If LibGen.UboundSngX(xyzAns) = 0 Then Exit Function

        sngHalf = LibGen.UboundSngX(xyzAns) / 3
        iShapeCnt = LibMath.Fni(sngHalf)
        ReDim ShapeX(sngHalf), ShapeY(sngHalf), ShapeZ(sngHalf)
        iStart = 0

        For i = 1 To iShapeCnt
            iStart = iStart + 1
            ShapeX(i) = xyzAns(iStart)
            iStart = iStart + 1
            ShapeY(i) = xyzAns(iStart)
            iStart = iStart + 1
            ShapeZ(i) = xyzAns(iStart)
            ' The bounds start from the first point, so FindMaxMin compares against real data
            ' instead of the zero defaults.
            If i = 1 Then
                dminx = ShapeX(1)
                dmaxx = ShapeX(1)
                dminy = ShapeY(1)
                dmaxy = ShapeY(1)
                dminz = ShapeZ(1)
                dmaxz = ShapeZ(1)
            End If
            Call PrgRest.FindMaxMin(ShapeX(i), dmaxx, dminx)
            Call PrgRest.FindMaxMin(ShapeY(i), dmaxy, dminy)
            Call PrgRest.FindMaxMin(ShapeZ(i), dmaxz, dminz)

        Next
        SetShapeProp = True
    End Function


    ''' <summary>
    ''' Splits a record into shape data followed by a 31-byte trailer and decodes both. Trailer
    ''' offsets from its start: x1, y1, x2, y2 as four-byte Singles at 0–15, fill colour at 16,
    ''' border colour at 18, border width (four bytes) at 20, border style at 24, selection byte at
    ''' 26 and DrawHandle (four bytes) at 27. Returns GetShapeData's point count.
    ''' </summary>
    Function GetShapeDataFromStr(ByRef sStr As String, ByRef ShapeT As CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef iClr As Short, ByRef iBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ShapeType As CyrazoShapeType, ByRef fIsSel As Boolean, ByRef DrawHandle As Integer) As Integer
        ' do not put record separators <<<
        Dim Temp() As Short
        Dim lLen As Integer
        Dim ShpLen As Single
        Dim lPos1 As Single
        Dim lPos2 As Single
        Dim iStart As Short
        Const NUMHEADER As Short = 31
        ' A record no longer than the trailer has no shape part; 0 is returned and every output is
        ' left unchanged.
        If Len(sStr) <= NUMHEADER Then
            Exit Function
        End If
        lPos1 = 1
        ' The shape body is copied into a Short array; for a 131-character record, 100 bytes go
        ' into Temp(0..51), where the extra slots leave room for an odd byte count.
        lPos2 = Len(sStr) - NUMHEADER
        ReDim Temp(Conversion.Int(lPos2 / 2) + 1)
        Call LibMemory.StoArrString(Temp, lPos1, lPos2, sStr)
        iStart = 0
        GetShapeDataFromStr = GetShapeData(Temp, iStart, ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType)
        ' The trailer starts right after the body, at character 101 in the 131-character example.
        iStart = Len(sStr) - NUMHEADER + 1

        x1 = LibMath.cvs(Mid(sStr, iStart, 4))
        y1 = LibMath.cvs(Mid(sStr, iStart + 4, 4))
        x2 = LibMath.cvs(Mid(sStr, iStart + 8, 4))
        y2 = LibMath.cvs(Mid(sStr, iStart + 12, 4))

        iClr = LibMath.cvi(Mid(sStr, iStart + 16, 2))
        iBrdClr = LibMath.cvi(Mid(sStr, iStart + 18, 2))
        lBrdWidth = LibMath.cvl(Mid(sStr, iStart + 20, 4))
        shBrdStyle = LibMath.cvi(Mid(sStr, iStart + 24, 2))
        ' Only a byte of exactly 1 marks the item as selected; any other value clears the flag.
        If LibMath.Asc(Mid(sStr, iStart + 26, 1)) = 1 Then
            fIsSel = True
        Else
            fIsSel = False
        End If
        ' The last four bytes of the trailer hold the handle, so the trailer ends exactly at the
        ' end of the record.
        DrawHandle = LibMath.cvl(Mid(sStr, iStart + 27, 4))
        Erase Temp
    End Function
    ''' <summary>
    ''' Copies NBytes raw bytes from Source at element sOffset into Dest at element dOffset; the
    ''' caller must make sure both ranges lie inside their arrays. Returns False without copying
    ''' when NBytes is 0 or negative.
    ''' </summary>
    Function MoveBytesX(ByRef NBytes As Integer, ByVal Source() As Short, ByVal sOffset As Integer, ByVal Dest() As Single, ByVal dOffset As Integer) As Boolean

        ' why this stupid function? Because I take my hair out because
        ' my stupidness. I use an smaller destination array for memory
        ' reasons.

        Dim lsAddr As Integer
        If NBytes <= 0 Then Exit Function
        lsAddr = modUpgradeFunctions.VarPtr(Source, sOffset)
        Call modUpgradeFunctions.CopyMemory(modUpgradeFunctions.VarPtr(Dest, dOffset), lsAddr, NBytes)

        MoveBytesX = True
    End Function
    ''' <summary>
    ''' Decodes one shape starting at byte shpos of Temp: it skips a 24-byte lead-in, reads the
    ''' 27-byte header and optional pattern, then copies three planar blocks of four-byte Singles
    ''' into ShapeX, ShapeY and ShapeZ from index 1. Returns the point count, or 0 when any size
    ''' check fails.
    ''' </summary>
    Function GetShapeData(ByRef Temp() As Short, ByRef shpos As Short, ByRef ShapeT As CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeType As CyrazoShapeType) As Integer

        Dim iEnd As Short
        Dim iType As Short
        Dim pTemp As Short
        Dim iIncrement As Short
        Dim lTemp As Integer
        Dim lResType As Integer
        Dim iTempSegment As Short
        Dim pTempOffset As Short
        Dim pShpSegment As Short
        Dim pShpOffset As Short
        Dim sPattern As String
        Dim pPattMem As Short
        Dim pPattSeg As Short
        Dim pAddrSeg As Short
        Dim pAddrPtr As Short
        Dim lResX As Short
        Dim iPat As Short

        Dim pUser1Seg As Short
        Dim pUser1Ptr As Short

        Dim lResLen As Integer
        Dim lAvail As Long

        ' Temp's capacity in bytes; every later range is checked against it before any copy
        ' happens.
        lAvail = (CLng(UBound(Temp)) + 1) * 2

        ' dynamic data are packed in the BlockExtra area
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), pUser1Seg, pUser1Ptr)

        ' add the length of other fields before my entity
        iIncrement = 12
        ' Advancing twice by 12 skips 24 bytes, which matches the six-value bounds prefix that
        ' ShapeDataString puts in front of the header.
        pTemp = shpos
        Call LibApi.IncInteger(pTemp, iIncrement)
        Call LibApi.IncInteger(pTemp, iIncrement)

        ' The whole 27-byte header must fit in Temp before any field is read from it.
        If pTemp < 0 Or CLng(pTemp) + 27 > lAvail Then Exit Function

        Call LibMemory.AddToOffset(pUser1Seg, pUser1Ptr, pTemp, iTempSegment, pTempOffset)

        '<<<
        Call LibMemory.ByteGetMidArr(iTempSegment, pTempOffset, 1, iType)
        ' Header fields by offset: type byte at 1, fore and back colours at 2 and 4, hatch index
        ' at 6, z-order at 10, flags at 14, shape type at 18, point count at 22, pattern length at
        ' 26, pattern text from 27.
        ShapeT.iType = iType
        Call LibMemory.WordGetMidArr(iTempSegment, pTempOffset, 2, iType)
        ShapeT.iInForeColor = iType
        Call LibMemory.WordGetMidArr(iTempSegment, pTempOffset, 4, iType)
        ShapeT.iInBackColor = iType
        Call LibMemory.DWordGetMidArr(iTempSegment, pTempOffset, 6, lTemp)
        ShapeT.lHatchIndex = lTemp
        Call LibMemory.DWordGetMidArr(iTempSegment, pTempOffset, 10, lTemp)
        ShapeT.zOrder = lTemp
        Call LibMemory.DWordGetMidArr(iTempSegment, pTempOffset, 14, lTemp)
        ShapeT.lFlags = lTemp
        Call LibMemory.DWordGetMidArr(iTempSegment, pTempOffset, 18, lResType)
        ShapeType = lResType
        Call LibMemory.DWordGetMidArr(iTempSegment, pTempOffset, 22, lResLen)
        Call LibMemory.WordGetMidArr(iTempSegment, pTempOffset, 26, iPat)
        ' Negative counts would produce negative copy sizes, so they end the decode.
        If iPat < 0 Or lResLen < 0 Then Exit Function
        ' Each axis block is copied with a Short byte count, so a point count above 8191 (over
        ' 32767 bytes per axis) is refused.
        If CLng(lResLen) * 4 > Short.MaxValue Then Exit Function
        If CLng(pTemp) + 27 + iPat + CLng(lResLen) * 12 > Short.MaxValue Then Exit Function
        ' The end of the data, including the two-byte end mark, must fit in Temp; e.g. 100 points
        ' and no pattern need 24 + 27 + 1200 + 2 bytes from shpos 0.
        If CLng(pTemp) + 27 + iPat + CLng(lResLen) * 12 + 2 > lAvail Then Exit Function
        If iPat = 0 Then
            ShapeT.sPattern = Nothing
        Else
            sPattern = Space(iPat)
            Call LibMemory.SegOffStr(sPattern, pAddrSeg, pAddrPtr)
            Call LibMemory.AddToOffset(iTempSegment, pTempOffset, 26 + 1, pPattSeg, pPattMem)
            Call LibMemory.MoveBytesToString(iPat, pPattSeg, pPattMem, sPattern)
            ShapeT.sPattern = sPattern

        End If
        ' The arrays are resized before their addresses are taken below, so the copies target the
        ' new storage.
        ReDim ShapeX(lResLen), ShapeY(lResLen), ShapeZ(lResLen)

        ' Bytes per axis block, four per Single: 100 points give 400 bytes.
        lResX = LibMath.Fni(lResLen * 4.0F)
        ' X data begins after the header and pattern; each following block starts lResX bytes
        ' further on.
        Call LibMemory.ptr86(pShpSegment, pShpOffset, modUpgradeFunctions.VarPtr(ShapeX, 1))
        pTemp = LibMath.Fni(LibMath.Fnr(pTemp) + 27 + iPat)
        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), pUser1Seg, pUser1Ptr)
        Call LibMemory.AddToOffset(pUser1Seg, pUser1Ptr, pTemp, iTempSegment, pTempOffset)
        Call LibMemory.MoveBytes(lResX, iTempSegment, pTempOffset, pShpSegment, pShpOffset, 0)
        Call LibMemory.ptr86(pShpSegment, pShpOffset, modUpgradeFunctions.VarPtr(ShapeY, 1))

        pTemp = LibMath.Fni(LibMath.Fnr(pTemp) + LibMath.Fnr(lResX))

        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), pUser1Seg, pUser1Ptr)
        Call LibMemory.AddToOffset(pUser1Seg, pUser1Ptr, pTemp, iTempSegment, pTempOffset)
        Call LibMemory.MoveBytes(lResX, iTempSegment, pTempOffset, pShpSegment, pShpOffset, 0)

        Call LibMemory.ptr86(pShpSegment, pShpOffset, modUpgradeFunctions.VarPtr(ShapeZ, 1))

        pTemp = LibMath.Fni(LibMath.Fnr(pTemp) + LibMath.Fnr(lResX))

        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), pUser1Seg, pUser1Ptr)
        Call LibMemory.AddToOffset(pUser1Seg, pUser1Ptr, pTemp, iTempSegment, pTempOffset)
        Call LibMemory.MoveBytes(lResX, iTempSegment, pTempOffset, pShpSegment, pShpOffset, 0)

        pTemp = LibMath.Fni(LibMath.Fnr(pTemp) + LibMath.Fnr(lResX))

        Call LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(Temp, 0), pUser1Seg, pUser1Ptr)
        Call LibMemory.AddToOffset(pUser1Seg, pUser1Ptr, pTemp, iTempSegment, pTempOffset)
        Call LibMemory.SegOffInt(iEnd, pShpSegment, pShpOffset)
        Call LibMemory.MoveBytes(2, iTempSegment, pTempOffset, pShpSegment, pShpOffset, 0)
        ' The two bytes read into iEnd are the end mark ShapeDataString appends; only the point
        ' count is returned.
        GetShapeData = lResLen
    End Function
    ''' <summary>
    ''' Encodes a shape as bounds (FnMks6 of min x, y, z then max x, y, z), a 27-byte header, the
    ''' pattern, planar X, Y and Z blocks and two NUL bytes, the layout GetShapeData reads. Returns
    ''' an empty result when ShapeX has no points.
    ''' </summary>
    Function ShapeDataString(ByRef ShapeT As CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeType As CyrazoShapeType) As String
        '<<<
        Dim sStr As String
        Dim sTmp As String
        Dim iType As Short
        Dim iSegm As Short
        Dim iOfst As Short
        Dim i As Integer
        Dim iLen As Integer
        Dim iTempSegment As Short
        Dim pTempOffset As Short
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single
        Dim zMin As Single
        Dim zMax As Single

        Dim iZemlLen As Short

        iLen = LibGen.UboundSngX(ShapeX)

        If iLen >= 1 Then
            ' shape info, it is different because it starts with an beginning sp char
            iType = ShapeT.iType
            ' The type is written as a single character, so values above 255 are stored as 0.
            If iType > 255 Then
                iType = 0
            End If

            Dim MyShpd As New cAddString
            Call MyShpd.AddString(Chr(iType))
            Call MyShpd.AddString(Mki(ShapeT.iInForeColor))
            Call MyShpd.AddString(Mki(ShapeT.iInBackColor))
            Call MyShpd.AddString(Mkl(ShapeT.lHatchIndex))
            Call MyShpd.AddString(Mkl(ShapeT.zOrder))
            Call MyShpd.AddString(Mkl(ShapeT.lFlags))
            Call MyShpd.AddString(Mkl(CType(ShapeType, Integer)))
            ' The full point count is stored even for type 7, although the bounds below skip its
            ' last point.
            Call MyShpd.AddString(Mkl(iLen))
            '<<<
            Call MyShpd.AddString(Mki(Len(ShapeT.sPattern)))

            ' The pattern length is always written, so a reader can tell an empty pattern (length
            ' 0) from a present one.
            If Len(ShapeT.sPattern) Then
                Call MyShpd.AddString(ShapeT.sPattern)
            End If
            ' simply append the shape data, the encode filter will take care of the rest
            Call LibMemory.ptr86(iSegm, iOfst, modUpgradeFunctions.VarPtr(ShapeX, 1))

            ' Bytes per axis block, four per Single; GetShapeData rejects counts whose block
            ' exceeds Short.MaxValue bytes, so more than 8191 points cannot be read back.
            iZemlLen = LibMath.Fni(iLen * 4.0F)

            sTmp = Space(LibMath.Fnr(iZemlLen))
            Call LibMemory.SegOffStr(sTmp, iTempSegment, pTempOffset)

            Call LibMemory.MoveBytesToString(iZemlLen, iSegm, iOfst, sTmp)

            Call MyShpd.AddString(sTmp)
            sTmp = Space(LibMath.Fnr(iZemlLen))

            Call LibMemory.ptr86(iSegm, iOfst, modUpgradeFunctions.VarPtr(ShapeY, 1))
            Call LibMemory.SegOffStr(sTmp, iTempSegment, pTempOffset)

            Call LibMemory.MoveBytesToString(iZemlLen, iSegm, iOfst, sTmp)

            Call MyShpd.AddString(sTmp)

            sTmp = Space(LibMath.Fnr(iZemlLen))

            Call LibMemory.ptr86(iSegm, iOfst, modUpgradeFunctions.VarPtr(ShapeZ, 1))

            Call LibMemory.SegOffStr(sTmp, iTempSegment, pTempOffset)

            Call LibMemory.MoveBytesToString(iZemlLen, iSegm, iOfst, sTmp)
            Call MyShpd.AddString(sTmp)

            sStr = MyShpd.EndAdd()
            Call MyShpd.Terminate()
            MyShpd = Nothing

            ' Type 7 repeats its first point at the end, so that duplicate is left out of the
            ' bounds; a type 7 shape of one point keeps all bounds at 0.
            If ShapeT.iType = 7 Then
                iLen = iLen - 1
            End If

            If iLen >= 1 Then
                xMin = ShapeX(1)
                xMax = ShapeX(1)
                yMin = ShapeY(1)
                yMax = ShapeY(1)
                zMin = ShapeZ(1)
                zMax = ShapeZ(1)
                For i = 1 To iLen
                    Call PrgRest.FindMaxMin(ShapeX(i), xMax, xMin)
                    Call PrgRest.FindMaxMin(ShapeY(i), yMax, yMin)
                    Call PrgRest.FindMaxMin(ShapeZ(i), zMax, zMin)
                Next

            End If

            sTmp = LibMath.FnMks6(xMin, yMin, zMin, xMax, yMax, zMax)
            ' Three points with no pattern give 24 + 27 + 36 + 2 = 89 bytes.
            sStr = sTmp & sStr & New String(Chr(0), 2)
            ShapeDataString = sStr
            sStr = Nothing
            sTmp = Nothing

        End If
    End Function
    ''' <summary>
    ''' Scales DocumentFontSize by how much mat2d stretches the segment from (0,0) to (1,1): if that
    ''' transformed segment is twice as long, a size of 10 becomes 20. Nothing changes when the
    ''' document text size is fixed.
    ''' </summary>
    Sub FixDocumentFontSize(ByRef mat2d(,) As Single, ByRef DocumentFontSize As Single, ByRef mIndex As Integer)
        ' mindex,optional
        '<<<
        Dim DeltaAng As Single
        Dim sn As Single
        Dim cs As Single

        Dim dx As Single
        Dim dy As Single
        Dim DrawingScale As Single
        Dim xxt As Single
        Dim yyt As Single
        Dim dxA As Single
        Dim dyA As Single
        If oProp(mIndex).FixedDocumentTextSizeOn = False Then

            ' dx and dy are left at 0, so the reference segment runs from the origin to (1,1).
            xxt = 1
            yyt = 1
            Call oMath(mIndex).Distance(dx, dy, xxt, yyt, dxA)

            ' A zero reference length would divide by zero in the ratio below.
            If dxA = 0 Then Exit Sub
            Call oMath(mIndex).Transform2xy(dx, dy, mat2d)
            Call oMath(mIndex).Transform2xy(xxt, yyt, mat2d)

            Call oMath(mIndex).Distance(dx, dy, xxt, yyt, DrawingScale)
            DocumentFontSize = DocumentFontSize * (DrawingScale / dxA)
        End If
    End Sub
    ''' <summary>
    ''' Derives matNew2d from mat2d for an axis-aligned transform (off-diagonal terms reported zero
    ''' by Fnzero) and updates DocumentBoxPageWidth and fDocumentBorderChanged through
    ''' GetNewDocumentBoxPageWidth. dx and dy stay 1 unless the first block runs, so the later 1/dx
    ''' and 1/dy steps then set the scale to 1.
    ''' </summary>
    Sub FixDocumentTranformationMatrix(ByRef mat2d(,) As Single, ByRef matNew2d(,) As Single, ByRef DocumentBoxPageWidth As Single, ByRef fDocumentBorderChanged As Boolean, ByRef mIndex As Integer)
        ' mindex,optional
        '<<<
        Dim iMyMat1(3, 3) As Single
        Dim KO As Short
        Dim DeltaAng As Single
        Dim sn As Single
        Dim cs As Single

        Dim dx As Single
        Dim dy As Single

        Dim xxt As Single
        Dim yyt As Single
        Dim dxA As Single
        Dim dyA As Single
        Dim xxta As Single
        Dim yyta As Single

        matNew2d = mat2d
        dx = 1
        dy = 1
        ' Runs only when there is no shear and at least one diagonal scale differs from 1: it
        ' builds an inverse-scale matrix about the translation, multiplies it with mat2d and keeps
        ' its diagonal as dx and dy.
        If ((mat2d(1, 1) = 1) = False Or (mat2d(2, 2) = 1) = False) And LibMath.Fnzero(mat2d(2, 1)) = 1 And LibMath.Fnzero(mat2d(1, 2)) = 1 Then

            Call LibMath.MATidn(iMyMat1)
            Call oMath(mIndex).Scale2dMat(1 / mat2d(1, 1), 1 / mat2d(2, 2), mat2d(3, 1), mat2d(3, 2), KO, iMyMat1)

            Call oMath(mIndex).MATmul(mat2d, iMyMat1, KO)

            Call oMath(mIndex).MATputRes(iMyMat1, KO)

            matNew2d(3, 1) = matNew2d(3, 1) - iMyMat1(3, 1)
            matNew2d(3, 2) = matNew2d(3, 2) - iMyMat1(3, 2)
            dx = iMyMat1(1, 1)
            dy = iMyMat1(2, 2)

        End If


        ' A pure Y scale with X scale 1 and a non-zero Y translation resets matNew2d to identity
        ' and skips the width update.
        If LibMath.Fnzero(matNew2d(2, 1)) = 1 And LibMath.Fnzero(matNew2d(1, 2)) = 1 Then
            If (matNew2d(1, 1) = 1) And (matNew2d(2, 2) = 1) = False Then
                If matNew2d(3, 2) Then
                    Call LibMath.MATidn(matNew2d)
                    Exit Sub
                End If
            End If
        End If

        ' checks scale Y
        ' there is a singuraty here, and a bug
        ' first of all, if deltaX or DeltaY are zero, it is OK, there is no
        'problem, just display message
        If LibMath.Fnzero(matNew2d(2, 1)) = 1 And LibMath.Fnzero(matNew2d(1, 2)) = 1 Then
            ' The Y scale becomes the reciprocal of dy only when dy is non-zero, which avoids
            ' dividing by zero.
            If (((matNew2d(2, 2) = 1) = False) And dy <> 0) Then
                matNew2d(2, 2) = 1 / dy
            End If
        End If

        '<<<
        ' if orthogonal and no rotation flip yes or no
        DocumentBoxPageWidth = GetNewDocumentBoxPageWidth(DocumentBoxPageWidth, matNew2d, fDocumentBorderChanged, mIndex)
        ' The page width is recomputed before the X scale is replaced below, so it reflects the
        ' matrix as it stood after the Y step.
        If LibMath.Fnzero(matNew2d(2, 1)) = 1 And LibMath.Fnzero(matNew2d(1, 2)) = 1 Then
            If ((matNew2d(1, 1) = 1) = False) Then
                ' since there is a new origin, +-*/ is not good
                If ((matNew2d(3, 1) < 0) And (matNew2d(1, 1) > 1)) Or ((matNew2d(3, 1) > 0) And (matNew2d(1, 1) < 1)) Then
                Else
                    ' The X translation is kept only when its sign opposes the scale direction
                    ' (negative with scale above 1, or positive with scale below 1); otherwise it
                    ' is zeroed.
                    matNew2d(3, 1) = 0
                End If
                If dx <> 0 Then
                    matNew2d(1, 1) = 1 / dx
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Transforms (0,0) and (width,0) by MyMat and returns the distance between them as the new
    ''' width, e.g. an X scale of 2 turns 100 into 200. fDocumentBorderChanged is only ever set to
    ''' True, so the caller must clear it.
    ''' </summary>
    Function GetNewDocumentBoxPageWidth(ByVal DocumentBoxPageWidth As Single, ByRef MyMat(,) As Single, ByRef fDocumentBorderChanged As Boolean, ByRef mIndex As Integer) As Single
        ' mindex,optional
        '<<<
        Dim DocumentBoxPageWidthNew As Single
        Dim dx As Single
        Dim dy As Single

        Dim xxt As Single
        Dim yyt As Single
        Dim dxA As Single

        ' The original width is held in the return value so it can be compared after the parameter
        ' is overwritten by Distance.
        GetNewDocumentBoxPageWidth = DocumentBoxPageWidth

        dx = 0
        dy = 0
        Call oMath(mIndex).Transform2xy(dx, dy, MyMat)

        xxt = DocumentBoxPageWidth
        yyt = 0

        Call oMath(mIndex).Transform2xy(xxt, yyt, MyMat)
        Call oMath(mIndex).Distance(dx, dy, xxt, yyt, DocumentBoxPageWidth)

        DocumentBoxPageWidthNew = DocumentBoxPageWidth
        If GetNewDocumentBoxPageWidth <> DocumentBoxPageWidth Then
            fDocumentBorderChanged = True
        End If
        GetNewDocumentBoxPageWidth = DocumentBoxPageWidthNew
    End Function

End Module

' Caches the drawing output of one item under a key built from two Short ids, so the item can be
' redrawn later without regenerating it. OpenFastLines makes the key current and resets the
' buffers. PushFastLines, PushFastText and PushFastShape fill in-memory buffers. SaveFastLines
' flushes each line block either to an oXmem handle or to the open file fhandle, and records a
' 20-byte descriptor (id, byte length, record count, memory type, handle) under the key in
' oFastMem. ShowFastLines walks those descriptors in order and draws each block: id 0 is packed
' 22-byte line records, 1 is text records and 2 is shape strings. The counters nowlns, nowTextRec
' and nowShapeRec, the Lins buffer and sCurId are shared by all of these calls, so OpenFastLines
' must come before any push, and CloseFastLines ends the session.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class cModSxd2

    ''' <summary>
    ''' Releases every oXmem handle named in the descriptors stored under key fl. The key itself is
    ''' left in place for the caller to delete, as KillFastLines does.
    ''' </summary>
    Sub KillXMemFastLines(ByRef fl As String)
        Dim sTemp As String
        Dim tAvFast As avFastRec
        Dim bMemory As Boolean
        Dim lPtr As Integer
        Dim lLen As Integer
        Dim lRecs As Integer
        Dim lData(0 To 4) As Integer
        Dim lCnt As Integer
        Dim lHeight As Integer
        Dim lHandle As Integer
        Dim lBytes As Single
        bMemory = True
        ' bMemory is fixed to True, so when FastInMemory is set this branch reads the descriptors
        ' from oFastMem.
        If (bMemory And oDim(avIndex).FastInMemory) Then
            ' --- We'll use memory
            If (oFastMem.ExistData(fl, 0)) Then
                If (oFastMem.PopData(fl, sTemp)) Then
                    ' Each descriptor is five packed 4-byte Integers, 20 bytes in all, and LenB
                    ' counts bytes. A 60-byte value gives lRecs = 2, so records 0 to 2 are
                    ' visited.
                    lRecs = (LenB(sTemp) / 20) - 1
                    ' --- Fastline data should be unique for each different shape
                    For lCnt = 0 To lRecs
                        ' --- Copy out from this FastLine data
                        CopyMemory4(VarPtr(lData, 0), StrPtr(sTemp) + ((lCnt) * 20), 20)
                        ' Only slot 3 (memory type) and slot 4 (handle) matter here. Type 1 means
                        ' the block lives in oXmem, and a handle of 0 means nothing was allocated.
                        tAvFast.FastMemType = lData(3)
                        tAvFast.FastMemHandle = lData(4)
                        ' --- Kill any handle we have
                        If (tAvFast.FastMemType = 1) Then
                            lHandle = tAvFast.FastMemHandle
                            If (lHandle) Then
                                oXmem(avIndex).KillXmemHandle(lHandle)
                            End If
                        End If
                    Next lCnt
                End If
            End If
        ElseIf (oDim(avIndex).FastInMemory) Then
            ' --- Then we'll use the file
            If (IsFile(fl)) Then
                lBytes = FreeFile()
                FileOpen(lBytes, fl, OpenMode.Binary)
                On Error GoTo FreeFileNow
                lRecs = 9999
                Do While (Not (EOF(lBytes)))
                    FileGet(lBytes, tAvFast)
                    lLen = tAvFast.FastLen
                    If (lLen = 0) Then
                        Exit Do
                    End If
                    If (tAvFast.FastMemType = 1) Then
                        ' --- Delete any data we've stored in memory
                        lHandle = tAvFast.FastMemHandle
                        If (lHandle) Then
                            oXmem(avIndex).KillXmemHandle(lHandle)
                        End If
                    End If
                    ' --- Seek to after this entry
                    lHeight = Seek(lBytes) + lLen
                    If (lHeight <> 0) Then
                        Seek(lBytes, lHeight)
                    End If
                Loop
FreeFileNow:
                FileClose(lBytes)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Derives the key for (nowi, ap) and frees its oXmem blocks first, while the descriptors can
    ''' still be read. It then removes the key, so ExistFastLines and OpenFastLines report that no
    ''' cache exists.
    ''' </summary>
    Sub KillFastLines(ByRef nowi As Short, ByRef ap As Short)
        Dim sFl As String
        ' --- What file does it point to in simulate
        FileFastLines(nowi, ap, sFl)
        ' --- Kill this id in here !!
        KillXMemFastLines(sFl)
        If (oFastMem.ExistData(sFl, 0)) Then
            oFastMem.DeleteData(sFl)
        End If
        sFl = vbNullString
    End Sub
    Sub FileFastLines(ByRef nowi As Short, ByRef ap As Short, ByRef fl As String)
        ' Builds the cache key from the two ids in hex; for example, nowi 26 and ap 3 give
        ' "[1A~3]". Every lookup in this code goes through this routine, so the format must not
        ' change.
        fl = "[" & Hex(nowi) & "~" & Hex(ap) & "]"
    End Sub
    Function idTemp(ByRef nowi As Short, ByRef ap As Short) As String
        Dim fl As String

        FileFastLines(nowi, ap, fl)
        ' Wraps the key, so "[1A~3]" becomes "[TMP][[1A~3]]". Hex output is already upper case, so
        ' UCase leaves the key unchanged.
        idTemp = "[TMP][" & UCase(fl) & "]"

    End Function

    Sub ExistFastLines(ByRef mselect As Short, ByRef nowi As Short, ByRef ap As Short, ByRef noexist As Short)
        Dim fl As String
        ' When mselect is 1, the cache is reported as missing without any lookup, which forces
        ' callers to regenerate it.
        If (mselect = 1) Then
            noexist = 1
        Else
            FileFastLines(nowi, ap, fl)
            ' noexist is 1 when no descriptor string is stored under the key, and 0 otherwise.
            If Not oFastMem.ExistData(fl, 0) Then
                noexist = 1
            Else
                noexist = 0
            End If
            fl = vbNullString
        End If
    End Sub
    ''' <summary>
    ''' Starts a recording or replay session. It resets all buffer counters, sets the limits and
    ''' makes the (nowi, ap) key current in sCurId for SaveFastLines and ShowFastLines. old returns
    ''' 1 when cached data already exists and 0 when the cache must be built.
    ''' </summary>
    Function OpenFastLines(ByRef old As Single, ByRef nowi As Short, ByRef ap As Short) As Integer
        ' Each line record is 22 bytes: four Singles (16 bytes) for the endpoints, then three
        ' Shorts for colour, width and style. This is the layout AsmFastShowLines reads back.
        LinRec = 22
        nowlns = 0
        nowTextRec = 0
        maxTextRec = 1000
        nowShapeRec = 0
        maxShapeRec = 1000
        ' 1450 lines of 22 bytes is 31900 bytes, which keeps the Short byte count nori, used in
        ' SaveFastLines and ShowFastLines, below 32767.
        maxlns = 1450

        Dim sFl As String

        FileFastLines(nowi, ap, sFl)
        sCurId = sFl

        If Not oFastMem.ExistData(sCurId, 0) Then
            old = 0
        Else
            old = 1
        End If
    End Function

    ''' <summary>
    ''' Appends one line to the Lins buffer. When the buffer reaches maxlns records it is flushed as
    ''' a block, so a long drawing produces several descriptors under the same key.
    ''' </summary>
    Sub PushFastLines(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short)
        Dim apou As Short
        Dim endi As Short
        Dim epot As Single
        Dim whalf As Single
        Dim fmf1 As Short
        Dim fmf2 As Short
        Dim sTemp As String
        ' The packed string must be exactly LinRec bytes long, because MoveBytesFromString copies
        ' LinRec bytes from it.
        sTemp = FnMks4(sx1, sy1, sx2, sy2) + Mki(atr) + Mki(DrawPax) + Mki(DrawStyle)
        If (nowlns = 0) Then
            ' Lins is allocated only when the first line of each block arrives. 22 * 1450 / 2 =
            ' 15950 is half the block's byte capacity and is used as the upper bound.
            whalf = Fnr(LinRec) * Fnr(maxlns) / 2
            ReDim Lins(whalf)
        End If
        nowlns = Fni(Fnr(nowlns) + 1)
        ' Gives the 1-based byte position of the new record. For example, the third line gives (3
        ' - 1) * 22 + 1 = 45, so it is written at byte offset 44.
        epot = (Fnr(nowlns) - 1) * Fnr(LinRec) + 1
        ptr86(apou, endi, VarPtr(Lins, 0))
        AddToOffset(apou, endi, Fni(epot - 1), _
                    fmf1, fmf2)
        MoveBytesFromString(LinRec, sTemp, _
                      fmf1, fmf2)
        ' SaveFastLines sets nowlns back to 0 and erases Lins, so the next push allocates the
        ' buffer again.
        If (nowlns = maxlns) Then
            SaveFastLines()
        End If
        sTemp = vbNullString
    End Sub
    ''' <summary>
    ''' Serialises one text record into FastText and adds its serialised length to nowTextLen. Once
    ''' maxTextRec records are held, the batch goes to SaveFastText.
    ''' </summary>
    Private Sub PushFastText(ByRef TextRec As avTextRec)
        Dim Empty As Short
        Dim xlen As Integer
        If ((fhandle = 0) And 0) Then Exit Sub
        If (nowTextRec = 0) Then
            ReDim FastText(maxTextRec - 1)
        End If
        nowTextRec = Fni(Fnr(nowTextRec) + 1)
        xlen = GetStrFromTextRec(FastText(nowTextRec - 1), TextRec)
        nowTextLen = nowTextLen + xlen

        If (nowTextRec = maxTextRec) Then
            SaveFastText()
        End If

    End Sub

    ''' <summary>
    ''' Serialises one shape, with its geometry, bounds and border attributes, into one string slot
    ''' of FastShape. Reaching maxShapeRec hands the batch to SaveFastShape.
    ''' </summary>
    Sub PushFastShape(ByRef ShapeX() As Single, _
                               ByRef ShapeY() As Single, _
                               ByRef ShapeZ() As Single, _
                               ByRef ShapeT As CyrazoFill_t, _
                               ByRef cclrb As Short, _
                               ByRef x1 As Single, _
                               ByRef y1 As Single, _
                               ByRef x2 As Single, _
                               ByRef y2 As Single, _
                               ByRef ShapeType As CyrazoShapeType, _
                               ByRef shBrdClr As Short, _
                               ByRef lBrdWidth As Integer, _
                               ByRef shBrdStyle As Short, _
                               ByRef fIsSel As Boolean)
        Dim xlen As Integer
        Dim sData As String
        If ((fhandle = 0) And 0) Then Exit Sub
        If (nowShapeRec = 0) Then
            ReDim FastShape(maxShapeRec - 1)
        End If
        nowShapeRec = Fni(Fnr(nowShapeRec) + 1)
        Dim cs As New cAddString
        Dim lFileLen As Integer

            ' --- Is the end of the shape string - x's and y's, no zeroes in middle
            ' --- But no CHR(0) at end
            cs.AddString(prgSxd4.ShapeDataString(ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType))

            ' The geometry is followed, in this order, by the bounding box, fill colour, border
            ' colour, a 4-byte border width, border style and a one-byte selection flag.
            ' ShowFastLines passes the stored string unchanged to DrawFastShape.
            cs.AddString(FnMks4(x1, y1, x2, y2))
            cs.AddString(Mki(cclrb))
            cs.AddString(Mki(shBrdClr))
            cs.AddString(Mkl(lBrdWidth))
            cs.AddString(Mki(shBrdStyle))
            If fIsSel Then
                cs.AddString(Chr(1))
            Else
                cs.AddString(Chr(0))
            End If
            cs.AddString(Mkl(lFileLen))
            sData = cs.EndAdd
            xlen = Len(sData)
            cs = Nothing

        FastShape(nowShapeRec - 1) = sData
        ' nowShapeLen grows by the character length of each serialised shape.
        nowShapeLen = nowShapeLen + xlen

        If (nowShapeRec = maxShapeRec) Then
            SaveFastShape()
        End If
    End Sub
    ''' <summary>
    ''' Flushes the buffered lines as one block and records a descriptor for it under sCurId. It is
    ''' called by PushFastLines when the buffer fills and by CloseFastLines at the end of a session.
    ''' </summary>
    Sub SaveFastLines()
        Dim lSize As Integer
        Dim lHeight As Integer
        Dim lPtr As Short
        Dim lEnd As Short
        Dim nori As Short
        Dim IsStored As Short
        Dim tAvFast As avFastRec
        Dim ldf As Single, ldfNow As Single
        Dim lSegKm As Short
        Dim sKillLine As String
        Dim lData(0 To 4) As Integer

        ' An empty buffer produces no block and no descriptor.
        If (nowlns = 0) Then Exit Sub
        ptr86(lEnd, lPtr, VarPtr(Lins, 0))
        ' When MBF_Format is set, the buffered records are passed through AsmTransIEEE before they
        ' are stored.
        If (MBF_Format) Then
            AsmTransIEEE(nowlns, lEnd, lPtr)
        End If
        ' Block size in bytes; for example, 1450 lines * 22 = 31900.
        nori = Fni(Fnr(nowlns) * Fnr(LinRec))
        ' --- See if we've stored it in global array
        IsStored = 0
        ' FastId stays 0 on both paths, which is how ShowFastLines recognises a line block.
        If (oDim(avIndex).FastInMemory) Then
            tAvFast.FastLen = Fnr(nori)
            tAvFast.FastCount = Fnr(nowlns)
            tAvFast.FastId = 0
            ' --- 1000 is room for temp growth
            lSize = Fnr(nori) + 1000
            ' openXmem returns the new handle in lHeight and sets IsStored to 1 when it fails. A
            ' failed allocation or a failed copy leaves memory type 0 and handle 0, so the block
            ' falls back to the file write below.
            oXmem(avIndex).openXmem(lSize, lHeight, IsStored)
            If (IsStored = 1) Then
                ' --- Save #2 - Doesn't save
                tAvFast.FastMemHandle = 0
                tAvFast.FastMemType = 0
            Else
                tAvFast.FastMemHandle = lHeight
                tAvFast.FastMemType = 1
                lSegKm = 0
                ldf = 0
                ldfNow = Fnr(nori)
                ' Copies nori bytes from the start of Lins into the handle.
                oXmem(avIndex).moveFromToXmem(lSegKm, lHeight, ldf, ldfNow, Lins, IsStored, 0)
                If (IsStored = 1) Then
                    ' --- Something went wrong, tidy up
                    tAvFast.FastMemHandle = 0
                    tAvFast.FastMemType = 0
                End If
            End If
        Else
            tAvFast.FastLen = Fnr(nori)
            tAvFast.FastCount = Fnr(nowlns)
            tAvFast.FastMemHandle = 0
            tAvFast.FastMemType = 0
            IsStored = 1
        End If
        ' The five Integers are packed into Space(10), which is ten UTF-16 characters and so
        ' exactly the 20 bytes CopyMemory4 fills. The readers split the stored value into 20-byte
        ' descriptors, one per flushed block, in the order they were flushed.
        If (Len(sCurId)) Then
            ' --- save data on oMem
            lData(0) = tAvFast.FastId
            lData(1) = tAvFast.FastLen
            lData(2) = tAvFast.FastCount
            lData(3) = tAvFast.FastMemType
            lData(4) = tAvFast.FastMemHandle
            sKillLine = Space(10)
            CopyMemory4(StrPtr(sKillLine), VarPtr(lData, 0), 20)
            ' If the descriptor cannot be stored, the file write is skipped as well.
            If Not (oFastMem.AddData(sCurId, sKillLine)) Then
                GoTo SavesorryUnload
            End If
        End If
        ' Memory type 0 with handle 0 means the block was not kept in oXmem, so its bytes are
        ' written to the open file fhandle instead.
        If ((tAvFast.FastMemHandle = 0) And (tAvFast.FastMemType = 0)) Then
            asmwritef(fhandle, Lins, nori, 0)
        End If
SavesorryUnload:
        ' Runs on every path, so the next PushFastLines starts a fresh block.
        nowlns = 0
        Erase Lins
    End Sub

    ''' <summary>
    ''' Flushes whatever is still buffered and then resets all counters. A counter of -1 is the
    ''' replay marker set by ShowFastLines, so replaying a cache never writes new blocks or
    ''' descriptors.
    ''' </summary>
    Sub CloseFastLines()
        ' --- Saves a fastregen so that we can show it
        If (nowlns <> -1) Then
            SaveFastLines()
        End If
        If (nowTextRec <> -1) Then SaveFastText()
        If (nowShapeRec <> -1) Then SaveFastShape()

        ' Leaving the counters at 0 lets the next push routine allocate its buffer from scratch.
        nowlns = 0
        nowTextRec = 0
        nowTextLen = 0
        nowShapeRec = 0
        nowShapeLen = 0

    End Sub
    ''' <summary>
    ''' Replays the cache for (nowi, ap) by walking its descriptors in stored order and drawing each
    ''' block. When no cache exists, it sets where to 3 and returns so the caller can regenerate.
    ''' Every exit, including an error, goes through CloseFastLines.
    ''' </summary>
    Sub ShowFastLines(ByRef where As Short, ByRef nowi As Short, ByRef ap As Short, _
                        ByRef Minx As Single, ByRef Maxx As Single, ByRef Miny As Single, ByRef Maxy As Single, _
                        ByRef cclrb As Short, _
                        ByRef SelPoi As Short, ByRef SelClr As Short, ByRef BakRnd As Short, _
                        ByRef DoTrns As Short, _
                        ByRef mat2(,) As Single, ByRef horind As Single, _
                        ByRef minscrx As Integer, ByRef minscry As Integer, ByRef synt As Single, _
                      ByVal sProperties() As String)
        On Error GoTo ReFastSorry
        Dim lTextRecs() As avTextRec
        Dim lShapeRecs() As String
        Dim ks As Integer
        Dim ldf As Single
        Dim lOffKm As Integer
        Dim tAvFast As avFastRec
        Dim sErase As String
        Dim ComPoi As Integer
        Dim SelNow As Short
        Dim nsd As Single
        Dim mnow As Single
        Dim sk As Short
        Dim slmdiv As Short
        Dim nori As Short
        Dim miall(0 To 4) As Integer
        Dim syt As Single
        Dim scfy As Single
        Dim lReturnErr As Short
        Dim lItem As Short
        Dim dmm As Single = 1
        OpenFastLines(dmm, nowi, ap)
        ' The second OpenFastLines call leaves the counters reset and sCurId set, ready for the
        ' caller to record.
        If (dmm = 0) Then where = 3 : OpenFastLines(dmm, nowi, ap) : Exit Sub
        scfy = synt * horind
        ' -1 marks a replay, so CloseFastLines at the end flushes nothing.
        nowlns = -1
        nowTextRec = -1
        nowShapeRec = -1
        ComPoi = Fnr(LinRec)
        Dim DefaultPenWidth As Short = 0
        ' DefaultPenWidth is passed to AsmFastShowLines as its Nofast override flag. It is 1 when
        ' cclrb asks for a hit test (-1), selection highlighting (SelPoi) or erasing in the
        ' background colour (BakRnd).
        If ((cclrb = SelPoi) Or (cclrb = BakRnd) Or (cclrb = -1)) Then DefaultPenWidth = 1
        Dim sCurKey As String
        If oFastMem.PopData(sCurId, sCurKey) Then
            Dim lPtr As Integer, lEnd As Integer
            Dim lCnt As Integer
            ' Each descriptor is 20 bytes, so a 100-byte value gives lEnd = 4, which is five
            ' blocks.
            lEnd = (LenB(sCurKey) / 20) - 1
            ' --- Fastline data should be unique for each different shape
            For lCnt = 0 To lEnd
                idTemp(nowi, ap)
                ' The five slots are id, byte length, record count, memory type and handle, in the
                ' order SaveFastLines packs them.
                CopyMemory4(VarPtr(miall, 0), StrPtr(sCurKey) + ((lCnt) * 20), 20)
                tAvFast.FastId = miall(0)
                tAvFast.FastLen = miall(1)
                tAvFast.FastCount = miall(2)
                tAvFast.FastMemType = miall(3)
                tAvFast.FastMemHandle = miall(4)
                If (tAvFast.FastId = 1 Or tAvFast.FastId = 2) Then
                    ' --- Render any text we've already stored
                    slmdiv = tAvFast.FastCount
                    ' A text or shape block with no records ends the whole replay.
                    If (slmdiv = 0) Then GoTo ReFastSorry
                    If (tAvFast.FastId = 1) Then
                        ReDim lTextRecs(slmdiv - 1)
                    ElseIf tAvFast.FastId = 2 Then
                        ReDim lShapeRecs(slmdiv - 1)
                    End If
                    ' --- from memory or file
                    ks = tAvFast.FastMemHandle
                    ' Memory type 0 with handle 0 means the records come from fhandle at its
                    ' current position. FileGet fills the whole array, so the blocks must appear
                    ' in the file in descriptor order.
                    If (ks = 0 And tAvFast.FastMemType = 0) Then
                        If (tAvFast.FastId = 1) Then
                            nsd = fhandle
                            FileGet(nsd, lTextRecs, , , )
                        ElseIf tAvFast.FastId = 2 Then
                            nsd = fhandle
                            FileGet(nsd, lShapeRecs, , , )
                        End If
                    Else
                        ' --- Arbitrary memory
                        If (tAvFast.FastMemType <> 1) Then GoTo ReFastSorry
                        If (ks = 0) Then GoTo ReFastSorry
                        ldf = 0
                        For lItem = 0 To (slmdiv - 1)
                            ' --- Get length of the next record
                            mnow = 1
                            lOffKm = 0
                            sk = 4
                            oXmem(avIndex).moveFromToXmemInteger(mnow, ks, ldf, sk, lOffKm, lReturnErr, 0)
                            ldf = ldf + sk
                            ' A zero length leaves that slot empty instead of reading any data.
                            If (lReturnErr = 0 And lOffKm <> 0) Then
                                ' --- Get data itself
                                Dim Bytes() As Byte
                                ReDim Bytes(lOffKm - 1)
                                mnow = 1
                                sk = lOffKm
                                oXmem(avIndex).moveFromToXmem(mnow, ks, ldf, sk, Bytes, lReturnErr, 0)
                                ldf = ldf + sk
                                If (lReturnErr = 0) Then
                                    ' --- Store this in our array for next time
                                    Dim sData As String = Nothing
                                    ' StrConv with vbUnicode widens each byte into one character.
                                    sData = StrConv(Bytes, Vb6StrConv.vbUnicode)
                                    If (tAvFast.FastId = 1) Then
                                        GetTextRecFromStr(lTextRecs(lItem), sData)
                                    ElseIf tAvFast.FastId = 2 Then
                                        lShapeRecs(lItem) = sData
                                    End If
                                End If
                            End If
                            ' Any read error aborts the replay.
                            If (lReturnErr = 1) Then GoTo ReFastSorry
                        Next lItem
                    End If
                    If (slmdiv) Then
                        ' --- Display the text
                        If (tAvFast.FastId = 1) Then
                            If ((oDim(avIndex).RedrawHandles) And (DefaultPenWidth = 0) _
                                    And (CBool(oDim(avIndex).ItemType) And Not (oDim(avIndex).ItemType = CyrazoItemType.Text_i))) Then
                                ' --- While handles are being redrawn, skip this unless the current item is text
                                GoTo DontDrawFastText
                            End If
                        ElseIf (tAvFast.FastId = 2) Then
                            If ((oDim(avIndex).RedrawHandles) And (DefaultPenWidth = 0) _
                                    And (CBool(oDim(avIndex).ItemType) And Not (oDim(avIndex).ItemType = CyrazoItemType.Shape_i))) Then
                                ' --- While handles are being redrawn, skip this unless the current item is a shape
                                GoTo DontDrawFastText
                            End If
                        End If
                        ' SavecCLR keeps the incoming colour so that DrawFastText receives both it
                        ' and cclrb.
                        Dim SavecCLR As Short
                        SavecCLR = cclrb
                        For lItem = 0 To (slmdiv - 1)
                            If (tAvFast.FastId = 1) Then
                                DrawFastText(lTextRecs(lItem), DoTrns, _
                                                Minx, Miny, Maxx, Maxy, mat2, cclrb, SavecCLR, SelPoi, SelClr, BakRnd, DefaultPenWidth)
                            ElseIf tAvFast.FastId = 2 Then
                                DrawFastShape(lShapeRecs(lItem), DoTrns, _
                                                Minx, Miny, Maxx, Maxy, mat2, cclrb, SelPoi, SelClr, BakRnd, DefaultPenWidth, _
                                                sProperties)

                            End If
                        Next lItem
                    End If
DontDrawFastText:
                    ' --- Wipe it clean
                    Erase lTextRecs
                    ' --- Get out of library
                    If (cclrb = -2) Then GoTo EndFastRender
                ElseIf (tAvFast.FastId = 0) Then
                    Dim sXYZ() As Short
                    Dim sngit As Single
                    ' For a line block, nori is the byte length, syt is the line count and sXYZ
                    ' holds one Short per two bytes. For example, 31900 bytes give 1450 lines and
                    ' sXYZ(0 To 15950).
                    nori = tAvFast.FastLen
                    If (nori = 0) Then GoTo EndFastRender
                    sngit = Fnr(nori)
                    syt = sngit / ComPoi
                    ReDim sXYZ(sngit / 2)
                    ks = tAvFast.FastMemHandle
                    If (ks = 0 And tAvFast.FastMemType = 0) Then
                        ' Reads nori bytes of line records from fhandle.
                        asmreadf(fhandle, sXYZ, nori, 0)
                    Else
                        ' --- Arbitrary memory
                        If Not (tAvFast.FastMemType = 1 And ks <> 0) Then GoTo EndFastRender
                        mnow = 1
                        ldf = 0
                        sk = Fnr(nori)
                        oXmem(avIndex).moveFromToXmem(mnow, ks, ldf, sk, sXYZ, lReturnErr, 0)
                        If (lReturnErr = 1) Then GoTo EndFastRender
                    End If
                    ' The line count is passed as nrecs.
                    sk = syt
                    AsmFastShowLines(DoTrns, Minx, Miny, Maxx, Maxy, sXYZ, sk, mat2, scfy, minscrx, minscry, synt, DefaultPenWidth, cclrb, SelPoi, SelClr, BakRnd)
                    Erase sXYZ
                    ' --- Get out of library
                    If (cclrb = -2) Then
                        GoTo EndFastRender
                    End If
                End If
            Next
        End If
EndFastRender:
' Errors caught by On Error also land here, so CloseFastLines always runs with the -1 markers in
' place.
ReFastSorry:
        ' --- Has been stored
        CloseFastLines()

    End Sub

    ''' <summary>
    ''' Draws nrecs packed line records from Fast. Each line is transformed if requested, clipped to
    ''' the window Minx1 to Maxy1, mapped to screen pixels and drawn with its own colour, width and
    ''' style. When Nofast is 1, a line can instead be used for selection.
    ''' </summary>
    Sub AsmFastShowLines(ByRef DoTrns As Short, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single, _
                         ByRef Fast() As Short, ByRef nrecs As Integer, ByRef mat2(,) As Single, _
                         ByRef Xhorind As Single, ByRef minscrx As Integer, ByRef minscry As Integer, _
                         ByRef synt As Single, _
                         ByRef Nofast As Short, ByRef cclrb As Short, ByRef SelPoi As Short, ByRef SelClr As Short, ByRef BakRnd As Short)
        Dim Apou As Short
        Dim Endi As Short
        Dim Equat1(0 To 3) As Single
        Dim FastLin(0 To 3) As Short
        Dim lPtr As Short, lSegK As Short
        Dim nowptr As Single
        Dim ptl As Short
        Dim lSize As Short
        Dim lOffk As Short
        Dim ic As Integer
        Dim topi As Integer
        Dim lxlin As Single, lylin As Single
        Dim mxlin As Single, mylin As Single
        Dim Bold As Boolean
        Dim lox As Integer, lx As Integer, loy As Integer, ly As Integer
        Dim k As Integer
        Dim lBnot As Short, lCnot As Short, lEnot As Short
        ptr86(Apou, Endi, VarPtr(Fast, 0))
        nowptr = 1
        ' lSize 16 copies the four endpoint Singles. k = 8 is the Short index of the colour field,
        ' 16 bytes into the first record.
        lSize = 16
        k = 8
        For ic = 1 To nrecs
            ' nowptr is 1-based, so the copies start at bytes 0, 22, 44 and so on of Fast.
            AddToOffset(Apou, Endi, Fni(nowptr - 1), _
                     lSegK, lOffk)
            topi = VarPtr(Equat1, 0)
            mIntegers(topi, lPtr, ptl)
            MoveBytes(lSize, _
                         lSegK, lOffk, _
                         lPtr, ptl, 0)
            ' When DoTrns is 1, both endpoints are mapped through mat2 before clipping.
            If (DoTrns = 1) Then
                oMath(avIndex).Transform2xy(Equat1(0), Equat1(1), mat2)
                oMath(avIndex).Transform2xy(Equat1(2), Equat1(3), mat2)
            End If
            Dim TStyle As Short
            TStyle = 0
            Equal4Single(mxlin, mylin, lxlin, lylin, _
                                  Equat1(0), Equat1(1), _
                                  Equat1(2), Equat1(3))
            psalidisilineW(Minx1, Miny1, Maxx1, Maxy1, _
                  mxlin, mylin, _
                  lxlin, lylin, _
                  TStyle)
            ' When psalidisilineW returns TStyle 2, the record is skipped.
            If (TStyle = 2) Then GoTo NxtFastLineshow
            ' X maps as CInt((x - Minx1) * Xhorind) + minscrx. For example, Minx1 10, x 12.5,
            ' Xhorind 4 and minscrx 100 give pixel 110. When both endpoints share the same x, it
            ' is converted only once.
            If (mxlin = lxlin) Then
                mxlin = mxlin - Minx1
                lx = CInt(mxlin * Xhorind)
                lx = lx + minscrx
                lox = lx
            Else
                mxlin = mxlin - Minx1
                lx = CInt(mxlin * Xhorind)
                lx = lx + minscrx
                lxlin = lxlin - Minx1
                lox = CInt(lxlin * Xhorind)
                lox = lox + minscrx
            End If
            
            ' With OriginTopLeft, y grows downward as CInt((y - Miny1) * Xhorind + minscry).
            ' Otherwise y is flipped about minscry using synt; for example, Miny1 0, y 5, synt 4
            ' and minscry 600 give 580.
            If (oProp(avIndex).OriginTopLeft) Then
                If (mylin = lylin) Then
                    mylin = mylin - Miny1
                    ly = CInt(mylin * Xhorind + minscry)
                    loy = ly
                Else
                    mylin = mylin - Miny1
                    ly = CInt(mylin * Xhorind + minscry)
                    lylin = lylin - Miny1
                    loy = CInt(lylin * Xhorind + minscry)
                End If
            Else
                If (mylin = lylin) Then
                    mylin = mylin - Miny1
                    ly = CInt(mylin * synt)
                    ly = minscry - ly
                    loy = ly
                Else
                    mylin = mylin - Miny1
                    ly = CInt(mylin * synt)
                    ly = minscry - ly
                    lylin = lylin - Miny1
                    loy = CInt(lylin * synt)
                    loy = minscry - loy
                End If
            End If

            ' Colour, width code and style are Shorts 8, 9 and 10 of each 11-Short record. The
            ' width goes through DrawFWidth for the two fast paths.
            lBnot = Fast(k)
            lCnot = DrawFWidth(Fast(k + 1))
            lEnot = Fast(k + 2)
            If (Nofast = 1) Then
                ' Select this line
                If (cclrb = -1) Then
                    ' Equal4Single is called again before each world-space call, because mxlin to
                    ' lylin were overwritten above with offsets from Minx1 and Miny1.
                    Equal4Single(mxlin, mylin, lxlin, lylin, _
                                 Equat1(0), Equat1(1), _
                                 Equat1(2), Equat1(3))
                    oModSxd(avIndex).SxdSelectLine(mxlin, mylin, lxlin, lylin, lBnot)
                    cclrb = -2
                    Exit Sub
                End If
                ' In selection mode a line is drawn in SelClr and bold. In BakRnd mode it is drawn
                ' in the background colour.
                If (cclrb = SelPoi) Then
                    lBnot = SelClr
                    Bold = True
                ElseIf cclrb = BakRnd Then
                    lBnot = cclrb
                End If
            End If
            
            ' A solid line (style 0) of width 1 uses the screen-space CyrazoLine, unless a zoom
            ' bitmap is present; in that case it goes to the world-space SxdLineEx.
            If ((lCnot = 1) And (lEnot = 0)) Then
                If Not oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
                    oModSxd3(avIndex).CyrazoLine(lx, ly, lox, loy, lBnot, Bold)
                Else
                    Equal4Single(mxlin, mylin, lxlin, lylin, _
                                 Equat1(0), Equat1(1), _
                                 Equat1(2), Equat1(3))
                    oModSxd(avIndex).SxdLineEx(mxlin, mylin, lxlin, lylin, lBnot, lCnot, lEnot)
                End If
            ElseIf ((lEnot = 0) And (lCnot > 1)) Then
                If Not oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
                    NearShowLine(lCnot, Bold, lx, ly, lox, loy, lBnot, xminv, yminv, xmaxv, ymaxv)
                Else
                    Equal4Single(mxlin, mylin, lxlin, lylin, _
                                 Equat1(0), Equat1(1), _
                                 Equat1(2), Equat1(3))
                    oModSxd(avIndex).SxdLineEx(mxlin, mylin, lxlin, lylin, lBnot, lCnot, lEnot)
                End If
            Else
                Equal4Single(mxlin, mylin, lxlin, lylin, _
                             Equat1(0), Equat1(1), _
                             Equat1(2), Equat1(3))
                ' Other styles pass the raw stored width to SxdLineEx, not the DrawFWidth value.
                lCnot = Fast(k + 1)
                oModSxd(avIndex).SxdLineEx(mxlin, mylin, lxlin, lylin, lBnot, lCnot, lEnot)
            End If
NxtFastLineshow:
            ' Advances one record: 22 bytes for the byte pointer and 11 Shorts for the attribute
            ' index.
            nowptr = nowptr + 22
            k = k + 11
        Next ic
    End Sub
    ''' <summary>
    ''' Reads a block-reference record at byte offset apob - 1 of Temp. AsmGetBlocksParam fills the
    ''' 8-character blkfl, the BLKlen-character transBl and BLKdim3 and BLKtrans. The transform
    ''' matrix is then built from transBl after its first two characters. BLKlen must be at least 2,
    ''' or VB.Right is given a negative length.
    ''' </summary>
    Sub GetBlocksParam(ByRef Temp() As Short, ByRef apob As Single, ByRef blkfl As String, _
                       ByRef transBl As String, ByRef mBLKT2(,) As Single, _
                       ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short)
        Dim ptr As Short, lSegKm As Short, lOffKm As Short, ptrT As Short, secof As Short, cuof As Short
        Dim cssa As Single
        Dim sTemp As String
        SegofDynar(VarPtr(Temp, 0), lSegKm, lOffKm)
        secof = 8
        blkfl = Space(secof)
        transBl = Space(BLKlen)
        AddToOffset(lSegKm, lOffKm, Fni(apob - 1), _
           ptr, ptrT)
        AsmGetBlocksParam(ptr, ptrT, secof, blkfl, BLKlen, transBl, BLKdim3, BLKtrans)
        sTemp = VB.Right(transBl, Len(transBl) - 2)
        MakeTransArray(mBLKT2, sTemp, BLKtrans)
        sTemp = vbNullString
    End Sub
    ''' <summary>
    ''' Rebuilds BLKdim3, BLKtrans and mBLKT2 from a stored transBl: character 1 gives BLKdim3,
    ''' character 2 gives BLKtrans and the rest gives the matrix. It returns True only for a
    ''' non-empty string; an empty string leaves every output untouched and returns False. A
    ''' one-character string raises an error, because Asc is given an empty second character.
    ''' </summary>
    Function GetBlockTrans(ByRef transBl As String, ByRef mBLKT2(,) As Single, _
                       ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short) As Boolean
        Dim sTemp As String
        If (Len(transBl)) Then
            BLKdim3 = Asc(Mid(transBl, 1, 1))
            BLKtrans = Asc(Mid(transBl, 2, 1))
            sTemp = VB.Right(transBl, Len(transBl) - 2)
            MakeTransArray(mBLKT2, sTemp, BLKtrans)
            sTemp = vbNullString
            GetBlockTrans = True
        End If
    End Function
    Sub MemoryManag(ByRef IsArc As Short, ByRef nowfr As Single, ByRef perkd As Short, ByRef ExplodeOn As Short, ByRef DivideOn As Short, _
                    ByRef sxdarr() As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef pou As Short, ByRef phndl As Integer, ByRef pbyts As Short, ByRef pdiast1 As Single, ByRef meker As Short)
        ' The outputs are cleared first, so every early return leaves them at 0. An arc (IsArc
        ' non-zero) returns straight after this.
        nowfr = 0
        perkd = 0
        meker = 0
        If IsArc <> 0 Then Exit Sub
        Dim usittosetasprec As Single
        usittosetasprec = 90000
        nowfr = usittosetasprec
        If (nowfr < 85000) Then
            nowfr = 1&
        End If
        If Not (nowfr = 1&) Then Exit Sub
        If ((ExplodeOn = 1) Or (DivideOn = 1)) Then
            nowfr = 0
            CloseSxdFonts()
            Exit Sub
        End If
        oModSxd1(avIndex).ArrayDiastBytes(sxdarr, pbyts, pdiast1)
        SegofDynar(VarPtr(sxdarr, 0), ssegkm, soff0)
        oXmem(avIndex).PushArray(sxdarr, pou, phndl, pbyts, perkd)
        If (perkd = 0) Then
            meker = 1
        End If
    End Sub
    ''' <summary>
    ''' Packs four Singles into string a through FnMks4.
    ''' </summary>
    Sub MakeMksFour(ByRef a As String, _
                    ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single)
        a = FnMks4(a1, a2, a3, a4)
    End Sub
    ''' <summary>
    ''' Passes cn through IncInteger with xyzw, then reads the points at index cn - one into xyzR.
    ''' The index used is returned in tesera.
    ''' </summary>
    Sub GetXYZp(ByRef ssegkm As Short, ByRef soff0 As Short, _
                ByRef xyzw As Short, ByRef tesera As Short, _
                ByRef cn As Short, ByRef one As Short, _
                ByRef xyzR() As Single)
        IncInteger(cn, xyzw)
        tesera = Fni(Fnr(cn) - Fnr(one))
        getsxdXYZpoints(ssegkm, soff0, tesera, xyzR)
    End Sub

    ''' <summary>
    ''' Reads point sets into xyzC, xyzR, xyzE1 and xyzE2, plus xyzE3 to xyzE5 when IsText is 1,
    ''' each through GetXYZp. Every call runs IncInteger on the shared cn before it reads, and tria,
    ''' tesera, pente and the other index parameters each receive the index their call used.
    ''' </summary>
    Sub DiabasmaXYZ(ByRef ssegkm As Short, ByRef soff0 As Short, _
                    ByRef cn As Short, ByRef xyzw As Short, _
                    ByRef tria As Short, ByRef tesera As Short, ByRef pente As Short, ByRef eji As Short, _
                    ByRef epta As Short, ByRef okto As Short, ByRef ennea As Short, _
                    ByRef xyzC() As Single, ByRef xyzR() As Single, _
                    ByRef xyzE1() As Single, ByRef xyzE2() As Single, ByRef xyzE3() As Single, _
                    ByRef xyzE4() As Single, ByRef xyzE5() As Single, _
                    ByRef IsText As Short)
        Dim one As Short
        one = 1
        GetXYZp(ssegkm, soff0, xyzw, tria, cn, one, xyzC)
        GetXYZp(ssegkm, soff0, xyzw, tesera, cn, one, xyzR)
        GetXYZp(ssegkm, soff0, xyzw, pente, cn, one, xyzE1)
        GetXYZp(ssegkm, soff0, xyzw, eji, cn, one, xyzE2)
        If (IsText = 1) Then
            GetXYZp(ssegkm, soff0, xyzw, epta, cn, one, xyzE3)
            GetXYZp(ssegkm, soff0, xyzw, okto, cn, one, xyzE4)
            GetXYZp(ssegkm, soff0, xyzw, ennea, cn, one, xyzE5)
        End If

    End Sub

    ''' <summary>
    ''' A Single assigned Nothing is 0, so both tests always pass and the outputs always take
    ''' oProp's initial text width and height. TStyle is not read.
    ''' </summary>
    Sub InfoTextStyle(ByRef TStyle As Short, ByRef TextWX As Single, ByRef TextHY As Single)
        TextWX = Nothing
        TextHY = Nothing
        If (TextWX = 0) Then TextWX = oProp(avIndex).TextInitWidth
        If (TextHY = 0) Then TextHY = oProp(avIndex).TextInitHeight
    End Sub

End Class

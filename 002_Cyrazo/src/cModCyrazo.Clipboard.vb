' Builds the drawing-file header, composes selection messages, and handles clipboard copy and
' paste, the change-record file, undo/redo hand-off, toggle codes and parallelogram drawing,
' always through the per-document objects picked by avIndex. On copy, NearOnlySelectMth reads the
' just-written temp file back into CopyCYRAZOClipboard, then refills the same path with extra data
' for CopyCYRAZOClipboardExtra. PasteCYRAZOClip reverses this: it dumps both byte arrays to temp
' files, replays each length-prefixed record through WriteSxdObject under a new handle, and loads
' the extra data last. NearChange keeps one binary file open across calls in the four class
' fields: the first call opens it, later calls add one 12-byte record each, and a call with
' firstdr = -1 closes it, as NearMeasureInfoEtc does.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cModCyrazo

    ''' <summary>
    ''' File number of the open change file; NearChange opens it on the first step and closes it
    ''' when called with firstdr = -1.
    ''' </summary>
    Private iChangeFile As Short
    ''' <summary>
    ''' 1-based index of the 12-byte record last read or written in the change file; it is zeroed
    ''' when a change session starts and when it ends.
    ''' </summary>
    Private iChangeRecNo As Short
    ''' <summary>
    ''' Work buffer for one 12-byte change record, moved between the file and the recstr copy.
    ''' </summary>
    Private sChangeRec As String
    ''' <summary>
    ''' Path of the current change file, built from sWorkDir, "~CH" and the aaChange counter; it is
    ''' cleared when the session closes.
    ''' </summary>
    Private sChangeFileName As String

#Region " Method : SxdFileHeader "

    ''' <summary>
    ''' Returns in km a header string: a fixed signature with "v.2.00" or "v.1.00", the bracketed
    ''' drawing name with any extra sections, a trailing Chr(0), and two FnMks6 blocks of extents.
    ''' The first block comes from the fd values and the second from the fwd values, so a reader
    ''' must take them in that order.
    ''' </summary>
    Public Sub SxdFileHeader(ByRef km As String, ByRef sName As String, ByRef fdmaxx As Single, ByRef fdminx As Single, ByRef fdmaxy As Single, ByRef fdminy As Single, ByRef fdmaxz As Single, ByRef fdminz As Single, ByRef fwdmaxx As Single, ByRef fwdminx As Single, ByRef fwdmaxy As Single, ByRef fwdminy As Single, ByRef fwdmaxz As Single, ByRef fwdminz As Single)

        Dim bufcd As String
        Dim zz5 As Short
        Dim nolayers As Short
        Dim nopalette As Short
        Dim nofonts As Short
        Dim tmps As String
        Dim llnq As String
        Dim titlee As String
        Dim nalm As Boolean

        Dim init As Single
        Dim ni As Single
        Dim Layers() As String
        Dim fsz() As Short
        Dim Fname() As String
        Dim psz() As Int32
        Dim fontsz() As Int32

        bufcd = sName
        Call elegmhkos(bufcd, 40, 32)


        ' When Properties_On is set, DrawVersion is forced to 2.0, so such a drawing always gets
        ' the extended header with sections.
        If (oDim(avIndex).Properties_On) Then oDim(avIndex).DrawVersion = 2.0
        '
        If (oDim(avIndex).DrawVersion > 1.0) Then
            nalm = True
        End If
        '
        If (nalm) Then
            '
            bufcd = "\TITLE " & Mki(VB.Len(bufcd) + 2) & "[" & bufcd & "]"
            ' Each section is prepended, so the finished order is FONTS, COLORS, LAYERSSTATUS,
            ' LAYERS, TITLE, the reverse of the build order. Each section is a keyword, a Mki of
            ' its payload length, then the payload. TITLE's length adds 2 for the brackets.
            nolayers = oProp(avIndex).GetLayers(Layers, fsz)
            If (nolayers <> 0) Then
                tmps = Nothing
                For zz5 = 1 To nolayers
                    ' Layer names are right-trimmed and each is closed with Chr(13); layers "A"
                    ' and "B" give "A"+CR+"B"+CR, a payload length of 4.
                    tmps = tmps & RTrim(Layers(zz5 - 1)) & Chr(13)
                Next zz5
                bufcd = "\LAYERS " & Mki(VB.Len(tmps)) & tmps & bufcd
                tmps = Nothing
                For zz5 = 1 To nolayers
                    ' The status payload holds one Mki value per layer, in the same order as the
                    ' names.
                    tmps = tmps & Mki(fsz(zz5 - 1))
                Next zz5
                bufcd = "\LAYERSSTATUS " & Mki(VB.Len(tmps)) & tmps & bufcd
            Else
                ' With no layers, both sections still appear, with two Chr(0) characters in place
                ' of a length and no payload.
                bufcd = "\LAYERS " & New String(Chr(0), 2) & bufcd
                bufcd = "\LAYERSSTATUS " & New String(Chr(0), 2) & bufcd
            End If
            '
            nopalette = oProp(avIndex).GetPalette(psz)
            If (nopalette <> 0) Then
                init = 1
                ' The count passed to ApoArrLongString is (nopalette + 1) * 4, starting at element
                ' 1; for example, 15 palette entries give 64.
                ni = (nopalette + 1) * 4
                ApoArrLongString(psz, init, ni, llnq)
                bufcd = "\COLORS " & Mki(VB.Len(llnq)) & llnq & bufcd
                llnq = Nothing
            Else
                bufcd = "\COLORS " & New String(Chr(0), 2) & bufcd
            End If
            '
            nofonts = oProp(avIndex).GetFonts(Fname, fontsz)
            If (nofonts <> 0) Then
                tmps = Nothing
                For zz5 = 1 To nofonts
                    ' Each font entry is "(size)name" followed by Chr(13); the size goes through
                    ' VB6.Format with an empty format string.
                    tmps = tmps & "(" & VB6.Format(fontsz(zz5), "") & ")" & RTrim(Fname(zz5)) & Chr(13)
                Next zz5
                bufcd = "\FONTS " & Mki(VB.Len(tmps)) & tmps & bufcd
            Else
                bufcd = "\FONTS " & New String(Chr(0), 2) & bufcd
            End If
        Else
            ' A version 1 header holds only the bracketed name, with no sections.
            bufcd = "[" & bufcd & "]"
        End If


        If (nalm) Then
            titlee = "2.00"
            ' Only the version 2 form puts a Mki of the whole section block's length before the
            ' block. Both forms end the text part with Chr(0), before the binary extents.
            km = UCase("AVX") & " v." & titlee & " " & "Weldelia Software(C)" & Mki(VB.Len(bufcd)) & bufcd & Chr(0)
        Else
            titlee = "1.00"
            km = UCase("AVX") & " v." & titlee & " Weldelia Software" & bufcd & Chr(0)
        End If
        bufcd = Nothing
        km = km & FnMks6(fdmaxx, fdminx, fdmaxy, fdminy, fdmaxz, fdminz)
        km = km & FnMks6(fwdmaxx, fwdminx, fwdmaxy, fwdminy, fwdmaxz, fwdminz)

    End Sub

#End Region

#Region " Method : SelectMsg "

    ''' <summary>
    ''' Shows message 36 when the count is zero; otherwise it shows messages 37 and 38 around the
    ''' count. Str adds a leading space for positive numbers, so a count of 5 reads selstr2 &amp; "
    ''' 5" &amp; selstr3.
    ''' </summary>
    Sub SelectMsg(ByRef selectcnt As Single)

        Dim selstr1 As String
        Dim selstr2 As String
        Dim selstr3 As String
        Dim tmps As String

        GetMessage(36, selstr1, avIndex)
        GetMessage(37, selstr2, avIndex)
        GetMessage(38, selstr3, avIndex)
        If (selectcnt = 0) Then
            tmps = selstr1
        Else
            tmps = selstr2 & Str(selectcnt) & selstr3
        End If
        oModSxd(avIndex).sxdmsg(tmps, 0)
        tmps = Nothing
        selstr1 = Nothing
        selstr2 = Nothing
        selstr3 = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Closes any pending measure, info, change or DXF-out mode. Apart from measure, each mode is
    ''' closed only when firstdr is nonzero, and each closing also erases the selection string.
    ''' </summary>
    Sub NearMeasureInfoEtc(ByRef firstdr As Short, ByRef noselected As Short, ByRef redoon As Short, ByRef aaChange As Short, ByRef MeasureOn As Short, ByRef MeasureD As Single, ByRef InfoOn As Short, ByRef ChangeOn As Short, ByRef DxfOutOn As Short)

        Dim arrx As Single
        Dim arx1 As Short
        Dim arx2 As Short
        Dim arx3 As Short
        Dim arx4 As Short
        Dim selstr As String

        If (MeasureOn = 1) Then
            MeasureOn = 0
            ' The measured distance is shown before MeasureD is reset to 0.
            Call ShowMhkos(MeasureD)
            MeasureD = 0
            oModSxd(avIndex).EraseSelStr()
        End If
        '
        If (InfoOn = 1 And firstdr <> 0) Then
            InfoOn = 0

            oModSxd(avIndex).EraseSelStr()
        End If
        '
        If (ChangeOn <> 0 And firstdr <> 0) Then
            ' Setting firstdr to -1 makes NearChange close its change file and finish that
            ' session. Afterwards firstdr is reset to 0, so the next change starts a new session.
            firstdr = -1
            ' tmp1 is only a placeholder array, because the closing branch of NearChange never
            ' touches its buffer arguments.
            Dim tmp1(1) As Short
            Call NearChange(ChangeOn, arrx, firstdr, noselected, aaChange, arx1, arx2, arx3, selstr, redoon, arx4, tmp1)
            tmp1 = Nothing

            ChangeOn = 0
            oModSxd(avIndex).EraseSelStr()
            firstdr = 0
        End If

        If (DxfOutOn = 1 And firstdr <> 0) Then
            DxfOutOn = 0
            oModSxd(avIndex).EraseSelStr()
        End If

    End Sub
    '
    Sub NearEraseStrings1(ByRef ParentBL As String, ByRef Fblkfl As String, ByRef FatherBl As String, ByRef transBl As String, ByRef MainBL As String, ByRef Text As String, ByRef blkfl As String, ByRef BpolyStr As String, ByRef ExplodeStr As String, ByRef AllSp As String)

        ' FreStrings6 takes the block-related strings and AllSp; the other four strings are
        ' cleared here directly.
        Call FreStrings6(ParentBL, Fblkfl, FatherBl, transBl, AllSp, MainBL)
        '
        Text = Nothing
        blkfl = Nothing
        BpolyStr = Nothing
        ExplodeStr = Nothing

    End Sub
    '
    Sub NearOnlySelectMth(ByRef onlyselect As Short, ByRef thandle As Short, ByRef tposit As Int32, ByRef erkod As Short, ByRef matrch As Short, ByRef StayOld As Short, ByRef bufferstr As String, ByRef sObjStr As cAddString, ByRef SelectStr As String, ByRef AllSp As String, ByRef llnff As Short, ByRef tmpfl As String, ByRef MultiOn As Short, ByRef LastRec As String, ByRef LastObjs As String, ByRef InHandles() As Int32, ByRef lExistXpolylineIDs() As String)

        ' onlyselect = 3 just closes the stream. onlyselect = 2, with matrch = 0 or StayOld = 1,
        ' flushes the buffer and then either captures a copy into the clipboard arrays or replays
        ' the temp file as new objects.
        Dim zo() As Byte
        Dim gz As Short
        Dim atype0 As Short
        Dim arx1 As Int32
        Dim arx2 As Short

        ' LastObjs stays Nothing unless a replay below produces a selection outside multi mode.
        LastObjs = Nothing
        If (onlyselect = 3) Then
            Call Closef(thandle, erkod)
            Exit Sub
        End If

        If (onlyselect = 2 And (matrch = 0 Or StayOld = 1)) Then
            If (Len(bufferstr) <> 0) Then
                ' Pending buffered records are written before the stream is closed, so the file
                ' length read next includes them.
                Call PrintStreamX(thandle, tposit, bufferstr)
            End If
            If (oDim(avIndex).CopyCYRAZO = 1) Then
                Call Closef(thandle, erkod)
                ' An empty temp file leaves the previously stored clipboard bytes unchanged.
                ' Otherwise the array is sized to the file length and FileGet fills it whole.
                If FileLen(tmpfl) > 0 Then
                    ReDim zo(FileLen(tmpfl) - 1)
                    Dim tmpzo As System.Array = CType(zo, System.Array)
                    gz = FreeFile()
                    FileOpen(gz, tmpfl, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
                    FileGet(gz, tmpzo)
                    zo = CType(tmpzo, Byte())
                    FileClose(gz)
                    oDim(avIndex).CopyCYRAZOClipboard = zo
                End If
                DeleteFile(tmpfl)
                ' The write position is rewound so the extra data starts at offset 0 of the
                ' reopened file.
                tposit = 0
                ' The same temp path is reopened to hold the extra data, which is kept separately
                ' as CopyCYRAZOClipboardExtra.
                Call Openf(0, 2, tmpfl, thandle, erkod, 1, False)
                Call SaveExtraFileData(thandle, tposit, InHandles, lExistXpolylineIDs, 0, True, Nothing, avIndex)
                Call Closef(thandle, erkod)
                If FileLen(tmpfl) > 0 Then
                    ReDim zo(FileLen(tmpfl) - 1)
                    Dim tmpzo As System.Array = CType(zo, System.Array)
                    gz = FreeFile()
                    FileOpen(gz, tmpfl, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
                    FileGet(gz, tmpzo)
                    zo = CType(tmpzo, Byte())
                    FileClose(gz)
                    oDim(avIndex).CopyCYRAZOClipboardExtra = zo
                End If
                DeleteFile(tmpfl)
                tmpfl = Nothing
                oModSxd(avIndex).EraseSelStr()
                Exit Sub
            End If
            '
            arx1 = tposit
            tposit = 0
            Call oModSxd(avIndex).EraseSelStr()
            '
            While tposit < arx1
                ' Each InputStreamX call loads a chunk into bufferstr and advances tposit. The
                ' inner loop then consumes whole records from the chunk's front.
                Call InputStreamX(thandle, tposit, bufferstr)
                While (Len(bufferstr) <> 0)
                    '
                    arx2 = cvi(Left(bufferstr, 2))
                    '
                    sObjStr.BeginAdd()
                    '
                    sObjStr.AddString(Mid(bufferstr, 3, arx2))
                    bufferstr = Right(bufferstr, Len(bufferstr) - arx2 - 2)
                    ' WriteSxdObject stores the record collected in sObjStr; BeginAdd is called
                    ' again so the next record does not join onto this one.
                    Call oModSxd(avIndex).WriteSxdObject()
                    sObjStr.BeginAdd()
                    ' On the first record, SelectStr is built as AllSp followed by LastRec twice.
                    ' Each record then overwrites the llnff-wide field at 2*llnff+1 (positions 9
                    ' to 12 when llnff is 4), so that field ends up holding the last record
                    ' written.
                    If Len(SelectStr) = 0 Then
                        SelectStr = AllSp & LastRec & LastRec
                    End If
                    Mid(SelectStr, 2 * llnff + 1, llnff) = LastRec
                    '
                End While
            End While
            '
            Call Closef(thandle, erkod)
            ' The temp file is deleted once all its records have been replayed.
            Kill(tmpfl)
            tmpfl = Nothing
            If Len(SelectStr) <> 0 And MultiOn = 0 Then
                LastObjs = SelectStr
                ' The undo type is -3 when StayOld or SetProperty holds, and in that case the
                ' selection is erased after the entry is stored. Otherwise it is 3 and the new
                ' objects stay selected.
                If (StayOld = 1 Or oDim(avIndex).SetProperty) Then atype0 = -3 Else atype0 = 3
                Call oModSxd1(avIndex).PutNowUndoString(atype0, SelectStr)
                If (StayOld = 1 Or oDim(avIndex).SetProperty) Then Call oModSxd(avIndex).EraseSelStr()
            End If
            '
        End If

        '
    End Sub

#Region " Functions &§"


    ''' <summary>
    ''' Pastes the stored clipboard records as new objects and returns True. When UboundByteX of the
    ''' stored bytes is 0, nothing happens and it returns False.
    ''' </summary>
    Public Function PasteCYRAZOClip(ByRef sObjStr As cAddString, ByRef SelectStr As String, ByRef AllSp As String, ByRef llnff As Short, ByRef LastRec As String) As Boolean

        Dim rv As Boolean = False
        Dim zo() As Byte
        zo = oDim(avIndex).CopyCYRAZOClipboard
        Dim z4 As Short
        Dim tmpfl As String
        If UboundByteX(zo) <> 0 Then
            z4 = FreeFile()
            tmpfl = GetTempFile("~gv", oDim(avIndex).sWorkDir)
            ' The temp path is deleted before the binary open, because binary mode does not
            ' truncate, and old content longer than the array would otherwise be read as records.
            DeleteFile(tmpfl)
            FileOpen(z4, tmpfl, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            FilePut(z4, zo)
            FileClose(z4)
            '
            oModSxd(avIndex).EraseSelStr()
            Dim handle1 As Short
            Dim erkod1 As Short
            Call Openf(0, 2, tmpfl, handle1, erkod1, 1, False)
            Dim sizefo As Int32
            ' The file length bounds the read loop, in the same way the saved end offset does in
            ' NearOnlySelectMth.
            sizefo = FileLen(tmpfl)
            Dim tposit As Int32
            tposit = 0
            Dim bufferstr As String
            '
            oModSxd(avIndex).EraseSelStr()
            While tposit < sizefo
                Call InputStreamX(handle1, tposit, bufferstr)
                While (Len(bufferstr) <> 0)
                    ' a2.8.87f: each pasted record takes a handle of its own.
                    Mid(bufferstr, 21, 3) = oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle)
                    '
                    Dim arx2 As Short
                    arx2 = cvi(Left(bufferstr, 2))
                    sObjStr.BeginAdd()
                    sObjStr.AddString(Mid(bufferstr, 3, arx2))
                    bufferstr = Right(bufferstr, Len(bufferstr) - arx2 - 2)
                    Call oModSxd(avIndex).WriteSxdObject()
                    sObjStr.BeginAdd()
                    If Len(SelectStr) = 0 Then
                        SelectStr = AllSp & LastRec & LastRec
                    End If
                    Mid(SelectStr, 2 * llnff + 1, llnff) = LastRec
                End While
            End While
            Call Closef(handle1, erkod1)

            Dim atype1 As Short
            atype1 = 3
            ' Paste always records undo type 3, with no -3 variant.
            Call oModSxd1(avIndex).PutNowUndoString(atype1, SelectStr)
            rv = True
            DeleteFile(tmpfl)
            '
            zo = oDim(avIndex).CopyCYRAZOClipboardExtra
            If UboundByteX(zo) <> 0 Then
                Dim z3 As Short
                z3 = FreeFile()
                tmpfl = GetTempFile("~gv", oDim(avIndex).sWorkDir)
                DeleteFile(tmpfl)
                FileOpen(z3, tmpfl, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
                FilePut(z3, zo)
                FileClose(z3)
                Dim gh As Int32
                ' The extra data is loaded only after all records are written, with the current
                ' oHandle.Handle value passed to GetExternalData.
                gh = oHandle(avIndex).Handle
                Call GetExternalData(tmpfl, gh, False)
                DeleteFile(tmpfl)
            End If
            tmpfl = Nothing
        End If
        Return rv
    End Function

#End Region

    ''' <summary>
    ''' Acts only when firstdr is nonzero and no stretch is active. A pending undostr is wrapped
    ''' with code 13 and the extend string, then pushed to the undo buffer, turned into a selection
    ''' through addinselstr, or dropped, by the branches below.
    ''' </summary>
    Sub NearMatchange(ByRef firstdr As Short, ByRef StretchOn As Short, ByRef matchange As Short, ByRef transdone As Short, ByRef eraseon As Short, ByRef BlockOn As Short, ByRef undostr As String, ByRef redostr As String, ByRef extnds As String, ByRef extendoff As Short, ByRef extendon As Short, ByRef redoon As Short, ByRef refrxyz As Short, ByRef BreakOff As Short, ByRef oldxyz As String, ByRef bufmin As Single, ByRef bufmax As Single)
        Dim bndnwhn As Short
        Dim bxc As Short
        Dim addkind As Short

        If (firstdr <> 0 And StretchOn = 0) Then
            If (matchange <> 0) Then
                transdone = 1
                Call oModSxd(avIndex).EraseSelStr()
            End If
            If (eraseon <> 0 And BlockOn = 0) Then
                Call oModSxd(avIndex).EraseSelStr()
            End If
            If (Len(undostr) <> 0) Then
                bxc = 13
                ' Layout: Mki(13), Mki of the length of extnds, extnds, then the original undo
                ' data.
                undostr = Mki(bxc) + Mki(Len(extnds)) + extnds + undostr
                '
                If ((extendoff = 1 And extendon <> 0) Or (redoon = 1 And refrxyz = 1) Or refrxyz = 2 Or BreakOff = 1) Then
                    bndnwhn = 1
                    ' Afterwards extnds and redoon are cleared. The selection is erased only for a
                    ' refresh with no break.
                    Call oModSxd1(avIndex).UndoBuffer(bndnwhn, undostr)
                    extnds = Nothing
                    redoon = 0
                    If (refrxyz <> 0 And BreakOff = 0) Then
                        refrxyz = 0
                        Call oModSxd(avIndex).EraseSelStr()
                    End If
                ElseIf (refrxyz = 1) Then
                    refrxyz = 0
                    oldxyz = Nothing
                    redostr = Nothing
                    Call oModSxd(avIndex).EraseSelStr()
                    '
                    Call oModSxd2(avIndex).addinselstr(redostr, undostr, bufmin, bufmax, addkind)
                End If
                ' undostr is cleared on every path, including the one where neither branch used
                ' it.
                undostr = Nothing
            End If
        End If
    End Sub

    '
    Sub NearExplodeBpolyStr(ByRef BpolyStr As String, ByRef ExplodeOn As Short, ByRef sProperties() As String)
        Dim irthe1 As Short

        ' BpolyStr is drawn as a polyline and exploded only in explode mode; in every case it is
        ' cleared afterwards.
        If (Len(BpolyStr) <> 0 And ExplodeOn = 1) Then
            irthe1 = 0
            Call oModSxd1(avIndex).NewDrawPolyLine(irthe1, BpolyStr, sProperties)
            Call oModSxd(avIndex).MainExplodeStr()
        End If
        BpolyStr = Nothing

    End Sub


    '
    Sub GetOneTwoEtc(ByRef mhden As Short, ByRef one As Short, ByRef two As Short, ByRef three As Short, ByRef four As Short)

        ' Fills the five arguments with the constants 0 through 4.
        mhden = 0
        one = 1
        two = 2
        three = 3
        four = 4

    End Sub

    '
    Sub NearSnapGridEtc(ByRef energty As Short, ByRef FastTextOn As Short, ByRef energbuf As String, ByRef delcmnd As Short, ByRef OrthoOn As Short, ByRef GridOn As Short, ByRef SnapOn As Short, ByRef PlaneOn As Short)

        ' For toggle codes 104, 105, 106 and 134, a Mki command code chosen by the current state
        ' is appended to energbuf; for example, 105 with OrthoOn = 1 appends Mki(59), otherwise
        ' Mki(58).
        If (energty = 104) Then
            If (FastTextOn = 1) Then
                energbuf = energbuf & Mki(47)
            Else
                energbuf = energbuf & Mki(46)
            End If
        ElseIf (energty = 105) Then
            If (OrthoOn = 1) Then
                energbuf = energbuf & Mki(59)
            Else
                energbuf = energbuf & Mki(58)
            End If
        ElseIf (energty = 106) Then
            If (GridOn = 1) Then
                energbuf = energbuf & Mki(89)
            Else
                energbuf = energbuf & Mki(87)
            End If
        ElseIf (energty = 107) Then
            ' Snap is the odd case: when it is off, Mki(90) is appended, and when it is on, SnapOn
            ' is just cleared and nothing is appended.
            If (SnapOn = 0) Then
                energbuf = energbuf & Mki(90)
            Else
                SnapOn = 0
            End If
        ElseIf (energty = 134) Then
            If (PlaneOn = 1) Then
                energbuf = energbuf & Mki(136)
            Else
                energbuf = energbuf & Mki(135)
            End If
        End If
        ' delcmnd is set to 1 for every energty, including codes not listed above.
        delcmnd = 1

    End Sub


    Sub CancelStringS(ByRef SelectStr As String, ByRef SelRecs As Short, ByRef drawchange As Short, ByRef flcnt As Short, ByRef refreshz As Short, ByRef VertexSel As String, ByRef LVSel As String, ByRef VertRec As Short, ByRef BakRnd As Short, ByRef SelectV As Short, ByRef sProperties() As String)

        ' A nonempty vertex selection is kept in LVSel before being cancelled; an empty one leaves
        ' LVSel as it was.
        If (Len(VertexSel) <> 0) Then
            LVSel = VertexSel
        End If
        Call oModSxd1(avIndex).CancelVertexSel(VertexSel, VertRec, BakRnd, SelectV, sProperties)
        Call oModSxd1(avIndex).CancelSelectStr(SelectStr, drawchange, flcnt, refreshz)
        SelRecs = 0

    End Sub
    '

    Sub NearChange(ByRef ChangeOn As Short, ByRef ChangeW As Single, ByRef firstdr As Short, ByRef noselected As Short, ByRef aaChange As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef kindpos As Short, ByRef SelectStr As String, ByRef redoon As Short, ByRef drawtrans As Short, ByRef tmp1() As Short)
        '
        If (firstdr = -1) Then
            FileClose(iChangeFile)
            If (noselected = 1 And redoon = 0) Then
                ' Only a replay session that is not a redo deletes its file and decrements
                ' aaChange, so the counter matches the files left on disk.
                Kill(sChangeFileName)
                aaChange = aaChange - 1
            End If
            sChangeFileName = Nothing
            sChangeRec = Nothing
            iChangeRecNo = 0
            Exit Sub
        End If
        '
        Dim soff1 As Short
        Dim soffarr As Short
        Dim ssegkm2 As Short
        Dim soff01 As Short
        Dim soff3 As Short
        Dim i4 As Short
        Dim anor1 As Short
        Dim arx1 As Short
        Dim str2 As String
        Dim recstr As String
        Dim dimstr As Short
        dimstr = 12
        '
        firstdr = firstdr + 1
        If (firstdr = 1) Then
            If (noselected = 0 Or redoon = 1) Then
                aaChange = aaChange + 1
                anor1 = 22
                ' The undo entry is Mki(22), one character for ChangeOn, Mks of ChangeW, then
                ' SelectStr; ChangeUndoRedo later strips those 5 middle characters.
                str2 = Mki(anor1) & Chr(ChangeOn) & Mks(ChangeW) & SelectStr
                arx1 = 1
                Call oModSxd1(avIndex).UndoBuffer(arx1, str2)
                str2 = Nothing
            End If
            sChangeFileName = oDim(avIndex).sWorkDir & "~CH" & Fnsti(aaChange) & ".tmp"
            iChangeRecNo = 0
            ' FileFree supplies the file number stored in iChangeFile for the whole session.
            Call FileFree(iChangeFile)
            sChangeRec = Space(dimstr)
            FileOpen(iChangeFile, sChangeFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
        End If
        '
        iChangeRecNo = iChangeRecNo + 1
        ' Record n begins at byte (n - 1) * 12 + 1; the third record, for example, starts at byte
        ' 25.
        FileGet(iChangeFile, sChangeRec, (iChangeRecNo - 1) * dimstr + 1)
        ' A read past the end can leave sChangeRec empty, and it must be reset to 12 spaces before
        ' it is used.
        If (Len(sChangeRec) = 0) Then
            sChangeRec = Space(dimstr)
        End If
        '
        recstr = sChangeRec
        ' These LibMemory calls locate recstr's data and tmp1's first element, then step kindpos
        ' into tmp1. The resulting soff1/soff3 pair marks the 12 bytes that are copied.
        LibMemory.SegOffStr(recstr, ssegkm2, soff01)
        LibMemory.SegofDynar(VarPtr(tmp1, 0), ssegkm, soffarr)
        i4 = kindpos
        LibMemory.AddToOffset(ssegkm, soffarr, i4, soff1, soff3)
        If (noselected = 0 Or redoon = 1) Then
            LibMemory.MoveBytesToString(dimstr, soff1, soff3, recstr)
            ' LSet pads or trims recstr to the buffer's 12 characters, so each write fills exactly
            ' one record slot.
            sChangeRec = LSet(recstr, Len(sChangeRec))
            FilePut(iChangeFile, sChangeRec, (iChangeRecNo - 1) * dimstr + 1)
        Else
            LibMemory.MoveBytesFromString(dimstr, recstr, soff1, soff3)
        End If
        recstr = Nothing
        ' drawtrans is set on every call that does not close the session.
        drawtrans = 1

    End Sub

    '
    Sub ChangeUndoRedo(ByRef kind As Short, ByRef redostr As String, ByRef SelectStr As String, ByRef noselected As Short, ByRef redoon As Short, ByRef ChangeOn As Short, ByRef ChangeW As Single, ByRef drawchange As Short, ByRef energbuf As String)
        '
        If (kind = 22) Then 'undo
            ' Undo appends Mki(31) and saves the payload under code 23 as redostr, so a later redo
            ' gets the same ChangeOn and width bytes back. With noselected = 1 and redoon = 0,
            ' NearChange then replays from the file and deletes it at the end.
            energbuf = energbuf & Mki(31)
            redostr = Mki(23) & SelectStr
            SelectStr = Right(SelectStr, Len(SelectStr) - 5)
            noselected = 1
            redoon = 0
            ChangeOn = 1
            drawchange = 2
        ElseIf (kind = 23) Then 'redo
            ' Redo reads ChangeOn from character 1 and the width from characters 2 to 5 before
            ' stripping them. With redoon = 1, NearChange records again and keeps its file.
            ChangeOn = Asc(Mid(SelectStr, 1, 1))
            ChangeW = cvs(Mid(SelectStr, 2, 4))
            SelectStr = Right(SelectStr, Len(SelectStr) - 5)
            drawchange = 2
            redostr = Nothing
            noselected = 1
            redoon = 1
        End If
        '
    End Sub

    '
    Public Sub ShowWall(ByRef enk As Short, ByRef WallW As Single, ByRef FirstX As Single, ByRef FirstY As Single, ByRef Secndx As Single, ByRef Secndy As Single, ByRef newxe As Single, ByRef newye As Single, ByRef atr As Short, ByRef sProperties() As String)
        Dim outx1 As Single
        Dim outy1 As Single

        ' OffsetLinePoint turns the width and cursor into an offset (outx1, outy1). The corners
        ' are first, second, second plus offset, then first plus offset; for first (0,0), second
        ' (10,0) and offset (0,2), that gives (0,0), (10,0), (10,2), (0,2).
        oModSxd1(avIndex).OffsetLinePoint(FirstX, FirstY, Secndx, Secndy, WallW, newxe, newye, outx1, outy1)
        '
        ShowSaveParallilogrammo(enk, FirstX, FirstY, Secndx, Secndy, Secndx + outx1, Secndy + outy1, FirstX + outx1, FirstY + outy1, atr, sProperties)

    End Sub


    '
    Sub ShowDim(ByRef WallW As Single, ByRef FirstX As Single, ByRef FirstY As Single, ByRef Secndx As Single, ByRef Secndy As Single, ByRef newxe As Single, ByRef newye As Single, ByRef atr As Short, ByRef sProperties() As String)
        Dim enk As Short
        Dim outx1 As Single
        Dim outy1 As Single
        '
        enk = 3
        oModSxd1(avIndex).OffsetLinePoint(FirstX, FirstY, Secndx, Secndy, WallW, newxe, newye, outx1, outy1)
        ShowSaveParallilogrammo(enk, FirstX, FirstY, Secndx, Secndy, Secndx + outx1, Secndy + outy1, FirstX + outx1, FirstY + outy1, atr, sProperties)

    End Sub


    '
    Public Sub ShowSaveParallilogrammo(ByRef ekind As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef x4 As Single, ByRef y4 As Single, ByRef atr As Short, ByRef sProperties() As String)
        Dim sonval As Single
        Dim lin As String
        Dim sondbuf As Short
        Dim sonnum As Short
        Dim sonlon As Single
        '
        sonval = 0.0#
        ' Kind 0 only shows the outline. Kind 2 also saves it as a closed four-segment polyline at
        ' z = 0, kind 1 writes four separate lines, and kind 3 measures a side and places a
        ' dimension.
        If (ekind = 0 Or ekind = 2) Then
            oModSxd1(avIndex).ShowParallilogrammo(x1, y1, x2, y2, x3, y3, x4, y4, atr)

            If (ekind = 2) Then
                lin = Nothing
                sondbuf = 3
                oModSxd2(avIndex).AddInPolyline(lin, x1, y1, sonval, x2, y2, sonval, sonnum)
                oModSxd2(avIndex).AddInPolyline(lin, x2, y2, sonval, x3, y3, sonval, sonnum)
                oModSxd2(avIndex).AddInPolyline(lin, x3, y3, sonval, x4, y4, sonval, sonnum)
                oModSxd2(avIndex).AddInPolyline(lin, x4, y4, sonval, x1, y1, sonval, sonnum)
                oModSxd1(avIndex).NewDrawPolyLine(sondbuf, lin, sProperties)
                lin = Nothing
            End If

        ElseIf (ekind = 1) Then
            oModSxd1(avIndex).WriteLinesPoints(x1, y1, sonval, x2, y2, sonval)
            oModSxd1(avIndex).WriteLinesPoints(x2, y2, sonval, x3, y3, sonval)
            oModSxd1(avIndex).WriteLinesPoints(x3, y3, sonval, x4, y4, sonval)
            oModSxd1(avIndex).WriteLinesPoints(x4, y4, sonval, x1, y1, sonval)
        ElseIf (ekind = 3) Then
            ' The length from corner 1 to corner 4 is the offset length, which is passed to
            ' PutOneDim as the dimension value together with corners 1, 2 and 3.
            oMath(avIndex).Distance(x1, y1, x4, y4, sonlon)

            Call PutOneDim((Nothing), lin, x1, y1, x2, y2, atr, sonlon, x3, y3, sProperties)
        End If
        '

    End Sub


End Class

' Collects drawing-session helpers that reach shared services through the prgGlobals collections,
' always indexed by avIndex, which falls back to prgGlobals.o_index while no index has been set.
' The helpers cover several jobs: copying dimension settings out, choosing a snap point on a
' segment, testing a transformation matrix against identity and serializing it, packing and
' unpacking selection-stack handles, computing a scroll-bar position, and reading bounds from
' block files. UndoBuffer is the stateful part. Its Static counters live with each instance and
' persist between calls. They track an open temporary undo file and a sliding window of record
' numbers that ClearUndo and the recorder path feed into.
Partial Friend Class cModSxd1

    ''' <summary>
    ''' Backing value for avIndex; zero means "not yet assigned", so the getter substitutes the
    ''' global index.
    ''' </summary>
    Private m_Index As Integer

    Public Property avIndex() As Integer
        Get
            ' Zero is treated as unset, so an index explicitly set to 0 is replaced by
            ' prgGlobals.o_index on the next read and then kept.
            If m_Index = 0 Then
                m_Index = prgGlobals.o_index
            End If

            Return m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property

    Private arrpull() As Short
    Private titpull() As String
    Private currnt() As Short
    Private cmndbut() As Short
    Private pictfl() As String
    Private batr() As Short
    Private statb() As Short
    Private pictTtl() As String

    Private btx1() As Short
    Private bty1() As Short
    Private btx2() As Short
    Private bty2() As Short
    Private nocom() As Short
    Private kindb() As Short

    Private ty1 As Int32
    Private tx1 As Int32
    Private tx2 As Int32
    Private ty2 As Int32
    Private barYpos As Short
    Private barXpos As Short
    Private mxb As Short
    Private filnb As Single
    Private dchrS As String

    Private BlockLib As Short
    Private DTStyle As Short
    Private DTxtScl As Single
    Private Dakr As Single
    Private AngSynt, DimScale As Single
    Private AngT, DimT As String
    Private DimTadOn As Short
    Private DimTihOn As Short
    Private DimTsz As Single
    Private DimAsz As Single
    Private DimExe As Single
    Private DimVertToLine As Short

    Private DimExo As Single
    Private DimSynt As Single
    Private DimArrow As Short
    Private DimUnitFormat As CyrazoUnitFormat
    Private DimFractionalTick As Integer
    Private DimAngularUnitFormat As CyrazoAngularUnitFormat



    Public Sub GetDimensionParam(ByRef mDimScale As Single, ByRef mDimTadOn As Short, ByRef mDimTihOn As Short, ByRef mDimAsz As Single, ByRef mDimTsz As Single, ByRef mDimExe As Single, ByRef mDimExo As Single, ByRef mTStyle As Short, ByRef mTxtScl As Single, ByRef mDakr As Single, ByRef mDimT As String, ByRef mDimSynt As Single, ByRef mAngT As String, ByRef mAngSynt As Single, ByRef mDimArrow As Short, ByRef mTextWX As Single, ByRef mTextHY As Single, ByRef mDimVertToLine As Short)
        ' SetDimensionProperties runs before the private dimension fields are copied into the
        ' ByRef outputs, so the copies reflect whatever it leaves in them.
        SetDimensionProperties()
        mDimScale = DimScale
        mDimTadOn = DimTadOn
        mDimTihOn = DimTihOn
        mDimVertToLine = DimVertToLine

        mDimAsz = DimAsz
        mDimTsz = DimTsz
        mDimExe = DimExe
        mDimExo = DimExo
        mTStyle = DTStyle
        mTxtScl = DTxtScl
        mDakr = Dakr
        mDimT = DimT
        mDimSynt = DimSynt
        mAngT = AngT
        mAngSynt = AngSynt
        mDimArrow = DimArrow
        ' The text width and height do not come from fields; they are obtained from
        ' oModSxd2.InfoTextStyle for the current text style DTStyle.
        prgGlobals.oModSxd2(avIndex).InfoTextStyle(DTStyle, mTextWX, mTextHY)
    End Sub

    ''' <summary>
    ''' pointOn picks the snap rule: 1 is the nearer endpoint to the pick point (kx, ky), 2 is the
    ''' segment center, and 3 is the pick point itself when CheckPointOnLine reports it on the line,
    ''' else the nearer endpoint. A value of 0 or any value outside 1 to 3 leaves NewX and NewY
    ''' unchanged. Example: for segment (0,0)-(10,0) and pick (3,1), mu4 is about 3.16 and mu3 about
    ''' 7.07, so rule 1 returns (0,0).
    ''' </summary>
    Public Sub endpointmth(ByRef pointOn As Short, ByRef x1m As Single, ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, ByRef kx As Single, ByRef ky As Single, ByRef NewX As Single, ByRef NewY As Single)
        Dim mu3, mu4 As Single
        If pointOn = 0 Then Exit Sub
        ' A zero-length segment returns its first point for every nonzero mode, before any
        ' distance or center call.
        If x1m = x2m And y1m = y2m Then
            NewX = x1m
            NewY = y1m
            Exit Sub
        End If
        Select Case pointOn
            Case 1
                prgGlobals.oMath(avIndex).Distance(x1m, y1m, kx, ky, mu4)
                prgGlobals.oMath(avIndex).Distance(x2m, y2m, kx, ky, mu3)
                ' The comparison is strict, so a pick equidistant from both ends snaps to the
                ' second endpoint.
                If mu4 < mu3 Then
                    NewX = x1m
                    NewY = y1m

                    Exit Sub
                End If

                NewX = x2m
                NewY = y2m

                Exit Sub
            Case 2
                prgGlobals.oMath(avIndex).LineCenter(x1m, y1m, x2m, y2m, NewX, NewY)
                Exit Sub
            Case 3
                Dim mu5 As Single
                mu5 = 0
                ' Only a result of exactly 1 in mu5 selects the pick point; any other value falls
                ' through to the nearest-endpoint test below.
                prgGlobals.oMath(avIndex).CheckPointOnLine(x1m, y1m, x2m, y2m, kx, ky, mu5)
                If mu5 = 1 Then
                    NewX = kx
                    NewY = ky
                    Exit Sub
                End If
                prgGlobals.oMath(avIndex).Distance(x1m, y1m, kx, ky, mu4)
                prgGlobals.oMath(avIndex).Distance(x2m, y2m, kx, ky, mu3)
                If mu4 < mu3 Then
                    NewX = x1m
                    NewY = y1m
                    Exit Sub
                End If
                NewX = x2m
                NewY = y2m
                Exit Sub
        End Select
    End Sub

    '...Check if the Block Inside's Transformation matrix
    '...is Identity
    Public Sub GetBlocksTransformInside(ByRef mi As Single, ByRef mj As Single, ByRef BLKT2(,) As Single, ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short, ByRef Tmat2d(,) As Single, ByRef btrns As Short)
        ' y counts the cells of the 1..mi by 1..mj block that match identity, where diagonal cells
        ' need LibMath.Fnzero(value - 1) = 1 and off-diagonal cells need LibMath.Fnzero(value) =
        ' 1. Each cell is also copied into Tmat2d. Index 0 rows and columns are neither copied nor
        ' tested.
        Dim y As Single
        Dim x As Single
        y = 0
        For x = 1 To mi
            For i As Single = 1 To mj
                Tmat2d(x, i) = BLKT2(x, i)
                If (x = i And LibMath.Fnzero(BLKT2(x, i) - 1) = 1) Or (x <> i And LibMath.Fnzero(BLKT2(x, i)) = 1) Then y = y + 1
            Next i
        Next x

        ' Only when every tested cell matches (for a 3 by 3 block, y = 9) is BLKtrans cleared and
        ' both matrices reset by MATidn; otherwise BLKtrans passes through unchanged to btrns.
        If y = mi * mj Then
            BLKtrans = 0
            LibMath.MATidn(BLKT2)
            LibMath.MATidn(Tmat2d)
        End If
        btrns = BLKtrans
    End Sub

    ''' <summary>
    ''' Writes every element of t, row by row from index 1 to its upper bounds, through LibMath.Mks
    ''' into trns. bu counts cells matching identity under the Fnzero test, and bx counts cells
    ''' matching exactly. When all cells pass the Fnzero test, BLKtrans becomes 0 and t is reset to
    ''' identity.
    ''' </summary>
    Public Sub MakeTransString(ByRef t(,) As Single, ByRef trns As String, ByRef BLKtrans As Short)

        Dim x As Int32
        Dim i As Int32

        Dim btrans As Short
        Dim bm As Int32
        Dim bi As Int32
        Dim bu As Single
        Dim bx As Single
        Dim intf4 As cAddString

        intf4 = New cAddString
        Do
            ' btrans snapshots BLKtrans at the start of each pass; the loop repeats whenever this
            ' pass changed BLKtrans or forced btrans to -1, so trns is rebuilt from the reset
            ' matrix. Example: an exact identity arriving with BLKtrans = 1 gets a second pass
            ' that sees BLKtrans already 0 and stops.
            btrans = BLKtrans
            bm = UBound(t, 1)
            bi = UBound(t, 2)

            intf4.BeginAdd()
            bu = 0
            bx = 0
            For x = 1 To bm
                For i = 1 To bi
                    intf4.AddString(LibMath.Mks(t(x, i)))
                    If (x = i And LibMath.Fnzero(t(x, i) - 1) = 1) Or (x <> i And LibMath.Fnzero(t(x, i)) = 1) Then bu = bu + 1
                    If (x = i And t(x, i) = 1) Or (x <> i And t(x, i) = 0) Then bx = bx + 1
                Next i
            Next x
            ' A 3 by 3 matrix (9 cells) gets 28 Chr(0) characters appended after its values; other
            ' sizes get no padding.
            If bm * bi = 9 Then
                intf4.AddString(New String(LibMath.Chr(0), 28))
            End If
            trns = intf4.EndAdd()
            If bu = bm * bi Then
                BLKtrans = 0
                LibMath.MATidn(t)
                ' Cells that passed only the Fnzero test and not the exact test force one more
                ' pass, even when BLKtrans was already 0.
                If bx <> bu Then btrans = -1
            End If
        Loop While (BLKtrans <> btrans)
        intf4 = Nothing
    End Sub

    ''' <summary>
    ''' Reads maxkvd pairs from open file number flj, an integer code followed by a text, and stores
    ''' each as Mki(code) followed by the text. The text is passed through LibGen.dejikena first.
    ''' Entries fill sxdk(1) to sxdk(maxkvd), so the array must already have at least that upper
    ''' bound.
    ''' </summary>
    Public Sub loadsxdmenu(ByRef flj As Short, ByRef maxkvd As Short, ByRef sxdk() As String)
        Dim s As Single
        Dim kvd As Short                    'sxdkod
        Dim i5 As String

        For s = 1 To maxkvd
            Input(flj, kvd)

            Input(flj, i5)
            LibGen.dejikena(i5)
            sxdk(s) = LibMath.Mki(kvd) + i5
        Next s

    End Sub

    Public Sub ClearUndo()
        Dim Energy As Int16
        Dim undostr As String
        ' Mode 3 is the clear request. With both the recorder and undo/redo on, UndoBuffer returns
        ' at its empty-string check before reaching the clear code.
        Energy = 3
        undostr = Nothing
        UndoBuffer(Energy, undostr)
    End Sub

    'ENERGY = 1 = record new changes (Undo)
    'ENERGY = 2 = read back (Redo)
    'ENERGY = 3 = clear the undo file
    Public Sub UndoBuffer(ByRef energ As Int16, ByRef undostr As String)
        ' The Static counters persist between calls. nt is 1 while the undo file is open, and nu
        ' is the current record number. nw is the oldest record number still readable, ns is the
        ' record number after which slots start being recycled, and nx is the next slot to
        ' recycle, cycling 1 to MaxSeg.
        Static ns As Short
        Static nt As Short
        Static nu As Short
        Static nw As Short
        Static nx As Short
        Dim unden As Single
        Dim Limitin As Int16
        Dim UndoRecStr As String
        Dim ksegNor, seglen, segNor As Short
        Dim BufStr As String
        Dim savearr() As Short
        Dim CloseRet, HeaderRet, OpenRet, WriteRet, SizeRet, ReadRet As Short

        ' While paused, nothing is stored; only the change flags are raised, and not for clear
        ' (3), peek (4), or a mode-2 request with no records left.
        If prgGlobals.oDim(avIndex).UndoPause Then
            If Not (energ = 3) And Not (energ = 4) Then
                If Not (energ = 2 And nu = 0) Then
                    prgGlobals.oDim(avIndex).DrawingChange = True
                    prgGlobals.oDim(avIndex).IsChanged = True
                End If
            End If
            Exit Sub
        End If

        Dim RetNumber As CyrazoUndo
        Dim redocorr As Single
        Dim MaxSeg As Short = 3000
        Dim UndoFile As String = prgGlobals.oDim(avIndex).sWorkDir & UCase("AVX") & ".tmp"
        Dim UndoHead As String = LibMath.Chr(1) & "C"
        Dim AllSp As String
        Dim savecor As Single
        Dim CurCode As Short
        Dim NoPath As Short
        Dim StreamRet As Short
        Dim MyStrTmp As String
        Dim VarPtrTmp As Int32

        redocorr = 1
        ' With the recorder and undo/redo both on, entries are first routed through the recorder;
        ' otherwise the request goes straight to the normal path at Cont4.
        If Not (prgGlobals.oCyrazo(avIndex).UndoRecorderOn And prgGlobals.oProp(avIndex).UndoRedoOn) Then GoTo Cont4
        If Len(undostr) = 0 Then Exit Sub

        MyStrTmp = Mid(undostr, 1, 2)
        ' Entries whose leading code has magnitude 3 go to UndoRec_Add and return without touching
        ' the undo file.
        If System.Math.Abs(LibMath.cvi(MyStrTmp)) = 3 Then
            prgGlobals.oDim(avIndex).UndoRec_Add()
            Exit Sub
        End If
        Limitin = energ
        UndoRecStr = undostr
        ' A non-empty value from UndoRec_Get is wrapped as one mode-1 entry: code 3, or -3 when
        ' ContinueUndo is set, then GetAllSp, then the recorded text. NoPath = 1 makes the ending
        ' jump back to RecorderOff afterwards.
        undostr = prgGlobals.oDim(avIndex).UndoRec_Get()
        If Len(undostr) <> 0 Then
            energ = 1

            AllSp = prgSxd4.GetAllSp()
            If (prgGlobals.oCyrazo(avIndex).ContinueUndo) Then
                undostr = LibMath.Mki(-3) & AllSp & undostr
            Else
                undostr = LibMath.Mki(3) & AllSp & undostr
            End If
            NoPath = 1
            GoTo UndoSet_Ret
        End If
' Turns the recorder off and deletes its record. It then restores the caller's mode and string, so
' one call can store the recorded group and then the original request.
RecorderOff:
        prgGlobals.oCyrazo(avIndex).SetUndoRecorderOn(False)
        prgGlobals.oDim(avIndex).UndoRec_Delete()
        energ = Limitin
        undostr = UndoRecStr
Cont4:
        If Not (energ = 3) And Not (energ = 4) Then
            ' A mode-2 request with nu = 0 returns an empty string and leaves the change flags
            ' untouched.
            If energ = 2 And nu = 0 Then
                undostr = Nothing
                Exit Sub
            End If
            prgGlobals.oDim(avIndex).DrawingChange = True
            prgGlobals.oDim(avIndex).IsChanged = True
        End If
        NoPath = 2

UndoSet_Ret:
        ' With undo/redo off, an open file is closed and deleted, and control returns through
        ' NoPath without storing anything.
        If prgGlobals.oProp(avIndex).UndoRedoOn Then GoTo Cont6
        If nt <> 1 Then GoTo UndoSet_Back
        CloseRet = 3
        GoTo CloseFile
Close3_Done:
        LibFileIO.DeleteFile(UndoFile)
UndoSet_Back:
        Select Case NoPath
            Case 1
                GoTo RecorderOff
            Case 2
                Exit Sub
        End Select
        MsgBox("UndoSet_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)

Cont6:
        If energ <> 1 Then GoTo Cont12

        ' Under ContinueUndo the entry's leading two-byte code is made negative in place before it
        ' is written.
        If prgGlobals.oCyrazo(avIndex).ContinueUndo Then
            MyStrTmp = Mid(undostr, 1, 2)
            CurCode = LibMath.cvi(MyStrTmp)
            If CurCode > 0 Then
                CurCode = -CurCode
                Mid(undostr, 1, 2) = LibMath.Mki(CurCode)
            End If
        End If
        prgGlobals.oModSxd(avIndex).EraseRedoStr()

        ' The first write after the file was closed starts over: it resets nu, deletes any old
        ' file, writes the header sized MaxSeg (mode 8), opens the file (mode 3) and resets the
        ' window counters.
        If nt <> 0 Then GoTo Cont8

        nu = 0
        LibFileIO.DeleteFile(UndoFile)
        HeaderRet = 4
        GoTo SetHeader
Header_Done:
        OpenRet = 5
        GoTo OpenFile
Open_Done:
        nt = 1
        nw = 1
        ns = MaxSeg
        nx = 1

Cont8:
        ' nu is capped at 32766 to stay inside the Short range.
        nu += 1
        If nu > 32766 Then
            nu = 32766
        End If
        ' Once nu passes ns, stream mode 9 is issued for slot nx, and the window start nw and
        ' limit ns each move up by one. Example: record 3001 passes ns = 3000, so slot 1 is used,
        ' nx becomes 2, nw becomes 2 and ns becomes 3001, leaving at most MaxSeg records readable.
        If nu <= ns Then GoTo Cont10
        savecor = 9
        seglen = nx
        StreamRet = 6
        GoTo DoStream
Segment_Done:
        nx += 1
        If nx > MaxSeg Then nx = 1
        nw += 1
        ns += 1
Cont10:
        If energ = 1 Then
            MyStrTmp = Mid(undostr, 1, 2)
            ' The event gets the description of the absolute code, so continuation entries with
            ' negative codes report the same kind.
            RetNumber = prgSxd4.UndoDescription(System.Math.Abs(LibMath.cvi(MyStrTmp)))
            prgGlobals.oModEvents(avIndex).RaiseEventUndo(RetNumber)
        End If
        ' Each record is addressed by the undo header followed by Mki(nu), so reads later look
        ' records up by number.
        BufStr = UndoHead & LibMath.Mki(nu)
        unden = Len(undostr)
        seglen = LibMath.Fni(unden)
        ' The Short buffer is sized from half the string length plus a spare; for example, a
        ' 7-character string gives ReDim savearr(4).
        ReDim savearr(Int(unden / 2) + 1)
        LibMemory.StoArrString(savearr, redocorr, unden, undostr)
        VarPtrTmp = modUpgradeFunctions.VarPtr(savearr, 0)
        LibMemory.SegofDynar(VarPtrTmp, ksegNor, segNor)
        WriteRet = 7
        GoTo WriteString
Write_Done:
        Erase savearr
        GoTo UndoEnd

Cont12:
        If Not (energ = 2 Or energ = 4) Then GoTo Cont18
        ' A read happens only while the file is open and nu has not dropped below the oldest
        ' readable record nw; otherwise undostr is cleared.
        If Not (nu >= nw And nt = 1) Then GoTo Cont17
        seglen = 0
        BufStr = UndoHead & LibMath.Mki(nu)
        SizeRet = 8
        GoTo GetSize
Size_Done:
        ' A size of 0 from stream mode 5 means no stored record, and undostr is returned as it
        ' stood.
        If seglen = 0 Then GoTo UndoEnd
        unden = LibMath.Fnr(seglen)
        ReDim savearr(Int(unden / 2) + 1)
        VarPtrTmp = modUpgradeFunctions.VarPtr(savearr, 0)
        LibMemory.SegofDynar(VarPtrTmp, ksegNor, segNor)
        ReadRet = 9
        GoTo GetUndoStr
Read_Done:
        LibMemory.ApoArrString(savearr, redocorr, unden, undostr)
        Erase savearr
        If energ = 2 Then
            MyStrTmp = Mid(undostr, 1, 2)
            RetNumber = prgSxd4.UndoDescription(System.Math.Abs(LibMath.cvi(MyStrTmp)))
            ' A Create_u description is reported to the redo event as Unerase_u.
            If RetNumber = CyrazoUndo.Create_u Then RetNumber = CyrazoUndo.Unerase_u
            prgGlobals.oModEvents(avIndex).RaiseEventRedo(RetNumber)
        End If
        ' Mode 4 is a peek: the record is returned without moving nu, and energ is replaced by nu,
        ' the current record count.
        If energ = 4 Then GoTo Cont16
        ' Mode 2 consumes the record; once nu drops below nw, nothing readable remains, so the
        ' file is closed and deleted.
        nu -= 1
        If nu >= nw Then GoTo UndoEnd
        CloseRet = 10
        GoTo CloseFile
Close10_Done:
        LibFileIO.DeleteFile(UndoFile)
        GoTo UndoEnd
Cont16:
        energ = nu
        GoTo UndoEnd
Cont17:
        undostr = Nothing
        If energ <> 4 Then GoTo UndoEnd
        ' A peek with nothing to read returns energ = 0 with an empty string.
        energ = 0
        GoTo UndoEnd
Cont18:
        ' Mode 3 closes and deletes the file only when it is open; other modes reaching here just
        ' end.
        If energ <> 3 OrElse nt <> 1 Then GoTo UndoEnd
        CloseRet = 11
        GoTo CloseFile
Close11_Done:
        LibFileIO.DeleteFile(UndoFile)
UndoEnd:
        If NoPath = 2 Then
            BufStr = Nothing
            UndoHead = Nothing
            UndoFile = Nothing
        End If
        ' NoPath 1 belongs to the recorder pass and goes back to RecorderOff to process the
        ' original request. The message below shows only when NoPath holds neither value.
        Select Case NoPath
            Case 1
                GoTo RecorderOff
            Case 2
                Exit Sub
        End Select
        MsgBox("UndoSet_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)

        '/////////////////////////////////////////////////
        'Stream subroutines
        '/////////////////////////////////////////////////
SetHeader:
        savecor = 8
        seglen = MaxSeg
        StreamRet = 12
        GoTo DoStream
SetHeader_Ret:
        If HeaderRet = 4 Then GoTo Header_Done
        MsgBox("setheader_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
OpenFile:
        savecor = 3
        StreamRet = 13
        GoTo DoStream
OpenFile_Ret:
        If OpenRet = 5 Then GoTo Open_Done
        MsgBox("openfile_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
CloseFile:
        ' nt is cleared before the close call, so the next mode-1 entry reopens the file and
        ' writes a fresh header.
        nt = 0
        savecor = 4
        StreamRet = 14
        GoTo DoStream
CloseFile_Ret:
        Select Case CloseRet
            Case 3
                GoTo Close3_Done
            Case 10
                GoTo Close10_Done
            Case 11
                GoTo Close11_Done
        End Select
        MsgBox("closefile_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
WriteString:
        savecor = 1
        StreamRet = 15
        GoTo DoStream
WriteString_Ret:
        If WriteRet = 7 Then GoTo Write_Done
        MsgBox("writestring_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
GetSize:
        savecor = 5
        StreamRet = 16
        GoTo DoStream
GetSize_Ret:
        If SizeRet = 8 Then GoTo Size_Done
        MsgBox("getsize_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
GetUndoStr:
        savecor = 0
        StreamRet = 17
        GoTo DoStream
GetUndoStr_Ret:
        If ReadRet = 9 Then GoTo Read_Done
        MsgBox("getundostr_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)

DoStream:
        ' All file access goes through oXmem.Stream with the current seglen, BufStr and savearr.
        ' StreamRet then selects which return label continues.
        prgGlobals.oXmem(avIndex).Stream(UndoFile, seglen, BufStr, savecor, 0, savearr)
        ' During energ 2, every stream call other than the read (savecor 0) and the close after
        ' the last read empties undostr.
        If Not (savecor = 0) And energ = 2 And Not (savecor = 4 And CloseRet = 10) Then undostr = Nothing

        Select Case StreamRet
            Case 6
                GoTo Segment_Done
            Case 12
                GoTo SetHeader_Ret
            Case 13
                GoTo OpenFile_Ret
            Case 14
                GoTo CloseFile_Ret
            Case 15
                GoTo WriteString_Ret
            Case 16
                GoTo GetSize_Ret
            Case 17
                GoTo GetUndoStr_Ret
        End Select
        MsgBox("returnbak_Ret error at UndoBuffer", MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' m2 is zeroed, then passed with the stored mouse coordinates to gMouse in mode 3; the result
    ''' is gMouse's return value.
    ''' </summary>
    Public Function MouseNow(ByRef m2 As Short) As Boolean

        m2 = 0
        MouseNow = prgGlobals.oModCyrazo(avIndex).gMouse(3, m2, prgGlobals.oDim(avIndex).AvMouseX, prgGlobals.oDim(avIndex).AvMouseY, True)
        Exit Function
    End Function

    Public Sub ShowIconInformation(ByRef delaycount As Single, ByRef Kcs As String, ByRef StarsTime As Single) ' star string , time star string
    End Sub


    ''' <summary>
    ''' The arguments arrive in x1, x2, y1, y2 order and are stored into tx1, tx2, ty1, ty2.
    ''' </summary>
    Public Sub SetSxdtextW(ByRef atx1 As Int32, ByRef atx2 As Int32, ByRef aty1 As Int32, ByRef aty2 As Int32)
        tx1 = atx1
        tx2 = atx2
        ty1 = aty1
        ty2 = aty2
    End Sub


    ''' <summary>
    ''' Returns in t the bar position, from 1 to barle, of the midpoint of the current range inside
    ''' the full range. Both ranges are normalized by swapping first. Example: barle 100, full range
    ''' 0 to 200 and current range 40 to 60 give a midpoint of 50, maxx 25 and t = 25.
    ''' </summary>
    Public Sub sxdshbara(ByRef barle As Single, ByRef anowmin As Single, ByRef anowmax As Single, ByRef amin As Single, ByRef amax As Single, ByRef t As Short)
        Dim mnowmin, mnowmax As Single
        Dim mmin, mmax As Single
        Dim tnow As Single
        Dim maxx As Single
        mnowmin = anowmin
        mnowmax = anowmax
        If mnowmin > mnowmax Then
            LibMath.Swap(mnowmin, mnowmax)
        End If
        mmin = amin
        mmax = amax
        If mmin > mmax Then
            LibMath.Swap(mmin, mmax)
        End If
        t = 0
        ' A zero barle leaves t at 0. A midpoint on or outside the full range's bounds, when no
        ' earlier test returns, also leaves t at 0.
        If barle <> 0 Then
            ' Values count as equal when LibMath.Fnzero returns 1 for their difference. A
            ' zero-width full range gives 1. A current maximum at the full maximum gives barle,
            ' and this test runs before the minimum test, so a view covering everything returns
            ' barle.
            If LibMath.Fnzero(mmax - mmin) = 1 Then
                t = 1
                Exit Sub
            End If
            tnow = mnowmin + (mnowmax - mnowmin) / 2
            If LibMath.Fnzero(mnowmax - mmax) = 1 Then
                t = barle
                Exit Sub
            End If
            If LibMath.Fnzero(mnowmin - mmin) = 1 Then
                t = 1
                Exit Sub
            End If
            If tnow > mmin And tnow < mmax Then
                maxx = barle * (tnow - mmin) / (mmax - mmin)
                t = Int(System.Math.Abs(maxx))
                ' The proportional value is truncated and then clamped into 1 to barle.
                If t < 1 Then t = 1
                If t > barle Then t = barle
            End If
        End If
    End Sub

    ';////////////////////////////////////////////////////////////////////
    ';////////////////////////////////////////////////////////////////////
    Public Sub PopSelectStr(ByRef CopySelStr As String, ByRef SelectStr As String)
        Dim StackNameNum As Int16
        If Len(CopySelStr) = 0 Then
            SelectStr = Nothing
            Exit Sub
        End If
        Dim Pos As Int32
        Dim StrLen As Int16
        Dim Err As Int16

        ' The handle is 7 characters: the first gives the stack number through Asc, the next four
        ' a position through cvl, and the last two the length through cvi. It is the layout
        ' PushSelectStr builds.
        StackNameNum = LibMath.Asc(Mid$(CopySelStr, 1, 1))
        Pos = LibMath.cvl(Mid$(CopySelStr, 2, 4))
        StrLen = LibMath.cvi(Mid$(CopySelStr, 6, 2))
        ' The buffer is pre-sized to the stored length before PopArrayString fills it; a nonzero
        ' Err returns Nothing instead.
        SelectStr = Space(StrLen)
        prgGlobals.oXmem(avIndex).PopArrayString(SelectStr, StackNameNum, Pos, StrLen, Err)
        If Err Then SelectStr = Nothing
    End Sub
    ';////////////////////////////////////////////////////////////////////
    ';////////////////////////////////////////////////////////////////////
    Public Sub PushSelectStr(ByRef SelectStr As String, ByRef CopySelStr As String)
        Dim StackNameNum As Int16
        If Len(SelectStr) = 0 Then
            CopySelStr = Nothing
            Exit Sub
        End If
        Dim StrLen As Int16
        ' The length is held in an Int16, so a string longer than 32767 characters throws
        ' OverflowException on this assignment.
        StrLen = Len(SelectStr)
        Dim Err As Int16
        Dim Pos As Int32
        prgGlobals.oXmem(avIndex).PushArrayString(SelectStr, StackNameNum, Pos, StrLen, Err)
        If Err = 0 Then
            ' The stack number and position left by PushArrayString are packed with the length
            ' into the 7-character handle that PopSelectStr reads; on error the handle is Nothing.
            CopySelStr = LibMath.Chr(StackNameNum) + LibMath.Mkl(Pos) + LibMath.Mki(StrLen)
        Else
            CopySelStr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Diast receives the array's upper bound, and bytes receives LibMath.Fni of twice that bound;
    ''' an upper bound of 10 gives Diast 10 and passes 20 to Fni. The local named Len shadows the
    ''' Len function inside this method.
    ''' </summary>
    Public Sub ArrayDiastBytes(ByRef Temp() As Short, ByRef bytes As Short, ByRef Diast As Single)
        Dim Len As Single
        Len = UBound(Temp)
        Diast = Len
        Len = Len * 2
        bytes = LibMath.Fni(Len)
    End Sub

    Public Function GetBlockBorder(ByVal fl As String, ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, _
                                   ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single, ByRef bsX As Single, _
                                   ByRef bsY As Single, ByRef bsZ As Single) As Boolean

        Dim x2min, y2min, z2min, x2max, y2max, z2max As Single
        Dim x3Cen, y3Cen, z3Cen As Single
        Dim tx2min, ty2min, tz2min, tx2max, ty2max, tz2max As Single
        Dim lodim, tlodim, ticonN As Short
        Dim TypeDraw As Short
        Dim kseg, segNo As Short

        Dim header As String
        Dim NumLenIns As Short
        Dim LenStr As Short
        Dim NumBlk As Single
        Dim StreamNumber As Int32
        Dim EndOfHead As Int32
        Dim IsInsideEof As Boolean
        Dim SeekPos As Single
        Dim ArrayMatInside(,) As Single
        Dim handle As Short 'open for files,close
        Dim FileMakeBlank As Single
        Dim FileModeCommon As Single
        Dim UnsignedFlag As Short
        Dim tBlocks2() As Short

        ' An empty name returns False. So does FnExist returning 1 or a file size of 0.
        If Len(fl) = 0 Then
            Exit Function
        End If

        If LibFileIO.FnExist(fl) = 1 Then
            Exit Function
        End If
        ReDim ArrayMatInside(3, 3)
        LibMath.MATidn(ArrayMatInside)
        Dim tt As Int32
        LibFileIO.FileSizeX(fl, tt)
        SeekPos = 0
        FileModeCommon = 2
        FileMakeBlank = 1
        If tt = 0 Then Return False
        Dim tBytes() As Byte
        ' The end-of-header offset is found from the whole file's bytes; it stays 0 if the bytes
        ' cannot be read, and then the jump below is skipped.
        If LibMemory.InputAllFileBytes(fl, tBytes) Then
            EndOfHead = prgSxd4.FindEndHeader(tBytes)
        End If


        LibFileIO.Openf(SeekPos, FileModeCommon, fl, handle, UnsignedFlag, FileMakeBlank, False)
        Dim xPositionW As Int32
        xPositionW = 0

        NumBlk = 0
        TypeDraw = 0
        ticonN = 91
        tlodim = 1
        lodim = 1

        ' xPositionW is passed ByRef to each read, and the loop ends only when it reaches the file
        ' size tt.
        Do While xPositionW < tt
            LibFileIO.InputStreamX(handle, xPositionW, header)
            ' The first empty header, seen only once, makes the reader jump to EndOfHead and
            ' continue from there.
            If header = Nothing And IsInsideEof = False Then
                IsInsideEof = True
                If EndOfHead <> 0 Then
                    xPositionW = EndOfHead
                    LibFileIO.InputStreamX(handle, xPositionW, header)
                End If
            End If

            NumBlk = NumBlk + 1

            ' The first record is the file header. Six bounds are parsed starting just after the
            ' "]" & Chr(0) marker, then six more values giving the center and bsX, bsY and bsZ.
            If NumBlk = 1 Then
                NumLenIns = modUpgradeFunctions.InStr(header, "]" & LibMath.Chr(0)) + 2
                LibMath.SixRcvs(header, NumLenIns, x2max, x2min, y2max, y2min, z2max, z2min)
                xMin = x2min
                yMin = y2min
                zMin = z2min
                xMax = x2max
                yMax = y2max
                zMax = z2max

                StreamNumber = 1

                LibMath.SixRcvs(header, NumLenIns, x3Cen, bsX, y3Cen, bsY, z3Cen, bsZ)

                If Not (x3Cen <> 0 Or y3Cen <> 0) Then
                    Continue Do
                End If
            ElseIf Len(header) = 2 Then
                LenStr = LibMath.cvi(header)
                If LenStr <> 0 Then
                    StreamNumber = StreamNumber + 1
                    ReDim tBlocks2(Int(LibMath.Fnr(LenStr) / 2) + 4)
                    LibFileIO.InputArrayStreamX(handle, xPositionW, tBlocks2, LenStr)

                    LibMemory.SegofDynar(modUpgradeFunctions.VarPtr(tBlocks2, 0), kseg, segNo)
                    LibMemory.ResetDrawPos(kseg, segNo, TypeDraw, ticonN)
                    LibMemory.ResetDrawPos(kseg, segNo, lodim, tlodim)


                    prgGlobals.oCyrazo(avIndex).GetMemoryBorder(tBlocks2, ArrayMatInside, tx2min, ty2min, tz2min, tx2max, ty2max, tz2max)
                    LibMath.SwapSingle(tx2min, ty2min, tx2max, ty2max)

                    If StreamNumber = 1 Then
                        xMin = tx2min
                        yMin = ty2min
                        zMin = tz2min
                        xMax = tx2max
                        yMax = ty2max
                        zMax = tz2max
                    Else
                        ' Both corners of each block are merged into the running bounds, so the
                        ' result grows to cover the header box and every block.
                        PrgRest.FindMaxMinXYZ(tx2min, ty2min, tz2min, xMax, xMin, yMax, yMin, zMax, zMin)
                        PrgRest.FindMaxMinXYZ(tx2max, ty2max, tz2max, xMax, xMin, yMax, yMin, zMax, zMin)
                    End If

                    Erase tBlocks2
                End If
            End If
        Loop

        LibFileIO.Closef(handle, UnsignedFlag)

        fl = Nothing
        header = Nothing

        ' The result is True unless the x and y bounds all came out 0, for example for a header of
        ' zeros with no blocks.
        If Not (xMin = xMax And yMin = yMax And xMin = 0 And yMin = 0) Then
            GetBlockBorder = True
        End If
    End Function

    Public Function GetBlocksRange(ByRef fl As String, ByRef dmaxx1 As Single, ByRef dminx1 As Single, ByRef dmaxy1 As Single, ByRef dminy1 As Single, _
                                   ByRef dmaxz1 As Single, ByRef dminz1 As Single, ByRef bsX As Single, ByRef bsY As Single, ByRef bsZ As Single) As Integer
        Dim xCen2, yCen2, zCen2 As Single
        Dim handle2 As Short 'open for files,close
        Dim UnsignedFlag2 As Short
        Dim FileModeCommon2, FileMakeBlank2, SeekPos2, FileLen2 As Single
        Dim NumLen As Short
        Dim EndofH As Single
        Dim header2 As String

        ' Returns 0 when FnExist reports 1, and also when GetBlockBorder succeeds; in that case
        ' the outputs keep the bounds it computed.
        If LibFileIO.FnExist(fl) = 1 Then
            Exit Function
        End If

        If GetBlockBorder(fl, dminx1, dminy1, dminz1, dmaxx1, dmaxy1, dmaxz1, bsX, bsY, bsZ) Then
            Exit Function
        End If

        LibFileIO.FileSize(fl, FileLen2)
        SeekPos2 = 0
        FileModeCommon2 = 2
        FileMakeBlank2 = 1
        LibFileIO.Openf(SeekPos2, FileModeCommon2, fl, handle2, UnsignedFlag2, FileMakeBlank2, False)
        EndofH = 0
        LibFileIO.InputStream(handle2, EndofH, header2)
        ' Otherwise only the header is reread. The bounds come from the six values after the "]" &
        ' Chr(0) marker, and the center and bsX, bsY and bsZ from the next six.
        NumLen = modUpgradeFunctions.InStr(header2, "]" & LibMath.Chr(0)) + 2
        LibMath.SixRcvs(header2, NumLen, dmaxx1, dminx1, dmaxy1, dminy1, dmaxz1, dminz1)
        LibMath.SixRcvs(header2, NumLen, xCen2, bsX, yCen2, bsY, zCen2, bsZ)
        ' A nonzero x or y center replaces the bounds: the max slots take the center values and
        ' the min slots take bsX, bsY and bsZ. The function then returns 1.
        If xCen2 <> 0 Or yCen2 <> 0 Then
            dmaxx1 = xCen2
            dminx1 = bsX
            dmaxy1 = yCen2
            dminy1 = bsY
            dmaxz1 = zCen2
            dminz1 = bsZ
            GetBlocksRange = 1
        End If

        LibFileIO.Closef(handle2, UnsignedFlag2)
        header2 = Nothing

    End Function

    Public Sub takelastpress(ByRef m2 As Short)
        ' The mouse is polled first, then m2 is forced to 1 whatever the poll returned, before
        ' mouseput on oModLb1 runs.
        MouseNow(m2)
        m2 = 1
        prgGlobals.oModLb1(avIndex).mouseput()
    End Sub
End Class

' Holds editing helpers for the drawing module. Some short routines show fixed message codes.
' ChangeObjectSet writes one property value into a drawing record. Other routines keep macro text,
' per-selection vertex lists and a single redo string in temp files in the work directory.
' Selection and redo state carries across calls in static locals and in the files "~Sel<n>.tmp"
' and "~Redo.tmp". Because of that, AddDelEraseSel must first be called with firstdr = 1 to start
' a list, and PopRedoStr returns data only after PushRedoStr has written it. The point-picking
' routines snap each picked point, add it to the vertex string and report progress through
' RaiseEventSelectedPointsDone.
Partial Friend Class cModCyrazo

    ''' <summary>
    ''' With no extended lines it shows message 30 and leaves delcmnd as it was; otherwise it sets
    ''' delcmnd to 1 for the caller.
    ''' </summary>
    Sub FilletMsg(ByRef extcnt As Short, ByRef delcmnd As Short)
        If extcnt = 0 Then
            oModSxd1(avIndex).ShowMessage(30) 'no extended lines to this point
        Else
            delcmnd = 1
        End If
    End Sub
    Sub NoZoomMsg()
        oModSxd1(avIndex).ShowMessage(31)
    End Sub
    Sub NoSelectMsg()
        oModSxd1(avIndex).ShowMessage(32)
    End Sub
    ''' <summary>
    ''' extendon = 1 selects message 33; any other value falls through to message 34.
    ''' </summary>
    Sub NoExtendTrimMsg(ByRef extendon As Short)
        If extendon = 1 Then
            oModSxd1(avIndex).ShowMessage(33)
            Exit Sub
        End If
        oModSxd1(avIndex).ShowMessage(34)
    End Sub
    Sub NoIntersecMsg()
        oModSxd1(avIndex).ShowMessage(35)
    End Sub
    ''' <summary>
    ''' ChangeOn 1 to 4 writes one byte at field kindpos + ChangeOn and mirrors it into DrawLay,
    ''' DrawClr, DrawPax or DrawStyle. Any other ChangeOn writes ChangeW as a four-byte single at
    ''' byte offset kindpos + (ChangeOn - 4) * 4. For example, ChangeOn 6 with kindpos 20 writes at
    ''' offset 28.
    ''' </summary>
    Sub ChangeObjectSet(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef kindpos As Short, ByRef DrawLay As Short, ByRef DrawClr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef ChangeOn As Short, ByRef ChangeW As Single, ByRef drawtrans As Short, ByRef ChPstyle As Short, ByRef kindline As Short, ByRef TextDrawStyle As Short)
        Dim asegkm As Short
        Dim aoff0 As Short
        Dim iValuePos As Short
        Dim WorkWith As Short
        Dim WorkSt As String
        Dim amod As Short
        Dim iFieldPos As Short
        If ChangeOn >= 1 And ChangeOn <= 4 Then
            ' Int rounds down, so 300.7 becomes 300 and -0.5 becomes -1. Both then fail the 0 to
            ' 255 range test, and the sub exits without writing anything.
            ChangeW = Int(ChangeW)
            If ChangeW >= 0 And ChangeW <= 255 Then
                WorkWith = CShort(ChangeW)
                If ChangeOn = 2 Then
                    If WorkWith > 255 Then
                        WorkWith = WorkWith Mod 256
                    End If
                End If
                If ChangeOn = 4 Then
                    ' For kindline 6, a value of 0, 8 or 16 is also copied to TextDrawStyle. Every
                    ' other case must pass the ChPstyle/kindline test, or the sub exits before the
                    ' record or DrawStyle is touched.
                    If kindline = 6 And (WorkWith = 0 Or WorkWith = 16 Or WorkWith = 8) Then
                        TextDrawStyle = WorkWith
                    ElseIf Not (ChPstyle = 1 And kindline <> 1) And Not (ChPstyle = 0 And (kindline = 1 Or (kindline <> 5 And kindline <> 7 And kindline <> 10 And kindline <> 12 And kindline > 3))) Then
                    Else
                        Exit Sub
                    End If
                End If
                iFieldPos = kindpos + ChangeOn
                ' The record is written before the matching Draw variable is set, so on return
                ' both hold WorkWith.
                prgNew1.WriteInSxd(drawtrans, ssegkm, soff0, iFieldPos, WorkWith)
                If ChangeOn = 1 Then
                    DrawLay = WorkWith
                End If
                If ChangeOn = 2 Then
                    DrawClr = WorkWith
                End If
                If ChangeOn = 3 Then
                    DrawPax = WorkWith
                End If
                If ChangeOn = 4 Then
                    DrawStyle = WorkWith
                End If
            End If
            Exit Sub
        End If
        ' drawtrans is forced to 1 only on the four-byte path; the byte path passes the caller's
        ' value through unchanged.
        drawtrans = 1
        iValuePos = Fni(Fnr(kindpos) + (Fnr(ChangeOn) - 4) * 4)
        ' AddToOffset turns the segment/offset pair plus iValuePos into asegkm/aoff0, which is
        ' where the four bytes of Mks(ChangeW) are copied.
        AddToOffset(ssegkm, soff0, iValuePos, asegkm, aoff0)
        WorkSt = Mks(ChangeW)
        amod = 4
        MoveBytesFromString(amod, WorkSt, asegkm, aoff0)
        WorkSt = Nothing
    End Sub
    ''' <summary>
    ''' Text left by a macro in t_com.tmp takes priority over the dialog. A zero from FnExist is
    ''' treated as the file being present: the file is read, then deleted so it is used only once,
    ''' and boxans becomes 1 so TextDialogBox is skipped.
    ''' </summary>
    Sub GiveTheText(ByRef viewcl As Short, ByRef boxans As Short, ByRef Text As String)
        Dim TextTmpFl As String
        boxans = 0 'no com.tmp exists from .Mcr
        TextTmpFl = oDim(avIndex).sWorkDir & "t_com.tmp"
        If FnExist(TextTmpFl) = 0 Then
            ' Text is cleared first because ReadTextFromFile appends to it rather than replacing
            ' it.
            Text = Nothing
            GetTextFromFile(TextTmpFl, Text)
            DeleteFile(TextTmpFl)
            boxans = 1 'call com.tmp and dont open a new window
        End If
        If boxans = 0 Then
            TextDialogBox(0, viewcl, boxans, Text)
        End If
        TextTmpFl = Nothing
    End Sub
    ''' <summary>
    ''' fl1 must already be open for input. Each line is appended with a Chr(13) terminator, so a
    ''' two-line file yields "a" &amp; CR &amp; "b" &amp; CR. An empty file leaves Text unchanged.
    ''' </summary>
    Sub ReadTextFromFile(ByRef fl1 As Short, ByRef Text As String)
        Dim TmpBuf As String
        Do While Not EOF(fl1)
            TmpBuf = LineInput(fl1)
            Text = Text & TmpBuf & Chr(13)
        Loop
        TmpBuf = Nothing
    End Sub
    Sub GetTextFromFile(ByRef TextTmpFl As String, ByRef Text As String)
        Dim TextTmpfps As Short
        OpenForInAsciiFile(TextTmpFl, TextTmpfps)
        ReadTextFromFile(TextTmpfps, Text)
        FileClose(TextTmpfps)
    End Sub
    ''' <summary>
    ''' Only codes 135 and 136 change PlaneOn; any other code leaves it as it was.
    ''' </summary>
    Sub PlaneOnOff(ByRef energty As Short, ByRef PlaneOn As Short)
        If energty = 135 Then
            PlaneOn = 1
        ElseIf energty = 136 Then
            PlaneOn = 0
        End If
    End Sub
    ''' <summary>
    ''' The list in ~Sel&lt;n&gt;.tmp is made of 3-byte records: one byte from Chr(nowi) and two
    ''' bytes from Mki(vCount). With Eadd = 1 the pair is appended. Otherwise the list is searched
    ''' from lastsel for the pair. Eadd keeps its value only on an exact match; every other outcome
    ''' sets it to 1.
    ''' </summary>
    Sub AddDelEraseSel(ByRef Eadd As Short, ByRef SelectAllPoi As Single, ByRef firstdr As Short, ByRef nowi As Short, ByRef vCount As Short)
        Static Fl1 As String
        Static nowarea As Single
        Static PreviousNowi As Short
        Static PreviousvCount As Short
        Static lastsel As Single

        Dim FilePos As Single
        Dim swidth As Single
        Dim db As String
        Dim buf As String
        Dim lilb As Short
        Dim dup As Short
        Dim i As Single
        If Eadd = 1 Then
            ' firstdr = 1 starts a new list under the next number. It also resets the remembered
            ' pair, so the first record is never skipped as a repeat.
            If firstdr = 1 Then
                SelectAllPoi = SelectAllPoi + 1
                PreviousNowi = -1
                PreviousvCount = -1
            End If
            ' A call that repeats the previous pair writes nothing, so adjacent duplicates never
            ' enter the file.
            If PreviousNowi = nowi And PreviousvCount = vCount Then
                Exit Sub
            End If
            Fl1 = oDim(avIndex).sWorkDir & "~Sel" & Fnst(SelectAllPoi) & ".tmp"
            If firstdr <> 1 Then
                FileSize(Fl1, FilePos)
            Else
                DeleteFile(Fl1)
                FilePos = 0
            End If
            Call FileFree(dxffl)
            FileOpen(dxffl, Fl1, OpenMode.Binary, , , -1)
            db = Space(1)
            buf = Space(2)
            ' The next record slot comes from the file size. A 6-byte file gives swidth 3, so the
            ' record is written at byte 7, just after the two existing records.
            swidth = Int(FilePos / 3) + 1
            db = LSet(Chr(nowi), Len(db))
            buf = LSet(Mki(vCount), Len(buf))
            FilePut(dxffl, db & buf, CInt((swidth - 1) * 3 + 1), False)
            FileClose(dxffl)
            PreviousNowi = nowi
            PreviousvCount = vCount
            Exit Sub
        End If
        ' lastsel persists between calls, so each search resumes at the last matched record
        ' instead of the first one.
        If firstdr = 1 Then
            Fl1 = oDim(avIndex).sWorkDir & "~Sel" & Fnst(SelectAllPoi) & ".tmp"
            lastsel = 1
        End If
        If FnExist(Fl1) = 1 Then
            Eadd = 1
            Exit Sub
        End If
        FileSize(Fl1, FilePos)
        nowarea = Int(FilePos / 3)
        Call FileFree(dxffl)
        FileOpen(dxffl, Fl1, OpenMode.Binary, , , -1)
        ' A record with the same nowi but a larger vCount stops the search early, as if no match
        ' existed.
        For i = lastsel To nowarea
            db = Space(1)
            buf = Space(2)
            FileGet(dxffl, db, (i - 1) * 3 + 1, False)
            FileGet(dxffl, buf, , False)
            lilb = Asc(db)
            dup = cvi(buf)
            If lilb = nowi And dup = vCount Then
                Call FileClose(dxffl)
                ' Only a match on the final record deletes the file and steps SelectAllPoi back,
                ' which lets the next list reuse that number.
                If i = nowarea Then
                    Kill(Fl1)
                    SelectAllPoi = SelectAllPoi - 1
                End If
                lastsel = i
                Exit Sub
            ElseIf lilb = nowi And Fnr(dup) > Fnr(vCount) Then
                Eadd = 1
                Call FileClose(dxffl)
                Exit Sub
            End If
        Next
        Call FileClose(dxffl)
        Eadd = 1
        db = Nothing
        buf = Nothing
    End Sub
    ''' <summary>
    ''' The string is kept both in oDim and in ~Redo.tmp, replacing any earlier file, and the
    ''' caller's copy is then cleared. An empty string writes no file and sets RedoPush to 0.
    ''' </summary>
    Sub PushRedoStr(ByRef redostr As String, ByRef RedoPush As Short)
        Dim FNm As String
        Dim sBuf As String
        Dim nRedofl As Short
        oDim(avIndex).PushRedoStr = redostr
        If Len(redostr) = 0 Then
            RedoPush = 0
            Exit Sub
        End If
        FNm = oDim(avIndex).sWorkDir & "~Redo.tmp"
        Call DeleteFile(FNm)
        FileFree(nRedofl)
        FileOpen(nRedofl, FNm, OpenMode.Binary, , , Len(redostr))
        sBuf = Space(Len(redostr))
        sBuf = LSet(redostr, Len(sBuf))
        redostr = Nothing
        FilePut(nRedofl, sBuf, -1, False)
        Call FileClose(nRedofl)
        sBuf = Nothing
        FNm = Nothing
        RedoPush = 1
    End Sub
    ''' <summary>
    ''' Nothing happens unless RedoPush is nonzero. The whole file, sized by FileSize, is read back
    ''' into redostr, and RedoPush is cleared so a second pop does nothing until the next push. If
    ''' FnExist returns 1, redostr is emptied and RedoPush stays set.
    ''' </summary>
    Sub PopRedoStr(ByRef redostr As String, ByRef RedoPush As Short)
        Dim FNm As String
        Dim sBuf As String
        Dim nRedofl As Short
        Dim FsLen As Single
        If RedoPush Then
            FNm = oDim(avIndex).sWorkDir & "~Redo.tmp"
            If FnExist(FNm) = 1 Then
                redostr = Nothing 'watch out!
                Exit Sub
            End If
            FileSize(FNm, FsLen)
            Call FileFree(nRedofl)
            sBuf = Space(CInt(FsLen))
            FileOpen(nRedofl, FNm, OpenMode.Binary, , , -1)
            FileGet(nRedofl, sBuf, , False)
            redostr = sBuf
            FileClose(nRedofl)
            sBuf = Nothing
            FNm = Nothing
            RedoPush = 0
        End If
    End Sub
    ''' <summary>
    ''' Clears all three copies of the redo string (oDim, the file and the caller's variable) and
    ''' resets RedoPush.
    ''' </summary>
    Sub KillRedoStr(ByRef redostr As String, ByRef RedoPush As Short)
        Dim FNm As String
        oDim(avIndex).PushRedoStr = Nothing
        FNm = oDim(avIndex).sWorkDir & "~Redo.tmp"
        DeleteFile(FNm)
        RedoPush = 0
        redostr = Nothing
        FNm = Nothing
    End Sub
    ''' <summary>
    ''' Code 517 stores the string under the negated event code -18; every other code uses 18.
    ''' </summary>
    Sub PutUndoExplodeStr(ByRef ExplodeStr As String, ByRef energty As Short)
        Dim evcode As Short
        If energty = 517 Then
            evcode = -18
        Else
            evcode = 18
        End If
        oModSxd1(avIndex).PutNowUndoString(evcode, ExplodeStr)
        ExplodeStr = Nothing
    End Sub
    Sub Maketriangle(ByRef FirstX As Single, ByRef FirstY As Single, ByRef TmpX1 As Single, ByRef TmpY1 As Single, ByRef TmpX2 As Single, ByRef TmpY2 As Single, ByRef TriA1 As Single, ByRef TriA2 As Single, ByRef GrClr As Short, ByRef sProperties() As String)
        Dim CodePr As Short
        CodePr = 521
        Dim akadst As Short
        Dim dlen1 As String
        Dim dlen2 As String
        ' The three points and two values are packed into one string and passed to VertexEnergeia
        ' with code 521.
        dlen1 = FnMks6(FirstX, FirstY, TmpX1, TmpY1, TmpX2, TmpY2) & FnMks2(TriA1, TriA2)
        VertexEnergeia(CodePr, dlen2, dlen1, akadst, GrClr, sProperties)
        dlen2 = Nothing
        dlen1 = Nothing
    End Sub
    ''' <summary>
    ''' Marks the selection as select-all and appends one record to AllSp: Chr(1), Mki(1), a byte
    ''' from aasxdar, and Mki(objpoi - 1).
    ''' </summary>
    Sub NearEnerg85(ByRef SelectAll As Short, ByRef drawchange As Short, ByRef selectcnt As Single, ByRef SelectStr As String, ByRef AllSp As String, ByRef aasxdar As Single, ByRef objpoi As Single, ByRef llnff As Short, ByRef SelRecs As Short)
        SelectAll = 1
        drawchange = 1
        selectcnt = 0
        SelectStr = AllSp & Chr(1) & Mki(1) & Chr(CShort(aasxdar)) & Mki(Fni(objpoi - 1))
        ' SelRecs is the total length divided by the record length llnff; for example, 20
        ' characters with llnff 10 gives 2.
        SelRecs = CShort((Len(SelectStr) / llnff))
    End Sub
    ''' <summary>
    ''' Nothing happens while MovingMouseButton is nonzero. Only eventmouse 4 records the click
    ''' position, and select mode takes precedence over line mode when both are on.
    ''' </summary>
    Sub NearKlik(ByRef eventmouse As Short, ByRef klikx As Short, ByRef kliky As Short, ByRef xMouse As Short, ByRef yMouse As Short, ByRef selecton As Short, ByRef selectoff As Short, ByRef lineon As Short, ByRef lineoff As Short)
        If oProp(avIndex).MovingMouseButton = 0 Then '10/2 yparxei
            If eventmouse = 4 Then '10/25 ton deuteron leme kai oxi ton prwto
                klikx = xMouse
                kliky = yMouse
            End If
            If selecton Then
                selectoff = 1
            ElseIf lineon Then
                lineoff = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' DrawStyle holds GrPtype only around the two drawing calls and is then restored, so the
    ''' caller sees its own style on return.
    ''' </summary>
    Sub NearSlV1(ByRef DrawStyle As Short, ByRef GrPtype As Short, ByRef ukind As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef zf1 As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef zf2 As Single, ByRef GrClr As Short, ByRef sProperties() As String)
        Dim NowStyle As Short
        NowStyle = DrawStyle
        DrawStyle = GrPtype
        oModSxd1(avIndex).NewDrawLine(ukind, FirstX, FirstY, zf1, NewX, NewY, zf2, sProperties, False)
        oModSxd(avIndex).SxdLine(FirstX, FirstY, NewX, NewY, GrClr)
        DrawStyle = NowStyle
    End Sub
    ''' <summary>
    ''' In constrained point-selection mode, ortho is applied against the last picked vertex (only
    ''' when at least one exists), and grid snap is also applied before FirstX/FirstY are added. The
    ''' function returns True once the count equals PointsToSelect; any other count raises a
    ''' progress event with fDone False.
    ''' </summary>
    Function NearSlV2(ByRef VertexSel As String, ByRef VertRec As Short, ByRef BakRnd As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef bufmin As Single, ByRef bufmax As Single, ByRef okaddv As Short, ByRef OrthoOn As Short, ByRef SnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef sProperties() As String) As Boolean
        Dim ReturnValue As Boolean
        Dim PreviousPoint As Single
        Dim previousPoint2 As Single, nSelRec As Short
        Dim GridDoRnd As Short
        Dim energstr As String
        ShowVertices(VertexSel, VertRec, BakRnd, False)
        If oDim(avIndex).SelectPoints Then
            If oDim(avIndex).SelectPointsFree = False Then
                ' The record count is the string length divided by VertRec; for example, 24
                ' characters with VertRec 8 gives 3 points.
                nSelRec = CShort((Len(VertexSel) / VertRec))
                If OrthoOn = 1 Then
                    If nSelRec Then
                        Call GiveMeVPoint(VertexSel, VertRec, nSelRec, PreviousPoint, previousPoint2)
                        oModSxd1(avIndex).OrthoSecondPoint(OrthoOn, 0, PreviousPoint, previousPoint2, FirstX, FirstY)
                    End If
                End If
                If SnapOn = 1 Then
                    GridDoRnd = 0
                    oModSxd2(avIndex).StrogSnap(SnapOn, GridMdx, GridMdy, FirstX, FirstY, GridDoRnd)
                End If
            End If
        End If
        energstr = FnMks2(FirstX, FirstY)
        oModSxd2(avIndex).addinselstr(VertexSel, energstr, bufmin, bufmax, okaddv)
        energstr = Nothing
        If oDim(avIndex).SelectPoints Then
            nSelRec = CShort((Len(VertexSel) / VertRec))
            If nSelRec = oDim(avIndex).PointsToSelect Then
                ReturnValue = True
            Else
                Call RaiseEventSelectedPointsDone(VertexSel, VertRec, False)
            End If
        End If
        NearSlV2 = ReturnValue
    End Function
    ''' <summary>
    ''' Builds arrays indexed from 1. Element 0, every z value, and any point for which GiveMeVPoint
    ''' returns False all stay 0. A VertRec of 0 is replaced by 8, and the caller's variable is
    ''' changed too because it is passed ByRef.
    ''' </summary>
    Sub RaiseEventSelectedPointsDone(ByRef VertexSel As String, ByRef VertRec As Short, ByRef fDone As Boolean)
        Dim id As String
        Dim NumberOfPoints As Integer
        Dim i As Short
        Dim nSelRec As Short
        Dim p As Single
        Dim q As Single
        Dim z() As Single
        Dim y() As Single
        Dim x() As Single
        If oDim(avIndex).SelectPoints Then
            If VertRec = 0 Then VertRec = 8
            nSelRec = CShort((Len(VertexSel) / VertRec))
            ReDim x(nSelRec), y(nSelRec), z(nSelRec)
            For i = 1 To nSelRec
                If GiveMeVPoint(VertexSel, VertRec, i, p, q) Then
                    x(i) = p
                    y(i) = q
                End If
            Next
            NumberOfPoints = nSelRec
            ' id is read before CancelSelectPoints runs, so the event carries the id that was held
            ' while the points were being selected.
            id = oDim(avIndex).SelectPointsId
            If fDone Then
                Call oDim(avIndex).CancelSelectPoints()
            End If
            oModEvents(avIndex).RaiseEventSelectedPoints(id, NumberOfPoints, x, y, z)
        End If
    End Sub
    ''' <summary>
    ''' The preview segment is always drawn first. Outside polyline mode, an active freehand line
    ''' takes the segment and the sub returns; otherwise the segment is stored with ukind. In
    ''' polyline mode it is stored with kind 0 and added to polyStr.
    ''' </summary>
    Sub NearArcOn1(ByRef ukind As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef GrClr As Short, ByRef zf1 As Single, ByRef zf2 As Single, ByRef polyLnOn As Short, ByRef polyStr As String, ByRef energbuf As String, ByRef delcmnd As Short, ByRef sProperties() As String)
        Dim polyLnLock As Short
        oModSxd(avIndex).SxdLine(FirstX, FirstY, NewX, NewY, GrClr)
        If polyLnOn = 0 Then
            If oModSxd(avIndex).FreehandLineOn <> 0 Then
                oModSxd(avIndex).SetFreehandLine(FirstX, FirstY, zf1, NewX, NewY, zf2)
                Exit Sub
            End If
            oModSxd1(avIndex).NewDrawLine(ukind, FirstX, FirstY, zf1, NewX, NewY, zf2, sProperties, False)
        Else
            oModSxd1(avIndex).NewDrawLine(0, FirstX, FirstY, zf1, NewX, NewY, zf2, sProperties, False)
            oModSxd2(avIndex).AddInPolyline(polyStr, FirstX, FirstY, zf1, NewX, NewY, zf2, polyLnLock)
            ' When AddInPolyline leaves polyLnLock at 0, message 12 is shown, Mki(6) is appended
            ' to energbuf and delcmnd is set.
            If polyLnLock = 0 Then
                oModSxd1(avIndex).ShowMessage(12)
                energbuf = energbuf & Mki(6)
                delcmnd = 1
                Exit Sub
            End If
        End If
    End Sub

End Class

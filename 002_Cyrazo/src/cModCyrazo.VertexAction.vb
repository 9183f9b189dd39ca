' Bridges the command loop to an external vertex engine and to the setup and screen routines.
' VertexEnergeia writes a request file and the selection bytes to the work directory, runs
' avVertex.cVertex.DoVertex on them, reads back a result mode and draws the returned lines,
' polylines, arcs or text through oModSxd1 and oModSxd, deleting temporary files as it goes.
' SxdHelp shows help and then fetches any pending command through FileCommand, which reads and
' removes command.tmp. Each GetSetupData routine reads its fields from the current position of an
' already open handle, so the calls follow the layout of that file. GetStartSxd fixes the text
' window and hands it to CalcSxdScreen, which turns it into a graphics area via BoxTextGraphics.
Partial Friend Class cModCyrazo

    ''' <summary>
    ''' Requests a vertex operation and draws its result. The request file holds, one per line, the
    ''' operation code, the record number, the selection length, the selection file path and
    ''' VertInfo; DoVertex replies by rewriting that same file with a draw flag, a mode (deg) and a
    ''' record length, optionally followed by a path or the word XYZ and a point. VertInfo is both
    ''' input and output: mode 4 returns the record length in it and mode 3 clears it.
    ''' </summary>
    Public Sub VertexEnergeia(ByRef energty As Short, ByRef VertInfo As String, ByRef VertexSel As String, ByRef VertRec As Short, ByRef atr As Short, ByRef sProperties() As String)

        Dim vtcount As Short
        Dim duml2 As String
        Dim life As Single
        Dim longo As Single
        Dim x As Single
        Dim y As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim x0 As Single
        Dim y0 As Single
        Dim x3 As Single
        Dim y3 As Single
        Dim z3 As Single
        Dim xcen As Single
        Dim ycen As Single
        Dim R As Single
        Dim R1 As Single
        Dim R2 As Single
        Dim skdeg As Single
        Dim ekdeg As Single
        Dim deg As Single
        Dim hron As Single
        Dim SxAngle As Single
        Dim [type] As Short
        Dim arrytype As Short
        Dim ql As Short
        Dim text As String
        Dim height As Single
        Dim width As Single
        Dim Fntype As Short
        Dim Theitem As Short
        Dim nrec As Short
        Dim textmatrix(,) As Single
        Dim textWay As Short
        ' Raised for the duration of the call and lowered before the normal exit.
        oDim(avIndex).WriteTohDC = True

        Dim dum As String
        Dim dum2 As String
        ' Removes leftover request and selection files so DoVertex never reads data from an
        ' earlier call.
        dum = oDim(avIndex).sWorkDir & "~vert1.tmp"
        DeleteFile(dum)
        dum2 = oDim(avIndex).sWorkDir & "~vert2.tmp"
        DeleteFile(dum2)

        Dim vertdum1 As String
        Dim vertdum2 As String
        Dim flg As Short
        Dim verty As Single
        Dim notdec As Short
        Dim ncase As Short
        Dim blnOk As Boolean
        ' life starts as the selection length; it is later overwritten with the record length
        ' returned by DoVertex.
        life = Len(VertexSel)
        OpenForOutAsciiFile(dum, dxffl)
        ' Codes from 515 upward, except 516, need an output path; an empty VertInfo gets the
        ' default ~vertex.tmp in the work directory.
        If Len(VertInfo) = 0 And energty >= 515 And energty <> 516 Then VertInfo = oDim(avIndex).sWorkDir & "~vertex.tmp"
        PrintLine(dxffl, sNumber(energty))
        PrintLine(dxffl, sNumber(VertRec))
        PrintLine(dxffl, sNumber(life))
        PrintLine(dxffl, dum2)
        PrintLine(dxffl, VertInfo)
        FileClose(dxffl)
        ' The selection is written as ANSI bytes, one byte per character, padded by LSet to
        ' exactly life bytes; an empty selection writes no file.
        If life Then
            vertdum2 = Space(life)
            FileOpen(dxffl, dum2, OpenMode.Binary)
            vertdum2 = LSet(VertexSel, Len(vertdum2))
            FilePut(dxffl, modUpgradeFunctions.StrConv(vertdum2, modUpgradeFunctions.Vb6StrConv.vbFromUnicode))
            FileClose(dxffl)
            vertdum2 = Nothing
        End If
        ' From here on an error jumps to the handler, which marks the call failed and resumes at
        ' the next statement.
        On Error GoTo VertexEnergeia_Error

        Dim oVert As avVertex.cVertex = New avVertex.cVertex
        blnOk = oVert.DoVertex(dum)
        oVert = Nothing
        ' vtcount 0 means DoVertex succeeded; only then is its reply read.
        If blnOk Then vtcount = 0 Else vtcount = 1

        If vtcount = 0 Then
            FileOpen(dxffl, dum, OpenMode.Input)
            ' The reply reuses the request file: a draw flag, the result mode and the record
            ' length of the selection file.
            Input(dxffl, verty)
            Input(dxffl, deg)
            Input(dxffl, life)
            ' Mode 4 carries no path line, so VertInfo is cleared instead of read.
            If deg = 4 Then
                VertInfo = Nothing
            Else
                VertInfo = LineInput(dxffl)
            End If
            If VertInfo = "XYZ" Then
                Input(dxffl, x)
                Input(dxffl, y)
                Input(dxffl, longo)
            End If
            FileClose(dxffl)
            Kill(dum)
            ' A zero draw flag skips all drawing and leaves the selection file and any VertInfo
            ' file on disk.
            If verty Then
                If deg = 0 Then
                    ' Mode 0 draws a single point as a line that starts and ends at the returned
                    ' X, Y, Z, only for code 504 with a nonempty VertInfo.
                    If energty = 504 And Len(VertInfo) Then
                        ql = 3
                        oModSxd1(avIndex).NewDrawLine(ql, x, y, longo, x, y, longo, sProperties, False)
                        oModSxd(avIndex).SxdLine(x, y, x, y, atr)
                    End If
                ElseIf deg = 1 Or deg = 2 Then
                    FileOpen(dxffl, dum2, OpenMode.Binary)
                    ' The selection file is split into fixed records of life bytes; for example 48
                    ' bytes with life 16 gives three records, read at offsets 1, 17 and 33.
                    nrec = LOF(dxffl) / life
                    For Theitem = 1 To nrec
                        Dim vtbytes(life - 1) As Byte
                        FileGet(dxffl, vtbytes, (Theitem - 1) * life + 1)
                        vertdum2 = modUpgradeFunctions.StrConv(vtbytes, modUpgradeFunctions.Vb6StrConv.vbUnicode)
                        ' ql goes to the draw calls: 3 for the first record and -3 for the rest,
                        ' except code 516 where every record gets -3.
                        If energty = 516 Then
                            ql = -3
                        ElseIf Theitem = 1 Then
                            ql = 3
                        Else
                            ql = -3
                        End If
                        If deg = 1 Then
                            duml2 = vertdum2
                            ncase = 1
                            ' Mode 1 records hold two end points, split into six values by
                            ' SixRcvs.
                            SixRcvs(duml2, ncase, x, y, longo, x1, y1, x2)
                            oModSxd1(avIndex).NewDrawLine(ql, x, y, longo, x1, y1, x2, sProperties, False)
                            duml2 = Nothing
                            oModSxd(avIndex).SxdLine(x, y, x1, y1, atr)
                        ElseIf deg = 2 Then
                            vertdum1 = vertdum2
                            ' Mode 2 records are whole polyline strings, shown on screen and then
                            ' stored.
                            ShowPolyLine(vertdum1, atr)
                            oModSxd1(avIndex).NewDrawPolyLine(ql, vertdum1, sProperties)
                            vertdum1 = Nothing
                        End If
                    Next Theitem
                ElseIf deg = 3 And Len(VertInfo) Then
                    ' As in SxdHelp, a zero FnExist result leads to the file being read; any other
                    ' result skips it.
                    If FnExist(VertInfo) Then
                    Else
                        OpenForInAsciiFile(VertInfo, [type])
                        ' Mode 3 files are text with six numbers per entry, start X, Y, Z and end
                        ' X, Y, Z; each becomes one exploded line, and the file is deleted after
                        ' reading.
                        Do While Not EOF([type])
                            Input([type], x)
                            Input([type], y)
                            Input([type], longo)
                            Input([type], x1)
                            Input([type], y1)
                            Input([type], x2)
                            ql = 0
                            oModSxd1(avIndex).NewDrawLine(ql, x, y, longo, x1, y1, x2, sProperties, True)
                            oModSxd(avIndex).MainExplodeStr()
                            oModSxd(avIndex).SxdLine(x, y, x1, y1, atr)
                        Loop
                        FileClose([type])
                        Kill(VertInfo)
                    End If
                    VertInfo = Nothing
                ElseIf deg = 4 Then
                    ' Mode 4 hands the record length back to the caller packed with Mks in
                    ' VertInfo.
                    VertInfo = Mks(life)
                ElseIf deg = 5 And Len(VertInfo) Then
                    ' Mode 5 reads a tagged entity stream: tag 1 is a line, tag 2 an arc, tag 3 a
                    ' text with a 3 by 3 matrix; any other tag is skipped and reading goes on.
                    If FnExist(VertInfo) Then
                    Else
                        OpenForInAsciiFile(VertInfo, [type])
                        ql = 0
                        ' Enters at the EOF test so an empty file draws nothing.
                        GoTo vertinfo_notstop1
vertinfo_START:
                        Input([type], duml2)
                        If duml2 = 1 Then
                            Input([type], x0)
                            Input([type], y0)
                            Input([type], z3)
                            Input([type], x3)
                            Input([type], y3)
                            Input([type], z3)
                            oModSxd1(avIndex).NewDrawLine(ql, x0, y0, z3, x3, y3, z3, sProperties, True)
                            arrytype = 1
                        ElseIf duml2 = 2 Then
                            Input([type], xcen)
                            Input([type], ycen)
                            Input([type], R)
                            Input([type], R1)
                            Input([type], R2)
                            Input([type], skdeg)
                            Input([type], x3)
                            Input([type], y3)
                            Input([type], z3)
                            Input([type], ekdeg)
                            Input([type], hron)
                            Input([type], z3)
                            oModSxd1(avIndex).NewDrawArc(ql, xcen, ycen, R, R1, R2, skdeg, x3, y3, z3, ekdeg, hron, z3, sProperties)
                            arrytype = 2
                        ElseIf duml2 = 3 Then
                            text = LineInput([type])
                            ' A carriage return is appended to the text line read from the file.
                            text = text & Chr(13)
                            Input([type], Fntype)
                            Input([type], height)
                            Input([type], width)
                            Input([type], z3)
                            Input([type], SxAngle)
                            Input([type], SxAngle)
                            Input([type], notdec)
                            ' Allocated as 0 to 3 in each dimension; only indices 1 to 3 are
                            ' filled.
                            textmatrix = New Single(3, 3) {}
                            Input([type], textmatrix(1, 1))
                            Input([type], textmatrix(1, 2))
                            Input([type], textmatrix(1, 3))
                            Input([type], textmatrix(2, 1))
                            Input([type], textmatrix(2, 2))
                            Input([type], textmatrix(2, 3))
                            Input([type], textmatrix(3, 1))
                            Input([type], textmatrix(3, 2))
                            Input([type], textmatrix(3, 3))
                            textWay = 0
                            oModSxd1(avIndex).NewDrawText(ql, Fntype, text, height, width, z3, SxAngle, SxAngle, notdec, textmatrix, sProperties, textWay)
                            ' flg marks a text entity so the buffer step drops the last character
                            ' of Objpoint.
                            flg = 1
                            arrytype = 3
                        Else
                            GoTo vertinfo_notstop1
                        End If
                        ' Each drawn entity passes through the buffer step below, which jumps back
                        ' into this loop according to arrytype.
                        GoTo VertexEnergeia_Resume
' Reached only after a text entity, to clear the text state before reading on.
vertinfo_stop:
                        flg = 0
                        textmatrix = Nothing
vertinfo_notstop1:
                        If Not EOF([type]) Then GoTo vertinfo_START
                        FileClose([type])
                        Kill(VertInfo)
                    End If
                End If
                ' Closes and deletes the selection file for every mode except 3, which leaves it
                ' on disk.
                If deg <> 3 Then
                    FileClose(dxffl)
                    vertdum2 = Nothing
                    Kill(dum2)
                End If
            End If
        End If
        dum = Nothing
        dum2 = Nothing

        oDim(avIndex).WriteTohDC = False
        Exit Sub
' Buffer step shared by all mode 5 entities: with PutToBuff 1 Objpoint is appended to dBufferStr
' behind an Mki length prefix, otherwise it is exploded at once.
VertexEnergeia_Resume:

        If PutToBuff = 1 Then
            If flg = 1 And Len(Objpoint) > 1 Then
                ' For text the last character is left out and the prefix counts one less; a 10
                ' character Objpoint stores a length of 9 and its first 9 characters.
                dBufferStr = dBufferStr & Mki(Len(Objpoint) - 1) & Left(Objpoint, Len(Objpoint) - 1)
            Else
                dBufferStr = dBufferStr & Mki(Len(Objpoint)) & Objpoint
            End If
        Else
            oModSxd(avIndex).MainExplodeStr()
        End If
        ' Returns to the reading loop: lines and arcs go straight to the EOF test, text first
        ' clears its state.
        Select Case arrytype
            Case 1, 2
                GoTo vertinfo_notstop1
            Case 3
                GoTo vertinfo_stop
        End Select
        MsgBox("AddBuf1_Ret error at VertexEnergeia")
' Marks the call failed and continues with the statement after the one that raised the error.
VertexEnergeia_Error:
        blnOk = False
        vtcount = 1
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens VertInfo for output, lets GetDimensionData write its data for x1hd, y1hd and Arrdst to
    ''' that handle, then closes it.
    ''' </summary>
    Public Sub MakeDimDedomena(ByRef VertInfo As String, ByRef x1hd As Single, ByRef y1hd As Single, ByRef Arrdst As Single)
        Dim indx As Short
        OpenForOutAsciiFile(VertInfo, indx)
        oModSxd1(avIndex).GetDimensionData(indx, x1hd, y1hd, Arrdst)
        FileClose(indx)

    End Sub
    ''' <summary>
    ''' Shows help for the code in energty, then handles a command chosen inside help. Code 92 opens
    ''' the language help file; codes 131, 132, 133, 139 and 144 select help screens 2, 3, 4, 5 and
    ''' 7, and any other code leaves hpclr at 0.
    ''' </summary>
    Public Sub SxdHelp(ByRef energty As Short, ByRef Fwhat As String, ByRef drawchange As Short, ByRef energbuf As String, ByRef delcmnd As Short, ByRef VertexSel As String)
        Dim n As Short
        Dim hpclr As Short
        Dim dum, dbla As String
        Dim l1, l2, m1, m2 As Integer

        Dim bufit As String
        Dim scrfile As String
        Dim p1 As Short

        Dim temphelpf As String
        drawchange = 0
        temphelpf = Nothing
        Dim helpdum As String
        Dim kmatSt As Short

        GetCountry(n, avIndex)
        oModLb1(avIndex).mousehide()
        ' When the help file for the current language exists it opens in WinHelp on the current
        ' drive and the routine ends; otherwise ExecHelp runs screen 1 and the display is marked
        ' for redraw.
        If energty = 92 Then
            GetCountry(n, avIndex)
            driv(drive)
            oModLb1(avIndex).mousehide()
            helpdum = oDim(avIndex).sDirOpt & "help" & Fnsti(n) & ".hlp"
            If FnExist(helpdum) = 0 Then
                Shell("winhelp " & drive & "\" & helpdum, 1)
                GoTo help_close
            End If
            hpclr = 1
            drawchange = 1
        ElseIf energty = 131 Then
            hpclr = 2
        ElseIf energty = 132 Then
            hpclr = 3
        ElseIf energty = 133 Then
            hpclr = 4
        ElseIf energty = 139 Then
            hpclr = 5
        ElseIf energty = 144 Then
            hpclr = 7
        End If
        ' Every screen except 1 covers a box saved here and restored after help closes; its bottom
        ' edge follows lastline.
        If hpclr <> 1 Then
            l1 = 30
            m1 = 4
            l2 = l1 + 23
            m2 = lastline - 6
            scrfile = Nothing
            SaveScreenBox(l1, m1, l2, m2, bufit, scrfile)
        End If
        oModLb1(avIndex).ExecHelp(0, hpclr, temphelpf, Fwhat)

        ' After help other than code 92 a pending command is fetched into energbuf and delcmnd is
        ' set.
        If energty <> 92 Then
            FileCommand(energbuf, kmatSt)
            delcmnd = 1
            ' Screens 3, 5 and 7 may leave t_com.tmp; if it exists the display is marked for
            ' redraw, and it is deleted when no command came back.
            If (hpclr = 3) Or (hpclr = 5) Or (hpclr = 7) Then
                dum = oDim(avIndex).sWorkDir & "t_com.tmp"
                If FnExist(dum) = 0 Then
                    drawchange = 1
                    noSee = 1
                End If
                If kmatSt Then
                    ' Len / 8 equals 3 only for exactly 24 characters; such a selection on screen
                    ' 5 is copied byte for byte into 3d_Vert.tmp.
                    If hpclr = 5 And Len(VertexSel) / 8 = 3 Then
                        FileFree(p1)
                        dbla = Space(24)
                        FileOpen(p1, oDim(avIndex).sWorkDir & "3d_Vert.tmp", OpenMode.Binary)
                        dbla = LSet(VertexSel, Len(dbla))
                        FilePut(p1, dbla)
                        FileClose(p1)
                    End If
                Else
                    DeleteFile(dum)
                End If
            End If
        End If
        If hpclr <> 1 Then LoadScreenBox(l1, m1, bufit, scrfile)

help_close:
        bufit = Nothing
        scrfile = Nothing
        dum = Nothing
        ' Shared exit: clears the buffers and always resets noSee, which is set only while
        ' t_com.tmp is handled.
        noSee = 0
        Exit Sub

    End Sub
    ''' <summary>
    ''' Reads one value from command.tmp in the work directory, deletes the file and turns the text
    ''' into a command code with getdspentolimsg. energ stays 0 when the file is absent or no code
    ''' results; a nonzero code is also appended to energbuf packed with Mki.
    ''' </summary>
    Public Sub FileCommand(ByRef energbuf As String, ByRef energ As Short)
        Dim stabuf As String
        Dim filing As Short
        Dim comfil As String

        comfil = oDim(avIndex).sWorkDir & "command.tmp"
        energ = 0
        If FnExist(comfil) = 0 Then
            OpenForInAsciiFile(comfil, filing)
            Input(filing, stabuf)
            FileClose(filing)
            Kill(comfil)
            dejikena(stabuf)
            oModSxd(avIndex).getdspentolimsg(energ, stabuf)
            If energ Then energbuf = energbuf & Mki(energ)
        End If
        comfil = Nothing
        stabuf = Nothing
    End Sub


    ''' <summary>
    ''' Reads color and grid settings from fl1, then adjusts colors for the scheme in scrm.opt and
    ''' init. With fsetup 0 the previous GrClr, GrPax, GrStyle, GrSthZ1 and GrSthZ2 are saved and
    ''' restored at the end, unless a scheme change below clears fl.
    ''' </summary>
    Public Sub GetSetupData1(ByRef fl1 As Short, ByRef fsetup As Short, ByRef Stclr As Short, ByRef SelClr As Short, ByRef BakRnd As Short, ByRef GrClr As Short, ByRef viewcl As Short, ByRef GridClr As Short, ByRef GrPax As Short, ByRef GrStyle As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single)
        Dim fl As Short
        Dim prtd As Short
        Dim engr As Short
        Dim dsetz1, dsetz2 As Single
        Dim dGrPax As Short
        Dim dGrStyle As Short
        Dim dumname As String
        Dim dGrClr As Short

        fl = 0
        If fsetup = 0 Then
            dGrClr = GrClr
            dGrPax = GrPax
            dGrStyle = GrStyle
            dsetz1 = GrSthZ1
            dsetz2 = GrSthZ2
            fl = 1
        End If
        ComInputInt4(fl1, Stclr, SelClr, BakRnd, GrClr)
        ComInputInt4(fl1, viewcl, GridClr, GrPax, GrStyle)
        Input(fl1, GrSthZ1)
        Input(fl1, GrSthZ2)
        dumname = oDim(avIndex).sDirOpt & "scrm.opt"
        ' When IsFile gives 0 for scrm.opt the values just read are returned unchanged, without
        ' the restore step.
        If IsFile(dumname) = 0 Then GoTo finish_

        dumname = oDim(avIndex).sDirOpt & "scrm.opt"
        OpenForInAsciiFile(dumname, prtd)
        ' scrm.opt holds a scheme flag and the global ScrMode, which GetSetupData3 also tests.
        Input(prtd, engr)
        Input(prtd, ScrMode)
        FileClose(prtd)

        ' Flag 0 with init 1 forces GrClr 15; flag 1 with init 2 sets a light scheme. Both clear
        ' fl so the freshly read values are not replaced by the saved ones.
        If (engr = 0) And (init = 1) Then
            GrClr = 15
            fl = 0
        ElseIf (engr = 1) And (init = 2) Then
            GrClr = 0
            SelClr = 1
            BakRnd = 15
            fl = 0
            viewcl = 255
            Stclr = 14
            GridClr = 1
        End If

        ' With init 1 only GrClr 0 and 15 are kept; a read GrClr of 7 becomes 15, giving BakRnd 0,
        ' viewcl 0 and Stclr 15, and SelClr and GridClr follow GrClr.
        If init = 1 Then
            If GrClr <> 0 And GrClr <> 15 Then GrClr = 15
            If GrClr = 0 Then
                BakRnd = 15
                viewcl = 255
                Stclr = 15
            End If

            If GrClr = 15 Then
                BakRnd = 0
                viewcl = 0
                Stclr = 15
            End If


            SelClr = GrClr
            GridClr = GrClr
            Mviewcl = viewcl
        End If

        ' Restoring after the init 1 step lets GrClr revert while SelClr and GridClr keep the
        ' adjusted color.
        If fl = 1 Then
            GrClr = dGrClr
            GrPax = dGrPax
            GrStyle = dGrStyle
            GrSthZ1 = dsetz1
            GrSthZ2 = dsetz2
        End If
finish_:
    End Sub


    ''' <summary>
    ''' Reads ten snap, grid and related values in this fixed order from the current position of
    ''' fl1.
    ''' </summary>
    Public Sub GetSetupData2(ByRef fl1 As Short, ByRef SnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef GridOn As Short, ByRef GridDX As Single, ByRef GridDY As Single, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short)
        Input(fl1, SnapOn)
        Input(fl1, GridMdx)
        Input(fl1, GridMdy)
        Input(fl1, GridOn)
        Input(fl1, GridDX)
        Input(fl1, GridDY)
        Input(fl1, Hdist)
        Input(fl1, Htheta)
        Input(fl1, Hin)
        Input(fl1, Hbrd)
    End Sub
    ''' <summary>
    ''' Reads the remaining setup values from fl1, then overrides horind: modes 11 or 12 with
    ''' ScrMode 2 give 1, modes 9 or 10 with ScrMode 1 give 1.26.
    ''' </summary>
    Public Sub GetSetupData3(ByRef fl1 As Short, ByRef MirStay As Short, ByRef SclStay As Short, ByRef RotStay As Short, ByRef DSclEqu As Short, ByRef DivGrStyle As Short, ByRef horind As Single, ByRef selectw As Short, ByRef pointW As Short, ByRef ZoomUndoOn As Short, ByRef FastTextOn As Short, ByRef ArcPoints As Single)
        ComInputInt4(fl1, MirStay, SclStay, RotStay, DSclEqu)
        Input(fl1, DivGrStyle)
        Input(fl1, horind)
        ComInputInt4(fl1, selectw, pointW, ZoomUndoOn, FastTextOn)
        Input(fl1, ArcPoints)
        If ((screenmode = 11) Or (screenmode = 12)) And ScrMode = 2 Then
            horind = 1
        ElseIf ((screenmode = 9) Or (screenmode = 10)) And ScrMode = 1 Then
            horind = 1.26
        End If
    End Sub
    ''' <summary>
    ''' Converts a box given by two text cells into graphics coordinates; txi1 and tyi1 are locals
    ''' shared between the two textgraphics calls, and xminv1 to ymaxv1 return the box.
    ''' </summary>
    Public Sub BoxTextGraphics(ByRef ntx1 As Integer, ByRef nty1 As Integer, ByRef ntx2 As Integer, ByRef nty2 As Integer, ByRef xminv1 As Integer, ByRef yminv1 As Integer, ByRef xmaxv1 As Integer, ByRef ymaxv1 As Integer)
        Dim txi1, tyi1 As Integer
        textgraphics(ntx1, nty1, xminv1, yminv1, txi1, tyi1)
        textgraphics(ntx2, nty2, txi1, tyi1, xmaxv1, ymaxv1)
    End Sub
    ''' <summary>
    ''' Builds the drawing area from the text window corners, lets GetCyrazoBorder adjust it, then
    ''' derives the scaled width, height and vertical origin.
    ''' </summary>
    Public Sub CalcSxdScreen(ByRef tx1 As Integer, ByRef ty1 As Integer, ByRef tx2 As Integer, ByRef ty2 As Integer, ByRef horind As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef minscrx As Integer, ByRef minscry As Integer)
        BoxTextGraphics(tx1, ty1, tx2, ty2, xminv, yminv, xmaxv, ymaxv)
        GetCyrazoBorder(tx1, ty1, tx2, ty2, xminv, yminv, xmaxv, ymaxv, avIndex)

        ' A zero horind becomes 1 so the division cannot fail; a box from 100 to 740 with horind
        ' 1.26 gives 640 / 1.26, about 507.9, stored in the Integer scrwx as 508.
        If horind = 0 Then horind = 1
        scrwx = (xmaxv - xminv) / horind
        scrwy = ymaxv - yminv
        minscrx = xminv
        ' minscry is the top edge for a top left origin, otherwise yminv plus scrwy, which equals
        ' ymaxv.
        If oProp(avIndex).OriginTopLeft = True Then
            minscry = yminv
        Else
            minscry = scrwy + yminv
        End If
    End Sub
    ''' <summary>
    ''' Sets the startup state of the drawing screen: option file names with the language suffix
    ''' from GetCountry, the text window and command row, the graphics area and a centered mouse.
    ''' </summary>
    Public Sub GetStartSxd(ByRef sxdmnf As String, ByRef butfil As String, ByRef pullfil As String, ByRef viewcl As Short, ByRef horind As Single, ByRef gselect As String, ByRef AllSp As String, ByRef ScrW As Short, ByRef charh As Integer, ByRef charw As Short, ByRef bufmin As Single, ByRef bufmax As Single, ByRef llnff As Short, ByRef tx1 As Integer, ByRef tx2 As Integer, ByRef ty1 As Integer, ByRef ty2 As Integer, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef upycmnd As Short, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef nowin As Short, ByRef cmndline As String, ByRef msgline As String)
        Dim correl As Single
        Dim prtd As Short
        Dim opt As String
        Dim dums As String
        Dim nx As Integer
        GetCountry(prtd, avIndex)
        opt = Fnsti(prtd) & ".opt"
        sxdmnf = oDim(avIndex).sDirOpt & "sxdm" & opt
        ' Screen modes 11 and 12 use the butnv_ button file, all others butne_.
        If screenmode = 11 Or screenmode = 12 Then
            butfil = oDim(avIndex).sDirOpt & "butnv_" & opt
        Else
            butfil = oDim(avIndex).sDirOpt & "butne_" & opt
        End If
        pullfil = oDim(avIndex).sDirOpt & "pldnm" & opt

        ' Command codes written between > separators.
        gselect = "> 2> 3> 26> 28> 29> 30> 8> 9> 10> 11> 12> 64> 66> 56> 209> 210>"

        AllSp = GetAllSp()
        ScrW = 80
        dums = Space(ScrW)
        oModLb1(avIndex).putmhn(dums)

        bufmin = 5000
        bufmax = 10000
        llnff = 3
        ' scrparametr returns the character height and a Single width, which charw stores as a
        ' Short.
        scrparametr(screenmode, charh, correl, nx)
        charw = correl
        ' The text window spans columns 9 to ScrW minus 2 and rows 3 to five rows above lastline;
        ' the command row sits two rows below its bottom.
        tx1 = 9
        ty1 = 3
        tx2 = ScrW - 2
        ty2 = lastline - 5

        oModSxd1(avIndex).SetSxdtextW(tx1, tx2, ty1, ty2)
        upycmnd = ty2 + 2

        ' A nonempty sCyrazoFile clears oCyrazo before the area is measured.
        If Len(oDim(avIndex).sCyrazoFile) Then oCyrazo(avIndex).Cls()

        CalcSxdScreen(tx1, ty1, tx2, ty2, horind, xminv, yminv, xmaxv, ymaxv, scrwx, scrwy, minscrx, minscry)
        ' The mouse starts at the area center; xminv 0 and xmaxv 640 put it at 320.
        oDim(avIndex).AvMouseX = xminv + (xmaxv - xminv) / 2
        oDim(avIndex).AvMouseY = yminv + (ymaxv - yminv) / 2
        nowin = 1
        oModLb1(avIndex).mouseput()
        GetMessage((39), cmndline, avIndex)    '' INTRODUCE A COMMAND OR SELECT
        GetMessage((40), msgline, avIndex)
        dums = "@"
        oModSxd2(avIndex).sxdputmhn(dums)


        dums = Nothing
        opt = Nothing
    End Sub

End Class

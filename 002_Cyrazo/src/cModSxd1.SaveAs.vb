' Collects drawing-editor helpers that all act on the one program instance picked by avIndex,
' which the constructor copies from prgGlobals.o_index and every method then uses to index the
' shared per-instance arrays such as oDim, oProp and oModSxd. Most routines return their results
' by rewriting ByRef arguments, so callers keep the state and pass it back in. The helpers cover
' the save-as flow, reading a typed command from the screen, crosshair drawing, saving and
' switching selection state, zoom-window scaling, point snapping, multi-copy grid stepping,
' clearing polyline bytes in the sxdarr buffers, and drawing or selection-testing a parallelogram.
' The multi-copy routines are meant to run in turn: MultiBDxy fixes base and step, MultiFirstNewXY
' places the current cell, and MultiCount moves to the next one.
Partial Friend Class cModSxd1

    ''' <summary>
    ''' Gets a target name either from a preset, where Get_SaveAsFile returns a folder in outf and a
    ''' name in e, or from the file dialog, then checks it and passes it to SAVEsxdFile. In preset
    ''' mode boxans is forced to 1 as if the dialog were accepted, but a nonempty outf that is not a
    ''' directory jumps to the end label without saving.
    ''' </summary>
    Public Sub SaveAsFile(ByRef viewcl As Short, ByRef boxans As Short, ByRef nowfile As String)
        Dim exitnow As Short
        Dim found As String
        Dim e, outf As String
        Dim li As Short
        Dim usePreset As Boolean
        ' found holds the data directory as it was before a preset folder can replace it further
        ' down.
        found = prgGlobals.oDim(avIndex).sDataDir
        li = 0
        Call prgGlobals.oDirect(avIndex).Get_SaveAsFile(outf, e)
        ' A nonempty preset name selects preset mode; an empty one falls through to the dialog.
        If Len(e) <> 0 Then
            If Len(outf) <> 0 Then
                If Not LibFileIO.isDirectory(outf) Then
GoTo CancelSaveAsFile
                End If
            End If
            usePreset = True
            boxans = 1
        Else
            ' The dialog reports acceptance in boxans and the chosen name in e; li is always
            ' passed as 0.
            Call prgGlobals.oModCyrazo(avIndex).GetFileDialogBox(viewcl, boxans, li, e)
        End If
        If boxans = 1 Then
            ' An accepted but empty name beeps and returns without saving.
            If Len(e) = 0 Then
                Call LibApi.Beep()
                Exit Sub
            End If
            ' CheckFileName can set boxans to 0, which abandons the save.
            Call prgGlobals.oModCyrazo(avIndex).CheckFileName(e, boxans)
            If boxans = 0 Then
                e = Nothing
                Exit Sub
            End If
            ' Only a bare name is accepted: any colon, backslash or dot rejects it with a beep, so
            ' "plan" passes while "plan.x" or "C:plan" are refused, and the folder can only come
            ' from sDataDir.
            If (InStr(e, ":") <> 0 Or InStr(e, "\") <> 0 Or InStr(e, ".") <> 0) Then
                Call LibApi.Beep()
                e = Nothing
                Exit Sub
            End If
            ' Only in preset mode are sDataDir switched to the preset folder and the caller's
            ' nowfile set to the new name; after a dialog save nowfile is left as it was.
            If usePreset Then
                If Len(outf) <> 0 Then prgGlobals.oDim(avIndex).sDataDir = outf
                nowfile = e
            End If
            Select Case (UCase(e) = UCase(nowfile)) And (UCase(found) = UCase(prgGlobals.oDim(avIndex).sDataDir))
            End Select
            Call prgGlobals.oModSxd(avIndex).SAVEsxdFile(e, exitnow)
        End If
        e = Nothing
CancelSaveAsFile:
    End Sub
    ''' <summary>
    ''' Reads cmndlinew characters from the screen at column cmndlx0, row ycmnd, and returns in
    ''' entermsg whatever follows the first colon, after DejikenaMikra has processed it. Example:
    ''' width 20 and screen text "Command: line" put the colon at 8, so Mid takes 12 characters from
    ''' position 9, giving " line" plus trailing spaces.
    ''' </summary>
    Public Sub GiveMeCmndLStr(ByRef cmndlinew As Short,
                              ByRef under As String,
                              ByRef cmndlx0 As Short,
                              ByRef ycmnd As Short,
                              ByRef entermsg As String)
        Dim ik As Short
        ' under is filled with cmndlinew spaces before scrgetb receives it, so the buffer already
        ' has the full width.
        under = Space(cmndlinew)
        Call PrgRest.scrgetb(under, cmndlx0, ycmnd, cmndlinew)
        ik = InStr(under, ":")
        entermsg = Nothing
        ' With no colon on the line entermsg stays Nothing and DejikenaMikra is not called.
        If ik <> 0 Then
            entermsg = Mid(under, ik + 1, cmndlinew - ik)
            PrgRest.DejikenaMikra(entermsg)
        End If
    End Sub
    ''' <summary>
    ''' Folds the mode flags into one code: 1 when rotate, mirror, scale or transform is on, 2 when
    ''' only move is on, else 0.
    ''' </summary>
    Public Sub Nearmatrch(ByRef matrch As Short,
                          ByRef rotateon As Short,
                          ByRef mirroron As Short,
                          ByRef scaleon As Short,
                          ByRef moveon As Short,
                          ByRef TranformOn As Short)
        matrch = 0
        ' Flags are compared with exactly 1, so other nonzero values count as off, and move is
        ' reported only when none of the four others is on, e.g. rotateon=1 with moveon=1 gives 1.
        If rotateon = 1 Or mirroron = 1 Or scaleon = 1 Or TranformOn = 1 Then
            matrch = 1
        ElseIf moveon = 1 Then 
            matrch = 2
        End If
    End Sub
    ''' <summary>
    ''' Draws the crosshair at (xms, yms): a vertical line from yminv to ymaxv and a horizontal line
    ''' from xminv to xmaxv, then a zoom box or a circle. Nothing is drawn while freehand drawing
    ''' runs on a touch screen, or when AutoRedraw is off.
    ''' </summary>
    Public Sub NearStauros1(ByRef xms As Short,
                            ByRef yms As Short,
                            ByRef xminv As Integer,
                            ByRef yminv As Integer,
                            ByRef xmaxv As Integer,
                            ByRef ymaxv As Integer,
                            ByRef Stclr As Short,
                            ByRef lineon As Short,
                            ByRef selectw As Short,
                            ByRef zoomon As Short)
        Dim x1, x2, y1, y2, siz1 As Short
        If Not (oModSxd(avIndex).FreehandLineOn <> 0 And oProp(avIndex).TouchScreenOn) Then
            If oProp(avIndex).AutoRedraw = True Then
                ' The Integer bounds are narrowed with CShort, which throws OverflowException for
                ' values outside the Short range.
                x1 = xms : y1 = CShort(yminv) : x2 = xms : y2 = CShort(ymaxv)
                oModSxd3(avIndex).CyrazoLine(x1, y1, x2, y2, Stclr, False)
                x1 = CShort(xminv) : y1 = yms : x2 = CShort(xmaxv) : y2 = yms
                oModSxd3(avIndex).CyrazoLine(x1, y1, x2, y2, Stclr, False)
                ' zoomon takes precedence: when it is nonzero XiZoom draws and the circle is
                ' skipped even if lineon is set.
                If zoomon Then
                    Call XiZoom(selectw, xms, yms, Stclr, xminv, yminv, xmaxv, ymaxv)
                ElseIf lineon Then
                    ' Equal width and height of CrossCircleSize make the ellipse a circle centred
                    ' on the cursor.
                    siz1 = oProp(avIndex).CrossCircleSize
                    oModSxd3(avIndex).CyrazoEllipse(xms, yms, siz1, siz1, Stclr, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets checkclick to 1, saves mselect, selecton, onlyselect, x1dist and y1dist into the old
    ''' arguments, and then switches to select-only mode.
    ''' </summary>
    Public Sub NearStauros2(ByRef checkclick As Short,
                            ByRef old1 As Short,
                            ByRef mselect As Short,
                            ByRef old2 As Short,
                            ByRef selecton As Short,
                            ByRef old3 As Short,
                            ByRef onlyselect As Short,
                            ByRef oldx1 As Single,
                            ByRef x1dist As Single,
                            ByRef oldy1 As Single,
                            ByRef y1dist As Single)
        checkclick = 1
        ' The copies must be taken first, because the following lines overwrite mselect, selecton
        ' and onlyselect.
        old1 = mselect
        old2 = selecton
        old3 = onlyselect
        oldx1 = x1dist
        oldy1 = y1dist
        selecton = 0
        mselect = 0
        onlyselect = 1
    End Sub
    ''' <summary>
    ''' Turns on select-only mode, makes the first point the rotation centre and stores the offset
    ''' to the new point. Example: first (10,5), new (14,2) gives x1dist 4 and y1dist -3.
    ''' </summary>
    Public Sub NearStauros3(ByRef onlyselect As Short,
                            ByRef RotX As Single,
                            ByRef FirstX As Single,
                            ByRef RotY As Single,
                            ByRef FirstY As Single,
                            ByRef x1dist As Single,
                            ByRef newxe As Single,
                            ByRef y1dist As Single,
                            ByRef newye As Single)
        onlyselect = 1
        RotX = FirstX
        RotY = FirstY
        x1dist = newxe - FirstX
        y1dist = newye - FirstY
    End Sub
    ''' <summary>
    ''' Puts the record-building state back to its starting values: layer from LayerPen, a
    ''' five-character NUL header, pointers at 1, bracket codes 91 and 93, and an empty kill and
    ''' last-record buffer.
    ''' </summary>
    Public Sub NearResetSxdData(ByRef LayerNo As Short,
                         ByRef sxdheader As String,
                         ByRef objpoi As Single,
                         ByRef aasxdar As Single,
                         ByRef nonew As Short,
                         ByRef arxcc As Short,
                         ByRef telch As Short,
                         ByRef BFKill As String,
                         ByRef BLKlen As Short,
                         ByRef StartPos As Short,
                         ByRef aaChange As Short,
                         ByRef chr1 As String,
                         ByRef chr0 As String,
                         ByRef chrS As String,
                         ByRef oldlastrec As String)
        LayerNo = oProp(avIndex).LayerPen
        sxdheader = New String(Chr(0), 5)
        objpoi = 1
        aasxdar = 1
        nonew = 1
        arxcc = Asc("[") : telch = Asc("]")
        BFKill = Nothing
        BLKlen = 68 : StartPos = 22
        aaChange = 0
        chr1 = Chr(1) : chr0 = Chr(0)
        ' chrS is the four characters 1,1,0,1 and is also copied into dchrS, so the value outlives
        ' this call's ByRef arguments.
        chrS = chr1 & chr1 & chr0 & chr1
        oldlastrec = Nothing
        dchrS = chrS
    End Sub
    ''' <summary>
    ''' Sets block colours, looks up the block library entry blkfl and its size, and logs blkfl to a
    ''' temporary file while LShow is at least 1. LShow counts the writes, so ~block.tmp is opened
    ''' only when LShow is exactly 1, and later calls reuse bfh.
    ''' </summary>
    Public Sub NearBlock1(ByRef cclrb As Short,
                             ByRef BakRnd As Short,
                             ByRef SelPoi As Short,
                             ByRef SelClr As Short,
                             ByRef blkfl As String,
                             ByRef bsize As Single,
                             ByRef LShow As Short,
                             ByRef bfh As Short,
                             ByRef BlockRf As Short)
        Dim sfil As String
        Call oModSxd2(avIndex).BlockColor(cclrb, BakRnd, SelPoi, SelClr)
        Call oModCyrazo(avIndex).BlockLibExist(blkfl, bsize)
        If LShow < 1 Then
        ElseIf LShow = 1 Then 
            sfil = oDim(avIndex).sWorkDir & "~block.tmp"
            Call PrgRest.OpenForOutAsciiFile(sfil, bfh)
        End If
        ' Example: LShow 1 opens the file, writes and becomes 2; the next call writes with the
        ' same handle and becomes 3; LShow below 1 writes nothing and leaves BlockRf unchanged.
        If LShow >= 1 Then
            LShow = LShow + 1
            PrintLine(bfh, blkfl)
            BlockRf = 0
        End If
    End Sub
    ''' <summary>
    ''' Copies part of sxdarr into ObjIdent, with a start one past Fnr(kindpos) and a fixed 16 as
    ''' the second bound for ApoArrString.
    ''' </summary>
    Public Sub GetObjSet(ByRef kindpos As Short,
                             ByRef sxdarr() As Short,
                             ByRef ObjIdent As String)
        Dim fromc, enden As Single
        enden = 16
        fromc = LibMath.Fnr(kindpos) + 1
        Call LibMemory.ApoArrString(sxdarr, fromc, enden, ObjIdent)
    End Sub
    ''' <summary>
    ''' Adds one object record to bufferstr and writes the buffer to the stream file at tposit once
    ''' it grows past its limit. An empty sObjStr returns at once; kindline 13 skips SetProperties;
    ''' an object whose length is not below bufma is not added at all.
    ''' </summary>
    Public Sub SetNewDrawCopy(ByRef StartPos As Short,
                              ByRef sObjStr As cAddString,
                              ByRef bufferstr As String,
                              ByRef bufmin As Single,
                              ByRef bufmax As Single,
                              ByRef thandle As Short,
                              ByRef tposit As Integer,
                              ByRef sProperties() As String,
                              ByRef kindline As Short)
        Dim bknt As String
        Dim hoso, bufmi, bufma As Single
        Dim smid, barkl As Short

        Dim pushpos As String
        If sObjStr.Length() = 0 Then Exit Sub
        ' bufma is bufmax + Fnr(StartPos) + 5 and caps each object's length; bufmi is the flush
        ' threshold for the whole buffer.
        bufmi = 2000 : bufma = bufmax + Fnr(StartPos) + 5
        If Not kindline = 13 Then
            Call prgSxd4.SetProperties(sObjStr, sProperties, avIndex)
        End If
        If sObjStr.Length() < bufma Then
            'WIDE LIMIT 2000 BYTES
            smid = sObjStr.Length
            ' Each record is the Mki form of its length followed by the EndAdd content.
            bknt = Mki(smid)
            bknt = bknt & sObjStr.EndAdd()
            Call oModSxd2(avIndex).addinselstr(bufferstr, bknt, bufmi, bufma, barkl)
            hoso = Len(bufferstr)
            ' A flush happens when the buffer exceeds bufmi or addinselstr returns barkl = 0; bknt
            ' is parked with PushSelectStr so it survives while bufferstr is written and emptied.
            If hoso > bufmi Or barkl = 0 Then
                'NOW PUSH POSIT IN EN STREAM FILE AND PRINT HERE:
                Call PushSelectStr(bknt, pushpos)
                bknt = Nothing
                Call LibFileIO.PrintStreamX(thandle, tposit, bufferstr)
                bufferstr = Nothing
                ' With barkl = 0 the parked record becomes the new bufferstr; otherwise it goes
                ' back into bknt, which is then cleared below.
                If barkl = 0 Then
                    Call PopSelectStr(pushpos, bufferstr)
                Else
                    Call PopSelectStr(pushpos, bknt)
                End If
            End If
        End If
        bknt = Nothing : pushpos = Nothing
    End Sub
    Public Sub MakeNowArcRange(ByRef ssegkm As Short,
                               ByRef soff0 As Short,
                               ByRef ena As Short,
                               ByRef pente As Short,
                               ByRef eji As Short,
                               ByRef xyz1() As Single,
                               ByRef xyzE1() As Single,
                               ByRef xyzE2() As Single)
        ' Writes the arc's points into segment ssegkm at offset soff0: the full list from xyz1 at
        ' slot ena, then the xyzE1 and xyzE2 sets at slots pente and eji.
        Call oModSxd2(avIndex).putsxdXYZpoints2(ssegkm, soff0, ena, xyz1) 'SPH,CX,CY,SR,SR,ABT,EBT
        'NO INTRUPT ARC
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, pente, xyzE1) 'CX,CY
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, eji, xyzE2) 'SR,SR,ABT,EBT
    End Sub
    Public Sub MakeNowTextRange(ByRef ssegkm As Short,
                                ByRef soff0 As Short,
                                ByRef ena As Short,
                                ByRef eji As Short,
                                ByRef epta As Short,
                                ByRef okto As Short,
                                ByRef ennea As Short,
                                ByRef xyz1() As Single,
                                ByRef xyzE2() As Single,
                                ByRef xyzE3() As Single,
                                ByRef xyzE4() As Single,
                                ByRef xyzE5() As Single)
        ' xyz1 carries the text box corners in elements 1,2 and 4,5; the four corner pairs built
        ' from them fill slots eji, epta, okto and ennea. Example: xyz1(1)=0, (2)=0, (4)=10, (5)=3
        ' gives (0,0), (10,3), (0,3) and (10,0).
        Call oModSxd2(avIndex).putsxdXYZpoints2(ssegkm, soff0, ena, xyz1)
        'XY LEFT/BOT
        xyzE2(1) = xyz1(1) : xyzE2(2) = xyz1(2)
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, eji, xyzE2)
        'XY RIGHT/TOP
        xyzE3(1) = xyz1(4) : xyzE3(2) = xyz1(5)
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, epta, xyzE3)
        'XY LEFT/TOP
        xyzE4(1) = xyz1(1) : xyzE4(2) = xyz1(5)
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, okto, xyzE4)
        'XY RIGHT/BOT
        xyzE5(1) = xyz1(4) : xyzE5(2) = xyz1(2)
        Call oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, ennea, xyzE5)
    End Sub
    ''' <summary>
    ''' Snaps the second point to a horizontal or vertical line through the first; it does nothing
    ''' when OrthoOn is 0 or ArcOn is 3.
    ''' </summary>
    Public Sub OrthoSecondPoint(ByRef OrthoOn As Short,
                                ByRef ArcOn As Short,
                                ByRef FirstX As Single,
                                ByRef FirstY As Single,
                                ByRef NewX As Single,
                                ByRef NewY As Single)
        Dim dx, dy As Single
        If OrthoOn = 0 Or ArcOn = 3 Then Exit Sub
        dx = Math.Abs(NewX - FirstX)
        dy = Math.Abs(NewY - FirstY)
        'HERE WE SET THE ORTHO
        If dx > dy Then
            NewY = FirstY
        Else
            NewX = FirstX
        End If
    End Sub
    ''' <summary>
    ''' Replaces the point with the auto-osnap point only when auto-osnap is on and its marker is
    ''' visible, and returns True only when it did so, leaving NewX and NewY untouched otherwise.
    ''' </summary>
    Public Function AutoOsnapApply(ByRef NewX As Single,
                                   ByRef NewY As Single) As Boolean
        AutoOsnapApply = False
        'IF WE AUTO OSNAP
        If oProp(avIndex).AutoOSnap Then
            If oProp(avIndex).oAutoOSnap.AutoOSnapVisible Then
                NewX = oProp(avIndex).oAutoOSnap.AutoOsnapX
                NewY = oProp(avIndex).oAutoOSnap.AutoOsnapY
                AutoOsnapApply = True
            End If
        End If
    End Function
    Public Sub MakeZoomRange(ByRef zx1 As Single,
                             ByRef zy1 As Single,
                             ByRef zx2 As Single,
                             ByRef zy2 As Single,
                             ByRef scrwx As Integer,
                             ByRef scrwy As Integer,
                             ByRef synt As Single,
                             ByRef wdmaxx As Single,
                             ByRef wdmaxy As Single,
                             ByRef Minx As Single,
                             ByRef Miny As Single,
                             ByRef Maxx As Single,
                             ByRef Maxy As Single,
                             ByRef ZoomDx As Single,
                             ByRef ZoomDy As Single)
        Dim syntx, syntY, Max, syntA As Single

        ' Only a window with nonzero width and height is processed; a degenerate one leaves every
        ' argument unchanged.
        If Not zx1 = zx2 And Not zy1 = zy2 Then
            Call SwapSingle(zx1, zy1, zx2, zy2)
            Max = (scrwx) : syntA = (scrwy)
            syntx = Max / (zx2 - zx1)
            syntY = syntA / (zy2 - zy1)
            ' synt is the smaller screen-to-window ratio, so the whole window fits. Example:
            ' screen 800x600 with a 100x50 window gives 8 and 12, so synt is 8.
            If syntx < syntY Then
                synt = syntx
            Else
                synt = syntY
            End If
            ' These factors grow the window along its shorter axis to the screen's shape: in the
            ' example syntx is 1 and syntY is 1.5, so ZoomDy becomes 75 and the window 100x75.
            syntx = Max / ((zx2 - zx1) * synt)
            syntY = syntA / ((zy2 - zy1) * synt)
            ZoomDy = ((zy2 - zy1) * syntY)
            zy2 = zy1 + ZoomDy
            ' When normalising is allowed and the grown window passes the drawing's maximum, the
            ' maximum is raised and all zoom files are erased.
            If oDim(avIndex).fNotNormalizeZoom = False And zy2 > wdmaxy Then
                wdmaxy = zy2
                Call oModSxd(avIndex).EraseAllZoomFiles()
            End If
            ZoomDx = ((zx2 - zx1) * syntx)
            zx2 = zx1 + ZoomDx
            If oDim(avIndex).fNotNormalizeZoom = False And zx2 > wdmaxx Then
                wdmaxx = zx2
                Call oModSxd(avIndex).EraseAllZoomFiles()
            End If
            'RESETING THE X, Y
            Call SwapSingle(zx1, zy1, zx2, zy2)
            'PUTF THE POINTS IN TEMPOR RANGED X DIMENTION
            Minx = zx1
            Miny = zy1
            Maxx = zx2
            Maxy = zy2
            ' The chosen scale is stored in CyrazoSynt as well as returned in synt.
            oDim(avIndex).CyrazoSynt = synt
        End If
    End Sub

    Public Sub MultiBDxy(ByRef FirstX As Single,
                          ByRef FirstY As Single,
                          ByRef NewX As Single,
                          ByRef NewY As Single,
                          ByRef MultiBx As Single,
                          ByRef MultiBy As Single,
                          ByRef MultiDx As Single,
                          ByRef MultiDy As Single)
        ' Sets the multi-copy base at the first point and the step to the offset to the new point.
        MultiBx = FirstX
        MultiBy = FirstY
        MultiDx = NewX - FirstX
        MultiDy = NewY - FirstY
        ' A zero step on one axis copies the other: first (0,0), new (5,0) gives steps 5 and 5; if
        ' both are zero they stay zero.
        If MultiDx = 0 Then MultiDx = MultiDy
        If MultiDy = 0 Then MultiDy = MultiDx
    End Sub
    Public Sub MultiFirstNewXY(ByRef FirstX As Single,
                                ByRef FirstY As Single,
                                ByRef NewX As Single,
                                ByRef NewY As Single,
                                ByRef MultiBx As Single,
                                ByRef MultiBy As Single,
                                ByRef MultiCx As Single,
                                ByRef MultiCy As Single,
                                ByRef MultiDx As Single,
                                ByRef MultiDy As Single)
        'MULTI: C = 1 IN FIRST RECT
        FirstX = MultiBx : FirstY = MultiBy
        ' Cell counters start at 1, so cell (Cx,Cy) lies (Cx-1) steps from the base: base (2,3),
        ' steps 5, Cx 3, Cy 2 give (12,8).
        NewX = MultiBx + (MultiCx - 1) * MultiDx
        NewY = MultiBy + (MultiCy - 1) * MultiDy
    End Sub
    Public Sub MultiCount(ByRef MultiOn As Short,
                               ByRef MultiCx As Single,
                               ByRef MultiCy As Single,
                               ByRef MultiMx As Single,
                               ByRef MultiMy As Single)
        'NEW MULTI COUNT:
        MultiCx = MultiCx + 1
        ' Counting runs along a row first; with MultiMx 3 and MultiMy 2 the cells go
        ' (1,1),(2,1),(3,1),(1,2)...(3,2), then MultiOn is cleared and MultiCy is left at 3.
        If MultiCx > MultiMx Then
            MultiCx = 1 : MultiCy = MultiCy + 1
            If MultiCy > MultiMy Then MultiOn = 0
        End If
    End Sub
    Public Sub SetNewPolyline(ByRef aasxdar As Single,
                               ByRef BAKaasxdar As Single,
                               ByRef objpoi As Single,
                               ByRef BAKobjpoi As Single,
                               ByRef MaxBytes As Single,
                               ByRef sxdarr() As Short)
        Dim ihm1, ibvio, tbytes As Single
        Dim tax1, mx1, mx2, syntox, mi1 As Short

        'WRITE ALL DELETED
        Call oModSxd(avIndex).SaveSxddata(aasxdar, sxdarr)
        ' Every buffer from the backup index up to the current one is cleared and saved, and
        ' afterwards objpoi, aasxdar and sxdarr are returned to the backed-up position.
        For ihm1 = BAKaasxdar To aasxdar
            Call oModSxd(avIndex).LoadSxddata(ihm1, sxdarr)
            If ihm1 = BAKaasxdar Then
                ' Only the first buffer keeps its bytes before BAKobjpoi; later buffers are
                ' cleared from offset 0. Example: BAKobjpoi 101 and MaxBytes 2000 give ibvio 100
                ' and tbytes 1908 first, then 0 and 2008.
                ibvio = BAKobjpoi - 1
            Else
                ibvio = 0
            End If
            tbytes = MaxBytes + 8 - ibvio
            mi1 = Fni(tbytes) : tax1 = 0
            mx2 = Fni(ibvio)
            ' The address of sxdarr(0) is resolved into mx1 and syntox, which FilChar needs along
            ' with count mi1, start mx2 and tax1 = 0.
            Call LibMemory.SegofDynar(VarPtr(sxdarr, 0), mx1, syntox)
            Call LibMemory.FilChar(mi1, mx2, mx1, syntox, tax1)
            Call oModSxd(avIndex).SaveSxddata(ihm1, sxdarr)
        Next ihm1
        objpoi = BAKobjpoi
        aasxdar = BAKaasxdar
        Call oModSxd(avIndex).LoadSxddata(aasxdar, sxdarr)
    End Sub
    Public Sub DeleteLastPolylineLine(ByRef aaLine As Short,
                                        ByRef aasxdar As Single,
                                        ByRef BAKaasxdar As Single,
                                        ByRef objpoi As Single,
                                        ByRef BAKobjpoi As Single,
                                        ByRef MaxBytes As Single,
                                        ByRef sxdarr() As Short)
        Dim ibvio, ihm2, ihm1 As Single
        Dim mi1, mx2, mx1, syntox, tax1 As Short
        ' Clears one 51-byte slice of the current buffer, saves it and moves objpoi back by 51;
        ' the offset starts at BAKobjpoi - 1 only in the backup buffer. Example: BAKobjpoi 11 and
        ' aaLine 2 give start 10 + 102 = 112.
        If aasxdar = BAKaasxdar Then
            ibvio = BAKobjpoi - 1
        Else
            ibvio = 0
        End If
        ihm1 = 51 : mi1 = Fni(ihm1) : tax1 = 0
        ihm2 = ibvio + Fnr(aaLine) * 51
        mx2 = Fni(ihm2)
        Call LibMemory.SegofDynar(VarPtr(sxdarr, 0), mx1, syntox)
        Call LibMemory.FilChar(mi1, mx2, mx1, syntox, tax1)
        Call oModSxd(avIndex).SaveSxddata(aasxdar, sxdarr)
        objpoi = objpoi - 51
    End Sub
    Public Sub ShowParallilogrammo(ByRef x1 As Single,
                                     ByRef y1 As Single,
                                     ByRef x2 As Single,
                                     ByRef y2 As Single,
                                     ByRef x3 As Single,
                                     ByRef y3 As Single,
                                     ByRef x4 As Single,
                                     ByRef y4 As Single,
                                     ByRef atr As Short)
        Dim ins As Short
        ' With atr 0 or more the four edges are drawn in order, the last one closing back to the
        ' first corner.
        If atr >= 0 Then
            Call oModSxd(avIndex).SxdLine(x1, y1, x2, y2, atr)
            Call oModSxd(avIndex).SxdLine(x2, y2, x3, y3, atr)
            Call oModSxd(avIndex).SxdLine(x3, y3, x4, y4, atr)
            Call oModSxd(avIndex).SxdLine(x4, y4, x1, y1, atr)
        ElseIf atr = -1 Then
            Call oModSxd(avIndex).SxdSelectLine(x1, y1, x2, y2, atr)
            Call oModSxd(avIndex).GiveSelect(ins)
            If ins = 0 Then atr = -2 : Exit Sub
            Call oModSxd(avIndex).SxdSelectLine(x2, y2, x3, y3, atr)
            Call oModSxd(avIndex).GiveSelect(ins)
            If ins = 0 Then atr = -2 : Exit Sub
            Call oModSxd(avIndex).SxdSelectLine(x3, y3, x4, y4, atr)
            Call oModSxd(avIndex).GiveSelect(ins)
            If ins = 0 Then atr = -2 : Exit Sub
            Call oModSxd(avIndex).SxdSelectLine(x4, y4, x1, y1, atr)
            Call oModSxd(avIndex).GiveSelect(ins)
            If ins = 0 Then atr = -2
        End If
    End Sub
    ''' <summary>
    ''' avIndex is taken from prgGlobals.o_index when the object is built, so that index must
    ''' already point at the intended instance before construction.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'INITIALISE PROPERTY VALUES
        avIndex = prgGlobals.o_index
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class

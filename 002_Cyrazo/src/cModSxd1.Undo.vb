' Undo and redo for drawing commands are stored as strings: a two-character kind code from
' LibMath.Mki, fixed-width 4-character numeric fields from LibMath.Mks, and then the selection
' string. MakeUndoStrTranformation and ExplPedStreDiv build these records and push them with
' UndoBuffer. MakeTransfUndo, Kind13Undo and Kind1617Undo split them back into the caller's ByRef
' state, and MakeTransfUndo builds the matching redo record in the same layout. The Cancel
' routines return groups of ByRef command flags and parameters to idle values between commands.
' The rest are command-line display helpers and small geometry helpers for offsets, dividing a
' line, and ellipse and circle bounds.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cModSxd1
    ''' <summary>
    ''' Splits a record laid out as kind (chars 1-2), selection length (chars 3-4), selection, then
    ''' the old coordinates up to the end. For example, with a 30-character record and a length of
    ''' 10, the selection is chars 5-14 and oldxyz is the 16 characters from 15 to 30. Setting
    ''' refrxyz to 1 and drawchange to 2 asks the caller to restore and redraw. Redo is switched on
    ''' only when energty is 25.
    ''' </summary>
    Public Sub Kind13Undo(ByRef undostr As String, ByRef SelectStr As String, ByRef oldxyz As String, ByRef refrxyz As Short, ByRef redostr As String, ByRef drawchange As Short, ByRef energty As Short, ByRef redoon As Short)
        Dim selLen As Single

        selLen = LibMath.cvi(VB.Mid(undostr, 3, 2))
        SelectStr = VB.Mid(undostr, 5, CInt(selLen))
        oldxyz = VB.Mid(undostr, CInt(5 + selLen), Len(undostr) - selLen - 4)
        refrxyz = 1
        redostr = vbNullString
        drawchange = 2
        If energty = 25 Then redoon = 1

    End Sub

    ''' <summary>
    ''' Drops the two-character kind header and passes the rest to LibMath.FourRcvs, starting at
    ''' position 1, to fill the four coordinates. This has the same shape as the record
    ''' SetZoomUndoKind builds: a kind followed by the FnMks4 block.
    ''' </summary>
    Public Sub Kind1617Undo(ByRef undostr As String, ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single)
        Dim first As Short
        Dim strcord As String

        strcord = VB.Right(undostr, Len(undostr) - 2)
        first = 1
        LibMath.FourRcvs((strcord), first, zx1, zy1, zx2, zy2)
        strcord = vbNullString
    End Sub

    ''' <summary>
    ''' Each transform kind comes in a pair. Applying a record of the first kind (5, 7, 9, 11, 20,
    ''' 26) also builds a redo record of the second kind (6, 8, 10, 12, 21, 27) with the inverse
    ''' parameters. Applying a second-kind record clears redostr. The decoded parameters and the
    ''' on-flag tell the caller which transform to replay on SelectStr.
    ''' </summary>
    Public Sub MakeTransfUndo(ByRef kind As Short, ByRef undostr As String, _
                              ByRef redostr As String, ByRef redoon As Short, _
                              ByRef SelectStr As String, ByRef drawchange As Short, _
                              ByRef noselected As Short, _
                              ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef rotateon As Short, _
                              ByRef TranformOn As Short, ByRef TransArr(,) As Single, _
                              ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef mirroron As Short, _
                              ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef scaleon As Short, _
                              ByRef moveon As Short, ByRef StretchOn As Short, ByRef UndofsStr As String)


        Dim affstr As String
        Dim i As Single
        Dim strr As String
        Dim reas As Single
        Dim first As Short

        If kind = 5 Or kind = 6 Then
            ' A rotation record has three 4-char fields in chars 3-14 (theta, RotX, RotY), so the
            ' selection starts at char 15, which is why Len - 14 is used.
            strr = VB.Mid(undostr, 3, 12)
            SelectStr = VB.Right(undostr, Len(undostr) - 14)
            noselected = 1
            theta = LibMath.cvs(VB.Mid(strr, 1, 4))
            RotX = LibMath.cvs(VB.Mid(strr, 5, 4))
            RotY = LibMath.cvs(VB.Mid(strr, 9, 4))
            strr = vbNullString
            rotateon = 1
            drawchange = 2
            If kind = 5 Then
                ' The stored angle is already the inverse of the original rotation, so negating it
                ' again gives the redo. For example, a 30° rotation is stored as -30, the undo
                ' applies -30, and the redo stores 30.
                reas = -theta
                affstr = LibMath.Mks(reas) & LibMath.Mks(RotX) & LibMath.Mks(RotY)
                first = 6
                redostr = LibMath.Mki(first) & affstr & SelectStr
                redoon = 1
            Else
                redostr = vbNullString
            End If
        ElseIf kind = 7 Or kind = 8 Then
            strr = VB.Mid(undostr, 3, 16)
            SelectStr = VB.Right(undostr, Len(undostr) - 18)
            noselected = 1
            mirX1 = LibMath.cvs(VB.Mid(strr, 1, 4))
            mirY1 = LibMath.cvs(VB.Mid(strr, 5, 4))
            mirX2 = LibMath.cvs(VB.Mid(strr, 9, 4))
            mirY2 = LibMath.cvs(VB.Mid(strr, 13, 4))
            mirroron = 1
            drawchange = 2
            If kind = 7 Then
                ' A mirror across a line is its own inverse, so the redo record repeats the same
                ' four line coordinates, just under kind 8.
                affstr = LibMath.FnMks4(mirX1, mirY1, mirX2, mirY2)
                first = 8
                redostr = LibMath.Mki(first) & affstr & SelectStr
                redoon = 1
            Else
                redostr = vbNullString
            End If
        ElseIf kind = 9 Or kind = 10 Then
            strr = VB.Mid(undostr, 3, 16)
            SelectStr = VB.Right(undostr, Len(undostr) - 18)
            noselected = 1
            ScaleX = LibMath.cvs(VB.Mid(strr, 1, 4))
            ScaleY = LibMath.cvs(VB.Mid(strr, 5, 4))
            RotX = LibMath.cvs(VB.Mid(strr, 9, 4))
            RotY = LibMath.cvs(VB.Mid(strr, 13, 4))
            scaleon = 1
            drawchange = 2
            If kind = 9 Then
                ' With a zero factor no reciprocal exists, so no redo is built: redostr and redoon
                ' are left as they were. Otherwise, for example, a stored factor of 0.5 gives a
                ' redo factor of 2.
                If Not (ScaleX = 0 Or ScaleY = 0) Then
                    reas = 1 / ScaleX
                    affstr = LibMath.Mks(reas)
                    reas = 1 / ScaleY
                    affstr = affstr & LibMath.Mks(reas) & LibMath.Mks(RotX) & LibMath.Mks(RotY)
                    first = 10
                    redostr = LibMath.Mki(first) & affstr & SelectStr
                    redoon = 1
                End If
            Else
                redostr = vbNullString
            End If
        ElseIf kind = 11 Or kind = 12 Then
            ' A move record has only two 4-char offsets (chars 3-10), so the selection starts at
            ' char 11. The redo negates both offsets.
            strr = VB.Mid(undostr, 3, 8)
            SelectStr = VB.Right(undostr, Len(undostr) - 10)
            ScaleX = LibMath.cvs(VB.Mid(strr, 1, 4))
            ScaleY = LibMath.cvs(VB.Mid(strr, 5, 4))
            moveon = 1
            drawchange = 2
            noselected = 1
            If kind = 11 Then
                reas = -ScaleX
                affstr = LibMath.Mks(reas)
                reas = -ScaleY
                affstr = affstr & LibMath.Mks(reas)
                first = 12
                redostr = LibMath.Mki(first) & affstr & SelectStr
                redoon = 1
            Else
                redostr = vbNullString
            End If
        ElseIf kind = 20 Or kind = 21 Then
            ' The stretch record is kind, a 2-char length i, i characters of UndofsStr, 8
            ' characters of X and Y offsets, and then the selection. ExplPedStreDiv writes it in
            ' this layout.
            strr = VB.Mid(undostr, 3, 2)
            i = LibMath.cvi(strr)
            UndofsStr = VB.Mid(undostr, 5, CInt(i))
            affstr = VB.Mid(undostr, CInt(i + 5), 8)
            ScaleX = LibMath.cvs(VB.Mid(affstr, 1, 4))
            ScaleY = LibMath.cvs(VB.Mid(affstr, 5, 4))
            affstr = vbNullString
            ' The selection is everything after the 8 offset characters; with i = 4 it starts at
            ' character 17.
            SelectStr = VB.Mid(undostr, CInt(i + 13))
            StretchOn = 2
            noselected = 1
            moveon = 1
            drawchange = 2
            If kind = 20 Then
                ' The redo record copies the undo record and overwrites only the kind and the
                ' 8-character offset block in place with Mid$. Because of this, UndofsStr and the
                ' selection keep their positions.
                redostr = undostr
                first = 21
                Mid$(redostr, 1, 2) = LibMath.Mki(first)
                Mid$(redostr, CInt(i + 5), 8) = LibMath.Mks(-ScaleX) + LibMath.Mks(-ScaleY)
                redoon = 1
            Else
                redostr = vbNullString
            End If
        ElseIf kind = 26 Or kind = 27 Then
            ' The 36-character block after the kind is decoded into a 4x4 matrix, so the selection
            ' starts at char 39.
            ReDim TransArr(3, 3)
            strr = VB.Mid(undostr, 3, 36)
            prgSxd4.ReadMatrixString((strr), TransArr)
            SelectStr = VB.Right(undostr, Len(undostr) - 38)
            noselected = 1
            TranformOn = 1
            drawchange = 2
            If kind = 26 Then
                Dim TempMatrix(3, 3) As Single
                ' The inverse is worked out on a copy, so TransArr keeps the matrix the caller is
                ' about to apply. If the matrix cannot be inverted, the identity is used, so the
                ' redo then leaves the geometry unchanged.
                TempMatrix = VB6.CopyArray(TransArr)
                If Not LibMath.InvertMatrix(TempMatrix) Then
                    LibMath.MATidn(TempMatrix)
                End If

                strr = prgSxd4.sMatrixString(TempMatrix)
                first = 27
                redostr = LibMath.Mki(first) & strr & SelectStr
                redoon = 1
            Else
                redostr = vbNullString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the transform just applied as an undo entry holding its inverse, using the first
    ''' kind of each pair that MakeTransfUndo reads back. Only one branch runs, in the order rotate,
    ''' mirror, scale, move, matrix. When no flag is set, first stays 0 and strTra is empty, so the
    ''' entry is a zero kind followed by the selection.
    ''' </summary>
    Public Sub MakeUndoStrTranformation(ByRef SelectStr As String, ByRef rotateon As Short, ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, _
                                        ByRef mirroron As Short, ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, _
                                        ByRef scaleon As Short, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef moveon As Short, ByRef StayOld As Short, ByRef TranformOn As Short, ByRef TransArr(,) As Single)
        Dim i As Short
        Dim strTra As String
        Dim strAll As String
        Dim first As Short
        Dim affstr As String
        Dim reas As Single

        If rotateon = 1 Then
            first = 5
            reas = -theta
            strTra = LibMath.Mks(reas) & LibMath.Mks(RotX) & LibMath.Mks(RotY)
        ElseIf mirroron = 1 Then
            first = 7
            strTra = LibMath.Mks(mirX1) & LibMath.Mks(mirY1) & LibMath.Mks(mirX2) & LibMath.Mks(mirY2)

        ElseIf scaleon = 1 Then
            ' A zero scale factor has no reciprocal, so the jump to SxEnd skips the push entirely
            ' and no undo entry is recorded.
            If ScaleX = 0 Or ScaleY = 0 Then GoTo SxEnd
            first = 9
            reas = 1 / ScaleX
            affstr = LibMath.Mks(reas)
            reas = 1 / ScaleY
            strTra = affstr & LibMath.Mks(reas) & LibMath.Mks(RotX) & LibMath.Mks(RotY)
        ElseIf moveon = 1 Then
            first = 11
            ' Move offsets share the ScaleX and ScaleY parameters. Storing them negated lets the
            ' undo move the selection back.
            reas = -ScaleX
            affstr = LibMath.Mks(reas)
            reas = -ScaleY
            strTra = affstr & LibMath.Mks(reas)
        ElseIf TranformOn = 1 Then
            first = 26
            Dim TempMatrix(3, 3) As Single
            TempMatrix = VB6.CopyArray(TransArr)
            If Not LibMath.InvertMatrix(TempMatrix) Then
                LibMath.MATidn(TempMatrix)
            End If

            strTra = prgSxd4.sMatrixString(TempMatrix)
        End If

        i = 1
        ' The layout is the kind, then the parameter fields, then the selection, so MakeTransfUndo
        ' can find the selection from the fixed field width of each kind.
        strAll = LibMath.Mki(first) & strTra & SelectStr
        UndoBuffer(i, (strAll))
        strAll = vbNullString
        strTra = vbNullString
SxEnd:

    End Sub

    Public Sub Let4Integer(ByRef i1 As Short, ByRef i2 As Short, ByRef i3 As Short, ByRef i4 As Short, ByRef vli As Short)
        i1 = vli
        i2 = vli
        i3 = vli
        i4 = vli
    End Sub

    ''' <summary>
    ''' Pages are swapped only when the two indices differ. Saving comes before loading because both
    ''' calls use the same Temp buffer, and loading first would overwrite the current page's data
    ''' before it is saved.
    ''' </summary>
    Public Sub SwapSxdPages(ByRef Temp() As Short, ByRef Saasxdar As Single, ByRef Laasxdar As Single)
        If Not (Saasxdar = Laasxdar) Then
            prgGlobals.oModSxd(avIndex).SaveSxddata(Saasxdar, Temp)
            prgGlobals.oModSxd(avIndex).LoadSxddata(Laasxdar, Temp)

        End If
    End Sub

    Public Sub ResetCommandLine(ByRef h1 As String, ByRef cmndlinew As Short, ByRef cmndlx0 As Short, ByRef inpcomx As Short, ByRef inpcomy As Short, ByRef cmndline As String, ByRef OldComH As String)
        Dim h As String

        ' Pads or cuts h1 to exactly cmndlinew characters so the redraw covers the whole
        ' command-line width. For example, with a width of 10, "LINE" becomes "LINE" followed by
        ' six spaces.
        If cmndlinew > Len(h1) Then
            h = h1 & Space(cmndlinew - Len(h1))
        Else
            h = VB.Mid(h1, 1, cmndlinew)
        End If
        ' The command line is drawn on the row above prgGlobals.lastline.
        PrgRest.scrdspb(h, cmndlx0, prgGlobals.lastline - 1, prgGlobals.mauro)
        ' The input cursor goes after the prompt text cmndline, not after the padded h. OldComH
        ' keeps what is on screen.
        inpcomx = cmndlx0 + Len(cmndline)
        inpcomy = prgGlobals.lastline - 1
        OldComH = h
        h = vbNullString
        ' h1 is ByRef, so clearing it also empties the caller's string.
        h1 = vbNullString
    End Sub
    ''' <summary>
    ''' Switches picking into selection mode, with the intersection and circle-only/point-only
    ''' filters off, and shows entolmsg as the selection prompt.
    ''' </summary>
    Public Sub CommonEndPoint(ByRef selectm As String, ByRef entolmsg As String, _
                              ByRef intersecon As Short, ByRef intersecoff As Short, _
                              ByRef selecton As Short, ByRef selectoff As Short, _
                              ByRef OnlyCircleOn As Short, ByRef OnlyPointOn As Short)
        intersecon = 0
        intersecoff = 0
        selecton = 1
        OnlyCircleOn = 0
        OnlyPointOn = 0
        selectoff = 0
        selectm = entolmsg
    End Sub

    Public Sub CancelDiafora1(ByRef DivideOn As Short, ByRef DivideCount As Short, _
                              ByRef MeasureOn As Short, ByRef MeasureD As Single, _
                              ByRef TojoOn As Short, ByRef BlockOn As Short, ByRef blockname As String, _
                              ByRef Text As String, ByRef TextScaleX As Single, ByRef TextScaleY As Single, ByRef zoomon As Short, _
                              ByRef selecton As Short, ByRef selectoff As Short, ByRef OffsetOn As Short, ByRef EllpseArea As Single, _
                              ByRef intersecon As Short, ByRef intersecoff As Short, ByRef endpointon As Short, ByRef OnlyPointOn As Short)
        Dim i As Short
        ' i is never assigned, so it is 0 when it is passed to PrgRest.GivSameVal8Int with the
        ' eight divide, measure, zoom, select and offset flags.
        PrgRest.GivSameVal8Int(i, DivideOn, DivideCount, MeasureOn, TojoOn, zoomon, selecton, selectoff, OffsetOn)
        MeasureD = 0
        EllpseArea = 0
        blockname = vbNullString
        Text = vbNullString
        TextScaleX = 0
        TextScaleY = 0
        BlockOn = 0
        intersecon = 0
        intersecoff = 0
        endpointon = 0
        OnlyPointOn = 0
    End Sub

    Public Sub CancelDiafora2(ByRef BreakOn As Short, ByRef BreakOff As Short, _
                              ByRef CancelOn As Short, ByRef pointOn As Short, ByRef textOn As Short, _
                              ByRef newPolyL As Short, ByRef extendon As Short, ByRef extendoff As Short, _
                              ByRef extstr As String, ByRef oldxyz As String, _
                              ByRef delcmnd As Short, ByRef OnlyCircleOn As Short, ByRef ArcOn As Short, _
                              ByRef transtart As Short, ByRef refrxyz As Short, ByRef klikx As Short, _
                              ByRef kliky As Short, ByRef energbuf As String)
        Dim i As Short
        ' As in CancelDiafora1, the unassigned i (0) is passed to PrgRest.GivSameVal8Int along
        ' with eight break, cancel, point, text, polyline and extend flags.
        PrgRest.GivSameVal8Int(i, BreakOn, BreakOff, CancelOn, pointOn, textOn, newPolyL, extendon, extendoff)
        extstr = vbNullString
        oldxyz = vbNullString
        ' delcmnd is set to 1, not 0; CancelAfterShow does the same.
        delcmnd = 1
        OnlyCircleOn = 0
        ArcOn = 0
        transtart = 0
        refrxyz = 0
        ' -1 is used for the click position instead of 0, since 0 can be a real coordinate.
        klikx = -1
        kliky = -1
        energbuf = vbNullString
    End Sub
    ''' <summary>
    ''' Ends any line or arc input in progress by clearing its flags and the point counter.
    ''' </summary>
    Public Sub CancelLine(ByRef lineon As Short, ByRef lineoff As Short, _
                          ByRef firstsec As Short, ByRef points3On As Short, ByRef pointOn As Short, _
                          ByRef ArcOn As Short, ByRef LineCnt As Short)
        lineon = 0
        lineoff = 0
        firstsec = 0
        points3On = 0
        pointOn = 0
        ArcOn = 0
        LineCnt = 0
    End Sub
    ''' <summary>
    ''' Ends a multiple-copy command by clearing its stored selection, its array description and
    ''' every one of its coordinate parameters.
    ''' </summary>
    Public Sub CancelMulti(ByRef MultiOn As Short, ByRef CopySelStr As String, _
                           ByRef ArrayStr As String, ByRef MultiCx As Single, _
                           ByRef MultiCy As Single, ByRef MultiMx As Single, _
                           ByRef MultiMy As Single, ByRef MultiBx As Single, _
                           ByRef MultiBy As Single, ByRef MultiDx As Single, _
                           ByRef MultiDy As Single)

        MultiOn = 0
        CopySelStr = vbNullString
        ArrayStr = vbNullString
        MultiCx = 0
        MultiCy = 0
        MultiMx = 0
        MultiMy = 0
        MultiBx = 0
        MultiBy = 0
        MultiDx = 0
        MultiDy = 0
    End Sub
    Public Sub CancelTransformation(ByRef moveon As Short, ByRef scaleon As Short, ByRef rotateon As Short, ByRef TranformOn As Short, _
                                    ByRef mirroron As Short, ByRef scaleequ As Short, ByRef transdone As Short, _
                                    ByRef ExplodeOn As Short, ByRef PeditOn As Short, ByRef RangeSel As Short, _
                                    ByRef UndofsStr As String, ByRef StretchOn As Short, ByRef TransArr(,) As Single)
        Dim i As Short
        ' ReDim throws away the previous matrix contents, and MATidn then resets the array. After
        ' that, all the transform flags and the stretch state are cleared.
        ReDim TransArr(3, 2)
        LibMath.MATidn(TransArr)
        PrgRest.GivSameVal8Int(i, moveon, scaleon, rotateon, scaleequ, transdone, mirroron, ExplodeOn, PeditOn)
        UndofsStr = vbNullString
        StretchOn = 0
        RangeSel = 0
        TranformOn = 0
    End Sub

    ''' <summary>
    ''' Clears every transform flag and parameter, so a later MakeUndoStrTranformation call or
    ''' transform starts from zero values.
    ''' </summary>
    Public Sub CancelSomeTranforms(ByRef transdone As Short, ByRef rotateon As Short, _
                                   ByRef TranformOn As Short, ByRef mirroron As Short, _
                                   ByRef ScaleX As Single, ByRef ScaleY As Single, _
                                   ByRef moveon As Short, ByRef transtart As Short, _
                                   ByRef scaleequ As Short, ByRef scaleon As Short, _
                                   ByRef RotX As Single, ByRef RotY As Single, ByRef theta As Single, _
                                   ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef TransArr(,) As Single)
        ReDim TransArr(3, 2)
        LibMath.MATidn(TransArr)
        transdone = 0
        rotateon = 0
        mirroron = 0
        TranformOn = 0
        ScaleX = 0
        ScaleY = 0
        moveon = 0
        transtart = 0
        scaleequ = 0
        scaleon = 0
        RotX = 0
        RotY = 0
        theta = 0
        mirX1 = 0
        mirY1 = 0
        mirX2 = 0
        mirY2 = 0
    End Sub
    Public Sub CancelAfterShow(ByRef drawchange As Short, ByRef delcmnd As Short, _
                               ByRef refreshz As Short, ByRef zoomon As Short, ByRef inwinsel As Short, _
                               ByRef noselected As Short, ByRef redoon As Short, _
                                ByRef eraseon As Short, ByRef ExplodeOn As Short, _
                                ByRef PeditOn As Short, ByRef RangeSel As Short, ByRef DivideOn As Short, ByRef DivideCount As Short)
        ' Resets the redraw, zoom, selection, redo and edit-mode flags once the result has been
        ' shown.
        drawchange = 0
        delcmnd = 1
        refreshz = 0
        zoomon = 0
        inwinsel = 0
        noselected = 0
        redoon = 0
        eraseon = 0
        ExplodeOn = 0
        PeditOn = 0
        RangeSel = 0
        DivideOn = 0
        DivideCount = 0
    End Sub

    Public Sub CancelVertexSel(ByRef VertexSel As String, ByRef VertRec As Short, ByRef atr As Short, ByRef SelectV As Short, ByRef sProperties() As String)
        ' SelectV is cleared even when there is no vertex selection. The early exit only skips the
        ' redraw and the string reset.
        SelectV = 0

        If Len(VertexSel) = 0 Then Exit Sub

        If VertRec > 0 Then
            ' ShowVertices is called with False for the selected vertices before the string is
            ' dropped, and only when VertRec is positive.
            prgGlobals.oModCyrazo(avIndex).ShowVertices((VertexSel), VertRec, atr, False)
        End If
        VertexSel = vbNullString

    End Sub

    Public Sub CancelSelectStr(ByRef SelectStr As String, ByRef drawchange As Short, _
                               ByRef flcnt As Short, ByRef refreshz As Short)
        ' Does nothing when there is no selection. Otherwise it erases the selection, asks for a
        ' drawchange-3 redraw, and resets the stored last-selected handle.
        If Len(SelectStr) = 0 Then Exit Sub

        prgGlobals.oModSxd(avIndex).EraseSelStr()
        drawchange = 3
        flcnt = 0
        refreshz = 0
        prgGlobals.oDim(Me.avIndex).LastSelectHandle = 0
    End Sub

    Public Sub scrollcmndline(ByRef yapo As Short, ByRef yto As Short, ByRef atr As Short, ByRef cmndlx0 As Short, ByRef cmndlinew As Short, ByRef inpcomx As Short, ByRef inpcomy As Short)
        Dim h As String
        Dim i As Short

        ' Moves the cursor first, then shifts the command-line area up by one row: each row i + 1
        ' is read and written to row i. For example, with yapo 20 and yto 22, rows 21, 22 and 23
        ' are copied to 20, 21 and 22.
        PrgRest.graphlocatecurs(2!, inpcomx, inpcomy)
        h = Space(cmndlinew)
        PrgRest.scrgetb(h, cmndlx0, yto + 1, cmndlinew)
        For i = yapo To yto
            PrgRest.scrgetb(h, cmndlx0, i + 1, cmndlinew)
            PrgRest.scrdspb(h, cmndlx0, i, atr)
        Next
        h = vbNullString
    End Sub

    Public Sub CompareMeanOfStrings(ByRef a1 As String, ByRef a2 As String, ByRef OkSame As Short)
        Dim am1, am2 As String

        ' An exact match decides at once. Otherwise both strings are run through
        ' PrgRest.DejikenaMikra and compared again.
        If a1 = a2 Then
            OkSame = 1
            Exit Sub
        End If

        ' The originals are copied into am1 and am2 first, so a1 and a2 reach the caller
        ' unchanged.
        am1 = a1
        PrgRest.DejikenaMikra(am1)
        am2 = a2
        PrgRest.DejikenaMikra(am2)
        If am1 = am2 Then
            OkSame = 1
        Else : OkSame = 0
        End If
        am1 = vbNullString
        am2 = vbNullString
    End Sub

    Public Sub ParallelFromDistance(ByRef x1 As Single, ByRef y1 As Single, _
                                    ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, _
                                    ByRef PdistX As Single, ByRef PdistY As Single)
        Dim CoefB As Single
        Dim CoefA As Single
        Dim Offset As Single
        Dim Theta As Single

        ' The result starts at (0, 0) and stays there when LineEquation returns two zero
        ' coefficients.
        PdistX = 0
        PdistY = 0
        ' If x1 and x2 are equal by LibMath.Fnzero, the whole offset goes into X. If y1 and y2 are
        ' equal, it goes into Y. No angle is worked out in either case.
        If LibMath.Fnzero(x1 - x2) = 1 Then
            PdistX = OffsetD
            Exit Sub
        End If
        If LibMath.Fnzero(y1 - y2) = 1 Then
            PdistY = OffsetD
            Exit Sub
        End If

        prgGlobals.oMath(Me.avIndex).LineEquation(x1, y1, x2, y2, CoefB, CoefA, Offset)

        If Abs(CoefB) + Abs(CoefA) = 0 Then Exit Sub

        ' The angle comes from the ratio -CoefB/CoefA. A zero CoefA gives a fixed 90, which avoids
        ' dividing by zero.
        If CoefA <> 0 Then
            Theta = LibMath.FnArcTan(-CoefB / CoefA)
        Else
            Theta = 90
        End If

        ' Abs(Theta) is used for both the sine and the cosine parts of the offset.
        PdistX = LibMath.FnSin(Abs(Theta)) * OffsetD
        PdistY = LibMath.FnCos(Abs(Theta)) * OffsetD

    End Sub

    Public Sub DivideLine(ByRef Oshow As Short, ByRef ExplodeStr As String, _
                          ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                          ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, _
                          ByRef DivideCount As Short, ByRef GrClr As Short, ByRef sProperties() As String)

        Dim xj, yj, zj, Xd, Yd, Zd, DCount As Single
        Dim i As Single
        Dim xf, yf, zf As Single
        Dim temp As Short


        ' A count of 0 or 1 has no inner points, so the routine returns without drawing.
        If DivideCount <= 1 Then Exit Sub

        ' The segment is cut into DCount equal steps and only the DCount - 1 inner points are
        ' visited. For example, (0,0,0)-(10,0,0) with a count of 4 gives a step of 2.5 and points
        ' at 2.5, 5 and 7.5.
        DCount = LibMath.Fnr(DivideCount)
        Xd = (x2 - x1) / DCount
        Yd = (y2 - y1) / DCount
        Zd = (z2 - z1) / DCount

        xj = x1
        yj = y1
        zj = z1
        For i = 1 To (DCount - 1)
            xj = xj + Xd
            yj = yj + Yd
            zj = zj + Zd
            ' Start and end are the same point, so each division mark is a zero-length line.
            xf = xj
            yf = yj
            zf = zj

            ' The new line is only added to the drawing (and MainExplodeStr called) when Oshow is
            ' 0. SxdLine runs for every point either way.
            If Oshow = 0 Then
                NewDrawLine(0, xj, yj, zj, xf, yf, zf, sProperties, False)
                prgGlobals.oModSxd(avIndex).MainExplodeStr()
            End If

            prgGlobals.oModSxd(avIndex).SxdLine(xj, yj, xf, yf, temp)
        Next i

    End Sub

    ''' <summary>
    ''' Finishes the first pending mode found, in the order explode, pedit, stretch, divide: it
    ''' writes its undo data, erases the selection and clears that mode's flag. Explode and divide
    ''' records are later read by SeeKindUndo through kinds 18 and 19.
    ''' </summary>
    Public Sub ExplPedStreDiv(ByRef ExplodeOn As Short, ByRef SelectStr As String, ByRef ExplodeStr As String, ByRef ContRedo As Short, _
                              ByRef PeditOn As Short, ByRef BpolyStr As String, ByRef UndofsStr As String, ByRef StretchOn As Short, _
                              ByRef moveon As Short, ByRef redoon As Short, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef DivideOn As Short, ByRef firstdr As Short, ByRef transdone As Short, ByRef sProperties() As String)
        Dim kind As Short, first As Short
        Dim bufStr As String
        Dim kmikos As Short

        If ExplodeOn = 1 Then
            If Len(SelectStr) <> 0 And Len(ExplodeStr) <> 0 Then
                first = 1
                ' The selection is saved with PutUndoString before the explode record. Two undo
                ' entries are pushed, the second with kind -18.
                PutUndoString(first, SelectStr, ContRedo)
                kind = -18
                bufStr = LibMath.Mki(kind) & ExplodeStr
                ExplodeStr = vbNullString
                first = 1
                UndoBuffer(first, (bufStr))
                bufStr = vbNullString
            Else : ShowMessage(16)
            End If

            prgGlobals.oModSxd(avIndex).EraseSelStr()
            ExplodeOn = 0
        ElseIf PeditOn = 1 Then
            If Len(SelectStr) <> 0 And Len(BpolyStr) <> 0 Then
                first = 1
                PutUndoString(first, SelectStr, ContRedo)
                kind = -3
                ' The rebuilt polyline is drawn with NewDrawPolyLine kind -3 after the selection
                ' has been saved for undo.
                NewDrawPolyLine(kind, BpolyStr, sProperties)
            Else : ShowMessage(17)
            End If

            prgGlobals.oModSxd(avIndex).EraseSelStr()
            PeditOn = 0

        ElseIf Len(UndofsStr) <> 0 And StretchOn <> 0 And moveon = 1 And firstdr <> 0 Then
            ' A stretch is recorded only when UndofsStr holds a character other than Chr(0) and a
            ' selection exists. Otherwise message 18 is shown.
            If UndofsStr = New String(CChar(LibMath.Chr(0)), Len(UndofsStr)) Or Len(SelectStr) = 0 Then
                first = 18    'Buffer for Diegrapsonta ta Apokrina Stoixeia'
                ShowMessage((first))
            ElseIf redoon = 0 Then
                ' The record is built in the kind-20 layout that MakeTransfUndo parses. The
                ' offsets are stored negated so that applying them moves the points back. Nothing
                ' is pushed while redoon is set.
                kind = 20
                bufStr = LibMath.Mki(kind) & _
                    LibMath.Mki(Len(UndofsStr)) & _
                    UndofsStr & _
                    LibMath.Mks(-ScaleX) & _
                    LibMath.Mks(-ScaleY) & _
                    SelectStr
                kmikos = 1
                UndoBuffer(kmikos, bufStr)
                bufStr = vbNullString
            End If
            transdone = 1
            UndofsStr = vbNullString
            prgGlobals.oModSxd(avIndex).EraseSelStr()
            StretchOn = 0
        ElseIf DivideOn = 1 Then
            If Len(SelectStr) <> 0 And Len(ExplodeStr) <> 0 Then
                ' A divide record uses kind 18, which SeeKindUndo turns into kind 3 with RangeSel
                ' set.
                kind = 18
                bufStr = LibMath.Mki(kind) & ExplodeStr
                ExplodeStr = vbNullString
                first = 1
                UndoBuffer(first, (bufStr))
                bufStr = vbNullString
            Else : ShowMessage(19)
            End If
            prgGlobals.oModSxd(avIndex).EraseSelStr()
            DivideOn = 0
        End If

    End Sub

    Public Sub SeeKindUndo(ByRef kind As Short, ByRef RangeSel As Short, ByRef blokl As Short, ByRef noselected As Short)

        ' The tests run one after another, so a remapped kind falls through to the later ones. For
        ' example, 18 becomes 3 with RangeSel set, and then 3 becomes 2 with noselected set. Kinds
        ' not listed are left unchanged.
        If kind = 18 Then
            kind = 3
            RangeSel = 1
        End If

        If kind = 19 Then
            kind = 4
            RangeSel = 1
        End If

        If kind = 14 Then
            kind = 3
            blokl = 1
        End If

        If kind = 15 Then
            kind = 4
            blokl = 1
        End If

        If kind = 3 Then

            noselected = 1
            kind = 2

        ElseIf kind = 4 Then

            noselected = 1
            kind = 1
        End If

    End Sub

    Public Sub BufferEnergeia(ByRef energbuf As String, ByRef energty As Short, ByRef entolmsg As String, ByRef FromBuffer As Short)
        ' Takes the two-character command code off the front of energbuf and looks up its prompt
        ' text. energbuf must hold at least two characters, because VB.Right raises an error for a
        ' negative length.
        energty = LibMath.cvi(VB.Mid(energbuf, 1, 2))
        energbuf = VB.Right(energbuf, Len(energbuf) - 2)
        entolmsg = vbNullString
        prgGlobals.oModSxd(avIndex).getdspentolimsg(energty, entolmsg)
        FromBuffer = 1
    End Sub

    Public Sub SetZoomUndoKind(ByRef zkind As Short, ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single)

        Dim first As String
        Dim f As Short

        '           0  z     X1    Y1   X2    Y2
        first = LibMath.Mki(zkind) & LibMath.FnMks4(zx1, zy1, zx2, zy2)

        ' Like the other undo pushes in this class, the zoom record goes to UndoBuffer with 1 as
        ' the first argument.
        f = 1
        UndoBuffer(f, first)
        first = vbNullString
    End Sub


    Public Sub MakeEllipse(ByRef CentRadOn As Short, ByRef fx As Single, ByRef fy As Single, ByRef nX As Single, ByRef nY As Single, _
                           ByRef CentX As Single, ByRef CentY As Single, ByRef aaR As Single, ByRef bbR As Single, _
                           ByRef ecx1 As Single, ByRef ecy1 As Single, _
                           ByRef ecx2 As Single, ByRef ecy2 As Single)
        ' With CentRadOn 0, the two points give separate X and Y radii measured from fx,fy. With
        ' other values, the radius is the distance between the points. With 2, the points are the
        ' two ends of a diameter, so the centre is their midpoint and the radius is halved. For
        ' example, (0,0) and (6,8) give centre (3,4) and radius 5.
        CentX = fx
        CentY = fy
        If CentRadOn = 0 Then
            aaR = Abs(fx - nX)
            bbR = Abs(fy - nY)
        Else
            prgGlobals.oMath(Me.avIndex).Distance(fx, fy, nX, nY, aaR)
            If CentRadOn = 2 Then
                prgGlobals.oMath(Me.avIndex).LineCenter(fx, fy, nX, nY, CentX, CentY)
                aaR = aaR / 2
            End If
            bbR = aaR
        End If
        ' A zero radius on one axis takes the other's value. For example, a mode-0 pick at (0,0)
        ' and (4,0) becomes a circle of radius 4. If both are zero, both stay zero.
        If aaR = 0 Then aaR = bbR
        If bbR = 0 Then bbR = aaR
        MakeRealEllipseRange(CentX, CentY, aaR, bbR, ecx1, ecy1, ecx2, ecy2)

    End Sub

    ''' <summary>
    ''' Uses a centre and radius already worked out as a circle: both radii are set to r and the
    ''' same bounds routine is called.
    ''' </summary>
    Public Sub MakeCircle3Points(ByRef xc As Single, ByRef yc As Single, ByRef r As Single, _
                                 ByRef fx As Single, ByRef fy As Single, ByRef aaR As Single, ByRef bbR As Single, _
                                 ByRef ecx1 As Single, ByRef ecy1 As Single, _
                                 ByRef ecx2 As Single, ByRef ecy2 As Single)
        fx = xc
        fy = yc
        aaR = r
        bbR = r
        MakeRealEllipseRange(fx, fy, aaR, bbR, ecx1, ecy1, ecx2, ecy2)
    End Sub

    ''' <summary>
    ''' Gives the axis-aligned bounding box of the ellipse: the centre minus and plus each radius.
    ''' For example, centre (3,4) with radius 5 gives (-2,-1) to (8,9).
    ''' </summary>
    Public Sub MakeRealEllipseRange(ByRef fx As Single, ByRef fy As Single, ByRef aaR As Single, ByRef bbR As Single, ByRef ecx1 As Single, ByRef ecy1 As Single, _
                                    ByRef ecx2 As Single, ByRef ecy2 As Single)
        ecx1 = fx - aaR
        ecy1 = fy - bbR
        ecx2 = fx + aaR
        ecy2 = fy + bbR
    End Sub

End Class

' Builds the drawing output and resets the interaction state for a CAD-style command loop. Every
' method reads and writes its caller's variables through ByRef parameters. Drawing and file work
' go through the per-view helper objects indexed by avIndex, such as oModSxd, oModSxd1, oModSxd2,
' oMath, oProp and oDim. NearAngle2Lines draws an angular dimension: arc, end marks and text.
' NearInsertBLOCK and sBinaryTrans pack block and transform records into strings with cAddString,
' framing the fields between copies of the telch byte.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class cModCyrazo

    ''' <summary>
    ''' Draws an angular dimension. The arc comes first, then a mark at each arc end (flx11,fly11
    ''' and flx12,fly12), chosen by DimArrowType. The whole polyline is emitted with ukind 3, then
    ''' the angle text is made. Angle1 and Angle2 are the directions from each end toward
    ''' flx21,fly21, and each mark is built around that direction.
    ''' </summary>
    Public Sub NearAngle2Lines(ByRef polyStr As String, ByRef okadd1 As Short, ByRef flx21 As Single, ByRef fly21 As Single, ByRef FirstZ As Single, ByRef flx22 As Single, ByRef flx11 As Single, ByRef fly11 As Single, ByRef flx12 As Single, ByRef fly12 As Single, ByRef FirstX As Single, ByRef FirstY As Single, ByRef ArcPoints As Single, ByRef GrClr As Short, ByRef aTStyle As Short, ByRef TextScaleX As Single, ByRef TextScaleY As Single, ByRef ukind As Short, ByRef TextStyle As Short, ByRef Angle As Single, ByRef Text As String, ByRef sProperties() As String)
        Dim rx1, ry1, Angle1, Angle2 As Single
        Dim XX1, YY1, degAngle2L As Single
        Dim DimType As Short
        Dim Empty As Short = 0
        ' okadd1 is set to -3 before it goes ByRef into MakeArc3Points, which starts polyStr with
        ' the arc.
        polyStr = Nothing : okadd1 = -3


        oModSxd1(avIndex).MakeArc3Points(flx21, fly21, FirstZ, flx22, flx11, fly11, flx12, fly12, FirstX, FirstY, ArcPoints, polyStr, okadd1, GrClr, Empty, sProperties)


        'first particular angle

        oMath(avIndex).LineInclination(flx11, fly11, flx21, fly21, Angle1) : oMath(avIndex).LineInclination(flx12, fly12, flx21, fly21, Angle2)
        DimType = oProp(avIndex).DimArrowType
        Select Case DimType


            'Closed 
            Case 0
                ' Type 0 puts two points at half the scaled arrow size from the end, at Angle1-45
                ' and Angle1+135. These are 180 degrees apart, so they form one slanted stroke
                ' through the end. Example: DimScale 1, DimArrowSize 4 and Angle1 30 give distance
                ' 2 at 345 and 165 degrees.
                oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 - 45, rx1, ry1)
                oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 135, XX1, YY1)
                polyStr = polyStr + FnMks6(rx1, ry1, FirstZ, XX1, YY1, FirstZ)


                oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 - 45, rx1, ry1)
                oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 135, XX1, YY1)
                polyStr = polyStr + FnMks6(rx1, ry1, FirstZ, XX1, YY1, FirstZ)

                'Opened
            Case 1
                ' Type 1 builds two wings, at +45 and +135 from the end's direction. Each wing is
                ' turned 180 degrees about the end when the test on degAngle2L and Fnzero selects
                ' it.
                oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 45, rx1, ry1)
                oMath(avIndex).LineInclination(rx1, ry1, flx21, fly21, degAngle2L)
                If Not (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 1 Then
                    oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 45 + 180, rx1, ry1)
                ElseIf (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 0 Then
                    oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 45 + 180, rx1, ry1)
                End If

                oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 135, XX1, YY1)
                oMath(avIndex).LineInclination(XX1, YY1, flx21, fly21, degAngle2L)
                If Not (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 1 Then
                    oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 135 + 180, XX1, YY1)
                ElseIf (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 0 Then
                    oMath(avIndex).PolarPoint(flx11, fly11, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle1 + 135 + 180, XX1, YY1)
                End If

                ' Each wing is appended as its own segment from the arc end, so the mark is two
                ' lines sharing the end point.
                polyStr = polyStr + FnMks6(flx11, fly11, FirstZ, rx1, ry1, FirstZ)
                polyStr = polyStr + FnMks6(flx11, fly11, FirstZ, XX1, YY1, FirstZ)

                oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 45, rx1, ry1)
                oMath(avIndex).LineInclination(rx1, ry1, flx21, fly21, degAngle2L)
                If Not (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 1 Then
                    oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 45 + 180, rx1, ry1)
                ElseIf (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 0 Then
                    oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 45 + 180, rx1, ry1)
                End If

                oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 135, XX1, YY1)
                oMath(avIndex).LineInclination(XX1, YY1, flx21, fly21, degAngle2L)
                If Not (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 1 Then
                    oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 135 + 180, XX1, YY1)
                ElseIf (degAngle2L >= Angle1 And degAngle2L) <= Angle2 And Fnzero(Angle - Angle2 + Angle1) = 0 Then
                    oMath(avIndex).PolarPoint(flx12, fly12, oProp(avIndex).DimScale * oProp(avIndex).DimArrowSize / 2, Angle2 + 135 + 180, XX1, YY1)
                End If

                polyStr = polyStr + FnMks6(flx12, fly12, FirstZ, rx1, ry1, FirstZ)
                polyStr = polyStr + FnMks6(flx12, fly12, FirstZ, XX1, YY1, FirstZ)
            Case 2
                ' Type 2 appends a circle at each end. Its radius is DimArrowSize/2 without the
                ' DimScale factor used by types 0 and 1, and it uses half of CircleSectors.
                polyStr = polyStr & oModSxd2(avIndex).CreateCircleStr(flx11, fly11, FirstZ, oProp(avIndex).DimArrowSize / 2, oProp(avIndex).CircleSectors / 2)
                polyStr = polyStr & oModSxd2(avIndex).CreateCircleStr(flx12, fly12, FirstZ, oProp(avIndex).DimArrowSize / 2, oProp(avIndex).CircleSectors / 2)

        End Select

        ' Any other DimArrowType adds no mark, and only the arc is drawn. polyStr is cleared after
        ' drawing, so the caller receives an empty string.
        ukind = 3 : oModSxd1(avIndex).NewDrawPolyLine(ukind, polyStr, sProperties) : polyStr = Nothing

        oModSxd1(avIndex).MakeAngleText(Angle, Text, aTStyle, TextScaleX, TextScaleY)

        ' ukind is put back to -3, and TextStyle takes the style that MakeAngleText left in
        ' aTStyle.
        ukind = -3 : TextStyle = aTStyle
    End Sub

    ''' <summary>
    ''' xyz1 holds two points as x,y,z in indices 1 to 3 and 4 to 6. With PTaxiNomisi 1, the segment
    ''' is inserted into the selected polyline unless MakeVertOn is 2. Otherwise only the x,y values
    ''' go to AddInVertexSel.
    ''' </summary>
    Public Sub NearMakeVert(ByRef PTaxiNomisi As Short, ByRef MakeVertOn As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef xyz1() As Single)
        Dim ok As Short
        If PTaxiNomisi = 1 Then
            If MakeVertOn <> 2 Then
                oModSxd2(avIndex).AddInPolyline(VertexSel, xyz1(1), xyz1(2), xyz1(3), xyz1(4), xyz1(5), xyz1(6), ok)
                ' A failed insert shows message 12, clears the selection and sets MakeVertOn to 2,
                ' which blocks later inserts until it is reset.
                If ok = 0 Then
                    oModSxd1(avIndex).ShowMessage(12)
                    VertexSel = Nothing : MakeVertOn = 2
                End If
            End If
        Else
            AddInVertexSel(MakeVertOn, VertexSel, VertRec, xyz1(1), xyz1(2), xyz1(4), xyz1(5))
        End If
    End Sub
    Public Sub NearFndStr(ByRef refreshz As Short, ByRef eraseon As Short, ByRef matchange As Short, ByRef BreakOn As Short, ByRef intersecon As Short, ByRef findstr As String, ByRef chr1 As String, ByRef nowzoom As Short, ByRef clipon As Short, ByRef slemaz As Short, ByRef SelectStr As String, ByRef extendon As Short, ByRef noselected As Short, ByRef cign As String, ByRef otiinsel As Short, ByRef MonoSel As Short, ByRef ContUndo As Short)
        ' By VB precedence, this reads as (refreshz<>1 And eraseon=0 And matchange=0) Or
        ' (BreakOn=1 And intersecon=1). In either case chr1 is appended to the search key.
        If Not refreshz = 1 And eraseon = 0 And matchange = 0 Or BreakOn = 1 And intersecon = 1 Then
            findstr = findstr + chr1 : nowzoom = 1
            ' Everything after Then belongs to the If. With clipon 2 the first character is
            ' overwritten by chr1, slemaz is set and the method returns. Otherwise nothing more
            ' happens.
            If clipon = 2 Then Mid(findstr, 1, 1) = chr1 : slemaz = 1 : Exit Sub
        ElseIf Len(SelectStr) <> 0 And extendon = 0 And (matchange <> 0 Or eraseon <> 0 And Not ContUndo = 2) Then
            'offset with repeat command
            If noselected = 0 Then
                ' If nothing is selected yet, cign is put before chr1. Erase mode with a selection
                ' adds cign twice instead. Any other case leaves findstr unchanged.
                findstr = findstr + cign + chr1
                otiinsel = 1 : MonoSel = 1 : Exit Sub
            ElseIf eraseon <> 0 Then
                findstr = findstr + cign + cign + chr1
                MonoSel = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the two search keys and stores the length of the delete key in lefnd. Without a
    ''' block, both keys are findstr plus a marker. In block mode, AllSel swaps which key holds
    ''' Chr(arxcc).
    ''' </summary>
    Public Sub NearBLockOnlyselect(ByRef BlockOn As Short, ByRef findok As String, ByRef finddel As String, ByRef findstr As String, ByRef chr1 As String, ByRef chr0 As String, ByRef arxcc As Short, ByRef AllSel As Short, ByRef lefnd As Short)
        If BlockOn = 0 Then
            findok = findstr + chr1 : finddel = findstr + chr0
        Else
            findok = Chr(arxcc) : finddel = chr1
            If AllSel <> 0 Then findok = chr1 + Chr(0) : finddel = Chr(arxcc)
        End If
        lefnd = Len(finddel)
    End Sub
    Public Sub NearDiafora1(ByRef bufmin As Single, ByRef bufmax As Single, ByRef bufferstr As String, ByRef ze As Single, ByRef otiinsel As Short, ByRef nowzoom As Short, ByRef slemaz As Short, ByRef maxselect As Short, ByRef matrch As Short, ByRef rotateon As Short, ByRef TranformOn As Short, ByRef mirroron As Short, ByRef scaleon As Short, ByRef moveon As Short, ByRef refrxyz As Short, ByRef SelectStr As String, ByRef firstff As String)
        ' Resets the buffer limits and selection flags before a new pass. ze works out to
        ' 10,000,000. SelectStr is restored from firstff only when refrxyz is 3.
        bufmin = 4000 : bufmax = 9600 : bufferstr = Nothing : ze = 0.1 * 10 ^ 8
        otiinsel = 0 : nowzoom = 0 : slemaz = 0 : maxselect = 10000
        oModSxd1(avIndex).Nearmatrch(matrch, rotateon, mirroron, scaleon, moveon, TranformOn)
        If refrxyz = 3 Then SelectStr = firstff
    End Sub
    Public Sub NearRefrxyz1(ByRef xyz1() As Single, ByRef BakRnd As Short, ByRef oldxyz As String, ByRef okap As Short, ByRef DrawClr As Short, ByRef okex As Single, ByRef sProperties() As String)
        ' The current segment is drawn first in BakRnd. Its coordinates are then reloaded from
        ' oldxyz, and the segment is drawn again in DrawClr.
        oModSxd(avIndex).SxdLine(xyz1(1), xyz1(2), xyz1(4), xyz1(5), BakRnd)
        Dim cdx1, cdy1 As Single
        ' oldxyz stores fixed 16-character records and okap is 1-based. okap 3 takes characters 33
        ' to 48.
        Dim sPointRec As String = Mid(oldxyz, (okap - 1) * 16 + 1, 16) 'string xrisimo gia X Y Z
        Dim iStart As Short = 1 'zarfiki metavliti
        SixRcvs(sPointRec, iStart, xyz1(1), xyz1(2), xyz1(4), xyz1(5), cdx1, cdy1)

        oModSxd(avIndex).SxdLine(xyz1(1), xyz1(2), xyz1(4), xyz1(5), DrawClr)
        sPointRec = Nothing : okex = 1
    End Sub

    Public Sub NearSvSxd(ByRef I As Single, ByRef aasxdar As Single, ByRef vCount As Short, ByRef objpoi As Single, ByRef one As Short, ByRef MaxBytes As Single, ByRef sxdarr() As Short)
        Dim hsgment As Short
        Dim offset As Short
        Dim ptrSeg, ptrOff As Short
        If I = aasxdar Then
            vCount = Fni(objpoi)
            If objpoi = 0 Then vCount = one : Exit Sub
        Else
            vCount = Fni(MaxBytes + 1) : hsgment = 0 : offset = 1
            ptr86(ptrSeg, ptrOff, modUpgradeFunctions.VarPtr(sxdarr, 0))
            HasValue(offset, vCount, ptrSeg, ptrOff, hsgment)
            If hsgment = -1 Then vCount = offset Else vCount = 0
            vCount = vCount + one
        End If
    End Sub

    ''' <summary>
    ''' A file path starting with A: or B: leaves LShow at 0 and skips RenBBLFiles. Any other path
    ''' sets LShow to 1.
    ''' </summary>
    Public Sub NearLshow0(ByRef wasopen As Short, ByRef LShow As Short)
        wasopen = 1
        LShow = 0
        If Len(oDim(avIndex).sCyrazoFile) > 1 Then
            If Mid(oDim(avIndex).sCyrazoFile, 1, 2) = "A:" Or Mid(oDim(avIndex).sCyrazoFile, 1, 2) = "B:" Then Exit Sub
        End If
        LShow = 1
        oModSxd1(avIndex).RenBBLFiles()
    End Sub

    Public Sub NearLshowRefrTxtArc(ByRef LShow As Short, ByRef bfh As Short, ByRef RefrTxtArc As Short)
        ' LShow above 1 means file bfh is open, so it is closed. Any positive LShow also removes
        ' unused block files. RefrTxtArc 2 becomes 1, and every other value becomes 0.
        If LShow > 1 Then FileClose(bfh)
        If LShow >= 1 Then oModSxd1(avIndex).KillNoAvBlkFiles()
        LShow = 0 : If RefrTxtArc = 2 Then RefrTxtArc = 1 Else RefrTxtArc = 0
    End Sub
    Public Sub NearZoomRefresh(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef wdminx As Single, ByRef wdminy As Single, ByRef wdmaxx As Single, ByRef wdmaxy As Single, ByRef refreshz As Short, ByRef BlockRf As Short, ByRef ZoomBox As Short, ByRef privzx2 As Single, ByRef privzy2 As Single)
        ' A zero-width or zero-height box is replaced by the full world extents before zooming.
        If zx1 = zx2 Or zy1 = zy2 Then zx1 = wdminx : zy1 = wdminy : zx2 = wdmaxx : zy2 = wdmaxy
        oModSxd(avIndex).ZoomRange(zx1, zy1, zx2, zy2)
        If refreshz <> 0 Then BlockRf = 1 Else BlockRf = 0
        If ZoomBox = 0 Then
            ' Outside box zoom, a pending refresh of 2 becomes a full refresh (1) when the new
            ' upper corner passes the last one stored in privzx2 and privzy2.
            If refreshz = 2 And (zx2 > privzx2 Or zy2 > privzy2) Then refreshz = 1
            If refreshz <> 0 Then privzx2 = zx2 : privzy2 = zy2
        End If
    End Sub
    Public Sub NearSaveIcon(ByRef nowfile As String, ByRef ZoomBon As Short, ByRef BakRnd As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef ntx1 As Integer, ByRef nty1 As Integer, ByRef ntx2 As Integer, ByRef nty2 As Integer, ByRef delcmnd As Short)
        Dim avnowfile As String

        oModSxd1(avIndex).GiveMeFile(nowfile, avnowfile)

        ' Mid replaces the last three characters, so "plan.avx" becomes "plan.OTO"; the extension
        ' test ignores case.
        If UCase(Right(avnowfile, 3)) = UCase("AVX") Then Mid(avnowfile, Len(avnowfile) - 2, 3) = "OTO"
        Dim bxmax, bxmin, bymin, bymax As Integer
        ' Without a zoom box, the icon covers the view extents. Otherwise BoxTextGraphics converts
        ' the ntx/nty box into the bounds that are saved.
        If ZoomBon = 0 Then
            SaveSxdIcon(BakRnd, avnowfile, xminv, yminv, xmaxv, ymaxv)
        Else
            BoxTextGraphics(ntx1, nty1, ntx2, nty2, bxmin, bymin, bxmax, bymax)
            SaveSxdIcon(BakRnd, avnowfile, bxmin, bymin, bxmax, bymax)
        End If
        avnowfile = Nothing : delcmnd = 1

    End Sub
    Public Sub NearStauros4(ByRef mselect As Short, ByRef old1 As Short, ByRef selecton As Short, ByRef old2 As Short, ByRef onlyselect As Short, ByRef old3 As Short, ByRef x1dist As Single, ByRef oldx1 As Single, ByRef y1dist As Single, ByRef oldy1 As Single)
        ' Copies the saved old1, old2, old3, oldx1 and oldy1 back into the live selection state.
        mselect = old1 : selecton = old2 : onlyselect = old3 : x1dist = oldx1 : y1dist = oldy1
    End Sub

    Public Sub NearCheckOLdContition(ByRef zoomon As Short, ByRef selecton As Short, ByRef gselect As String, ByRef energty As Short)
        ' Command 204 keeps both flags. Other commands turn zoom off and turn selection mode 2 off
        ' unless gselect lists the command. Str adds a leading space for non-negative numbers, so
        ' 12 is searched as "> 12>".
        If Not energty = 204 Then
            If zoomon <> 0 Then zoomon = 0
            If selecton = 2 Then If InStr(gselect, ">" & Str(energty) & ">") = 0 Then selecton = 0
        End If
    End Sub
    Public Sub NearEnableOnoma(ByRef plhct As Short, ByRef onoma As String, ByRef FastTextOn As Short, ByRef OrthoOn As Short, ByRef GridOn As Short, ByRef SnapOn As Short, ByRef PlaneOn As Short)
        Dim onontos As Short
        ' Only plhct 104 to 107 and 134, with their matching toggle on, reach the marker write.
        ' Every other case returns before onoma is touched.
        If plhct = 104 Then
            If FastTextOn = 1 Then onontos = 1 Else Exit Sub
        ElseIf plhct = 105 Then
            If OrthoOn = 1 Then onontos = 2 Else Exit Sub
        ElseIf plhct = 106 Then
            If GridOn = 1 Then onontos = 3 Else Exit Sub
        ElseIf plhct = 107 Then
            If SnapOn = 1 Then onontos = 4 Else Exit Sub
        Else
            If plhct = 134 AndAlso PlaneOn = 1 Then onontos = 5 Else Exit Sub
        End If
        ' Overwrites the second-to-last character of onoma. onoma must therefore be at least 2
        ' characters long.
        Mid(onoma, Len(onoma) - 1, 1) = Chr(251)
        Select Case onontos
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else : MsgBox("setriza_Ret error at NearEnableOnoma")
        End Select
    End Sub

    Public Sub NearDelCommand(ByRef onoff As Single, ByRef h1 As String, ByRef cmndline As String, ByRef selecton As Short, ByRef selectm As String, ByRef OldComH As String, ByRef upycmnd As Short, ByRef cmndlx0 As Short, ByRef cmndlinew As Short, ByRef inpcomx As Short, ByRef inpcomy As Short)
        onoff = 1 : h1 = cmndline
        ' When a selection is active and not empty, the selection text is compared instead of the
        ' command line. onoff records which one was used (1 or 2).
        If selecton <> 0 And Len(selectm) <> 0 Then onoff = 2 : h1 = selectm
        Dim fIdentical As Short
        oModSxd1(avIndex).CompareMeanOfStrings(OldComH, h1, fIdentical)
        ' The command line scrolls only when h1 differs from the previous command text.
        If fIdentical = 0 Then oModSxd1(avIndex).scrollcmndline(upycmnd, lastline - 2, mauro, cmndlx0, cmndlinew, inpcomx, inpcomy)
    End Sub

    Public Sub NearEraseStrings(ByRef endsxd As String, ByRef entolmsg As String, ByRef selectm As String, ByRef cmndline As String, ByRef gselect As String, ByRef butfil As String, ByRef polyStr As String, ByRef AllSp As String, ByRef dfblockn As String, ByRef pullfil As String)
        endsxd = Nothing : entolmsg = Nothing : selectm = Nothing
        cmndline = Nothing : gselect = Nothing : butfil = Nothing
        polyStr = Nothing : AllSp = Nothing : dfblockn = Nothing
        pullfil = Nothing
    End Sub
    ''' <summary>
    ''' Each sxdk entry is a 2-character Mki code followed by text. With enterm empty, the text for
    ''' energty is shown after cmndline on the status line, and the first match ends the search.
    ''' Otherwise every entry's text is passed through mikra and compared with enterm.
    ''' </summary>
    Public Sub Neargetdspentolimsg(ByRef energty As Short, ByRef enterm As String, ByRef maxkvd As Short, ByRef entolmsg As String, ByRef cmndline As String, ByRef sxdk() As String)
        Dim ik As Short
        Dim itembj, itemgK As String
        For ik = 1 To maxkvd
            If enterm = Nothing Then
                If Mid(sxdk(ik), 1, 2) = Mki(energty) Then
                    itembj = Mid(sxdk(ik), 3, Len(sxdk(ik)) - 2)
                    itemgK = cmndline + itembj
                    entolmsg = itemgK
                    oModSxd(avIndex).statuslinemsg(itemgK, mauro)

                    Exit Sub
                End If
            Else
                itembj = Mid(sxdk(ik), 3, Len(sxdk(ik)) - 2) : mikra(itembj)
                ' The loop keeps going after a match, so if several texts match enterm, the last
                ' one sets energty.
                If itembj = enterm Then energty = cvi(Mid(sxdk(ik), 1, 2))
                itembj = Nothing
            End If
        Next ik
    End Sub

    ''' <summary>
    ''' Opens a new object record: five header characters, the last one being the object kind,
    ''' followed by the current colour and layer.
    ''' </summary>
    Public Sub BeginObjpoints(ByRef sObjStr As cAddString, ByRef kndo As Short)
        sObjStr.BeginAdd()

        sObjStr.Add5Strings(Chr(1), Chr(1), Chr(0), Chr(1), Chr(kndo))
        oModSxd(avIndex).AddInObjColorAndLayer(sObjStr)
    End Sub
    Public Function NearInsertBLOCK(ByRef fl As String, ByRef sxdfl As String, ByRef pbX As Single, ByRef pbY As Single, ByRef pbZ As Single, ByRef telch As Short, ByRef sObjStr As cAddString, ByRef BLKlen As Short, ByRef blf As String, ByRef iTrns As Short, ByRef t2(,) As Single, ByRef sProperties() As String) As Integer
        Dim ok As Integer
        Dim dimensionType As Short
        Dim HasTrans As Single
        Dim pfirstx, pfirsty, pbxmin, pbymin, pbzmin, pbze, vmaxte, vzeromax, pfde3x4 As Single
        pfirstx = 0 : pfirsty = 0 : vmaxte = 0 : vzeromax = 0 : pfde3x4 = 0 : pbze = 0
        ' pfirstx, pfirsty, vmaxte, vzeromax, pfde3x4 and pbze are zeroed before GetBlocksRange
        ' fills them with the block's extents and minimum corner.
        ok = oModSxd1(avIndex).GetBlocksRange(fl, pfirstx, pfirsty, vmaxte, vzeromax, pfde3x4, pbze, pbxmin, pbymin, pbzmin)
        'info for exact dimensions
        dimensionType = 4
        BeginObjpoints(sObjStr, dimensionType)
        Dim nmipdim As Short = 0
        Dim exax, exay, exaz As Single
        ' The insertion offset is the insert point minus the block's minimum corner. Example: pbX
        ' 10 and pbxmin 2 give exax 8, so HasTrans becomes 1. A Z-only offset leaves HasTrans at
        ' 0.
        exax = pbX - pbxmin : exay = pbY - pbymin : exaz = pbZ - pbzmin
        If (exax <> 0 Or exay <> 0) Then
            HasTrans = 1
        Else
            HasTrans = 0
        End If

        ' Row 3 of t2 takes the X and Y offsets before the transform string is built from it. A
        ' nonzero iTrns overrides the computed flag.
        t2(3, 1) = exax : t2(3, 2) = exay
        Dim iHasTrans As Short = HasTrans
        If iTrns <> 0 Then iHasTrans = iTrns
        Dim sTrans As String

        ' The first eight arguments are in parentheses, so VB passes copies of them. Only the last
        ' four variables receive the transformed box corners.
        oModSxd1(avIndex).TransFindBoxMinMaxXY((pfirsty), (vzeromax), (pfirsty), (vmaxte), (pfirstx), (vmaxte), (pfirstx), (vzeromax), pfirsty, vzeromax, pfirstx, vmaxte, t2)
        sObjStr.AddString(FnMks6(pfirsty, vzeromax, pbze + exaz, pfirstx, vmaxte, pfde3x4 + exaz))

        sObjStr.AddString(Chr(telch))

        ' The block name is padded to 8 characters. Names longer than 8 give Space a negative
        ' count, which raises an error.
        blf = sxdfl : blf = blf & Space(8 - Len(blf)) 'maximum char for a block (notused)
        sObjStr.AddString(blf)

        oModSxd1(avIndex).MakeTransString(t2, sTrans, iHasTrans)
        ' The transform string is framed between the flags and a closing Chr(0) and telch. This is
        ' the same layout sBinaryTrans produces on its own.
        sObjStr.Add2Strings(Chr(nmipdim), Chr(iHasTrans))
        sObjStr.Add3Strings(sTrans, Chr(0), Chr(telch))

        'dimensions can not be reversed(array sizz must be the same)
        'called multiple times
        SetProperties(sObjStr, sProperties, avIndex)

        ' When properties are on, one more telch closes the record after the property data.
        If oDim(avIndex).Properties_On Then sObjStr.AddString(Chr(telch))
        sTrans = Nothing : Return ok
    End Function
    ''' <summary>
    ''' Builds a standalone transform record in a new cAddString: telch, the id, dim3 and the flag,
    ''' then the transform string, Chr(0) and telch again. The text comes back from EndAdd.
    ''' </summary>
    Public Function sBinaryTrans(ByRef dim3 As Short, ByRef HasTrans As Short, ByRef telch As Short, ByRef t2(,) As Single, ByRef sId As String) As String

        Dim sTrans As String
        Dim aShapeStr As New cAddString

        oModSxd1(avIndex).MakeTransString(t2, sTrans, HasTrans)
        aShapeStr.Add4Strings(Chr(telch), sId, Chr(dim3), Chr(HasTrans))
        aShapeStr.Add3Strings(sTrans, Chr(0), Chr(telch))
        sBinaryTrans = aShapeStr.EndAdd()
    End Function
End Class

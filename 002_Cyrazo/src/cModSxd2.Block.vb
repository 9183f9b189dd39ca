' Walks the raw byte buffer of one block record by record. For each stored item it does one of
' several things: draws it, tests it against the selection window, collects intersection-snap
' segments, writes it to DXF or SVG, or explodes it into standalone objects. Which one depends on
' cclrb, slinnr, WriteToSVG, and osx1 together with ShowFather. The search loop from L0 to L24
' finds each record, reads its header and trailing property strings, and dispatches on the type
' byte. It then steps through the record's point pairs from L11 to L21 before the record is closed
' at L22. Shared blocks are reached by GoTo and return through selector variables: macroop for
' L28, extret for L29, shret for L30, explret for L31 and fgd for L32. The palette read at entry
' is restored at L27, and any runtime error resumes at the next statement.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cModSxd2


    ''' <summary>
    ''' bdwb is read as raw bytes through dynseg/dynofs, and zero values are written just past
    ''' tbytes. cclrb picks the mode: -1 selects, -3 only passes line geometry to oModSxd3, and any
    ''' other value is a drawing color. Several ByRef arguments are changed for the caller: BLKtrans
    ''' by documents, cclrb and mselect by selection, RestBlock, Rest, Stathm and Rnm by nested
    ''' inserts, and ExplodeStr, LastRec and ExpodeFlag by exploding.
    ''' </summary>
    Public Sub ShowBlockNear(ByRef bdwb() As Short, ByRef tbytes As Short, ByRef cclrb As Short, ByRef mBLKT2(,) As Single, ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short, ByRef NewBlRange As Short, ByRef RestBlock As String, ByRef ParentBL As String, ByRef Tmat2d(,) As Single, ByRef btrns As Short, ByRef sObjStr As cAddString, ByRef asisobj As Short, ByRef ShowFather As Short, ByRef ExpodeFlag As Short, ByRef ExplodeStr As String, ByRef LastRec As String, ByRef Rnm As Short, ByRef Rest As String, ByRef Stathm As String, ByRef BlockRf As Short, ByRef bap1 As Short, ByRef bap1end As Short, ByRef mselect As Short, ByRef sProperties1() As String, ByRef OnlyLines As Short, ByRef BlockVer As Single, ByRef fBeginFile As Boolean, ByRef sKey As String, ByRef mirroron As Short, ByVal fDocumentBorderChanged As Boolean)

        Dim fSetSelectedColor As Boolean
        Dim fSelectedFilledHatch As Boolean
        Dim similar As String
        Dim scx() As Single
        Dim scy() As Single
        Dim scz() As Single
        Dim srx() As Single
        Dim sry() As Single
        Dim srz() As Single
        Dim ryazm As Short
        Dim fdfl9e As Short
        Dim doctxt As String
        Dim tformmat(,) As Single
        Dim fontsz As Single
        Dim fsd_4 As Single
        Dim hastrans As Short
        Dim acp() As Single
        Dim acp2() As Single
        Dim acp3() As Single
        Dim bcp() As Single
        Dim bcp2() As Single
        Dim bcp3() As Single
        ' Highest index of the polyline arrays loaded from oMemCoordinate; the drawing loops start
        ' at index 1.
        Dim h1Temp As Integer
        Dim restshp As Integer
        Dim ppsim() As Byte
        Dim scp2() As Single
        Dim scp3() As Single
        Dim extobj77() As Single
        ' Trailing property strings of the current record, the one nearest the record end first;
        ' every exploded object receives them.
        Dim extblok() As String
        Dim forschx As String
        Dim extsel As Integer
        Dim fwf5 As Single
        Dim fwf6 As Single
        Dim fdfl4 As Single
        ' Candidate segments for intersection snapping, allocated only when isBusy is 1.
        Dim segx() As Single
        Dim segy() As Single
        Dim segz() As Single
        Dim segv() As Single
        Dim segstr() As String
        Dim selintx As Single
        Dim selinty As Single
        Dim cr As Short
        Dim nofilsel As Short
        Dim i4 As Short
        Dim i5 As Short
        Dim fwf3 As Short
        Dim twox As Short
        Dim forbid As Short
        Dim forbidcc As Short
        Dim shrPointer As Short
        Dim astxt As Short
        Dim shprint As Short
        Dim shporig As Short
        Dim shtl As Short
        Dim slinnr As Short
        Dim osx1 As Short
        Dim typefont As Short
        Dim shstyle As Short
        Dim kilsim As Short
        Dim nltp As Short
        Dim canpry As Short
        Dim isBusy As Short
        Dim osnap As Short
        Dim osy1 As Short
        Dim shpbyteback As Short
        Dim smz1 As Short
        Dim fistfill As Short
        Dim fillit3 As Short
        Dim evb As Short
        Dim evc As Short
        Dim grdfl As Short
        Dim extlcol As Short
        Dim grdfrc As Short
        Dim igp2 As Short
        Dim igp1 As Short
        Dim gfl As Short
        Dim dynseg As Short
        Dim dynofs As Short
        ' End of the coordinate area of the current record; the point loop stops when fdfl9 equals
        ' it.
        Dim fdfl9b As Short
        ' Cursor into the current record, moved from the header start to each point pair.
        Dim fdfl9 As Short
        Dim sxv1 As Short
        Dim sxv2 As Short
        Dim sxv3 As Short
        Dim typepos As Short
        Dim sxv5 As Short
        Dim sxv6 As Short
        Dim sxv7 As Short
        Dim hndpos As Short
        Dim sstyle As Short
        Dim pt77 As Short
        ' Type byte of the current record; it selects the branch taken below.
        Dim shtim As Short
        Dim layer As Short
        Dim aColorc As Short
        Dim gruni As Short
        Dim skis As Integer
        Dim polyflag As Short
        Dim typehatc As Short
        Dim rekalt As Short
        Dim typehand As Short
        Dim extlines As Short
        Dim iTyp As Short
        Dim macrodls As Short
        Dim typedoc As Short
        Dim lenoftheshape As Short
        Dim spin As Short
        Dim sline1 As String
        Dim shrestsx As String
        Dim jtm1 As String
        Dim shpss As String
        Dim yBytes As String
        Dim kx1 As Short
        Dim kx2 As Short
        Dim ky1 As Short
        Dim ky2 As Short
        Dim kz1 As Short
        Dim kz2 As Short
        Dim tz1 As Short
        Dim macro2 As Short
        Dim ishr As Short
        Dim macro As Short
        Dim kokosti As String
        Dim plret As Short
        Dim dxfclr As Short
        Dim tlret As Short
        Dim shcolor As Short
        Dim nlr As Short
        Dim selmode As Short
        Dim twod As Short
        Dim txtmode As Short
        Dim oldfore As Short
        Dim hchar As Short
        Dim ellmode As Short
        Dim hpos As Short
        Dim extclr As Short
        Dim forecolor As Short
        Dim selendx As Single
        Dim selectx As Single
        Dim selecty As Single
        Dim selendy As Single
        Dim primary As String
        ' Return selector for L31: 2 resumes at L3, 5 at L8.
        Dim explret As Short
        Dim shapetyp As CyrazoShapeType
        Dim fillclr As Short
        Dim shfill As CyrazoFill_t
        Dim shwidth As Integer
        Dim fillpatx As String
        Dim wfillpat As Win.XFORM
        Dim shpx() As Single
        Dim shpy() As Single
        Dim shpz() As Single
        ' Return selector for L30; only 7 is used, returning to L12.
        Dim shret As Short
        ' Return selector for L29; 8 and 9 both return to L14.
        Dim extret As Short
        ' Return selector for L32: 9 continues with the next record at L23, 10 goes to cleanup at
        ' L27.
        Dim fgd As Short
        Dim fShapeRec As Boolean
        Dim oldtype As Short
        Dim c5 As Integer
        ' Property key of the current record, used as the SVG id and in the keys-in-blocks list.
        Dim kokox As String = Nothing
        Dim extpoly As Short
        Dim bpoly As Short
        Dim shtltr As Short
        Dim tmat2dx(,) As Single
        Dim Square As cRichText
        Dim tmr4(,) As Single
        Dim cifd As Short
        Dim forsim1 As Boolean
        Dim ic As Integer
        Dim palclr As Integer
        Dim sPar As String
        Dim filled As Boolean
        Dim smz As Single
        Dim sty As Single
        Dim scp() As Single
        Dim fdfl6 As Single
        Dim forstr As Single
        Dim forstr1 As Single
        Dim fx2 As Single
        Dim xf As Single
        Dim arcx As Single
        ' Transform of an ellipse or text item, built from its macro bytes and combined with
        ' Tmat2d when btrns is 1.
        Dim tpos7(,) As Single
        ' Start point in elements 1 to 3, and for curves and documents the end point in 4 to 6;
        ' jt22 holds the end point in 1 to 3.
        Dim jt21() As Single
        Dim jt22() As Single
        Dim sbp() As Single
        Dim svp() As Single
        Dim anotherfour() As Single
        Dim sobje() As Single
        Dim extobj1() As Single
        Dim tpos2() As Single
        Dim hatchtable() As Single
        ' Rows 1 and 2 hold the segment's start and end as (x, y, 1), ready for MATmul with
        ' Tmat2d.
        Dim avrxz(,) As Single
        Dim kil As Single
        ' Number of intersection segments stored so far, compared against sense.
        Dim r3d As Short
        Dim sense As Short
        Dim sepchr As Short
        Dim rt As Short
        Dim nul2 As String
        Dim quote As String
        Dim outstr As String = Nothing
        Dim shrestst As String
        Dim nulb As Short
        Dim shrowp As Short
        Dim Canc As Short
        Dim canc2 As Short
        Dim chrctr As Short
        Dim fkv As Short
        Dim fx1 As Short
        Dim shpt As Short
        Dim crest As Short
        Dim fdfl9a As Short
        Dim fdfl9d As Short
        Dim fdfl9c As Short
        Dim fdfl9h As Short
        Dim fdfl7 As Short
        Dim chprof As Short
        Dim gfrt As Short
        Dim flagnurbs As Short
        Dim ptrxyz As Short
        Dim shpptr As Short
        Dim fswx1 As Integer
        Dim hndl As Integer
        Dim kokos As String
        Dim twoBytes As Short
        Dim hndstr As String
        Dim ih As Integer
        Dim eva As Single
        Dim zaxis As Single
        Dim o1t As Short
        Dim shtype As Short
        ' Return selector for the handle writer at L28; 1, 3, 4 and 6 lead on, other values end in
        ' the error message.
        Dim macroop As Short
        Dim ar1 As Short
        Dim ar2 As Short
        Dim ar3 As Short
        Dim nnlr As Short
        Dim nurbpos As Single
        Dim ry1 As Single

        ' Saves the current palette so that L27 can restore it after the item attributes below
        ' have replaced it.
        Call oModSxd(avIndex).GetPalette1(cr, nofilsel, i4, i5, fwf5, fwf6, fwf3, twox, forbid, forbidcc)

        ' Also fills the dminx1..dmaxz1 range fields; nltp is added to the fixed offsets below,
        ' and osx1 with ShowFather switches on exploding.
        Call oModSxd(avIndex).GetShowBlockNear(shrPointer, astxt, shprint, shporig, shtl, slinnr, osx1, typefont, shstyle, kilsim, nltp, dmaxx1, dminx1, dmaxy1, dminy1, dmaxz1, dminz1, canpry, isBusy, intersecoff, osnap, osy1, shpbyteback)
        Call oModCyrazo(avIndex).GetOneTwoEtc(smz1, fistfill, fillit3, evb, evc)
        Call oModSxd(avIndex).GetCurrentGraphClretc(grdfl, extlcol, grdfrc, igp2, igp1, gfl)
        ' Later color tests compare against gfl, grdfrc and extlcol read here.
        Call BlockColor(cclrb, gfl, grdfrc, extlcol)

        ' sense allows up to ten stored segments; okdfl is raised only when an ellipse hit
        ' delivers snap points.
        r3d = 0
        sense = 10
        kil = 1
        okdfl = 0

        ' A runtime error jumps to L33, which resumes at the following statement, so the walk
        ' continues past a failing step.
        On Error GoTo L33
        ' The segment arrays are used only after isBusy has been checked, so they exist only in
        ' intersection mode.
        If isBusy = 1 Then
            ReDim segx(0 To sense), segy(0 To sense), segz(0 To sense), segv(0 To sense), segstr(0 To sense)
        End If

        ' The code reads these arrays from index 1 upward.
        ReDim jt21(0 To 6), jt22(0 To 3)
        ReDim avrxz(0 To 2, 0 To 3)
        ReDim sbp(0 To 3), svp(0 To 3), scp(0 To 3), anotherfour(0 To 3), sobje(0 To 3), extobj1(0 To 3), tpos2(0 To 3), hatchtable(0 To 3)
        ReDim tpos7(0 To 3, 0 To 3)
        Square = New cRichText

        ' Byte 254 separates records and also joins the parts of the search pattern.
        sepchr = 254
        ' rt is the byte size of one stored point; Canc, shrowp and canc2 are offsets from the
        ' header start, so with nltp 4 shrowp is 2*12+4 = 28.
        rt = 12
        nul2 = New String(LibMath.Chr(0), 2)
        quote = LibMath.Chr(sepchr)
        Canc = 6 * rt + nltp
        shrowp = 2 * rt + nltp
        canc2 = 9 * rt + nltp
        ' Gets the segment/offset pair that the raw-buffer helpers use to address bdwb from its
        ' first element.
        Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        nulb = 0
        ' Writes zero at the two offsets tbytes+fistfill and tbytes+fillit3, past the used data,
        ' before scanning starts.
        Call WriteInSxd(shprint, dynseg, dynofs, tbytes + fistfill, nulb)
        Call WriteInSxd(shprint, dynseg, dynofs, tbytes + fillit3, nulb)
        ' Search pattern: the marker character shrPointer, followed by the separator and the
        ' fistfill character when BlockRf is 1.
        shrestst = LibMath.Chr(shrPointer)
        If BlockRf = 1 Then
            shrestst = shrestst & quote & LibMath.Chr(fistfill)
        End If
        ' shpt is nonzero here only so that L24 enters the search loop; crest starts at 0.
        chrctr = fistfill
        shpt = 1
        crest = 0
        ' In 3D the father block keeps its base height in FatherZ; each item's height is added to
        ' it in the point loop.
        If dim3 = 1 Then
            If ShowFather = 1 Then
                FatherZ = BlockZ1
            End If
        End If
        GoTo L24

' L0: DrawFastInstrVB sets crest to the start of the next matching record and shpt to its span, or
' shpt to 0 when none is left.
L0:     Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        Call DrawFastInstrVB(sepchr, bap1, bdwb, crest, shrestst, chrctr, shpt)

        If shpt = 0 Then GoTo L24
        ' fdfl9 = crest + fillit3 is the header start and fdfl9b = crest + shpt - fistfill the
        ' record end; fdfl9a and fdfl9d keep these first values.
        Call AddInteger(fdfl9, crest, fillit3)
        fdfl9a = fdfl9
        Call AddInteger(fdfl9b, crest, shpt - fistfill)
        fdfl9d = fdfl9b
        fx1 = 0
        ' For BlockVer above 1, records end in property strings. Each string is stored before a
        ' 2-byte length word, and a zero word ends the list, so the strings are read backward from
        ' the record end.
        If BlockVer > 1 Then
            ry1 = Fnr(fdfl9b) - 2
            fdfl9b = Fni(ry1)
            fx1 = fx1 + 2
            fdfl9c = 1
            fkv = 0
            ' Each pass reads the length at fdfl9h. Zero stops the loop and leaves fdfl9b at that
            ' word, which becomes the end of the coordinates. Example: from end 100 the word is
            ' read at 98; a length of 5 copies 4 bytes from 94, the next read moves to 91 and fx1
            ' becomes 9.
            Do While fdfl9c > 0
                fdfl9h = fdfl9b
                WordGetMidArr(dynseg, dynofs, fdfl9h, fdfl9c)
                If fdfl9c > 0 Then
                    fkv = fkv + 1
                    ReDim Preserve extblok(0 To fkv)
                    ry1 = Fnr(fdfl9b) - Fnr(fdfl9c)
                    fdfl9b = Fni(ry1)
                    ry1 = Fnr(fdfl9b) - 2
                    fdfl9b = Fni(ry1)
                    ry1 = Fnr(fx1) + 2 + Fnr(fdfl9c)
                    fx1 = Fni(ry1)
                    ry1 = Fnr(fdfl9h) - Fnr(fdfl9c)
                    fdfl7 = Fni(ry1)
                    smz = Fnr(fdfl7) + 1
                    sty = Fnr(fdfl9c) - 1
                    If sty > 0 Then
                        extblok(fkv) = New String(LibMath.Chr(0), sty)
                        ApoArrString(bdwb, smz, sty, extblok(fkv))
                    Else
                        extblok(fkv) = Nothing
                    End If
                End If
            Loop
            ' With no property strings extblok still gets one empty element.
            If fkv = 0 Then ReDim extblok(0 To 0)
        End If
        kokox = GetPropKey(extblok)
        ' AsmSxdVal derives field offsets from the header start; typepos locates the type byte and
        ' hndpos the handle characters rewritten at L28.
        AsmSxdVal(fdfl9, sxv1, sxv2, sxv3, typepos, sxv5, sxv6, sxv7, hndpos)
        ' Reads type, layer, color pt77, aColorc (also used as shape width), style, and the handle
        ' index skis that L3 and L8 write back.
        AsmAscGetDrawVals(300, dynseg, dynofs, typepos, shtim, layer, pt77, aColorc, sstyle, skis)
        ' When exploding, items are moved to the layer cr saved at entry.
        If osx1 = 1 Then layer = cr
        ' Makes the item's layer, color and style current for the drawing helpers.
        Call oModSxd(avIndex).SetPalette1(layer, pt77, aColorc, sstyle, fwf5, fwf6, fwf3, twox, aColorc, sstyle)
        ' When shpbyteback is 3 or keys are being collected, the item's own color replaces the
        ' block color.
        If gruni = 1 Or shpbyteback = 3 Or oDim(avIndex).GetKeysInBlocks Then cclrb = pt77
        o1t = pt77
        oDim(avIndex).CurrentColor = pt77
        Call oModSxd2(avIndex).SetItemColor(pt77)
        ' DXF export takes color and style only outside repaint and handle jobs; the same guard
        ' protects L18.
        If slinnr = 1 And (Not oDim(avIndex).RePaintOn) And (Not oDim(avIndex).fHandlesJob) Then
            Call oModCyrazo(avIndex).SetDxfColor(cclrb)
            Call oModCyrazo(avIndex).SetDxfStyle(sstyle)
        End If
        Call ByteGetMidArr(dynseg, dynofs, typepos, shtim)
        ' Zet3d fills scp: scp(2) becomes BlockZ2, and scp(1) is added to FatherZ and stored with
        ' nested inserts.
        If dim3 = 1 Then
            Call oModCyrazo(avIndex).Zet3d(dynseg, dynofs, fdfl9a, nltp, rt, fistfill, scp, NowPlane)
            BlockZ2 = scp(2)
        End If
        ' Each branch below sets only its own flags; later stages test these flags to tell the
        ' item kinds apart.
        macrodls = 0
        typehand = 0
        typehatc = 0
        rekalt = 0
        extlines = 0
        extpoly = 0
        bpoly = 0
        shtltr = 0
        gfrt = 0
        iTyp = 0
        polyflag = 0
        chprof = 0
        flagnurbs = 0

        ' While redrawing handles of one item type, records of other types are skipped, but
        ' inserts (type 4) still pass.
        If oDim(avIndex).RedrawHandles Then
            If oDim(avIndex).ItemType <> 0 Then
                If shtim <> oDim(avIndex).ItemType AndAlso shtim <> 4 Then
                    GoTo L22
                End If
            End If
        End If

        ' Lines go straight to the point loop; a point also copies its start into its end at L11.
        If shtim = 2 Then
            'LINE
            typehand = 1
            GoTo L10
        ElseIf shtim = 1 Then
            'POINT
            typehand = 1
            gfrt = 1
            GoTo L10
        ElseIf shtim = 7 Then
            'SHAPE
            chprof = 1
            lenoftheshape = 0
            shwidth = aColorc
            GoTo L10
        ElseIf shtim = 3 Or shtim = 10 Or shtim = 12 Then
            'POLYLINE
            spin = 0
            outstr = Nothing
            polyflag = 1
            typehand = 2
            If shtim = 10 Then
                extpoly = 1
                ' At fdfl9+shrowp sits a 2-byte key length, followed by the key.
                Call AddInteger(ryazm, fdfl9, shrowp)
                WordGetMidArr(dynseg, dynofs, ryazm, fdfl9e)
                forstr = Fnr(fdfl9e)
                forstr1 = Fnr(ryazm) + 2
                ApoArrString(bdwb, forstr1, forstr, forschx)
                ' ExistData gives the stored byte count in restshp; PopData then fetches the bytes
                ' into ppsim.
                forsim1 = oMemCoordinate(avIndex).ExistData(forschx, restshp)
                If forsim1 Then
                    forsim1 = oMemCoordinate(avIndex).PopData(forschx, ppsim)
                    If forsim1 Then
                        ' Three Single arrays (x, y, z) of equal length: restshp 120 holds 30
                        ' values, 10 per array, so h1Temp is 9. The check rejects a ppsim too
                        ' short for them.
                        h1Temp = restshp / 4 / 3 - 1
                        If ppsim Is Nothing OrElse h1Temp < 0 OrElse CLng(h1Temp + 1) * 12 > ppsim.Length Then
                            forsim1 = False
                        Else
                            ReDim scp2(0 To h1Temp), scp3(0 To h1Temp), extobj77(0 To h1Temp)
                            ' ppsim holds all x values, then all y values, then all z values.
                            CopyMemory4(VarPtr(scp2, 0), VarPtr(ppsim, 0), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(scp3, 0), VarPtr(ppsim, (h1Temp + 1) * 4), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(extobj77, 0), VarPtr(ppsim, (h1Temp + 1) * 4 * 2), (h1Temp + 1) * 4)
                        End If
                    End If
                End If
                ' Without stored coordinates the record is skipped; type 10 bypasses the type-12
                ' block and joins at L1.
                If Not forsim1 Then
                    GoTo L22
                Else
                    GoTo L1
                End If
            End If
            If shtim = 12 Then
                bpoly = 1
                Call AddInteger(ryazm, fdfl9, shrowp)
                WordGetMidArr(dynseg, dynofs, ryazm, fdfl9e)
                forstr = Fnr(fdfl9e)
                forstr1 = Fnr(ryazm) + 2
                ApoArrString(bdwb, forstr1, forstr, forschx)
                forsim1 = oMemCoordinate(avIndex).ExistData(forschx, restshp)
                If forsim1 Then
                    forsim1 = oMemCoordinate(avIndex).PopData(forschx, ppsim)
                    If forsim1 Then
                        ' Six arrays hold start x, y, z and end x, y, z of separate segments, 24
                        ' bytes per segment, so restshp 240 gives h1Temp 9.
                        h1Temp = restshp / 4 / 6 - 1
                        If ppsim Is Nothing OrElse h1Temp < 0 OrElse CLng(h1Temp + 1) * 24 > ppsim.Length Then
                            forsim1 = False
                        Else
                            ReDim acp(0 To h1Temp), acp2(0 To h1Temp), acp3(0 To h1Temp), bcp(0 To h1Temp), bcp2(0 To h1Temp), bcp3(0 To h1Temp)
                            CopyMemory4(VarPtr(acp, 0), VarPtr(ppsim, 0), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(acp2, 0), VarPtr(ppsim, (h1Temp + 1) * 4), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(acp3, 0), VarPtr(ppsim, (h1Temp + 1) * 4 * 2), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(bcp, 0), VarPtr(ppsim, (h1Temp + 1) * 4 * 3), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(bcp2, 0), VarPtr(ppsim, (h1Temp + 1) * 4 * 4), (h1Temp + 1) * 4)
                            CopyMemory4(VarPtr(bcp3, 0), VarPtr(ppsim, (h1Temp + 1) * 4 * 5), (h1Temp + 1) * 4)
                        End If
                    End If
                End If
                If Not forsim1 Then
                    GoTo L22
                End If
            End If
' The byte at the original record end fdfl9d is compared with astxt.
L1:         ByteGetMidArr(dynseg, dynofs, fdfl9d, typedoc)
            ' On a mismatch the record is skipped unless OnlyLines is set. In that case a trailing
            ' section, whose length word sits at fdfl9d-fillit3, is cut off the coordinate area.
            If typedoc <> astxt Then
                If OnlyLines = 0 Then
                    GoTo L22
                End If
                Call WordGetMidArr(dynseg, dynofs, fdfl9d - fillit3, fdfl9e)
                ry1 = Fnr(fdfl9d) - Fnr(fdfl9e) - Fnr(fistfill)
                fdfl9b = Fni(ry1)
                GoTo L10
            Else
                GoTo L10
            End If
        ElseIf shtim = 13 Then
            'DOCUMENT
            forsim1 = False
            shtltr = 1
            Call AddInteger(ryazm, fdfl9, shrowp)
            forstr1 = Fnr(ryazm)
            forstr = 4
            ApoArrString(bdwb, forstr1, forstr, similar)
            anotherfour(1) = cvs(similar)
            forstr1 = forstr1 + forstr
            ApoArrString(bdwb, forstr1, forstr, similar)
            anotherfour(2) = cvs(similar)
            forstr1 = forstr1 + forstr
            ApoArrString(bdwb, forstr1, forstr, similar)
            anotherfour(3) = cvs(similar)
            forstr1 = forstr1 + forstr
            ApoArrString(bdwb, forstr1, forstr, similar)
            fsd_4 = cvs(similar)
            forstr1 = forstr1 + forstr
            ApoArrString(bdwb, forstr1, forstr, similar)
            fontsz = cvs(similar)
            forstr1 = forstr1 + forstr
            forstr = 2
            ApoArrString(bdwb, forstr1, forstr, similar)
            forstr1 = forstr1 + forstr
            forstr = cvi(similar)
            ApoArrString(bdwb, forstr1, forstr, forschx)
            ' The text is stored in oMemCoordinate at two bytes per character, so restshp bytes
            ' give restshp/2 characters.
            forsim1 = oMemCoordinate(avIndex).ExistData(forschx, restshp)
            If forsim1 Then
                forsim1 = oMemCoordinate(avIndex).PopData(forschx, ppsim)
                If forsim1 Then
                    If restshp < 0 OrElse ppsim Is Nothing Then
                        forsim1 = False
                    Else
                        doctxt = Space(restshp / 2)
                        ' The copy is limited to the smallest of restshp, the string's byte size
                        ' and ppsim's length.
                        CopyMemory(StrPtr(doctxt), VarPtr(ppsim, 0), Math.Min(restshp, Math.Min(Len(doctxt) * 2, ppsim.Length)))
                    End If
                End If
            End If
            If Not forsim1 Then GoTo L22

            forstr1 = forstr1 + forstr
            forstr = 1
            ApoArrString(bdwb, forstr1, forstr, similar)
            BLKtrans = LibMath.Asc(similar)
            forstr1 = forstr1 + forstr
            forstr = 36
            ApoArrString(bdwb, forstr1, forstr, similar)
            jtm1 = similar
            ReDim tmr4(3, 3)
            ar1 = 0
            ' Row-major fill: ar1 runs from 1 to 9, so tmr4(2,1) takes the 4 bytes starting at
            ' character 13 of jtm1.
            For ar2 = 1 To 3
                For ar3 = 1 To 3
                    ar1 = ar1 + 1
                    tmr4(ar2, ar3) = cvs(Mid(jtm1, (ar1 - 1) * 4 + 1, 4))
                Next
            Next
            forstr1 = forstr1 + forstr
            forstr = 2
            ApoArrString(bdwb, forstr1, forstr, similar)
            ishr = cvi(similar)
            ' With a block transform, the font size and document matrix are adjusted first and
            ' then combined with the stored matrix. BLKtrans becomes 1, and the caller sees this
            ' because it is ByRef.
            If btrns = 1 Then
                tmat2dx = Tmat2d
                cifd = 0
                Call FixDocumentFontSize(tmat2dx, fontsz, avIndex)
                Call FixDocumentTranformationMatrix(tmat2dx, tformmat, fsd_4, fDocumentBorderChanged, avIndex)
                Call oMath(avIndex).MATmul(tmr4, tformmat, cifd)
                Call oMath(avIndex).MATputRes(tmr4, cifd)
                BLKtrans = 1
            End If
            ' Square carries what the later draw, select, DXF, SVG and explode steps need for this
            ' document.
            Square.v_mat3x3 = tmr4
            If BLKtrans = 1 Then Square.bHasTrans = True
            Square.TextStyleIndex = ishr
            Square.TheText = doctxt
            Square.Text_X = anotherfour(1)
            Square.Text_Y = anotherfour(2)
            Square.Text_Z = anotherfour(3)
            Square.avIndex = avIndex
            GoTo L10
        ElseIf shtim = 4 And BlockRf <> 2 Then
            'INSERT INTO BLOCK
            Call AddInteger(fdfl9b, fdfl9, shrowp)
            fdfl4 = Fnr(fdfl9b) + 1
            ' fx2 is the record span without the fistfill bytes and without the property area
            ' counted in fx1.
            fx2 = Fnr(shpt) - Fnr(fistfill) - Fnr(fx1)
            fdfl6 = Fnr(crest)
            Call oModSxd1(avIndex).MakeChildsBlock(bdwb, fdfl4, ParentBL, jtm1, mBLKT2, BLKdim3, BLKtrans, BLKlen)
            Call ApoArrString(bdwb, fdfl6, fx2, shrestsx)
            ' The first insert opens ~rest.tmp in the work folder on Rnm and fixes the record
            ' width: Rest takes this record's size and Stathm takes 4 bytes.
            If Len(RestBlock) = 0 Then
                Call FileFree(Rnm)
                FileOpen(Rnm, oDim(avIndex).sWorkDir & "~rest.tmp", OpenMode.Binary)
                Rest = Space(fx2)
                Stathm = Space(4)
                RestRec = 0
            End If
            ' Record n starts at (n-1)*fswx1+1, so with Rest 50 long record 3 starts at byte 109;
            ' LSet pads or cuts each copy to that width.
            fswx1 = Len(Rest) + Len(Stathm)
            RestRec = RestRec + 1
            RestBlock = RestBlock & Mki(RestRec)
            Rest = LSet(shrestsx, Len(Rest))
            ' Stathm holds scp(1) as a Single; the FilePut without a position writes it right
            ' after Rest.
            Stathm = LSet(Mks(scp(1)), Len(Stathm))
            FilePut(Rnm, Rest, (RestRec - 1) * fswx1 + 1)
            FilePut(Rnm, Stathm)
            shrestsx = Nothing

            ' Exploding an insert: the new handle is written into the record at L28, which
            ' continues at L2 because macroop is 1.
            If osx1 = 1 And ShowFather = 1 Then
                '   INSERT BLOCK NAME AS  MACRO
                hndl = oHandle(avIndex).NewHandle()
                macroop = 1
                GoTo L5
            Else
                GoTo L22
            End If
        Else
            GoTo L4
        End If

' L2 builds an object record from the buffer; the 4 bytes at nltp+3 are kept across ReenableRec
' and written back.
L2:     Call oModSxd1(avIndex).ObjectRecord(bdwb, crest, shpt, similar)
        sPar = Mid(similar, nltp + 3, 4)
        Call oModSxd1(avIndex).ReenableRec(nltp, similar)
        Mid$(similar, nltp + 3, 4) = sPar
        sObjStr.BeginAdd()
        sObjStr.AddString(similar)

        ' L31 writes the object and comes back through L3.
        explret = 2
        GoTo L7

' L3 writes the record's own handle skis back into the buffer; L28 then ends the record through
' case 3.
L3:     hndl = skis
        macroop = 3
        GoTo L5
' Ellipse and text: the macro data of BLKlen bytes starts 8 bytes after fdfl4.
L4:     If shtim = 5 Or shtim = 6 Then
            'ELLIPSE OR TEXT
            typehatc = 1
            eva = 8

            arcx = BLKlen
            Call AddInteger(fdfl9b, fdfl9, Canc)
            If shtim = 5 Then
                ' ELLIPSE
                iTyp = 0
                fdfl4 = Fnr(fdfl9b) + 1
            Else
                ' Text records have evb extra points before the text. The text fields are a 2-byte
                ' length, the characters, one skipped byte and a 2-byte style index.
                ry1 = Fnr(fdfl9b) + Fnr(evb) * Fnr(rt)
                fdfl9b = Fni(ry1)
                'TEXT
                iTyp = 1
                fdfl4 = Fnr(fdfl9b)
                forstr = 2
                ApoArrString(bdwb, fdfl4, forstr, shpss)
                forstr = Fnr(cvi(shpss))
                shpss = Nothing
                fdfl4 = fdfl4 + 2
                ApoArrString(bdwb, fdfl4, forstr, sline1)
                fdfl4 = fdfl4 + forstr + 1
                xf = 2
                ApoArrString(bdwb, fdfl4, xf, yBytes)
                ishr = cvi(yBytes)
                yBytes = Nothing
            End If
            ApoArrString(bdwb, fdfl4 + eva, arcx, kokosti)
            ' A nonzero first macro byte skips the item; the second byte is macro2, and the rest
            ' is turned into tpos7 by MakeTransArray.
            macro = LibMath.Asc(Mid(kokosti, 1, 1))
            If macro <> 0 Then
                GoTo L22
            End If
            macro2 = LibMath.Asc(Mid(kokosti, 2, 1))
            kokos = Right(kokosti, Len(kokosti) - 2)
            Call MakeTransArray(tpos7, kokos, macro2)
            kokos = Nothing
            macrodls = 1
            ' The block transform is folded into tpos7 except for BlockRf 2, and macro2 is then
            ' set to 1.
            If btrns = 1 And BlockRf <> 2 Then
                twoBytes = 0
                Call oMath(avIndex).MATmul(tpos7, Tmat2d, twoBytes)
                Call oMath(avIndex).MATputRes(tpos7, twoBytes)
                macro2 = 1
            End If
            ' Exploding: L28 case 4 leads to L6, which writes the object and comes back through L8
            ' to restore the handle and rejoin at L10.
            If osx1 = 1 And ShowFather = 1 Then
                hndl = oHandle(avIndex).NewHandle()
                macroop = 4
            Else
                GoTo L10
            End If
        Else
            GoTo L9
        End If
L5:     GoTo L28
L6:     Call oModSxd1(avIndex).ExplodeArcText(nltp, bdwb, crest, shpt, fdfl4, tpos7, macro, macro2, BLKlen, similar, osx1, layer)
        sObjStr.BeginAdd()
        sObjStr.AddString(similar)
        explret = 5
L7:     GoTo L31
L8:     hndl = skis
        macroop = 6
        GoTo L28
' Types 8 and 9 are not shown from inside a block.
L9:     If shtim = 8 Then
            GoTo L22
        End If
        If shtim = 9 Then
            GoTo L22
        End If
        ' Curve: a length-prefixed string holds the data, with nnlr in its first two bytes.
        ' GetCurveXYZ splits it into start and end arrays, and the first pair seeds jt21 and jt22.
        If shtim = 11 Then
            'CURVE
            flagnurbs = 1
            Call AddInteger(ryazm, fdfl9, shrowp)
            Call WordGetMidArr(dynseg, dynofs, ryazm, fdfl9e)
            forstr = Fnr(fdfl9e)
            nurbpos = Fnr(ryazm) + 2
            Call ApoArrString(bdwb, nurbpos, forstr, primary)
            nnlr = cvi(Mid(primary, 1, 2))
            Call GetCurveXYZ(primary, scx, scy, scz, srx, sry, srz, avIndex)
            jt21(1) = scx(0)
            jt21(2) = scy(0)
            jt21(3) = scz(0)
            jt21(4) = srx(0)
            jt21(5) = sry(0)
            jt21(6) = srz(0)
            jt22(1) = jt21(4)
            jt22(2) = jt21(5)
            jt22(3) = jt21(6)
        End If
' L10: while keys are collected, each record appends its kind, its key and the parent key sKey to
' three parallel arrays grown to the same bound.
L10:    If oDim(avIndex).GetKeysInBlocks Then
            c5 = UboundStrX(oDim(avIndex).sKeysInBlocks)
            c5 = c5 + 1
            ReDim Preserve oDim(avIndex).CyrazoItemTypeInBlocks(c5)
            ReDim Preserve oDim(avIndex).sKeysInBlocks(c5)
            ReDim Preserve oDim(avIndex).sParentBlockKeys(c5)
            If shtim = 1 Then 'point
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Point_i
            ElseIf shtim = 2 Then 'line
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Line_i
            ElseIf shtim = 3 Then 'polyline
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Polyline_i
            ElseIf extpoly = 1 Then
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Polyline_i
            ElseIf bpoly = 1 Then
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Polyline_i
            ElseIf chprof = 1 Then 'shape
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Shape_i
            ElseIf flagnurbs = 1 Then 'curve
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Curve_i
            ElseIf shtltr = 1 Then 'document
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Document_i
            ElseIf iTyp = 1 Then 'text
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Text_i
            ElseIf typehatc = 1 Then 'ellipse
                oDim(avIndex).CyrazoItemTypeInBlocks(c5) = CyrazoItemType.Ellipse_i
            End If
            oDim(avIndex).sKeysInBlocks(c5) = kokox
            oDim(avIndex).sParentBlockKeys(c5) = sKey
        End If
        Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        ' Skips the header so fdfl9 reaches the first point, and L21 checks whether any point is
        ' left.
        Call IncInteger(fdfl9, nltp)
        GoTo L21

' L11 reads two consecutive points, at fdfl9-fistfill and rt bytes further on; shpptr keeps the
' first position for GetShapeData.
L11:    Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        ry1 = Fnr(fdfl9) - Fnr(fistfill)
        ptrxyz = Fni(ry1)
        shpptr = ptrxyz
        Call getsxdXYZpoints(dynseg, dynofs, ptrxyz, jt21)
        ry1 = Fnr(fdfl9) + Fnr(rt)
        fdfl9 = Fni(ry1)
        ry1 = Fnr(fdfl9) - Fnr(fistfill)
        ptrxyz = Fni(ry1)
        Call getsxdXYZpoints(dynseg, dynofs, ptrxyz, jt22)
        If chprof = 1 Then
            lenoftheshape = GetShapeData(bdwb, shpptr, shfill, shpx, shpy, shpz, shapetyp)
            ' While the file is being loaded, the fill resources of shapes are registered: types
            ' 255 and 5 as WMF, 254 and 4 as BMP. For 255 and 254 the raw pattern name is used
            ' when the mapped name is empty or not stored.
            If fBeginFile Then
                If shfill.iType = 255 Then
                    Call GetShapePatternData(shfill.sPattern, fillpatx, wfillpat)
                    If fillpatx = Nothing Then
                        fillpatx = shfill.sPattern
                    End If
                    If Not oMemWMF(avIndex).ExistData(sWMFId(fillpatx), restshp) Then
                        fillpatx = shfill.sPattern
                    End If
                    Call oMemWMF(avIndex).PushExistCheck(sWMFId(fillpatx))
                ElseIf shfill.iType = 254 Then
                    Call GetShapePatternData(shfill.sPattern, fillpatx, wfillpat)
                    If fillpatx = Nothing Then
                        fillpatx = shfill.sPattern
                    End If
                    If Not oMemBMP(avIndex).ExistData(sBMPId(fillpatx), restshp) Then
                        fillpatx = shfill.sPattern
                    End If
                    Call oMemBMP(avIndex).PushExistCheck(sBMPId(fillpatx))
                ElseIf shfill.iType = 4 Then
                    Call oMemBMP(avIndex).PushExistCheck(sBMPId(shfill.sPattern))
                ElseIf shfill.iType = 5 Then
                    Call oMemWMF(avIndex).PushExistCheck(sWMFId(shfill.sPattern))
                End If
            End If
            ' Type 9 fills take the repainted handle and a new hatch index from the incremented
            ' control counter.
            If shfill.iType = 9 Then
                shfill.lFlags = oDim(avIndex).RepaintedHandle
                oAvControls(avIndex).lControlIndex = oAvControls(avIndex).lControlIndex + 1
                shfill.lHatchIndex = oAvControls(avIndex).lControlIndex
            End If
        End If
        ' A point is handled as a zero-length segment.
        If gfrt = 1 Then
            jt22(1) = jt21(1)
            jt22(2) = jt21(2)
            jt22(3) = jt21(3)
        End If
        ' DiabasmaXYZ reads the ellipse or text parameters at fdfl9 into the buffers used at L19.
        If typehatc = 1 Then
            Call DiabasmaXYZ(dynseg, dynofs, fdfl9, rt, kx1, kx2, ky1, ky2, kz1, kz2, tz1, sbp, svp, anotherfour, sobje, extobj1, tpos2, hatchtable, iTyp)
        End If
        ' Selecting with object snap: shstyle 1 keeps only points, and kilsim 1 keeps only
        ' ellipses.
        If cclrb = -1 And osnap <> 0 Then
            If shstyle = 1 And gfrt = 0 Then
                GoTo L22
            End If
            If kilsim = 1 And (typehatc = 0 Or iTyp = 1) Then
                GoTo L22
            End If
        End If
        ' zaxis adds scp(1) to FatherZ and, when ShowFather is not 1, to BlockZ1, and the sum
        ' becomes the new BlockZ1; FatherZ 10, scp(1) 2 and BlockZ1 5 give 17.
        If dim3 = 1 Then
            zaxis = FatherZ + scp(1)
            If ShowFather <> 1 Then
                zaxis = zaxis + BlockZ1
            End If
            BlockZ1 = zaxis
        End If
        If typehatc = 0 Then
            ' Records whose start x is NaN are skipped.
            If Single.IsNaN(jt21(1)) Then
                GoTo L22
            End If
            ' Mode -3 hands plain segments to oModSxd3 without drawing; memory polylines are
            ' passed further down, and documents are not passed.
            If cclrb = -3 And extpoly = 0 And bpoly = 0 And shtltr = 0 Then
                Call oModSxd3(avIndex).PassSxedioLine(jt21(1), jt21(2), jt21(3), jt22(1), jt22(2), jt22(3))
                GoTo L20
            End If
            ' Transformed documents get a new border, which also widens the block range; the end
            ' point is then taken back from jt21(4..6).
            If btrns = 1 And shtltr = 1 Then
                jt21(4) = jt22(1)
                jt21(5) = jt22(2)
                jt21(6) = jt22(3)
                Call GetDocumentNewBorder(jt21, fontsz, fsd_4, Square, avIndex)
                Call LineMinMaxXYZ(dminx1, dmaxx1, dminy1, dmaxy1, dminz1, dmaxz1, jt21(1), jt21(2), jt21(3), jt21(4), jt21(5), jt21(6))
                jt22(1) = jt21(4)
                jt22(2) = jt21(5)
                jt22(3) = jt21(6)
            End If
            ' With 1 in the third column, a 3x3 Tmat2d can move the points as well as rotate or
            ' scale them.
            avrxz(1, 1) = jt21(1)
            avrxz(1, 2) = jt21(2)
            avrxz(1, 3) = 1
            avrxz(2, 1) = jt22(1)
            avrxz(2, 2) = jt22(2)
            avrxz(2, 3) = 1
            ' Documents are excluded because their matrix already includes Tmat2d.
            If btrns = 1 And shtltr = 0 Then
                twoBytes = 0
                Call oMath(avIndex).MATmul(avrxz, Tmat2d, twoBytes)
                Call oMath(avIndex).MATputRes(avrxz, twoBytes)
            End If
            ' Polyline 10 joins consecutive points 1..h1Temp (h1Temp-1 segments); polyline 12 has
            ' h1Temp separate segments. Both are transformed in place.
            If extpoly = 1 Then
                If btrns = 1 Then
                    Call TransFormShape(scp2, scp3, Tmat2d)
                End If
                If cclrb = -3 Then
                    For ic = 1 To h1Temp - 1
                        Call oModSxd3(avIndex).PassSxedioLine(scp2(ic), scp3(ic), extobj77(ic), scp2(ic + 1), scp3(ic + 1), extobj77(ic + 1))
                    Next
                    GoTo L22
                End If
            End If
            If bpoly = 1 Then
                If btrns = 1 Then
                    Call TransFormShape(acp, acp2, Tmat2d)
                    Call TransFormShape(bcp, bcp2, Tmat2d)
                End If
                If cclrb = -3 Then
                    For ic = 1 To h1Temp
                        Call oModSxd3(avIndex).PassSxedioLine(acp(ic), acp2(ic), acp3(ic), bcp(ic), bcp2(ic), bcp3(ic))
                    Next
                    GoTo L22
                End If
            End If
            ' Shapes are drawn at L30 unless selecting. After transforming, text shapes (8) and
            ' document shapes (11) are corrected and their bounds recomputed into jt21.
            If chprof = 1 And cclrb <> -1 Then
                If btrns = 1 Then
                    Call TransFormShape(shpx, shpy, Tmat2d)
                    If shfill.iType = 8 Then
                        Call CorrectTextShape(shpx, shpy, shfill, avIndex)
                        Call FindXYZMinMax(shpx, shpy, shpz, jt21(1), jt21(2), jt21(3), jt21(4), jt21(5), jt21(6))
                        avrxz(1, 1) = jt21(1)
                        avrxz(1, 2) = jt21(2)
                        avrxz(1, 3) = 1
                        avrxz(2, 1) = jt22(1)
                        avrxz(2, 2) = jt22(2)
                        avrxz(2, 3) = 1
                    ElseIf shfill.iType = 11 Then
                        Call CorrectDocumentShape(shpx, shpy, shpz, shfill, Tmat2d, avIndex)
                        Call FindXYZMinMax(shpx, shpy, shpz, jt21(1), jt21(2), jt21(3), jt21(4), jt21(5), jt21(6))
                        avrxz(1, 1) = jt21(1)
                        avrxz(1, 2) = jt21(2)
                        avrxz(1, 3) = 1
                        avrxz(2, 1) = jt22(1)
                        avrxz(2, 2) = jt22(2)
                        avrxz(2, 3) = 1
                    End If
                End If
                shcolor = cclrb
                shret = 7
                GoTo L30
            Else
                GoTo L13
            End If
        Else
            GoTo L19
        End If
' L12: with shpbyteback 3 the shape is also pushed to the fast shape list together with its
' bounds.
L12:    If shpbyteback = 3 Then
            Call PushFastShape(shpx, shpy, shpz, shfill, cclrb, avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2), shapetyp, fillclr, CInt(aColorc), sstyle, fSetSelectedColor)
        End If
        GoTo L14
' L13: curves are transformed if needed and drawn at L29, which returns to L14.
L13:    If extlines = 1 And cclrb <> -1 Then
            shcolor = cclrb
            extret = 8
            GoTo L29
        End If
        If flagnurbs = 1 And cclrb <> -1 Then
            If btrns = 1 Then
                primary = TransformCurve(primary, Tmat2d, avIndex)
                Call GetCurveXYZ(primary, scx, scy, scz, srx, sry, srz, avIndex)
            End If
            shcolor = cclrb
            extret = 9
            GoTo L29
        End If
        ' Documents are drawn here except in SVG output; bPushDocument is raised only for this
        ' call.
        If shtltr = 1 And cclrb <> -1 And Not oDim(avIndex).WriteToSVG Then
            If shpbyteback = 3 Then
                Square.bPushDocument = True
            End If
            Square.bDraw = True
            Square.DrawTheText(fontsz, fsd_4, Nothing)
            Square.bPushDocument = False
        ElseIf dim3 = 1 And shtim <= 3 Then
            Call oModCyrazo(avIndex).Write3Dxyz(polyflag, avrxz(1, 1), avrxz(1, 2), jt21(3), avrxz(2, 1), avrxz(2, 2), jt22(3), BlockZ1, BlockZ2, NowPlane, pt77, aColorc, sstyle)
            If typehand = 2 Then
                polyflag = 2
            End If
        End If
' L14: mselect 0 after the test means a hit in the eselx1m..esely2m window. Polyline loops stop at
' the first hit segment and copy it into jt21/jt22.
L14:    If cclrb = -1 Then
            mselect = 1
            selmode = 112
            If chprof = 1 Then
                shtype = shfill.iType
                If SxdSelectShape(shfill, shapetyp, eselx1m, eselx2m, esely1m, esely2m, isBusy, osnap, osy1, lenoftheshape, shpx, shpy, shtype, avIndex) Then
                    mselect = 0
                End If
            ElseIf extpoly = 1 Then
                For ic = 1 To h1Temp - 1
                    Call oModSxd(avIndex).SxdSelectLine(scp2(ic), scp3(ic), scp2(ic + 1), scp3(ic + 1), selmode)
                    jt21(1) = scp2(ic)
                    jt21(2) = scp3(ic)
                    jt21(4) = scp2(ic + 1)
                    jt21(5) = scp3(ic + 1)
                    jt22(1) = jt21(4)
                    jt22(2) = jt21(5)
                    jt22(3) = jt21(6)
                    If mselect = 0 Then Exit For
                Next
            ElseIf bpoly = 1 Then
                For ic = 1 To h1Temp
                    Call oModSxd(avIndex).SxdSelectLine(acp(ic), acp2(ic), bcp(ic), bcp2(ic), selmode)
                    jt21(1) = acp(ic)
                    jt21(2) = acp2(ic)
                    jt21(4) = bcp(ic)
                    jt21(5) = bcp2(ic)
                    jt22(1) = jt21(4)
                    jt22(2) = jt21(5)
                    jt22(3) = jt21(6)
                    If mselect = 0 Then Exit For
                Next
            ElseIf extlines = 1 Then
                If SelectExternalLines(eselx1m, eselx2m, esely1m, esely2m, osy1, scx, scy, scz, srx, sry, srz, extsel, avIndex) Then
                    mselect = 0
                End If
            ElseIf flagnurbs = 1 Then
                If SelectExternalLines(eselx1m, eselx2m, esely1m, esely2m, osy1, scx, scy, scz, srx, sry, srz, extsel, avIndex) Then
                    mselect = 0
                End If
            ElseIf shtltr = 1 Then
                Square.bDraw = True
                Square.bSelect = True
                Square.selx1m = eselx1m
                Square.sely1m = esely1m
                Square.selx2m = eselx2m
                Square.sely2m = esely2m
                Square.DrawTheText(fontsz, fsd_4, Nothing)
                If Square.isSelected Then
                    mselect = 0
                End If
                Square.bSelect = False
            Else
                Call oModSxd(avIndex).SxdSelectLine(avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2), selmode)
            End If
            ' A hit outside intersection mode ends the walk at L25. In intersection mode, segments
            ' are stored until more than sense exist, and InterSectionNear then searches them for
            ' a crossing.
            If mselect = 0 Then
                If isBusy = 0 Then
                    GoTo L25
                End If
                If shtim <= 3 Or chprof = 1 Then
                    r3d = r3d + 1
                    If r3d > sense Then
                        GoTo L25
                    End If
                    ' Shape and curve helpers add their own segments, so the increment is undone
                    ' before they get r3d.
                    If chprof = 1 Then
                        r3d = r3d - 1
                        Call AddShapeIntersec(shfill, shapetyp, lenoftheshape, shpx, shpy, sense, r3d, segx, segy, segz, segv, avIndex)
                    ElseIf extlines = 1 Then
                        r3d = r3d - 1
                        Call AddExternalLinesIntersec(scx, scy, scz, srx, sry, srz, sense, r3d, segx, segy, segz, segv, avIndex)
                    ElseIf flagnurbs = 1 Then
                        r3d = r3d - 1
                        Call AddExternalLinesIntersec(scx, scy, scz, srx, sry, srz, sense, r3d, segx, segy, segz, segv, avIndex)
                    Else
                        segx(r3d) = selectx
                        segy(r3d) = selecty
                        segz(r3d) = selendx
                        segv(r3d) = selendy
                    End If
                    Call Equal4Single(segx(r3d), segy(r3d), segz(r3d), segv(r3d), avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2))
                    tlret = 0
                    Call oModCyrazo(avIndex).InterSectionNear(segx, segy, segz, segv, segstr, r3d, kil, selintx, selinty, tlret, nlr, eselx1m, eselx2m, esely1m, esely2m)
                    ' tlret 2 means a crossing was found; it becomes the snap point tlx1m/tly1m
                    ' and the walk ends.
                    If tlret = 2 Then
                        intersecoff = 1
                        tlx1m = selintx
                        tly1m = selinty
                        GoTo L25
                    End If
                End If
                ' With no crossing the hit is dropped and the walk goes on.
                mselect = 1
                cclrb = -1
                GoTo L20
            Else
                GoTo L20
            End If
        End If
        ' Drawing mode from here on; NewBlRange widens the block's extent with this segment.
        If NewBlRange = 1 Then
            Call LineMinMaxXYZ(dminx1, dmaxx1, dminy1, dmaxy1, dminz1, dmaxz1, avrxz(1, 1), avrxz(1, 2), jt21(3), avrxz(2, 1), avrxz(2, 2), jt22(3))
        End If
        If extpoly = 1 Then
            For ic = 1 To h1Temp - 1
                Call oModSxd(avIndex).SxdLine(scp2(ic), scp3(ic), scp2(ic + 1), scp3(ic + 1), pt77)
            Next
        ElseIf bpoly = 1 Then
            For ic = 1 To h1Temp
                Call oModSxd(avIndex).SxdLine(acp(ic), acp2(ic), bcp(ic), bcp2(ic), pt77)
            Next
        Else
            If flagnurbs = 1 Then
                GoTo L18
            End If
            If shtltr = 1 Then
                GoTo L18
            End If
            ' Styled 2D polylines are collected vertex by vertex for ShowPolylineByStyle at L22;
            ' other segments are drawn at once.
            If chprof = 0 Then
                If sstyle <> 0 And polyflag = 1 And slinnr = 0 And Not oDim(avIndex).WriteToSVG Then
                    spin = spin + 1
                    Call oModCyrazo(avIndex).PushPolyLineVertices(spin, avrxz(1, 1), avrxz(1, 2), 0, avrxz(2, 1), avrxz(2, 2), 0, cclrb, aColorc, sstyle)
                Else
                    Call oModSxd(avIndex).SxdLine(avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2), cclrb)
                End If
            End If
        End If
' L18: DXF export. Memory polylines and documents finish the record here; type-3 vertices are
' written by SetDxfPolyLine at L22.
L18:    If slinnr = 1 And Not oDim(avIndex).RePaintOn And Not oDim(avIndex).fHandlesJob Then
            dxfclr = cclrb
            If chprof = 1 Then
                Call SetShapeDXF(lenoftheshape, shpx, shpy, shpz, shfill, layer, rekalt, pt77, dxfclr, sstyle, avIndex)
            Else
                If extpoly = 1 Then
                    Call oModCyrazo(avIndex).SetDxfLayer(layer)
                    Call oModCyrazo(avIndex).SetDxfColor(pt77)
                    Call oModCyrazo(avIndex).SetDxfStyle(sstyle)
                    Call oModCyrazo(avIndex).DxfPolygon(scp2, scp3, extobj77)
                    GoTo L22
                End If
                If bpoly = 1 Then
                    spin = 0
                    For ic = 1 To h1Temp
                        spin = spin + 1
                        Call oModCyrazo(avIndex).PushPolyLineVertices(spin, acp(ic), acp2(ic), acp3(ic), bcp(ic), bcp2(ic), bcp3(ic), dxfclr, aColorc, sstyle)
                    Next
                    Call oModCyrazo(avIndex).SetDxfPolyLine(rekalt, aColorc, layer, cclrb, dxfclr)
                    spin = 0
                    GoTo L22
                End If
                If extlines = 1 Then
                    Call SetExternalLinesDXF(scx, scy, scz, srx, sry, srz, layer, rekalt, cclrb, dxfclr, sstyle, avIndex)
                ElseIf flagnurbs = 1 Then
                    Call SetCurveDXF(primary, layer, rekalt, cclrb, dxfclr, sstyle, avIndex)
                ElseIf shtim = 3 Then
                    spin = spin + 1
                    Call oModCyrazo(avIndex).PushPolyLineVertices(spin, avrxz(1, 1), avrxz(1, 2), 0, avrxz(2, 1), avrxz(2, 2), 0, pt77, aColorc, sstyle)
                Else
                    If shtltr = 1 Then
                        Square.bDraw = True
                        Square.DxfOutOn = slinnr
                        Square.DrawTheText(fontsz, fsd_4, Nothing)
                        Square.DxfOutOn = 0
                        GoTo L22
                    End If
                    Call oModCyrazo(avIndex).NearDXFline(layer, rekalt, avrxz(1, 1), avrxz(1, 2), jt21(3), avrxz(2, 1), avrxz(2, 2), jt22(3), cclrb, dxfclr, sstyle)
                End If
            End If
        ElseIf oDim(avIndex).WriteToSVG And Not oDim(avIndex).RePaintOn Then
            palclr = oProp(avIndex).GetPalColorHdc(pt77)
            If shtim = 1 Then
                Call oCyrazo(avIndex).oSVG.AddPoint(kokox, avrxz(1, 1), avrxz(1, 2), palclr, aColorc)
            ElseIf shtim = 2 Then
                Call oCyrazo(avIndex).oSVG.AddLine(kokox, avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2), palclr, aColorc, sstyle)
            ElseIf shtim = 3 Then
                spin = spin + 1
                Call oCyrazo(avIndex).oSVG.PushPolyLineVertices(spin, avrxz(1, 1), avrxz(1, 2), avrxz(2, 1), avrxz(2, 2))
            ElseIf extpoly = 1 Then
                Call oCyrazo(avIndex).oSVG.AddPolyLine(kokox, scp2, scp3, palclr, aColorc, sstyle)
            ElseIf bpoly = 1 Then
                Call oCyrazo(avIndex).oSVG.AddExternalLines(kokox, acp, acp2, bcp, bcp2, palclr, aColorc, sstyle)
            ElseIf chprof = 1 Then
                Call oCyrazo(avIndex).oSVG.AddCyrazoShape(kokox, shpx, shpy, shfill, palclr, aColorc, sstyle, avIndex)
            ElseIf flagnurbs = 1 Then
                Call oCyrazo(avIndex).oSVG.AddExternalLines(kokox, scx, scy, srx, sry, palclr, aColorc, sstyle)
            ElseIf shtltr = 1 Then
                Square.bDraw = True
                Square.DrawTheText(fontsz, fsd_4, Nothing)
                GoTo L22
            End If
            ' Points and lines have one segment, so their record ends here.
            If typehand = 1 Then
                GoTo L22
            Else
                GoTo L20
            End If
        End If
        ' Exploding: each item is recreated as a standalone object with extblok, and
        ' MakeExplodeStr records it in ExplodeStr and LastRec.
        If osx1 = 1 And ShowFather = 1 Then
            If chprof = 1 Then
                twod = 0
                Call oModSxd(avIndex).Direct_SxdShape(shpx, shpy, shpz, pt77, aColorc, sstyle, cr, extblok, shfill, shapetyp, False)
                Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                GoTo L22
            End If
            If extpoly = 1 Then
                twod = 0
                Call oModSxd(avIndex).Direct_SxdXPolyLine(scp2, scp3, extobj77, pt77, aColorc, sstyle, cr, extblok)
                Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                GoTo L22
            End If
            If bpoly = 1 Then
                twod = 0
                Call oModSxd(avIndex).Direct_SxdXBlockPolyLine(acp, acp2, acp3, bcp, bcp2, bcp3, pt77, aColorc, sstyle, cr, extblok)
                Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                GoTo L22
            End If
            If flagnurbs = 1 Then
                twod = 0
                Call oModSxd(avIndex).Direct_SxdCurve(primary, pt77, aColorc, sstyle, cr, extblok)
                Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                GoTo L22
            End If
            If typehand = 1 And typefont = 0 Then
                twod = 0
                Call oModSxd1(avIndex).NewDrawLine(twod, avrxz(1, 1), avrxz(1, 2), jt21(3), avrxz(2, 1), avrxz(2, 2), jt22(3), extblok, False)
                Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
            Else
                If shtltr = 1 Then
                    twod = 0
                    tmr4 = Square.v_mat3x3
                    Call MakeTransformationString(tmr4, hastrans)
                    Call oModSxd(avIndex).Direct_SxdDocument(doctxt, Square.Text_X, Square.Text_Y, Square.Text_Z, hastrans = 1, tmr4, fsd_4, fontsz, ishr, pt77, aColorc, sstyle, cr, extblok)
                    Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                    GoTo L22
                End If
                ' Segments are joined in outstr. When plret is 0 the string so far is written as
                ' its own polyline and cleared, and the same segment is offered again. The last
                ' open string is written at L32.
                Do
                    Call AddInPolyline(outstr, avrxz(1, 1), avrxz(1, 2), jt21(3), avrxz(2, 1), avrxz(2, 2), jt22(3), plret)
                    If plret = 0 Then
                        twod = 0
                        Call oModSxd1(avIndex).NewDrawPolyLine(twod, outstr, extblok)
                        Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
                        outstr = Nothing
                    Else
                        Exit Do
                    End If
                Loop
            End If
        End If
        Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        GoTo L20
' L19: ellipse and text. They are skipped when selecting in intersection mode with nothing hit;
' texts are also skipped for snap modes other than 0 and 9.
L19:    If cclrb = -1 And isBusy = 1 And mselect = 1 Then
            GoTo L22
        End If
        If cclrb = -1 And iTyp = 1 And osnap <> 0 And osnap <> 9 Then
            GoTo L22
        End If
        ' L4 sets macrodls to 1, so the body runs once with it, and again with macrodls 0 if it
        ' still reads 1 afterwards. On that second pass text is drawn only when shtl is 0.
        Do
            If iTyp = 1 Then
                If canpry = 1 And osnap <> 9 Then
                    GoTo L22
                End If
                ' In selection mode this start value turns cclrb into -2, the hit signal handled
                ' below.
                If jt21(1) = -10000000.0F And cclrb = -1 Then
                    cclrb = -2
                    Exit Do
                End If
                If shtl = 0 Or macrodls = 1 Then
                    txtmode = 1
                    Call SxdText(slinnr, sline1, jt21(1), jt21(2), jt22(1), jt22(2), sbp(1), sbp(2), svp(1), svp(2), anotherfour(1), anotherfour(2), cclrb, o1t, ishr, macro2, tpos7, macrodls, shporig, txtmode, sstyle, kokox)
                End If
            Else
                ellmode = 0
                ' SVG output uses the item's own color.
                If oDim(avIndex).WriteToSVG Then
                    cclrb = pt77
                End If
                Call SxdEllipse(sbp(1), sbp(2), sbp(3), svp(1), svp(2), anotherfour(1), anotherfour(2), sobje(1), sobje(2), cclrb, aColorc, sstyle, jt21(1), jt21(2), jt22(1), jt22(2), macro2, tpos7, macrodls, ellmode, slinnr, extblok, kokox)
            End If
            If macrodls = 1 Then
                macrodls = 0
            Else
                Exit Do
            End If
        Loop
        ' A cclrb of -2 reports a hit. For an ellipse with osnap 2, its points are paired with the
        ' tlx/tly snap variables and okdfl is raised; the selection is then marked and the walk
        ' ends.
        If cclrb = -2 Then
            If typehatc = 1 And iTyp = 0 And osnap = 2 Then
                Call Equal4Single(tlx1m, tly1m, tlx2m, tly2m, jt21(1), jt21(2), jt22(1), jt22(2))
                okdfl = 1
            End If
            mselect = 0
            cclrb = -1
            GoTo L25
        End If
        If NewBlRange = 1 And cclrb <> -1 Then
            Call LineMinMaxXYZ(dminx1, dmaxx1, dminy1, dmaxy1, dminz1, dmaxz1, jt21(1), jt21(2), jt21(3), jt22(1), jt22(2), jt22(3))
        End If
' L20: items complete after one pass, and ellipses or texts when osx1 is 1, end the record; others
' move to the next point pair.
L20:    If chprof = 1 Or rekalt = 1 Or extlines = 1 Or extpoly = 1 Or bpoly = 1 Or shtltr = 1 Then
            GoTo L22
        End If
        If flagnurbs = 1 Then
            GoTo L22
        End If
        If (typehatc = 1 Or iTyp = 1) And osx1 = 1 Then
            GoTo L22
        End If
        ' Points are used in pairs: L11 advances fdfl9 by one rt and this line by another. With
        ' fdfl9 at 50 and the end at 98, pairs start at 50 and 74 and the loop stops at 98. L21
        ' tests only for inequality, so the end must be reached exactly.
        ry1 = Fnr(fdfl9) + Fnr(rt)
        fdfl9 = Fni(ry1)
L21:    If fdfl9 <> fdfl9b Then GoTo L11

' L22 closes the record; buffered type-3 vertices become a DXF polyline, an SVG polyline or a
' styled screen polyline.
L22:    If shtim = 3 Then
            If slinnr = 1 Then
                Call oModCyrazo(avIndex).SetDxfPolyLine(rekalt, aColorc, layer, cclrb, pt77)
            ElseIf oDim(avIndex).WriteToSVG Then
                palclr = oProp(avIndex).GetPalColorHdc(pt77)
                Call oCyrazo(avIndex).oSVG.AddCyrazoPolyline(kokox, palclr, aColorc, sstyle)
            End If
            If sstyle <> 0 And slinnr = 0 And Not oDim(avIndex).WriteToSVG Then
                Call oModCyrazo(avIndex).ShowPolylineByStyle(gfl)
            End If
        End If
        fgd = 9
        GoTo L26
' The next search starts right after this record; when this record started at bap1end, the walk
' ends.
L23:    Call AddInteger(bap1, crest, shpt)
        If crest = bap1end Then shpt = 0
L24:    If shpt <> 0 Then GoTo L0
' L25: early exit through L32 to cleanup.
L25:    fgd = 10
L26:    GoTo L32

' L27 releases the work arrays and Square and restores the palette saved at entry.
L27:    sline1 = Nothing
        outstr = Nothing
        gruni = 0
        jt21 = Nothing
        jt22 = Nothing
        avrxz = Nothing
        sbp = Nothing
        svp = Nothing
        anotherfour = Nothing
        sobje = Nothing
        extobj1 = Nothing
        tpos2 = Nothing
        hatchtable = Nothing
        tpos7 = Nothing
        scp = Nothing
        Call oModSxd(avIndex).SetPalette1(cr, nofilsel, i4, i5, fwf5, fwf6, fwf3, twox, forbid, forbidcc)
        If isBusy = 1 Then
            segx = Nothing
            segy = Nothing
            segz = Nothing
            segv = Nothing
            segstr = Nothing
        End If
        Square = Nothing
        Exit Sub

' L28 writes the three characters of handle hndl into the record at hndpos+10 to hndpos+12, then
' continues according to macroop.
L28:    hndstr = oHandle(avIndex).sHandle(hndl)
        Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        For ih = 1 To 3
            ry1 = Fnr(hndpos) + ih + 9
            hpos = Fni(ry1)
            hchar = LibMath.Asc(Mid(hndstr, ih, 1))
            Call WriteInSxd(shprint, dynseg, dynofs, hpos, hchar)
        Next
        ' Values 2 and 5 have no target and fall through to the message.
        Select Case macroop
            Case 1
                GoTo L2
            Case 2
            Case 3
                GoTo L22
            Case 4
                GoTo L6
            Case 5
            Case 6
                GoTo L10
        End Select
        MsgBox("PutHandle_Ret error at ShowBlockNear")

' L29: items shown in the selection color grdfrc are drawn in extlcol instead.
L29:    If shcolor = grdfrc Then
            extclr = extlcol
        Else
            extclr = shcolor
        End If
        Call DrawExternalLines(scx, scy, scz, srx, sry, srz, extclr, aColorc, sstyle, extblok, avIndex)
        Select Case extret
            Case 8, 9
                GoTo L14
        End Select
        MsgBox("ShowExternal_Ret error at ShowBlockNear")

' L30: shapes outside the zoom window are skipped unless shpbyteback is 2 or 3, mirroring is on or
' the fill type is 9; a skip returns to L12.
L30:    If Not ShapeInZoom(shfill, shapetyp, Minx, Miny, Maxx, Maxy, lenoftheshape, shpx, shpy, avIndex) And shpbyteback <> 2 And shpbyteback <> 3 And mirroron = 0 And shfill.iType <> 9 Then
            If shret = 7 Then GoTo L12
            MsgBox("ShowShape_Ret error at ShowBlockNear")
        End If
        fShapeRec = oDim(avIndex).ShapeRecorderOn
        oldtype = shfill.iType
        oldfore = shfill.iInForeColor
        fSetSelectedColor = False
        fSelectedFilledHatch = False
        ' The own color pt77 draws normally. The selection color grdfrc uses extlcol only when
        ' SelectionColorOn is set. The highlight color gfl stops the recorder, marks the shape
        ' selected, and for filled hatch areas sets type 7 to 253 and other types except 9 to 0.
        If shcolor = pt77 Then
            forecolor = shfill.iInForeColor
            fillclr = pt77
        ElseIf shcolor = grdfrc Then
            If oDim(avIndex).SelectionColorOn Then
                forecolor = extlcol
                fillclr = extlcol
            Else
                forecolor = shfill.iInForeColor
                fillclr = pt77
            End If
            fSetSelectedColor = True
        ElseIf shcolor = gfl Then
            oDim(avIndex).ShapeRecorderOn = False
            oDim(avIndex).ShapeWasSelected = True
            forecolor = gfl
            fillclr = gfl
            fSelectedFilledHatch = True
            If IsFilledHatchArea(shfill) Then
                If shfill.iType = 7 Then
                    shfill.iType = 253
                ElseIf shfill.iType <> 9 Then
                    shfill.iType = 0
                End If
            End If
        End If
        ' The recorder, fore color and type are restored right after filling, so ShowShapeBorder,
        ' PushFastShape and SetShapeDXF see the original values.
        shfill.iInForeColor = forecolor
        filled = oCyrazo(avIndex).mFillPolygon(shpx, shpy, CInt(lenoftheshape), shfill, shapetyp, fillclr, shwidth, sstyle, fSetSelectedColor, fSelectedFilledHatch, kokox, extblok)
        oDim(avIndex).ShapeRecorderOn = fShapeRec
        shfill.iInForeColor = oldfore
        shfill.iType = oldtype
        ' A border is drawn for shpbyteback 2 (except type 255), for highlighted shapes, and
        ' whenever filling drew nothing, unless shpbyteback is 3.
        If (shpbyteback = 2 And shfill.iType <> 255) Or fillclr = gfl Or (Not filled And shpbyteback <> 3) Then
            Call ShowShapeBorder(shfill, shapetyp, shpx, shpy, lenoftheshape, fillclr, aColorc, sstyle, extblok, avIndex)
        End If
        If shret = 7 Then GoTo L12
        MsgBox("ShowShape_Ret error at ShowBlockNear")

' L31: asisobj is 3 only during WriteSxdObject; the explode flag is set and sObjStr restarts
' before the object is recorded in ExplodeStr.
L31:    asisobj = 3
        Call oModSxd(avIndex).WriteSxdObject()
        asisobj = 0
        ExpodeFlag = 1
        sObjStr.BeginAdd()
        Call oModSxd1(avIndex).MakeExplodeStr(ExplodeStr, LastRec)
        Select Case explret
            Case 2
                GoTo L3
            Case 5
                GoTo L8
        End Select
        MsgBox("ExplodeBlock_Ret error at ShowBlockNear")

' L32: writes any polyline still pending in outstr from exploding, refreshes the buffer address
' and dispatches on fgd.
L32:    Call oModCyrazo(avIndex).NearExplodeBpolyStr(outstr, osx1, extblok)
        Call SegofDynar(VarPtr(bdwb, 0), dynseg, dynofs)
        Select Case fgd
            Case 9
                GoTo L23
            Case 10
                GoTo L27
        End Select
        MsgBox("ExplodePolyline_Ret error at ShowBlockNear")
        Exit Sub

' Error target: execution continues at the statement after the one that failed.
L33:
        Resume Next

    End Sub
End Class

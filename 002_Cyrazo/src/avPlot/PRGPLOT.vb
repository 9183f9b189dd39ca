' Turns a file of fixed 24-byte drawing records into plotter, printer or image output, driven by a
' settings file whose path StartPlot receives. StartPlot reads the settings, picks the output kind
' through PLTF, BMP and kinkEktyp, sets world-to-device scales and clip windows, opens the output
' with OpenPrinter1 and feeds the records through ShowRecords to Printline. Printline clips the
' segments and expands points and dash styles into plain segments, which MakeLine and PlotterLine
' write as HP-GL text or a byte stream to file number nPlt. Printer settings and line styles are
' loaded lazily into module arrays, and ClosePrinter must run last to flush, close and drop the
' printer settings.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace avPlot
    Friend Module prgPlot
        ''' <summary>
        ''' File number of the open output channel, used by PlotterLine, SetBytes, WriteToPrn and
        ''' ClosePrinter; 0 means nothing is open, and ClosePrinter resets it to 0 after closing.
        ''' </summary>
        Private nPlt As Integer
        Dim textmauro As Short
        Dim monoxrv As Short
        Dim textxrv As Short
        Dim textll As Short
        Dim textinit As Single
        Dim arrfnt() As Short
        Dim conthm As Short
        Dim highf As Short
        ''' <summary>
        ''' Scale factors read from the settings file in StartPlot; multiplied by parscale they give
        ''' CnewX/CnewY for raster page sizing, and they feed SyntX/SyntY directly for HP-GL and APL
        ''' output.
        ''' </summary>
        Dim ParX As Single
        Dim ParY As Single
        ''' <summary>
        ''' End point of the last HP-GL segment PlotterLine wrote, compared with the next segment so
        ''' a shared end point can be continued without lifting the pen.
        ''' </summary>
        Dim oldx2 As Integer
        Dim oldy2 As Integer
        ''' <summary>
        ''' 0 until PlotterLine has written its first segment of the current plot; StartPlot resets
        ''' it so each job starts with a full move-and-draw command.
        ''' </summary>
        Dim ysold As Short
        ''' <summary>
        ''' Count and text of extra lines taken from the settings file; ClosePrinter writes them
        ''' verbatim, indexes 1 to MaxAdditionalPltLines, ahead of the final "IN;" for PLTF 1 and 3.
        ''' </summary>
        Dim MaxAdditionalPltLines As Integer
        Dim AdditionalPltLines() As String
        ''' <summary>
        ''' Returns the two characters produced by Mki in reverse order, so the byte order of the
        ''' 16-bit value is flipped; PlotterLine uses it for the PLTF 2 byte stream.
        ''' </summary>
        Public Function fnHexMki(ByRef va1 As Short) As String
            Dim st1 As String
            st1 = Mki(va1)
            fnHexMki = Mid(st1, 2, 1) + Mid(st1, 1, 1)
            st1 = Nothing
        End Function
        ''' <summary>
        ''' Narrows the Integer with CShort before reordering its bytes, so values outside
        ''' -32768..32767 raise an overflow that lands in the caller's On Error handler when one is
        ''' active.
        ''' </summary>
        Public Function fnHexMkl(ByRef va1 As Integer) As String
            fnHexMkl = fnHexMki(CShort(va1))
        End Function
        ''' <summary>
        ''' Output file name taken from the settings file; when not empty it replaces the name
        ''' MakeExtention derives in OpenPrinter1.
        ''' </summary>
        Dim sPlotFile As String
        ''' <summary>
        ''' The value is cached in the Static countr, so country.opt is read only while the cached
        ''' value is 0. The code treats FnExist = 1 as a missing file and then uses 1; any other
        ''' result opens and reads the first value.
        ''' </summary>
        Sub GetCountry(ByRef country As Short)
            Dim fileo As String
            Static countr As Short
            If countr = 0 Then
                fileo = prgGlobals.sDirOpt & "country.opt"
                If FnExist(fileo) = 1 Then
                    countr = 1
                Else
                    FileOpen(1, fileo, OpenMode.Input)
                    Input(1, countr)
                    FileClose(1)
                End If
                fileo = Nothing
            End If
            country = countr
        End Sub
        ''' <summary>
        ''' Returns in theta the direction of (X,Y) seen from (xc,yc), in degrees 0..360 as the
        ''' 90/180/360 constants show. The arctangent gives only a magnitude, so the sign tests pick
        ''' the quadrant; for a point straight below the centre, xc - X = 0 gives 90 and Y &lt; yc
        ''' turns it into 270.
        ''' </summary>
        Sub FindRealAngle(ByRef X As Single, ByRef Y As Single, ByRef xc As Single, ByRef yc As Single, ByRef theta As Single)
            If xc - X = 0 Then theta = 90 Else theta = FnArcTan((yc - Y) / (xc - X))
            theta = Math.Abs(theta)
            If X >= xc And Y < yc Then theta = 360! - theta : Exit Sub
            If X < xc And Y < yc Then theta = 180! + theta : Exit Sub
            If X < xc And Y >= yc Then theta = 180! - theta : Exit Sub
        End Sub
        ''' <summary>
        ''' Draws the segment once, then for thickness paxos &gt; 1 on outputs other than PLTF 1 and
        ''' 3 draws paxos - 1 extra parallel copies one device unit apart, each clipped to the
        ''' xminv..ymaxv window and skipped when clipping returns 2 (wholly outside). DrawStl and
        ''' the single-precision end points only choose the shift direction.
        ''' </summary>
        Sub NearShowLine(ByRef paxos As Short, ByRef DrawStl As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef Lxrv As Short)
            Dim theta As Single
            Dim minx, miny, maxx, maxy As Single
            Dim pas As Short
            Dim OkPrint As Short, oldok As Short, inwn As Short, OkLine As Short
            Dim sx1bis, sx2bis, sy1bis, sy2bis As Single
            Dim X1bis, Y1bis, X2bis, Y2bis As Integer
            ' The base line goes out first on every path; the loop below only adds neighbours.
            Call MakeLine(x1, y1, x2, y2, Lxrv)
            If paxos > 1 And prgGlobals.PLTF <> 1 And prgGlobals.PLTF <> 3 Then
                Dim nx1, ny1, nx2, ny2 As Integer
                ' Angle of the line in world units, folded to 0..90 by Math.Abs; a vertical line
                ' takes 90 without dividing by zero.
                If sx2 - sx1 = 0 Then theta = 90 Else theta = FnArcTan((sy2 - sy1) / (sx2 - sx1))
                theta = Math.Abs(theta)
                X1bis = x1 : Y1bis = y1 : X2bis = x2 : Y2bis = y2
                OkPrint = -1 : oldok = 0 : inwn = 0
                minx = prgGlobals.xminv : miny = prgGlobals.yminv : maxx = prgGlobals.xmaxv : maxy = prgGlobals.ymaxv
                For pas = 1 To paxos - 1
                    ' OkPrint alternates +1/-1 and the step grows with pas, so the cumulative
                    ' offsets from the original are +1, -1, +2, -2 ... : after pas 1 the copy sits
                    ' at x+1, after pas 2 at x+1-2 = x-1, after pas 3 at x-1+3 = x+2.
                    If OkPrint = -1 Then OkPrint = 1 Else OkPrint = -1
                    ' Steep lines (over 45 degrees) are thickened sideways in x, flat ones in y,
                    ' so copies never overlap along the line's own direction.
                    If theta > 45 Then X1bis = X1bis + (pas * OkPrint) : X2bis = X2bis + (pas * OkPrint)
                    If theta <= 45 Then Y1bis = Y1bis + (pas * OkPrint) : Y2bis = Y2bis + (pas * OkPrint)
                    ' The integer copy is moved into Single variables because psalidisiline clips
                    ' in place through ByRef and works in Single.
                    sx1bis = X1bis : sy1bis = Y1bis : sx2bis = X2bis : sy2bis = Y2bis
                    Call psalidisiline(oldok, inwn, minx, miny, maxx, maxy, sx1bis, sy1bis, sx2bis, sy2bis, OkLine)
                    nx1 = sx1bis : ny1 = sy1bis : nx2 = sx2bis : ny2 = sy2bis
                    If OkLine <> 2 Then Call MakeLine(nx1, ny1, nx2, ny2, Lxrv)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Euclidean length computed in Double and narrowed to Single on assignment; Printline
        ''' compares it with one dash pattern period.
        ''' </summary>
        Sub Distance(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef d As Single)
            Dim dd As Double
            dd = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
            d = dd
        End Sub
        ''' <summary>
        ''' Number of line styles read from ltype.opt; 0 means not loaded yet, which makes Printline
        ''' call GetLtype on first use.
        ''' </summary>
        Dim maxStyle As Short
        ''' <summary>
        ''' Per style: Ltype holds how many pattern entries it has, LtypNum the entries themselves
        ''' (a negative entry is a gap, as putTmhma draws only for values &gt;= 0), and LLn the sum
        ''' of their absolute values, the length of one pattern period.
        ''' </summary>
        Dim Ltype() As Short
        Dim LtypNum(,) As Single
        Dim LLn() As Single
        ''' <summary>
        ''' ltype.opt starts with the style count and the array width n, then holds two lines per
        ''' style of which only the second is parsed as comma-separated numbers. For "2,-1,0.5" the
        ''' entries are 2, -1 and 0.5, Ltype is 3 and LLn is 3.5.
        ''' </summary>
        Sub GetLtype()
            Dim pp, n, nn As Short
            Dim h As String
            Dim mn, nx As Single
            pp = FreeFile()
            FileOpen(pp, prgGlobals.sDirOpt & "ltype.opt", OpenMode.Input)
            Input(pp, maxStyle)
            Input(pp, n)
            ReDim Ltype(maxStyle), LtypNum(maxStyle, n), LLn(maxStyle)
            For nn = 1 To maxStyle
                ' Two lines are read per style; the first is discarded.
                h = LineInput(pp) : h = LineInput(pp)
                Call dejikena(h)
                ' The appended comma lets the InStr loop find the end of the last number the same
                ' way as the others; when no comma remains mn becomes 0 and the loop ends.
                h = h + ","
                mn = 1 : nx = 1
                While mn <> 0
                    mn = InStr(nx, h, ",")
                    If mn <> 0 Then
                        Ltype(nn) = Ltype(nn) + 1
                        LtypNum(nn, Ltype(nn)) = Val(Mid(h, nx, mn - nx))
                        LLn(nn) = LLn(nn) + Math.Abs(LtypNum(nn, Ltype(nn)))
                        nx = mn + 1
                    End If
                End While
            Next
            FileClose(pp)
            h = Nothing
        End Sub
        ''' <summary>
        ''' Clamps both end points into the rectangle given by the window corners, whichever order
        ''' they are in.
        ''' </summary>
        Sub CheckRangePoints(ByRef x1m As Short, ByRef y1m As Short, ByRef x2m As Short, ByRef y2m As Short, ByRef xminv As Short, ByRef yminv As Short, ByRef xmaxv As Short, ByRef ymaxv As Short)
            Call IntInRange(x1m, y1m, xminv, yminv, xmaxv, ymaxv)
            Call IntInRange(x2m, y2m, xminv, yminv, xmaxv, ymaxv)
        End Sub
        ''' <summary>
        ''' Draws the four edges of the axis-aligned rectangle with corners (x1,y1) and (x2,y2); the
        ''' style value is truncated to Short for MakeLine. Printline uses it to grow thick points
        ''' as nested boxes.
        ''' </summary>
        Sub graphlinebox(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef styl As Single)
            Dim sty As Short : sty = styl
            Call MakeLine(x1, y1, x1, y2, sty)
            Call MakeLine(x1, y1, x2, y1, sty)
            Call MakeLine(x2, y1, x2, y2, sty)
            Call MakeLine(x1, y2, x2, y2, sty)
        End Sub
        ''' <summary>
        ''' Splits bbt into a high and a low 16-bit part and writes the low part first, giving a
        ''' four-byte little-endian value for the image headers. For 70000, yx = 1 and bl = 70000 -
        ''' 65536 = 4464, so the string is Mki(4464) followed by Mki(1).
        ''' </summary>
        Sub logintegerStr(ByRef bbt As Single, ByRef hstr As String)
            Dim yx As Single
            Dim hb As Short
            yx = Int(bbt / 65536.0!)
            hb = Fni(yx)
            Dim bl As Single
            bl = bbt - yx * 65536.0!
            Dim hl As Short
            hl = Fni(bl)
            hstr = Mki(hl) + Mki(hb)
        End Sub
        Sub ifLaser(ByRef laser As Single)
            ' Only kindprinter 3 counts as a laser printer; every other value gives 0.
            If prgGlobals.kindprinter = 3 Then laser = 1 Else laser = 0
        End Sub
        Public Sub getgraphicsres(ByRef grres As Single)
            If piraa1 = 0 Then Call paramektyp()
            If prgGlobals.kindprinter = 3 Then resgrph = prgGlobals.LGrRes
            grres = resgrph
        End Sub
        ''' <summary>
        ''' Graphics resolution taken from the printer settings; ClosePrinter resets it to 0.
        ''' </summary>
        Dim resgrph As Single
        ''' <summary>
        ''' 1 once paramektyp has read a printer settings file, 0 otherwise; callers test it to load
        ''' lazily, and ClosePrinter clears it so the next job reloads.
        ''' </summary>
        Dim piraa1 As Single
        Dim nowprresl As Single
        ''' <summary>
        ''' Lines of prins&lt;n&gt;.opt, 1-based. The code uses entry 10 for a page eject, 11 and 12
        ''' for 9 and 6 lines per inch, 13 for the graphics prefix, 14 for the resolution, 15 for
        ''' the laser row header with a "?" slot, and 16 and 17 to open and close laser graphics.
        ''' </summary>
        Dim parekt() As String
        ''' <summary>
        ''' Reads up to 40 lines of the file for the current kindprinter into parekt, trims each
        ''' with dejikena and replaces the text chr$(0) through chr$(13) with the character of that
        ''' code, so "chr$(13)chr$(10)" becomes a carriage return and line feed. When the file is
        ''' missing nothing is loaded and piraa1 stays 0.
        ''' </summary>
        Sub paramektyp()
            Dim ii, totektyp As Single
            Dim specs As String
            totektyp = 40.0#
            ReDim parekt(40)
            Dim mynum As Single
            mynum = 0
            ' A kindprinter of 0 is treated as 1, so the file read is then prins1.opt.
            If prgGlobals.kindprinter = 0 Then prgGlobals.kindprinter = 1
            specs = prgGlobals.sDirOpt & "prins" & Fnst(prgGlobals.kindprinter) & ".opt"
            ' Channel 8 is closed first so the FileOpen below can use it even if an earlier run
            ' left it open.
            FileClose(8)
            Dim cc As Single
            Dim ask1, ask2 As String
            Dim CharK As Short
            If IsFile(specs) Then
                FileOpen(8, specs, OpenMode.Input)
                ii = 0
                While Not EOF(8)
                    ii = ii + 1 : If ii > totektyp Then Exit While
                    parekt(ii) = LineInput(8) : Call dejikena(parekt(ii))
                    If ii = 14 Then resgrph = Val(parekt(ii))
                    cc = 0
                    Do
                        ask1 = "chr$(" & Fnst(cc) & ")" : ask2 = Chr(cc) : Call Replacement(parekt(ii), ask1, ask2)
                        cc = cc + 1
                    Loop While cc <= 13
                    If ii = 13 And Len(parekt(13)) = 3 And prgGlobals.kindprinter < 3 Then
                        prgGlobals.pins = 8
                        If Mid(parekt(13), 1, 2) = Chr(27) & "*" Then
                            If prgGlobals.DotCom <= 0 Or prgGlobals.DotCom > 3 Or prgGlobals.kindprinter = 2 Then prgGlobals.DotCom = 1
                            If prgGlobals.DotCom = 1 Then
                                mynum = 60
                                prgGlobals.pins = 8
                                CharK = 0
                            ElseIf prgGlobals.DotCom = 2 Then
                                mynum = 180
                                prgGlobals.pins = 24
                                CharK = 39
                            ElseIf prgGlobals.DotCom = 3 Then
                                mynum = 360
                                prgGlobals.pins = 48
                                CharK = 73
                            End If
                            parekt(13) = Chr(27) & "*" & Chr(CharK)
                        End If
                    End If
                End While
                If mynum <> 0 Then resgrph = mynum
                FileClose(8)
                ask1 = Nothing : ask2 = Nothing
                specs = Nothing
                piraa1 = 1
            End If
        End Sub

        ''' <summary>
        ''' Only 9 and 6 are recognised; any other value sends nothing. Output is skipped while
        ''' Ektyp is 0.
        ''' </summary>
        Public Sub setprlinespacing(ByRef linesinch As Single)
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If piraa1 = 0 Then paramektyp()
            If linesinch = 9 Then Call WriteToPrn(parekt(11))
            If linesinch = 6 Then Call WriteToPrn(parekt(12))
        End Sub
        ''' <summary>
        ''' With PrnByH 0 the text goes to file nPlt, Print adding no line end and an empty string
        ''' producing a bare line end. With PrnByH 1 the bytes go straight to the handle
        ''' OpenPrinter1 opened, and an empty string is sent as CR LF. In VB, "" and Nothing compare
        ''' equal here.
        ''' </summary>
        Public Sub WriteToPrn(ByRef h As String)
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If prgGlobals.PrnByH = 0 Then
                If h = Nothing Then
                    FileSystem.PrintLine(nPlt)
                Else
                    Print(nPlt, h)
                End If
            Else
                Dim st As String
                Dim Need As Short, wrote As Short
                Dim ln As Single
                If h = Nothing Then
                    st = Chr(13) & Chr(10)
                    ln = Len(st)
                    Need = Fni(ln)
                    wrote = Need
                    asmwritefFromString(prgGlobals.PRNHandle, st, Need)
                Else
                    ln = Len(h)
                    Need = Fni(ln)
                    wrote = Need
                    asmwritefFromString(prgGlobals.PRNHandle, h, Need)
                End If
                If wrote <> Need Then
                    ' firstlatos makes only the first failure of a run beep; clearing Ektyp stops
                    ' every later writer, which all test Ektyp, and StartPlot later turns
                    ' firstlatos = 1 into error code 2.
                    If prgGlobals.firstlatos = 0 Then
                        prgGlobals.firstlatos = 1
                        Beep()
                    End If
                    prgGlobals.Ektyp = 0
                End If
                st = Nothing
            End If
        End Sub
        Public Sub printernextpage()
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If piraa1 = 0 Then paramektyp()
            WriteToPrn(parekt(10))
        End Sub
        ''' <summary>
        ''' Returns at once for an empty string. pins defaults to 8, so bsal, the bytes per print
        ''' column, is 1, 3 or 6 for 8, 24 or 48 pins, and the second block runs only when bsal
        ''' isn't 1.
        ''' </summary>
        Public Sub StringMirror(ByRef kh As String)
            Dim ssegi As Short, soffi As Short, osegi As Short, orise As Short, bsal As Short, eh As Short
            Dim h() As Short
            Dim st As String
            If kh = Nothing Then Exit Sub
            If prgGlobals.pins = 0 Then prgGlobals.pins = 8
            Call frmemory()
            bsal = prgGlobals.pins / 8
            eh = Len(kh)
            ReDim h(eh / 2)
            Call SegofDynar(VarPtr(h, 0), osegi, orise)
            Call SegOffStr(kh, ssegi, soffi)
            Call MoveBytes(eh, ssegi, soffi, osegi, orise, 0)
            Call MoveBytes(eh, osegi, orise, ssegi, soffi, 0)
            h = Nothing
            Call frmemory()
            If bsal <> 1 Then
                Call SegOffStr(kh, ssegi, soffi)
                st = New String(Chr(0), bsal)
                Call SegOffStr(st, osegi, orise)
                st = Nothing
                Call frmemory()
            End If
        End Sub
        Sub DotMatrixPrint(ByRef tmam() As Short, ByRef lines As Single, ByRef lx As Short)
            Dim txt1 As String
            On Error GoTo greshka
            txt1 = inkey()
            If txt1 = Chr(27) Then
                prgGlobals.Ektyp = 0
                prgGlobals.errmsg = -1
            End If
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If piraa1 = 0 Then paramektyp()
            Dim vnum, v2num As Single
            ' v2num is the data byte count of the band, rows times bytes per row.
            vnum = Fni(lines)
            v2num = lines * Fnr(lx)
            Dim maxi, v3 As Single
            maxi = UBound(tmam) : v3 = maxi : Call frmemory()
            Dim offi, segi As Short
            Dim tmam1() As Short
            ReDim tmam1(v3)
            Call SegofDynar(VarPtr(tmam, 0), segi, offi)
            Dim hasn1, hasn2 As Short
            hasn1 = 0
            hasn2 = 1
            Dim hv As Short
            hv = Fni(v2num)
            ' When HasValue leaves hasn1 at anything but -1, only a line end is sent and the
            ' band's data is skipped.
            Call HasValue(hasn2, hv, segi, offi, hasn1)
            Dim lst As String
            If hasn1 <> -1 Then
                lst = Nothing
                Call WriteToPrn(lst)
                Exit Sub
            End If
            Dim orise1, osegi1 As Short
            Call SegofDynar(VarPtr(tmam1, 0), osegi1, orise1)
            Dim spaces As String
            spaces = Space(v2num)
            Dim LnSps As Single
            LnSps = Len(spaces)
            If prgGlobals.pins = 0 Then prgGlobals.pins = 8
            Dim isk As String
            If LnSps <> 0 Then
                Dim ssegi, soffi As Short
                Call segofSth(ssegi, soffi, spaces)
                Dim bt1 As Short
                bt1 = Fni(LnSps)
                Call SegofDynar(VarPtr(tmam, 0), osegi1, orise1)
                Call MoveBytes(bt1, osegi1, orise1, ssegi, soffi, 0)
                tmam1 = Nothing
                Call frmemory()
                Call StringMirror(spaces)
                isk = parekt(13)
                Dim ktot1 As Single
                ' The column count is the byte count scaled by 8/pins; with 8 pins and 500 bytes
                ' it is 500, sent as low byte 500 mod 256 = 244 and high byte Int(500/256) = 1.
                ktot1 = LnSps * (8.0# / prgGlobals.pins)
                Dim TheMaxByte As Single : TheMaxByte = 256
                Dim nivrq, nivrq2 As Short
                Dim inxort As Single
                nivrq = FnModulo(ktot1, TheMaxByte) : nivrq2 = Int(ktot1 / TheMaxByte)
                If prgGlobals.ComOn = 0 Then
                    Dim comst As String
                    comst = isk & Chr(nivrq) & Chr(nivrq2)
                    Call WriteToPrn(comst)
                    comst = Nothing
                    ' Each byte 26 in the data is sent as 25.
                    inxort = InStr(spaces, Chr(26))
                    If inxort <> 0 Then
                        Call Replacement(spaces, Chr(26), Chr(25))
                    End If
                    Call WriteToPrn(spaces)
                    lst = Nothing
                    Call WriteToPrn(lst)
                Else
                    ' With ComOn set the prefix, count and data go to nPlt in a single PrintLine
                    ' instead of through WriteToPrn.
                    FileSystem.PrintLine(nPlt, isk & Chr(nivrq) & Chr(nivrq2) & spaces)
                End If
                If prgGlobals.Ektyp = 0 Then
                End If
            Else
                tmam1 = Nothing
            End If
            isk = Nothing : spaces = Nothing
            Call frmemory()
            Exit Sub
' Any runtime error beeps once per run, clears Ektyp so later output is skipped, and resumes at
' the next statement.
greshka:
            If prgGlobals.firstlatos = 0 Then
                prgGlobals.firstlatos = 1 : Beep()
            End If
            prgGlobals.Ektyp = 0
            Resume Next
        End Sub
        Sub laserprintergraph(ByRef tmam() As Short, ByRef lines As Single, ByRef lx As Short)
            Dim txt1 As String
            Dim lx2 As String
            On Error GoTo greshka
            txt1 = inkey()
            If txt1 = Chr(27) Then
                prgGlobals.Ektyp = 0
                prgGlobals.errmsg = -1
            End If
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If piraa1 = 0 Then paramektyp()
            Dim st0 As String
            If lx = 0 Or lines = 0 Then st0 = Nothing : Call WriteToPrn(st0) : Exit Sub
            Dim ston As String
            Dim resol1 As Single
            ' The resolution comes from getgraphicsres unless nowprresl holds a non-zero value.
            If nowprresl = 0 Then Call getgraphicsres(resol1) Else resol1 = nowprresl
            Dim ask1 As String
            Dim ask2, stop2 As String
            Dim inx As Single
            ask1 = "?" : ask2 = Fnst(resol1) : ston = parekt(13) : Call Replacement(ston, ask1, ask2)
            stop2 = parekt(15) : ask1 = "?"
            inx = InStr(stop2, ask1) : If inx = 0 Then GoTo greshka8
            Call WriteToPrn(ston)
            Call WriteToPrn(parekt(16))
            Dim no0 As Single
            no0 = Fnr(lx) : ask2 = Fnst(no0) : Call Replacement(stop2, ask1, ask2)
            Dim ii As Single
            For ii = 1 To lines
                txt1 = inkey()
                If txt1 = Chr(27) Then prgGlobals.Ektyp = 0 : prgGlobals.errmsg = -1 : GoTo greshka8
                Dim startfrom As Single
                ' Rows are stored back to back in tmam, so row ii begins at byte (ii - 1) * lx +
                ' 1; with lx 100, row 3 starts at byte 201.
                startfrom = ((ii - 1) * no0) + 1
                Call ApoArrString(tmam, startfrom, no0, lx2)
                Dim inx1 As Single
                inx1 = InStr(lx2, Chr(26))
                If inx1 <> 0 Then
                    ' As in DotMatrixPrint, bytes of value 26 are sent as 25.
                    ask1 = Chr(26) : ask2 = Chr(25)
                    Call Replacement(lx2, ask1, ask2)
                End If
                Call WriteToPrn(stop2)
                Call WriteToPrn(lx2)
                If prgGlobals.Ektyp = 0 Then GoTo greshka8
                lx2 = Nothing
            Next
            Call WriteToPrn(parekt(17))
greshka8:
            ask1 = Nothing : ask2 = Nothing : stop2 = Nothing
            lx2 = Nothing : ston = Nothing : Call frmemory()
            Exit Sub
greshka:
            If prgGlobals.firstlatos = 0 Then
                prgGlobals.firstlatos = 1 : Beep()
            End If
            prgGlobals.Ektyp = 0
            Resume Next
        End Sub
        ''' <summary>
        ''' Reads the first line of myprn.opt from the optpoli folder under the directory named in
        ''' poli.bat; Myprn stays empty when poli.bat yields no drive or directory or the file is
        ''' absent (FnExist not 0).
        ''' </summary>
        Public Sub GiveMeMyPrn(ByRef Myprn As String)
            Myprn = Nothing
            Dim mydrv, mydrct As String
            Call SearchExistPoli(mydrv, mydrct)
            Dim mast2 As String
            If mydrv <> Nothing And mydrct <> Nothing Then
                mast2 = mydrv + ":\" & mydrct & "\optpoli\" & "myprn.opt"
                If FnExist(mast2) = 0 Then
                    Dim iii As Short
                    iii = 5
                    FileOpen(iii, mast2, OpenMode.Input)
                    Myprn = LineInput(iii)
                    FileClose(iii)
                    Call dejikena(Myprn)
                End If
            End If
            mast2 = Nothing
            mydrv = Nothing : mydrct = Nothing
        End Sub
        ''' <summary>
        ''' Opens the output for the current job. Ektyp 1 means a printer: with ComOn 0 it opens
        ''' Myprn, an LPT port or PRN through a handle and sets PrnByH 1; otherwise a COM port
        ''' through FileOpen. Ektyp 2 with kinkEktyp 2 means a plot file. Any error beeps once,
        ''' clears Ektyp and resumes, so callers must test Ektyp afterwards.
        ''' </summary>
        Public Sub OpenPrinter1()
            Dim mydrv, mydrct As String
            On Error GoTo greshka8
            ' The plot's own file number, free in the program that runs it (the engine keeps its files open).
            If nPlt <> 0 Then FileClose(nPlt)
            nPlt = FreeFile() : prgGlobals.PrnByH = 0
            Dim vx As Short, pr As Single
            If prgGlobals.Ektyp = 1 Then
                pr = prgGlobals.LptNb
                If prgGlobals.ComOn = 0 Then
                    ' A printer name from myprn.opt takes precedence over the port number.
                    If prgGlobals.Myprn <> Nothing Then prgGlobals.LptNb = 0
                    If prgGlobals.LptNb <> 0 Then
                        Dim vx1 As Short : vx1 = prgGlobals.LptNb - 1
                        If (vx And 32) <> 0 Then '   Printer not on line
                            If prgGlobals.firstlatos = 0 Then
                                prgGlobals.firstlatos = 1 : Beep() : Beep()
                            End If
                            prgGlobals.Ektyp = 0
                            Exit Sub
                        ElseIf (vx And 8) <> 0 Then   ' Printer error
                            If prgGlobals.firstlatos = 0 Then
                                prgGlobals.firstlatos = 1 : Beep() : Beep()
                            End If
                            prgGlobals.Ektyp = 0 : Exit Sub
                        End If
                        ' The device is then the port named by number, e.g. LptNb 2 gives "LPT2".
                        prgGlobals.Myprn = "LPT" & Fnst(prgGlobals.LptNb)
                    ElseIf prgGlobals.Myprn = Nothing Then
                        prgGlobals.Myprn = "PRN"
                    End If
                    Dim inithandle As Single : inithandle = 0
                    Dim current_PRNHandle As Short
                    Dim opmode As Single : opmode = 1
                    Dim recread As Single : recread = 0 ' no real use
                    ' The handle is stored in PRNHandle, and PrnByH 1 switches WriteToPrn from
                    ' file nPlt to this handle.
                    Call Openf(inithandle, opmode, prgGlobals.Myprn, prgGlobals.PRNHandle, current_PRNHandle, recread, False)
                    prgGlobals.PrnByH = 1
                Else
                    ' Port 0 becomes port 1. The mode string has the form
                    ' port:speed,parity,databits,stopbits, e.g. "2:9600,N,8,1", with the CS/DS
                    ' values appended only when LaserPrinter is 0.
                    If pr = 0 Then pr = 1
                    Dim komm As String
                    If prgGlobals.LaserPrinter = 0 Then
                        komm = Fnst(pr) & ":" & Fnst(prgGlobals.ComSpeed) & "," & prgGlobals.ComParity & "," & Fnsti(prgGlobals.ComDataB) & "," & Fnst(prgGlobals.ComStopB) & ",CS65535,DS65535"
                    Else
                        komm = Fnst(pr) & ":" & Fnst(prgGlobals.ComSpeed) & "," & prgGlobals.ComParity & "," & Fnsti(prgGlobals.ComDataB) & "," & Fnst(prgGlobals.ComStopB)
                    End If
                    FileOpen(nPlt, "COM" & komm, OpenMode.Output)
                    komm = Nothing
                End If
            ElseIf prgGlobals.Ektyp = 2 Then
                ' The extension is PLT for PLTF 1, APL for PLTF 4 and PIC for every other value;
                ' PLTF 4 also restarts the APL record counter at 0.
                If prgGlobals.kinkEktyp = 2 Then
                    Dim askl1 As String
                    If prgGlobals.PLTF = 1 Then
                        askl1 = "PLT"
                    Else
                        askl1 = "PIC"
                    End If
                    If prgGlobals.PLTF = 4 Then askl1 = "APL" : prgGlobals.recApl = 0
                    Dim fileou1 As String
                    Call MakeExtention(fileou1, askl1)
                    If sPlotFile <> Nothing Then fileou1 = sPlotFile
                    ' With sDirOpt set to GARTELIO\, the full APL path is also written to
                    ' lastw_pl.opt in the directory named in poli.bat.
                    If prgGlobals.PLTF = 4 And (prgGlobals.sDirOpt = "GARTELIO\" Or prgGlobals.sDirOpt = "gartelio\") Then
                        Dim drs As String
                        Call driv(drs)
                        ' The drive text gets a backslash so that the line written below joins it
                        ' to the output name.
                        If drs <> Nothing Then drs = drs & "\"
                        Call SearchExistPoli(mydrv, mydrct)
                        If mydrv <> Nothing And mydrct <> Nothing Then
                            FileOpen(nPlt, mydrv & ":\" & mydrct & "\lastw_pl.opt", OpenMode.Output)
                            FileSystem.PrintLine(nPlt, drs & fileou1)
                            FileClose(nPlt)
                            mydrv = Nothing : mydrct = Nothing
                        End If
                    End If
                    ' PLTF 1 writes text lines. The binary outputs delete the file first, since
                    ' Binary mode does not truncate an existing file and old bytes would otherwise
                    ' remain past the new end.
                    If prgGlobals.PLTF = 1 Then
                        FileOpen(nPlt, fileou1, OpenMode.Output)
                    ElseIf prgGlobals.PLTF = 4 Then
                        DeleteFile(fileou1)
                        FileOpen(nPlt, fileou1, OpenMode.Binary)
                        ' APL output uses 20-byte records, matching the 16 bytes of four Mks
                        ' values plus two Mki values that Printline packs.
                        prgGlobals.vByte = New String(Chr(0), 20)
                    Else
                        DeleteFile(fileou1)
                        ' The byte-stream output writes one byte at a time through SetBytes, so
                        ' its position counter recb must start at 0 here.
                        prgGlobals.recb = 0
                        FileOpen(nPlt, fileou1, OpenMode.Binary)
                        prgGlobals.vByte = New String(Chr(0), 1)
                    End If
                    fileou1 = Nothing
                End If
            End If
            Exit Sub
greshka8:
            If prgGlobals.firstlatos = 0 Then
                prgGlobals.firstlatos = 1
                Beep()
            End If
            prgGlobals.Ektyp = 0
            Resume Next
        End Sub
        ''' <summary>
        ''' For HP-GL outputs the extra lines and a final "IN;" are written before closing. The
        ''' handle or file nPlt is closed, Ektyp is cleared, and loaded printer settings are dropped
        ''' so the next job reads its own printer file.
        ''' </summary>
        Public Sub ClosePrinter()
            Dim ss As Short
            If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                Dim i1 As Integer
                For i1 = 1 To MaxAdditionalPltLines
                    FileSystem.PrintLine(nPlt, AdditionalPltLines(i1))
                Next
                FileSystem.PrintLine(nPlt, "IN;")
            End If
            If prgGlobals.PrnByH = 1 Then
                Closef(prgGlobals.PRNHandle, ss) : prgGlobals.PrnByH = 0
            Else
                FileClose(nPlt) : nPlt = 0
            End If
            prgGlobals.Ektyp = 0
            If piraa1 = 1 Then
                parekt = Nothing
                piraa1 = 0
                resgrph = 0
            End If
        End Sub
        ''' <summary>
        ''' Writes each character of h as one byte at the next position of the binary file; recb
        ''' counts bytes written, so with recb 10 a three-character h lands at bytes 11, 12 and 13.
        ''' </summary>
        Public Sub SetBytes(ByRef h As String)
            Dim i As Short
            For i = 1 To Len(h)
                prgGlobals.recb = prgGlobals.recb + 1
                prgGlobals.vByte = Mid(h, i, 1)
                FilePut(nPlt, prgGlobals.vByte, CLng((prgGlobals.recb - 1) * 1 + 1))
            Next
        End Sub
        ''' <summary>
        ''' Formats the integer as trimmed text for HP-GL coordinates, with 0 handled directly as
        ''' "0".
        ''' </summary>
        Public Function Fnstl(ByRef l As Integer) As String
            If l = 0 Then
                Fnstl = "0"
            Else
                Fnstl = Trim(VB6.Format(l))
            End If
        End Function
        ''' <summary>
        ''' Writes one segment. For PLTF 1 and 3 it builds HP-GL: the first segment of a plot is PA
        ''' start, PD, PA end; a segment starting where the last ended adds only PA end; one ending
        ''' there is reversed and drawn from the shared point; any other lifts the pen with PU
        ''' first. PLTF 2 writes ten bytes: code 160, start x and y, code 162, end x and y.
        ''' </summary>
        Public Sub PlotterLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef Lxrv As Short)
            Dim st As String
            Dim txt1 As String
            On Error GoTo greshka10
            txt1 = inkey()
            If txt1 = Chr(27) Then
                prgGlobals.Ektyp = 0
                prgGlobals.errmsg = -1
            End If
            If prgGlobals.Ektyp = 0 Then Exit Sub
            If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                If ysold = 0 Then
                    st = "PA" & Fnstl(x1) & "," & Fnstl(y1) & ";" & "PD;" & "PA" & Fnstl(x2) & "," & Fnstl(y2) & ";"
                    ysold = 1
                Else
                    ' Example: after a segment ending at (100,200), the segment
                    ' (100,200)-(300,200) becomes just "PA300,200;", drawn with the pen still
                    ' down.
                    If x1 = oldx2 And y1 = oldy2 Then
                        st = "PA" & Fnstl(x2) & "," & Fnstl(y2) & ";"
                    ElseIf x2 = oldx2 And y2 = oldy2 Then
                        ' Swap works on the ByRef parameters, so the caller's end points come back
                        ' exchanged.
                        Swap(x1, x2)
                        Swap(y1, y2)
                        st = "PA" & Fnstl(x2) & "," & Fnstl(y2) & ";"
                    Else
                        st = "PU;" & "PA" & Fnstl(x1) & "," & Fnstl(y1) & ";" & "PD;" & "PA" & Fnstl(x2) & "," & Fnstl(y2) & ";"
                    End If
                End If
                ' The end point is remembered before printing so the next call can chain from it.
                oldx2 = x2 : oldy2 = y2
                FileSystem.PrintLine(nPlt, st)
            ElseIf prgGlobals.PLTF = 2 Then
                st = Chr(160) & fnHexMkl(x1) & fnHexMkl(y1) & Chr(162) & fnHexMkl(x2) & fnHexMkl(y2)
                SetBytes(st)
            End If
            Exit Sub
greshka10:
            If prgGlobals.firstlatos = 0 Then
                prgGlobals.firstlatos = 1
                Beep()
            End If
            prgGlobals.Ektyp = 0
            Resume Next
        End Sub
        ''' <summary>
        ''' Maps world coordinates to integer device coordinates: x = (ax - minx) * SyntX * horind +
        ''' minscrx, y = (ay - miny) * SyntY. For raster output that is not BMP 1, y is flipped to
        ''' minscry - y so it grows downward; with minx 10, SyntX 2, horind 1, minscrx 0 and ax 15,
        ''' x is 10.
        ''' </summary>
        Public Sub PointXY(ByRef ax1 As Single, ByRef ay1 As Single, ByRef xx1 As Integer, ByRef yy1 As Integer)
            Dim x1, y1 As Single
            x1 = ax1 : y1 = ay1
            x1 = x1 - prgGlobals.minx : x1 = x1 * prgGlobals.SyntX : x1 = x1 * prgGlobals.horind : x1 = x1 + prgGlobals.minscrx
            y1 = y1 - prgGlobals.miny : y1 = y1 * prgGlobals.SyntY
            If prgGlobals.PLTF = 0 And prgGlobals.BMP <> 1 Then y1 = prgGlobals.minscry - y1
            xx1 = x1 : yy1 = y1
        End Sub
        ''' <summary>
        ''' Same mapping as PointXY but kept in Single and without the y flip; used for HP-GL and
        ''' APL coordinates.
        ''' </summary>
        Public Sub GPointXY(ByRef x1 As Single, ByRef y1 As Single, ByRef kx1 As Single, ByRef ky1 As Single)
            kx1 = x1 : ky1 = y1
            kx1 = kx1 - prgGlobals.minx
            kx1 = kx1 * prgGlobals.SyntX
            kx1 = kx1 * prgGlobals.horind
            kx1 = kx1 + prgGlobals.minscrx
            ky1 = ky1 - prgGlobals.miny
            ky1 = ky1 * prgGlobals.SyntY
        End Sub
        ''' <summary>
        ''' Lines reach an output only when PLTF is non-zero; with PLTF 0 the call does nothing.
        ''' </summary>
        Public Sub MakeLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef Lxrv As Short)
            If prgGlobals.PLTF <> 0 Then
                Call PlotterLine(x1, y1, x2, y2, Lxrv)
            End If
        End Sub
        Public Sub Equal4Single(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single)
            x1 = sx1 : y1 = sy1 : x2 = sx2 : y2 = sy2
        End Sub
        ''' <summary>
        ''' Draws one world-space segment. HP-GL outputs map to plotter units first and clip against
        ''' Gminx..Gmaxy; other outputs except APL clip in world units against minx..maxy; APL skips
        ''' clipping and writes one record. Points (equal ends) become a dot, an X or a plus; longer
        ''' lines with a loaded style are cut into dash pieces, each drawn by a recursive call with
        ''' style 0.
        ''' </summary>
        Sub Printline(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef Lxrv As Short, ByRef paxos As Short, ByRef DrawStyle As Short)
            Dim x1, y1, x2, y2 As Single
            Dim NewDr As Short
            Dim OkPrint As Short, OkPrnInter As Short
            Dim sx1inter, sy1inter, sx2inter, sy2inter As Single
            Dim X1inter, Y1inter, X2inter, Y2inter As Integer
            x1 = sx1 : y1 = sy1 : x2 = sx2 : y2 = sy2
            NewDr = 0 : OkPrint = 0
            If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                Call GPointXY(x1, y1, sx1inter, sy1inter)
                Call GPointXY(x2, y2, sx2inter, sy2inter)
                ' NewDr and OkPrint are 0, so the clipper returns 1 (inside or clipped) or 2
                ' (wholly outside).
                Call psalidisiline(NewDr, OkPrint, prgGlobals.Gminx, prgGlobals.Gminy, prgGlobals.Gmaxx, prgGlobals.Gmaxy, sx1inter, sy1inter, sx2inter, sy2inter, OkPrnInter)
                If OkPrnInter <> 2 Then
                    X1inter = sx1inter : Y1inter = sy1inter : X2inter = sx2inter : Y2inter = sy2inter
                Else
                    ' HP-GL lines judged wholly outside are not dropped: OkPrnInter becomes 1 in
                    ' both branches, and only a styled point skips copying the clipped
                    ' coordinates.
                    If DrawStyle <> 0 And sx1 = sx2 And sy1 = sy2 Then
                        OkPrnInter = 1
                    Else
                        OkPrnInter = 1
                        X1inter = sx1inter : Y1inter = sy1inter : X2inter = sx2inter : Y2inter = sy2inter
                    End If
                End If
            ElseIf prgGlobals.PLTF <> 4 Then
                Call psalidisiline(NewDr, OkPrint, prgGlobals.minx, prgGlobals.miny, prgGlobals.maxx, prgGlobals.maxy, x1, y1, x2, y2, OkPrnInter)
            Else
                OkPrnInter = 0
            End If
            If OkPrnInter <> 2 Then
                If prgGlobals.PLTF = 4 Then
                    ' Each segment is one 20-byte record at (recApl - 1) * 20 + 1, so the third
                    ' record starts at byte 41. MBF_Format is switched off for the Mks calls and
                    ' restored afterwards so the setting stays as the caller had it.
                    prgGlobals.recApl = prgGlobals.recApl + 1
                    Dim Temp1 As Boolean
                    Temp1 = MBF_Format : MBF_Format = False
                    Dim p1, q1, p2, q2 As Single
                    Call GPointXY(x1, y1, p1, q1)
                    Call GPointXY(x2, y2, p2, q2)
                    Dim stori As String
                    stori = Mks(p1) & Mks(q1) & Mks(p2) & Mks(q2) & Mki(Lxrv) & Mki(paxos)
                    MBF_Format = Temp1
                    prgGlobals.vByte = LSet(stori, Len(prgGlobals.vByte))
                    FilePut(nPlt, prgGlobals.vByte, (prgGlobals.recApl - 1) * Len(prgGlobals.vByte) + 1)
                ElseIf prgGlobals.PLTF <> 1 And prgGlobals.PLTF <> 3 Then
                    ' For raster and byte-stream output the clipped world points are mapped to
                    ' device units here; HP-GL points were mapped before clipping.
                    Call PointXY(x1, y1, X1inter, Y1inter)
                    Call PointXY(x2, y2, X2inter, Y2inter)
                End If
                ' Line styles are loaded once on first need; maxStyle stays 0 if the file holds no
                ' styles.
                If maxStyle = 0 Then Call GetLtype()
                If sx1 = sx2 And sy1 = sy2 Then
                    ' Point style 0 is a dot, 1 an X and 2 a plus; any value above 2 is drawn as
                    ' 1.
                    If DrawStyle > 2 Then DrawStyle = 1
                    If DrawStyle = 0 Then
                        Call MakeLine(X1inter, Y1inter, X2inter, Y2inter, Lxrv)
                        Dim xx, yy, xx2, yy2 As Short, tropic As Short, riz As Single
                        ' Thick dots on raster output are drawn as nested boxes, each one device
                        ' unit larger on every side and clamped to the device window; the first
                        ' pass only clamps.
                        If paxos > 1 And prgGlobals.PLTF <> 1 And prgGlobals.PLTF <> 3 And prgGlobals.PLTF <> 4 Then
                            xx = X1inter : yy = Y1inter : xx2 = X2inter : yy2 = Y2inter
                            For tropic = 1 To paxos
                                Call CheckRangePoints(xx, yy, xx2, yy2, prgGlobals.xminv, prgGlobals.yminv, prgGlobals.xmaxv, prgGlobals.ymaxv)
                                If tropic > 1 Then riz = Lxrv : graphlinebox(xx, yy, xx2, yy2, riz)
                                xx = xx - 1 : yy = yy - 1 : xx2 = xx2 + 1 : yy2 = yy2 + 1
                            Next
                        End If
                    ElseIf DrawStyle = 1 Then
                        Dim ang1, ang2 As Single
                        Dim x1new, y0, x2new, y2new As Single
                        Dim OldDrStl As Short
                        ' Two arms of length PointW through the point at 45/225 and 135/-45
                        ' degrees form an X; PolS draws each arm through ShowL.
                        ang1 = 45.0# : ang2 = 225.0# : PolS(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, sx1, sy1, sx2, sy2, ang1, ang2)
                        ang1 = 135.0# : ang2 = -45.0# : PolS(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, sx1, sy1, sx2, sy2, ang1, ang2)
                    ElseIf DrawStyle = 2 Then
                        Dim ang1, ang2 As Single
                        Dim x1new, y0, x2new, y2new As Single
                        Dim OldDrStl As Short
                        ' The arms at 90/-90 and 0/180 degrees form a plus.
                        ang1 = 90.0# : ang2 = -90.0# : PolS(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, sx1, sy1, sx2, sy2, ang1, ang2)
                        ang1 = 0.0# : ang2 = 180.0# : PolS(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, sx1, sy1, sx2, sy2, ang1, ang2)
                    End If
                Else
                    ' Style numbers above maxStyle fall back to style 1.
                    If DrawStyle > 0 And maxStyle > 0 Then
                        If DrawStyle > maxStyle Then DrawStyle = 1
                        Dim maxdr As Single
                        Call Distance(sx1, sy1, sx2, sy2, maxdr)
                        ' A line shorter than one pattern period, scaled by LtypeScl, or a style
                        ' whose period is 0, is drawn plain through NearShowLine.
                        If maxdr < LLn(DrawStyle) * prgGlobals.LtypeScl Or LLn(DrawStyle) = 0 Then
                            Call NearShowLine(paxos, DrawStyle, sx1, sy1, sx2, sy2, X1inter, Y1inter, X2inter, Y2inter, Lxrv)
                            Exit Sub
                        End If
                        Dim dd1, ang, dd As Single
                        ' dd1 is the number of whole periods and dd half the leftover, drawn solid
                        ' at each end. For length 10, period 3 and scale 1: dd1 = 3, dd = (10 - 9)
                        ' / 2 = 0.5, and the loop of 3 + 2 = 5 steps draws 0.5, three periods,
                        ' then 0.5, covering exactly 10.
                        dd1 = Int(maxdr / (LLn(DrawStyle) * prgGlobals.LtypeScl))
                        dd = (maxdr - dd1 * LLn(DrawStyle) * prgGlobals.LtypeScl) / 2
                        ' Direction from the start point toward the end point, used by putTmhma to
                        ' step along the line.
                        Call FindRealAngle(sx2, sy2, sx1, sy1, ang)
                        Dim usa As Short
                        dd1 = dd1 + 2
                        Dim OldDrStl As Short
                        Dim x1new, y0, x2new, y2new As Single
                        ' The piece start begins at the segment start; putTmhma moves it forward
                        ' after each piece.
                        Call Equal4Single(x1new, y0, x2new, y2new, sx1, sy1, sx2, sy2)
                        Dim cc, dtc As Single
                        For cc = 1 To dd1
                            If cc = 1 Or cc = dd1 Then
                                dtc = dd : Call putTmhma(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, ang, dtc)
                            Else
                                For usa = 1 To Ltype(DrawStyle)
                                    dtc = LtypNum(DrawStyle, usa) * prgGlobals.LtypeScl
                                    Call putTmhma(OldDrStl, DrawStyle, x1new, y0, x2new, y2new, Lxrv, paxos, ang, dtc)
                                Next
                            End If
                        Next
                    Else
                        Call NearShowLine(paxos, DrawStyle, sx1, sy1, sx2, sy2, X1inter, Y1inter, X2inter, Y2inter, Lxrv)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets one arm's ends at distance PointW from (sx1,sy1) along angles thetaF1 and thetaF2,
        ''' then draws it through ShowL.
        ''' </summary>
        Private Sub PolS(ByRef olddr As Short, ByRef DrawStyle As Short, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef Lxrv As Short, ByRef paxos As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef thetaF1 As Single, ByRef thetaF2 As Single)
            xa2 = sx1 + FnCos(thetaF1) * prgGlobals.PointW
            ya2 = sy1 + FnSin(thetaF1) * prgGlobals.PointW
            xa1 = sx1 + FnCos(thetaF2) * prgGlobals.PointW
            ya1 = sy1 + FnSin(thetaF2) * prgGlobals.PointW
            Call ShowL(olddr, DrawStyle, xa1, ya1, xa2, ya2, Lxrv, paxos)
        End Sub
        ''' <summary>
        ''' DrawStyle is ByRef and shared with the caller's loop, so it is saved in olddr, set to 0
        ''' for the recursive plain draw, and restored; without the restore the remaining pieces
        ''' would lose their style.
        ''' </summary>
        Private Sub ShowL(ByRef olddr As Short, ByRef DrawStyle As Short, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef Lxrv As Short, ByRef paxos As Short)
            olddr = DrawStyle : DrawStyle = 0
            Call Printline(xa1, ya1, xa2, ya2, Lxrv, paxos, DrawStyle)
            DrawStyle = olddr
        End Sub
        ''' <summary>
        ''' Ends the piece |dd| along angle thetaF from (xa1,ya1); a negative dd is a gap and is
        ''' skipped. The start then moves to the piece end, so consecutive calls chain along the
        ''' line.
        ''' </summary>
        Private Sub putTmhma(ByRef olddr As Short, ByRef DrawStyle As Short, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef Lxrv As Short, ByRef paxos As Short, ByRef thetaF As Single, ByRef dd As Single)
            xa2 = xa1 + FnCos(thetaF) * Math.Abs(dd)
            ya2 = ya1 + FnSin(thetaF) * Math.Abs(dd)
            If dd >= 0 Then Call ShowL(olddr, DrawStyle, xa1, ya1, xa2, ya2, Lxrv, paxos)
            xa1 = xa2 : ya1 = ya2
        End Sub
        ''' <summary>
        ''' Cohen-Sutherland outcode of a point: bit 1 left of mnx, 4 right of mxx, 2 below mny, 8
        ''' above mxy; 0 means inside.
        ''' </summary>
        Public Sub psacodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef X As Single, ByRef Y As Single)
            c = 0
            If X < mnx Then c = (c Or 1) Else If X > mxx Then c = (c Or 4)
            If Y < mny Then c = (c Or 2) Else If Y > mxy Then c = (c Or 8)
        End Sub
        ''' <summary>
        ''' Moves point 1 onto the first boundary its outcode violates, checked in the order 1, 2,
        ''' 4, 8, using the line through both points. For (-5,0)-(5,10) with mnx 0: x = 10, y = 10,
        ''' so ry1 = 0 + 10 * 5 / 10 = 5 and rx1 = 0.
        ''' </summary>
        Public Sub psamake(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef rx1 As Single, ByRef ry1 As Single, ByRef rx2 As Single, ByRef ry2 As Single)
            If c <> 0 Then
                Dim x, y As Single
                x = rx2 - rx1
                y = ry2 - ry1
                If (c And 1) <> 0 Then
                    If x <> 0 Then ry1 = ry1 + y * (mnx - rx1) / x : rx1 = mnx : Exit Sub
                ElseIf (c And 2) <> 0 Then
                    If y <> 0 Then rx1 = rx1 + x * (mny - ry1) / y : ry1 = mny : Exit Sub
                ElseIf (c And 4) <> 0 Then
                    If x <> 0 Then ry1 = ry1 + y * (mxx - rx1) / x : rx1 = mxx : Exit Sub
                ElseIf (c And 8) <> 0 Then
                    If y <> 0 Then rx1 = rx1 + x * (mxy - ry1) / y : ry1 = mxy : Exit Sub
                End If
            End If
        End Sub
        ''' <summary>
        ''' Clips the segment in place and reports ok: 1 when it lies inside (possibly after
        ''' clipping), 2 when it is wholly outside. inwin = 1 turns any endpoint outside into 2;
        ''' nowsct non-zero returns 3 as soon as one end is inside. Each pass moves one outside end
        ''' onto the window until a verdict is reached.
        ''' </summary>
        Public Sub psalidisiline(ByRef nowsct As Short, ByRef inwin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ok As Short)
            Dim c1, c2 As Short
            ok = 0
            Do While ok = 0
                Call psacodes(mnx, mny, mxx, mxy, c1, x1, y1)
                Call psacodes(mnx, mny, mxx, mxy, c2, x2, y2)
                If inwin = 1 And (c1 <> 0 Or c2 <> 0) Then
                    ok = 2
                ElseIf (c1 = 0 Or c2 = 0) And nowsct <> 0 Then
                    ok = 3
                ElseIf (c1 Or c2) = 0 Then
                    ok = 1
                ElseIf (c1 And c2) <> 0 Then
                    ok = 2
                Else
                    Call psamake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
                    ' When end 1 is already inside, end 2 is clipped instead by swapping the
                    ' argument roles.
                    If c1 = 0 Then Call psamake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
                End If
            Loop
        End Sub
        ''' <summary>
        ''' Sets the world-to-device scale for outputs other than PLTF 1, 3 and 4, after ordering
        ''' the corners. PLTF 2 uses one scale, the smaller fit, and widens the world window to the
        ''' device shape; others scale each axis separately. A zero width or height gives scale 1.
        ''' </summary>
        Public Sub zoomrange(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single)
            If Not (prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Or prgGlobals.PLTF = 4) Then
                If zx1 <> zx2 And zy1 <> zy2 Then
                    Call SwapSingle(zx1, zy1, zx2, zy2)
                    Dim bb, cc As Single
                    bb = prgGlobals.scrwx : cc = prgGlobals.scrwy
                    If prgGlobals.PLTF = 2 Then
                        Dim dd1, dd2, dd As Single
                        ' Example: device 3200 by 2304 and a 100 by 100 world give fits 32 and
                        ' 23.04, so dd = 23.04; bb = 3200 / 2304 = 1.389 and cc = 1, widening the
                        ' world to about 138.9 by 100.
                        dd1 = bb / (zx2 - zx1) : dd2 = cc / (zy2 - zy1)
                        If dd1 < dd2 Then dd = dd1 Else dd = dd2
                        bb = bb / ((zx2 - zx1) * dd) : cc = cc / ((zy2 - zy1) * dd)
                        Dim Newzy2, Newzx2 As Single
                        Newzy2 = (zy2 - zy1) * cc : zy2 = zy1 + Newzy2
                        Newzx2 = (zx2 - zx1) * bb : zx2 = zx1 + Newzx2
                        Call SwapSingle(zx1, zy1, zx2, zy2)
                        prgGlobals.minx = zx1 : prgGlobals.miny = zy1 : prgGlobals.maxx = zx2 : prgGlobals.maxy = zy2
                        prgGlobals.SyntX = dd : prgGlobals.SyntY = dd
                    Else
                        prgGlobals.SyntX = bb / (zx2 - zx1)
                        prgGlobals.SyntY = cc / (zy2 - zy1)
                    End If
                Else
                    prgGlobals.SyntX = 1 : prgGlobals.SyntY = 1
                End If
            End If
        End Sub
        ''' <summary>
        ''' Orders the corners so xx1 &lt;= xx2 and yy1 &lt;= yy2, exchanging through Object
        ''' temporaries.
        ''' </summary>
        Public Sub SwapSingle(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single)
            Dim hh1, hh2 As Object
            If xx1 > xx2 Then hh1 = xx1 : hh2 = xx2 : Swap(hh1, hh2) : xx2 = hh2 : xx1 = hh1
            If yy1 > yy2 Then hh2 = yy1 : hh1 = yy2 : Swap(hh2, hh1) : yy2 = hh1 : yy1 = hh2
        End Sub
        ''' <summary>
        ''' Same ordering as SwapSingle for Short corners.
        ''' </summary>
        Public Sub SwapInteger(ByRef xx1 As Short, ByRef yy1 As Short, ByRef xx2 As Short, ByRef yy2 As Short)
            Dim hh1, hh2 As Object
            If xx1 > xx2 Then hh1 = xx1 : hh2 = xx2 : Swap(hh1, hh2) : xx2 = hh2 : xx1 = hh1
            If yy1 > yy2 Then hh2 = yy1 : hh1 = yy2 : Swap(hh2, hh1) : yy2 = hh1 : yy1 = hh2
        End Sub
        ''' <summary>
        ''' Returns the larger of x1 and x2 in bigx and the smaller in smallx.
        ''' </summary>
        Public Sub BigSmallInt(ByRef x1 As Short, ByRef x2 As Short, ByRef bigx As Short, ByRef smallx As Short)
            bigx = x1 : smallx = x2
            If x1 < x2 Then
                Dim hw1 As Object : hw1 = bigx : Dim hw2 As Object : hw2 = smallx : Swap(hw1, hw2) : smallx = hw2 : bigx = hw1
            End If
        End Sub
        ''' <summary>
        ''' Clamps (x0,y0) into the rectangle whose corners may come in any order; with corners
        ''' (10,0) and (0,5), the point (12,-3) becomes (10,0).
        ''' </summary>
        Public Sub IntInRange(ByRef x0 As Short, ByRef y0 As Short, ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short)
            Dim xsmall, xbig, ysmall, ybig As Short
            Call BigSmallInt(x1, x2, xbig, xsmall)
            Call BigSmallInt(y1, y2, ybig, ysmall)
            If x0 < xsmall Then x0 = xsmall
            If x0 > xbig Then x0 = xbig
            If y0 < ysmall Then y0 = ysmall
            If y0 > ybig Then y0 = ybig
        End Sub
        ''' <summary>
        ''' Derives the output name from prgGlobals.file by replacing its extension with PLext:
        ''' "data.rec" gives "data.PLT", a name without a dot gets ".PLT" appended, and an empty
        ''' name gives "temp.PLT".
        ''' </summary>
        Public Sub MakeExtention(ByRef fl As String, ByRef PLext As String)
            If prgGlobals.file = Nothing Then
                fl = "temp." & PLext
            Else
                Dim dit As Single
                dit = InStr(prgGlobals.file, ".")
                ' A dot in position 1, as in "..\x.rec", is skipped by searching again from
                ' position 3, which finds the dot at 5 and gives "..\x.PLT".
                If dit = 1 And Len(prgGlobals.file) > 2 Then dit = InStr(3, prgGlobals.file, ".")
                If dit <> 0 Then
                    fl = Mid(prgGlobals.file, 1, dit) & PLext
                Else
                    fl = prgGlobals.file & "." & PLext
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads one record of reclen bytes from the handle and slices it: kind in bytes 1-2, x1,
        ''' y1, x2, y2 as four bytes each from 3 to 18, then attribute, thickness and style as two
        ''' bytes each in 19-24, matching the 24-byte record StartPlot uses.
        ''' </summary>
        Sub GetRec(ByRef reclen As Single, ByRef dhandle As Short, ByRef kind As String, ByRef x1 As String, ByRef y1 As String, ByRef x2 As String, ByRef y2 As String, ByRef atr As String, ByRef pax As String, ByRef styl As String)
            Dim rename As Short
            rename = Fni(reclen)
            Dim stori As String
            stori = Space(reclen)
            asmreadfToString(dhandle, stori, rename)
            kind = Mid(stori, 1, 2) : x1 = Mid(stori, 3, 4) : y1 = Mid(stori, 7, 4) : x2 = Mid(stori, 11, 4) : y2 = Mid(stori, 15, 4)
            atr = Mid(stori, 19, 2) : pax = Mid(stori, 21, 2) : styl = Mid(stori, 23, 2)
            stori = Nothing : Call frmemory()
        End Sub

        ''' <summary>
        ''' Finds poli.bat in the first PATH entry, else in the root; when neither exists both
        ''' outputs stay empty. From the file the third value's first character becomes the drive
        ''' and a fourth value beginning "cd\" gives the directory, so "cd\tools" gives "tools".
        ''' With an empty PATH, poli.bat is opened from the current directory.
        ''' </summary>
        Sub SearchExistPoli(ByRef pdrv As String, ByRef pdrct As String)
            pdrv = Nothing : pdrct = Nothing
            Dim pth As String
            Dim pathre, fileb As String
            fileb = "poli.bat"
            pathre = Environ("PATH")
            Call dejikena(pathre)
            Dim hh As String
            If pathre <> Nothing Then
                If Right(pathre, 1) <> ";" Then pathre = pathre & ";"
                Dim xx As Single : xx = InStr(pathre, ";")
                If xx <> 0 Then
                    pth = Mid(pathre, 1, xx - 1)
                    If Right(pth, 1) <> "\" Then pth = pth & "\"
                    Dim dir1 As String
                    dir1 = pth & fileb
                    ' FnExist = 1 is treated as absent, so the root is tried next.
                    If FnExist(dir1) = 1 Then
                        pth = "\"
                        dir1 = pth & fileb
                        If FnExist(dir1) = 1 Then
                            pth = Nothing : fileb = Nothing
                            Exit Sub
                        End If
                    End If
                End If
            End If
            FileOpen(3, pth & fileb, OpenMode.Input)
            Input(3, hh)
            Input(3, hh)
            Input(3, pdrv) : Call dejikena(pdrv)
            If pdrv <> Nothing Then pdrv = Mid(pdrv, 1, 1)
            Input(3, hh)
            If Mid(hh, 1, 3) = "cd\" Then
                pdrct = Mid(hh, 4, Len(hh) - 3) : Call dejikena(pdrct)
            End If
            FileClose(3)
            pth = Nothing : fileb = Nothing : hh = Nothing
        End Sub
        ''' <summary>
        ''' Runs one plot job described by the settings file a and returns True on success. Errors
        ''' found before output, and cancel or failure after it, overwrite that file with
        ''' "&lt;error&gt;" and the code in errmsg. The ByRef parameter also receives the file's
        ''' first line.
        ''' </summary>
        Public Function StartPlot(ByRef a As String) As Boolean
            StartPlot = False
            ' Starts HP-GL chaining afresh so the first segment gets a full move-and-draw.
            ysold = 0
            Dim FileName As String = Trim(a)
            If FileName = Nothing Then Exit Function
            If Not IsFile(FileName) Then Exit Function
            If FnExist(FileName) = 1 Then prgGlobals.errmsg = 21 : GoTo ashem1
            Latos = 0
            ' From here a runtime error sets Latos and resumes at the next statement instead of
            ' ending the job.
            On Error GoTo al1
            Dim allok, handgr, oprec As Single
            Dim On1, On2, On11, On12, On21, On22 As Short
            Dim record As Single
            Dim kind, x1, y1, x2, y2, atr, pax, styl As String
            Dim maxrec As Single
            Dim maxpnew As Single
            Dim i4 As Integer
            Dim ksr As Short
            Dim ii, Jj As Short
            Dim cof As String
            Dim porize As Single
            Dim graphicsl As Short
            Dim landscape As Short
            Dim parscale As Single
            Dim sizeX, sizeY As Single
            Dim DrawPts As Single
            Dim Checkesc As Short
            Dim amem1 As Single
            Dim mat2(,) As Single
            Dim vArray() As Short
            Dim t21, t22, cofx1, cofx2, cofx3 As String
            Dim filesaki, filesaki1, filesaki2 As Single
            Dim retx As Short
            Dim lina As Single
            Dim nowtext As String
            Dim cLxrv, cpaxos, cDrawStl, k1, Jn, soff1 As Short
            Dim scala1, scala2, scala3, scala4 As Single
            Dim pensC1(), pensP1(), useIt() As Short
            Dim pensA1, pensP, pensadded, clc1 As Short
            Dim msgxrv, Coll, Roww, oldsgm As Short
            Dim Txtard As String
            FileClose(1)
            ' The values are read in a fixed order, so the settings file must list them in exactly
            ' this order, ending with the plot file name, a count and that many extra HP-GL lines.
            FileOpen(1, FileName, OpenMode.Input)
            a = LineInput(1)
            Input(1, prgGlobals.SerialNum)
            prgGlobals.file = LineInput(1)
            prgGlobals.sDirOpt = LineInput(1)
            Input(1, prgGlobals.screenmode) : Input(1, prgGlobals.init)
            Input(1, prgGlobals.xrv) : Input(1, prgGlobals.mauro)
            Input(1, prgGlobals.moustyp)
            Input(1, porize)
            Input(1, graphicsl)
            Input(1, landscape)
            Input(1, prgGlobals.LptNb)
            Input(1, prgGlobals.kinkEktyp)
            Input(1, prgGlobals.kindprinter)
            Input(1, parscale)
            Input(1, ParX)
            Input(1, ParY)
            Input(1, prgGlobals.LGrRes)
            Input(1, sizeX)
            Input(1, sizeY)
            Input(1, prgGlobals.LtypeScl)
            Input(1, prgGlobals.PointW)
            Input(1, prgGlobals.ComOn)
            Input(1, prgGlobals.ComSpeed) : Input(1, prgGlobals.ComParity)
            Input(1, prgGlobals.ComDataB) : Input(1, prgGlobals.ComStopB)
            Input(1, prgGlobals.PlrUnit)
            ' A plotter unit of 0 is replaced by 0.025, which keeps the divisions below away from
            ' zero.
            If prgGlobals.PlrUnit = 0 Then prgGlobals.PlrUnit = 0.025
            Input(1, prgGlobals.PlrPens)
            ' The pen colour table always has 8 entries, indexes 1 to 8.
            prgGlobals.maxPens = 8
            ReDim prgGlobals.PlrClr(8)
            For ksr = 1 To prgGlobals.maxPens : Input(1, prgGlobals.PlrClr(ksr)) : Next
            Input(1, prgGlobals.DotCom)
            Input(1, DrawPts)
            sPlotFile = LineInput(1)
            sPlotFile = RTrim(sPlotFile)
            Input(1, MaxAdditionalPltLines)
            ReDim AdditionalPltLines(MaxAdditionalPltLines)
            For i4 = 1 To MaxAdditionalPltLines
                cof = LineInput(1)
                AdditionalPltLines(i4) = cof
            Next
            FileClose(1)
            Call GiveMeMyPrn(prgGlobals.Myprn)
            prgGlobals.nogrprint = 2
            prgGlobals.xrv = 112 : prgGlobals.mauro = 15
            Checkesc = 0 : prgGlobals.BMP = 0 : prgGlobals.PLTF = 0
            ' LaserPrinter reflects kindprinter as read, before the next line forces 3 for every
            ' kinkEktyp above 1. The remaps then use the original kinkEktyp: 2 gives HP-GL file
            ' PLTF 1, 3 byte stream PLTF 2, 4 BMP 1, 5 BMP 2 and 6 APL PLTF 4; kindprinter 4 with
            ' kinkEktyp 1 gives PLTF 3.
            If prgGlobals.kindprinter = 3 Then prgGlobals.LaserPrinter = 1 Else prgGlobals.LaserPrinter = 0
            If prgGlobals.kinkEktyp > 1 Then prgGlobals.kindprinter = 3
            If prgGlobals.kindprinter = 4 And prgGlobals.kinkEktyp = 1 Then prgGlobals.PLTF = 3
            If prgGlobals.kinkEktyp = 2 Then prgGlobals.PLTF = 1
            If prgGlobals.kinkEktyp = 3 Then prgGlobals.kinkEktyp = 2 : prgGlobals.PLTF = 2
            If prgGlobals.kinkEktyp = 4 Then prgGlobals.kinkEktyp = 1 : prgGlobals.BMP = 1
            If prgGlobals.kinkEktyp = 5 Then prgGlobals.kinkEktyp = 1 : prgGlobals.BMP = 2
            If prgGlobals.kinkEktyp = 6 Then prgGlobals.kinkEktyp = 2 : prgGlobals.PLTF = 4
            prgGlobals.firstlatos = 0
            prgGlobals.horind = 1
            ' maxrec counts records after the first, which holds the drawing bounds: a 2400-byte
            ' file has 100 records of which 99 are drawn.
            record = 24
            Call FileSize(prgGlobals.file, amem1)
            If amem1 = 0 Then prgGlobals.errmsg = 5 : GoTo ashem1
            allok = 0 : handgr = 0 : oprec = 1
            Call Openf(allok, handgr, prgGlobals.file, On1, On2, oprec, False)
            maxrec = Int(amem1 / record) - 1
            Call GetRec(record, On1, kind, x1, y1, x2, y2, atr, pax, styl)
            ' The first record's four values give the world bounds, ordered by SwapSingle.
            prgGlobals.minx = cvs(x1) : prgGlobals.miny = cvs(y1) : prgGlobals.maxx = cvs(x2) : prgGlobals.maxy = cvs(y2)
            Call SwapSingle(prgGlobals.minx, prgGlobals.miny, prgGlobals.maxx, prgGlobals.maxy)
            ' kinkEktyp 7 makes a BMP whose name comes from ~op~si.tmp, which is read and deleted,
            ' on a fixed 180 by 130 page at resolution 120. porize fits the larger extent and is
            ' reduced to 70%: extents 100 by 50 give 180 / 100 = 1.8, then 1.26.
            If prgGlobals.kinkEktyp = 7 Then
                Dim op1 As String
                op1 = "~op~si.tmp"
                If FnExist(op1) = 1 Then prgGlobals.errmsg = 21 : GoTo ashem1
                FileOpen(1, op1, OpenMode.Input)
                Input(1, prgGlobals.opsibmpfl)
                FileClose(1)
                Kill(op1) : op1 = Nothing : dejikena(prgGlobals.opsibmpfl)
                If prgGlobals.opsibmpfl = Nothing Then prgGlobals.errmsg = 21 : GoTo ashem1
                Dim dd, dd1 As Single
                prgGlobals.kinkEktyp = 1 : prgGlobals.BMP = 1
                dd = Math.Abs(prgGlobals.maxx - prgGlobals.minx) : dd1 = Math.Abs(prgGlobals.maxy - prgGlobals.miny)
                If dd = 0 And dd1 = 0 Then dd = 1 : dd1 = 1
                If dd = 0 Then dd = dd1
                If dd1 = 0 Then dd1 = dd
                sizeX = 180 : sizeY = 130 : prgGlobals.LGrRes = 120
                Dim apbh1, apbh2, apbh As Single
                apbh1 = sizeX / dd : apbh2 = sizeY / dd1
                If apbh1 < apbh2 Then porize = apbh1 Else porize = apbh
                If dd > dd1 Then porize = sizeX / dd Else porize = sizeY / dd1
                porize = porize * 0.7
            End If
            Dim paraxer As Single
            Call getgraphicsres(paraxer)
            Dim CnewX, CnewY As Single
            Dim OppErr, OpErr As Short
            Dim file, fileBmp As String
            Dim ans1 As String
            CnewX = ParX * parscale : CnewY = ParY * parscale
            OppErr = 0 : OpErr = 0
            ' Raster output draws into a work file. For BMP 1 it is the final file, and OppErr 62
            ' bytes are reserved at its end for the header StartPlot writes at the start
            ' afterwards; PCX and printer output use ~plot.tmp.
            If prgGlobals.PLTF = 0 Then
                allok = 0 : handgr = 2 : oprec = 0
                If prgGlobals.BMP = 1 Then
                    ans1 = "BMP"
                    Call MakeExtention(file, ans1)
                    If prgGlobals.opsibmpfl <> Nothing Then file = prgGlobals.opsibmpfl
                    OppErr = &H3E
                ElseIf prgGlobals.BMP = 2 Then
                    ans1 = "PCX"
                    Call MakeExtention(file, ans1)
                    fileBmp = file : file = "~plot.tmp" : OppErr = 0
                Else
                    file = "~plot.tmp" : OppErr = 0
                End If
                Call Openf(allok, handgr, file, On11, On12, oprec, False)
                OpErr = 1
            End If
            Dim curp1 As String
            Dim curp1a, curp1b As Short
            curp1 = "  " : Call SegOffStr(curp1, curp1a, curp1b)
            Dim modulo As Single
            ' The bounds are widened on each side by DrawPts in world units (DrawPts / porize),
            ' except for APL; DrawPts 2 with porize 0.5 adds 4 units.
            If prgGlobals.PLTF <> 4 Then
                If DrawPts <> 0 Then modulo = DrawPts / porize Else modulo = 0
            Else
                modulo = 0
            End If
            prgGlobals.minx = prgGlobals.minx - modulo : prgGlobals.miny = prgGlobals.miny - modulo
            prgGlobals.maxx = prgGlobals.maxx + modulo : prgGlobals.maxy = prgGlobals.maxy + modulo
            Dim resX, resY, pageX, pageY As Single
            Dim mny, mxy, hh1, hh2 As Single
            Dim intfra As Short
            If prgGlobals.PLTF = 2 Then
                resX = 3200 : resY = 2304 : pageX = 3200 : pageY = 2304
            ElseIf prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                ' HP-GL: the IP corners are 0,0 and the page size in plotter units, e.g. sizeX 180
                ' with unit 0.025 gives 7200. Gmaxx/Gmaxy are the scaled page limits for clipping,
                ' and SyntX/SyntY turn world units into plotter units.
                mny = 0 : mxy = 0 : hh1 = Int(sizeX / prgGlobals.PlrUnit) : hh2 = Int(sizeY / prgGlobals.PlrUnit)
                pageX = sizeX * ParX / prgGlobals.PlrUnit : pageY = sizeY * ParY / prgGlobals.PlrUnit
                prgGlobals.Gminx = 0 : prgGlobals.Gminy = 0
                prgGlobals.Gmaxx = pageX * porize : prgGlobals.Gmaxy = pageY * porize
                prgGlobals.minscrx = 0
                prgGlobals.SyntX = ParX * porize / prgGlobals.PlrUnit : prgGlobals.SyntY = ParY * porize / prgGlobals.PlrUnit
            ElseIf prgGlobals.PLTF = 4 Then
                prgGlobals.SyntX = ParX : prgGlobals.SyntY = ParY
                prgGlobals.minscrx = 0
            Else
                ' Printer raster: the page width and height in dots are rounded down to a multiple
                ' of 8, and resX/resY are the drawing extent in dots after scaling by porize.
                pageX = Int(sizeX * paraxer / CnewX)
                pageX = pageX - FnModulo(pageX, 8!) : pageY = Int(sizeY * paraxer / CnewY)
                pageY = pageY - FnModulo(pageY, 8!) : sizeX = pageX * CnewX / paraxer : sizeY = pageY * CnewY / paraxer
                Dim porx, pory As Single
                porx = (prgGlobals.maxx - prgGlobals.minx) * porize : pory = (prgGlobals.maxy - prgGlobals.miny) * porize
                intfra = CShort(porx * paraxer / CnewX) : resX = intfra : intfra = CShort(pory * paraxer / CnewY) : resY = intfra
            End If
            ' Landscape rotates the bounds by 90 degrees about (minx,miny); the same matrix mat2
            ' rotates every record in ShowRecords, and raster outputs swap their device width and
            ' height.
            If landscape = 1 Then
                If prgGlobals.PLTF <> 1 And prgGlobals.PLTF <> 3 And prgGlobals.PLTF <> 4 Then
                    Call Swap(resX, resY)
                End If
                Dim ang, x1x1, x2y1 As Single
                Dim rotok As Short
                ReDim mat2(3, 3)
                ang = 90 : x1x1 = prgGlobals.minx : x2y1 = prgGlobals.miny : Call Rot2dMat(ang, x1x1, x2y1, rotok, mat2)
                Call FastTransForm2xy(prgGlobals.minx, prgGlobals.miny, mat2)
                Call FastTransForm2xy(prgGlobals.maxx, prgGlobals.maxy, mat2)
                Call SwapSingle(prgGlobals.minx, prgGlobals.miny, prgGlobals.maxx, prgGlobals.maxy)
            End If
            Dim keep As Short
            ' keep is the page width in bytes and printbytes the row width in bytes, rounded up:
            ' resX 1001 gives 125 * 8 = 1000 < 1001, so 126 bytes. BMP rows are padded to a
            ' multiple of 4, so 126 becomes 128.
            keep = Int(pageX / 8)
            Dim gg1 As Single
            gg1 = Int(pageY)
            Dim gg11 As Single
            gg11 = Int(resY)
            Dim gg2 As Single
            gg2 = Int(resX / 8)
            If gg2 * 8 < resX Then prgGlobals.printbytes = gg2 + 1 Else prgGlobals.printbytes = gg2
            If prgGlobals.BMP <> 0 Then
                gg2 = Fnr(prgGlobals.printbytes)
                Dim gg3 As Single
                gg3 = FnModulo(gg2, 4!)
                If gg3 <> 0 Then
                    gg2 = gg2 + (4 - gg3)
                    prgGlobals.printbytes = Fni(gg2)
                End If
            End If
            Dim printlines1, printlines2 As Short
            Dim crazy As Short
            If prgGlobals.PLTF = 0 Then
                Dim needdisk, totbytes, freebytes As Decimal
                If prgGlobals.BMP = 0 Then
                    ' A raster row wider than the page is split into printlines1 strips of keep
                    ' bytes each, with printbytes widened to whole strips: 300 bytes on a 177-byte
                    ' page give 2 strips and 354 bytes. Rows taller than a page are split into
                    ' printlines2 pages the same way.
                    If prgGlobals.printbytes > keep Then
                        crazy = Int(prgGlobals.printbytes / keep)
                        If crazy * keep < prgGlobals.printbytes Then crazy = crazy + 1
                        printlines1 = crazy : prgGlobals.printbytes = printlines1 * keep
                    Else
                        printlines1 = 1 : keep = prgGlobals.printbytes
                    End If
                    If gg11 > gg1 Then
                        crazy = Int(gg11 / gg1)
                        If crazy * gg1 < gg11 Then crazy = crazy + 1
                        printlines2 = crazy : gg11 = gg1 * crazy
                    Else
                        printlines2 = 1 : gg1 = gg11
                    End If
                End If
                Dim diskpath As String
                ' Required disk space is (rows + 1) * row bytes plus the header; if it exceeds
                ' free space on the current drive, files are closed and the job fails with errmsg
                ' 1.
                needdisk = CDec(gg11 + 1.0!) * CDec(Fnr(prgGlobals.printbytes)) + CDec(Fnr(OppErr))
                diskpath = Mid(CurDir(), 1, 1) & ":\"
                Call GetDiskBytes(diskpath, totbytes, freebytes)
                If needdisk > freebytes Then
                    Closef(On1, On12) : If OpErr = 1 Then Closef(On11, On2) : OpErr = 0
                    curp1 = Nothing : Beep()
                    prgGlobals.errmsg = 1 : GoTo ashem1
                End If
                ' The work file is filled with zeros in blocks of 8 rows (8 * printbytes bytes),
                ' rows rounded up to a multiple of 8, plus OppErr bytes for the header; 100 rows
                ' take 13 blocks.
                If graphicsl = 1 Then
                    Dim horiz As Short
                    horiz = 8 * prgGlobals.printbytes
                    t21 = New String(Chr(0), horiz)
                    Dim asm1 As Single
                    asm1 = Int(gg11 / 8)
                    If asm1 * 8 < gg11 Then asm1 = asm1 + 1
                    For ksr = 1 To CShort(asm1)
                        asmwritefFromString(On11, t21, horiz)
                    Next
                    If OppErr <> 0 Then
                        horiz = OppErr
                        t21 = New String(Chr(0), horiz)
                        asmwritefFromString(On11, t21, horiz)
                    End If
                    t21 = Nothing : Call frmemory()
                End If
            End If
            If prgGlobals.PLTF <> 1 And prgGlobals.PLTF <> 3 And prgGlobals.PLTF <> 4 Then
                ' The device window for raster and byte-stream output is 0..resX-1 by 0..resY-1;
                ' minscry is the bottom row used to flip y in PointXY, and zoomrange then sets
                ' SyntX/SyntY from it.
                prgGlobals.xminv = 0 : prgGlobals.xmaxv = resX - 1 : prgGlobals.yminv = 0 : prgGlobals.ymaxv = resY - 1
                prgGlobals.scrwx = (prgGlobals.xmaxv - prgGlobals.xminv) / prgGlobals.horind
                prgGlobals.scrwy = prgGlobals.ymaxv - prgGlobals.yminv : prgGlobals.minscrx = prgGlobals.xminv
                prgGlobals.minscry = prgGlobals.scrwy + prgGlobals.yminv
                Dim zx1, zy1, zx2, zy2 As Single
                zx1 = prgGlobals.minx : zy1 = prgGlobals.miny : zx2 = prgGlobals.maxx : zy2 = prgGlobals.maxy
                Call zoomrange(zx1, zy1, zx2, zy2)
            End If
            ' With graphicsl other than 1 the raster is kept in memory in vArray, two bytes per
            ' Short element.
            If graphicsl = 1 Then
                maxpnew = 1 : ReDim vArray(maxpnew)
            Else
                maxpnew = gg11 * gg2 / 2 : ReDim vArray(maxpnew)
            End If
            If graphicsl = 1 Then prgGlobals.Psseg = Fni(gg11)
            If prgGlobals.PLTF <> 0 Then
                If prgGlobals.PLTF <> 3 Then
                    ' File outputs use Ektyp 2; PLTF 3 sends HP-GL to the printer port with Ektyp
                    ' 1.
                    prgGlobals.Ektyp = 2
                Else
                    prgGlobals.Ektyp = 1
                End If
                Call OpenPrinter1()
                If prgGlobals.Ektyp <> 0 Then
                    Dim popa1 As String
                    If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                        ' HP-GL starts with IN and an IP command mapping the page to 0,0..hh1,hh2.
                        popa1 = "IN;" & "IP" & Str(mny) & "," & Str(mxy) & "," & Str(hh1) & "," & Str(hh2) & ";"
                        FileSystem.PrintLine(nPlt, popa1)
                        prgGlobals.NowPen = 0
                    ElseIf prgGlobals.PLTF = 2 Then
                        popa1 = Chr(1) & New String(Chr(0), 3) & Chr(1) & Chr(0) & Chr(8) & Chr(0) & Chr(68)
                        popa1 = popa1 & New String(Chr(0), 4) & Chr(12) & Chr(127) & Chr(9) & Chr(6) & Chr(176)
                        SetBytes(popa1)
                        popa1 = Nothing
                    ElseIf prgGlobals.PLTF = 4 Then
                        ' The first APL record holds the mapped bounds and four zero bytes in
                        ' place of attribute and thickness.
                        prgGlobals.recApl = prgGlobals.recApl + 1
                        Dim Temp1 As Boolean
                        Temp1 = MBF_Format : MBF_Format = False
                        Dim p1, q1, p2, q2 As Single
                        Call GPointXY(prgGlobals.minx, prgGlobals.miny, p1, q1)
                        Call GPointXY(prgGlobals.maxx, prgGlobals.maxy, p2, q2)
                        Dim stori As String
                        stori = Mks(p1) & Mks(q1) & Mks(p2) & Mks(q2) & New String(Chr(0), 4)
                        MBF_Format = Temp1
                        prgGlobals.vByte = LSet(stori, Len(prgGlobals.vByte))
                        stori = Nothing
                        FilePut(nPlt, prgGlobals.vByte, (prgGlobals.recApl - 1) * Len(prgGlobals.vByte) + 1)
                    End If
                End If
                ' PLTF 3 draws in passes of PlrPens loaded pens. The pass count is 8 / PlrPens
                ' rounded and then raised if short: 3 pens give 3 passes, the third pass holding
                ' colours 7, 8 and an empty slot.
                If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then
                    If prgGlobals.PLTF = 3 Then
                        pensA1 = 0 : pensP = 0
                        Closef(On1, On12)
                        ReDim pensC1(prgGlobals.PlrPens), pensP1(prgGlobals.PlrPens), useIt(prgGlobals.maxPens)
                        pensadded = prgGlobals.maxPens / prgGlobals.PlrPens
                        If pensadded * prgGlobals.PlrPens < prgGlobals.maxPens Then pensadded = pensadded + 1
                        For clc1 = 1 To pensadded
                            cof = Nothing
                            For ii = 1 To prgGlobals.PlrPens
                                pensA1 = pensA1 + 1
                                If pensA1 > prgGlobals.maxPens Then
                                    pensC1(ii) = 0 : pensP1(ii) = 0
                                Else
                                    pensC1(ii) = prgGlobals.PlrClr(pensA1) : pensP1(ii) = pensP
                                    cof = cof & Fnsti(prgGlobals.PlrClr(pensA1))
                                    If ii <> prgGlobals.PlrPens Then cof = cof & ","
                                End If
                                pensP = pensP + 1
                                If pensP = prgGlobals.maxPens Then pensP = 0
                            Next
                            ' Passes after the first run only if one of their slots was used by a
                            ' record in pass 1 (useIt, filled by ShowRecords), and only while
                            ' output is still enabled; the user is then asked to load that pass's
                            ' pens.
                            If clc1 > 1 Then
                                Dim penused As Short : penused = 0
                                For ii = 1 To prgGlobals.PlrPens
                                    If useIt(pensP1(ii)) = 1 Then penused = 1
                                Next
                                If penused = 0 Or prgGlobals.Ektyp = 0 Then Continue For
                                Dim country As Short
                                Call GetCountry(country)
                                Dim ans, ask1, ask2, ask3, ask4 As String
                                If country = 1 Then
                                    ans = "ΤΟΠΟΘΕΤΗΣΤΕ τα πεϊψ" & ChrW(&H81) & "E" & ChrW(&H81) & "E [!] στ" & ChrW(&H81) & "E Plotter. [Enter] γι" & ChrW(&H81) & "Eσυϊωχεια."
                                    ask2 = Dgr(ans)
                                    ans = "   Παρακαλώ περι" & ChrW(&H81) & "EϋDτε ..."
                                    ask4 = Dgr(ans)
                                Else
                                    ask2 = "Insert pens: [!] to Plotter. Then press [Enter]."
                                    ask4 = "   Please wait..."
                                End If
                                ask1 = "!"
                                If cof <> Nothing Then ask3 = cof Else ask3 = " "
                                Call Replacement(ask2, ask1, ask3)
                                ask1 = Nothing : ask3 = Nothing
                                cof = Nothing
                                ' The prompt is centred in 80 columns before PhMess pads or cuts
                                ' it to that width.
                                Dim siz As Short : siz = 80 : Dim siz1 As Single : siz1 = siz
                                Call Center(ask2, siz1)
                                Call PhMess(msgxrv, ask2, siz, Coll, Roww, Txtard, oldsgm)
                                Beep()
                                ask2 = ask4 : ask4 = Nothing : ask2 = Nothing
                            End If
                            ' Every pass reopens the record file and skips the bounds record
                            ' before drawing.
                            allok = 0 : handgr = 0 : oprec = 1
                            Call Openf(allok, handgr, prgGlobals.file, On1, On2, oprec, False)
                            Call GetRec(record, On1, kind, x1, y1, x2, y2, atr, pax, styl)
                            Call ShowRecords(lina, maxrec, nowtext, Checkesc, On1, On12, record, kind, x1, y1, x2, y2, atr, pax, styl, cLxrv, cpaxos, cDrawStl, clc1, k1, useIt, Jn, pensC1, pensP1, pensP, scala1, scala2, scala3, scala4, landscape, mat2, graphicsl, vArray, soff1)
                        Next
                        pensC1 = Nothing : pensP1 = Nothing : useIt = Nothing
                    ElseIf prgGlobals.PLTF = 1 Then
                        Call ShowRecords(lina, maxrec, nowtext, Checkesc, On1, On12, record, kind, x1, y1, x2, y2, atr, pax, styl, cLxrv, cpaxos, cDrawStl, clc1, k1, useIt, Jn, pensC1, pensP1, pensP, scala1, scala2, scala3, scala4, landscape, mat2, graphicsl, vArray, soff1)
                    End If
                ElseIf prgGlobals.PLTF = 2 Or prgGlobals.PLTF = 4 Then
                    Call ShowRecords(lina, maxrec, nowtext, Checkesc, On1, On12, record, kind, x1, y1, x2, y2, atr, pax, styl, cLxrv, cpaxos, cDrawStl, clc1, k1, useIt, Jn, pensC1, pensP1, pensP, scala1, scala2, scala3, scala4, landscape, mat2, graphicsl, vArray, soff1)
                End If
            Else
                Call ShowRecords(lina, maxrec, nowtext, Checkesc, On1, On12, record, kind, x1, y1, x2, y2, atr, pax, styl, cLxrv, cpaxos, cDrawStl, clc1, k1, useIt, Jn, pensC1, pensP1, pensP, scala1, scala2, scala3, scala4, landscape, mat2, graphicsl, vArray, soff1)
            End If
            ' On cancel the work file is closed and the raster or temp file deleted, and the
            ' function returns False without writing an error.
            If Checkesc = 1 Then
                If OpErr = 1 Then
                    Closef(On11, On2) : OpErr = 0
                End If
                If file <> Nothing Then
                    If FnExist(file) = 0 Then Kill(file)
                End If
                Exit Function
            End If
            ' Builds the 62-byte BMP header: "BM", file size, two zero words, data offset, header
            ' size 40, width gg2 * 8 pixels, height gg11, planes and bits as 1, then resolution
            ' twice and palette bytes. The resolution is converted from per inch to per metre:
            ' LGrRes 120 gives Int(100 * 120 / 2.54) = 4724.
            If prgGlobals.BMP = 1 Then
                Closef(On11, On2) : curp1 = Nothing
                Call FileSize(file, filesaki) : Call logintegerStr(filesaki, cofx1)
                Call logintegerStr(OppErr, cofx2)
                Call DeleteFile(file)
                FileOpen(1, file, OpenMode.Binary)
                t21 = New String(Chr(0), OppErr)
                t22 = "BM" & cofx1 & Mki(0) & Mki(0) & cofx2
                ' PutRec appends filesaki as a four-byte value and jumps back to the label chosen
                ' by retx.
                filesaki = 40 : retx = 6 : GoTo PutRec
ret6:
                filesaki = gg2 * 8 : retx = 7 : GoTo PutRec
ret7:
                filesaki = gg11 : retx = 8 : GoTo PutRec
ret8:
                t22 = t22 & Mki(1) & Mki(1)
                t22 = t22 & New String(Chr(0), 8)
                filesaki1 = Int(100 * prgGlobals.LGrRes / 2.54)
                filesaki2 = filesaki1 : filesaki = filesaki1 : retx = 9 : GoTo PutRec
ret9:
                filesaki = filesaki2 : retx = 10 : GoTo PutRec
ret10:
                t22 = t22 & New String(Chr(0), 8)
                t22 = t22 & New String(Chr(255), 3) & New String(Chr(0), 5)
                t21 = LSet(t22, Len(t21))
                FilePut(1, t21, 1)
                FileClose(1)
                t21 = Nothing : cofx1 = Nothing : cofx2 = Nothing : cofx3 = Nothing : t22 = Nothing
            ElseIf prgGlobals.BMP = 2 Then
                Closef(On11, On2)
                allok = 0 : handgr = 2 : oprec = 0
                Call Openf(allok, handgr, fileBmp, On21, On12, oprec, False)
                oprec = 1
                Call Openf(allok, handgr, file, On22, On12, oprec, False)
                OppErr = 128
                curp1 = "  " : Call SegOffStr(curp1, curp1a, curp1b)
                Call Fni(gg11) : Call Fni(gg2)
                Closef(On11, On2) : Closef(On21, On2)
                Dim ax As Single, av, ar As Short
                filesaki = gg2 * 8 - 1 : ar = Fni(filesaki) : ax = gg11 - 1 : av = Fni(ax)
                Dim anexa As String
                anexa = Chr(10) & Chr(3) & Chr(1) & Chr(1)
                anexa = anexa & Mki(0) & Mki(0) & Mki(ar) & Mki(av)
                anexa = anexa & Mki(Fni(prgGlobals.LGrRes)) & Mki(Fni(prgGlobals.LGrRes))
                anexa = anexa & New String(Chr(0), 48) & Chr(0)
                anexa = anexa & Chr(1) & Mki(Fni(gg2)) & Mki(1)
                anexa = anexa & Mki(ar) & Mki(av) & New String(Chr(0), 54)
                Call DeleteFile(fileBmp)
                FileOpen(1, fileBmp, OpenMode.Binary)
                t21 = New String(Chr(0), OppErr)
                t21 = LSet(anexa, Len(t21))
                FilePut(1, t21, 1)
                FileClose(1)
                t21 = Nothing : anexa = Nothing
            ElseIf prgGlobals.PLTF = 0 Then
                ' Printer raster: the printer is opened, non-laser printers are switched to 9
                ' lines per inch for graphics and back to 6 at the end.
                prgGlobals.Ektyp = 1
                Call OpenPrinter1()
                If prgGlobals.Ektyp <> 0 Then
                    Dim curp2 As Single
                    Dim hhx As Short
                    Closef(On11, On2) : curp1 = Nothing
                    Call ifLaser(curp2) : If curp2 = 0 Then Call setprlinespacing(9)
                    If graphicsl = 1 Then
                        Call frmemory()
                        Dim orige, curp, poss3, poss4 As Single
                        Dim bsal, rez As Short
                        Dim hhL, hh As String
                        ' For each strip the work file is read from the start, page by page, row
                        ' by row; each row reads printbytes bytes and keeps the strip's keep-byte
                        ' slice.
                        For ii = 1 To printlines1
                            allok = 0 : handgr = 2 : oprec = 1
                            Call Openf(allok, handgr, file, On22, On12, oprec, False)
                            For Jj = 1 To printlines2
                                orige = 0
                                For ksr = 1 To CShort(gg1)
                                    If curp2 = 1 Then
                                        ReDim vArray(keep / 2)
                                        curp = 1
                                    ElseIf orige = 0 Then
                                        ' Dot-matrix rows are collected into bands of pins rows
                                        ' (rez = 8 * pins / 8), e.g. 24 rows for 24 pins, before
                                        ' DotMatrixPrint sends them.
                                        bsal = prgGlobals.pins / 8
                                        rez = 8 * bsal
                                        ReDim vArray(keep * 4 * bsal)
                                        curp = rez
                                    End If
                                    hhx = keep
                                    hhL = New String(Chr(0), prgGlobals.printbytes)
                                    asmreadfToString(On22, hhL, prgGlobals.printbytes)
                                    hh = Mid(hhL, (ii - 1) * keep + 1, keep) : hhL = Nothing : Call frmemory()
                                    poss4 = Fnr(keep)
                                    If curp2 = 1 Then
                                        poss3 = 1
                                        Call StoArrString(vArray, poss3, poss4, hh)
                                        Call laserprintergraph(vArray, curp, hhx) : hh = Nothing
                                        vArray = Nothing : Call frmemory()
                                    Else
                                        orige = orige + 1 : poss3 = ((orige - 1) * poss4) + 1
                                        Call StoArrString(vArray, poss3, poss4, hh)
                                        hh = Nothing : Call frmemory()
                                        If orige = rez Then curp = rez : Call DotMatrixPrint(vArray, curp, hhx) : vArray = Nothing : Call frmemory() : orige = 0
                                    End If
                                    ' After a write failure the page is ejected, the file closed
                                    ' and the job jumps to the common cleanup.
                                    If prgGlobals.firstlatos = 1 Then
                                        Call printernextpage() : Call Closef(On22, On12) : GoTo ashem
                                    End If
                                Next
                                ' A part-filled band left at the end of a page is sent before the
                                ' page eject.
                                If orige <> 0 And curp2 = 0 Then
                                    curp = rez : Call DotMatrixPrint(vArray, curp, hhx)
                                    vArray = Nothing : Call frmemory() : orige = 0
                                End If
                                Call printernextpage()
                            Next
                            Call Closef(On22, On12)
                        Next
                    Else
                        hhx = prgGlobals.printbytes
                        If curp2 = 1 Then
                            ' With the raster in memory the whole image is sent in one call of
                            ' gg11 rows.
                            Call laserprintergraph(vArray, gg11, hhx)
                        Else
                            Call DotMatrixPrint(vArray, gg11, hhx)
                        End If
                        vArray = Nothing : Call frmemory()
                        Call printernextpage()
                    End If
                    If curp2 = 0 Then Call setprlinespacing(6)
                End If
            End If
' Common end: PLTF 2 gets a closing byte 96, the output is closed, and the work file is deleted
' unless it is the BMP result. Since ClosePrinter clears Ektyp, any non-zero errmsg, such as -1
' from cancel, leads to the error report.
ashem:

            If prgGlobals.PLTF = 2 Then
                Dim aikr As String
                aikr = Chr(96)
                Call SetBytes(aikr)
                aikr = Nothing
            End If
            Call ClosePrinter() : Call frmemory()
            On Error GoTo al1
            If prgGlobals.BMP <> 1 And file <> Nothing Then Kill(file)
            file = Nothing
            If prgGlobals.firstlatos = 1 Then
                prgGlobals.errmsg = 2
            Else
                If prgGlobals.Ektyp = 0 And prgGlobals.errmsg <> 0 Then GoTo ashem1
                StartPlot = True
                Exit Function
            End If
' Overwrites the settings file with "<error>" and the code; the result is True only when errmsg is
' 0.
ashem1:
            If FileName <> Nothing Then
                FileOpen(1, FileName, OpenMode.Output)
                FileSystem.PrintLine(1, "<error>") : FileSystem.PrintLine(1, prgGlobals.errmsg)
                FileClose(1)
            End If
            If prgGlobals.errmsg = 0 Then StartPlot = True
            Exit Function
' Notes that an error happened and carries on with the next statement.
al1:
            Latos = 1
            Resume Next
PutRec:
            Call logintegerStr(filesaki, cofx3)
            t22 = t22 & cofx3
            Select Case retx
                Case 6
                    GoTo ret6
                Case 7
                    GoTo ret7
                Case 8
                    GoTo ret8
                Case 9
                    GoTo ret9
                Case 10
                    GoTo ret10
            End Select
            ' Reached only when retx is outside 6 to 10.
            MsgBox("PutRec_Ret error at StartPlot")
        End Function
        ''' <summary>
        ''' Pads or cuts the message to lex characters and shows it in a message box; the other
        ''' outputs are set to fixed values for the caller.
        ''' </summary>
        Private Sub PhMess(ByRef relxrv As Short, ByRef ph As String, ByRef lex As Short, ByRef xgp As Short, ByRef ygp As Short, ByRef xrh As String, ByRef sgmold As Short)
            If prgGlobals.screenmode <> 0 Then
                relxrv = 254
            Else
                relxrv = 15
            End If
            If Len(ph) < lex Then
                ph = ph + Space(lex - Len(ph))
            Else
                ph = Mid(ph, 1, lex)
            End If
            xgp = 1
            ygp = 2
            xrh = New String(Chr(relxrv), lex)
            sgmold = 0
            MsgBox(ph, MsgBoxStyle.OkOnly, " ")
        End Sub
        ''' <summary>
        ''' Draws records 1 to maxrec from the open record file. Esc clears Ektyp, sets errmsg -1
        ''' and CancelOn, closes the file and returns. Each record is decoded, given a pen for
        ''' HP-GL, rotated for landscape and passed to Printline; the file is closed at the end.
        ''' </summary>
        Private Sub ShowRecords(ByRef d As Single, ByRef maxrec As Single, ByRef cs As String, ByRef CancelOn As Short, ByRef dhandle As Short, ByRef erkod As Short, ByRef reclen As Single, ByRef vkind As String, ByRef x1 As String, ByRef y1 As String, ByRef x2 As String, ByRef y2 As String, ByRef atr As String, ByRef pax As String, ByRef styl As String, ByRef Lxrv As Short, ByRef paxos As Short, ByRef DrawStl As Short, ByRef fora As Short, ByRef kLxrv As Short, ByRef Xrm() As Short, ByRef J As Short, ByRef PlrA() As Short, ByRef PlrC() As Short, ByRef clcn As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef LandScape As Short, ByRef mat2d(,) As Single, ByRef infile As Short, ByRef vArray() As Short, ByRef soff As Short)
            Dim okdraw As Boolean
            For d = 1 To maxrec
                cs = inkey()
                If cs = Chr(27) Then
                    prgGlobals.errmsg = -1
                    prgGlobals.Ektyp = 0
                    CancelOn = 1
                    Closef(dhandle, erkod)
                    Exit Sub
                End If
                Call GetRec(reclen, dhandle, vkind, x1, y1, x2, y2, atr, pax, styl)
                Lxrv = cvi(atr)
                paxos = cvi(pax)
                DrawStl = cvi(styl)
                ' HP-GL output ignores the stored thickness; width comes from the pen.
                If prgGlobals.PLTF = 1 Or prgGlobals.PLTF = 3 Then paxos = 1
                okdraw = True
                If prgGlobals.PLTF = 3 Then
                    okdraw = False
                    ' During pass 1 the attribute's colour index (Mod 8) is marked in Xrm, which
                    ' StartPlot checks to skip passes no record needs.
                    If fora = 1 Then
                        kLxrv = Lxrv Mod prgGlobals.maxPens
                        Xrm(kLxrv) = 1
                    End If
                    For J = 1 To prgGlobals.PlrPens
                        ' A record is drawn in this pass only when its attribute Mod 8 equals a
                        ' loaded slot's colour index. The pen is the slot's colour Mod PlrPens,
                        ' with 0 meaning the last pen: with 4 pens, colour 6 uses pen 2 and colour
                        ' 4 uses pen 4. SP is sent only when the pen changes.
                        If PlrA(J) <> 0 AndAlso Lxrv Mod prgGlobals.maxPens = PlrC(J) Then
                            Lxrv = PlrA(J) Mod prgGlobals.PlrPens
                            If Lxrv = 0 Then Lxrv = prgGlobals.PlrPens
                            If prgGlobals.NowPen <> Lxrv Then
                                FileSystem.PrintLine(nPlt, "SP" & Fnsti(Lxrv) & ";")
                                prgGlobals.NowPen = Lxrv
                            End If
                            okdraw = True
                            Exit For
                        End If
                    Next
                ElseIf prgGlobals.PLTF = 1 Then
                    ' PLTF 1 maps the attribute to a pen through the colour table: attribute 10
                    ' gives index 2 and pen PlrClr(3); a table value of 0 selects pen 1, and SP is
                    ' written only when the pen changes.
                    clcn = Lxrv
                    If clcn >= prgGlobals.maxPens Then clcn = clcn Mod prgGlobals.maxPens
                    Lxrv = prgGlobals.PlrClr(clcn + 1)
                    If Lxrv = 0 Then Lxrv = 1
                    If prgGlobals.NowPen <> Lxrv Then
                        FileSystem.PrintLine(nPlt, "SP" & Fnsti(Lxrv) & ";")
                        prgGlobals.NowPen = Lxrv
                    End If
                End If
                If okdraw Then
                    sx1 = cvs(x1)
                    sy1 = cvs(y1)
                    sx2 = cvs(x2)
                    sy2 = cvs(y2)
                    If LandScape = 1 Then
                        Call FastTransForm2xy(sx1, sy1, mat2d)
                        Call FastTransForm2xy(sx2, sy2, mat2d)
                    End If
                    ' With the raster in memory, Psseg is taken again from vArray before each
                    ' record.
                    If infile = 0 Then
                        Call SegofDynar(VarPtr(vArray, 0), prgGlobals.Psseg, soff)
                    End If
                    Call Printline(sx1, sy1, sx2, sy2, Lxrv, paxos, DrawStl)
                End If
            Next
            Closef(dhandle, erkod)
        End Sub
        Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
        End Sub
        ''' <summary>
        ''' Joins the segment and offset into one address with mLong and passes it with nowlns to
        ''' CTransIEEE.
        ''' </summary>
        Public Sub AsmTransIEEE(ByRef nowlns As Short, ByRef sseg As Short, ByRef soff As Short)
            Dim addr As Integer
            Call mLong(sseg, soff, addr)
            Call CTransIEEE(nowlns, addr)
        End Sub
        Public Function inkey() As String
            inkey = Nothing
        End Function
        Public Sub frmemory()
        End Sub

    End Module
End Namespace

' Converts a DXF drawing file into the program's APL drawing output by streaming its
' group-code/value pairs through one large state machine in InsertDXFtoAPL. Before parsing,
' GetDxfSwp and GetLtypeNames load a character-swap table and a list of linetype names from option
' files in modGlobals.sDirOpt. These module-level arrays are shared by MetatropiDxfText and the
' code 6 lookup, and are released when the import finishes. Each pair is read with getdxfg:
' non-zero codes accumulate coordinates, sizes and flags into locals, and each code 0 first
' flushes the pending entity to the prgSxd writers and then opens the next one. Coordinates pass
' through getvalue for the base-point offset, segments go through AddpolyStr and PutPolyline, and
' written geometry feeds LineMinMaxXYZ to grow the bounds.
Imports Cyrazo.USER32_DLL
Imports Cyrazo.GDI32_DLL
Imports Cyrazo.DB

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports VBFileIO = Microsoft.VisualBasic.FileIO

Namespace avDxfApl
    Module prgSxd3
        ''' <summary>
        ''' Linetype names loaded by GetLtypeNames, indexed 1 to maxStyle with slot 0 unused; a
        ''' match against a LINE's code 6 value passes its index to prgSxd.SetStyle.
        ''' </summary>
        Private LtypeN() As String
        ''' <summary>
        ''' Count of loaded linetype names; while it is 0 the code 6 lookup in InsertDXFtoAPL is not
        ''' attempted.
        ''' </summary>
        Private maxStyle As Short

        ''' <summary>
        ''' Swap table read from grdxf.opt, four lines per entry: two style names, then a
        ''' from-string and a to-string that are matched character by character. Slot 0 is unused.
        ''' </summary>
        Private SwpStr() As String
        ''' <summary>
        ''' Number of four-line entries in SwpStr; 0 makes MetatropiDxfText skip the swap step.
        ''' </summary>
        Private maxswp As Short

        Private DxfDir As String

        ''' <summary>
        ''' Fills LtypeN and maxStyle from ltype.opt so InsertDXFtoAPL can turn a DXF linetype name
        ''' into a style index.
        ''' </summary>
        Public Sub GetLtypeNames()
            ' Reset first, so an early exit leaves the linetype lookup disabled rather than
            ' holding a count from an earlier import.
            maxStyle = 0
            Dim filename As String = modGlobals.sDirOpt & "ltype.opt"
            ' When FnExist reports 1, no names are read and maxStyle stays 0.
            If LibFileIO.FnExist(filename) = 1 Then
                filename = vbNullString
                Exit Sub
            End If
            Dim fNo As Int16
            fNo = FreeFile()
            Dim dmy As Int16
            FileOpen(fNo, filename, OpenMode.Input)
            '
            Input(fNo, maxStyle)
            Input(fNo, dmy)
            ReDim LtypeN(maxStyle)
            '
            For n As Short = 1 To maxStyle
                LtypeN(n) = LineInput(fNo)
                ' Names are normalised with dejikena and mikra, the same two steps applied to the
                ' code 6 value before comparison, so both sides are compared in the same form.
                LibGen.dejikena(LtypeN(n))
                LibGen.mikra(LtypeN(n))
                ' The second line of each pair is read only to advance the file.
                LineInput(fNo)
            Next n
            '
            LibFileIO.FileClose(fNo)
            '
        End Sub
        ''' <summary>
        ''' Fills SwpStr and maxswp from grdxf.opt; a missing file leaves maxswp at 0 so no swapping
        ''' happens.
        ''' </summary>
        Public Sub GetDxfSwp()
            Dim filename As String = modGlobals.sDirOpt & "grdxf.opt"
            maxswp = 0
            Dim fl As Int16
            ' Here a return of 0 from FnExist is the case in which the file is read.
            If LibFileIO.FnExist(filename) = 0 Then
                fl = FreeFile()
                FileOpen(fl, filename, OpenMode.Input)
                Input(fl, maxswp)
                '
                ReDim SwpStr(maxswp * 4)
                For k As Short = 1 To maxswp * 4
                    SwpStr(k) = LineInput(fl)
                Next
                LibFileIO.FileClose(fl)
            End If
            filename = vbNullString
        End Sub
        ''' <summary>
        ''' Rewrites a DXF text string in place for output: applies the swap entry chosen by the
        ''' font name TextSt, expands caret escapes, passes it through a fixed replacement table and
        ''' cuts it at the first Chr(0).
        ''' </summary>
        Public Sub MetatropiDxfText(ByRef TextSt As String, ByRef Text As String)
            Dim i, m As Short
            Dim rpl, fvl As String
            Dim k, j, p As Single
            Dim str, subs, ss As String
            Dim GrrSt, grstr As String
            ' Empty text is returned untouched.
            If Text = vbNullString Then Exit Sub
StartSwap:
            Do While True

                If TextSt <> vbNullString And maxswp <> 0 Then
                    ' Entries are scanned in steps of four; the two style names of each entry are
                    ' normalised with mikra in place on every pass, and the first entry naming
                    ' TextSt in either slot is the only one applied.
                    For m = 1 To maxswp * 4 Step 4
                        LibGen.mikra(SwpStr(m))
                        LibGen.mikra(SwpStr(m + 1))
                        If TextSt = SwpStr(m) Or TextSt = SwpStr(m + 1) Then
                            ' Pairs are taken by position: with from-string "ab" and to-string
                            ' "xy", AllagiCha is called on Text with (a, x) and then (b, y). The
                            ' loop runs over the length of the from-string.
                            For i = 1 To Len(SwpStr(m + 2))
                                rpl = Mid(SwpStr(m + 2), i, 1)
                                fvl = Mid(SwpStr(m + 3), i, 1)
                                LibGen.AllagiCha(Text, rpl, fvl)
                            Next
                            rpl = vbNullString : fvl = vbNullString
                            Exit For
                        End If
                    Next

                End If

                ' Caret escapes: the character after ^ is shifted down by 64, so ^M (77) becomes
                ' character 13 and ^J (74) becomes character 10. Any character whose shifted code
                ' is 0 or less, such as "^ ", becomes a space.
                k = 1 : j = 1
                str = "^"
                Do While k <> 0
                    k = modUpgradeFunctions.InStr(j, Text, "^")
                    ' A caret in the last position has no character after it, so the scan ends and
                    ' that caret stays in the text.
                    If k <> 0 And k < Len(Text) Then
                        ss = Mid(Text, k + 1, 1)
                        p = LibMath.Asc(ss)
                        p = p - 64
                        ' Forcing 94 to 32 keeps the result from being another caret, which the
                        ' restarted search would otherwise find again.
                        If p <= 0 Or p = LibMath.Asc(str) Then p = 32
                        subs = Mid(Text, k, 2)
                        ss = LibMath.Chr(p)
                        LibGen.Replacement(Text, subs, ss)
                        ' After each replacement the whole loop restarts at StartSwap, so the swap
                        ' entry is applied again and the caret search begins again at position 1;
                        ' the loop ends only once no caret with a following character is left.
                        GoTo StartSwap
                    Else
                        Exit Do
                    End If
                Loop
                Exit Do
            Loop
            '
            GrrSt = ""
            ' Each character of grstr is paired with the two-character slice of GrrSt starting at
            ' position 2i-1, and that pair is handed to Replacement.
            grstr = "αβγεηζ" & ChrW(129) & "E"
            '
            For i = 1 To Len(grstr)
                subs = Mid(GrrSt, ((i - 1) * 2) + 1, 2)
                ss = Mid(grstr, i, 1)
                LibGen.Replacement(Text, subs, ss)
            Next

            ' Text is cut at the first Chr(0); for example "AB" & Chr(0) & "C" leaves "AB".
            k = modUpgradeFunctions.InStr(Text, LibMath.Chr(0))
            If k <> 0 Then
                Text = Mid(Text, 1, k - 1)
            End If
            '
            subs = vbNullString : ss = vbNullString
            str = vbNullString
            GrrSt = vbNullString
            grstr = vbNullString
            '
        End Sub
        ''' <summary>
        ''' Reads one line of the DXF file. rg keeps it raw and g gets the normalised form used for
        ''' comparisons; the raw copy matters for text values, whose form must survive. Once the EOF
        ''' marker has been read, filend stays 1 and later calls return an empty g without reading.
        ''' </summary>
        Public Sub getdxfg(ByRef rg As String, ByRef g As String, ByRef fl As Int16, ByRef filend As Int16)
            If filend = 1 Then
                g = vbNullString : Exit Sub
            End If
            g = LineInput(fl)
            rg = g
            LibGen.mikra(g)
            LibGen.dejikena(g)
            If g = "EOF" Then filend = 1
        End Sub
        ''' <summary>
        '''	  INSERTS DXF file to APL file
        ''' </summary>
        Public Sub InsertDXFtoAPL(ByRef fApl As String, ByRef xb As Single, _
                                  ByRef yb As Single, ByRef zb As Single, ByRef fDxf As String, _
                                  ByRef atr As Int16, ByRef BakRnd As Int16, ByRef LayerW As String, ByRef fEnd As Boolean)
            ' Subroutines are emulated with labels: a caller sets the matching *_Ret number and
            ' jumps, and the Select Case at the end of SetDefPallete, ResetValue, AddTojo,
            ' PutMatrix1 or TwoRecs jumps back to the label for that number. gr4 holds the group
            ' code, gr6 the normalised value and gr5 the raw value. Each code-0 pair first flushes
            ' the entity collected so far, then CheckEntityName opens the next one; other codes go
            ' to ReadValue.
            Dim pointsx(), pointsy(), pointsz() As Single
            Dim x0, y0, z0 As Single ' codes 10 20 30
            Dim xEnd, yEnd, zEnd As Single ' codes 11 21 31
            Dim x11, y11, z11 As Single ' second corner
            Dim x12, y12, z12 As Single ' third corner
            Dim x13, y13, z13 As Single ' fourth corner
            Dim exMinX, exMaxX, exMinY, exMaxY, exMinZ, exMaxZ As Single ' boundaries limits
            Dim bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ As Single
            Dim sx0, sy0, sz0, sx1, sy1, sz1 As Single
            Dim c1x, c1y, c1z, c2x, c2y, c2z, c3x, c3y, c3z, c4x, c4y, c4z As Single
            Dim radius, xsc, ysc, angle1, angle2, edgeFlags As Single
            Dim firstX, firstY, firstZ As Single
            Dim prevX, prevY, prevZ As Single
            Dim startWidth, endWidth, bulge, prevBulge As Single
            Dim styleWidth, styleHeight, textWidth, textHeight As Single
            Dim tbx1, tby1, tbz1, tbx2, tby2, tbz2 As Single
            Dim clrVal, blkLevel, elevation As Single
            Dim arcSteps, arcStep, startAng, endAng, ang, angN As Single
            Dim midX, midY, halfLen, sagitta, lineAng As Single
            Dim pPlusX, pPlusY, pMinusX, pMinusY, thirdX, thirdY As Single
            Dim angEnd, angPlus, angMinus, bulgeSign As Single
            Dim cenX, cenY, cenZ, cenR, midZ As Single
            Dim dotPos, pos As Single
            Dim grCode, vb2 As Single
            Dim BaX, BaY, BaZ As Single
            Dim skipCode, vb4, ZArrow As Single
            ' klisti is 1 for a closed polyline, taken from bit 1 of a code 70 flag; it adds the
            ' closing segment from the last vertex back to the first.
            Dim olwpoly, omline, klisti As Int16
            Dim filcounter, kfplok As Integer
            Dim counter, headerVarCount, styleCount, layerCount, maxNames As Int16
            Dim filend, fin, ANODE As Int16
            Dim sectionOn, headerOn, tablesOn, tableOn, styleOn, layerOn As Int16
            Dim blkSectOn, blockOn, blockStart, entitiesOn As Int16
            Dim insBaseOn, extMinOn, extMaxOn As Int16
            Dim pointOn, lineOn, circleOn, arcOn, textOn, insertOn, dimensionOn As Int16
            Dim solidOn, solidType, face3dOn, has4th As Int16
            Dim polylineOn, vertexCount As Int16
            Dim ukind, okadd1, segNo, styNo, ltNo, lcNo, styleNo, matOn, matRes, clrIndex, cirOk As Int16
            Dim btemp, fsNo As Int16
            Dim gr1, gr2, gr4, gr5, gr6, grDummy As String
            Dim polyStr, textStr, textStyle, layerName, layTag, fontName, strlp As String
            Dim fbakTemp As String = vbNullString
            Dim SetDefPallete_Ret, ResetValue_Ret, AddTojo_Ret, PutMatrix1_Ret, TwoRecs_Ret As Integer
            Dim Smatrix(,) As Single

            ' Both file names are required; nothing is opened otherwise.
            If fDxf = vbNullString Or fApl = vbNullString Then Exit Sub
            prgText.frmemory()
            '
            prgDxfApl.SetAplFile(fApl)
            prgDxfApl.OpenAplFile()
            '
            Dim Amatrix9(3, 3) As Single
            ' Layer filtering starts permissive; each code 8 inside ENTITIES sets goodlay again.
            modGlobals.goodlay = 1
            '
            If LayerW <> vbNullString Then LibGen.mikra(LayerW)
            '
            BaX = xb
            BaY = yb
            BaZ = zb
            ' vb4 stays 0 and is the default Y and Z whenever an X coordinate arrives, so a point
            ' that gives only X does not keep the previous entity's Y or Z.
            vb4 = 0
            ZArrow = 10000000
            ' The drawing extents are seeded by setdrawmaxmin before the header can override them
            ' with $EXTMIN and $EXTMAX.
            avDxfIn.prgSxd1.setdrawmaxmin(exMinX, exMaxX, exMinY, exMaxY, exMinZ, exMaxZ, ZArrow)
            ' skipCode -1 together with an empty strlp means no skip is pending at SkipCheck.
            skipCode = -1
            strlp = vbNullString
            klisti = 0
            counter = 0
            styleCount = 0
            ' The style and layer tables hold at most 30 entries; further entries are written into
            ' slot 30, replacing the one there.
            maxNames = 30
            layerCount = 0
            Dim styleNames(maxNames) As String
            Dim styleFonts(maxNames) As String
            Dim layerColors(maxNames) As String
            ' Option tables are reloaded on every import and released at the end, so each call
            ' sees the current option files.
            GetDxfSwp()
            GetLtypeNames()

            ANODE = 0
            '
            fin = FreeFile()
            FileOpen(fin, fDxf, OpenMode.Input)
            '
            sectionOn = 0
            entitiesOn = 0
            SetDefPallete_Ret = 1
            ' Start-up runs SetDefPallete and then ResetValue (return numbers 1 and 2), which ends
            ' at CheckEnd and so reads the first pair.
            GoTo SetDefPallete

Start_Reset:
            ResetValue_Ret = 2
            GoTo ResetValue

NextPair:
            If gr1 = LibMath.Chr(27) Then
                prgDxfApl.CloseAplFile()
                prgDxfApl.KillAplFile()
                LibFileIO.FileClose()
                fEnd = True
                Exit Sub
            End If
            ' Each pair takes two lines, the code and then the value; the value line is not read
            ' once the code line was the EOF marker.
            getdxfg(gr2, gr4, fin, filend)
            If filend = 0 Then
                getdxfg(gr5, gr6, fin, filend)
            End If
            ' grCode is the numeric group code; vb2 is the value evaluated as a number and serves
            ' for coordinates, sizes, angles and flags.
            grCode = LibMath.FnVal(gr4)
            vb2 = LibMath.FnDEval(gr6)
            ' In the header, the next code 9 variable name or a code 0 commits the point gathered
            ' for the previous $INSBASE, $EXTMIN or $EXTMAX. Example: caller xb 100 and a $INSBASE
            ' x of 20 give BaX 80, so a later entity at x 5 is placed at 85.
            If (grCode = 0 Or grCode = 9) AndAlso (sectionOn = 1 And headerOn = 1) Then
                If insBaseOn = 1 Then
                    BaX = BaX - x0
                    BaY = BaY - y0
                    BaZ = BaZ - z0
                    insBaseOn = 0
                ElseIf extMinOn = 1 Then
                    ' The extent values are stored as getvalue produced them, so with blockOn
                    ' still 0 they already include the BaX, BaY and BaZ offset that held when they
                    ' were read.
                    exMinX = x0
                    exMinY = y0
                    exMinZ = z0
                    extMinOn = 0
                ElseIf extMaxOn = 1 Then
                    exMaxX = x0
                    exMaxY = y0
                    exMaxZ = z0
                    extMaxOn = 0
                End If
            End If
            '
            If grCode <> 0 Then GoTo ReadValue
            ' Flushing happens only inside a section and either in ENTITIES or in a block of the
            ' BLOCKS section; elsewhere a code 0 only names the next item.
            If Not (sectionOn = 1 And (entitiesOn = 1 Or blockOn = 1 And blkSectOn = 1)) Then GoTo CheckEntityName
            '
            If lineOn = 1 Then
                ' LINE: one segment from codes 10/20/30 to 11/21/31. The bounds grow and the
                ' default attributes are restored before the new name in gr6 is examined.
                prgSxd.WriteSxdLine(x0, y0, z0, xEnd, yEnd, zEnd)
                LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x0, y0, z0, xEnd, yEnd, zEnd)
                lineOn = 0
                SetDefPallete_Ret = 3
                GoTo SetDefPallete
            End If
            '
            If face3dOn = 1 Then
                ' A triangular 3DFACE gives no fourth corner, so the third corner is repeated in
                ' its place.
                If has4th = 0 Then
                    x13 = x12
                    y13 = y12
                    z13 = z12
                End If
                ' With command 33 and a non-empty Z band, a face with any corner outside brZmin to
                ' brZmax is dropped; faces that are kept have Y and Z exchanged on every corner
                ' before drawing.
                If modGlobals.nCmnd = 33 Then
                    If modGlobals.brZmin <> modGlobals.brZmax AndAlso _
                        ((z0 < modGlobals.brZmin Or z0 > modGlobals.brZmax) OrElse _
                         (z11 < modGlobals.brZmin Or z11 > modGlobals.brZmax) OrElse _
                         (z12 < modGlobals.brZmin Or z12 > modGlobals.brZmax) OrElse _
                         (z13 < modGlobals.brZmin Or z13 > modGlobals.brZmax)) Then
                        GoTo SkipFace
                    End If
                    LibMath.Swap(y0, z0)
                    LibMath.Swap(y11, z11)
                    LibMath.Swap(y12, z12)
                    LibMath.Swap(y13, z13)
                End If
                ' Plane mode is switched on only around the face's polyline and switched off at
                ' SkipFace, which dropped faces also pass through.
                prgSxd.SetPlaneOn(1)
                polyStr = vbNullString
                sx0 = x0
                sy0 = y0
                sz0 = z0
                sx1 = x11
                sy1 = y11
                sz1 = z11
                ' Set bits of code 70 hide edges: 1 hides first-to-second, 2 second-to-third, 4
                ' third-to-fourth (third-to-first on a triangle) and 8 fourth-to-first. With
                ' edgeFlags 5 on a quad, only the second and fourth edges are drawn.
                If (edgeFlags And 1) = 0 Then
                    AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                End If
                sx0 = x11
                sy0 = y11
                sz0 = z11
                sx1 = x12
                sy1 = y12
                sz1 = z12
                If (edgeFlags And 2) = 0 Then
                    AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                End If
                If has4th = 1 Then
                    sx0 = x12
                    sy0 = y12
                    sz0 = z12
                    sx1 = x13
                    sy1 = y13
                    sz1 = z13
                    If (edgeFlags And 4) = 0 Then
                        AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                    End If
                    sx0 = x13
                    sy0 = y13
                    sz0 = z13
                    sx1 = x0
                    sy1 = y0
                    sz1 = z0
                    If (edgeFlags And 8) = 0 Then
                        AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                    End If
                Else
                    sx0 = x12
                    sy0 = y12
                    sz0 = z12
                    sx1 = x0
                    sy1 = y0
                    sz1 = z0
                    If (edgeFlags And 4) = 0 Then
                        AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                    End If
                End If
                ' All visible edges of the face are written as one polyline.
                PutPolyline(polyStr, ukind)
' A 3DFACE also sets solidOn in StartSolid; clearing it here keeps the SOLID outline branch from
' drawing the same corners on a later flush.
SkipFace:
                prgSxd.SetPlaneOn(0)
                face3dOn = 0
                edgeFlags = 0
                solidOn = 0
                has4th = 0
                SetDefPallete_Ret = 10
                GoTo SetDefPallete
            End If
            '
            If solidOn = 1 Then
                prgSxd.WriteSxdLine(x0, y0, z0, x11, y11, z11)
                LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x0, y0, z0, x11, y11, z11)
                ' A SOLID lists its corners in the DXF zigzag order, so for a four-corner SOLID
                ' the third and fourth are exchanged to trace the outline; a TRACE has solidType 0
                ' and keeps its order.
                If solidType = 1 And has4th = 1 Then
                    LibMath.Swap(x12, x13)
                    LibMath.Swap(y13, y12)
                    LibMath.Swap(z13, z12)
                End If
                prgSxd.WriteSxdLine(x11, y11, z11, x12, y12, z12)
                LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x11, y11, z11, x12, y12, z12)
                If has4th = 1 Then
                    prgSxd.WriteSxdLine(x12, y12, z12, x13, y13, z13)
                    LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x12, y12, z12, x13, y13, z13)
                    prgSxd.WriteSxdLine(x13, y13, z13, x0, y0, z0)
                    LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x13, y13, z13, x0, y0, z0)
                Else
                    prgSxd.WriteSxdLine(x12, y12, z12, x0, y0, z0)
                    LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x12, y12, z12, x0, y0, z0)
                End If
                solidOn = 0
                has4th = 0
                SetDefPallete_Ret = 11
                GoTo SetDefPallete
            End If
            '
            If pointOn = 1 Then
                ' A POINT is written as a zero-length line, so it still reaches the output and the
                ' bounds.
                prgSxd.WriteSxdLine(x0, y0, z0, x0, y0, z0)
                LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, x0, y0, z0, x0, y0, z0)
                pointOn = 0
                SetDefPallete_Ret = 12
                GoTo SetDefPallete
            End If
            '
            If circleOn = 1 Then
                ' All circle points get vb4, so circles are drawn at Z 0 whatever code 30 held.
                c3z = vb4
                c4z = vb4
                c1z = vb4
                c2z = vb4
                ' MakeCircle3Points derives four points on the circle from the centre and radius;
                ' they are passed to WriteSxdArc as c3, c4, c1, c2, and only c3 and c4 are fed to
                ' the bounds.
                avDxfIn.prgSxd1.MakeCircle3Points(x0, y0, radius, c1x, c1y, c2x, c2y, c3x, c3y, c4x, c4y)
                ukind = 0
                prgSxd.WriteSxdArc(c3x, c3y, c3z, c4x, c4y, c4z, c1x, c1y, c1z, c2x, c2y, c2z)
                LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, c3x, c3y, c3z, c4x, c4y, c4z)
                circleOn = 0
                SetDefPallete_Ret = 13
                GoTo SetDefPallete
            End If
            '
            If arcOn = 1 Then
                sz0 = z0
                sz1 = z0
                ' 72 steps give 5 degrees per step. Example: angle1 350 and angle2 10 give endAng
                ' 370, so ang runs 350, 355, 360, 365, 370, and angN maps the last two back to 5
                ' and 10.
                arcSteps = 72
                arcStep = 360 / arcSteps
                startAng = angle1
                endAng = angle2
                segNo = 0
                ' DXF arcs run counter-clockwise from code 50 to code 51, so an end angle below
                ' the start is moved up by a full turn.
                If endAng < startAng Then
                    endAng = endAng + 360
                End If
                For ang = startAng To endAng Step arcStep
                    segNo = segNo + 1
                    angN = ang
                    If angN > 360 Then
                        angN = angN - 360
                    End If
                    sx1 = x0 + radius * LibMath.FnCos(angN)
                    sy1 = y0 + radius * LibMath.FnSin(angN)
                    ' The first sample only seeds the start point; every later one adds the chord
                    ' from the previous sample.
                    If segNo > 1 Then
                        AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                    End If
                    sx0 = sx1
                    sy0 = sy1
                    sz0 = sz1
                Next
                ' A last chord ends exactly at angle2, in case the stepped loop stopped short; if
                ' the last sample already equals it, AddpolyStr drops the zero-length chord.
                sx1 = x0 + radius * LibMath.FnCos(angle2)
                sy1 = y0 + radius * LibMath.FnSin(angle2)
                AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                PutPolyline(polyStr, ukind)
                arcOn = 0
                SetDefPallete_Ret = 16
                GoTo SetDefPallete
            End If
            '
            If olwpoly = 1 Or omline = 1 Then
                ' LWPOLYLINE or MLINE flush: the arrays are trimmed to filcounter so their upper
                ' bound equals the vertex count; 7 vertices in arrays preallocated to 10 leave
                ' indexes 0 to 7, with 0 unused.
                If filcounter <> 0 Then
                    ReDim Preserve pointsx(filcounter)
                    ReDim Preserve pointsy(filcounter)
                    ReDim Preserve pointsz(filcounter)
                    If CyrazoPolyLineFromVertices(pointsx, pointsy, pointsz, polyStr, klisti) Then
                        ' The elevation is set from the first vertex's Z and code 38 only while
                        ' this polyline is written, then reset to 0 so later entities are
                        ' unaffected.
                        prgSxd.SetElevation(pointsz(1), elevation)
                        PutPolyline(polyStr, ukind)
                        prgSxd.SetElevation(0, 0)
                    End If
                End If
                ' The vertex arrays and polyline flags are cleared here rather than in ResetValue,
                ' because this path goes straight to CheckEntityName.
                pointsx = Nothing
                pointsy = Nothing
                pointsz = Nothing
                polyStr = vbNullString
                olwpoly = 0
                omline = 0
                elevation = 0
                filcounter = 0
                GoTo CheckEntityName
            End If
            '
            If Not (vertexCount <> 0 And polylineOn = 1) Then GoTo CheckText
            ' A width is applied only when both code 40 and code 41 of the POLYLINE header are
            ' non-zero.
            If startWidth <> 0 And endWidth <> 0 Then
                prgSxd.SetWidth(2)
            End If
            ' The first vertex is kept so SEQEND can close the polyline back to it.
            If vertexCount = 1 Then
                firstX = x0
                firstY = y0
                firstZ = z0
            Else
                sx0 = prevX
                sy0 = prevY
                sz0 = prevZ
                sx1 = x0
                sy1 = y0
                sz1 = z0
                ' The bulge belongs to the vertex the segment starts from, so prevBulge decides
                ' between a straight segment and an arc built at AddTojo.
                If prevBulge = 0 Then
                    AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                Else
                    AddTojo_Ret = 19
                    GoTo AddTojo
                End If
            End If
' The bulge of the vertex just flushed becomes prevBulge for the segment that will start at it,
' and bulge is cleared for the next vertex.
AfterVertex:
            prevX = x0
            prevY = y0
            prevZ = z0
            prevBulge = bulge
            bulge = 0
            GoTo CheckEntityName

CheckText:
            ' TEXT is drawn only when a code 1 string was read; an empty text is skipped.
            If Not (textOn = 1 And textStr <> vbNullString) Then GoTo CheckInsert
            'text style file
            If textStyle <> vbNullString Then
                For styNo = 1 To styleCount
                    If textStyle = styleNames(styNo) Then
                        textStyle = styleFonts(styNo)
                        Exit For
                    End If
                Next styNo
            ElseIf styleCount <> 1 Then
                textStyle = styleFonts(1)
            End If
            ' The swap table is keyed by that font name, so the characters are rewritten to suit
            ' the font.
            MetatropiDxfText(textStyle, textStr)
            ' Every text is ended with Chr(13) before writing.
            textStr = textStr & LibMath.Chr(13)
            textStyle = vbNullString
            ' Style 1 is always used for drawing; InfoTextStyle returns its nominal width and
            ' height, which the sizes below are divided by.
            styleNo = 1
            avDxfIn.prgSxd.InfoTextStyle(styleNo, styleWidth, styleHeight)
            ' Code 40 is stored in radius, so the text height is it over the style height: height
            ' 2.5 with styleHeight 10 gives a factor of 0.25, and the width uses the same factor.
            textHeight = radius / styleHeight
            textWidth = textHeight
            ' The matrix starts as identity and is rotated by code 50 about the insertion point
            ' only when that angle is non-zero; matOn tells WriteSxdText whether to apply it.
            LibMath.MATidn(Amatrix9)
            matOn = 0
            If angle1 <> 0 Then
                LibMath.Rot2dMat(angle1, x0, y0, 0, Amatrix9)
                matOn = 1
            End If
            ' PutMatrix1 adds the code 41/42 scale when it is not 1, then returns to DrawText.
            PutMatrix1_Ret = 20
            GoTo PutMatrix1
DrawText:
            ukind = 0
            prgSxd.WriteSxdText(styleNo, textStr, x0, y0, z0, textWidth, textHeight, matOn, Amatrix9)
            ' The text's border box is computed from the same sizes and matrix, so the bounds
            ' cover the drawn text.
            avDxfIn.prgSxd.GetTextBorder(textStr, x0, y0, z0, textWidth, textHeight, styleWidth, styleHeight, Amatrix9, tbx1, tby1, tbz1, tbx2, tby2, tbz2)
            LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, tbx1, tby1, tbz1, tbx2, tby2, tbz2)
            textStr = vbNullString
            textOn = 0
            dimensionOn = 0
            SetDefPallete_Ret = 21
            GoTo SetDefPallete

CheckInsert:
            ' INSERT and DIMENSION carry no geometry here: the flush only restores the default
            ' attributes and clears their flags.
            If insertOn <> 1 Then GoTo CheckBlock
            insertOn = 0
            SetDefPallete_Ret = 22
            GoTo SetDefPallete
AfterInsert:
            If dimensionOn <> 1 Then GoTo CheckEntityName
            dimensionOn = 0
            GoTo CheckEntityName

CheckBlock:
            ' Inside a block definition outside ENTITIES, the default attributes are restored
            ' before the next name is examined.
            If blockOn = 1 And blkLevel = 0 And entitiesOn = 0 Then
                SetDefPallete_Ret = 23
                GoTo SetDefPallete
            End If

CheckEntityName:
            ' Section and table markers only set flags; entity names first clear the collected
            ' values through ResetValue and then set their own flag.
            If gr6 = "SECTION" Then
                sectionOn = 1
                GoTo SkipCheck
            End If
            If gr6 = "ENDSEC" Then
                sectionOn = 0
                ' At the end of ENTITIES the block flags are cleared too, because ENTITIES itself
                ' set blkSectOn and blockOn.
                If entitiesOn = 1 Then
                    blkSectOn = 0
                    blockOn = 0
                    entitiesOn = 0
                    GoTo EndBlock
                End If
                If headerOn = 1 Then
                    headerOn = 0
                End If
                If blkSectOn = 1 Then
                    blkSectOn = 0
                End If
                If tablesOn = 1 Then
                    tablesOn = 0
                    styleOn = 0
                End If
                ResetValue_Ret = 24
                GoTo ResetValue
            End If
            If gr6 = "TABLE" Then
                tableOn = 1
                GoTo SkipCheck
            End If
            If gr6 = "ENDTAB" Then
                tableOn = 0
                GoTo SkipCheck
            End If
            ' blockStart marks that the next code 2 is the block's name, which CheckBlockName
            ' consumes.
            If gr6 = "BLOCK" Then
                blockOn = 1
                blockStart = 1
                GoTo SkipCheck
            End If
            If Not (gr6 = "ENDBLK" Or gr6 = "ENDBLOCK") Then GoTo CheckPoint
EndBlock:
            blockOn = 0
            GoTo SkipCheck

CheckPoint:
            If gr6 <> "POINT" Then GoTo CheckLine
            ResetValue_Ret = 25
            GoTo ResetValue
StartPoint:
            pointOn = 1
            GoTo SkipCheck

CheckLine:
            ' LINE and 3DLINE share the same collection and flush.
            If Not (gr6 = "LINE" Or gr6 = "3DLINE") Then GoTo CheckLwPoly
            ResetValue_Ret = 26
            GoTo ResetValue
StartLine:
            lineOn = 1
            GoTo SkipCheck

CheckLwPoly:
            ' LWPOLYLINE and MLINE collect vertices into arrays instead of drawing each segment.
            If Not (gr6 = "LWPOLYLINE" Or gr6 = "MLINE") Then GoTo CheckDimension
            ResetValue_Ret = 27
            GoTo ResetValue
StartLwPoly:
            klisti = 0
            elevation = 0
            If gr6 = "MLINE" Then
                omline = 1
            Else
                olwpoly = 1
            End If
            polyStr = vbNullString
            filcounter = 0
            kfplok = 0
            ' The arrays start with only slot 0; code 90 or 72 preallocates them, and the vertex
            ' handler grows them when needed.
            ReDim pointsx(kfplok)
            ReDim pointsy(kfplok)
            ReDim pointsz(kfplok)
            GoTo SkipCheck

CheckDimension:
            If gr6 <> "DIMENSION" Then GoTo CheckCircle
            ResetValue_Ret = 28
            GoTo ResetValue
StartDimension:
            ' DIMENSION also sets insertOn so its flush takes the INSERT path, which clears both
            ' flags.
            insertOn = 1
            dimensionOn = 1
            GoTo SkipCheck

CheckCircle:
            If gr6 <> "CIRCLE" Then GoTo CheckArc
            ResetValue_Ret = 29
            GoTo ResetValue
StartCircle:
            circleOn = 1
            GoTo SkipCheck

CheckArc:
            If gr6 <> "ARC" Then GoTo CheckTextEnt
            ResetValue_Ret = 30
            GoTo ResetValue
StartArc:
            arcOn = 1
            polyStr = vbNullString
            GoTo SkipCheck

CheckTextEnt:
            If gr6 <> "TEXT" Then GoTo CheckInsertEnt
            ResetValue_Ret = 31
            GoTo ResetValue
StartText:
            textOn = 1
            textStr = vbNullString
            GoTo SkipCheck

CheckInsertEnt:
            If gr6 <> "INSERT" Then GoTo CheckSolid
            ResetValue_Ret = 32
            GoTo ResetValue
StartInsert:
            insertOn = 1
            GoTo SkipCheck

CheckSolid:
            ' SOLID, 3DFACE and TRACE share one start: solidOn is set for all three, solidType
            ' marks SOLID and face3dOn marks 3DFACE.
            If Not (gr6 = "SOLID" Or gr6 = "3DFACE" Or gr6 = "TRACE") Then GoTo CheckPolyline
            ResetValue_Ret = 33
            GoTo ResetValue
StartSolid:
            solidOn = 1
            solidType = 0
            face3dOn = 0
            edgeFlags = 0
            If gr6 = "SOLID" Then
                solidType = 1
            End If
            If gr6 = "3DFACE" Then
                face3dOn = 1
            End If
            GoTo SkipCheck

CheckPolyline:
            If gr6 <> "POLYLINE" Then GoTo CheckVertex
            ResetValue_Ret = 34
            GoTo ResetValue
StartPolyline:
            polylineOn = 1
            startWidth = 0
            endWidth = 0
            vertexCount = 0
            klisti = 0
            polyStr = vbNullString
            GoTo SkipCheck

CheckVertex:
            ' VERTEX is counted only inside a POLYLINE; a stray one is ignored.
            If gr6 = "VERTEX" Then
                If polylineOn = 1 Then
                    vertexCount = vertexCount + 1
                End If
                GoTo SkipCheck
            End If
            If gr6 <> "SEQEND" Then GoTo CheckTable
            If polylineOn <> 1 Then GoTo SkipCheck
            ' A closed POLYLINE gets the segment from the last vertex back to the first, straight
            ' or as an arc by the last bulge.
            If sectionOn = 1 And (entitiesOn = 1 Or blockOn = 1) And klisti = 1 Then
                sx0 = prevX
                sy0 = prevY
                sz0 = prevZ
                sx1 = firstX
                sy1 = firstY
                sz1 = firstZ
                If prevBulge = 0 Then
                    AddpolyStr(polyStr, ukind, sx0, sy0, sz0, sx1, sy1, sz1, bMinZ, bMinY, bMinX, bMaxX, bMaxY, bMaxZ, okadd1)
                Else
                    AddTojo_Ret = 36
                    GoTo AddTojo
                End If
            End If
EndPolyline:
            ' The polyline is written once at SEQEND, and its state is reset before the default
            ' attributes are restored.
            PutPolyline(polyStr, ukind)
            vertexCount = 0
            polylineOn = 0
            startWidth = 0
            endWidth = 0
            klisti = 0
            prevBulge = 0
            ResetValue_Ret = 38
            GoTo ResetValue
AfterSeqEnd:
            SetDefPallete_Ret = 39
            GoTo SetDefPallete

CheckTable:
            ' STYLE and LAYER set their flags only inside a table, so the same names elsewhere are
            ' ignored.
            If gr6 = "STYLE" And tableOn = 1 Then
                styleOn = 1
                GoTo SkipCheck
            End If
            If gr6 = "LAYER" And tableOn = 1 Then
                layerOn = 1
                GoTo SkipCheck
            End If
            ' An EOF name ends the main loop after this pair.
            If gr6 <> "EOF" Then GoTo SkipCheck
            filend = 1
            GoTo SkipCheck

ReadValue:
            ' Text takes the raw value in gr5 so the string keeps its original form; normalisation
            ' would change it.
            If grCode = 1 And textOn = 1 Then
                textStr = gr5
                GoTo SkipCheck
            End If
            ' layerOn 2 marks that this LAYER entry has its name, so its code 62 is stored as the
            ' layer colour.
            If grCode = 2 And layerOn = 1 Then
                layerOn = 2
                layerName = gr6
                GoTo SkipCheck
            End If
            ' Each code 2 in the STYLE table starts a new style entry; its code 3 font fills the
            ' same slot.
            If grCode = 2 And styleOn = 1 And textOn = 0 Then
                styleCount = styleCount + 1
                If styleCount > maxNames Then
                    styleCount = maxNames
                End If
                styleNames(styleCount) = gr6
                GoTo SkipCheck
            End If
            ' The font file name is cut at the first dot: "romans.shx" becomes "romans". A name
            ' that starts with a dot is kept whole.
            If grCode = 3 And styleOn = 1 And textOn = 0 Then
                fontName = gr6
                dotPos = modUpgradeFunctions.InStr(fontName, ".")
                If dotPos > 1 Then
                    fontName = Mid(fontName, 1, dotPos - 1)
                End If
                styleFonts(styleCount) = fontName
                fontName = vbNullString
                GoTo SkipCheck
            End If
            ' A code 2 outside text names a section after SECTION; each one clears the collected
            ' values first.
            If Not (grCode = 2 And textOn = 0) Then GoTo ReadCodes
            If gr6 = "HEADER" Then
                headerOn = 1
                ResetValue_Ret = 40
                GoTo ResetValue
            End If
            If gr6 = "BLOCKS" Then
                blkSectOn = 1
                ResetValue_Ret = 41
                GoTo ResetValue
            End If
            If gr6 = "TABLES" Then
                tablesOn = 1
                ResetValue_Ret = 42
                GoTo ResetValue
            End If
            If gr6 <> "ENTITIES" Then GoTo CheckBlockName
            ' ENTITIES also sets blkSectOn, which the ENDSEC handler and the block tests rely on.
            blkSectOn = 1
            ResetValue_Ret = 43
            GoTo ResetValue
StartEntities:
            blockOn = 1
            entitiesOn = 1
            blockStart = 0
            ' The bounds are seeded inverted from the header extents, min from the max and max
            ' from the min, before any entity is added.
            bMinX = exMaxX
            bMaxX = exMinX
            bMinY = exMaxY
            bMaxY = exMinY
            bMinZ = exMaxZ
            bMaxZ = exMinZ
            GoTo SkipCheck

CheckBlockName:
            ' The first code 2 after BLOCK is the block name, which is consumed here without other
            ' effect.
            If blkSectOn = 1 And blockOn = 1 And entitiesOn = 0 And blockStart = 1 Then
                blockStart = 0
                GoTo SkipCheck
            End If
            GoTo SkipCheck

ReadCodes:
            ' After $DIMTXT, $DIMSCALE or $DIMTSZ, the next code 40 is their value; ANODE swallows
            ' it so it does not become a radius or width.
            If grCode = 40 And ANODE = 1 Then
                ANODE = 0
            ElseIf grCode = 40 And ANODE = 2 Then
                ANODE = 0
            ElseIf grCode = 40 And ANODE = 3 Then
                ANODE = 0
            ElseIf grCode = 40 And polylineOn = 1 Then
                startWidth = vb2
            ElseIf grCode = 41 And polylineOn = 1 Then
                endWidth = vb2
            ElseIf grCode = 62 Then
                ' In a LAYER entry the colour is stored as Str(value) followed by the bracketed
                ' name: colour 5 for layer WALLS gives " 5[WALLS]", since Str puts a space before
                ' a positive number.
                If layerOn = 2 Then
                    layerCount = layerCount + 1
                    If layerCount > maxNames Then
                        layerCount = maxNames
                    End If
                    LibGen.dejikena(layerName)
                    LibGen.mikra(layerName)
                    layerColors(layerCount) = Str(vb2) & "[" & layerName & "]"
                Else
                    ' Any other code 62 sets the current entity colour through ColorDxf.
                    clrVal = vb2
                    ColorDxf(clrVal, clrIndex, BakRnd)
                End If
            ElseIf grCode = 6 And lineOn = 1 And maxStyle <> 0 Then
                LibGen.dejikena(gr6)
                LibGen.mikra(gr6)
                For ltNo = 1 To maxStyle
                    If LtypeN(ltNo) = gr6 Then
                        prgSxd.SetStyle(ltNo)
                    End If
                Next ltNo
            ElseIf grCode = 7 And textOn = 1 Then
                textStyle = gr6
            ElseIf grCode = 8 And entitiesOn = 1 Then
                modGlobals.goodlay = 1
                LibGen.dejikena(gr6)
                LibGen.mikra(gr6)
                layTag = "[" & gr6 & "]"
                If LayerW <> vbNullString AndAlso modUpgradeFunctions.InStr(LayerW, layTag) = 0 Then
                    modGlobals.goodlay = 0
                End If
                If modGlobals.goodlay = 1 Then
                    ' A passing layer takes its table colour: in " 3[DOOR]" the tag starts at 3,
                    ' so Val(" 3") gives colour 3.
                    For lcNo = 1 To layerCount
                        pos = modUpgradeFunctions.InStr(layerColors(lcNo), layTag)
                        If pos > 1 Then
                            clrVal = Val(Mid(layerColors(lcNo), 1, pos - 1))
                            ColorDxf(clrVal, clrIndex, BakRnd)
                        End If
                    Next lcNo
                End If
            ElseIf grCode = 9 Then
                ' *****BASE POINT******
                headerVarCount = 6
                If gr6 = "$DIMTXT" Then
                    ANODE = 1
                    counter = counter + 1
                ElseIf gr6 = "$DIMSCALE" Then
                    ANODE = 2
                    counter = counter + 1
                ElseIf gr6 = "$DIMTSZ" Then
                    ANODE = 3
                    counter = counter + 1
                ElseIf gr6 = "$EXTMIN" Then
                    extMinOn = 1
                    counter = counter + 1
                ElseIf gr6 = "$EXTMAX" Then
                    extMaxOn = 1
                    counter = counter + 1
                ElseIf gr6 = "$INSBASE" Then
                    insBaseOn = 1
                    counter = counter + 1
                ElseIf counter = headerVarCount And Mid(gr6, 1, 1) = "$" Then
                    skipCode = 0
                    strlp = "ENDSEC"
                End If
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 12 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, x12)
                y12 = vb4
                z12 = vb4
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 22 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, y12)
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 32 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, z12)
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 11 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, x11)
                y11 = vb4
                z11 = vb4
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 21 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, y11)
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 31 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, z11)
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 13 Then
                ' Only a code 13 marks a fourth corner; without it the shape is drawn as a
                ' triangle.
                If solidOn = 1 Then
                    has4th = 1
                End If
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, x13)
                y13 = vb4
                z13 = vb4
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 23 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, y13)
            ElseIf (dimensionOn = 1 Or solidOn = 1) And grCode = 33 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, z13)
            ElseIf grCode = 10 And olwpoly = 1 Or grCode = 11 And omline = 1 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, x0)
                y0 = vb4
                z0 = vb4
                filcounter = filcounter + 1
                ' The arrays grow by one when the vertex count passes the preallocated size.
                If filcounter > kfplok Then
                    ReDim Preserve pointsx(filcounter)
                    ReDim Preserve pointsy(filcounter)
                    ReDim Preserve pointsz(filcounter)
                End If
                pointsx(filcounter) = x0
                pointsy(filcounter) = y0
                pointsz(filcounter) = z0
            ElseIf grCode = 20 And olwpoly = 1 Or grCode = 21 And omline = 1 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, y0)
                pointsy(filcounter) = y0
            ElseIf grCode = 30 And olwpoly = 1 Or grCode = 31 And omline = 1 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, z0)
                pointsz(filcounter) = z0
            ElseIf grCode = 10 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, x0)
                y0 = vb4
                z0 = vb4
            ElseIf grCode = 20 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, y0)
            ElseIf grCode = 30 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, z0)
            ElseIf grCode = 11 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaX, xEnd)
                yEnd = vb4
                zEnd = vb4
            ElseIf grCode = 21 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaY, yEnd)
            ElseIf grCode = 31 Then
                getvalue(blockOn, entitiesOn, insBaseOn, vb2, BaZ, zEnd)
            ElseIf grCode = 40 Then
                radius = vb2
            ElseIf grCode = 41 Then
                xsc = vb2
            ElseIf grCode = 42 And polylineOn = 1 Then
                bulge = vb2
            ElseIf grCode = 42 Then
                ysc = vb2
            ElseIf grCode = 50 Then
                angle1 = vb2
            ElseIf grCode = 51 Then
                angle2 = vb2
            ElseIf grCode = 70 And face3dOn = 1 Then
                edgeFlags = vb2
            ElseIf grCode = 70 And (polylineOn = 1 And vertexCount = 0 Or olwpoly = 1) Then
                If (vb2 And 1) <> 0 Then
                    klisti = 1
                End If
            ElseIf grCode = 90 And olwpoly = 1 Then
                ' Code 90 gives the LWPOLYLINE vertex count and code 72 the MLINE one; both
                ' preallocate through VertexPrealloc.
                kfplok = VertexPrealloc(vb2)
                ReDim pointsx(kfplok)
                ReDim pointsy(kfplok)
                ReDim pointsz(kfplok)
            ElseIf grCode = 72 And omline = 1 Then
                kfplok = VertexPrealloc(vb2)
                ReDim pointsx(kfplok)
                ReDim pointsy(kfplok)
                ReDim pointsz(kfplok)
            ElseIf grCode = 38 And olwpoly = 1 Then
                elevation = vb2
            End If

SkipCheck:
            ' Three skip forms: a code and a value together, a code alone or a value alone. Each
            ' reads pairs through TwoRecs until its stop condition holds.
            If Not (skipCode <> -1 And strlp <> vbNullString) Then GoTo CheckSkipCode
            GoTo SkipLoop1
SkipTo1:
            TwoRecs_Ret = 46
            GoTo TwoRecs
SkipLoop1:
            ' Both conditions are combined: the skip stops at the first pair with the code or with
            ' the value.
            If Not (LibMath.FnVal(gr4) = skipCode) And gr6 <> strlp Then GoTo SkipTo1
            skipCode = -1
            strlp = vbNullString
            ' The pair that ends a skip is not processed further; the main loop continues with the
            ' pair after it.
            GoTo PairDone

CheckSkipCode:
            If skipCode = -1 Then GoTo CheckSkipStr
            GoTo SkipLoop2
SkipTo2:
            TwoRecs_Ret = 47
            GoTo TwoRecs
SkipLoop2:
            ' Skips pairs until one has the group code in skipCode.
            If LibMath.FnVal(gr4) <> skipCode Then GoTo SkipTo2
            skipCode = -1
            GoTo PairDone

CheckSkipStr:
            If strlp = vbNullString Then GoTo PairDone
            GoTo SkipLoop3
SkipTo3:
            TwoRecs_Ret = 48
            GoTo TwoRecs
SkipLoop3:
            ' Skips pairs until one has the value in strlp.
            If gr6 <> strlp Then GoTo SkipTo3
            strlp = vbNullString

PairDone:
            ' frmemory runs after every pair.
            prgText.frmemory()
CheckEnd:
            ' The loop runs until getdxfg or an EOF name sets filend.
            If filend = 0 Then GoTo NextPair

            ' Both files are closed before the module tables are released.
            LibFileIO.FileClose(fin)
            prgDxfApl.CloseAplFile()

            textStyle = vbNullString
            If btemp = 1 Then
                LibFileIO.FileClose(fsNo)
                btemp = 0
            End If
            LibFileIO.DeleteFile(fbakTemp)

            ' The shared swap and linetype tables are cleared so the next import reads them again.
            If maxswp <> 0 Then
                SwpStr = Nothing
                maxswp = 0
            End If
            If maxStyle <> 0 Then LtypeN = Nothing

            styleNames = Nothing
            styleFonts = Nothing
            layerColors = Nothing
            Amatrix9 = Nothing
            prgText.frmemory()
            Exit Sub

PutMatrix1:
            ' Scaling is added only when code 41 or 42 set a value other than 1; the product of
            ' the scale and the rotation matrix is stored back into Amatrix9 and matOn is set.
            If xsc <> 1 Or ysc <> 1 Then
                ReDim Smatrix(3, 3)
                LibMath.MATidn(Smatrix)
                Smatrix(1, 1) = xsc
                Smatrix(2, 2) = ysc
                matRes = 0
                LibMath.MATmul(Smatrix, Amatrix9, matRes)
                LibMath.MATputres(Amatrix9, matRes)
                Smatrix = Nothing
                prgText.frmemory()
                matOn = 1
            End If
            Select Case PutMatrix1_Ret
                Case 20
                    GoTo DrawText
            End Select
            MsgBox("PutMatrix1_Ret error at InsertDXFtoAPL")

TwoRecs:
            ' Reads one pair for a skip loop, keeping only the normalised code and value.
            getdxfg(grDummy, gr4, fin, filend)
            If filend = 0 Then
                getdxfg(grDummy, gr6, fin, filend)
            End If
            Select Case TwoRecs_Ret
                Case 46
                    GoTo SkipLoop1
                Case 47
                    GoTo SkipLoop2
                Case 48
                    GoTo SkipLoop3
            End Select
            MsgBox("TwoRecs_Ret error at InsertDXFtoAPL")

ResetValue:
            ' Clears every per-entity value and flag before a new entity or section. POLYLINE
            ' state (polylineOn, vertexCount, previous vertex and bulge) is not touched, so it
            ' survives across the vertices.
            x0 = 0
            y0 = 0
            z0 = 0
            xEnd = 0
            yEnd = 0
            zEnd = 0
            radius = 0
            x12 = 0
            y12 = 0
            z12 = 0
            x11 = 0
            y11 = 0
            z11 = 0
            x13 = 0
            y13 = 0
            z13 = 0
            has4th = 0
            ' Scales reset to 1, so PutMatrix1 does nothing unless codes 41 or 42 arrive.
            xsc = 1
            ysc = 1
            angle1 = 0
            angle2 = 0
            pointOn = 0
            lineOn = 0
            circleOn = 0
            arcOn = 0
            insertOn = 0
            textOn = 0
            dimensionOn = 0
            solidOn = 0
            face3dOn = 0
            edgeFlags = 0
            layerOn = 0
            layerName = vbNullString
            olwpoly = 0
            filcounter = 0
            omline = 0
            elevation = 0
            ' Return numbers map to the step after each caller's jump.
            Select Case ResetValue_Ret
                Case 2
                    GoTo CheckEnd
                Case 24
                    GoTo SkipCheck
                Case 25
                    GoTo StartPoint
                Case 26
                    GoTo StartLine
                Case 27
                    GoTo StartLwPoly
                Case 28
                    GoTo StartDimension
                Case 29
                    GoTo StartCircle
                Case 30
                    GoTo StartArc
                Case 31
                    GoTo StartText
                Case 32
                    GoTo StartInsert
                Case 33
                    GoTo StartSolid
                Case 34
                    GoTo StartPolyline
                Case 38
                    GoTo AfterSeqEnd
                Case 40, 41, 42
                    GoTo SkipCheck
                Case 43
                    GoTo StartEntities
            End Select
            MsgBox("ResetValue_Ret error at InsertDXFtoAPL")

AddTojo:
            ' A chord whose two ends share X and Y has no arc; the vertex is passed over.
            If sx0 = sx1 And sy0 = sy1 Then
                Select Case AddTojo_Ret
                    Case 19
                        GoTo AfterVertex
                    Case 36
                        GoTo EndPolyline
                End Select
                MsgBox("AddTojo_Ret error at InsertDXFtoAPL")
            End If
            ' The arc's third point lies on the perpendicular through the chord midpoint, at a
            ' distance of the bulge times half the chord, since a DXF bulge is that ratio.
            avDxfIn.prgSxd1.LineCenter(sx0, sy0, sx1, sy1, midX, midY)
            avDxfIn.prgSxd1.Distance(sx0, sy0, midX, midY, halfLen)
            sagitta = prevBulge * halfLen
            ' lineAng is measured from the Y axis, so a chord with no Y change takes 90 directly.
            If LibMath.Fnzero(midY - sy0) = 1 Then
                lineAng = 90
            Else
                lineAng = LibMath.FnArcTan((midX - sx0) / (midY - sy0))
            End If
            ' Two candidates sit on each side of the chord. Example, in degrees as elsewhere here:
            ' chord (0,0) to (2,0) with bulge 1 gives midpoint (1,0), sagitta 1 and lineAng 90, so
            ' pPlus is (1,-1) and pMinus is (1,1).
            pPlusX = midX + sagitta * LibMath.FnSin(lineAng + 90)
            pPlusY = midY + sagitta * LibMath.FnCos(lineAng + 90)
            pMinusX = midX + sagitta * LibMath.FnSin(lineAng - 90)
            pMinusY = midY + sagitta * LibMath.FnCos(lineAng - 90)
            avDxfIn.prgSxd1.FindRealAngle(sx1, sy1, sx0, sy0, angEnd)
            avDxfIn.prgSxd1.FindRealAngle(pPlusX, pPlusY, sx0, sy0, angPlus)
            avDxfIn.prgSxd1.FindRealAngle(pMinusX, pMinusY, sx0, sy0, angMinus)
            thirdX = pPlusX
            thirdY = pPlusY
            bulgeSign = Math.Sign(prevBulge)
            ' The side is chosen by the bulge sign and by comparing each candidate's angle from
            ' the start with the chord's angle: positive bulge takes pMinus when its angle is
            ' below the chord's, and negative bulge takes pMinus when pPlus's angle is below it.
            If bulgeSign = 1 And angMinus < angEnd Or bulgeSign = -1 And angPlus < angEnd Then
                thirdX = pMinusX
                thirdY = pMinusY
            End If
            ' When a circle through start, end and the chosen point exists, the arc is added to
            ' polyStr; cirOk other than 1 leaves the segment out.
            avDxfIn.prgSxd1.CircleFromThreePoints(sx0, sy0, sx1, sy1, thirdX, thirdY, cenX, cenY, cenR, cirOk)
            If cirOk = 1 Then
                cenZ = z0
                midZ = z0
                ' okadd1 is set to -2 before MakeArc3Points; a return of 1 means the arc was
                ' added, and only then do the bounds grow over start, third and end point.
                okadd1 = -2
                avDxfIn.prgSxd1.MakeArc3Points(cenX, cenY, cenZ, cenR, sx0, sy0, sx1, sy1, thirdX, thirdY, arcSteps, polyStr, okadd1, atr)
                If okadd1 = 1 Then
                    LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, sx0, sy0, sz0, thirdX, thirdY, midZ)
                    LineMinMaxXYZ(bMinX, bMaxX, bMinY, bMaxY, bMinZ, bMaxZ, thirdX, thirdY, midZ, sx1, sy1, sz1)
                End If
            End If
            Select Case AddTojo_Ret
                Case 19
                    GoTo AfterVertex
                Case 36
                    GoTo EndPolyline
            End Select
            MsgBox("AddTojo_Ret error at InsertDXFtoAPL")

SetDefPallete:
            ' Restores the default colour, style and width after each entity, so one entity's code
            ' 62 or code 6 does not carry over to the next.
            prgSxd.SetColorStyleWidth(atr, 1, 0)
            Select Case SetDefPallete_Ret
                Case 1
                    GoTo Start_Reset
                Case 3, 10, 11, 12, 13, 16, 21, 23
                    GoTo CheckEntityName
                Case 22
                    GoTo AfterInsert
                Case 39
                    GoTo SkipCheck
            End Select
            MsgBox("SetDefPallete_Ret error at InsertDXFtoAPL")
        End Sub

        ' Initial vertex array size; the arrays still grow as vertices arrive.
        ' 1201 is the largest polyline CyrazoPolyLineFromVertices accepts.
        Private Function VertexPrealloc(ByVal count As Single) As Integer
            ' Int truncates, so 12.7 gives 12; 0, a negative count or 5000 gives the default of 4.
            Dim k As Single = Int(count)
            If Not (k > 0 And k <= 1201) Then Return 4
            Return CInt(k)
        End Function

        ''' <summary>
        ''' Maps a DXF colour number into the 16-colour range; a colour equal to the background
        ''' BakRnd is moved up by one and wraps, so 15 on background 15 becomes 0 and 20 becomes 4.
        ''' clr is changed in place.
        ''' </summary>
        Private Sub ColorDxf(ByRef clr As Single, ByRef Cl As Short, ByRef BakRnd As Short)
            clr = clr Mod 16
            Cl = clr
            If Cl = BakRnd Then
                Cl = Cl + 1
                If Cl = 16 Then Cl = 0
            End If
            prgSxd.SetColor(Cl)
        End Sub

        Private Sub AddpolyStr(ByRef polyStr As String, ByRef ukind As Short, ByRef gx0 As Single, ByRef gy0 As Single, ByRef gz0 As Single, ByRef gx1 As Single, ByRef gy1 As Single, ByRef gz1 As Single, ByRef bminz As Single, ByRef bminy As Single, ByRef bminx As Single, ByRef bmaxx As Single, ByRef bmaxy As Single, ByRef bmaxz As Single, ByRef okadd1 As Short)
            ' A segment whose ends share X and Y is dropped, whatever its Z.
            If gx0 = gx1 And gy0 = gy1 Then Exit Sub
            LineMinMaxXYZ(bminx, bmaxx, bminy, bmaxy, bminz, bmaxz, gx0, gy0, gz0, gx1, gy1, gz1)

            ' When AddInPolyline reports okadd1 0, the current polyline is written out and the
            ' segment is added again to a fresh one.
            avDxfIn.prgSxd1.AddInPolyline(polyStr, gx0, gy0, gz0, gx1, gy1, gz1, okadd1)
            If okadd1 = 0 Then
                PutPolyline(polyStr, ukind)
                AddpolyStr(polyStr, ukind, gx0, gy0, gz0, gx1, gy1, gz1, bminz, bminy, bminx, bmaxx, bmaxy, bmaxz, okadd1)
            End If
        End Sub

        ''' <summary>
        ''' Writes the collected polyline if there is one and empties polyStr, so a second call
        ''' writes nothing.
        ''' </summary>
        Private Sub PutPolyline(ByRef polyStr As String, ByRef ukind As Short)
            If polyStr <> vbNullString Then
                ukind = 0
                prgSxd.WriteSxdPolyLine(polyStr)
                polyStr = vbNullString
            End If
        End Sub

        ''' <summary>
        ''' Grows the six bounds over both endpoints of a segment, one findmaxmin call per axis and
        ''' point.
        ''' </summary>
        Public Sub LineMinMaxXYZ(ByRef dminx As Single, ByRef dmaxx As Single, _
                                 ByRef dminy As Single, ByRef dmaxy As Single, _
                                 ByRef dminz As Single, ByRef dmaxz As Single, _
                                 ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                                 ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)

            avDxfIn.prgSxd1.findmaxmin(x1, dmaxx, dminx)
            avDxfIn.prgSxd1.findmaxmin(y1, dmaxy, dminy)
            avDxfIn.prgSxd1.findmaxmin(z1, dmaxz, dminz)
            avDxfIn.prgSxd1.findmaxmin(x2, dmaxx, dminx)
            avDxfIn.prgSxd1.findmaxmin(y2, dmaxy, dminy)
            avDxfIn.prgSxd1.findmaxmin(z2, dmaxz, dminz)
        End Sub

        ''' <summary>
        ''' Fills only the 2x2 rotation block at indexes 1 and 2; for 90 degrees it sets (1,1) 0,
        ''' (1,2) 1, (2,1) -1 and (2,2) 0, leaving other entries as they were.
        ''' </summary>
        Public Sub PutAngle2Matrix(ByRef mat2(,) As Single, ByRef angleX As Single)
            mat2(1, 1) = LibMath.FnCos(angleX)
            mat2(2, 2) = LibMath.FnCos(angleX)
            mat2(2, 1) = -LibMath.FnSin(angleX)
            mat2(1, 2) = LibMath.FnSin(angleX)
        End Sub

        ''' <summary>
        ''' Inside a block definition outside ENTITIES, or while $INSBASE is read, the raw value is
        ''' kept; otherwise the base offset is added, so 5 with BaX 80 gives 85.
        ''' </summary>
        Public Sub getvalue(ByRef blockOn As Short, ByRef entitiesOn As Short, ByRef inbaseOn As Short, ByRef vb2 As Single, ByRef BaX As Single, ByRef x1 As Single)
            If blockOn = 1 And entitiesOn = 0 Or inbaseOn = 1 Then
                x1 = vb2
            Else : x1 = vb2 + BaX
            End If
        End Sub

        ''' <summary>
        ''' Builds polyStr from consecutive vertices in the 1-based arrays, drawing each segment
        ''' with AplLine as it goes. Returns True only if at least one segment was produced.
        ''' </summary>
        Public Function CyrazoPolyLineFromVertices(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef polyStr As String, ByRef klisti As Short) As Boolean
            On Error Resume Next
            Dim x1, y1, z1, x2, y2, z2 As Single
            Dim listcount As Integer, n As Integer
            Dim pointsize As Integer
            listcount = LibGen.UboundSngX(xV)
            ' All three arrays must have the same upper bound.
            If listcount <> LibGen.UboundSngX(yV) Or listcount <> LibGen.UboundSngX(zV) Then Exit Function
            pointsize = (listcount - 1) * 6
            ' Six values per segment, capped at 7200: 2 to 1201 vertices are accepted, so 1201
            ' gives 7200 and 1202 would give 7206.
            If pointsize <= 0 Or pointsize > 7200 Then Exit Function
            polyStr = vbNullString
            For n = 1 To listcount - 1
                x1 = xV(n) : y1 = yV(n) : z1 = zV(n)
                x2 = xV(n + 1) : y2 = yV(n + 1) : z2 = zV(n + 1)
                prgSxd.AplLine(x1, y1, z1, x2, y2, z2)
                polyStr = polyStr & LibMath.FnMks6(x1, y1, z1, x2, y2, z2)
            Next n
            ' A closed polyline gets a segment from the last vertex to the first, unless
            ' FnSamePoint reports they already coincide.
            If klisti = 1 Then
                If LibMath.FnSamePoint(xV(listcount), yV(listcount), xV(1), yV(1)) = 0 Then
                    prgSxd.AplLine(xV(listcount), yV(listcount), zV(listcount), xV(1), yV(1), zV(1))
                    polyStr = polyStr & LibMath.FnMks6(xV(listcount), yV(listcount), zV(listcount), xV(1), yV(1), zV(1))
                End If
            End If
            ' With 3 closed vertices, polyStr holds 2 segments plus the closing one.
            If polyStr <> vbNullString Then CyrazoPolyLineFromVertices = True

        End Function


    End Module
End Namespace

' Lays out and outputs multi-line text, and reads a stroke font file and measures text for
' alignment. SxdText_PlayText builds a 3x3 transform from scale, insertion point and the current
' matrix, and splits Text at TextDel. Each line then goes to one of three places: the document
' recorder, font or vector text on screen and the zoom bitmap, or stroke segments used for
' extents, hit testing, DXF, SVG, plotter or plain lines. SxdText_OpenSxdFont either keeps a file
' handle open or loads the whole file into sxdlt. SxdText_ReadSxdFont then reads per-character
' data at the HeaderSpos offsets, and SxdText_CloseSxdFont releases whichever form was used and
' erases HeaderSpos.
Option Strict Off
Option Explicit On
Partial Friend Class cModSxd2

    ''' <summary>
    ''' Nearly every argument is passed ByRef and used as scratch or output. Text gains a trailing
    ''' delimiter, TxtAngle gets the reduced angle, and x1..y2 receive the extents when TRange is
    ''' nonzero. atr becomes -2 on a selection hit, Proto records whether the extents are seeded,
    ''' and fOkText holds the last draw or push result.
    ''' </summary>
    Private Sub SxdText_PlayText(ByRef mScX As Single, ByRef mScY As Single, ByRef ScX As Single, ByRef ScY As Single, ByRef txt As Single, ByRef tyt As Single, ByRef tmpx As Single, ByRef tmpy As Single, ByRef txt0 As Single, ByRef tyt0 As Single, ByRef t2(,) As Single, ByRef Ttransf As Short, ByRef mat2(,) As Single, ByRef dne As Short, ByRef TxtAngle As Single, ByRef xt2(,) As Single, ByRef nt2(,) As Single, ByRef txt10 As Single, ByRef tyt10 As Single, ByRef tzt10 As Single, ByRef kYW1 As Single, ByRef YW1 As Single, ByRef xInc As Single, ByRef yInc As Single, ByRef xInc1 As Single, ByRef yInc1 As Single, ByRef TRange As Short, ByRef atr As Short, ByVal ClrIndex As Short, ByRef where As Short, ByRef FromBlock As Short, ByRef DxfOutOn As Short, ByRef Proto As Integer, ByRef tap As Single, ByRef tap1 As Single, ByRef Text As String, ByRef TextDel As String, ByRef Tkeim As String, ByRef sText As String, ByRef mtxt0 As Single, ByRef mtyt0 As Single, ByRef xPos As Integer, ByRef yPos As Integer, ByRef fOkText As Boolean, ByRef sFontName As String, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef Lxrv As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef by2 As Integer, ByRef bx2 As Integer, ByRef lmMax As Integer, ByRef lmCnt As Integer, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef fBold As Boolean, ByRef mx1() As Single, ByRef my1() As Single, ByRef mx2() As Single, ByRef my2() As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef sKey As String, ByRef sTextRecStr As String, ByRef TextDrawStyle As Short, ByRef Hgt As Single, ByRef Wgt As Single, ByRef xt2v(,) As Single, ByRef xtInc1 As Single, ByRef ytInc1 As Single, ByRef param As Short, ByRef sngTxtHeight As Single, ByRef oldp As Boolean, ByRef zxPos As Integer, ByRef zyPos As Integer, ByRef zlTxtHeight As Integer, ByRef zlTxtWidth As Integer, ByRef sTextH As String)
        Dim im As Integer
        Dim tex2 As avTextRec
        Dim fDraw As Boolean
        Dim xRo As Single
        Dim yRo As Single
        Dim zRo As Single

        ' Any runtime error jumps to the handler, which resumes at the next statement, so the
        ' remaining lines are still processed.
        On Error GoTo DRWTEXT_PLUS_playtxerr

        ' mScY is a divisor in the 0.6 / mScY height factor and a scale factor below, so values of
        ' zero or less are replaced by 1.
        If mScY <= 0 Then mScY = 1
        If ScY <= 0 Then ScY = 1

        Call LibMath.Equal4Single(txt, tyt, tmpx, tmpy, txt0, tyt0, txt0, tyt0)


        ' t2 starts as identity; the scale factors go on its diagonal and txt/tyt go in row 3,
        ' which holds the translation in these 3x3 matrices.
        Call LibMath.MATidn(t2)
        Call LibMath.Equal4Single(t2(1, 1), t2(2, 2), t2(3, 1), t2(3, 2), ScX, ScY, txt, tyt)
        ' With Ttransf = 1, t2 is multiplied by the current transform mat2; dne is reset to 0
        ' before the product so MATputRes copies the result back into t2.
        If Ttransf = 1 Then
            dne = 0
            Call oMath(avIndex).MATmul(t2, mat2, dne)
            Call oMath(avIndex).MATputRes(t2, dne)
        End If
        TxtAngle = prgSxd4.GetTxtTheta(mat2, avIndex)
        ' Only angles of 360 or more are reduced, so 400 becomes 40, and negative angles are left
        ' unchanged.
        Do While TxtAngle >= 360
            TxtAngle = TxtAngle - 360
        Loop
        ' xt2 is built as a rotation about the origin by TxtAngle followed by scaling by
        ' mScX/mScY; the product is stored back into xt2.
        Call LibMath.MATidn(xt2)
        dne = 0
        Call oMath(avIndex).Rot2dMat(TxtAngle, 0.0#, 0.0#, dne, xt2)
        Call LibMath.MATidn(nt2)
        dne = 0
        Call oMath(avIndex).Scale2dMat(mScX, mScY, 0.0#, 0.0#, dne, nt2)
        Call oMath(avIndex).MATmul(xt2, nt2, dne)
        Call oMath(avIndex).MATputRes(xt2, dne)

        ' The insertion point is pushed through mat2 and appended as a move. xt2 then maps
        ' glyph-local coordinates to drawing coordinates by rotating, scaling and translating.
        Call LibMath.MATidn(nt2)
        dne = 0
        txt10 = txt0
        tyt10 = tyt0
        Call oMath(avIndex).Transform2xy(txt10, tyt10, mat2)
        Call oMath(avIndex).Move2dMat(txt10, tyt10, dne, nt2)
        Call oMath(avIndex).MATmul(xt2, nt2, dne)
        Call oMath(avIndex).MATputRes(xt2, dne)

        ' kYW1 is the line height after transformation. xInc/yInc is the step from one text line
        ' to the next, taken perpendicular to the baseline; at angle 0 with kYW1 = 5 the step is
        ' (0, -5).
        kYW1 = prgSxd4.GetTxtHeight(t2, YW1, avIndex)
        If TxtAngle <> 0 Then
            Call LibMath.PolarPoint(0.0#, 0.0#, kYW1, TxtAngle + 270.0#, xInc, yInc)
        Else
            xInc = 0
            yInc = -kYW1
        End If
        ' VB gives And precedence over Or, so FromBlock = 1 And where = 3 forms one term. The
        ' whole expression is 0 only when none of range, selection (atr = -1), where 1 or 2,
        ' block-with-3, DXF or SVG output is active, which is the direct screen path.
        If (TRange <> 0 Or atr = -1 Or where = 2 Or where = 1 Or FromBlock = 1 And where = 3 Or DxfOutOn = 1 Or prgGlobals.oDim(avIndex).WriteToSVG) = 0 Then

            ' xt2v keeps the unshifted origin for vector text. xt2 is shifted along angle+90 by
            ' 0.8 of the line height at angle 0, or 0.9 otherwise, for font text; with kYW1 = 10
            ' and angle 0 the shift is (0, 8).
            xt2v = xt2.Clone
            If TxtAngle = 0 Then
                xInc1 = LibMath.FnCos(TxtAngle + 90) * 0.8 * kYW1
                yInc1 = LibMath.FnSin(TxtAngle + 90) * 0.8 * kYW1
            Else
                xInc1 = LibMath.FnCos(TxtAngle + 90) * 0.9 * kYW1
                yInc1 = LibMath.FnSin(TxtAngle + 90) * 0.9 * kYW1
            End If

            xt2(3, 1) = xt2(3, 1) + xInc1
            xt2(3, 2) = xt2(3, 2) + yInc1
        End If
        ' The line count starts at 1 and rises once per delimiter in the original text, so "A|B"
        ' gives 2. The count later decides whether the clip box is passed to mText.
        im = 1

        tap = 1
        tap1 = 1

        Do While tap <> 0
            tap = modUpgradeFunctions.InStr(tap1, Text, TextDel)
            If tap <> 0 Then
                im = im + 1
                tap1 = tap + 1
            End If
        Loop

        If im = 0 Then im = 1

        ' Proto = 0 marks the range extents as unseeded; it is not reset per line, so the extents
        ' cover every line.
        Proto = 0

        tap = 1

        tap1 = 1

        ' Forcing a trailing delimiter makes the extraction loop close the last segment too;
        ' without it the final line would never be found.
        If modUpgradeFunctions.InStr(Text, TextDel) = 0 Then Text = Text + TextDel

        If Right(Text, 1) <> TextDel Then Text = Text + TextDel


        ' Each pass takes the text between tap1 and the next delimiter. For "AB|C|", tap = 3 gives
        ' "AB" and tap1 = 4, tap = 5 gives "C", and then tap = 0 ends the loop.
        Do While tap <> 0
            tap = modUpgradeFunctions.InStr(tap1, Text, TextDel)

            If tap <> 0 And mScY <> 0 Then

                Tkeim = Mid(Text, tap1, tap - tap1)
                sText = Tkeim

                ' The document recorder path runs only when extents are not being measured.
                If prgGlobals.oDim(avIndex).DocumentRecorderOn And TRange = 0 Then

                    If prgGlobals.oProp(avIndex).VectorTextPresentationOn Then
                        ' Vector text uses YW1 scaled by 0.6 / mScY for its height. xt2v is then
                        ' stepped by one full line height, with the sign of the y step chosen by
                        ' OriginTopLeft.
                        fOkText = prgGlobals.oCyrazo(avIndex).mVectorText(sText, sFontName, prgSxd4.GetTxtHeight(t2, YW1 * (0.6 / mScY), avIndex), xt2v, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, param)
                        xtInc1 = LibMath.FnCos(TxtAngle + 90) * kYW1
                        ytInc1 = LibMath.FnSin(TxtAngle + 90) * kYW1
                        If Not prgGlobals.oProp(avIndex).OriginTopLeft Then
                            xt2v(3, 1) = xt2v(3, 1) + xtInc1
                            xt2v(3, 2) = xt2v(3, 2) - ytInc1
                        Else
                            xt2v(3, 1) = xt2v(3, 1) + xtInc1
                            xt2v(3, 2) = xt2v(3, 2) + ytInc1
                        End If

                    Else
                        ' An all-zero bounding box means nothing is recorded for the line and
                        ' sText is cleared.
                        If x1 = 0.0# And y1 = 0.0# And x2 = 0.0# And y2 = 0.0# Then
                            sText = vbNullString
                        Else


                            ' The local origin (0,0) is transformed by xt2 to get the insertion
                            ' point, which is also converted to integer device coordinates
                            ' xPos/yPos.
                            mtxt0 = 0.0#
                            mtyt0 = 0.0#
                            Call LibMath.FastTransForm2xy(mtxt0, mtyt0, xt2)
                            Call prgGlobals.oModSxd(avIndex).SxdLngPoint(mtxt0, mtyt0, xPos, yPos)

                            ' All font, geometry and style fields go into one record, which is
                            ' serialized to a string before being pushed; fOkText reports whether
                            ' the push succeeded.
                            With tex2
                                .lStrLen = Len(sText)
                                .sText = sText
                                .lFontLen = Len(sFontName)
                                .sFontName = sFontName
                                .xx1 = x1
                                .yy1 = y1
                                .xx2 = x2
                                .yy2 = y2
                                .xIns = mtxt0
                                .yIns = mtyt0
                                .TxtHeight = (Hgt)
                                .TxtWidth = (Wgt)
                                .TxtEscapement = TxtAngle
                                .lCharSet = lCharSet
                                .lTxtWeight = lTxtWeight
                                .fItalic = fItalic
                                .fUnderline = fUnderline
                                .fStrikeOut = fStrikeOut
                                .iClr = iItemClr
                                .iAlign = TextDrawStyle
                            End With

                            Call GetStrFromTextRec(sTextRecStr, tex2)
                            fOkText = prgGlobals.oDim(avIndex).PushDocumentText(sTextRecStr)

                        End If

                    End If

                Else

                    If (TRange <> 0 Or atr = -1 Or where = 2 Or where = 1 Or FromBlock = 1 And where = 3 Or DxfOutOn = 1 Or prgGlobals.oDim(avIndex).WriteToSVG) = 0 Then

                        ' The vector height is computed once here and reused for the main output
                        ' and the zoom bitmap.
                        sngTxtHeight = prgSxd4.GetTxtHeight(t2, YW1 * (0.6 / mScY), avIndex)
                        If prgGlobals.oProp(avIndex).VectorTextPresentationOn Then

                            fOkText = prgGlobals.oCyrazo(avIndex).mVectorText(sText, sFontName, sngTxtHeight, xt2v, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, param)

                            If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
                                Call prgGlobals.oBmpScreen(avIndex).oZoomBitmap.mVectorText(sText, sFontName, sngTxtHeight, xt2v, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, param)
                            End If
                            ' After a vector line is drawn, xt2v advances by one line height; its
                            ' y step is subtracted unless the origin is top-left.
                            xtInc1 = LibMath.FnCos(TxtAngle + 90) * kYW1
                            ytInc1 = LibMath.FnSin(TxtAngle + 90) * kYW1

                            If Not prgGlobals.oProp(avIndex).OriginTopLeft Then
                                xt2v(3, 1) = xt2v(3, 1) + xtInc1
                                xt2v(3, 2) = xt2v(3, 2) - ytInc1
                            Else
                                xt2v(3, 1) = xt2v(3, 1) + xtInc1
                                xt2v(3, 2) = xt2v(3, 2) + ytInc1
                            End If
                        Else

                            mtxt0 = 0.0#
                            mtyt0 = 0.0#

                            Call LibMath.FastTransForm2xy(mtxt0, mtyt0, xt2)

                            Call prgGlobals.oModSxd(avIndex).SxdLngPoint(mtxt0, mtyt0, xPos, yPos)


                            fDraw = False

                            ' Drawing into the zoom bitmap is attempted only when the bitmap
                            ' exists and is not being created. Position, height and half the width
                            ' are converted into bitmap units.
                            If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
                                If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap = False Then
                                    zxPos = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetX(mtxt0)
                                    zyPos = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetY(mtyt0)
                                    zlTxtHeight = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetHeight(Hgt)
                                    zlTxtWidth = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetWidth(Wgt / 2.0#)
                                    ' In zoomed bitmap mode, text of 2 units high or less is
                                    ' skipped entirely by jumping to text_no_window, which still
                                    ' advances to the next line position.
                                    If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
                                        If zlTxtHeight <= 2 Then GoTo text_no_window
                                    End If

                                    If zlTxtHeight > 0 Then
                                        Call prgGlobals.oBmpScreen(avIndex).oZoomBitmap.mText(sText, sFontName, zxPos, zyPos, zlTxtHeight, zlTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)


                                        ' fDraw is set only when the bitmap drew the text outside
                                        ' creation and small-zoom drawing and the text is not
                                        ' selected. In that case the direct draw below is skipped.
                                        If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
                                            If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap = False Then
                                                If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = False Then
                                                    If fIsSel = False Then
                                                        fOkText = True
                                                        fDraw = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                End If
                            End If

                            If fDraw = False Then

                                ' The bitmap's pause flag is saved and forced on for the direct
                                ' draw, then restored afterwards.
                                oldp = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw
                                prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = True

                                ' On screen (not printing or SVG), text with height 1 or less
                                ' draws only the first half of its characters, so "ABCDEF" becomes
                                ' "ABC".
                                If lTxtHeight <= 1 And Not prgGlobals.oDim(avIndex).IsPrinting And Not prgGlobals.oDim(avIndex).WriteToSVG Then
                                    If Len(sText) > 1 Then
                                        sTextH = Mid(sText, 1, Len(sText) / 2)
                                    Else
                                        sTextH = sText
                                    End If
                                    fOkText = prgGlobals.oCyrazo(avIndex).mText(sTextH, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)

                                Else

                                    ' Heights of 10000 or more, or tiny text while printing, go
                                    ' through vector text with param set to 1.
                                    If lTxtHeight >= 10000 Or (lTxtHeight <= 1 And prgGlobals.oDim(avIndex).IsPrinting) Then 'CyrazoVector In CyrazoText
                                        param = 1
                                        fOkText = prgGlobals.oCyrazo(avIndex).mVectorText(sText, sFontName, sngTxtHeight, xt2v, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, param)

                                    Else
                                        Dim t1 As Integer
                                        Dim t2a As Integer
                                        Dim t3 As Integer
                                        Dim t4 As Integer

                                        ' With more than one line, zeros replace the
                                        ' bx1/by1/bx2/by2 box passed to mText; a single line
                                        ' passes the box unchanged.
                                        If (im > 1) Then
                                            t1 = 0
                                            t4 = 0
                                            t3 = 0
                                            t2a = 0
                                        Else
                                            t1 = bx1
                                            t2a = by1
                                            t3 = bx2
                                            t4 = by2
                                        End If
                                        fOkText = prgGlobals.oCyrazo(avIndex).mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, ClrIndex, fIsSel, wFormat, t1, t2a, t3, t4)
                                    End If


                                End If

                                prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = oldp

                            End If


                        End If

                    Else
                        ' lmMax is the number of stroke segments returned for this line, with
                        ' endpoints in mx1/my1 and mx2/my2 still in glyph-local coordinates.
                        lmMax = PrgRest.GetTextVectorsAPI(Tkeim, sFontName, prgSxd4.GetTxtHeight(t2, YW1 * (0.6 / mScY), avIndex), fBold, fItalic, fUnderline, fStrikeOut, mx1, my1, mx2, my2, avIndex)

                        ' For plotter output (where = 1) with vector text off, the line goes out
                        ' as native plotter text instead. Its height comes from mat2, its width is
                        ' 0.6 of the height, and its pen is Abs(atr); the stroke segments are then
                        ' skipped.
                        If prgGlobals.oProp(avIndex).PltVectorTextOn = False Then
                            If where = 1 Then

                                yRo = prgSxd4.GetTxtHeight(mat2, YW1, avIndex)
                                xRo = yRo * 0.6
                                zRo = prgSxd4.GetTxtTheta(mat2, avIndex)
                                txt10 = txt1
                                tyt10 = tyt1
                                Call oMath(avIndex).Transform2xy(txt10, tyt10, mat2)
                                Call oModLb1(avIndex).SetPLTText(Tkeim, txt10, tyt10, xRo, yRo, zRo, System.Math.Abs(atr))
                                GoTo text_no_window
                            End If
                        End If


                        For lmCnt = 1 To lmMax
                            ' Each segment's endpoints are transformed in place by xt2 into
                            ' drawing coordinates.
                            Call LibMath.FastTransForm2xy(mx1(lmCnt), my1(lmCnt), xt2)
                            Call LibMath.FastTransForm2xy(mx2(lmCnt), my2(lmCnt), xt2)
                            If TRange <> 0 Then
                                ' The first endpoint seen seeds all four extents, and FindMaxMinXY
                                ' then widens them with both ends of every segment.
                                If Proto = 0 Then
                                    Proto = 1
                                    x1 = mx1(lmCnt)
                                    y1 = my1(lmCnt)
                                    x2 = mx1(lmCnt)
                                    y2 = my1(lmCnt)
                                End If


                                Call PrgRest.FindMaxMinXY(mx1(lmCnt), my1(lmCnt), x2, x1, y2, y1)
                                Call PrgRest.FindMaxMinXY(mx2(lmCnt), my2(lmCnt), x2, x1, y2, y1)

                            Else

                                ' In selection mode the first segment that hits sets atr to -2 and
                                ' stops testing this line's segments.
                                If atr = -1 Then

                                    If prgGlobals.oModSxd(avIndex).SxdSelectLine(mx1(lmCnt), my1(lmCnt), mx2(lmCnt), my2(lmCnt), 0) Then
                                        atr = -2
                                        Exit For
                                    End If

                                ElseIf DxfOutOn = 1 Then

                                    ' DXF output writes each segment as a line at z = 0.
                                    Call prgGlobals.oModCyrazo(avIndex).DXFLine(mx1(lmCnt), my1(lmCnt), 0.0#, mx2(lmCnt), my2(lmCnt), 0.0#)

                                ElseIf prgGlobals.oDim(avIndex).WriteToSVG Then

                                    ' SVG lines take their colour from the palette entry for atr
                                    ' and use the current draw width and style.
                                    Call prgGlobals.oCyrazo(avIndex).oSVG.AddLine(sKey, mx1(lmCnt), my1(lmCnt), mx2(lmCnt), my2(lmCnt), prgGlobals.oProp(avIndex).GetPalColorHdc(CInt(atr)), (prgGlobals.oModSxd(avIndex).DrawWidth), DrawStyle)

                                Else
                                    Call prgGlobals.oModSxd(avIndex).SxdLineEx(mx1(lmCnt), my1(lmCnt), mx2(lmCnt), my2(lmCnt), atr, 1, 0)
                                End If
                            End If
                        Next
                    End If
                End If


' Reached after every line, including the early GoTo exits. It moves xt2 by the line step,
' flipping the y sign when the origin is top-left.
text_no_window:

                If prgGlobals.oProp(avIndex).OriginTopLeft Then
                    xt2(3, 1) = xt2(3, 1) + xInc
                    xt2(3, 2) = xt2(3, 2) - yInc
                Else
                    xt2(3, 1) = xt2(3, 1) + xInc
                    xt2(3, 2) = xt2(3, 2) + yInc
                End If


                ' The next search starts just past the delimiter that ended this line.
                tap1 = tap + 1
            End If
        Loop

        GoTo drwtext_no_error
DRWTEXT_PLUS_playtxerr:
        Resume Next
drwtext_no_error:
    End Sub

    ''' <summary>
    ''' Runs only when PltTextQuality is -1; otherwise FontIsOpen is cleared. The file name is "S"
    ''' plus the style text plus ".OPT" in sDirOpt, and a blank style text becomes "0".
    ''' </summary>
    Private Sub SxdText_OpenSxdFont(ByRef FontIsOpen As Short, ByRef gk1 As String, ByRef wTStyle As Short, ByRef FontFile As String, ByRef Header As String, ByRef ffs As Single, ByRef kind As Single, ByRef prosbasi As Single, ByRef oldfile As Single, ByRef stposit As Single, ByRef Handle As Short, ByRef erkd As Short, ByRef yesinmem As Short, ByRef thelo As Single, ByRef fbytes As Short)

        If prgGlobals.oProp(avIndex).PltTextQuality <> -1 Then
            FontIsOpen = 0
            Exit Sub
        End If


        gk1 = LibMath.Fnsti(wTStyle)
        If gk1 = " " Then gk1 = "0"

        FontFile = prgGlobals.oDim(avIndex).sDirOpt & "S" & gk1 & ".OPT"

        If LibFileIO.IsFile(FontFile) Then
            Header = vbNullString
            gk1 = vbNullString

            ' When FnExist reports 1 for the style file, S1.OPT is used instead; if that also
            ' reports 1, the procedure beeps and exits without marking the font open.
            If LibFileIO.FnExist(FontFile) = 1 Then
                FontFile = prgGlobals.oDim(avIndex).sDirOpt & "S1.OPT"
            End If
            If LibFileIO.FnExist(FontFile) = 1 Then
                LibGen.threebeeps()
                FontFile = vbNullString
                Exit Sub
            End If
            LibFileIO.FileSize(FontFile, ffs)
            kind = 0.0#
            prosbasi = 2.0#
            oldfile = 1.0#
            stposit = 0.0#
            LibFileIO.Openf(kind, prosbasi, FontFile, Handle, erkd, oldfile, False)
            ' The header is read from position 0 through the open handle.
            LibFileIO.InputStream(Handle, stposit, Header)
            yesinmem = 0
            thelo = 170000.0#
            ' thelo is fixed at 170000, so the second test needs ffs below 60000 and the 50000
            ' limit is the one that decides. Small files are loaded whole into sxdlt, sized at
            ' half the byte count plus one (30000 bytes gives 15001), and the handle is closed;
            ' larger files keep the handle open for streaming.
            If (ffs < 50000.0#) And (thelo > 110000.0# + ffs) And hasMchip = 0 Then
                ReDim sxdlt(Int(ffs) / 2 + 1)

                fbytes = LibMath.Fni(ffs)
                yesinmem = 1
                Call LibFileIO.Closef(Handle, erkd)
                Call LibFileIO.LoadArrFromFile(FontFile, sxdlt, fbytes)
            End If
            FontFile = vbNullString
            FontIsOpen = 1
        End If

    End Sub

    ''' <summary>
    ''' Frees whichever storage OpenSxdFont chose, the in-memory array or the open handle, and
    ''' erases the per-character offsets.
    ''' </summary>
    Private Sub SxdText_CloseSxdFont(ByRef yesinmem As Short, ByRef Handle As Short, ByRef erkd As Short, ByRef FontIsOpen As Short)

        If yesinmem = 1 Then
            Erase sxdlt
            yesinmem = 0
        Else

            Call LibFileIO.Closef(Handle, erkd)
        End If
        FontIsOpen = 0
        Erase HeaderSpos
    End Sub
    ''' <summary>
    ''' Character data is cached: nothing is reloaded while asci equals oldasci. ling is the number
    ''' of 16-character records, so a 64-character drw gives 4.
    ''' </summary>
    Private Sub SxdText_ReadSxdFont(ByRef oldasci As Short, ByRef asci As Short, ByRef drw As String, ByRef ling As Short, ByRef stposit As Single, ByRef yesinmem As Short, ByRef Handle As Short, ByRef appo As Single, ByRef txtle As Single, ByRef aB As String, ByRef oldMBF_Format As Boolean, ByRef Xw As Single, ByRef Yw As Single)
        If oldasci <> asci Then

            drw = vbNullString
            ling = 0
            stposit = HeaderSpos(asci)
            If stposit <> 0 Then
                If yesinmem = 0 Then
                    LibFileIO.InputStream(Handle, stposit, drw)
                Else
                    ' In memory, a 2-byte length sits one past the stored offset and is decoded
                    ' with cvi; that many bytes after it form the character data.
                    appo = stposit + 1.0#
                    txtle = 2.0#
                    LibMemory.ApoArrString(sxdlt, appo, txtle, aB)
                    txtle = LibMath.cvi(aB)
                    appo = appo + 2.0#
                    aB = vbNullString
                    LibMemory.ApoArrString(sxdlt, appo, txtle, drw)
                End If
                ling = LibMath.Fni(Len(drw) / 16.0#)
            Else
                'MBF issue in Special cases
                oldMBF_Format = MBF_Format
                ' Characters without an offset are built by SpecialSxdChars with MBF_Format
                ' temporarily forced True, and the previous value is restored afterwards.
                MBF_Format = True
                Call prgGlobals.oModSxd1(avIndex).SpecialSxdChars(asci, Xw, Yw, ling, drw)
                MBF_Format = oldMBF_Format
            End If

            oldasci = asci
        End If

    End Sub
    ''' <summary>
    ''' DxAlign is 0 unless alignment is requested and the text can be measured. Right alignment (8)
    ''' uses the free width x2 - x1 - txe, and center (16) uses half of it. With x1 = 0, x2 = 100
    ''' and txe = 40 the result is 60 or 30.
    ''' </summary>
    Private Sub SxdText_GetAlignDX(ByRef DxAlign As Single, ByRef fAlign As Boolean, ByRef lMaxWidth As Integer, ByRef sText As String, ByRef Hgt As Single, ByRef YW1 As Single, ByRef TxtHeight1 As Integer, ByRef TxtWidth1 As Integer, ByRef sFontName As String, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef textDx As Integer, ByRef textDy As Integer, ByRef txe As Single, ByRef TextDrawStyle As Short, ByRef x1 As Single, ByRef x2 As Single)

        DxAlign = 0
        If fAlign Then
            If lMaxWidth = 0 Then lMaxWidth = Len(sText)
            If Hgt = 0.0# Then
                Hgt = YW1
            End If

            ' A zero height falls back to YW1, and the converted height is at least 1 control unit
            ' so the measurement call gets a usable font size.
            TxtHeight1 = prgSxd4.CtrlUnitsY(Hgt, avIndex)
            TxtWidth1 = 0&
            If TxtHeight1 = 0 Then TxtHeight1 = 1&

            If prgGlobals.oCyrazo(avIndex).TextExtentPoint(sText, sFontName, TxtHeight1, TxtWidth1, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, textDx, textDy) Then
                txe = prgGlobals.oModSxd(avIndex).DrawUnitsY(textDx)

            Else
                txe = 0.0#
            End If
            If txe <> 0 Then
                If TextDrawStyle = 8 Then       'right
                    DxAlign = x2 - x1 - txe
                Else
                    If TextDrawStyle = 16 Then  'center
                        DxAlign = (x2 - x1 - txe) / 2.0#
                    End If
                End If
            End If
        End If
    End Sub
End Class

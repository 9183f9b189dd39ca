' Draws text as vector strokes from a font file and provides a few helpers for related drawing.
' SxdTextX either replays cached vector output for an entity or renders it through SxdText,
' recording that output when no cached copy can be played. SxdText normalises the style, keeps one
' font open in the instance fields between calls, and reopens it only when the wanted style
' changes. It then resolves the text parameters, widens the view bounds into a clip box, and
' passes the text line by line to SxdText_ShowKeimeno, taking the lines from the string or from a
' text file. DrawStyleShapeputTmhma draws one dash along a polyline and advances the pen, and
' Font0OnOff sets the flag SxdText reads when it picks the font style.
Partial Friend Class cModSxd2

    ''' <summary>
    ''' SxdText reopens the font only when SxdFontStyle differs from the wanted style or
    ''' SxdFontIsOpen is 0. Style -1 closes the font and resets SxdFontStyle.
    ''' </summary>
    Private SxdFontInMemory As Short, SxdFontStyle As Short, SxdFontHandle As Short, SxdFontIsOpen As Short
    ''' <summary>
    ''' Draws one piece of a dashed pattern along the polyline vX/vY, whose vertices start at index
    ''' 1. xa1 is the start of the piece and xa1 plus |dd| is its end, both measured as distances
    ''' along the path. Each segment's direction comes from vAngle. The pen position xa1/ya1 is
    ''' advanced on every call, so calling this once per pattern element walks the pattern along the
    ''' whole path.
    ''' </summary>
    Private Sub DrawStyleShapeputTmhma(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef sCosTheta As Single, ByRef sSinTheta As Single, ByRef dd As Single, ByRef ls1 As Single, ByRef ls2 As Single, ByRef lpl As Int32, ByRef lpl1 As Int32, ByRef lpl2 As Int32, ByRef oldPerimetros As Single, ByRef dPerimetros As Single, ByRef lCnt As Int32, ByRef vX() As Single, ByRef vY() As Single, ByRef M As Single, ByRef vAngle() As Single, ByRef xNew1 As Single, ByRef yNew1 As Single, ByRef xNew2 As Single, ByRef yNew2 As Single, ByRef iTrans As Short, ByRef mat2d(,) As Single, ByRef atr As Short, ByRef pax As Short)
        ' The end point is the start moved |dd| along sCosTheta/sSinTheta. A negative dd marks a
        ' gap: the whole drawing block below is skipped, but the pen still advances at the end.
        xa2 = xa1 + sCosTheta * Math.Abs(dd)
        ya2 = ya1 + sSinTheta * Math.Abs(dd)
        If dd >= 0 Then
            ' A value of 0 in lpl1/lpl2 means "segment not found yet", which works because no
            ' segment starts at vertex 0. The running length starts again from the first vertex on
            ' every call.
            ls1 = 0 : ls2 = 0 : lpl1 = 0 : lpl2 = 0 : oldPerimetros = 0 : dPerimetros = 0
            ' Example with vertices (0,0),(10,0),(20,0), xa1=5, dd=8 and cos=1, so xa2=13. At
            ' lCnt=2 the length is 10, which is at least 5, so lpl1=1 and ls1=5. At lCnt=3 the
            ' length is 20, which is at least 13, so lpl2=2 and ls2=13-10=3.
            For lCnt = 2 To UBound(vX)
                oMath(avIndex).Distance(vX(lCnt - 1), vY(lCnt - 1), vX(lCnt), vY(lCnt), M)
                dPerimetros = dPerimetros + M
                If lpl1 = 0 Then
                    ' oldPerimetros still holds the path length up to the start of this segment,
                    ' so ls1 is the offset inside segment lCnt-1. Both assignments belong to this
                    ' single-line If.
                    If dPerimetros >= xa1 Then lpl1 = lCnt - 1 : ls1 = xa1 - oldPerimetros
                End If
                If lpl2 = 0 Then
                    If dPerimetros >= xa2 Then lpl2 = lCnt - 1 : ls2 = xa2 - oldPerimetros
                End If
                ' The search stops as soon as both ends are located. Otherwise the running length
                ' is carried into the next segment as its starting distance.
                If lpl1 <> 0 And lpl2 <> 0 Then
                    Exit For
                Else : oldPerimetros = dPerimetros
                End If
            Next
            ' If either end lies beyond the total path length, its index stays 0 and nothing is
            ' drawn, but the pen still moves.
            If lpl1 <> 0 And lpl2 <> 0 Then
                ' Both ends fall in the same segment. Each end point is built from that segment's
                ' start vertex, its offset and vAngle(lpl1), and the two are joined with one line.
                If lpl1 = lpl2 Then
                    PolarPoint(vX(lpl1), vY(lpl1), ls1, vAngle(lpl1), xNew1, yNew1)
                    PolarPoint(vX(lpl2), vY(lpl2), ls2, vAngle(lpl2), xNew2, yNew2)
                    ' Points are computed in path coordinates and only then mapped through mat2d,
                    ' so the distance search is not affected by the transform.
                    If iTrans <> 0 Then
                        oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                        oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                    End If
                    oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                Else
                    ' The piece spans several segments and is drawn as: offset ls1 up to the next
                    ' vertex, then whole segments, then the last vertex up to offset ls2.
                    For lpl = lpl1 To lpl2
                        ' First segment: from the point ls1 into the segment to its end vertex.
                        If lpl = lpl1 Then
                            PolarPoint(vX(lpl1), vY(lpl1), ls1, vAngle(lpl1), xNew1, yNew1)
                            xNew2 = vX(lpl1 + 1) : yNew2 = vY(lpl1 + 1)
                            If iTrans <> 0 Then
                                oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                                oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                            End If
                            oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                        ElseIf lpl = lpl2 Then
                            xNew1 = vX(lpl2) : yNew1 = vY(lpl2)
                            PolarPoint(vX(lpl2), vY(lpl2), ls2, vAngle(lpl2), xNew2, yNew2)
                            If iTrans <> 0 Then
                                oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                                oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                            End If
                            oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                        Else
                            xNew1 = vX(lpl) : yNew1 = vY(lpl)
                            xNew2 = vX(lpl + 1) : yNew2 = vY(lpl + 1)
                            If iTrans <> 0 Then
                                oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                                oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                            End If
                            oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                        End If
                    Next
                End If
            End If
        End If
        ' The end of this piece becomes the start of the next one, for dashes and gaps alike.
        xa1 = xa2 : ya1 = ya2
    End Sub
    ''' <summary>
    ''' Font0on becomes 1 only for the code 137 and 0 for any other value. okc reports 1 when the
    ''' flag actually changed, so the caller can tell whether a redraw is needed. SxdText reads
    ''' Font0on to force font style 0 for orientations 0 and 3.
    ''' </summary>
    Public Sub Font0OnOff(ByRef energty As Short, ByRef okc As Short)
        Dim lOldFont0on As Short = Font0on
        okc = 0
     If energty = 137 Then Font0on = 1 Else Font0on = 0
        If lOldFont0on <> Font0on Then okc = 1
    End Sub
    ''' <summary>
    ''' Works the same way as Font0OnOff: NoWidthOn becomes 1 only for the code 140, and okc is 1
    ''' only when the value changed.
    ''' </summary>
    Public Sub NoPaxosOnOff(ByRef energty As Short, ByRef okc As Short)
        Dim lOldNoWidthOn As Short = NoWidthOn
        okc = 0
     If energty = 140 Then NoWidthOn = 1 Else NoWidthOn = 0
        If lOldNoWidthOn <> NoWidthOn Then okc = 1
    End Sub
    ''' <summary>
    ''' Draws the rich-text document shifted by x1dist/y1dist without moving it for good. The
    ''' position is offset, the text is drawn, and then the position is set back.
    ''' </summary>
    Public Sub MoveDocument(ByRef oDocument As cRichText, ByRef x1 As Single, ByRef y1 As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef DocumentFontSize As Single, ByRef DocumentBoxPageWidth As Single)
        oDocument.Text_X = x1 + x1dist : oDocument.Text_Y = y1 + y1dist : oDocument.bDraw = True
        oDocument.DrawTheText(DocumentFontSize, DocumentBoxPageWidth, Nothing)
        ' The position is set back to x1/y1, not to whatever Text_X/Text_Y held before the call.
        oDocument.Text_X = x1 : oDocument.Text_Y = y1
    End Sub
    ''' <summary>
    ''' Chooses between the vector-text cache and direct rendering for the entity identified by nowi
    ''' and vCount. The atr=BakRnd and atr=SelPoi comparisons are passed on as Boolean drawing
    ''' modes.
    ''' </summary>
    Public Sub SxdTextX(ByRef where As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef BakRnd As Short, ByRef SelPoi As Short, ByRef DxfOutOn As Short, ByRef sText As String, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, _
                     ByRef y2 As Single, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef mScX As Single, ByRef mScy As Single, _
                     ByRef mXw As Single, ByRef myW As Single, ByRef atr As Short, ByVal ClrIndex As Short, _
                     ByVal TStyle As Short, ByRef Ttransf As Short, _
                     ByRef mat2(,) As Single, ByRef TRange As Short, ByRef FastTextOn As Short, _
                     ByRef FromBlock As Short, ByRef TextDrawStyle As Short, ByRef sKey As String)
        ' When SkipDraw is set, nothing is drawn and nothing is recorded.
        If oDim(avIndex).SkipDraw Then Exit Sub
        ' These cases always render directly and bypass the cache: TRange=1, atr=-1, where other
        ' than 0 or 3, DXF output, SVG writing, or vector-text presentation turned off.
        If TRange = 1 Or atr = -1 Or (where <> 0 And where <> 3) Or DxfOutOn <> 0 Or oDim(avIndex).WriteToSVG Or Not oProp(avIndex).VectorTextPresentationOn Then
            SxdText(DxfOutOn, sText, x1, y1, x2, y2, txt1, tyt1, mScX, mScy, mXw, myW, atr, ClrIndex, TStyle, Ttransf, mat2, TRange, FastTextOn, FromBlock, TextDrawStyle, sKey)
            Exit Sub
        Else
            ' Tries to replay stored strokes clipped to Minx..Maxy. A False result means nothing
            ' could be played for this entity.
            If Not oDim(avIndex).PlayVectorText(nowi, vCount, Minx, Maxx, Miny, Maxy, atr = BakRnd, atr = SelPoi) Then
                ' On a miss, the strokes produced by one SxdText call are captured between the
                ' Start and Finish recorder calls, and a replay is then attempted again.
                oDim(avIndex).StartVectorTextRecorder(nowi, vCount)
                SxdText(DxfOutOn, sText, x1, y1, x2, y2, txt1, tyt1, mScX, mScy, mXw, myW, atr, ClrIndex, TStyle, Ttransf, mat2, TRange, FastTextOn, FromBlock, TextDrawStyle, sKey)
                oDim(avIndex).FinishVectorTextRecorder(nowi, vCount)
                ' If the fresh recording still cannot be played, the text is rendered directly
                ' once more so it is not lost from the display.
                If Not oDim(avIndex).PlayVectorText(nowi, vCount, Minx, Maxx, Miny, Maxy, atr = BakRnd, atr = SelPoi) Then
                    SxdText(DxfOutOn, sText, x1, y1, x2, y2, txt1, tyt1, mScX, mScy, mXw, myW, atr, ClrIndex, TStyle, Ttransf, mat2, TRange, FastTextOn, FromBlock, TextDrawStyle, sKey)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Renders sKeimeno with font style TStyle at x1/y1. Most of the per-character work happens in
    ''' SxdText_ShowKeimeno, which receives every local by reference and reports back through
    ''' CueToExit and CueToNextLine. The control flow is label-based: fresh1 chooses between file
    ''' input and string input, AAA reads file lines, PJMD splits the string, and every route ends
    ''' at Exit_.
    ''' </summary>
    Public Sub SxdText(ByRef DxfOutOn As Short, ByRef sKeimeno As String, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef mScX As Single, ByRef mScY As Single, ByRef mXw As Single, _
                       ByRef myW As Single, ByRef atr As Short, ByVal ClrIndex As Short, ByVal TStyle As Short, ByRef Ttransf As Short, _
                       ByRef mat2(,) As Single, ByRef TRange As Short, ByRef FastTextOn As Short, ByRef FromBlock As Short, ByRef TextDrawStyle As Short, ByRef sKey As String)

            Dim myRan As Int32, lCurrentFixedSizeText As Int32, lptru As Int32, TargetFileNum As Int32, lTextFlags As Int32
            Dim vAngle() As Single, TrCosTheta() As Single, TrSinTheta() As Single, mat2d(,) As Single, mta2d(,) As Single, mat3d(,) As Single
            Dim LStartX() As Single, cSingle() As Single, cSingle1() As Single
            Dim actimat2d(3, 3) As Single, tmpmat2d(3, 3) As Single
            Dim Char170 As Single, dd As Single, MyFontWidth1 As Single, LStartLine As Single, LStartChar As Single, sHeaderCnt As Single
            Dim OK As Boolean, bFastNoDraw As Boolean, hasUnderline As Boolean, bFastText As Boolean, bCharStyle As Boolean, bScale As Boolean
            Dim xNew1 As Single, yNew1 As Single, xNew2 As Single, yNew2 As Single, xNew3 As Single, yNew3 As Single, xNew4 As Single, yNew4 As Single
            Dim oldXax1 As Single, oldYax1 As Single, oldXax2 As Single, oldYax2 As Single
            Dim lSwap As Int32, lI1 As Int32, lI2 As Int32, mnFontWidth As Single, ChrWidth1 As Single
            Dim nHeaderBytes As Short, HeaderSeg As Short, lClrTitos As Short, HeaderOff As Short, bMarkShape As Boolean, iHeader As Short
            Dim LineID As Short, SwVar As Short, wc As String, sLineInput As String, sTextFile As String, sMsg As String
            Dim sTextLineID As Int32, ltextLen As Int32, sTextLineID1 As Short, DefSxdTEditor As Short
            Dim sKeimeno1 As String, slctTextNChar As Int32, slctTextPoint As Int32, TextAngle As Short, vDot As Single, TextOn As Short
            Dim TextStyle1 As Short, sFontHeader As String, sFontStyleNo As String, sFontFile As String, sFontName3 As String, nCharStyle As Short, nCharStyle1 As Short, TStyleL As Short
            Dim bArabicCalculated As Boolean, dFontWidth As Single, LineXsum As Single, FontWidth2 As Single, PointBefore As Single, PointAfter As Single
            Dim OldTextxt As Single, OldTextD1 As Single, cMultP1 As Single, FontOpenOld As Single, FontOpenMode As Single, ptrGreekSpacesDescent As Int32
            Dim ptrGreekSpaces As Int32, ptrLeftOrRightSpaces As Int32, ptrGreekSpacesAscent As Int32, ptrArabicSpaces As Int32
            Dim lNewH As Single, TextOrient As Short, NewPoints As Short, sKeimeno2 As String, sKeimeno4 As String, aKeno() As String, lakeno As Int32
            Dim KenoCnt As Int32, KenoI1 As Int32, FontNameChar1 As Short, sAngle As Single, iTextStyle As Short, iFontFace As Short, iTextDir As Short
            Dim retc As Single, retc1 As Single, retc2 As Single, retc3 As Single, retc4 As Single, DoNotEnterDynamicOn As Boolean
            Dim SxdState As cModSxd2.avTextRec, bArabicShape As Boolean, vAngle9 As Single, ifa As Int32, sTextParam As String
            Dim sChrGet As String, sChrGet1 As String, sChrGetZ As String, div1 As Single, div2 As Single, selPointZ As Single
            Dim bArabicFound As Boolean 'when calculating Arabic characters, one always needs to check the current character parameters 
            Dim bFontBoldFound As Boolean, bOldMbf As Boolean, CueToExit As Boolean, CueToNextLine As Boolean, byDefault1 As Boolean
            Dim FontFileSize As Single, FontOpenKind As Single, FontStreamPos As Single, FontMemLimit As Single, FontFileBytes As Short, FontFileError As Short
            Dim DrawStyleO As Short, DrawPaxO As Short, lKeno1 As Int32, lKeno2 As Int32, lKeno3 As Int32, lKeno4 As Int32
            Dim BoxMinx As Single, BoxMiny As Single, BoxMaxx As Single, BoxMaxy As Single
        Dim UniIndex As Int32
        'Extra for text shape info and checking
        Dim dx4 As Single, dy4 As Single, dx5 As Single, dy5 As Single, txt13 As Single, ay1 As Single
        Dim dCsi As Single, NewAngle As Single, NewAngle2 As Single, tCCWangle1 As Single, tCCWangle2 As Single
        Dim Angle_K0 As Single, Angle_K1 As Single, alpha1 As Single
        Dim lStep As Int32, lOutOfBox1 As Int32, IMaxSafe As Int32
        Dim lPtr As Int32, UnicodeHex As String, letterBefore As String
        Dim CyrazoStatus As CyrazoStatus_t
' With Resume Next, any runtime error continues at the statement after the failing one. A failure
' partway through therefore leaves later steps running on whatever values were already set.
On Error GoTo Err_
        ' The fixed-size marker is cleared first so that an early exit never leaves the value from
        ' the previous text behind.
        oDim(avIndex).lCurrentFixedSizeText = 0
        Dim vector_text_export_on As Boolean = oProp(avIndex).VectorTextExportOn
        Dim funcbit As Boolean
        oModSxd(avIndex).GetCyrazoStatus(CyrazoStatus)
        ' Styles above 247 carry a flag bit. For example, 250 sets funcbit and becomes style 3.
        ' TStyle is ByVal, so the caller's value is unchanged.
        If TStyle > 247 Then funcbit = True : TStyle -= 247
        ' With old vectors at quality -1, styles 9 to 247 without the flag fall back to style 1,
        ' and funcbit is forced on in every case.
        If oDim(avIndex).OldVectors And oProp(avIndex).PltTextQuality = -1 Then
            If TStyle > 8 And TStyle <= 247 And Not funcbit Then TStyle = 1
            funcbit = True
        End If
        ' The scales are copied so they can be changed locally. mScX/mScY are passed on unchanged
        ' to SxdText_ShowKeimeno.
        Dim oScalex As Single = mScX, oScaley As Single = mScY
        MyFontWidth1 = mXw
        Char170 = myW
        'Text
        sKeimeno1 = sKeimeno
        wc = Chr(13)
        ' Fills the current orientation, style, angle and pen settings from the graphics state.
        ' TextOrient decides the font style below and is passed on for drawing.
        oModSxd(avIndex).GetCurrentGraphClretc(TextOrient, TextStyle1, TextAngle, DrawPax, DrawStyle, NewPoints)
        ' TStyleL is the style actually used to open the font. Orientations 0 and 3 switch to font
        ' 0 while Font0on is 1.
        If TextOrient = 0 Or TextOrient = 3 Then
            If Font0on = 1 Then TStyleL = 0 Else TStyleL = TStyle
        Else
            TStyleL = TStyle
        End If
        ' Style -1 only closes the open font. SxdFontStyle is reset so the next call reopens it.
        If TStyle = -1 Then
            If SxdFontIsOpen = 1 Then
                Call SxdText_CloseSxdFont(SxdFontInMemory, SxdFontHandle, FontFileError, SxdFontIsOpen)
                SxdFontStyle = 0
            End If
            Exit Sub
        End If
        ' The font is kept open across calls. It is closed and reopened only when the style
        ' changes or when no font is open.
        If SxdFontStyle <> TStyleL Or SxdFontIsOpen = 0 Then
            ' Empty text returns before any font is opened.
            If Len(sKeimeno1) = 0 Then Exit Sub
            If SxdFontIsOpen = 1 Then Call SxdText_CloseSxdFont(SxdFontInMemory, SxdFontHandle, FontFileError, SxdFontIsOpen)
            Call SxdText_OpenSxdFont(SxdFontIsOpen, sFontStyleNo, TStyleL, sFontFile, sFontHeader, FontFileSize, FontOpenKind, FontOpenMode, FontOpenOld, FontStreamPos, SxdFontHandle, FontFileError, SxdFontInMemory, FontMemLimit, FontFileBytes)
            If SxdFontIsOpen = 1 Then
                SxdFontStyle = TStyleL
                ' The header is unpacked into HeaderSpos as Single values, four characters each.
                ' For a 40-character header, sHeaderCnt is 10 and the array gets indices 0 to 10.
                nHeaderBytes = Len(sFontHeader) : sHeaderCnt = Len(sFontHeader) / 4
                ReDim HeaderSpos(sHeaderCnt)
                lptru = VarPtr(HeaderSpos, 0)
                ptr86(HeaderSeg, HeaderOff, lptru)
                MoveBytesFromString(nHeaderBytes, sFontHeader, HeaderSeg, HeaderOff)
                ' The values are converted from MBF to IEEE with MBF_Format forced on, and the
                ' caller's setting is restored right after the loop.
                bOldMbf = MBF_Format : MBF_Format = True
                For iHeader = 0 To sHeaderCnt : HeaderSpos(iHeader) = IEEEs(HeaderSpos(iHeader)) : Next iHeader
                MBF_Format = bOldMbf
                sFontHeader = Nothing
            End If
        End If
        ' Also needed when the font was already open, because the font-open branch above is
        ' skipped in that case.
        If Len(sKeimeno1) = 0 Then Exit Sub
        
    'Initialize
        sTextFile = Nothing : ReDim cSingle(3), cSingle1(3) : ReDim mat2d(3, 3) : ReDim mta2d(3, 3) : dx5 = txt1 : dy5 = tyt1
        ' A zero scale is treated as 1 so that the margins below are never zero because of an
        ' unset scale.
        If oScalex = 0 Then oScalex = 1
        If oScaley = 0 Then oScaley = 1
        ' dx4/dy4 are the scaled character width and height. They widen the clip box and are also
        ' passed on.
        dx4 = MyFontWidth1 * oScalex
        dy4 = Char170 * oScaley
        ' Scaling is kept only for flagged styles at quality -1, and every other case draws at
        ' scale 1. The margins above still use the original scale.
        If Not funcbit Or oProp(avIndex).PltTextQuality <> -1 Then oScalex = 1 : oScaley = 1
    'Start the Box Clip
        BoxMinx = Minx - dx4 : BoxMiny = Miny - dy4 : BoxMaxx = Maxx + dx4 : BoxMaxy = Maxy + dy4
        If oProp(avIndex).OriginTopLeft Then SwapSingle(BoxMinx, BoxMiny, BoxMaxx, BoxMaxy)
        ' Decides whether the text goes through the scalable path (bScale), whether it comes from
        ' a text file, and where any Unicode-hex part starts (TargetFileNum). It also fills the
        ' style parameters.
        bScale = oModCyrazo(avIndex).GiveMeTextAsciiFile(sKeimeno1, sTextFile, TStyle, sTextParam, bArabicShape, bCharStyle, bFastText, bMarkShape, lTextFlags, TargetFileNum, lCurrentFixedSizeText)
        oDim(avIndex).lCurrentFixedSizeText = lCurrentFixedSizeText
        If Not bScale Then
            ' When that lookup gives no scalable text, the parameters come from the current API
            ' text settings. Only then, for Language 30, is the text passed through wingreek.
            bScale = prgSxd4.CurrentApiTextParam(TStyle, sTextParam, bArabicShape, bCharStyle, bFastText, bMarkShape, lTextFlags, avIndex)
            If oProp(avIndex).Language = 30 And bScale Then wingreek(sKeimeno1)
        End If
        ' The text from position TargetFileNum onward is decoded from Unicode hex. Example: length
        ' 10 and TargetFileNum 4 keep characters 4 to 10. A start position past the end draws
        ' nothing.
        If TargetFileNum <> 0 Then
            If Len(sKeimeno1) - TargetFileNum + 1 > 0 Then
                sKeimeno1 = TextFromUnicodeHex(Right$(sKeimeno1, Len(sKeimeno1) - TargetFileNum + 1))
            Else
                Exit Sub
            End If
        End If
        ' OK is only ever set here and otherwise stays False. It marks scalable text that is
        ' range-checked, hit-tested, in orientation 2, or drawn in fast mode.
        If bScale Then If TRange <> 0 Or atr = -1 Or TextOrient = 2 Or FastTextOn = 1 Then OK = True
        ' Draw styles 8 and 16 suppress drawing unless x2 equals -10000000.
        If TextDrawStyle = 8 Or TextDrawStyle = 16 Then
            If x2 <> -10000000 Then bFastNoDraw = True
        Else
            bFastNoDraw = False
        End If
        ' With atr -1 the text's box x1..y2 is tested against the esel rectangle. On a miss, atr
        ' is returned as -2 and nothing is drawn. Scalable text with a transform skips this test
        ' and goes straight on.
        If atr = -1 Then
            If Not bScale Then
                If Not BoxClip(x1, y1, x2, y2, eselx1m, esely1m, eselx2m, esely2m, avIndex) Then
                    atr = -2
                   GoTo Exit_
                Else
                   GoTo fresh1
                End If
            ElseIf Ttransf = 0 Then
                If Not BoxClip(x1, y1, x2, y2, eselx1m, esely1m, eselx2m, esely2m, avIndex) Then
                    atr = -2
                   GoTo Exit_
                Else
                   GoTo fresh1
                End If
            End If
        End If
fresh1:
        LStartLine = 1
        LStartChar = 1
        ' A non-empty sTextFile means the lines come from that file. Otherwise the string itself
        ' is split at PJMD.
        If Len(sTextFile) <> 0 Then
            If FnExist(sTextFile) = 0 Then
                'Display the Keimeno Line by Line in the Cut Boundaries
                Call OpenForInAsciiFile(sTextFile, sTextLineID1)
                ' In range mode, message 27 is shown once before the file is read.
                If TRange <> 0 Then GetMessage(27, sMsg, avIndex) : oModSxd(avIndex).sxdmsg(sMsg, 0) : sMsg = Nothing
            Else
                GoTo Get_WinError
            End If
        Else
           GoTo PJMD
        End If
' Each pass reads one file line and appends Chr(13), so every line ends the same way as the lines
' split from a string. CueToNextLine then asks for the next pass.
AAA:
        If Not EOF(sTextLineID1) Then
            sLineInput = LineInput(sTextLineID1) : dejikena(sLineInput) : sLineInput = sLineInput + wc
            SxdText_ShowKeimeno(bScale, funcbit, sLineInput, atr, ClrIndex, TRange, FromBlock, TextOrient, DxfOutOn, x1, y1, txt13, x2, y2, ay1, BoxMinx, BoxMiny, BoxMaxx, BoxMaxy, div1, div2, selPointZ, vDot, dx5, dy5, mat2d, oScalex, oScaley, Ttransf, lClrTitos, mat2, cMultP1, wc, bMarkShape, sTextLineID, OldTextxt, dy4, OldTextD1, dx4, oldXax1, ltextLen, lI2, lakeno, aKeno, KenoCnt, KenoI1, TextAngle, FontNameChar1, TextStyle1, bArabicCalculated, lSwap, sKeimeno4, dFontWidth, DoNotEnterDynamicOn, vector_text_export_on, mScX, mScY, OK, slctTextPoint, slctTextNChar, actimat2d, tmpmat2d, oldYax1, oldYax2, oldXax2, lNewH, LineXsum, FontWidth2, PointBefore, PointAfter, ptrGreekSpaces, LStartLine, LStartChar, sKeimeno1, ChrWidth1, mnFontWidth, ptrGreekSpacesDescent, ptrGreekSpacesAscent, bArabicFound, sTextParam, bArabicShape, bCharStyle, bFastText, lTextFlags, ptrLeftOrRightSpaces, ifa, ptrArabicSpaces, UniIndex, lStep, lOutOfBox1, IMaxSafe, txt1, tyt1, vAngle, TrCosTheta, TrSinTheta, LStartX, sKey, lPtr, myRan, vAngle9, sAngle, hasUnderline, mta2d, xNew1, yNew1, xNew2, yNew2, xNew3, yNew3, xNew4, yNew4, dCsi, bFastNoDraw, NewAngle, TextDrawStyle, nCharStyle, iTextStyle, FastTextOn, SxdState, lI1, bFontBoldFound, CyrazoStatus, dd, NewAngle2, sChrGet, sChrGet1, TStyle, tCCWangle1, tCCWangle2, SxdFontIsOpen, LineID, SwVar, sFontName3, TextOn, nCharStyle1, sKeimeno2, iFontFace, FontStreamPos, SxdFontInMemory, SxdFontHandle, retc, retc1, letterBefore, bOldMbf, MyFontWidth1, Char170, DrawStyleO, DrawPaxO, cSingle, cSingle1, retc2, retc3, retc4, sTextFile, CueToExit, CueToNextLine, UnicodeHex, mat3d, Angle_K0, Angle_K1, iTextDir, lKeno1, lKeno2, lKeno3, lKeno4, alpha1, byDefault1, sChrGetZ)
            ' CueToExit takes priority over CueToNextLine, and either outcome without a next-line
            ' request ends the call.
            If CueToExit Then GoTo Exit_
            If CueToNextLine Then
                GoTo AAA
            Else
                GoTo Exit_
            End If
        Else
            GoTo Exit_
        End If
' When the file check fails, message 8 is appended to the file name and drawn in place of the
' file's contents. sTextFile is cleared so that Exit_ does not try to close a file that was never
' opened.
Get_WinError:
        GetMessage(8, sMsg, avIndex)
        sLineInput = sTextFile & sMsg
        sTextFile = Nothing
        SxdText_ShowKeimeno(bScale, funcbit, sLineInput, atr, ClrIndex, TRange, FromBlock, TextOrient, DxfOutOn, x1, y1, txt13, x2, y2, ay1, BoxMinx, BoxMiny, BoxMaxx, BoxMaxy, div1, div2, selPointZ, vDot, dx5, dy5, mat2d, oScalex, oScaley, Ttransf, lClrTitos, mat2, cMultP1, wc, bMarkShape, sTextLineID, OldTextxt, dy4, OldTextD1, dx4, oldXax1, ltextLen, lI2, lakeno, aKeno, KenoCnt, KenoI1, TextAngle, FontNameChar1, TextStyle1, bArabicCalculated, lSwap, sKeimeno4, dFontWidth, DoNotEnterDynamicOn, vector_text_export_on, mScX, mScY, OK, slctTextPoint, slctTextNChar, actimat2d, tmpmat2d, oldYax1, oldYax2, oldXax2, lNewH, LineXsum, FontWidth2, PointBefore, PointAfter, ptrGreekSpaces, LStartLine, LStartChar, sKeimeno1, ChrWidth1, mnFontWidth, ptrGreekSpacesDescent, ptrGreekSpacesAscent, bArabicFound, sTextParam, bArabicShape, bCharStyle, bFastText, lTextFlags, ptrLeftOrRightSpaces, ifa, ptrArabicSpaces, UniIndex, lStep, lOutOfBox1, IMaxSafe, txt1, tyt1, vAngle, TrCosTheta, TrSinTheta, LStartX, sKey, lPtr, myRan, vAngle9, sAngle, hasUnderline, mta2d, xNew1, yNew1, xNew2, yNew2, xNew3, yNew3, xNew4, yNew4, dCsi, bFastNoDraw, NewAngle, TextDrawStyle, nCharStyle, iTextStyle, FastTextOn, SxdState, lI1, bFontBoldFound, CyrazoStatus, dd, NewAngle2, sChrGet, sChrGet1, TStyle, tCCWangle1, tCCWangle2, SxdFontIsOpen, LineID, SwVar, sFontName3, TextOn, nCharStyle1, sKeimeno2, iFontFace, FontStreamPos, SxdFontInMemory, SxdFontHandle, retc, retc1, letterBefore, bOldMbf, MyFontWidth1, Char170, DrawStyleO, DrawPaxO, cSingle, cSingle1, retc2, retc3, retc4, sTextFile, CueToExit, CueToNextLine, UnicodeHex, mat3d, Angle_K0, Angle_K1, iTextDir, lKeno1, lKeno2, lKeno3, lKeno4, alpha1, byDefault1, sChrGetZ)
        If CueToExit Then GoTo Exit_
        If CueToNextLine Then
            GoTo AAA
        Else
            GoTo Exit_
        End If
        '----------------------------------------------------
Exit_:
        ' The file is closed only while sTextFile is still set, which holds only on the route that
        ' opened it.
        If Len(sTextFile) <> 0 Then LibFileIO.FileClose(sTextLineID1)
        'End Box Clip
        sKeimeno2 = Nothing
        sLineInput = Nothing
        sTextFile = Nothing
        ' The work arrays are released before returning because they are reallocated on every
        ' call.
        mat2d = Nothing
        cSingle = Nothing
        cSingle1 = Nothing
        mta2d = Nothing
        Exit Sub
' String input. Non-scalable text is cut into lines at each Chr(13), and scalable text is passed
' on whole.
PJMD:
        '----------------------------------------------------
        'Display the Keimeno Character by Character in the Cut Boundaries
        '----------------------------------------------------
        If DefSxdTEditor = 0 Then
            If Not bScale Then
                While LStartLine <> 0
                    ' Each line keeps its Chr(13). For "AB"+CR+"C"+CR, the first search finds 3
                    ' and gives "AB"+CR; the next starts at 4, finds 6 and gives "C"+CR; then
                    ' InStr returns 0 and the loop ends. Characters after the last Chr(13) are not
                    ' passed on by this loop.
                    LStartLine = modUpgradeFunctions.InStr(LStartChar, sKeimeno1, wc)
                    If LStartLine <> 0 Then
                        sLineInput = Mid$(sKeimeno1, LStartChar, LStartLine - LStartChar + 1)
                        SxdText_ShowKeimeno(bScale, funcbit, sLineInput, atr, ClrIndex, TRange, FromBlock, TextOrient, DxfOutOn, x1, y1, txt13, x2, y2, ay1, BoxMinx, BoxMiny, BoxMaxx, BoxMaxy, div1, div2, selPointZ, vDot, dx5, dy5, mat2d, oScalex, oScaley, Ttransf, lClrTitos, mat2, cMultP1, wc, bMarkShape, sTextLineID, OldTextxt, dy4, OldTextD1, dx4, oldXax1, ltextLen, lI2, lakeno, aKeno, KenoCnt, KenoI1, TextAngle, FontNameChar1, TextStyle1, bArabicCalculated, lSwap, sKeimeno4, dFontWidth, DoNotEnterDynamicOn, vector_text_export_on, mScX, mScY, OK, slctTextPoint, slctTextNChar, actimat2d, tmpmat2d, oldYax1, oldYax2, oldXax2, lNewH, LineXsum, FontWidth2, PointBefore, PointAfter, ptrGreekSpaces, LStartLine, LStartChar, sKeimeno1, ChrWidth1, mnFontWidth, ptrGreekSpacesDescent, ptrGreekSpacesAscent, bArabicFound, sTextParam, bArabicShape, bCharStyle, bFastText, lTextFlags, ptrLeftOrRightSpaces, ifa, ptrArabicSpaces, UniIndex, lStep, lOutOfBox1, IMaxSafe, txt1, tyt1, vAngle, TrCosTheta, TrSinTheta, LStartX, sKey, lPtr, myRan, vAngle9, sAngle, hasUnderline, mta2d, xNew1, yNew1, xNew2, yNew2, xNew3, yNew3, xNew4, yNew4, dCsi, bFastNoDraw, NewAngle, TextDrawStyle, nCharStyle, iTextStyle, FastTextOn, SxdState, lI1, bFontBoldFound, CyrazoStatus, dd, NewAngle2, sChrGet, sChrGet1, TStyle, tCCWangle1, tCCWangle2, SxdFontIsOpen, LineID, SwVar, sFontName3, TextOn, nCharStyle1, sKeimeno2, iFontFace, FontStreamPos, SxdFontInMemory, SxdFontHandle, retc, retc1, letterBefore, bOldMbf, MyFontWidth1, Char170, DrawStyleO, DrawPaxO, cSingle, cSingle1, retc2, retc3, retc4, sTextFile, CueToExit, CueToNextLine, UnicodeHex, mat3d, Angle_K0, Angle_K1, iTextDir, lKeno1, lKeno2, lKeno3, lKeno4, alpha1, byDefault1, sChrGetZ)
                        If CueToExit Then Exit While
                        If CueToNextLine Then GoTo AAA
                        ' The next search starts just past the carriage return that was found.
                        LStartChar = LStartLine + 1
                    End If
                End While
            Else
                ' Scalable text reaches SxdText_ShowKeimeno in one call, carriage returns
                ' included.
                sLineInput = sKeimeno1
                SxdText_ShowKeimeno(bScale, funcbit, sLineInput, atr, ClrIndex, TRange, FromBlock, TextOrient, DxfOutOn, x1, y1, txt13, x2, y2, ay1, BoxMinx, BoxMiny, BoxMaxx, BoxMaxy, div1, div2, selPointZ, vDot, dx5, dy5, mat2d, oScalex, oScaley, Ttransf, lClrTitos, mat2, cMultP1, wc, bMarkShape, sTextLineID, OldTextxt, dy4, OldTextD1, dx4, oldXax1, ltextLen, lI2, lakeno, aKeno, KenoCnt, KenoI1, TextAngle, FontNameChar1, TextStyle1, bArabicCalculated, lSwap, sKeimeno4, dFontWidth, DoNotEnterDynamicOn, vector_text_export_on, mScX, mScY, OK, slctTextPoint, slctTextNChar, actimat2d, tmpmat2d, oldYax1, oldYax2, oldXax2, lNewH, LineXsum, FontWidth2, PointBefore, PointAfter, ptrGreekSpaces, LStartLine, LStartChar, sKeimeno1, ChrWidth1, mnFontWidth, ptrGreekSpacesDescent, ptrGreekSpacesAscent, bArabicFound, sTextParam, bArabicShape, bCharStyle, bFastText, lTextFlags, ptrLeftOrRightSpaces, ifa, ptrArabicSpaces, UniIndex, lStep, lOutOfBox1, IMaxSafe, txt1, tyt1, vAngle, TrCosTheta, TrSinTheta, LStartX, sKey, lPtr, myRan, vAngle9, sAngle, hasUnderline, mta2d, xNew1, yNew1, xNew2, yNew2, xNew3, yNew3, xNew4, yNew4, dCsi, bFastNoDraw, NewAngle, TextDrawStyle, nCharStyle, iTextStyle, FastTextOn, SxdState, lI1, bFontBoldFound, CyrazoStatus, dd, NewAngle2, sChrGet, sChrGet1, TStyle, tCCWangle1, tCCWangle2, SxdFontIsOpen, LineID, SwVar, sFontName3, TextOn, nCharStyle1, sKeimeno2, iFontFace, FontStreamPos, SxdFontInMemory, SxdFontHandle, retc, retc1, letterBefore, bOldMbf, MyFontWidth1, Char170, DrawStyleO, DrawPaxO, cSingle, cSingle1, retc2, retc3, retc4, sTextFile, CueToExit, CueToNextLine, UnicodeHex, mat3d, Angle_K0, Angle_K1, iTextDir, lKeno1, lKeno2, lKeno3, lKeno4, alpha1, byDefault1, sChrGetZ)
                If CueToExit Then GoTo Exit_
                If CueToNextLine Then GoTo AAA
            End If
        End If
        '-Fine Sxd Text---------------------------------------------------
        GoTo Exit_
' Every error lands here and goes back to the statement after the one that failed, so the routine
' carries on to its normal exit.
Err_:
        Resume Next
    End Sub
End Class

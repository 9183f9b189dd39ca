' Measures and lays out text, draws circles as regular polygons, draws ellipses and rectangles,
' draws the selection box, and copies XYZ coordinate triples to and from segmented memory. Every
' routine works on the per-document objects picked by avIndex (oProp, oDim, oModSxd, oModCyrazo
' and others). The drawing routines also depend on shared mode flags: DivVertOn adds vertices to
' the vertex selection, DivIsOn switches to explode or point collection, and ftojo and atr switch
' between plain drawing and selection. PolygonDrawOrSelect sets atr to -2 to report a selection
' hit, and both polygon loops stop when they see that value. SetPolygDivIsOn sets the explode
' mode, and when cleared it hands back the point string that ShowPolygonEllipse built up in
' ExpEll.
Partial Friend Class cModSxd2
    ''' <summary>
    ''' Set by MakeShowPolygon and ShowPolygonEllipse whenever DivVertOn is Area_i or Length_i. It
    ''' holds pi·r² or 2·pi·r for a circle, and pi·aR·bR or pi·(aR+bR) for an ellipse. With r = 2
    ''' and Area_i it becomes about 12.566.
    ''' </summary>
    Dim EArea As Object

    Public Sub GetTextGeometry(ByVal sText As String, ByRef TStyle As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef ScX As Single, ByRef ScY As Single, ByRef mXw As Single, ByRef myW As Single, ByRef Ttransf As Short, ByRef mat2(,) As Single, ByRef TxtX As Single, ByRef TxtY As Single, ByRef tHeight As Single, ByRef tAngle As Single, ByRef tWidth As Single)
        Dim tTextScale As Single
        Dim tFontName As String
        Dim tbBold As Boolean, tbItalic As Boolean, tbUnderline As Boolean, bTextLineHasBranches As Boolean
        Dim tPath As Integer
        Dim TTypeFace As String
        Dim SsLen As Integer
        Dim tQuality As Short
        Dim txtWidth1 As Single
        Dim TextScale As Single
        Dim k As Integer

        ' ScY is the text scale, with 1 used when it is zero or negative. For example, ScY = 0
        ' gives the same height and fallback width as ScY = 1.
        tTextScale = ScY
        If tTextScale <= 0 Then
            tTextScale = 1
        End If

        ' Fills txtWidth1, the per-character width of the style, and TextScale. These feed the
        ' height below and the character-count fallback width at the end.
        InfoTextStyle(TStyle, txtWidth1, TextScale)
        'Πίνακας που μετατρέπει τα δεδομένα κειμένου ανάλογα με την πολυγραμμή ****15/9/2007
        tHeight = prgSxd4.GetTxtHeight(mat2, TextScale * tTextScale, avIndex)
        'ΓΩΝΙΑ ΤΥΠΟΥ
        tAngle = prgSxd4.GetTxtTheta(mat2, avIndex)
        tWidth = 0
        ' A PltTextQuality of -1 skips the vector measurement completely, so tWidth stays 0 and
        ' the estimate from the character count is used.
        If oProp(avIndex).PltTextQuality <> -1 Then
            If oModCyrazo(avIndex).GiveMeTextAsciiFile(sText, TTypeFace, TStyle, tFontName, tbBold, tbItalic, tbUnderline, bTextLineHasBranches, tPath, SsLen, 0) = False Then
                If prgSxd4.CurrentApiTextParam(TStyle, tFontName, tbBold, tbItalic, tbUnderline, bTextLineHasBranches, tPath, avIndex) = True Then
                    If oProp(avIndex).Language = AppLanguagesE.greek Then
                        LibGen.wingreek(sText) 'Αν δεν υπάρχει Font (True Type ή Ελληνικό Font) αντικατάσταση του ελληνικού κειμένου με Λατινικά Γράμματα
                    End If
                End If
            End If
            ' A nonzero SsLen marks where the hex-coded Unicode part of sText begins. With Len =
            ' 10 and SsLen = 4, the last 7 characters (positions 4 to 10) are decoded. The guard
            ' stops a negative length from reaching Right.
            If SsLen <> 0 Then
                If Len(sText) - SsLen + 1 > 0 Then
                    sText = TextFromUnicodeHex(Right(sText, Len(sText) - SsLen + 1))
                End If
            End If
            Dim ist As Integer
            Dim fstl, ssx1, ssy2, InString As Single
            Dim tMinXFont As Single, tMaxYFont As Single
            Dim SXX1() As Single, SYY1() As Single, SXX2() As Single, SYY2() As Single
            fstl = 1
            InString = 1
            ' The caller's quality is saved and forced to 0 while GetTextVectorsAPI runs. The
            ' saved value is put back after the loop.
            tQuality = oProp(avIndex).PltTextQuality
            oProp(avIndex).PltTextQuality = 0
            ' Each pass measures the segment that ends at the next Chr(13), then moves InString
            ' past it. Only segments that end in a carriage return are measured. When sText has
            ' none, tWidth stays 0 and the fallback applies.
            Do While fstl <> 0
                fstl = InStr(InString, sText, Chr(13))
                If fstl <> 0 Then
                    Dim text1 As String = Mid(sText, InString, fstl - InString)
                    ' Returns the number of stroke segments. The start points come back in
                    ' SXX1/SYY1 and the end points in SXX2/SYY2, all indexed from 1.
                    ist = GetTextVectorsAPI(text1, tFontName, tHeight, bTextLineHasBranches, tbBold, tbItalic, tbUnderline, SXX1, SYY1, SXX2, SYY2, avIndex)
                    If ist > 0 Then
                        ' The extremes are seeded from the first stroke point so that FindMaxMinXY
                        ' has real values to widen.
                        ssx1 = SXX1(1)
                        ssy2 = SYY1(1)
                        tMinXFont = SXX1(1)
                        tMaxYFont = SYY1(1)
                        For k = 1 To ist
                            FindMaxMinXY(SXX1(k), SYY1(k), tMinXFont, ssx1, tMaxYFont, ssy2)
                            FindMaxMinXY(SXX2(k), SYY2(k), tMinXFont, ssx1, tMaxYFont, ssy2)
                        Next k
                        ' The widest line wins. Its horizontal extent is scaled by 0.6, so a line
                        ' spanning 0 to 50 gives a width of 30.
                        If tWidth < Math.Abs(tMinXFont - ssx1) * 0.6 Then
                            tWidth = Math.Abs(tMinXFont - ssx1) * 0.6
                        End If
                    End If
                    InString = fstl + 1
                End If
            Loop
            oProp(avIndex).PltTextQuality = tQuality
        End If
        ' Fallback width is the per-character width times the number of characters. For example,
        ' 12 characters at 2.5 each gives 30.
        If tWidth = 0 Then
            tWidth = prgSxd4.GetTxtWidth(mat2, txtWidth1 * tTextScale, avIndex) * Len(sText)
        End If
        ' The insertion point is copied before the transform so that txt1 and tyt1 keep their
        ' untransformed values.
        TxtX = txt1
        TxtY = tyt1

        oMath(avIndex).Transform2xy(TxtX, TxtY, mat2)
    End Sub

    Public Sub CloseSxdFonts()
        Dim mw2 As Single, Mh2 As Single, MTxtHeight As Single, myCos As Single, mySin As Single, tTextScale As Single, tStylemh As Single, tStylenW As Single, tstyleFi As Single, TextScale As Single
        Dim txtMstyle As Short, yrot As Short, itin As Short
        Dim tText As String

        Dim tMat2(,) As Single
        Dim tTextR As Short, mklen As Short, SsLen As Short, szx As Short

        ' SxdText is called with an empty string, style -1, zero counters and a fresh 4×4 matrix
        ' (indices 0 to 3). The locals only carry values in and out of that call and are thrown
        ' away afterwards.
        txtMstyle = -1
        ReDim tMat2(3, 3)
        szx = 0
        tText = vbNullString
        itin = 0
        SxdText(szx, tText, Mh2, mw2, MTxtHeight, TextScale, myCos, mySin, tStylemh, tTextScale, tStylenW, tstyleFi, yrot, yrot, txtMstyle, tTextR, tMat2, mklen, SsLen, itin, 0, vbNullString)
        tMat2 = Nothing
    End Sub

    ''' <summary>
    ''' Draws an axis-aligned rectangle moved by (x1dist, y1dist). Its corners come from
    ''' xyz1(1),xyz1(2) and xyz1(4),xyz1(5); elements 3 and 6 are not read. The four lines run left,
    ''' top or bottom, right, then back to the start, so the outline is closed.
    ''' </summary>
    Public Sub ShowMoveDocument(ByRef xyz1() As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef cclr As Short)

        With oModSxd(avIndex)
            .SxdLine(xyz1(1) + x1dist, xyz1(2) + y1dist, xyz1(1) + x1dist, xyz1(5) + y1dist, cclr)
            .SxdLine(xyz1(1) + x1dist, xyz1(5) + y1dist, xyz1(4) + x1dist, xyz1(5) + y1dist, cclr)
            .SxdLine(xyz1(4) + x1dist, xyz1(5) + y1dist, xyz1(4) + x1dist, xyz1(2) + y1dist, cclr)
            .SxdLine(xyz1(4) + x1dist, xyz1(2) + y1dist, xyz1(1) + x1dist, xyz1(2) + y1dist, cclr)
        End With
    End Sub

    ''' <summary>
    ''' BoxOn = 0 draws a circle as a regular polygon with nber sides, centred at (fx, fy). Any
    ''' other value draws the rectangle spanned by (fx, fy) and (nX, nY). ekind 0 draws, selects or
    ''' explodes the edges, and ekind 1 writes them out as line points.
    ''' </summary>
    Public Sub MakeShowPolygon(ByRef BoxOn As Short, ByRef ekind As Short, ByRef fx As Single, ByRef fy As Single, ByRef nX As Single, ByRef nY As Single, ByRef r As Single, ByVal nber As Object, ByRef atr As Short, ByRef sProperties() As String, ByRef sKey As String)
        Dim i As Single
        Dim lx1 As Single, ly1 As Single, lz1 As Single
        Dim lx2 As Short, ly2 As Short
        Dim locsss As Short, iot1 As Short
        Dim YLocp1 As Short
        Dim iot As Short

        If BoxOn = 0 Then
            If DivVertOn = CadVertexDivide_i.Area_i Then
                EArea = 3.14159265358979 * r ^ 2
            End If
            If DivVertOn = CadVertexDivide_i.Length_i Then
                EArea = 3.14159265358979 * 2 * r
            End If
            ' Fewer than two sides draws nothing. In mode 0 with no selection active, the radius
            ' is recomputed as the distance from the centre to (nX, nY).
            If Not nber < 2 Then
                If ekind = 0 And ftojo = 0 Then
                    oMath(avIndex).Distance(fx, fy, nX, nY, r)
                End If
                If r <> 0 Then
                    ' When native circles are allowed and all the listed graphics and mode
                    ' conditions hold, a true circle is drawn first. If atr differs from the ly2
                    ' value returned above, the routine stops there. Otherwise the polygon below
                    ' is drawn over it as well.
                    If oCyrazo(avIndex).m_NoApiCircle = False Then
                        oModSxd(avIndex).GetCurrentGraphClretc(YLocp1, locsss, iot, iot1, lx2, ly2)
                        If atr >= 0 And YLocp1 = 0 And lx2 = 0 And DivVertOn = 0 And dim3 = 0 And ftojo <> 0 Then
                            oModSxd(avIndex).SxdCircle(fx, fy, r, atr)
                            If atr <> ly2 Then
                                Exit Sub
                            End If
                        End If
                    End If
                    Dim wthita As Single, ddx2 As Single, ddy2 As Single, ddx1 As Single, ddy1 As Single, wmm As Single, CrPoints As Short
                    ' wmm is the angle step in degrees, for example 60 for nber = 6. The loop runs
                    ' nber times and ends at 360°, which is the starting angle, so the last chord
                    ' closes the polygon.
                    wmm = 360 / nber
                    i = 0
                    CrPoints = nber
                    wthita = 0
                    PolarPoint(fx, fy, r, wthita, ddx1, ddy1)
                    For iot = 1 To CrPoints
                        wthita = wthita + wmm
                        PolarPoint(fx, fy, r, wthita, ddx2, ddy2)
                        If ekind = 0 Then
                            ' In vertex-division mode each chord's endpoints are added to the
                            ' vertex selection before the chord is drawn or exploded.
                            If DivVertOn <> CadVertexDivide_i.None_i Then oModCyrazo(avIndex).AddInVertexSel(DivVertOn, EVert, VertRec, ddx1, ddy1, ddx2, ddy2)
                            If DivIsOn = 1 Then
                                ' In explode mode the start point is passed to NewDrawLine in
                                ' lx1/ly1/lz1 as well. The line is then plotted from the start
                                ' point to whatever NewDrawLine leaves in lx1/ly1. i stays 0, so
                                ' it serves as the z value.
                                lx1 = ddx1
                                ly1 = ddy1
                                lz1 = i
                                locsss = 0
                                oModSxd1(avIndex).NewDrawLine(locsss, ddx1, ddy1, i, lx1, ly1, lz1, sProperties, False)
                                oModSxd(avIndex).MainExplodeStr()
                                'PLOT LINE
                                oModSxd(avIndex).SxdLine(ddx1, ddy1, lx1, ly1, atr)
                            ElseIf atr >= 0 And dim3 = 0 And ftojo <> 0 Then
                                oModSxd(avIndex).SxdLine(ddx1, ddy1, ddx2, ddy2, atr)
                            Else
                                PolygonDrawOrSelect(ddx1, ddy1, ddx2, ddy2, atr, 0)
                            End If
                            ' A value of -2 means PolygonDrawOrSelect found a selection hit, so
                            ' the remaining chords are skipped.
                            If atr = -2 Then
                                Exit Sub
                            End If
                        ElseIf ekind = 1 Then
                            oModSxd1(avIndex).WriteLinesPoints(ddx1, ddy1, i, ddx2, ddy2, i)
                        End If
                        ' The end of this chord becomes the start of the next one, so each vertex
                        ' is computed only once.
                        ddx1 = ddx2
                        ddy1 = ddy2
                    Next iot
                End If
            End If
        Else
            Dim nh As Single, nnx As Single, nny As Single, nw As Single
            ' The corners go to ShowSaveParallilogrammo in the order (nh,nnx), (nh,nny), (nw,nny),
            ' (nw,nnx), after SwapSingle has run on the two points.
            nh = fx : nnx = fy
            nw = nX : nny = nY
            i = 0
            SwapSingle(nh, nnx, nw, nny)

            oModCyrazo(avIndex).ShowSaveParallilogrammo(ekind, nh, nnx, nh, nny, nw, nny, nw, nnx, atr, sProperties)
        End If
    End Sub

    Public Sub ShowRectWithCross(ByRef fx As Single, ByRef fy As Single, ByRef nX As Single, ByRef nY As Single, ByRef atr As Short)
        Dim lx1 As Single, ly1 As Single

        ' Works on copies so that nX and nY keep the caller's values for the comparisons below.
        ' Each edge is drawn only when its coordinate differs from the unswapped nX or nY, so a
        ' degenerate box skips the edges that match.
        lx1 = fx : ly1 = fy
        Dim lx2, ly2 As Single
        lx2 = nX : ly2 = nY
        SwapSingle(lx1, ly1, lx2, ly2)
        If lx1 <> nX Then oModSxd(avIndex).SxdLine(lx1, ly1, lx1, ly2, atr)
        If ly2 <> nY Then oModSxd(avIndex).SxdLine(lx1, ly2, lx2, ly2, atr)
        If nX <> lx2 Then oModSxd(avIndex).SxdLine(lx2, ly2, lx2, ly1, atr)
        If ly1 <> nY Then oModSxd(avIndex).SxdLine(lx2, ly1, lx1, ly1, atr)
    End Sub

    ''' <summary>
    ''' Sets the explode mode. When the mode is set back to 0, the point string built up in ExpEll
    ''' under mode 2 is handed to the caller first. ExpEll is always cleared, so the next collection
    ''' starts empty.
    ''' </summary>
    Public Sub SetPolygDivIsOn(ByRef DivEll As Short, ByRef ExpEllStr As String)
        If DivEll = 0 Then
            ExpEllStr = ExpEll
        End If
        ExpEll = vbNullString
        DivIsOn = DivEll
    End Sub

    ''' <summary>
    ''' Draws an ellipse with semi-axes aR and bR as an nber-sided polyline, optionally transformed
    ''' by mat2. Depending on the flags it may instead use a line-style routine, emit an SVG element
    ''' or polyline, collect bounds, add vertices, explode into lines, or select. Auto-osnap is
    ''' switched off for the drawing and always put back at LetRestoreOsnap.
    ''' </summary>
    Public Sub ShowPolygonEllipse(ByVal fx As Single, ByVal fy As Single, ByRef aR As Single, ByRef bR As Single, ByRef DoTrans As Short, ByRef mat2(,) As Single, ByRef nber As Single, ByRef atr As Short, ByRef pax As Short, ByRef iDrawStyle As Short, ByRef sProperties() As String, ByRef sKey As String, Optional ByRef ArcRange As Short = 0, Optional ByRef elx2 As Single = 0, Optional ByRef elx1 As Single = 0, Optional ByRef ely2 As Single = 0, Optional ByRef ely1 As Single = 0)
        Dim i As Short
        Dim DrawSucc As Boolean
        Dim iot2 As Short
        Dim iot1 As Short
        Dim CrPointPlusOne As Short
        Dim WholeFirst As Short
        Dim iot As Short
        Dim x, Wth, wll2, wllself, a6, ux1, ux2, w, x1, x2, uy1, uy2 As Single
        Dim TmpOsnap As Single
        Dim tOsnapObject As OsnapObject

        TmpOsnap = oProp(avIndex).AutoOSnap
        Dim y As Single, iw, iy, iz As Single
        ' Nothing is drawn with fewer than two sides or a zero axis. A pax of 0 is written back to
        ' the caller as 1.
        If Not (nber < 2 Or aR = 0 Or bR = 0) Then
            If pax = 0 Then
                pax = 1
            End If
            ' Sets up a rotation recurrence: each new point is (uy1·cos w − (aR/bR)·sin w·uy2,
            ' (bR/aR)·sin w·uy1 + cos w·uy2), starting from (aR, 0), which steps the parametric
            ' angle by w. Example: aR = 4, bR = 2, nber = 4 (cos 0, sin 1) gives (4,0) → (0,2) →
            ' (−4,0).
            Wth = 360 / nber
            wll2 = FnCos(Wth)
            a6 = FnSin(Wth)
            ux2 = aR / bR * a6
            ux1 = bR / aR * a6
            uy1 = aR
            uy2 = 0
            If DivVertOn = CadVertexDivide_i.Area_i Then
                EArea = 3.14159265358979 * aR * bR
            End If
            If DivVertOn = CadVertexDivide_i.Length_i Then
                EArea = 3.14159265358979 * (aR + bR)
            End If
            ' The loop runs i = 2 to nber + 1, which produces exactly nber segments.
            WholeFirst = CShort(nber + 1)
            'DoTrans = 1 IF NOT TTRASFORM IS IDENTITY
            If iDrawStyle <> 0 And atr <> -1 And DivVertOn <> -1 AndAlso prgGlobals.oProp(avIndex).IsComplexLineStyle(iDrawStyle) = False Then
                DrawSucc = DrawStyleEllipse(fx, fy, aR, bR, CShort(nber), atr, pax, iDrawStyle, DoTrans, mat2)
                If DrawSucc = True And ArcRange = 0 And DivVertOn = 0 And oDim(avIndex).WriteToSVG = False And DivIsOn = 0 Then GoTo LetRestoreOsnap
            End If
            ' Registers the ellipse for auto-osnap. With a transform, the bounds come from the
            ' four transformed box corners and the centre is transformed too. Zeroing AutoOSnap
            ' afterwards relies on TmpOsnap, which was captured at entry, to restore it.
            If oProp(avIndex).AutoOSnap <> 0 Then
                If oDim(avIndex).CrossHairOn = False Then
                    tOsnapObject.ObjectType = CyrazoItemType.Ellipse_i
                    tOsnapObject.x1 = fx
                    tOsnapObject.y1 = fy
                    tOsnapObject.aR = aR
                    tOsnapObject.bR = bR
                    If prgSxd4.ArrayHasTrans(mat2) = False Then
                        tOsnapObject.Angle = 0
                        tOsnapObject.Minx = fx - aR
                        tOsnapObject.Miny = fy - bR
                        tOsnapObject.Maxx = fx + aR
                        tOsnapObject.Maxy = fy + bR
                    Else
                        tOsnapObject.Angle = prgSxd4.GetTxtTheta(mat2, avIndex)
                        oModSxd1(avIndex).TransFindBoxMinMaxXY(fx - aR, fy - bR, fx - aR, fy + bR, fx + aR, fy + bR, fx + aR, fy - bR, tOsnapObject.Minx, tOsnapObject.Miny, tOsnapObject.Maxx, tOsnapObject.Maxy, mat2)
                        oMath(avIndex).Transform2xy(tOsnapObject.x1, tOsnapObject.y1, mat2)
                    End If
                    oProp(avIndex).oAutoOSnap.SetOSnapObject(tOsnapObject)
                End If
                oProp(avIndex).AutoOSnap = 0
            End If
            ' For SVG, the translation row of a copy of mat2 is zeroed. If only a translation is
            ' left, the centre is shifted. If the matrix is twisted, the polyline path is used
            ' instead. Any other matrix wraps the element in a transform group.
            If ArcRange = 0 And oDim(avIndex).WriteToSVG = True Then
                Dim trx1, try1 As Single, Bstr As Boolean
                Dim nTrmat2(3, 3) As Single
                Bstr = False
                If DoTrans = 1 Then
                    trx1 = mat2(3, 1)
                    try1 = mat2(3, 2)
                    For iot1 = 1 To 3
                        For iot = 1 To 3
                            nTrmat2(iot1, iot) = mat2(iot1, iot)
                        Next iot
                    Next iot1
                    nTrmat2(3, 1) = 0 : nTrmat2(3, 2) = 0
                    If prgSxd4.HasTransformation(nTrmat2) = 1 Then
                        If prgSxd4.IsTwisted(nTrmat2) = True Then
                            GoTo LetItDrawPolyline
                        Else
                            oCyrazo(avIndex).oSVG.BeginTransformMatrix(mat2)
                            Bstr = True
                        End If
                    Else
                        fx = fx + trx1 : fy = fy + try1
                    End If
                End If
                If aR = bR Then
                    oCyrazo(avIndex).oSVG.AddCircle(sKey, fx, fy, aR, -1, oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth(), DrawStyle)
                Else
                    oCyrazo(avIndex).oSVG.AddEllipse(sKey, fx, fy, aR, bR, -1, oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth(), DrawStyle)
                End If
                If Bstr = True Then
                    oCyrazo(avIndex).oSVG.EndTransform()
                End If
                GoTo LetRestoreOsnap
            End If
LetItDrawPolyline:
            CrPointPlusOne = WholeFirst
            For i = 2 To CrPointPlusOne
                a6 = uy1 * wll2 - ux2 * uy2
                wllself = ux1 * uy1 + uy2 * wll2
                ' y is a constant z of 0 for the explode path. w,x is the segment start and x1,x2
                ' its end, each offset by the centre.
                y = 0
                w = uy1 + fx
                x = uy2 + fy
                x1 = a6 + fx
                x2 = wllself + fy
                If DoTrans = 1 Then
                    FastTransForm2xy(w, x, mat2)
                    FastTransForm2xy(x1, x2, mat2)
                End If
                ' With ArcRange = 1, the transformed segment endpoints widen the bounding box in
                ' elx1 to ely2, which is seeded from the first point. The segment is still
                ' processed below.
                If ArcRange = 1 Then
                    If i = 2 Then
                        elx1 = w
                        ely1 = x
                        elx2 = w
                        ely2 = x
                    End If
                    FindMaxMinXY(w, x, elx2, elx1, ely2, ely1)
                    FindMaxMinXY(x1, x2, elx2, elx1, ely2, ely1)
                Else
                    ' SVG output only collects numbered vertices here. LetRestoreOsnap turns them
                    ' into one polyline once iot2 is nonzero.
                    If oDim(avIndex).WriteToSVG = True Then
                        iot2 = iot2 + 1
                        oCyrazo(avIndex).oSVG.PushPolyLineVertices(iot2, w, x, x1, x2)
                        GoTo LetnexTwo
                    End If
                End If
                If DivVertOn <> 0 Then
                    ' DivVertOn = -1 skips all vertex, explode and draw handling, but still
                    ' advances the recurrence.
                    If DivVertOn = -1 Then
                        GoTo LetnexTwo
                    End If
                    oModCyrazo(avIndex).AddInVertexSel(DivVertOn, EVert, VertRec, w, x, x1, x2)
                End If
                If DivIsOn = 1 Then
                    iy = w
                    iz = x
                    iw = y
                    iot1 = 0
                    oModSxd1(avIndex).NewDrawLine(iot1, w, x, y, iy, iz, iw, sProperties, False)
                    oModSxd(avIndex).MainExplodeStr()
                    'PLOT LINE
                    oModSxd(avIndex).SxdLine(w, x, iy, iz, atr)

                ElseIf DivIsOn = 2 Then
                    ' Mode 2 appends only each segment's start point, so a closed ellipse adds
                    ' nber coordinate pairs.
                    ExpEll = ExpEll + Mks(w) + Mks(x)
                Else
                    If DrawSucc = False Then
                        PolygonDrawOrSelect(w, x, x1, x2, atr, iDrawStyle)
                        If atr = -2 Then Exit For
                    End If
                End If

                If atr = -2 Then
                    Exit For
                End If
LetnexTwo:
                ' The end point becomes the next start point, carrying the recurrence forward.
                uy1 = a6
                uy2 = wllself
            Next i
        End If
LetRestoreOsnap:
        oProp(avIndex).AutoOSnap = CInt(TmpOsnap)
        If oDim(avIndex).WriteToSVG = True And iot2 <> 0 Then
            oCyrazo(avIndex).oSVG.AddCyrazoPolyline(sKey, oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth(), DrawStyle)
        End If
    End Sub

    ''' <summary>
    ''' Draws one segment, or tests it against the selection box (tselx1 to tsely2) when ftojo is
    ''' nonzero. A hit is reported by setting the caller's atr to -2.
    ''' </summary>
    Public Sub PolygonDrawOrSelect(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single, ByRef atr As Short, ByRef iDrawStyle As Short)
        Dim wm As Single, onw As Short
        If ftojo = 0 Then
            oModSxd(avIndex).SxdLine(xx1, yy1, xx2, yy2, atr)
        Else
            'SELECT OR DELETE
            psalidisilineW(tselx1, tsely1, tselx2, tsely2, xx1, yy1, xx2, yy2, onw)
            ' An onw of 2 from psalidisilineW skips the segment entirely.
            If onw <> 2 Then
                If atr >= 0 Then
                    oModSxd(avIndex).SxdLine(xx1, yy1, xx2, yy2, atr)
                    ' In 3D mode the segment is also written with z = 0. CPolyOn is 1 for the
                    ' first segment and 2 for every following one, which tells Write3Dxyz whether
                    ' a polyline starts or continues.
                    If dim3 = 1 Then
                        wm = 0
                        If CPolyOn = 0 Then
                            CPolyOn = 1
                        Else
                            CPolyOn = 2
                        End If
                        oModCyrazo(avIndex).Write3Dxyz(CPolyOn, xx1, yy1, wm, xx2, yy2, wm, BlockZ1, BlockZ2, NowPlane, atr, DrawPax, DrawStyle)
                    End If
                Else
                    Dim nthreIt As Short
                    ' atr = -1 is selection. If GiveSelect reports a count of 0, atr becomes -2
                    ' and the callers' loops stop. For complex line styles, a hit from
                    ' SxdSelectComplexLine also sets -2 and resets mSelect to 0.
                    If atr = -1 Then
                        oModSxd(avIndex).SxdSelectLine(xx1, yy1, xx2, yy2, atr)
                        oModSxd(avIndex).GiveSelect(nthreIt)
                        If nthreIt = 0 Then
                            atr = -2
                            Exit Sub
                        End If
                        If prgGlobals.oProp(avIndex).IsComplexLineStyle(iDrawStyle) Then
                            If oModSxd(avIndex).SxdSelectComplexLine(xx1, yy1, xx2, yy2, iDrawStyle, atr) Then
                                atr = -2
                                oModSxd(avIndex).Set_mSelect(0)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub getsxdXYZpoints(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef midcn As Short, ByRef xyz() As Single)
        Dim iseg As Short, ioff As Short, mseg As Short, moff As Short, lofrom As Short

        ' Copies 12 bytes, which is three Singles, from the record at the segment and offset
        ' computed from ssegkm, soff0 and midcn into xyz(1) to xyz(3). MoveBytes takes the source
        ' first, then the destination. In MBF mode each value is converted to IEEE afterwards.
        ptr86(iseg, ioff, VarPtr(xyz, 1))
        AddToOffset(ssegkm, soff0, midcn, mseg, moff)
        lofrom = 12
        MoveBytes(lofrom, mseg, moff, iseg, ioff, 0)
        If modUpgradeFunctions.MBF_Format Then
            xyz(1) = IEEEs(xyz(1))
            xyz(2) = IEEEs(xyz(2))
            xyz(3) = IEEEs(xyz(3))
        End If
    End Sub

    Public Sub putsxdXYZpoints(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef midcn As Short, ByRef xyz() As Single)
        Dim iseg As Short, ioff As Short, mseg As Short, moff As Short, lofrom As Short
        Dim tFmf() As Single

        ' In MBF mode the values are converted into a temporary buffer, and that buffer is the
        ' source, so the caller's xyz keeps IEEE values. The copy is 12 bytes, which is three
        ' Singles.
        If modUpgradeFunctions.MBF_Format = True Then
            ReDim tFmf(3)
            getMBFs(xyz(1), tFmf(1))
            getMBFs(xyz(2), tFmf(2))
            getMBFs(xyz(3), tFmf(3))
            ptr86(iseg, ioff, VarPtr(tFmf, 1))
        Else
            ptr86(iseg, ioff, VarPtr(xyz, 1))
        End If

        AddToOffset(ssegkm, soff0, midcn, mseg, moff)
        lofrom = 12
        MoveBytes(lofrom, iseg, ioff, mseg, moff, 0)
    End Sub

    Public Sub putsxdXYZpoints2(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef midcn As Short, ByRef xyz() As Single)
        Dim iseg As Short, ioff As Short, mseg As Short, moff As Short, lofrom As Short
        Dim tFmf() As Single

        ' Same as putsxdXYZpoints, but for six Singles (24 bytes), for example two XYZ points.
        If modUpgradeFunctions.MBF_Format = True Then
            ReDim tFmf(6)
            getMBFs(xyz(1), tFmf(1))
            getMBFs(xyz(2), tFmf(2))
            getMBFs(xyz(3), tFmf(3))
            getMBFs(xyz(4), tFmf(4))
            getMBFs(xyz(5), tFmf(5))
            getMBFs(xyz(6), tFmf(6))
            ptr86(iseg, ioff, VarPtr(tFmf, 1))
        Else
            ptr86(iseg, ioff, VarPtr(xyz, 1))
        End If

        AddToOffset(ssegkm, soff0, midcn, mseg, moff)
        lofrom = 24

        MoveBytes(lofrom, iseg, ioff, mseg, moff, 0)
    End Sub


    Public Sub SetCurLCW(ByRef LayerNo As Short, ByRef GrClr As Short, ByRef GrPax As Short)
        ' Builds the layer label, padded with spaces to at least 8 characters. If Fnsti returns
        ' "5", the result is "Layer5" plus two spaces.
        CurLWC = "Layer" + Fnsti(LayerNo)
        If Len(CurLWC) < 8 Then CurLWC = CurLWC + Space(8 - Len(CurLWC))
    End Sub

    Public Sub sxdputmhn(ByRef h As String)
    End Sub

    Public Sub StauroNhma(ByRef OrthoOn As Short, ByRef h As String, ByRef xr As Single, ByRef Yr As Single)
    End Sub

    Public Sub SetMathWant(ByRef MathE As Short)
        ' Turning maths off also clears hasMchip, so a later MathChipInit call is needed to set it
        ' again.
        MathEnabl = MathE
        If MathEnabl = 0 Then hasMchip = 0
    End Sub

    Public Sub MathChipInit(ByRef Mchip As Short)
        ' When maths is disabled the chip result is forced to 0 and mathinit is not called. Either
        ' way the result is stored in hasMchip.
        If MathEnabl = 0 Then
            Mchip = 0
        Else
            mathinit(Mchip)
        End If
        hasMchip = Mchip
    End Sub

    Public Sub SelectStauros(ByRef xms As Short, ByRef selectw As Short, ByRef horind As Single, ByRef yms As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef Stclr As Short, ByRef mselect As Short, ByRef selecton As Short, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single)
        Dim ssx1 As Short, ssy1 As Short, ssy2 As Short, ssx2 As Short
        Dim i As Single, j As Single
        Dim SelectCursorCharTmp As Boolean

        ' The selection square extends selectw pixels on each side of the mouse and is clipped to
        ' the view limits. For example, xms = 100 and selectw = 4 give 96 to 104.
        ssx1 = xms - selectw
        ssy1 = yms - selectw
        ssx2 = xms + selectw
        ssy2 = yms + selectw
        CheckRangePoints(ssx1, ssy1, ssx2, ssy2, xminv, yminv, xmaxv, ymaxv)
        i = Stclr
        ' A hidden selection cursor or a touch screen suppresses the box unless osnap or
        ' intersection is on. Pan and dynamic zoom always suppress it.
        If oDim(avIndex).OsnapOrIntersecOn = False And (oProp(avIndex).SelectCursorHideOn = True Or oProp(avIndex).TouchScreenOn = True) Then
            SelectCursorCharTmp = True
        End If
        If (oProp(avIndex).SelectCursorHideOn = False Or oDim(avIndex).SelectForHideOn = False Or oDim(avIndex).OsnapOrIntersecOn) AndAlso (Not oDim(avIndex).PanOn And Not oDim(avIndex).ZoomDynamicOn And SelectCursorCharTmp = False) Then
            ' Over a control, the control is repainted and drawing is clipped to it, so the box
            ' does not stay on the control.
            If oAvControls(avIndex).MouseOnControlCnt Then
                oAvControls(avIndex).RepaintControl(oAvControls(avIndex).MouseOnControlCnt)
                oAvControls(avIndex).BeginControlSelectClipRegion(oAvControls(avIndex).MouseOnControlCnt)
                oModSxd3(avIndex).graphlinebox(ssx1, ssy1, ssx2, ssy2, i)
                oAvControls(avIndex).EndControlSelectClipRegion()
            Else
                oModSxd3(avIndex).graphlinebox(ssx1, ssy1, ssx2, ssy2, i)
            End If
        End If

        ' The box is marked visible whether or not it was actually drawn above.
        oDim(avIndex).SelectIsVisible = True

        ' The clipped corners are converted to world coordinates for selection. The result goes
        ' through SwapSingle, and j only receives the unused third output of SxdMouseXY.
        If mselect = 1 And selecton <> 3 Then
            oModSxd(avIndex).SxdMouseXY(ssx1, ssy1, selx1m, sely1m, j)
            oModSxd(avIndex).SxdMouseXY(ssx2, ssy2, selx2m, sely2m, j)
            SwapSingle(selx1m, sely1m, selx2m, sely2m)
        End If
    End Sub
End Class

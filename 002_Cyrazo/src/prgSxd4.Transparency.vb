' Helpers that draw, decode and export drawing items. TransparentPolygon paints a filled polygon
' into an off-screen bitmap and alpha-blends it onto the target DC, clipped to the polygon's own
' region. Rest1, CurveNear, ExternalNear and DocumentNear read records from the Short array sxdarr
' and from the per-index store oMemCoordinate, and return coordinates, curve data, external item
' keys or document text and transform through their ByRef parameters. GetTextCenter measures text
' from its outline vectors, and VertexString packs points into a string while dropping
' near-repeats. SetShapeDXF and SetExternalLinesDXF write shapes and lines to DXF through the
' objects selected by the index argument.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices

Partial Module prgSxd4

    ''' <summary>
    ''' Returns True when there is nothing to draw (zero opacity or a flat bounding box) or when
    ''' AlphaBlend succeeds, and False when lMax &lt; 1 or the blend fails; hX1..hY2 is the window
    ''' the drawn box is clipped against.
    ''' </summary>
    Public Function TransparentPolygon(ByRef hDC As Integer, ByRef pPointSrc() As POINTAPI, ByRef lMax As Integer, ByRef RGBColor As Integer, ByVal OpacityPercent As Single, ByRef hX1 As Integer, ByRef hY1 As Integer, ByRef hX2 As Integer, ByRef hY2 As Integer, ByRef fBorderOff As Boolean, ByRef mIndex As Integer) As Boolean

        Dim hTempDC As Integer
        Dim hTempBmp As Integer
        Dim hOldBmp As Integer
        Dim hOldBrush As Integer
        Dim R As Win.RECT
        Dim SavedDC As Integer
        Dim hBrush As Integer
        Dim hPolyRgn As Integer
        Dim hTempRgn As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim I As Integer
        Dim pPoint() As POINTAPI

        ' No points: the function exits and returns the default False.
        If lMax < 1 Then Exit Function

        If OpacityPercent = 0 Then
            TransparentPolygon = True
            Exit Function
        End If

        ' Clamping keeps the alpha byte computed for AlphaBlend at 255 or below.
        If OpacityPercent > 100 Then OpacityPercent = 100

        ' Work on a copy, because the points are shifted below and pPointSrc is passed ByRef.
        ReDim pPoint(lMax - 1)

        For I = 0 To lMax - 1
            pPoint(I).X = pPointSrc(I).X
            pPoint(I).Y = pPointSrc(I).Y
        Next

        X1 = pPoint(0).X
        X2 = pPoint(0).X
        Y1 = pPoint(0).Y
        Y2 = pPoint(0).Y

        For I = 0 To lMax - 1
            If pPoint(I).X < X1 Then X1 = pPoint(I).X
            If pPoint(I).Y < Y1 Then Y1 = pPoint(I).Y
            If pPoint(I).X > X2 Then X2 = pPoint(I).X
            If pPoint(I).Y > Y2 Then Y2 = pPoint(I).Y
        Next

        ' A box with no width or no height, e.g. all points on one horizontal line so Y2 - Y1 = 0,
        ' is reported as success without drawing.
        If X2 - X1 = 0 Or Y2 - Y1 = 0 Then
            TransparentPolygon = True
            Exit Function
        End If

        ' This region is built from the unshifted points, so it is in destination DC coordinates;
        ' fill mode 2 is GDI WINDING.
        hPolyRgn = CreatePolygonRgn(pPoint(0), lMax, 2)


        Dim lX1 As Integer
        Dim lX2 As Integer
        Dim lY1 As Integer
        Dim lY2 As Integer
        Dim lSX As Integer
        Dim lSY As Integer

        ' The original box is kept in lX1..lY2 to place the blend on the destination.
        lX1 = X1
        lX2 = X2
        lY1 = Y1
        lY2 = Y2

        ' Shift everything to the origin so the bitmap need only be box-sized: box
        ' (50,20)-(150,80) becomes (0,0)-(100,60), and the bitmap is 101 x 61 because both edges
        ' are inclusive.
        For I = 0 To lMax - 1
            pPoint(I).X = pPoint(I).X - X1
            pPoint(I).Y = pPoint(I).Y - Y1
        Next

        X2 = X2 - X1
        X1 = 0

        Y2 = Y2 - Y1
        Y1 = 0

        hTempDC = CreateCompatibleDC(hDC)

        hTempBmp = CreateDIBSectionBitmap(hTempDC, X2 + 1, Y2 + 1)

        hOldBmp = SelectObject(hTempDC, hTempBmp)

        ' Clip the left and top edges to the window: with lX1 = 50 and hX1 = 70, lSX = 20 source
        ' pixels are skipped and the destination starts at 70.
        lSX = If(lX1 < hX1, hX1 - lX1, 0)
        lSY = If(lY1 < hY1, hY1 - lY1, 0)
        lX1 = If(lX1 < hX1, hX1, lX1)
        lX2 = If(lX2 > hX2, hX2, lX2)
        lY1 = If(lY1 < hY1, hY1, lY1)
        lY2 = If(lY2 > hY2, hY2, lY2)

        ' The brush is selected into the temp DC, so both fill branches below use the requested
        ' color.
        hBrush = CreateSolidBrush(RGBColor)

        hOldBrush = SelectObject(hTempDC, hBrush)

        ' Without a border, the temp DC is clipped to the shifted polygon and its whole box is
        ' filled, so only the interior gets color; SaveDC/RestoreDC removes that clip again, and
        ' the region can be deleted at once because SelectClipRgn keeps its own copy.
        If fBorderOff Then
            SavedDC = SaveDC(hTempDC)

            hTempRgn = CreatePolygonRgn(pPoint(0), lMax, 2)
            SelectClipRgn(hTempDC, hTempRgn)
            DeleteObject(hTempRgn)

            ' FillRect leaves out the right and bottom edges of R.
            R.Top = Y1
            R.Left = X1
            R.Right = X2
            R.Bottom = Y2

            FillRect(hTempDC, R, hBrush)
            RestoreDC(hTempDC, SavedDC)
        Else
            ' Polygon fills with the selected brush and also outlines with the temp DC's current
            ' pen, which gives the border.
            Call Polygon(hTempDC, pPoint(0), lMax)
        End If

        ' Saving the destination state lets RestoreDC drop the polygon clip once the blend is
        ' done.
        SavedDC = SaveDC(hDC)

        ' Only pixels inside the polygon reach the destination, so bitmap pixels outside the shape
        ' are never blended.
        SelectClipRgn(hDC, hPolyRgn)

        ' The last argument is a BLENDFUNCTION packed into an Integer, with SourceConstantAlpha in
        ' bits 16-23 and the other fields zero: 50 percent gives CInt(127.5) = 128, so &H800000.
        If AlphaBlend(hDC, lX1, lY1, X2 + 1 - lSX, Y2 + 1 - lSY, hTempDC, X1 + lSX, Y1 + lSY, X2 + 1 - lSX, Y2 + 1 - lSY, CInt(OpacityPercent / 100 * 255) * &H10000) Then
            TransparentPolygon = True
        End If

        ' Cleanup order: deselect the brush before deleting it, restore the destination DC, and
        ' deselect the bitmap before deleting it and the DC.
        Call SelectObject(hTempDC, hOldBrush)

        DeleteObject(hBrush)

        DeleteObject(hPolyRgn)

        RestoreDC(hDC, SavedDC)

        SelectObject(hTempDC, hOldBmp)

        DeleteObject(hTempBmp)

        DeleteDC(hTempDC)

    End Function


    ''' <summary>
    ''' Acts only while fOkX is already True. It pops the buffer stored under sPolylineId into v and
    ''' splits it into six Single arrays stored one after another (x1, y1, z1, x2, y2, z2); llen
    ''' must be that buffer's byte size, supplied by the caller.
    ''' </summary>
    Public Sub Rest1(ByRef fOkX As Boolean, ByRef sPolylineId As String, ByRef v() As Byte, ByRef lMaxXPolyline As Integer, ByRef llen As Integer, ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef xV2() As Single, ByRef yV2() As Single, ByRef zV2() As Single, ByRef mIndex As Integer)

        If fOkX Then
            fOkX = oMemCoordinate(mIndex).PopData(sPolylineId, v)
            If fOkX Then
                ' Each of the six blocks holds n Singles of 4 bytes: llen = 240 gives 240/4/6 =
                ' 10, so the upper bound is 9 and block k starts at byte k*40.
                lMaxXPolyline = CInt(llen / 4 / 6 - 1)
                ReDim xV1(lMaxXPolyline), yV1(lMaxXPolyline), zV1(lMaxXPolyline), xV2(lMaxXPolyline), yV2(lMaxXPolyline), zV2(lMaxXPolyline)
                CopyMemory4(VarPtr(xV1(0)), VarPtr(v(0)), (lMaxXPolyline + 1) * 4)
                CopyMemory4(VarPtr(yV1(0)), VarPtr(v((lMaxXPolyline + 1) * 4)), (lMaxXPolyline + 1) * 4)
                CopyMemory4(VarPtr(zV1(0)), VarPtr(v((lMaxXPolyline + 1) * 4 * 2)), (lMaxXPolyline + 1) * 4)
                CopyMemory4(VarPtr(xV2(0)), VarPtr(v((lMaxXPolyline + 1) * 4 * 3)), (lMaxXPolyline + 1) * 4)
                CopyMemory4(VarPtr(yV2(0)), VarPtr(v((lMaxXPolyline + 1) * 4 * 4)), (lMaxXPolyline + 1) * 4)
                CopyMemory4(VarPtr(zV2(0)), VarPtr(v((lMaxXPolyline + 1) * 4 * 5)), (lMaxXPolyline + 1) * 4)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads an opacity from a pattern that starts with "&lt;OpacityPercent", in any case, followed
    ''' by a number and "&gt;", as in "&lt;OpacityPercent50&gt;", which gives 50; otherwise 100.
    ''' </summary>
    Public Function GetPatternOpacity(ByRef sPattern As String) As Single
        Dim strCmp As String
        Dim iPos As Integer

        Dim dValue As Single
        dValue = 100 'default opacity=100 completely opaque

        'only find positioning in beginning
        'if position is defined in the middle of the string do not bother
        If Len(sPattern) > 15 Then

            '"<OpacityPercent"=15 characters
            strCmp = VB.UCase(VB.Mid(sPattern, 1, 15))
            If strCmp = VB.UCase("<OpacityPercent") Then
                'now find number
                iPos = InStr(sPattern, ">")
                ' The ">" must come after the 15-character prefix; the number is the text between
                ' them, read by Val.
                If iPos > 15 Then
                    dValue = Val(VB.Mid(sPattern, 16, iPos - 16))
                End If
            End If
        End If
        ' Values above 100 are capped; lower values pass through unchanged.
        If dValue > 100 Then
            dValue = 100
        End If
        GetPatternOpacity = dValue

    End Function

    ''' <summary>
    ''' True for a primary screen 16 cm tall or less, or whenever GetSystemMetrics(SM_TABLETPC) is
    ''' nonzero. 567 twips make a centimetre, so 1080 pixels at 96 dpi is 16200 twips, about 28.6
    ''' cm, which is not small.
    ''' </summary>
    Public Function IsTablet() As Boolean

        Dim iTablet As Integer

        iTablet = LibApi.GetSystemMetrics(SM_TABLETPC)

        'small display (height of 16 cm or less)
        'or any tablet
        If (VB6.PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) / 567) <= 16 Or iTablet Then
            IsTablet = True
        Else
            IsTablet = False
        End If

    End Function

    ''' <summary>
    ''' Finds the record position uPos from cn and TwoXyzw, reads the length word nbb there, and
    ''' then reads txtle characters of curve data that start two bytes after uPos. GetCurveXYZ turns
    ''' that data into vectors, and their first vector is copied into xyz1(1..6); the result is True
    ''' only when GetCurveXYZ returns more than zero.
    ''' </summary>
    Public Function CurveNear(ByRef sxdarr() As Short, ByRef IsCurve As Short, ByRef sCurveData As String, ByRef CurveType As Short, ByRef uPos As Short, ByRef cn As Short, ByRef TwoXyzw As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef nbb As Short, ByRef txtle As Single, ByRef CurvePos As Single, ByRef apoblock As Single, ByRef ux1() As Single, ByRef uy1() As Single, ByRef uz1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, ByRef uz2() As Single, ByRef xyz1() As Single, ByRef mIndex As Integer) As Boolean

        IsCurve = 1
        AddInteger(uPos, cn, TwoXyzw)
        ptr86(ssegkm, soff0, VarPtr(sxdarr(0)))
        WordGetMidArr(ssegkm, soff0, uPos, nbb)
        txtle = Fnr(nbb)
        CurvePos = Fnr(uPos) + 2 '2 bytes kind
        apoblock = CurvePos
        Call ApoArrString(sxdarr, CurvePos, txtle, sCurveData)
        ' The first two characters of the curve data hold its type.
        CurveType = cvi(VB.Mid(sCurveData, 1, 2))
        Dim lRet As Integer
        lRet = prgCurves.GetCurveXYZ(sCurveData, ux1, uy1, uz1, ux2, uy2, uz2, mIndex)
        ' This copy runs whatever lRet is, so the arrays must already have an element 0.
        xyz1(1) = ux1(0)
        xyz1(2) = uy1(0)
        xyz1(3) = uz1(0)
        xyz1(4) = ux2(0)
        xyz1(5) = uy2(0)
        xyz1(6) = uz2(0)
        If lRet > 0 Then
            CurveNear = True
        End If


    End Function

    ''' <summary>
    ''' Reads a user item key the same way CurveNear reads curve data, then raises an event so the
    ''' host can fill the vector arrays for that key. It copies their first vector into xyz1 and
    ''' writes those coordinates back into sxdarr; the result is always True.
    ''' </summary>
    Public Function ExternalNear(ByRef sxdarr() As Short, ByRef IsExternal As Short, ByRef StartPos As Short, ByRef cn As Short, ByRef TwoXyzw As Short, ByRef ssegkm As Short, ByRef soff0 As Short, ByRef ssegq As Short, ByRef soffq As Short, ByRef NewSeg As Short, ByRef NewOff As Short, ByRef uPos As Short, ByRef nbb As Short, ByRef txtle As Single, ByRef apoblock As Single, ByRef sUserItemKey As String, ByRef ux1() As Single, ByRef uy1() As Single, ByRef uz1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, ByRef uz2() As Single, ByRef xyz1() As Single, ByRef mIndex As Integer) As Boolean
        IsExternal = 1
        AddInteger(uPos, cn, TwoXyzw)
        ptr86(ssegkm, soff0, VarPtr(sxdarr(0)))
        WordGetMidArr(ssegkm, soff0, uPos, nbb)
        txtle = Fnr(nbb)
        apoblock = Fnr(uPos) + 2
        Call ApoArrString(sxdarr, apoblock, txtle, sUserItemKey)
        oModEvents(mIndex).RaiseEventGetExternalData(sUserItemKey, ux1, uy1, uz1, ux2, uy2, uz2)
        xyz1(1) = ux1(0)
        xyz1(2) = uy1(0)
        xyz1(3) = uz1(0)
        xyz1(4) = ux2(0)
        xyz1(5) = uy2(0)
        xyz1(6) = uz2(0)
        ' The write-back position comes from cn - 1 and StartPos, not from the key record.
        AddInteger(uPos, Fni(Fnr(cn) - 1), StartPos)
        ptr86(ssegq, soffq, VarPtr(xyz1(1)))
        AddToOffset(ssegkm, soff0, uPos, NewSeg, NewOff)
        ' 24 bytes are the six Singles xyz1(1..6), overwriting the stored coordinates inside
        ' sxdarr.
        MoveBytes(24, ssegq, soffq, NewSeg, NewOff, 0)
        ExternalNear = True
    End Function


    ''' <summary>
    ''' Reads a document record from sxdarr at uPos: three 4-byte Singles for X, Y and Z, the page
    ''' width, the font size, a 2-byte length and an id of that length. The text stored under the id
    ''' comes from oMemCoordinate; then follow a 1-byte transform flag, a 36-byte 3x3 matrix and a
    ''' 2-byte text style. Returns True and fills oDocument only when the text was found.
    ''' </summary>
    Public Function DocumentNear(ByRef oDocument As cRichText, ByRef Text As String, ByRef fOkX As Boolean, ByRef sxdarr() As Short, ByRef sTmp As String, ByRef xyzE1() As Single, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef sPolylineId As String, ByRef IsDocument As Short, ByRef uPos As Short, ByRef cn As Short, ByRef TStyle As Short, ByRef DrawLay As Short, ByRef TwoXyzw As Short, ByRef BLKtrans As Short, ByRef transBl As String, ByRef apoblock As Single, ByRef txtle As Single, ByRef llen As Integer, ByRef v() As Byte, ByRef sDocument As String, ByRef mIndex As Integer) As Boolean


        ' Reset so the caller sees False if the store lookup fails.
        fOkX = False
        IsDocument = 1
        AddInteger(uPos, cn, TwoXyzw)
        apoblock = Fnr(uPos)
        txtle = 4
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        xyzE1(1) = cvs(sTmp)
        apoblock = apoblock + txtle
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        xyzE1(2) = cvs(sTmp)
        apoblock = apoblock + txtle
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        xyzE1(3) = cvs(sTmp)

        apoblock = apoblock + txtle
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        DocumentBoxPageWidth = cvs(sTmp)

        apoblock = apoblock + txtle
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        DocumentFontSize = cvs(sTmp)

        apoblock = apoblock + txtle
        txtle = 2
        Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
        apoblock = apoblock + txtle
        ' From here txtle holds the id length, and the advance past the id further down depends on
        ' it not changing in between.
        txtle = cvi(sTmp)
        Call ApoArrString(sxdarr, apoblock, txtle, sPolylineId)

        fOkX = oMemCoordinate(mIndex).ExistData(sPolylineId, llen)
        If fOkX Then
            fOkX = oMemCoordinate(mIndex).PopData(sPolylineId, v)
            If fOkX Then
                ' The stored bytes are UTF-16, so llen bytes make llen/2 characters: 20 bytes give
                ' a 10-character string that CopyMemory fills exactly.
                sDocument = VB.Space(CInt(llen / 2))
                CopyMemory(StrPtr(sDocument), VarPtr(v(0)), llen)
            End If
        End If
        If fOkX Then
            'advance to transparency
            apoblock = apoblock + txtle
            txtle = 1
            Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
            BLKtrans = Asc(sTmp)
            'get transparency
            apoblock = apoblock + txtle
            txtle = 36
            Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
            transBl = sTmp
            'convert string to array
            'char by char ->single
            Dim I As Integer
            Dim J As Integer
            Dim ifl As Integer
            ' T runs from 0 to 3 in each dimension, but only rows and columns 1..3 are filled, row
            ' by row: T(2,1) is the fourth value, characters 13-16 of transBl.
            Dim T(3, 3) As Single
            ifl = 0
            For I = 1 To 3
                For J = 1 To 3
                    ifl = ifl + 1
                    T(I, J) = cvs(VB.Mid(transBl, (ifl - 1) * 4 + 1, 4))
                Next J
            Next I

            apoblock = apoblock + txtle
            txtle = 2
            Call ApoArrString(sxdarr, apoblock, txtle, sTmp)
            TStyle = cvi(sTmp)

            oDocument.v_mat3x3 = VB6.CopyArray(T)
            ' A flag other than 1 leaves bHasTrans as it was.
            If BLKtrans = 1 Then oDocument.bHasTrans = True
            oDocument.TextStyleIndex = TStyle

            oDocument.TheText = sDocument
            oDocument.Text_X = xyzE1(1)
            oDocument.Text_Y = xyzE1(2)
            oDocument.Text_Z = xyzE1(3)
            oDocument.Text_Layer = DrawLay
            oDocument.avIndex = mIndex
            Text = sDocument

            DocumentNear = True
        End If

    End Function
    ''' <summary>
    ''' Returns 0 for empty text or a scale of zero or less; the height passed on is scale *
    ''' TextInitHeight * 0.6, so scale 2 with an initial height of 10 gives 12.
    ''' </summary>
    Private Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef avIndex As Integer) As Integer

        If Len(sText) = 0 Or TextScale <= 0 Then Exit Function

        Dim TextHeight, InitTxtSize As Single

        InitTxtSize = oProp(avIndex).TextInitHeight
        TextHeight = TextScale * InitTxtSize * 0.6
        If TextHeight <= 0 Then Exit Function
        GetTextVectors = GetTextVectorsAPI(sText, sFontName, TextHeight, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)

    End Function

    ''' <summary>
    ''' Returns the width, height and centre of the box around the text's outline vectors; on
    ''' failure it returns False and leaves the outputs unchanged.
    ''' </summary>
    Public Function GetTextCenter(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef TextWidth As Single, ByRef TextHeight As Single, ByRef TextXc As Single, ByRef TextYc As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef avIndex As Integer) As Boolean

        Dim x1() As Single
        Dim y1() As Single
        Dim x2() As Single
        Dim y2() As Single
        Dim xMin As Single
        Dim yMin As Single
        Dim xMax As Single
        Dim yMax As Single

        Call GetTextVectors(sText, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)

        If GetTextBorder(x1, y1, x2, y2, xMin, yMin, xMax, yMax) Then
            TextWidth = xMax - xMin
            TextHeight = yMax - yMin
            TextXc = xMin + TextWidth / 2!
            TextYc = yMin + TextHeight / 2!
            GetTextCenter = True
        Else
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Uses indices 1..N and needs N above 1; the first pass seeds the extremes. Segments
    ''' (0,0)-(4,2) and (1,5)-(3,1) give x 0..4 and y 0..5.
    ''' </summary>
    Private Function GetTextBorder(ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean

        Dim I As Integer
        Dim N As Integer

        N = UboundSngX(x1)
        If N <= 1 Then
            Exit Function
        End If

        For I = 1 To N
            If I = 1 Then
                xMin = x1(I)
                yMin = y1(I)
                xMax = x1(I)
                yMax = y1(I)
            End If

            If x1(I) < xMin Then xMin = x1(I)
            If y1(I) < yMin Then yMin = y1(I)
            If x1(I) > xMax Then xMax = x1(I)
            If y1(I) > yMax Then yMax = y1(I)

            If x2(I) < xMin Then xMin = x2(I)
            If y2(I) < yMin Then yMin = y2(I)
            If x2(I) > xMax Then xMax = x2(I)
            If y2(I) > yMax Then yMax = y2(I)
        Next I

        GetTextBorder = True

    End Function

    ''' <summary>
    ''' Returns 1 when |a| is under 0.05, which counts as zero, and 0 otherwise.
    ''' </summary>
    Private Function FnzeroK(ByVal a As Single) As Single

        If Abs(a) < 0.05 Then
            FnzeroK = 1
        Else
            FnzeroK = 0
        End If

    End Function

    ''' <summary>
    ''' Packs points 1..lTot into eight characters each, the X and Y from Mks. A point is dropped
    ''' when both of its deltas from the previous input point are under 0.05, so (0,0), (0.01,0.02),
    ''' (1,0) keeps two points and gives 16 characters.
    ''' </summary>
    Public Function VertexString(ByRef X() As Single, ByRef Y() As Single) As String

        Dim S As String
        Dim lTot As Integer
        Dim I As Integer
        Dim c As Integer
        Dim xp As Single
        Dim yp As Single

        lTot = UboundSngX(X)
        ' With no points beyond index 0 the function returns without building a string.
        If lTot <= 0 Then Exit Function

        Const l As Integer = 8

        S = VB.Space(lTot * l)
        'points are stacked
        c = 0
        For I = 1 To lTot
            'eliminate vectors with zero length
            '(since near and far points are equal)
            If I = 1 Or FnzeroK(xp - X(I)) = 0 Or FnzeroK(yp - Y(I)) = 0 Then
                c = c + 1
                Mid(S, (c - 1) * l + 1, l) = Mks(X(I)) + Mks(Y(I))
            End If
            ' xp and yp follow every input point, kept or not, so a run of tiny steps can be
            ' dropped as a whole even though it drifts far.
            xp = X(I)
            yp = Y(I)
        Next I
        'loop is terminated
        VertexString = VB.Mid(S, 1, c * l)

    End Function

    ''' <summary>
    ''' A pattern fill is written as DXF text at corner 1, with angles taken by FindRealAngle from
    ''' corner 1 against corners 4, 3 and 2, so all four corners must exist. Other fills become a
    ''' point, a line or a polyline by their count; a count of zero or less returns False.
    ''' </summary>
    Public Function SetShapeDXF(ByRef iShapeCnt As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeT As CyrazoFill_t, ByRef DrawLay As Short, ByRef isBlock As Short, ByRef cclr As Short, ByRef DrawClr As Short, ByRef iLineStyle As Short, ByRef myIndex As Integer) As Boolean

        Dim StartX, StartY, StartZ As Single, Sx, Sy, Sz As Single, sPattern, sPatternText, sFontName As String, iStartChar, iEndChar As Integer
        Dim fBold As Boolean
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrikeOut As Boolean
        Dim TextHeight, TextWidth, TextAngle, AngleWith, angl As Single
        Dim fDescriptSelection As Boolean
        If iShapeCnt <= 0 Then Exit Function

        If ShapeT.iType = FillTypeEnum.FillPattern Then
            sPattern = ShapeT.sPattern

            prgGlobals.oModSxd2(myIndex).GetPatternStringTextData(sPattern, sPatternText, sFontName, iStartChar, iEndChar, fItalic, fUnderline, fStrikeOut, TextHeight, TextWidth)
            ' A pattern without text writes nothing and returns False.
            If Len(sPatternText) = 0 Then
                Exit Function
            End If

            prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(4), ShapeY(4), ShapeX(1), ShapeY(1), angl)
            prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(3), ShapeY(3), ShapeX(1), ShapeY(1), AngleWith)
            prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(2), ShapeY(2), ShapeX(1), ShapeY(1), TextAngle)

            ' Only one turn is taken off, so 360 becomes 0.
            If angl >= 360 Then
                angl = angl - 360
            End If
            StartX = ShapeX(1)
            StartY = ShapeY(1)
            StartZ = ShapeZ(1)
            Sx = ShapeX(2)
            Sy = ShapeY(2)
            ' The width is the corner 1 to corner 2 distance when Fnzero finds |cos| - 1 to be
            ' zero or angl is 0 or 180; otherwise it is scaled by |cos - 1|, so distance 10 with a
            ' cosine of 0.5 gives 5.
            If Fnzero(Abs(FnCos(TextAngle)) - 1) = 1 Or angl = 0 Or angl = 180 Then
                TextWidth = Sqrt((Sx - StartX) ^ 2 + (Sy - StartY) ^ 2)
            Else
                TextWidth = Sqrt((Sx - StartX) ^ 2 + (Sy - StartY) ^ 2) * Abs(FnCos(TextAngle) - 1)
            End If
            prgGlobals.oModCyrazo(myIndex).DxfTEXT(StartX, StartY, StartZ, TextWidth, angl, "", sPatternText)

            fDescriptSelection = False
            ' The polygon outline is written as well unless DescriptFlags sets fDescriptSelection
            ' from ShapeT.lFlags.
            DescriptFlags(ShapeT.lFlags, False, False, False, fDescriptSelection, False)
            If Not fDescriptSelection Then
                prgGlobals.oModCyrazo(myIndex).DxfPolygon(ShapeX, ShapeY, ShapeZ)
            End If
            SetShapeDXF = True
        Else
            If iShapeCnt = 1 Then
                Sx = ShapeX(1)
                Sy = ShapeY(1)
                Sz = ShapeZ(1)
                prgGlobals.oModCyrazo(myIndex).DxfPOINT(Sx, Sy, Sz)
                SetShapeDXF = True
            ElseIf iShapeCnt = 2 Then
                Sx = ShapeX(1)
                Sy = ShapeY(1)
                Sz = ShapeZ(1)
                StartX = ShapeX(2)
                StartY = ShapeY(2)
                StartZ = ShapeZ(2)
                ' Point 1 goes in Sx..Sz and point 2 in StartX..StartZ.
                Call prgGlobals.oModCyrazo(myIndex).NearDXFline(DrawLay, isBlock, Sx, Sy, Sz, StartX, StartY, StartZ, cclr, DrawClr, iLineStyle) 'features active
                SetShapeDXF = True
            Else
                ' The result here comes from DxfShapePolyline.
                SetShapeDXF = prgGlobals.oModCyrazo(myIndex).DxfShapePolyline(iShapeCnt, DrawLay, isBlock, ShapeX, ShapeY, ShapeZ, cclr, DrawClr, iLineStyle, ShapeT)
            End If
        End If

    End Function
    ''' <summary>
    ''' Writes one DXF line per index 1..UboundSngX(ux1), from (ux1,uy1,uz1) to (ux2,uy2,uz2), so
    ''' index 0 is not written; returns True only when that bound is nonzero.
    ''' </summary>
    Public Function SetExternalLinesDXF(ByRef ux1() As Single, ByRef uy1() As Single, ByRef uz1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, ByRef uz2() As Single, ByRef DrawLay As Short, ByRef isBlock As Short, ByRef cclr As Short, ByRef DrawClr As Short, ByRef iLineStyle As Short, ByRef mIndex As Integer) As Boolean
        Dim i As Integer
        Dim lUb As Integer
        Dim Sx, Sy, Sz, StartX, StartY, StartZ As Single
        lUb = UboundSngX(ux1)
        If lUb Then
            For i = 1 To lUb
                'far points first polyline vector
                Sx = ux1(i)
                Sy = uy1(i)
                Sz = uz1(i)
                'near points first polyline vector
                StartX = ux2(i)
                StartY = uy2(i)
                StartZ = uz2(i)
                Call oModCyrazo(mIndex).NearDXFline(DrawLay, isBlock, Sx, Sy, Sz, StartX, StartY, StartZ, cclr, DrawClr, iLineStyle) 'features active
            Next i
            SetExternalLinesDXF = True
        End If
    End Function

End Module

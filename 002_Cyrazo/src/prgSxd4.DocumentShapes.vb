' Handles shapes that carry text or a rich-text document. It measures their extents, rebuilds
' their corner outlines, writes their parameters into a memory buffer, and hit-tests shapes for
' selection, intersection and object snapping. A document is stored as a pattern string:
' CreateShapeDocumentData builds it and GetShapeDocumentData reads it back. GetDocumentBorder,
' GetDocumentHeight, CorrectDocumentShape and SxdSelectShape all start from that parsed pattern.
' To measure, a cRichText object gets bDraw off and bCalcBorder on, plus bHasTrans and avIndex,
' before DrawTheText; its extents are read afterwards and bCalcBorder is reset. mIndex (or
' myIndex) picks the entry used from each prgGlobals array.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module prgSxd4
    ''' <summary>
    ''' Measures oDocument under its own v_mat3x3 without drawing. It writes the minimum corner to
    ''' xyz1(1), xyz1(2) and the maximum to xyz1(4), xyz1(5), leaving slots 3 and 6 unchanged. It
    ''' always returns True.
    ''' </summary>
    Public Function GetDocumentNewBorder(ByRef xyz1() As Single, ByRef DocumentFontSize As Single, ByRef DocumentBoxPageWidth As Single, ByRef oDocument As cRichText, ByRef mIndex As Integer) As Boolean
        Dim mat2d(,) As Single
        Dim lHasTrans As Boolean, sTrans As Short
        mat2d = VB6.CopyArray(oDocument.v_mat3x3)
        ' MakeTransformationString is called only for the sTrans it sets; the string it returns is
        ' discarded. An sTrans of 1 is what turns bHasTrans on.
        PrgRest.MakeTransformationString(mat2d, sTrans)
        If sTrans = 1 Then lHasTrans = True
        ' These flags are set before DrawTheText so that the call runs with drawing off and border
        ' calculation on; the xMin to yMax values are read after it returns.
        oDocument.bDraw = False
        oDocument.bCalcBorder = True
        oDocument.bHasTrans = lHasTrans
        oDocument.avIndex = mIndex
        oDocument.DrawTheText(DocumentFontSize, DocumentBoxPageWidth)
        xyz1(1) = oDocument.xMin
        xyz1(2) = oDocument.yMin
        xyz1(4) = oDocument.xMax
        xyz1(5) = oDocument.yMax
        ' oDocument belongs to the caller, so border mode is switched off again and later
        ' DrawTheText calls on the same object are not left in it.
        oDocument.bCalcBorder = False
        GetDocumentNewBorder = True
    End Function
    ''' <summary>
    ''' Writes a document entity's data into SxdMem at base Fnr(ena) + 1. Origin x1, y1, z1 go at
    ''' +24 (12 bytes), page width at +36, font size at +40, and the transform type plus matrix
    ''' string at +89, followed at once by TStyle. For example, with Fnr(ena) = 100 the origin fills
    ''' 125 to 136, width 137 to 140, font size 141 to 144, and the transform starts at 190. It
    ''' always returns True.
    ''' </summary>
    Public Function ChangeDocumentData(ByRef SxdMem() As Short, ByRef ena As Short, ByRef xyz1() As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef MyMat(,) As Single, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef TStyle As Short, ByRef mIndex As Integer) As Boolean
        Dim cRT As New cRichText
        Dim axyz1 As String
        Dim trans_type As Short
        Dim as1 As Short, as2 As Short
        Const aj As Short = 1
        Dim aMatrix As String, adr As Single
        ' trans_type is set through the ByRef argument and stored below as the leading character
        ' of the transform block.
        aMatrix = PrgRest.MakeTransformationString(MyMat, trans_type)

        Dim ws As Integer
        ' The address of SxdMem(0) is turned by ptr86 into the as1/as2 pair that putsxdXYZpoints2
        ' takes as the buffer location for the xyz1 points.
        ws = modUpgradeFunctions.VarPtr(SxdMem(0))
        LibMemory.ptr86(as1, as2, ws)
        prgGlobals.oModSxd2(mIndex).putsxdXYZpoints2(as1, as2, ena, xyz1)


        ' aj is the constant 1 added to every field offset in this record.
        adr = LibMath.Fnr(ena) + aj + 24
        axyz1 = LibMath.Mks(x1) & LibMath.Mks(y1) & LibMath.Mks(z1)
        LibMemory.StoArrString(SxdMem, adr, 12, axyz1)

        adr = LibMath.Fnr(ena) + aj + 36
        axyz1 = LibMath.Mks(DocumentBoxPageWidth)
        LibMemory.StoArrString(SxdMem, adr, 4, axyz1)

        adr = LibMath.Fnr(ena) + aj + 40
        axyz1 = LibMath.Mks(DocumentFontSize)
        LibMemory.StoArrString(SxdMem, adr, 4, axyz1)

        adr = LibMath.Fnr(ena) + aj + 89

        ' The type code is one character ahead of the matrix string. Len(axyz1) is passed so that
        ' a matrix string of any length is written in full.
        axyz1 = LibMath.Chr(trans_type) & aMatrix
        LibMemory.StoArrString(SxdMem, adr, Len(axyz1), axyz1)

        ' TStyle sits directly after the variable-length transform block. With a 36-character
        ' matrix string the block is 37 long, so TStyle goes at adr + 37 as a 2-byte Mki value.
        adr = adr + Len(axyz1)
        axyz1 = LibMath.Mki(TStyle)
        LibMemory.StoArrString(SxdMem, adr, Len(axyz1), axyz1)
        ChangeDocumentData = True


    End Function

    ''' <summary>
    ''' Serialises the shape with ShapeDataString and copies its bytes to the location found by
    ''' advancing ssegkm:soff0 by tpos. An empty serialisation writes nothing and returns False.
    ''' </summary>
    Public Function ChangeShapeData(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef tpos As Short, ByRef ShapeT As CyrazoFill_t, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeType As CyrazoShapeType) As Boolean
        Dim sPattern As String
        Dim i As Short
        Dim as1 As Short, as2 As Short
        Dim segc As Short, offc As Short
        sPattern = ShapeDataString(ShapeT, ShapeX, ShapeY, ShapeZ, ShapeType)
        If Len(sPattern) = 0 Then Exit Function
        ' The byte count for MoveBytesFromString comes from the string length through Fni.
        i = LibMath.Fni(Len(sPattern))
        LibMemory.SegOffStr(sPattern, segc, offc)
        LibMemory.AddToOffset(ssegkm, soff0, tpos, as1, as2)
        LibMemory.MoveBytesFromString(i, sPattern, as1, as2)
        ChangeShapeData = True
    End Function

    ''' <summary>
    ''' Measures one line of text in the given font and attributes with SxdText, without drawing. It
    ''' returns the extent as dX and dY, and the far corner as x2 = x1 + dX and y2 = y1 + dY. sText
    ''' is ByVal, so the caller's string is not changed by the prefix added below.
    ''' </summary>
    Public Sub GetShapeTextDxDy(ByVal sText As String, ByVal sFontName As String, ByVal Height As Single, ByVal Angle As Single, ByVal fItalic As Boolean, ByVal fUnderline As Boolean, ByVal fStrikeOut As Boolean, ByVal fBold As Boolean, ByVal lCharSet As Integer, ByRef dX As Single, ByRef dY As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByVal mIndex As Integer)
        Dim mat2d(3, 3) As Single
        Dim iChar As Short, iAngleUsed As Short
        Dim Theigf As Single, Twdtif As Single, Clenf As Single, Ccurf As Single
        Dim l1 As Single, K1 As Single, Width As Single, Height2 As Single
        Dim lXlen As Single
        Dim onb As Short
        Dim iw As Short
        Dim ifontid As Short
        Dim afont() As String, mwidth() As Integer
        Dim lFonts As Integer
        lFonts = prgGlobals.oProp(mIndex).GetFonts(afont, mwidth)
        ' try to draw text with these params
        On Error GoTo EndDimText
        ' Font id 1 is used when no entry in the font table matches sFontName.
        ifontid = 1
        lXlen = 1
        Theigf = prgGlobals.oProp(mIndex).TextInitHeight
        ' The fallback of 0.3 keeps the division positive: with Height 0.6 and a TextInitHeight of
        ' 0, Clenf is 2. Ccurf starts equal to Clenf.
        If Theigf <= 0 Then Theigf = 0.3
        Clenf = Height / Theigf
        Ccurf = Clenf
        onb = 0
        ' A rotation matrix is built only for a non-zero angle, and onb becomes 1 with it. With
        ' Angle = 0, onb stays 0 and mat2d is never filled.
        If Angle <> 0 Then ' Rotation
            prgGlobals.oMath(mIndex).MATidn(mat2d)
            prgGlobals.oMath(mIndex).Rot2dMat(Angle, 0.0!, 0.0!, iAngleUsed, mat2d)
            onb = 1
        End If
        Twdtif = prgGlobals.oProp(mIndex).TextInitWidth
        ' Theigf is read again here, so the 0.3 fallback only affected Clenf; SxdText receives the
        ' raw TextInitHeight.
        Theigf = prgGlobals.oProp(mIndex).TextInitHeight
        For iw = 1 To lFonts
            ' Empty font slots are filled in place with the default FontName before the
            ' comparison. The match ignores case and the first match wins, so the default name can
            ' match the first empty slot.
            If afont(iw) = "" Then afont(iw) = prgGlobals.oProp(mIndex).FontName
            If LCase(afont(iw)) = LCase(sFontName) Then
                ifontid = iw
                Exit For
            End If
        Next
        ' The attribute prefix from SetApiTextParam is placed in front of the text so that SxdText
        ' sees the italic, underline, strike-out, bold and charset settings together with it.
        sText = SetApiTextParam(ifontid, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, mIndex) & sText

        prgGlobals.oModSxd2(mIndex).SxdText(0, sText, l1, K1, Width, Height2, 0.0!, 0.0!, Clenf, Ccurf, Twdtif, Theigf, 0, 0, ifontid, onb, mat2d, lXlen, 0, 0, iChar, Nothing)
        ' The extent is the difference between the pairs SxdText returns: Width minus l1
        ' horizontally and Height2 minus K1 vertically.
        dX = Width - l1
        dY = Height2 - K1
        x2 = x1 + dX
        y2 = y1 + dY
        Exit Sub
EndDimText:
        Resume Next
    End Sub
    ''' <summary>
    ''' Rebuilds a text shape's right-hand edge. Height comes from the distance from corner 1 to
    ''' corner 2 and the angle from corner 4 to corner 1. The text is measured at that height, and
    ''' corners 4 and 3 are then placed that far from corners 1 and 2. It returns False and changes
    ''' nothing when the pattern holds no text.
    ''' </summary>
    Public Function CorrectTextShape(ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeT As CyrazoFill_t, ByRef mIndex As Integer) As Boolean
        Dim sShapeData As String = ShapeT.sPattern
        Dim sDocumentText As String
        Dim iFontIndx As Integer, lCharset As Integer
        Dim sText As String, sFontName As String
        Dim txthgt As Integer
        Dim fItalic As Boolean, fBold As Boolean, fUnderline As Boolean
        Dim lWdth As Single, lHgt As Single
        Dim dAngle As Single
        Dim lWantHeight As Single
        Dim lTextWidth As Single
        Dim lScaledHgt As Single
        Dim d_X As Single, d_Y As Single, d_X2 As Single, d_Y2 As Single, d_dx As Single, d_dy As Single
        Dim bSameScale As Boolean

        prgGlobals.oModSxd2(mIndex).GetPatternStringTextData(sShapeData, sDocumentText, sFontName, iFontIndx, lCharset, fItalic, fBold, fUnderline, lWdth, lHgt)

        If Len(sDocumentText) = 0 Then Exit Function

        ' A charset value of 800 switches on bSameScale for the measurement below.
        If lCharset = 800 Then bSameScale = True

        ' GetTextExt yields the text to measure and a line count txthgt. The wanted height is
        ' divided by it, so 12 units over 3 gives 4 per line.
        GetTextExt(sDocumentText, sText, txthgt)

        prgGlobals.oMath(mIndex).Distance(ShapeX(1), ShapeY(1), ShapeX(2), ShapeY(2), lWantHeight)
        prgGlobals.oMath(mIndex).Distance(ShapeX(1), ShapeY(1), ShapeX(3), ShapeY(3), lTextWidth)

        ' The angle runs from corner 4 back to corner 1, so the rebuilt edge keeps the existing
        ' orientation.
        prgGlobals.oMath(mIndex).LineInclination(ShapeX(4), ShapeY(4), ShapeX(1), ShapeY(1), dAngle)

        lScaledHgt = lWantHeight / txthgt

        PrgRest.GetTextHeightLength(sText, sFontName, lScaledHgt, bSameScale, fItalic, fBold, fUnderline, d_dx, d_dy, mIndex)

        ' The height is divided by 0.9 twice (about x1.235), so 4 becomes roughly 4.94. d_dx is
        ' ByRef in both calls, so the value used below is the one this call writes last.
        GetShapeTextDxDy(sText, sFontName, lScaledHgt / 0.9! / 0.9!, dAngle,
                        fItalic, fUnderline, False, fBold, lCharset, d_dx, d_dy, d_X, d_Y, d_X2, d_Y2, mIndex)
        ' Corners 1 and 2 stay fixed. Corner 4 is placed d_dx from corner 1, and corner 3 d_dx
        ' from corner 2, both along dAngle.
        prgGlobals.oMath(mIndex).PolarPoint(ShapeX(1), ShapeY(1), d_dx, dAngle, ShapeX(4), ShapeY(4))
        prgGlobals.oMath(mIndex).PolarPoint(ShapeX(2), ShapeY(2), d_dx, dAngle, ShapeX(3), ShapeY(3))
        Return True
    End Function
    ''' <summary>
    ''' Parses a document pattern: a 2-byte length, that many characters of hex-encoded text, then
    ''' three 4-byte singles for text height, width and angle. With a length of 8, the text is
    ''' characters 3 to 10, height 11 to 14, width 15 to 18 and angle 19 to 22. An empty pattern
    ''' returns False and leaves the outputs unchanged.
    ''' </summary>
    Public Function GetShapeDocumentData(ByVal sPattern As String, ByRef sDocumentText As String, ByRef DocumentTextHeight As Single, ByRef DocumentWidth As Single, ByRef Angle As Single) As Boolean
        Dim lTextLen As Short
        Dim iPos As Short
        Dim sTmp As String
        If Len(sPattern) = 0 Then Exit Function
        iPos = 1
        sTmp = Mid$(sPattern, iPos, 2)
        lTextLen = LibMath.cvi(sTmp)
        iPos += 2
        sDocumentText = PrgRest.TextFromUnicodeHex(Mid$(sPattern, iPos, lTextLen))
        iPos += lTextLen
        sTmp = Mid$(sPattern, iPos, 4)
        DocumentTextHeight = LibMath.cvs(sTmp)
        iPos += 4
        sTmp = Mid$(sPattern, iPos, 4)
        DocumentWidth = LibMath.cvs(sTmp)
        iPos += 4
        sTmp = Mid$(sPattern, iPos, 4)
        Angle = LibMath.cvs(sTmp)
        GetShapeDocumentData = True
    End Function
    ''' <summary>
    ''' Builds the pattern that GetShapeDocumentData parses, in the same field order. When the
    ''' encoded text is empty it returns no pattern, which the parser then rejects.
    ''' </summary>
    Public Function CreateShapeDocumentData(ByRef sDocumentText As String, ByRef DocumentTextHeight As Single, ByRef DocumentWidth As Single, ByVal Angle As Single) As String
        Dim sTmp As String, sPattern As String
        Dim i As Short
        sTmp = PrgRest.UnicodeHexText(sDocumentText)
        i = Len(sTmp)
        If i = 0 Then Exit Function
        sPattern = sPattern & LibMath.Mki(i)
        sPattern = sPattern & sTmp
        sPattern = sPattern & LibMath.Mks(DocumentTextHeight)
        sPattern = sPattern & LibMath.Mks(DocumentWidth)
        sPattern = sPattern & LibMath.Mks(Angle)
        CreateShapeDocumentData = sPattern
    End Function
    ''' <summary>
    ''' Rebuilds a document shape's four corners from its pattern, with corner 1 as the fixed anchor
    ''' and the size taken from measuring the document. mat2d is ByVal, but an array argument still
    ''' refers to the caller's array. Its scale and move entries are therefore saved and restored at
    ''' the end.
    ''' </summary>
    Public Function CorrectDocumentShape(ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeZ() As Single, ByRef ShapeT As CyrazoFill_t, ByVal mat2d(,) As Single, ByRef mIndex As Integer) As Boolean
        Dim sShapeData As String = ShapeT.sPattern
        Dim sDocumentText As String
        Dim dAngle As Single
        Dim lWantHeight As Single, lTextWidth As Single, lTextHeight As Single, lWantWidth As Single
        Dim sGeo_mat(,) As Single
        Dim lReturn As Short
        Dim TextX As Single, TextY As Single

        TextX = ShapeX(1)
        TextY = ShapeY(1)

        ' Without a parsable pattern, the outline and mat2d are left exactly as they came in.
        If Not GetShapeDocumentData(sShapeData, sDocumentText, lTextHeight, lWantWidth, dAngle) Then
            Exit Function
        End If

        Dim DocMulX As Single, DocMulY As Single
        Dim DocMoveX As Single, DocMoveY As Single
        DocMulX = mat2d(1, 1)
        DocMulY = mat2d(2, 2)
        ' Forces a uniform scale from whichever axis differs from 1, checking x first: (2, 3)
        ' becomes (2, 2), and (1, 3) becomes (3, 3).
        If mat2d(1, 1) <> 1 Then
            mat2d(2, 2) = mat2d(1, 1)
        ElseIf mat2d(2, 2) <> 1 Then
            mat2d(1, 1) = mat2d(2, 2)
        End If


        ' The translation is held back and zeroed so that the font-size and matrix fixes below
        ' only see scale.
        DocMoveX = mat2d(3, 1)
        DocMoveY = mat2d(3, 2)
        mat2d(3, 1) = 0
        mat2d(3, 2) = 0

        Dim oRichText As New cRichText
        oRichText.TheText = sDocumentText
        oRichText.Text_X = TextX
        oRichText.Text_Y = TextY
        oRichText.avIndex = mIndex

        Dim sMoveScale_mat(3, 3) As Single
        ' lTextHeight and lWantWidth are passed here and later written into the new pattern, so
        ' these calls decide the size that is stored.
        FixDocumentFontSize(mat2d, lTextHeight, mIndex)
        FixDocumentTranformationMatrix(mat2d, sMoveScale_mat, lWantWidth, False, mIndex)

        ReDim sGeo_mat(3, 3)
        ' The rotation about the anchor uses the angle stored in the old pattern. It is multiplied
        ' with the move/scale matrix, and the result goes to oRichText.v_mat3x3.
        If dAngle <> 0 Then
            prgGlobals.oMath(mIndex).Rot2dMat(dAngle, TextX, TextY, lReturn, sGeo_mat)
        Else
            prgGlobals.oMath(mIndex).MATidn(sGeo_mat)
        End If
        lReturn = 0
        prgGlobals.oMath(mIndex).MATmul(sGeo_mat, sMoveScale_mat, lReturn)
        prgGlobals.oMath(mIndex).MATputRes(sGeo_mat, lReturn)
        oRichText.v_mat3x3 = sGeo_mat
        ' The angle is replaced by the current outline's direction from corner 4 to corner 1, and
        ' the new pattern records that angle.
        prgGlobals.oMath(mIndex).LineInclination(ShapeX(4), ShapeY(4), ShapeX(1), ShapeY(1), dAngle)
        ' create document pattern
        ShapeT.sPattern = CreateShapeDocumentData(sDocumentText, lTextHeight, lWantWidth, dAngle)
        ' The measured height becomes the shape height, and the width only grows to the measured
        ' text width, never shrinks.
        GetDocumentBorder(ShapeT.sPattern, lTextWidth, lWantHeight, mIndex)
        If lWantWidth < lTextWidth Then
            lWantWidth = lTextWidth
        End If
        ' The old outline is discarded and rebuilt axis-aligned from the anchor. Anchor (10, 20),
        ' height 5 and width 30 give (10, 20), (10, 15), (40, 15), (40, 20).
        ReDim ShapeX(4), ShapeY(4), ShapeZ(4)

        ShapeX(1) = TextX : ShapeY(1) = TextY
        ShapeX(2) = TextX : ShapeY(2) = TextY - lWantHeight
        ShapeX(3) = TextX + lWantWidth : ShapeY(3) = TextY - lWantHeight
        ShapeX(4) = TextX + lWantWidth : ShapeY(4) = TextY

        ReDim sGeo_mat(3, 3)
        ' The new corners are then rotated about the anchor by the outline angle.
        If dAngle <> 0 Then
            prgGlobals.oMath(mIndex).Rot2dMat(dAngle, TextX, TextY, lReturn, sGeo_mat)
        Else
            prgGlobals.oMath(mIndex).MATidn(sGeo_mat)
        End If
        TransFormShape(ShapeX, ShapeY, sGeo_mat)

        CorrectDocumentShape = True
        ' The caller's mat2d gets back its original translation and per-axis scale.
        mat2d(3, 1) = DocMoveX
        mat2d(3, 2) = DocMoveY
        mat2d(1, 1) = DocMulX
        mat2d(2, 2) = DocMulY
    End Function
    ''' <summary>
    ''' Measures a document pattern at the origin with an identity matrix and returns its height. An
    ''' unparsable pattern returns 0.
    ''' </summary>
    Public Function GetDocumentHeight(ByVal sPattern As String, ByRef mIndex As Integer) As Single
        Dim sDocumentText As String
        Dim Angle As Single
        Dim TextHeight As Single
        Dim DocWidth As Single
        Dim lHasTrans As Boolean
        Dim DocMat(3, 3) As Single
        Dim lTrans As Short

        If GetShapeDocumentData(sPattern, sDocumentText, TextHeight, DocWidth, Angle) Then
            Dim oRichText As New cRichText
            oRichText.TheText = sDocumentText
            oRichText.Text_X = 0
            oRichText.Text_Y = 0
            oRichText.avIndex = mIndex

            prgGlobals.oMath(mIndex).MATidn(DocMat)
            PrgRest.MakeTransformationString(DocMat, lTrans)
            If lTrans = 1 Then lHasTrans = True
            oRichText.bDraw = False
            oRichText.bCalcBorder = True
            oRichText.bHasTrans = lHasTrans
            oRichText.avIndex = mIndex
            oRichText.DrawTheText(TextHeight, DocWidth)
            GetDocumentHeight = oRichText.Height
            oRichText.bCalcBorder = False
        End If

    End Function
    ''' <summary>
    ''' Measures a document pattern at the origin with an identity matrix. It returns the height,
    ''' and the width as the absolute span from xMin to xMax. It returns False and leaves both
    ''' outputs unchanged when the pattern cannot be parsed.
    ''' </summary>
    Public Function GetDocumentBorder(ByVal sPattern As String, ByRef TextWidth As Single, ByRef DocumentHeight As Single, ByRef mIndex As Integer) As Boolean
        Dim oRichText As cRichText
        Dim sDocumentText As String
        Dim DocumentTextHeight As Single
        Dim DocumentWidth As Single
        Dim Angle As Single
        Dim lHasTrans As Boolean
        Dim txtmat(3, 3) As Single
        Dim lTrans As Short

        If GetShapeDocumentData(sPattern, sDocumentText, DocumentTextHeight, DocumentWidth, Angle) Then
            oRichText = New cRichText
            oRichText.TheText = sDocumentText
            oRichText.Text_X = 0
            oRichText.Text_Y = 0
            oRichText.avIndex = mIndex
            prgGlobals.oMath(mIndex).MATidn(txtmat)
            PrgRest.MakeTransformationString(txtmat, lTrans)
            If lTrans = 1 Then lHasTrans = True
            oRichText.bDraw = False
            oRichText.bCalcBorder = True
            oRichText.bHasTrans = lHasTrans
            oRichText.avIndex = mIndex
            oRichText.DrawTheText(DocumentTextHeight, DocumentWidth)
            DocumentHeight = oRichText.Height
            TextWidth = Math.Abs(oRichText.xMax - oRichText.xMin)
            oRichText.bCalcBorder = False
            oRichText = Nothing
            GetDocumentBorder = True
        End If
    End Function
    ''' <summary>
    ''' Applies mat2d in place to points 1 through the upper bound; index 0 is never touched. Arrays
    ''' with an upper bound of 1 or less are left alone and give False.
    ''' </summary>
    Public Function TransFormShape(ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef mat2d(,) As Single) As Boolean
        Dim upper As Integer, i As Integer

        upper = LibGen.UboundSngX(ShapeX)
        If upper <= 1 Then Exit Function
        For i = 1 To upper
            LibMath.Transform2xy(ShapeX(i), ShapeY(i), mat2d)
        Next
        TransFormShape = True
    End Function
    ''' <summary>
    ''' Translates points 1 through the upper bound by (X, Y), with the same bound-of-1 guard and
    ''' False result as TransFormShape.
    ''' </summary>
    Public Function MoveShape(ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef X As Single, ByRef Y As Single) As Boolean
        Dim upper As Integer, i As Integer

        upper = LibGen.UboundSngX(ShapeX)
        If upper <= 1 Then Exit Function
        For i = 1 To upper
            ShapeX(i) = ShapeX(i) + X
            ShapeY(i) = ShapeY(i) + Y
        Next
        MoveShape = True
    End Function
    ''' <summary>
    ''' Registers every edge of the closed vertex list 1 to lMax as an auto-snap object. Nothing is
    ''' registered when lMax is 1 or less, AutoOSnap is 0, or the crosshair is on.
    ''' </summary>
    Public Function SetAutoOsnapShape(ByRef xV() As Single, ByRef yV() As Single, ByRef lMax As Integer, ByRef m_Index As Integer) As Boolean
        Dim idi As Integer, i1 As Integer
        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
        Dim osnapobj As OsnapObject
        If lMax <= 1 Then Exit Function
        If prgGlobals.oProp(m_Index).AutoOSnap = 0 Then Exit Function
        If prgGlobals.oDim(m_Index).CrossHairOn Then Exit Function
        For i1 = 1 To lMax
            ' The last vertex pairs with the first, so lMax = 3 gives edges 1-2, 2-3 and 3-1.
            If i1 <> lMax Then
                idi = i1 + 1
            Else
                idi = 1
            End If
            x1 = xV(i1) : y1 = yV(i1)
            x2 = xV(idi) : y2 = yV(idi)
            ' A zero-length edge is registered as a point instead of a line.
            If x1 = x2 And y1 = y2 Then
                osnapobj.ObjectType = CyrazoItemType.Point_i
            Else
                osnapobj.ObjectType = CyrazoItemType.Line_i
            End If
            osnapobj.x1 = x1
            osnapobj.y1 = y1
            osnapobj.x2 = x2
            osnapobj.y2 = y2
            ' The bounding box is normalised so that Minx <= Maxx and Miny <= Maxy, whichever way
            ' the edge runs.
            If x1 < x2 Then
                osnapobj.Minx = x1
                osnapobj.Maxx = x2
            Else
                osnapobj.Minx = x2
                osnapobj.Maxx = x1
            End If
            If y1 < y2 Then
                osnapobj.Miny = y1
                osnapobj.Maxy = y2
            Else
                osnapobj.Miny = y2
                osnapobj.Maxy = y1
            End If
            prgGlobals.oProp(m_Index).oAutoOSnap.SetOSnapObject(osnapobj)
        Next
        SetAutoOsnapShape = True
    End Function

    ''' <summary>
    ''' Appends each shape edge that SxdSelectLine accepts to the x1ps/y1ps/x2ps/y2ps arrays at
    ''' 1-based slot cnmint. It stops once mint entries are stored. iShapeCnt is ByVal, so the trims
    ''' below are local.
    ''' </summary>
    Public Sub AddShapeIntersec(ByRef ShapeT As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByVal iShapeCnt As Short, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef mint As Short, ByRef cnmint As Short, ByRef x1ps() As Single, ByRef y1ps() As Single, ByRef x2ps() As Single, ByRef y2ps() As Single, ByRef myIndex As Integer)
        Dim i1 As Short
        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
        ' An iType of 7 drops one trailing vertex from the count, and an iType of 9 drops two.
        If ShapeT.iType = 7 Then
            iShapeCnt = iShapeCnt - 1
        End If
        If ShapeT.iType = 9 Then
            iShapeCnt = iShapeCnt - 2
        End If
        ' A two-point shape is a single segment, and no closing edge back to the first point is
        ' tested.
        If iShapeCnt = 2 Then
            x1 = ShapeX(1) : y1 = ShapeY(1)
            x2 = ShapeX(2) : y2 = ShapeY(2)
            If prgGlobals.oModSxd(myIndex).SxdSelectLine(x1, y1, x2, y2, 0) Then
                cnmint = cnmint + 1
                ' The counter is bumped first and undone on overflow, so cnmint never exceeds mint
                ' and the extra edge is lost.
                If cnmint > mint Then
                    cnmint = cnmint - 1
                    Exit Sub
                End If
                Call LibMath.Equal4Single(x1ps(cnmint), y1ps(cnmint), x2ps(cnmint), y2ps(cnmint), x1, y1, x2, y2)
            End If
            Exit Sub
        End If
        ' Edges wrap around, so the last vertex is paired with the first.
        For i1 = 1 To iShapeCnt
            x1 = ShapeX(i1) : y1 = ShapeY(i1)
            If i1 <> iShapeCnt Then
                x2 = ShapeX(i1 + 1) : y2 = ShapeY(i1 + 1)
            Else
                x2 = ShapeX(1) : y2 = ShapeY(1)
            End If
            If prgGlobals.oModSxd(myIndex).SxdSelectLine(x1, y1, x2, y2, 0) Then
                cnmint = cnmint + 1
                If cnmint > mint Then
                    cnmint = cnmint - 1
                    Exit Sub
                End If
                Call LibMath.Equal4Single(x1ps(cnmint), y1ps(cnmint), x2ps(cnmint), y2ps(cnmint), x1, y1, x2, y2)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Decides whether the selection box eselx1m to esely2m selects the shape. When inWinSelOn is
    ''' 0, any accepted edge selects it. When inWinSelOn is 1, every edge must be accepted. With
    ''' endpointon = 2, the box can be rewritten into a small box around the shape's centre.
    ''' </summary>
    Public Function SxdSelectShape(ByRef ShapeT As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef eselx1m As Single, ByRef esely1m As Single, ByRef eselx2m As Single, ByRef esely2m As Single, ByRef intersecon As Short, ByRef endpointon As Short, ByRef inWinSelOn As Short, ByVal iShapeCnt As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef iShpType As Short, ByRef myIndex As Integer) As Boolean
        Dim x1 As Single, y1 As Single
        Dim srchxmin As Single, srchxmax As Single, srchymin As Single, srchymax As Single
        Dim p1x As Single, p1y As Single, nx As Single, ny As Single
        Dim iplrig As Boolean
        Dim dAngle As Single
        Dim i1 As Short
        Dim lShapeText As String, lDocumentHeight As Single, lDocumentWidth As Single
        Dim iplrig2 As Boolean
        Dim ipassel As Short
        Dim bOnlyInsideSel As Boolean

        bOnlyInsideSel = prgGlobals.oProp(myIndex).SelectInsideShapeOn
        ' These are the same vertex-count trims as in AddShapeIntersec; iShapeCnt is ByVal.
        If ShapeT.iType = 7 Then
            iShapeCnt = iShapeCnt - 1
        End If
        If ShapeT.iType = 9 Then
            iShapeCnt = iShapeCnt - 2
        End If
        If iShapeCnt <= 0 Then Exit Function
        FindVertexMinMaxArr(xV, yV, srchxmin, srchymin, srchxmax, srchymax)
        ' And binds tighter than Or, so this is four checks joined by Or. The shape is rejected
        ' when its vertex box lies wholly right of, above, left of, or below the selection box,
        ' and each check also needs Fnzero of that gap to be 0.
        iplrig = srchxmin > eselx2m And LibMath.Fnzero(srchxmin - eselx2m) = 0 Or srchymin > esely2m And LibMath.Fnzero(srchymin - esely2m) = 0 Or eselx1m > srchxmax And LibMath.Fnzero(eselx1m - srchxmax) = 0 Or esely1m > srchymax And LibMath.Fnzero(esely1m - srchymax) = 0
        If iplrig Then
            Exit Function
        End If

        ' With both intersection and endpoint modes off, inside selection on, and not in window
        ' mode, the edge tests are skipped entirely.
        If intersecon = 0 And endpointon = 0 And bOnlyInsideSel = True And inWinSelOn <> 1 Then GoTo ShapeInside

        ' A single point is tested as a segment of zero length.
        If iShapeCnt = 1 Then
            x1 = xV(1)
            y1 = yV(1)
            p1x = xV(1)
            p1y = yV(1)
            If prgGlobals.oModSxd(myIndex).SxdSelectLine(x1, y1, p1x, p1y, 0) Then
                If inWinSelOn = 0 Then
                    SxdSelectShape = True
                    Exit Function
                Else
                    GoTo AfterPolySearch
                End If
            Else
                If inWinSelOn = 1 Then
                    Exit Function
                End If
            End If
        ElseIf iShapeCnt = 2 Then
            x1 = xV(1)
            y1 = yV(1)
            p1x = xV(2)
            p1y = yV(2)
            If prgGlobals.oModSxd(myIndex).SxdSelectLine(x1, y1, p1x, p1y, 0) Then
                If inWinSelOn = 0 Then
                    SxdSelectShape = True
                    Exit Function
                Else
                    GoTo AfterPolySearch
                End If
            Else
                If inWinSelOn = 1 Then
                    Exit Function
                End If
            End If
        Else
            ' For shape type 8 outside endpoint mode, the shape is hit if the centre or any of the
            ' four corners of the selection box lies inside its polygon.
            If (iShpType = 8) And (endpointon = 0) Then
                prgGlobals.oMath(myIndex).LineCenter(eselx1m, esely1m, eselx2m, esely2m, nx, ny)
                If prgGlobals.oMath(myIndex).PointInVertices(nx, ny, xV, yV) Then
                    SxdSelectShape = True
                    Exit Function
                ElseIf prgGlobals.oMath(myIndex).PointInVertices(eselx1m, esely1m, xV, yV) Then
                    SxdSelectShape = True
                    Exit Function
                ElseIf prgGlobals.oMath(myIndex).PointInVertices(eselx2m, esely2m, xV, yV) Then
                    SxdSelectShape = True
                    Exit Function
                ElseIf prgGlobals.oMath(myIndex).PointInVertices(eselx1m, esely2m, xV, yV) Then
                    SxdSelectShape = True
                    Exit Function
                ElseIf prgGlobals.oMath(myIndex).PointInVertices(eselx2m, esely1m, xV, yV) Then
                    SxdSelectShape = True
                    Exit Function
                End If
            ElseIf iShpType = 11 And endpointon = 0 Then
                ' For shape type 11, the document text is laid out at corner 1, rotated by the
                ' outline's angle, in selection mode with the box. isSelected then decides the
                ' hit; the angle stored in the pattern is replaced by the outline's.
                If GetShapeDocumentData(ShapeT.sPattern, lShapeText, lDocumentHeight, lDocumentWidth, dAngle) Then
                    prgGlobals.oMath(myIndex).LineInclination(xV(4), yV(4), xV(1), yV(1), dAngle)
                    Dim ctext As New cRichText
                    Dim TextMatrix(,) As Single, matret As Short
                    ReDim TextMatrix(3, 3)
                    prgGlobals.oMath(myIndex).MATidn(TextMatrix)
                    If dAngle <> 0 Then
                        prgGlobals.oMath(myIndex).Rot2dMat(dAngle, xV(1), yV(1), matret, TextMatrix)
                    End If
                    ctext.v_mat3x3 = TextMatrix
                    If HasTransformation(TextMatrix) = 1 Then
                        ctext.bHasTrans = True
                    Else
                        ctext.bHasTrans = False
                    End If
                    ctext.TheText = lShapeText
                    ctext.Text_X = xV(1)
                    ctext.Text_Y = yV(1)
                    ctext.avIndex = myIndex
                    ctext.bSelect = True
                    ctext.selx1m = eselx1m
                    ctext.sely1m = esely1m
                    ctext.selx2m = eselx2m
                    ctext.sely2m = esely2m
                    ' passelxym gets the box before DrawTheText runs; ipassel is not read
                    ' afterwards.
                    prgGlobals.oModSxd2(myIndex).passelxym(eselx1m, eselx2m, esely1m, esely2m, ipassel)
                    ctext.DrawTheText(lDocumentHeight, lDocumentWidth)
                    If ctext.isSelected Then
                        ctext = Nothing
                        SxdSelectShape = True
                        Exit Function

                    Else
                        ctext.bSelect = False
                    End If
                    ctext = Nothing

                End If
            End If


            ' In window mode the first missed edge returns False. Otherwise the first accepted
            ' edge returns True.
            For i1 = 1 To iShapeCnt
                x1 = xV(i1) : y1 = yV(i1)
                If i1 <> iShapeCnt Then
                    p1x = xV(i1 + 1) : p1y = yV(i1 + 1)
                Else
                    p1x = xV(1) : p1y = yV(1)
                End If
                If prgGlobals.oModSxd(myIndex).SxdSelectLine(x1, y1, p1x, p1y, 0) Then
                    If inWinSelOn = 0 Then
                        SxdSelectShape = True
                        Exit Function
                    End If
                Else
                    If inWinSelOn = 1 Then
                        Exit Function
                    End If
                End If
            Next i1
        End If
' This is reached in window mode only when every edge was accepted.
AfterPolySearch:
        If inWinSelOn = 1 Then
            SxdSelectShape = True
            Exit Function
        End If
        ' Only endpointon = 2 goes on to the inside test; otherwise the result stays False.
        If endpointon <> 2 Then
            GoTo AfterSelectStretchOrMove
        End If
ShapeInside:
        If bOnlyInsideSel Then
            If ShapeInZoom(ShapeT, ShapeType, eselx1m, esely1m, eselx2m, esely2m, iShapeCnt, xV, yV, myIndex) Then
                ' The vertex copies are closed by repeating vertex 1 at the end before
                ' VerticesCenter uses them.
                Dim ShapeX(iShapeCnt), ShapeY(iShapeCnt) As Single
                ShapeX = VB6.CopyArray(xV)
                ShapeY = VB6.CopyArray(yV)
                ReDim Preserve ShapeX(iShapeCnt + 1), ShapeY(iShapeCnt + 1)
                ShapeX(iShapeCnt + 1) = xV(1)
                ShapeY(iShapeCnt + 1) = yV(1)
                SxdSelectShape = True
                If endpointon = 2 Then
                    If iShapeCnt = 2 Then
                        x1 = xV(1)
                        y1 = yV(1)
                        p1x = xV(2)
                        p1y = yV(2)

                        prgGlobals.oMath(myIndex).LineCenter(x1, y1, p1x, p1y, nx, ny)
                        iplrig2 = True
                    Else
                        iplrig2 = prgGlobals.oMath(myIndex).VerticesCenter(ShapeX, ShapeY, nx, ny)
                    End If
                    If iplrig2 = False Then
                        SxdSelectShape = False
                        Exit Function
                    End If
                    ' The box is rewritten ByRef as a 2 x 2 square around the centre, so a centre
                    ' of (5, 7) gives (4, 6) to (6, 8). A failed centre lookup returns False
                    ' instead.
                    eselx1m = nx - 1
                    esely1m = ny - 1
                    eselx2m = nx + 1
                    esely2m = ny + 1
                End If
            End If
        End If
AfterSelectStretchOrMove:
    End Function
End Module

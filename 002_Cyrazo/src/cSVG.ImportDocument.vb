' Converts parsed SVG lines, polylines, filled shapes, plain text and multi-span text into
' entities of the Cyrazo drawing selected by avIndex. GetPoints turns an SVG points string into
' 1-based coordinate arrays that the polyline and shape importers take as they are. Each
' Import*ToCyrazo function maps the SVG stroke width and colours onto a width in the range 1 to
' 255 and a palette index, adds the entity at the shared import depth m_z on layer m_iLayer, and
' then calls MainExplodeStr. ImportDocumentToCyrazo reads the tspan children of a text element in
' two passes and builds one tagged rich-text string from them. TextAscent, TextMaxHeight and
' TextHeight measure fonts through GetTextBorder and TextSize.
Option Strict Off
Option Explicit On

Imports System.Xml
Partial Friend Class cSVG

    ''' <summary>
    ''' Returns the number of "x,y" pairs parsed and fills xV and yV from index 1, leaving index 0
    ''' unused. Each value goes through SVGValX or SVGValY and then AVXx or AVXy, so callers get
    ''' coordinates that are already converted. For example, "10,20 30,40" gives 2, with xV(1) =
    ''' AVXx(SVGValX("10")). An empty string returns 0 before the arrays are resized.
    ''' </summary>
    Private Function GetPoints(ByVal sPoints As String, ByRef xV() As Single, ByRef yV() As Single) As Integer
        Dim sTokens() As String
        Dim sXY() As String
        Dim iCount As Integer
        ' When a statement raises an error, execution resumes at the statement after it. A bad
        ' value therefore leaves that array slot as it was, and parsing continues with the next
        ' token.
        On Error GoTo ErrorHandler
        If Len(sPoints) = 0 Then Exit Function
        Dim nTokens, iToken As Integer
        Dim sSpace As String = " "
        LibGen.Replacement(sPoints, vbCrLf, sSpace)
        LibGen.Replacement(sPoints, vbCr, sSpace)
        LibGen.Replacement(sPoints, vbLf, sSpace)
        LibGen.Replacement(sPoints, vbTab, sSpace)
        LibGen.Replacement(sPoints, sSpace & sSpace, sSpace)
        ' Line breaks and tabs become spaces, and ", " becomes ",", so that a pair written as "10,
        ' 20" stays a single space-separated token.
        LibGen.Replacement(sPoints, "," & sSpace, ",")
        ' The arrays are first sized to the token count and then trimmed to iCount, because tokens
        ' that do not split into exactly two parts add no point.
        nTokens = LibGen.GetToken(sPoints, sTokens, sSpace)
        ReDim xV(nTokens)
        ReDim yV(nTokens)
        If nTokens = 0 Then Exit Function
        For iToken = 1 To nTokens
            ' Only tokens with exactly two comma-separated parts count. "5" and "1,2,3" are
            ' skipped, and a list separated only by spaces, such as "1 2 3 4", yields no points at
            ' all.
            If LibGen.GetToken(sTokens(iToken), sXY, ",") = 2 Then
                iCount = iCount + 1
                xV(iCount) = CSng(SVGValX(sXY(1)))
                yV(iCount) = CSng(SVGValY(sXY(2)))
                xV(iCount) = AVXx(xV(iCount))
                yV(iCount) = AVXy(yV(iCount))
            End If
        Next
        ReDim Preserve xV(iCount)
        ReDim Preserve yV(iCount)
        GetPoints = iCount
        Exit Function
ErrorHandler:
        Resume Next
    End Function

    ''' <summary>
    ''' Unlike the polyline and shape importers, this function converts its own endpoints with AVXx
    ''' and AVXy, so callers pass raw SVG values. When SVGImportConvertToShapeOn is set, the line is
    ''' added as a two-point shape; otherwise it is added as a plain line.
    ''' </summary>
    Private Function ImportLineToCyrazo(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short) As Integer
        x1 = AVXx(x1)
        y1 = AVXy(y1)
        x2 = AVXx(x2)
        y2 = AVXy(y2)
        Dim nID As Integer
        Dim iColor, iWidth As Short
        Dim iLayer As Short = m_iLayer
        ' For "px" the stroke width is used as the width directly. Otherwise it is divided by the
        ' default stroke width; for example, 0.5 / 0.25 gives 2.
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            ' A zero default stroke width is replaced by 0.001 and stored in the field. This
            ' prevents division by zero here and in every later call.
            If m_DefStrokeWidth = 0 Then
                m_DefStrokeWidth = 0.001
            End If
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        ' Widths outside 1 to 255 fall back to 1. For example, a stroke of 0.4 px rounds by CShort
        ' to 0 and becomes 1.
        If iWidth <= 0 Or iWidth > 255 Then
            iWidth = 1
        End If
        ' A stroke of -1 (no stroke) is drawn in colour 0 rather than skipped.
        If StrokeRGB = -1 Then
            StrokeRGB = 0
        End If
        iColor = NearestPaletteIndexColor(StrokeRGB)
        Dim fill As CyrazoFill_t
        ' The fifth CreatePatternFlags argument is the no-fill flag, as in ImportShapeToCyrazo,
        ' so lines converted to shapes get no fill.
        If prgGlobals.oProp(avIndex).SVGImportConvertToShapeOn Then
            ' The arrays are sized 2 and filled from index 1, matching the 1-based convention of
            ' GetPoints.
            Dim xs(2) As Single
            Dim ys(2) As Single
            Dim zs(2) As Single
            xs(1) = x1
            ys(1) = y1
            zs(1) = m_z
            xs(2) = x2
            ys(2) = y2
            zs(2) = m_z
            fill.lFlags = prgGlobals.oCyrazo(avIndex).CreatePatternFlags(False, False, False, False, True)
            nID = prgGlobals.oCyrazo(avIndex).Add_Shape(xs, ys, zs, fill, sProp, iColor, iWidth, iStyle, iLayer, CyrazoShapeType.Line_s)
        Else
            nID = prgGlobals.oCyrazo(avIndex).Add_Line(x1, y1, m_z, x2, y2, m_z, iColor, iWidth, iStyle, iLayer, sProp)
        End If
        ' Every importer calls MainExplodeStr right after adding its entity.
        prgGlobals.oModSxd(avIndex).MainExplodeStr()
        Return nID
    End Function

    ''' <summary>
    ''' xp and yp are expected in converted coordinates, as GetPoints produces them, so no AVXx or
    ''' AVXy is applied here. Width and colour follow the same rules as ImportLineToCyrazo.
    ''' </summary>
    Private Function ImportPolylineToCyrazo(ByRef xp() As Single, ByRef yp() As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short) As Integer
        Dim nID As Integer
        Dim iColor, iWidth, iLayer As Short
        ' zp is sized to xp and filled with m_z, so polylines are placed at the import z.
        Dim zp(LibGen.UboundSngX(xp)) As Single
        For iZ As Integer = 0 To UBound(zp)
            zp(iZ) = m_z
        Next
        iLayer = m_iLayer
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            If m_DefStrokeWidth = 0 Then
                m_DefStrokeWidth = 0.001
            End If
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        If iWidth <= 0 Or iWidth > 255 Then
            iWidth = 1
        End If
        If StrokeRGB = -1 Then
            StrokeRGB = 0
        End If
        iColor = NearestPaletteIndexColor(StrokeRGB)
        Dim fill As CyrazoFill_t
        If prgGlobals.oProp(avIndex).SVGImportConvertToShapeOn Then
            fill.lFlags = prgGlobals.oCyrazo(avIndex).CreatePatternFlags(False, False, False, False, True)
            nID = prgGlobals.oCyrazo(avIndex).Add_Shape(xp, yp, zp, fill, sProp, iColor, iWidth, iStyle, iLayer, CyrazoShapeType.Polyline_s)
        Else
            nID = prgGlobals.oCyrazo(avIndex).Add_PolyLine(xp, yp, zp, iColor, iWidth, iStyle, iLayer, sProp)
        End If
        prgGlobals.oModSxd(avIndex).MainExplodeStr()
        Return nID
    End Function

    ''' <summary>
    ''' A FillRGB of -1 means no fill. When OpacityPercentage is not 100, the fill colour comes from
    ''' the class's own NearestPaletteIndexColor instead of the property object's, and the outline
    ''' is switched off.
    ''' </summary>
    Private Function ImportShapeToCyrazo(ByRef xp() As Single, ByRef yp() As Single, ByVal FillRGB As Integer, ByVal FillPattern As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short, Optional ByVal OpacityPercentage As Single = 100) As Integer
        Dim nID As Integer
        Dim iColor, iWidth As Short
        Dim fill As CyrazoFill_t
        Dim iLayer As Short
        ' zp is sized to xp and filled with m_z, so the shape is placed at the import depth.
        Dim zp(LibGen.UboundSngX(xp)) As Single
        For iZ As Integer = 0 To UBound(zp)
            zp(iZ) = m_z
        Next
        Dim fNoOutline, fNoFill As Boolean
        If FillRGB = -1 Then
            fNoFill = True
        ElseIf OpacityPercentage <> 100 Then
            fill.iInForeColor = NearestPaletteIndexColor(FillRGB)
        Else
            fill.iInForeColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(FillRGB)
        End If
        ' For example, a red stroke with 50 % opacity still gives no outline, because any opacity
        ' other than 100 sets fNoOutline.
        If StrokeRGB = -1 Or Not (OpacityPercentage = 100) Then
            fNoOutline = True
        End If
        fill.lFlags = prgGlobals.oCyrazo(avIndex).CreatePatternFlags(False, False, False, fNoOutline, fNoFill)
        iLayer = m_iLayer
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            If m_DefStrokeWidth = 0 Then
                m_DefStrokeWidth = 0.001
            End If
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        ' When stroke and fill are the same colour, the fill type is set to 0.
        If StrokeRGB = FillRGB Then
            fill.iType = 0
        End If
        If iWidth <= 0 Or iWidth > 255 Then
            iWidth = 1
        End If
        If StrokeRGB = -1 Then
            StrokeRGB = 0
        End If
        iColor = NearestPaletteIndexColor(StrokeRGB)
        ' ExtractOff stays True only around Add_Shape and is set back to False right after it.
        prgGlobals.oDim(avIndex).ExtractOff = True
        ' The opacity is written as a pattern tag; for example, 50 gives "<OpacityPercent50>",
        ' with Trim removing the leading space that Str adds. The screen zoom bitmap is then
        ' marked as having transparent polygons, deleted, and locked from drawing.
        If fill.iType = 0 AndAlso OpacityPercentage <> 100 Then
            fill.sPattern = "<OpacityPercent" & Trim(Str(OpacityPercentage)) & ">"
            prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasTransparentPolygons = True
            prgGlobals.oBmpScreen(avIndex).DeleteZoomBitmap()
            prgGlobals.oBmpScreen(avIndex).oZoomBitmap.LockBitmapDraw = True
        End If
        ' A non-zero pattern index sets fill type 10 and replaces any opacity tag set just above
        ' with the entry from sPatterns.
        If FillPattern <> 0 Then
            fill.iType = 10
            fill.sPattern = sPatterns(FillPattern)
        End If
        nID = prgGlobals.oCyrazo(avIndex).Add_Shape(xp, yp, zp, fill, sProp, iColor, iWidth, iStyle, iLayer, CyrazoShapeType.Any_s)
        prgGlobals.oDim(avIndex).ExtractOff = False
        prgGlobals.oModSxd(avIndex).MainExplodeStr()
        Return nID
    End Function

    ''' <summary>
    ''' The text scale is sHeight divided by TextInitHeight, which defaults to 0.3 when it is not
    ''' positive; for example, a height of 0.6 gives a scale of 2. A TextFontNumber of 0 means the
    ''' class font m_iFontNumber is used. lCharSet is ByRef and is always overwritten with -1.
    ''' </summary>
    Private Function ImportTextToCyrazo(ByVal sText As String, ByVal X As Single, ByVal Y As Single, ByVal sHeight As Single, ByVal sAngle As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef TextFontNumber As Short, ByRef lCharSet As Integer) As Integer
        sText = RTrim(sText)
        X = AVXx(X)
        Y = AVXy(Y)
        Dim nID As Integer
        Dim iMatFlag, iAxis As Short
        Dim sCrLf As String
        Dim sScaleX, sScaleY As Single
        Dim fOldBold, fOldItalic, fOldUnderline, fOldStrikeOut As Boolean
        Dim lOldCharSet As Integer
        Dim sScale As Single
        Dim iFont, iOldFont, iLayer As Short
        Dim sInitHeight As Single
        Dim iStyle As Short = 0
        If TextFontNumber = 0 Then
            iFont = m_iFontNumber
        Else
            iFont = TextFontNumber
        End If
        sInitHeight = prgGlobals.oProp(avIndex).TextInitHeight
        If sInitHeight <= 0 Then
            sInitHeight = 0.3
        End If
        sScale = sHeight / sInitHeight
        lCharSet = -1
        If iFont <= 0 Or iFont > 255 Then
            iFont = 1
        End If
        sCrLf = vbCrLf
        Dim iColor, iWidth As Short
        Dim mat(,) As Single
        ' Each CR LF pair becomes a single CR in the stored text.
        LibGen.Replacement(sText, sCrLf, LibMath.Chr(13))
        iLayer = m_iLayer
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            If m_DefStrokeWidth = 0 Then
                m_DefStrokeWidth = 0.001
            End If
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        If iWidth <= 0 Or iWidth > 255 Then
            iWidth = 1
        End If
        ' Text is coloured with its fill, and -1 (no fill) falls back to colour 0. The stroke
        ' colour is not used for text.
        If FillRGB = -1 Then
            FillRGB = 0
        End If
        iColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(FillRGB)
        iMatFlag = 0
        ReDim mat(3, 3)
        LibMath.MATidn(mat)
        ' A non-zero angle builds a rotation matrix about the converted X, Y, and iMatFlag tells
        ' Add_Text that the matrix applies.
        If sAngle <> 0 Then
            iAxis = 0
            prgGlobals.oMath(avIndex).Rot2dMat(sAngle, X, Y, iAxis, mat)
            iMatFlag = 1
        End If
        ' A zero or negative height gives a non-positive scale, which is replaced by 1.
        If sScale <= 0 Then
            sScale = 1
        End If
        sScaleX = sScale
        sScaleY = sScale
        If iFont = 0 Then
            iFont = 1
        End If
        ' The current font settings are saved before being overridden for this text, and they are
        ' put back after the add, so the import leaves the font state as it found it.
        iOldFont = prgGlobals.oProp(avIndex).FontNumber
        fOldBold = prgGlobals.oProp(avIndex).FontBold
        fOldItalic = prgGlobals.oProp(avIndex).FontItalic
        fOldUnderline = prgGlobals.oProp(avIndex).FontUnderline
        fOldStrikeOut = prgGlobals.oProp(avIndex).FontStrikethrough
        lOldCharSet = prgGlobals.oProp(avIndex).FontCharset
        prgGlobals.oProp(avIndex).FontBold = fBold
        prgGlobals.oProp(avIndex).FontItalic = fItalic
        prgGlobals.oProp(avIndex).FontUnderline = fUnderline
        prgGlobals.oProp(avIndex).FontStrikethrough = fStrikeOut
        prgGlobals.oProp(avIndex).FontCharset = lCharSet
        prgGlobals.oProp(avIndex).FontNumber = iFont
        ' ShapeZorderOn selects shape text, which takes the height directly, instead of Add_Text,
        ' which takes the scale and matrix.
        If Not prgGlobals.oProp(avIndex).ShapeZorderOn Then
            nID = prgGlobals.oCyrazo(avIndex).Add_Text(sText, X, Y, m_z, sScaleX, sScaleY, iMatFlag, mat, iFont, iColor, iWidth, iStyle, iLayer, sProp)
        Else
            If sAngle = 0 And Not OriginTopLeft Then
                ' Unrotated text is shrunk by 0.9 × 0.9 = 0.81 when the origin is not top-left;
                ' for example, a height of 10 becomes 8.1.
                nID = prgGlobals.oCyrazo(avIndex).Add_ShapeText(sText, X, Y, m_z, sHeight * 0.9F * 0.9F, sProp, 0, iFont, iColor, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, 0, False)
            Else
                nID = prgGlobals.oCyrazo(avIndex).Add_ShapeText(sText, X, Y, m_z, sHeight, sProp, 0, iFont, iColor, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, 0, False)
            End If
        End If
        prgGlobals.oModSxd(avIndex).MainExplodeStr()
        prgGlobals.oProp(avIndex).FontBold = fOldBold
        prgGlobals.oProp(avIndex).FontItalic = fOldItalic
        prgGlobals.oProp(avIndex).FontUnderline = fOldUnderline
        prgGlobals.oProp(avIndex).FontStrikethrough = fOldStrikeOut
        prgGlobals.oProp(avIndex).FontCharset = lOldCharSet
        prgGlobals.oProp(avIndex).FontNumber = iOldFont
        Return nID
    End Function

    ''' <summary>
    ''' Builds one rich-text string, sDoc, from the element's tspan children and adds it as a single
    ''' shape document. Tags such as &lt;b&gt;, &lt;c&gt;, &lt;x&gt;, &lt;dy&gt;, &lt;f&gt; and
    ''' &lt;s&gt; come before each span's text, and matching restore tags follow it. Direct text
    ''' nodes of the element are ignored; only element children named tspan with non-empty text are
    ''' used.
    ''' </summary>
    Private Function ImportDocumentToCyrazo(ByVal xmlItem As XmlElement, ByVal x As Single, ByVal y As Single, ByVal sFontHeight As Single, ByVal sAngle As Single, ByVal FillRGB As Integer, ByVal StrokeWidth As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef TextFontNumber As Short, ByVal preserveWhiteSpaces As Boolean) As Integer
        Dim iFont As Short
        Dim lStrokeRGB As Integer
        Dim sSpanHeight As Single
        Dim fItalicSet, fBoldSet, fUnderlineSet, fStrikeSet As Boolean
        Dim sBaseHeight As Single
        Dim sFontName As String
        Dim sAscent As Single
        Dim nID As Integer
        Dim iMatFlag, iAxis As Short
        Dim sCrLf, sStyle As String
        Dim iLayer, iStyle, iColor, iBaseColor, iWidth As Short
        Dim sSpanText, sDoc As String
        Dim fOldItalic, fOldBold, fOldUnderline, fOldStrikethrough As Boolean
        Dim lOldFillRGB As Integer
        Dim sScaleText As String
        Dim sSpanX, sSpanY, sLastY, sDX, sDY As Single
        Dim sAttr As String
        Dim sInitHeight As Single
        Dim sRestore As String
        Dim xmlSpan As XmlElement
        Dim iNode As Integer
        Dim sSpanAscent, sMinX, sMinY As Single
        Dim fHasX, fHasY As Boolean
        Dim lDocFlags As Integer = 0
        sInitHeight = prgGlobals.oProp(avIndex).TextInitHeight
        If sInitHeight <= 0 Then
            sInitHeight = 0.3
        End If
        iLayer = m_iLayer
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            If m_DefStrokeWidth = 0 Then
                m_DefStrokeWidth = 0.001
            End If
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        If iWidth <= 0 Or iWidth > 255 Then
            iWidth = 1
        End If
        If FillRGB = -1 Then
            FillRGB = 0
        End If
        iColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(FillRGB)
        iMatFlag = 0
        Dim sTransAngle As Single
        Dim mat(3, 3) As Single
        LibMath.MATidn(mat)
        If sAngle <> 0 Then
            iAxis = 0
            ' Only the angle of mat is read later, through GetTransformationAngle, so the rotation
            ' centre passed here does not change the result.
            prgGlobals.oMath(avIndex).Rot2dMat(sAngle, x, y, iAxis, mat)
            iMatFlag = 1
        End If
        ' TextFontNumber is ByRef, so the clamped value is written back to the caller. It also
        ' serves as the base font that span fonts are compared against.
        If TextFontNumber <= 0 Or TextFontNumber > 255 Then
            TextFontNumber = 1
        End If
        x = AVXx(x)
        y = AVXy(y)
        sLastY = y
        ' The element's style flags are saved here because GetStyle overwrites the ByRef flags for
        ' each span. The saved flags decide which tags a span needs and are restored at the end.
        fOldBold = fBold
        fOldItalic = fItalic
        fOldUnderline = fUnderline
        fOldStrikethrough = fStrikethrough
        lOldFillRGB = FillRGB
        sDoc = vbNullString
        ' Opening tags for the element's own style come first; for example, bold plus italic in
        ' colour 3 gives "<b><i><c3>".
        If fBold Then
            sDoc = sDoc & "<b>"
        End If
        If fItalic Then
            sDoc = sDoc & "<i>"
        End If
        If fUnderline Then
            sDoc = sDoc & "<u>"
        End If
        If fStrikethrough Then
            sDoc = sDoc & "<st>"
        End If
        Dim sBaselineShift As String
        sMinX = x
        sMinY = 0
        fHasX = True
        fHasY = True
        iBaseColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(FillRGB)
        sDoc = sDoc & "<c" & iColor & ">"
        ' The first pass finds the smallest tspan x. sMinX starts at the converted element x and
        ' can only decrease; for example, element x 50 with spans at 40 and 60 gives 40.
        For iNode = 0 To xmlItem.ChildNodes.Count - 1
            If xmlItem.ChildNodes(iNode).NodeType <> XmlNodeType.Text AndAlso xmlItem.ChildNodes(iNode).NodeType = XmlNodeType.Element Then
                xmlSpan = CType(xmlItem.ChildNodes(iNode), XmlElement)
                If preserveWhiteSpaces Then
                    sSpanText = xmlSpan.InnerText
                Else
                    sSpanText = xmlSpan.InnerText.Trim()
                End If
                If sSpanText <> "" And UCase(xmlSpan.Name) = "TSPAN" Then
                    If xmlSpan.GetAttribute("x") <> "" Then
                        sSpanX = AVXx(CSng(SVGValX(xmlSpan.GetAttribute("x"))))
                        If sMinX >= sSpanX Or Not fHasX Then
                            fHasX = True
                            sMinX = sSpanX
                        End If
                    End If
                    If xmlSpan.GetAttribute("y") <> "" Then
                        sSpanY = -AVXy(CSng(SVGValY(xmlSpan.GetAttribute("y"))))
                        If sMinY > sSpanY Or Not fHasY Then
                            fHasY = True
                            sMinY = sSpanY
                        End If
                    End If
                End If
            End If
        Next
        fHasY = False
        ' The second pass writes the tags. sRestore is reset for each child, so each span's
        ' changes are undone right after its text.
        For iNode = 0 To xmlItem.ChildNodes.Count - 1
            sRestore = vbNullString
            If xmlItem.ChildNodes(iNode).NodeType <> XmlNodeType.Text AndAlso xmlItem.ChildNodes(iNode).NodeType = XmlNodeType.Element Then
                xmlSpan = CType(xmlItem.ChildNodes(iNode), XmlElement)
                If preserveWhiteSpaces Then
                    sSpanText = xmlSpan.InnerText
                Else
                    sSpanText = xmlSpan.InnerText.Trim()
                End If
                ' Literal angle brackets in the text are doubled, so that "a<b" becomes "a<<b" and
                ' is not read as a tag.
                LibGen.Replacement(sSpanText, "<", "<<")
                LibGen.Replacement(sSpanText, ">", ">>")
                If sSpanText <> "" And UCase(xmlSpan.Name) = "TSPAN" Then
                    sCrLf = vbCrLf
                    LibGen.Replacement(sSpanText, sCrLf, LibMath.Chr(13))
                    sStyle = xmlSpan.GetAttribute("style")
                    ' Without a style attribute, a style string is built from the presentation
                    ' attributes. For example, fill="red" with font-size="12" gives
                    ' style="fill:red;font-size:12", because Left drops the trailing semicolon.
                    If Len(sStyle) = 0 Then
                        sAttr = xmlSpan.GetAttribute("fill")
                        If sAttr <> "" Then
                            sStyle = sStyle & "fill:" & sAttr & ";"
                        End If
                        sAttr = xmlSpan.GetAttribute("font-size")
                        If sAttr <> "" Then
                            sStyle = sStyle & "font-size:" & sAttr & ";"
                        End If
                        sAttr = xmlSpan.GetAttribute("font-weight")
                        If sAttr <> "" Then
                            sStyle = sStyle & "font-weight:" & sAttr & ";"
                        End If
                        sAttr = xmlSpan.GetAttribute("font-style")
                        If sAttr <> "" Then
                            sStyle = sStyle & "font-style:" & sAttr & ";"
                        End If
                        sAttr = xmlSpan.GetAttribute("font-family")
                        If sAttr <> "" Then
                            sFontName = sAttr
                            sStyle = sStyle & "font-family:" & sAttr & ";"
                        End If
                        sAttr = xmlSpan.GetAttribute("text-decoration")
                        If sAttr <> "" Then
                            sStyle = sStyle & "text-decoration:" & sAttr & ";"
                        End If
                        If sStyle <> "" Then
                            sStyle = "style=" & LibMath.Chr(34) & Left(sStyle, Len(sStyle) - 1) & LibMath.Chr(34)
                        End If
                    End If
                    sBaselineShift = xmlSpan.GetAttribute("baseline-shift")
                    If Len(sStyle) <> 0 Then
                        ' GetStyle's results in FillRGB, sSpanHeight, the font flags, iFont and
                        ' the *Set flags drive the tags written below. The font name is then taken
                        ' from iFont.
                        GetStyle(sStyle, FillRGB, lStrokeRGB, 0, 0, sSpanHeight, fBold, fItalic, fUnderline, fStrikethrough, iFont, fBoldSet, fItalicSet, fUnderlineSet, fStrikeSet, True)
                        prgGlobals.oProp(avIndex).GetFontName(iFont, sFontName, 0)
                    End If
                    ' A non-zero dx is written as a relative "<dx>" tag. Otherwise an x attribute
                    ' becomes an offset from sMinX; for example, x 60 with sMinX 40 gives "<x20>".
                    sDX = CSng(SVGValX(xmlSpan.GetAttribute("dx")))
                    If sDX = 0 Then
                        If xmlSpan.GetAttribute("x") <> "" Then
                            sSpanX = AVXx(CSng(SVGValX(xmlSpan.GetAttribute("x"))))
                            sDoc = sDoc & "<x" & Trim(Str(sSpanX - sMinX)) & ">"
                        End If
                    Else
                        sDoc = sDoc & "<dx" & Trim(Str(sDX)) & ">"
                    End If
                    If sAscent = 0 Then
                        sAscent = CSng(TextAscent(sFontName, sSpanHeight, fBold, fItalic, fUnderline, fStrikethrough) / 0.3)
                    Else
                        sAscent = 0
                    End If
                    sDY = CSng(SVGValY(xmlSpan.GetAttribute("dy")))
                    ' With no dy, a y attribute is turned into a step from the previous line, and
                    ' sLastY (starting at the element y) tracks span y plus ascent. For example,
                    ' element y 100 and span y 100 with ascent 8 give dy -8 and sLastY 108; a next
                    ' span at y 80 gives 108 - 80 - 8 = 20.
                    If sDY = 0 AndAlso xmlSpan.GetAttribute("y") <> "" Then
                        sSpanY = AVXy(CSng(SVGValY(xmlSpan.GetAttribute("y"))))
                        sSpanAscent = TextAscent(sFontName, sSpanHeight, fBold, fItalic, fUnderline, fStrikethrough)
                        If Not fHasY Then
                            fHasY = True
                        End If
                        sDY = sLastY - sSpanY - sSpanAscent
                        sLastY = sSpanY + sSpanAscent
                    End If
                    ' A dy tag is written for every span, including "<dy0>".
                    sDoc = sDoc & "<dy" & Trim(Str(sDY)) & ">"
                    If Len(sStyle) <> 0 Then
                        ' A span colour is written as "<cN>", and its restore tag sets the element
                        ' colour iBaseColor back.
                        If FillRGB > -1 Then
                            sRestore = sRestore & "<c" & iBaseColor & ">"
                            iColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(FillRGB)
                            sDoc = sDoc & "<c" & iColor & ">"
                        End If
                        ' A tag is written only when the style explicitly set the flag and it
                        ' differs from the element's. For example, a bold span in a non-bold
                        ' element gets "<b>" before its text and "</b>" after it.
                        If fBoldSet Then
                            If fOldBold And Not fBold Then
                                sDoc = sDoc & "</b>"
                                sRestore = sRestore & "<b>"
                            ElseIf Not fOldBold And fBold Then
                                sDoc = sDoc & "<b>"
                                sRestore = sRestore & "</b>"
                            End If
                        End If
                        If fItalicSet Then
                            If fOldItalic And Not fItalic Then
                                sDoc = sDoc & "</i>"
                                sRestore = sRestore & "<i>"
                            ElseIf Not fOldItalic And fItalic Then
                                sDoc = sDoc & "<i>"
                                sRestore = sRestore & "</i>"
                            End If
                        End If
                        If fUnderlineSet Then
                            If fOldUnderline And Not fUnderline Then
                                sDoc = sDoc & "</u>"
                                sRestore = sRestore & "<u>"
                            ElseIf Not fOldUnderline And fUnderline Then
                                sDoc = sDoc & "<u>"
                                sRestore = sRestore & "</u>"
                            End If
                        End If
                        If fStrikeSet Then
                            If fOldStrikethrough And Not fStrikethrough Then
                                sDoc = sDoc & "</st>"
                                sRestore = sRestore & "<st>"
                            ElseIf Not fOldStrikethrough And fStrikethrough Then
                                sDoc = sDoc & "<st>"
                                sRestore = sRestore & "</st>"
                            End If
                        End If
                        ' A span font outside 1 to 255 falls back to the element font. A different
                        ' font gets "<fN>" and is restored to TextFontNumber.
                        If iFont <= 0 Or iFont > 255 Then
                            iFont = TextFontNumber
                        End If
                        If iFont <> TextFontNumber Then
                            sDoc = sDoc & "<f" & iFont & ">"
                            sRestore = sRestore & "<f" & TextFontNumber & ">"
                        End If
                        ' The first span whose height differs from the element's sets sBaseHeight
                        ' to its height and is tagged <s1>. Later spans are scaled against that
                        ' height. For example, font 10 and first span 20 give base 20 and <s1>; a
                        ' later span of 30 gives <s1.5>.
                        If sSpanHeight > 0 AndAlso sFontHeight <> sSpanHeight Then
                            If sBaseHeight = 0 Then
                                sBaseHeight = sSpanHeight
                                sScaleText = "1"
                            Else
                                sScaleText = Trim(Str(sSpanHeight / sBaseHeight))
                            End If
                            sDoc = sDoc & "<s" & sScaleText & ">"
                            sRestore = sRestore & "<s1>"
                        End If
                    End If
                    ' A baseline-shift of super or sub writes a tag that "<baseline>" undoes
                    ' afterwards. Other values, such as lengths, are ignored.
                    If sBaselineShift <> "" Then
                        Select Case LCase(sBaselineShift)
                            Case "super"
                                sDoc = sDoc & "<super>"
                                sRestore = sRestore & "<baseline>"
                            Case "sub"
                                sDoc = sDoc & "<sub>"
                                sRestore = sRestore & "<baseline>"
                        End Select
                    End If
                    ' For example, one span could add "<x20><dy-8><c5><b>Hi<c3></b>" to sDoc.
                    sDoc = sDoc & sSpanText & sRestore
                End If
            End If
        Next
        iStyle = 0
        ' The document height is the first differing span height, if any, otherwise the element
        ' height, divided by the initial text height; for example, 12 / 0.3 gives 40.
        If sBaseHeight <> 0 Then
            sFontHeight = sBaseHeight / sInitHeight
        Else
            sFontHeight = sFontHeight / sInitHeight
        End If
        If iMatFlag = 1 Then
            sTransAngle = prgGlobals.oMath(avIndex).GetTransformationAngle(mat)
        Else
            sTransAngle = 0
        End If
        nID = prgGlobals.oCyrazo(avIndex).Add_ShapeDocument(sDoc, x, y, m_z, 0, sFontHeight, sTransAngle, sProp, TextFontNumber, iBaseColor, iWidth, iStyle, iLayer, lDocFlags)
        prgGlobals.oModSxd(avIndex).MainExplodeStr()
        ' The ByRef style flags are put back to the values they had on entry, after GetStyle
        ' changed them during the span loop.
        fBold = fOldBold
        fItalic = fOldItalic
        fUnderline = fOldUnderline
        fStrikethrough = fOldStrikethrough
        FillRGB = lOldFillRGB
        Return nID
    End Function

    ''' <summary>
    ''' Measures "f" and "$" in the given font and returns the top of "$" minus the bottom of "f".
    ''' The left and right values from both calls are overwritten and not used.
    ''' </summary>
    Private Function TextAscent(ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Single
        Dim sChar As String
        Dim sRight, sLeft, sBottom, [sTop] As Single
        Dim sBottom2, sTop2 As Single
        sChar = "f"
        GetTextBorder(sChar, sLeft, sBottom, sRight, [sTop], sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
        sChar = "$"
        GetTextBorder(sChar, sLeft, sBottom2, sRight, sTop2, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
        Return sTop2 - sBottom
    End Function

    ''' <summary>
    ''' Returns 1.17 times the measured height of "@$".
    ''' </summary>
    Private Function TextMaxHeight(ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Single
        Return CSng(1.17 * TextHeight("@$", sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut))
    End Function

    ''' <summary>
    ''' TextSize fills both width and height, and only the height is returned.
    ''' </summary>
    Private Function TextHeight(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Single
        Dim sWidth, sHeight As Single
        TextSize(sText, sWidth, sHeight, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
        Return sHeight
    End Function

End Class

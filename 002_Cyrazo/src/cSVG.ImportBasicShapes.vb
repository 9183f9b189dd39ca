' Converts SVG basic shapes (circles, ellipses and rectangles) into Cyrazo entities, and provides
' text measurement, coordinate mapping and text encoding helpers for the SVG importer. Each shape
' importer maps its coordinates through AVXx/AVXy and derives a palette colour and integer stroke
' width. Filled shapes become vertex outlines passed to ImportShapeToCyrazo, and unfilled ones
' become native circles or ellipses or patterned shapes, depending on oProp(avIndex). Every
' importer that gets past its early checks ends with oModSxd(avIndex).MainExplodeStr(). All
' helpers read the per-instance state selected by avIndex, as well as fields such as m_InitUnit,
' m_DefStrokeWidth, m_iLayer, m_z and OriginTopLeft.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cSVG

    ''' <summary>
    ''' Windows GDI font character-set codes; HANGEUL and HANGUL share 129, and UnicodeToASC uses
    ''' only GREEK_CHARSET.
    ''' </summary>
    Private Enum m_CharSets
        ANSI_CHARSET = 0
        DEFAULT_CHARSET = 1
        SYMBOL_CHARSET = 2
        MAC_CHARSET = 77
        SHIFTJIS_CHARSET = 128
        HANGEUL_CHARSET = 129
        HANGUL_CHARSET = 129
        JOHAB_CHARSET = 130
        GB2312_CHARSET = 134
        CHINESEBIG5_CHARSET = 136
        GREEK_CHARSET = 161
        TURKISH_CHARSET = 162
        VIETNAMESE_CHARSET = 163
        HEBREW_CHARSET = 177
        ARABIC_CHARSET = 178
        BALTIC_CHARSET = 186
        RUSSIAN_CHARSET = 204
        THAI_CHARSET = 222
        EASTEUROPE_CHARSET = 238
        OEM_CHARSET = 255
    End Enum

    ''' <summary>
    ''' Measures sText as the bounding box of its rendered stroke vectors, then widens the result,
    ''' because a box drawn around the strokes ignores blank advance space.
    ''' </summary>
    Private Sub TextSize(ByVal sText As String, ByRef Width As Single, ByRef Height As Single, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean)
        Dim Minx As Single, Miny As Single, Maxx As Single, Maxy As Single

        Call GetTextBorder(sText, Minx, Miny, Maxx, Maxy, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
        Width = Maxx - Minx
        Height = Maxy - Miny

        Dim Minx1 As Single, Miny1 As Single, Maxx1 As Single, Maxy1 As Single, ds As Single, i As Short

        '                           skip trailing spaces
        If Len(sText) > Len(Trim$(sText)) Then
            ' The gap width is derived as width("a a") minus two widths of "a"; for example, 30 -
            ' 2*10 gives 10 per space. Minx..Maxy are reused here, which is harmless because Width
            ' and Height are already stored.
            Call GetTextBorder("a a", Minx1, Miny1, Maxx1, Maxy1, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
            Call GetTextBorder("a", Minx, Miny, Maxx, Maxy, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
            ds = Maxx1 - Minx1 - 2 * (Maxx - Minx)
            ' Trim$ strips both ends, so the count covers leading and trailing spaces together;
            ' two surrounding spaces add 2*ds to the width.
            i = CShort(Len(sText) - Len(Trim$(sText)))
            Width = Width + i * ds
        Else
            Call GetTextBorder(".", Minx1, Miny1, Maxx1, Maxy1, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
            ' With no surrounding spaces, 1.5 times the width of a "." is added as padding.
            Width = Width + 1.5 * (Maxx1 - Minx1)
        End If
    End Sub

    Private Sub GetTextBorder(ByVal sText As String, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean)
        Dim ax1() As Single, ay1() As Single, ax2() As Single, ay2() As Single

        ' If GetTextVectors exits early, the arrays are left unassigned when they reach
        ' GetLinesBorder.
        Call GetTextVectors(sText, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut, ax1, ay1, ax2, ay2)
        Call GetLinesBorder(ax1, ay1, ax2, ay2, Minx, Miny, Maxx, Maxy)
    End Sub

    Private Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single) As Integer
        Dim dTextScale As Single
        ' The return value stays 0 for empty text or a non-positive scale, and the output arrays
        ' are then not filled.
        If Len(sText) = 0 Or TextScale <= 0 Then Exit Function
        ' The caller's scale is shrunk to 60% before the vectors are generated through the avIndex
        ' instance.
        dTextScale = TextScale * 0.6
        If dTextScale <= 0 Then Exit Function
        GetTextVectors = GetTextVectorsAPI(sText, sFontName, dTextScale, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)
    End Function

    Private Function ImportCircleToCyrazo(ByVal x1 As Single, ByVal y1 As Single, ByVal r1 As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short) As Integer
        Dim ax() As Single, ay() As Single, i As Integer, fl() As Single
        Dim iColor As Short, iWidth As Short, iLayer As Short, Circumference As Single
        Dim iCircleSectors As Integer

        ' The fixed sector count applies unless ArcSegmentsLength is set, in which case it is
        ' recomputed from the circle's length.
        iCircleSectors = oProp(avIndex).CircleSectors

        ' Only the centre is mapped; the radius is a distance and is left unchanged.
        x1 = AVXx(x1) : y1 = AVXy(y1)

        iLayer = m_iLayer
        ' In px units the width is used directly; otherwise it is counted in multiples of the
        ' default stroke width. For example, 0.5 / 0.25 gives 2.
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            ' A zero default is permanently replaced by 0.001 so that the division cannot fail.
            If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001!
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        ' Widths that round to 0 or fall above 255 fall back to 1; a stroke of -1 (none) is drawn
        ' black.
        If iWidth <= 0 Or iWidth > 255 Then iWidth = 1
        If StrokeRGB = -1 Then StrokeRGB = 0

        iColor = NearestPaletteIndexColor(StrokeRGB)
        ' A fill of -1 means unfilled. Only filled shapes go through ImportShapeToCyrazo;
        ' unfilled ones stay circles unless conversion to a shape is on.
        If FillRGB <> -1 Then
            If oProp(avIndex).ArcSegmentsLength <> 0 Then
                Circumference = 6.28318531 * r1
                ' Sectors give arcs of roughly ArcSegmentsLength each. For r1 = 10 and length 2,
                ' 62.83 / 2 gives 31, which is then clamped into Min..MaxCircleSectors.
                iCircleSectors = CInt(Int(Circumference / oProp(avIndex).ArcSegmentsLength))
                If iCircleSectors < oProp(avIndex).MinCircleSectors Then iCircleSectors = oProp(avIndex).MinCircleSectors
                If iCircleSectors > oProp(avIndex).MaxCircleSectors Then iCircleSectors = oProp(avIndex).MaxCircleSectors
            End If
            If oMath(avIndex).GetCircleVertices(x1, y1, r1, iCircleSectors, ax, ay, fl) Then
                ' The filled path passes the raw StrokeRGB rather than iColor; i is still 0 here,
                ' and if vertex generation fails the result stays 0.
                ImportCircleToCyrazo = ImportShapeToCyrazo(ax, ay, FillRGB, i, StrokeRGB, StrokeWidth, iStyle, 100)
            End If
        Else
            If oProp(avIndex).SVGImportConvertToShapeOn Then
                If oProp(avIndex).ArcSegmentsLength <> 0 Then
                    Circumference = 6.28318531 * r1
                    iCircleSectors = CInt(Int(Circumference / oProp(avIndex).ArcSegmentsLength))
                    If iCircleSectors < oProp(avIndex).MinCircleSectors Then iCircleSectors = oProp(avIndex).MinCircleSectors
                    If iCircleSectors > oProp(avIndex).MaxCircleSectors Then iCircleSectors = oProp(avIndex).MaxCircleSectors
                End If
                If oMath(avIndex).GetCircleVertices(x1, y1, r1, iCircleSectors, ax, ay, fl) Then
                    Dim pat As CyrazoFill_t
                    ' Vertices are available, so an outlined, pattern-flagged shape is added,
                    ' tagged as a circle.
                    pat.lFlags = oCyrazo(avIndex).CreatePatternFlags(False, False, False, False, True)
                    ImportCircleToCyrazo = oCyrazo(avIndex).Add_Shape(ax, ay, fl, pat, sProp, iColor, iWidth, iStyle, iLayer, CyrazoShapeType.Circle_s)
                Else
                    ' If vertex generation fails, the importer falls back to a native circle.
                    ImportCircleToCyrazo = oCyrazo(avIndex).Add_Circle(x1, y1, m_z, r1, iColor, iWidth, iStyle, iLayer, sProp)
                End If
            Else
                ImportCircleToCyrazo = oCyrazo(avIndex).Add_Circle(x1, y1, m_z, r1, iColor, iWidth, iStyle, iLayer, sProp)
            End If

        End If

        Call oModSxd(avIndex).MainExplodeStr()
    End Function

    Private Function ImportEllipseToCyrazo(ByVal x1 As Single, ByVal y1 As Single, ByVal r1 As Single, ByVal r2 As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short) As Integer
        Dim ax() As Single, ay() As Single, i As Integer, fl() As Single
        Dim iColor As Short, iWidth As Short, iLayer As Short
        Dim iCircleSectors As Integer, Circumference As Single

        iCircleSectors = oProp(avIndex).CircleSectors

        x1 = AVXx(x1) : y1 = AVXy(y1)

        iLayer = m_iLayer
        If m_InitUnit = "px" Then
            iWidth = CShort(StrokeWidth)
        Else
            If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001!
            iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
        End If
        If iWidth <= 0 Or iWidth > 255 Then iWidth = 1
        If StrokeRGB = -1 Then StrokeRGB = 0
        iColor = NearestPaletteIndexColor(StrokeRGB)
        ' The caller's style is discarded, and ellipses are always imported with style 0.
        iStyle = 0
        If FillRGB <> -1 Then
            If oProp(avIndex).ArcSegmentsLength <> 0 Then
                ' The length is approximated with the root-mean-square radius. For r1 = 3 and r2 =
                ' 4, sqrt(12.5) = 3.54 gives a length of about 22.2.
                Circumference = 6.28318531 * System.Math.Sqrt((r1 ^ 2 + r2 ^ 2) / 2)
                iCircleSectors = CInt(Int(Circumference / oProp(avIndex).ArcSegmentsLength))
                If iCircleSectors < oProp(avIndex).MinCircleSectors Then iCircleSectors = oProp(avIndex).MinCircleSectors
                If iCircleSectors > oProp(avIndex).MaxCircleSectors Then iCircleSectors = oProp(avIndex).MaxCircleSectors
            End If
            If oMath(avIndex).GetEllipseVertices(x1, y1, r1, r2, iCircleSectors, ax, ay, fl) Then
                ImportEllipseToCyrazo = ImportShapeToCyrazo(ax, ay, FillRGB, i, StrokeRGB, StrokeWidth, iStyle, 100)
            End If
        Else
            If oProp(avIndex).SVGImportConvertToShapeOn Then
                If oProp(avIndex).ArcSegmentsLength <> 0 Then
                    Circumference = 6.28318531 * System.Math.Sqrt((r1 ^ 2 + r2 ^ 2) / 2)
                    iCircleSectors = CInt(Int(Circumference / oProp(avIndex).ArcSegmentsLength))
                    If iCircleSectors < oProp(avIndex).MinCircleSectors Then iCircleSectors = oProp(avIndex).MinCircleSectors
                    If iCircleSectors > oProp(avIndex).MaxCircleSectors Then iCircleSectors = oProp(avIndex).MaxCircleSectors
                End If
                If oMath(avIndex).GetEllipseVertices(x1, y1, r1, r2, iCircleSectors, ax, ay, fl) Then
                    Dim pat As CyrazoFill_t
                    pat.lFlags = oCyrazo(avIndex).CreatePatternFlags(False, False, False, False, True)
                    ImportEllipseToCyrazo = oCyrazo(avIndex).Add_Shape(ax, ay, fl, pat, sProp, iColor, iWidth, iStyle, iLayer, CyrazoShapeType.Ellipse_s)
                Else
                    ImportEllipseToCyrazo = oCyrazo(avIndex).Add_Ellipse(x1, y1, m_z, r1, r2, iColor, iWidth, iStyle, iLayer, sProp)
                End If
            Else
                ImportEllipseToCyrazo = oCyrazo(avIndex).Add_Ellipse(x1, y1, m_z, r1, r2, iColor, iWidth, iStyle, iLayer, sProp)
            End If

        End If
        Call oModSxd(avIndex).MainExplodeStr()
    End Function

    Private Function ImportRectToCyrazo(ByVal x1 As Single, ByVal y1 As Single, ByVal Width1 As Single, ByVal Height1 As Single, ByVal r1 As Single, ByVal r2 As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal iStyle As Short) As Integer
        Dim ax() As Single, ay() As Single, az() As Single, i As Integer, j As Integer, n As Integer
        Dim ax1() As Single, ay1() As Single, az1() As Single
        Dim cx As Single, cy As Single, rx As Single, ry As Single
        Dim cx1 As Single, cy1 As Single

        ' Corner radii are scaled to two thirds. A single given radius is copied to the other
        ' axis, and with neither set a plain box is built.
        rx = 2 * r1 / 3 : ry = 2 * r2 / 3
        If rx <> 0 And ry = 0 Then ry = rx
        If ry <> 0 And rx = 0 Then rx = ry
        If rx <> 0 And ry <> 0 Then
            ' The outline fills indices 1..77, and index 0 is left unused. The counts are 19 + 1 +
            ' 19 + 1 + 18 + 1 + 17 points, plus the closing point.
            ReDim ax(77), ay(77), az(77)
            ' The 72-sector ellipse is centred at the first corner, (x1+rx, y1+ry). Its quarters
            ' are then copied as they are or shifted to the other corners.
            cx = x1 + rx : cy = y1 + ry : cx1 = rx : cy1 = ry

            i = 0
            ' Each loop below copies about a quarter of the 72 vertices, and the single point
            ' between two loops repeats a shared endpoint at the next offset so the straight edge
            ' is kept.
            If oMath(avIndex).GetEllipseVertices(cx, cy, cx1, cy1, 6 * 12, ax1, ay1, az1) Then
                For j = 36 To 54
                    i = i + 1 : ax(i) = ax1(j) : ay(i) = ay1(j)
                Next j
                i = i + 1
                ' Shifting by Width1 - 2*rx moves the arc centre from x1+rx to x1+Width1-rx. For
                ' example, with x1 = 0, Width1 = 30 and rx = 10, the centre moves from 10 to 20.
                ax(i) = ax1(54) + Width1 - 2 * rx : ay(i) = ay1(54)
                For j = 55 To 73
                    i = i + 1
                    ax(i) = ax1(j) + Width1 - 2 * rx : ay(i) = ay1(j)
                Next j
                i = i + 1
                ax(i) = ax1(73) + Width1 - 2 * rx : ay(i) = ay1(73) + Height1 - 2 * ry
                For j = 1 To 18
                    i = i + 1
                    ax(i) = ax1(j) + Width1 - 2 * rx : ay(i) = ay1(j) + Height1 - 2 * ry
                Next j
                i = i + 1
                ax(i) = x1 + rx : ay(i) = ay1(18) + Height1 - 2 * ry
                For j = 19 To 35
                    i = i + 1
                    ax(i) = ax1(j) : ay(i) = ay1(j) + Height1 - 2 * ry
                Next j

                i = i + 1
                ' The first arc point is repeated to close the outline.
                ax(i) = ax1(36) : ay(i) = ay1(36)

                ' The mapping is applied only after the outline is built from unmapped ellipse
                ' points, and it starts at 1 to match the unused index 0.
                For j = 1 To LibGen.UboundSngX(ax)
                    ax(j) = AVXx(ax(j)) : ay(j) = AVXy(ay(j))
                Next j
                ImportRectToCyrazo = ImportShapeToCyrazo(ax, ay, FillRGB, n, StrokeRGB, StrokeWidth, iStyle, 100)
                Call oModSxd(avIndex).MainExplodeStr()
            Else
                ' If the rounded-corner vertices cannot be made, the rectangle falls back to
                ' square corners.
                If Not oMath(avIndex).GetBoxVertices(x1, y1, Width1, Height1, ax, ay, az) Then Exit Function
                For j = 1 To LibGen.UboundSngX(ax)
                    ax(j) = AVXx(ax(j)) : ay(j) = AVXy(ay(j))
                Next j
                ImportRectToCyrazo = ImportShapeToCyrazo(ax, ay, FillRGB, n, StrokeRGB, StrokeWidth, iStyle, 100)
                Call oModSxd(avIndex).MainExplodeStr()
            End If
        Else
            If Not oMath(avIndex).GetBoxVertices(x1, y1, Width1, Height1, ax, ay, az) Then Exit Function
            For j = 1 To LibGen.UboundSngX(ax)
                ax(j) = AVXx(ax(j)) : ay(j) = AVXy(ay(j))
            Next j
            ImportRectToCyrazo = ImportShapeToCyrazo(ax, ay, FillRGB, n, StrokeRGB, StrokeWidth, iStyle, 100)
            Call oModSxd(avIndex).MainExplodeStr()
        End If
    End Function

    Private Function AVXy(ByRef Y As Single) As Single
        ' The y axis is flipped unless the drawing's origin is at the top left; x is never
        ' changed.
        If Not OriginTopLeft Then
            AVXy = -Y
        Else
            AVXy = Y
        End If
    End Function
    Private Function AVXx(ByRef X As Single) As Single
        AVXx = X
    End Function

    Private Function AVXDistX(ByRef X As Single) As Single
        ' Because AVXx is the identity, this evaluates to |X|; for example, -4 gives 4.
        AVXDistX = Math.Sign(X) * (AVXx(X) - AVXx(0))
    End Function
    Private Function AVXDistY(ByRef Y As Single) As Single
        If Not OriginTopLeft Then
            AVXDistY = Math.Sign(Y) * (AVXy(Y) - AVXy(0))
        Else
            AVXDistY = Math.Sign(Y) * (AVXy(0) - AVXy(Y))
        End If
    End Function

    ''' <summary>
    ''' The SVG point size is scaled by the inverse of the pixels-per-unit factor.
    ''' </summary>
    Private Function pFontSize(ByRef pFontSizePt As Single) As Single
        '                   file coordinates conversion factors
        Dim cx As Single, cy As Single
        ' The result is 0 when either viewBox dimension is 0.
        If m_ViewBoxWidth = 0 Or m_ViewBoxHeight = 0 Then Exit Function
        ' 567 twips make one centimetre, so cx is the number of screen pixels per viewBox unit.
        ' For example, 10 cm / 378 * 567 / 15 gives 1.0.
        cx = m_WidthCM / m_ViewBoxWidth * 567 / VB6.TwipsPerPixelX
        cy = m_HeightCM / m_ViewBoxHeight * 567 / VB6.TwipsPerPixelY
        ' The factor 2 / sqrt(cx² + cy²) equals about 1.414 when cx = cy = 1, so 10 pt becomes
        ' about 14.1.
        pFontSize = 2 * pFontSizePt / Math.Sqrt(cx ^ 2 + cy ^ 2)
    End Function


    Private Function sUnicodeText(ByVal sText As String) As String
        Dim s As String, sb() As Byte, i As Integer, j As Short, sHex As String
        If Len(sText) = 0 Then Exit Function
        ' Unicode text is rewritten so that every UTF-16 unit becomes a hex character entity.
        ' Other text only has its ampersands escaped.
        If IsUnicode(sText) Then
            ReDim sb((Len(sText) * 2) - 1)
            Call CopyMemory2(VarPtr(sb, 0), StrPtr(sText), Len(sText) * 2)
            s = Space(Len(sText) * 8)
            For i = 1 To Len(sText)
                j = 4
                ' The code unit is rebuilt from its little-endian byte pair, low byte first.
                sHex = Conversion.Hex(sb(i * 2 - 2) + sb(i * 2 - 1) * 256)
                ' Each entity uses a fixed 8-character slot: three for "&#x", four for the digits
                ' LeftDigit is given (j = 4), and one for ";".
                Mid$(s, (i - 1) * 8 + 1, 8) = "&#x" & LeftDigit(j, sHex) & ";"
            Next i
            sUnicodeText = s
        Else
            Call Replacement(sText, "&", "&#38;")
            sUnicodeText = sText
        End If
    End Function
    ''' <summary>
    ''' Text units in the range 0x0300..0x03CF are rewritten in place as single-byte codes, and
    ''' lCharSet reports GREEK_CHARSET when any were changed. Otherwise lCharSet keeps the caller's
    ''' value.
    ''' </summary>
    Private Function UnicodeToASC(ByVal sText As String, ByRef lCharSet As Integer) As String
        '    sText -- is assumed to be Regional Settings compatible ASCII text
        Dim sb() As Byte, i As Integer, lFontCharSet As Integer
        Dim s As String
        If Len(sText) = 0 Then Exit Function
        ReDim sb((Len(sText) * 2) - 1)
        Call CopyMemory2(VarPtr(sb, 0), StrPtr(sText), Len(sText) * 2)
        lFontCharSet = oProp(avIndex).FontCharset
        '        If we can lose some characters and
        '        data in format is Unicode
        For i = 1 To Len(sText)
            ' The rewrite is skipped when the configured font charset is already Greek. The limit
            ' of 207 keeps low byte + 48 within 255.
            If sb(i * 2 - 1) = 3 And sb(i * 2 - 2) <= 207 And lFontCharSet <> m_CharSets.GREEK_CHARSET Then
                '            It will be the only case
                lCharSet = m_CharSets.GREEK_CHARSET
                sb(i * 2 - 1) = 0
                ' For example, unit 0x03B1 becomes 0x00E1 (0xB1 + 48).
                sb(i * 2 - 2) = sb(i * 2 - 2) + 48
            End If
        Next i
        ' The modified bytes are copied back over sText, which is then returned.
        Call CopyMemory2(StrPtr(sText), VarPtr(sb, 0), Len(sText) * 2)
        UnicodeToASC = sText
    End Function
End Class

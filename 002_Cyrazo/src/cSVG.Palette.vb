' Helpers for importing SVG files into drawing objects: a fixed table of named colours,
' conversions of numbers, coordinates, dash patterns and font sizes into the units the importer
' uses, and the import entry point itself. ImportSVGFile loads the XML and reads the root element.
' From it, it sets the size, viewBox, default stroke width and the m_Dx/m_Dy offsets. It then
' passes the root's children to ScanSVGDocument and moves every newly created handle to the
' requested X/Y. SVGx, SVGy, LineStyle and pFontSizePt read those fields, so their results depend
' on ImportSVGFile having set them first. GetFontNumber maps a comma-separated family list to a
' slot in the font table, appending an installed family when none matches.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cSVG

    ''' <summary>
    ''' Fills RGBColors with 147 named colours in alphabetical order at indices 1..147 and returns
    ''' 147. Index 0 is allocated by the ReDim but never assigned. Each value is a packed RGB
    ''' integer with red in the low byte, so RGB(240, 248, 255) gives 240 + 248*256 + 255*65536 =
    ''' 16775408. Several names share one value (Aqua/Cyan, Fuchsia/Magenta, each Gray/Grey pair),
    ''' so a search by value finds the earlier index.
    ''' </summary>
    Public Function GetPalette(ByRef RGBColors() As Integer) As Integer

        Dim ColNum As Integer
        Dim ColCount As Integer

        ' ColNum is both the upper bound of the array and the return value, so it must match the
        ' number of entries below; one more entry than the bound raises an index error.
        ColNum = 147
        ReDim RGBColors(ColNum)
        ' The counter is bumped before each store, so the first colour lands at index 1 and the
        ' last at index ColNum.
        ColCount = 0
        'Alice Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(240, 248, 255)

        'Antique White
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(250, 235, 215)

        'Aqua
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 255, 255)

        'Aquamarine
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(127, 255, 212)

        'Azure
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(240, 255, 255)

        'Beige
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(245, 245, 220)

        'Bisque
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 228, 196)

        'Black
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 0, 0)

        'Blanched Almond
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 235, 205)

        'Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 0, 255)

        'Blue Violet
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(138, 43, 226)

        'Brown
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(165, 42, 42)

        'Burlywood
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(222, 184, 135)

        'Cadet Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(95, 158, 160)

        'Chartreuse
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(127, 255, 0)

        'Chocolate
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(210, 105, 30)

        'Coral
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 127, 80)

        'Cornflower Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(100, 149, 237)

        'Cornsilk
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 248, 220)

        'Crimson
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(220, 20, 60)

        'Cyan
        ColCount = ColCount + 1
        ' Same value as Aqua at index 3; Cyan sits at index 21.
        RGBColors(ColCount) = RGB(0, 255, 255)

        'Dark Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 0, 139)

        'Dark Cyan
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 139, 139)

        'Dark Goldenrod
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(184, 134, 11)

        'Dark Gray
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(169, 169, 169)

        'Dark Green
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 100, 0)

        'Dark Grey
        ColCount = ColCount + 1
        ' Same value as Dark Gray just above; the spelling variants each get their own index.
        RGBColors(ColCount) = RGB(169, 169, 169)

        'Dark Khaki
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(189, 183, 107)

        'Dark Magenta
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(139, 0, 139)

        'Dark Olive Green
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(85, 107, 47)

        'Dark Orange
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 140, 0)

        'Dark Orchid
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(153, 50, 204)

        'Dark Red
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(139, 0, 0)

        'Dark Salmon
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(233, 150, 122)

        'Dark Sea Green
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(143, 188, 143)

        'Dark Slate Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(72, 61, 139)

        'Dark Slate Gray
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(47, 79, 79)

        'Dark Slate Grey
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(47, 79, 79)

        'Dark Turquoise
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 206, 209)

        'Dark Violet
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(148, 0, 211)

        'Deep Pink
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 20, 147)

        'Deep Sky Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 191, 255)

        'Dim Gray
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(105, 105, 105)

        'Dim Grey
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(105, 105, 105)

        'Dodger Blue
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(30, 144, 255)

        'Firebrick
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(178, 34, 34)

        'Floral White
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 250, 240)

        'Forest Green
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(34, 139, 34)

        'Fuchsia
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 0, 255)

        'Gainsboro
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(220, 220, 220)

        'Ghost White
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(248, 248, 255)

        'Gold
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 215, 0)

        'Goldenrod
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(218, 165, 32)

        'Gray
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(128, 128, 128)

        'Grey
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(128, 128, 128)

        'Green
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 128, 0)

        'Green Yellow
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(173, 255, 47)

        'Honeydew
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(240, 255, 240)

        'Hot Pink
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 105, 180)

        'Indian Red
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(205, 92, 92)

        'Indigo 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(75, 0, 130)

        'Ivory 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 255, 240)

        'Khaki 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(240, 230, 140)

        'Lavender 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(230, 230, 250)

        'Lavender Blush 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 240, 245)

        'Lawn Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(124, 252, 0)

        'Lemon Chiffon 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 250, 205)

        'Light Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(173, 216, 230)

        'Light Coral 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(240, 128, 128)

        'Light Cyan 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(224, 255, 255)

        'Light Goldenrod Yellow 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(250, 250, 210)

        'Light Gray 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(211, 211, 211)

        'Light Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(144, 238, 144)

        'Light Grey 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(211, 211, 211)

        'Light Pink 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 182, 193)

        'Light Salmon 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 160, 122)

        'Light Sea Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(32, 178, 170)

        'Light Sky Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(135, 206, 250)

        'Light Slate Gray 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(119, 136, 153)

        'Light Slate Grey 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(119, 136, 153)

        'Light Steel Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(176, 196, 222)

        'Light Yellow 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 255, 224)

        'Lime 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 255, 0)

        'Lime Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(50, 205, 50)

        'Linen 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(250, 240, 230)

        'Magenta 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 0, 255)

        'Maroon 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(128, 0, 0)

        'Medium Aquamarine 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(102, 205, 170)

        'Medium Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 0, 205)

        'Medium Orchid 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(186, 85, 211)

        'Medium Purple 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(147, 112, 219)

        'Medium Sea Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(60, 179, 113)

        'Medium Slate Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(123, 104, 238)

        'Medium Spring Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 250, 154)

        'Medium Turquoise 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(72, 209, 204)

        'Medium Violet Red 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(199, 21, 133)

        'Midnight Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(25, 25, 112)

        'Mint Cream 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(245, 255, 250)

        'Misty Rose 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 228, 225)

        'Moccasin 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 228, 181)

        'Navajo White 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 222, 173)

        'Navy 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 0, 128)

        'Old Lace 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(253, 245, 230)

        'Olive 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(128, 128, 0)

        'Olive Drab 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(107, 142, 35)

        'Orange 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 165, 0)

        'Orange Red 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 69, 0)

        'Orchid 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(218, 112, 214)

        'Pale Goldenrod 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(238, 232, 170)

        'Pale Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(152, 251, 152)

        'Pale Turquoise 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(175, 238, 238)

        'Pale Violet Red 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(219, 112, 147)

        'Papaya Whip 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 239, 213)

        'Peach Puff 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 218, 185)

        'Peru 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(205, 133, 63)

        'Pink 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 192, 203)

        'Plum 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(221, 160, 221)

        'Powder Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(176, 224, 230)

        'Purple 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(128, 0, 128)

        'Red 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 0, 0)

        'Rosy Brown 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(188, 143, 143)

        'Royal Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(65, 105, 225)

        'Saddle Brown 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(139, 69, 19)

        'Salmon 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(250, 128, 114)

        'Sandy Brown 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(244, 164, 96)

        'Sea Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(46, 139, 87)

        'Seashell 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 245, 238)

        'Sienna 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(160, 82, 45)

        'Silver 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(192, 192, 192)

        'Sky Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(135, 206, 235)

        'Slate Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(106, 90, 205)

        'Slate Gray 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(112, 128, 144)

        'Slate Grey 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(112, 128, 144)

        'Snow 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 250, 250)

        'Spring Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 255, 127)

        'Steel Blue 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(70, 130, 180)

        'Tan 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(210, 180, 140)

        'Teal 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(0, 128, 128)

        'Thistle 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(216, 191, 216)

        'Tomato 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 99, 71)

        'Turquoise 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(64, 224, 208)

        'Violet 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(238, 130, 238)

        'Wheat 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(245, 222, 179)

        'White 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 255, 255)

        'White Smoke 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(245, 245, 245)

        'Yellow 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(255, 255, 0)

        'Yellow Green 
        ColCount = ColCount + 1
        RGBColors(ColCount) = RGB(154, 205, 50)

        ' Because index 0 is unused, the highest filled index equals the colour count.
        GetPalette = ColNum

    End Function
    ''' <summary>
    ''' Builds a stroke-dasharray attribute for a line-style number. It returns Nothing when the
    ''' style yields no dash tokens, which callers can treat as a solid line. Dash entries of 0
    ''' become the current line weight. For example, a style text "Dash, 5,-2, 0,-2" with weight
    ''' 0.28 becomes the attribute stroke-dasharray="5,2,.28,2".
    ''' </summary>
    Private Function LineStyle(ByRef iLineStyle As Short, ByRef iStrokeWidth As Short) As String
        Dim SvgStyle As String
        Dim LineType As String
        Dim iLineWeight As Single
        Dim sCustStyle As String
        Dim aStr() As String
        Dim iCountToken As Short
        Dim i As Integer

        ' A stroke width of 0 means "use the document default"; any other value scales that
        ' default, so 2 gives twice m_DefStrokeWidth.
        If iStrokeWidth = 0 Then
            iLineWeight = Me.m_DefStrokeWidth
        Else
            iLineWeight = iStrokeWidth * Me.m_DefStrokeWidth
        End If
        iLineWeight = Math.Round(iLineWeight, 2)

        ' Only the text after the first comma is treated as the dash list; if there is no comma,
        ' InStr returns 0 and Mid keeps the whole string.
        LineType = oProp(Me.avIndex).GetLineStyle(iLineStyle)
        sCustStyle = Mid(LineType, InStr(LineType, ",") + 1)
        ' Minus signs and spaces are stripped, so gap lengths written as negatives become positive
        ' dasharray numbers.
        sCustStyle = Replace(sCustStyle, "-", vbNullString)
        sCustStyle = Replace(sCustStyle, " ", vbNullString)

        aStr = Split(sCustStyle, ",")
        iCountToken = aLen(aStr, -1)

        sCustStyle = vbNullString
        For i = 0 To iCountToken - 1
            ' A zero-length dash is replaced by the weight. Str always uses a period and prints a
            ' leading space and no leading zero, for example " .28", so Trim leaves ".28".
            If aStr(i) = "0" Then aStr(i) = Trim(Str(iLineWeight))
            sCustStyle = sCustStyle & aStr(i) & ","
        Next i

        ' Drops the trailing comma left by the loop.
        If sCustStyle <> vbNullString Then sCustStyle = Left(sCustStyle, (Len(sCustStyle) - 1))

        If sCustStyle <> vbNullString Then
            SvgStyle = " stroke-dasharray=" + frIn(sCustStyle)
        End If
        LineStyle = SvgStyle
    End Function
    ''' <summary>
    ''' Wraps the text in double quotes for use as an XML-style attribute value; embedded quotes are
    ''' not escaped.
    ''' </summary>
    Private Function frIn(ByRef sTmp As String) As String
        frIn = Chr(34) & sTmp & Chr(34)
    End Function
    ''' <summary>
    ''' Formats a number with at most five decimals and no trailing decimal point. For example,
    ''' 12.3456789 becomes "12.34568", 3 becomes "3" and 0 becomes "0".
    ''' </summary>
    Private Function fStr(ByRef v As Object) As String
        Dim sTmp As String
        ' The "##.#####" pattern prints no digit before the point for values below 1, so 0.5 comes
        ' out as ".5" and 0 as "."; the lines below repair these cases.
        sTmp = Trim(VB6.Format(v, "##.#####"))
        ' The checks that follow look only for ".", so a decimal comma from the current culture is
        ' switched to a period first.
        LibGen.Replacement(sTmp, ",", ".")
        If sTmp = "." Then sTmp = "0"
        If Mid(sTmp, 1, 1) = " " Then sTmp = Mid(sTmp, 2, Len(sTmp) - 1)
        ' A bare fraction such as ".5" gets its leading zero, giving "0.5"; the next line does the
        ' same for "-.5", giving "-0.5".
        If (Len(sTmp) > 1) AndAlso (Mid(sTmp, 1, 1) = ".") Then sTmp = "0" & sTmp
        If (Len(sTmp) > 2) AndAlso (Mid(sTmp, 1, 2) = "-.") Then sTmp = "-0." & Mid(sTmp, 3, Len(sTmp) - 2)
        If (Len(sTmp) > 1) Then
            ' Whole numbers come out as "3." and lose the dangling point here.
            If (Right(sTmp, 1) = ".") Then sTmp = Mid(sTmp, 1, (Len(sTmp) - 1))
        End If
        fStr = sTmp
    End Function

    ''' <summary>
    ''' Converts a font size in viewBox units to an integer size, scaled by the diagonal of the
    ''' pixels-per-unit factors and halved. If either viewBox dimension is 0 the body is skipped and
    ''' the result is 0.
    ''' </summary>
    Private Function pFontSizePt(ByRef FontSizem As Single) As Integer
        Dim scx, scy As Single
        If Not (Me.m_ViewBoxWidth = 0 Or Me.m_ViewBoxHeight = 0) Then
            ' cm per viewBox unit times 567 twips per cm, divided by twips per pixel, gives pixels
            ' per unit. With WidthCM 20, ViewBoxWidth 200 and 15 twips per pixel this is
            ' 0.1*567/15 = 3.78.
            scx = Me.m_WidthCM / Me.m_ViewBoxWidth * 567 / VB6.TwipsPerPixelX()
            scy = Me.m_HeightCM / Me.m_ViewBoxHeight * 567 / VB6.TwipsPerPixelY()
            ' With 3.78 on both axes and size 10, this gives sqrt(2*3.78^2)*10/2 = 26.73, which
            ' Int truncates to 26.
            pFontSizePt = Int(CSng(Math.Sqrt(scx ^ 2 + scy ^ 2) * FontSizem / 2))
        End If
    End Function

    ''' <summary>
    ''' Maps an SVG y into drawing space. When OriginTopLeft is off, the axis is flipped by
    ''' negation; the relative form also subtracts ymin+height, so Y=30 with ymin 0 and height 100
    ''' gives -130. Otherwise the value is shifted by m_Dy.
    ''' </summary>
    Private Function SVGy(ByRef Y As Single, Optional ByVal useRelativePosition As Boolean = False) As Single
        If Not OriginTopLeft Then
            If useRelativePosition Then
                SVGy = -Y - (m_ViewBoxYmin + m_ViewBoxHeight)
            Else
                SVGy = -Y
            End If
        Else
            SVGy = Y + Me.m_Dy
        End If
    End Function
    ''' <summary>
    ''' Shifts x by m_Dx in both origin modes. m_Dx is 0 unless ImportSVGFile has set it or it was
    ''' set earlier.
    ''' </summary>
    Private Function SVGx(ByRef X As Single) As Single
        SVGx = X + Me.m_Dx
    End Function
    ''' <summary>
    ''' Returns True after a scan has run, and False only when the document has no root element. X
    ''' and Y are the target position for the imported objects, z is stored for later use, and
    ''' sProperties is copied into sProp.
    ''' </summary>
    Public Function ImportSVGFile(ByVal sFile As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef sProperties() As String) As Boolean
        '-----------------------------------------------------------------------------
        ' import a svg file
        ' returns true if succesful
        '-----------------------------------------------------------------------------
        On Error GoTo ImportSVGFile_Err


        Dim i As Integer
        Dim j As Integer
        Dim l2Ucs(3, 3) As Single
        Dim aHandles() As Integer
        Dim iBeforeImport As Integer
        Dim iAfterImport As Integer
        Dim sExplodeStr As String
        Dim MoveParam As CyrazoMove_t
        Dim Dist_X As Single, Dist_Y As Single
        Dim aToken() As String

        Dim sTmp As String

        ' Class-level pattern arrays are reset before each import, so definitions from an earlier
        ' file are not reused.
        ReDim sDefsIds(0)
        ReDim sPatterns(0)
        ' Pattern definitions are collected from the file path before the file is loaded as XML.
        lMaxPatterns = modSVG.ScanSVGforDefPatterns((sFile), sDefsIds, sPatterns)

        Me.m_xmlDoc = New System.Xml.XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities referenced by the file.
        Me.m_xmlDoc.XmlResolver = Nothing

        'temp path
        m_SvgPath = sTrimFPath(sFile)

        ' Runs on the file before Load, so Load sees the file as this call leaves it.
        modSVG.pRemoveDoctype(sFile)

        Me.m_xmlDoc.Load(sFile)
        ' A failed Load jumps to the handler and resumes here with no root element, so the
        ' function exits still returning False.
        If Me.m_xmlDoc.DocumentElement Is Nothing Then
            Me.m_xmlDoc = Nothing
            Exit Function
        End If
        'Collect infos from SVG DocumentElement
        Me.m_DefUnit = "px"
        ' Only whether these values are zero matters for the viewBox logic below; both come from
        ' the raw width and height attributes.
        Me.m_WidthCM = SVGValX(Me.m_xmlDoc.DocumentElement.GetAttribute("width"))
        Me.m_HeightCM = SVGValY(Me.m_xmlDoc.DocumentElement.GetAttribute("height"))

        sTmp = Trim(Me.m_xmlDoc.DocumentElement.GetAttribute("width"))
        If IsNumeric(sTmp) Then
            'if no unit, it is the defaultunit
            Me.m_InitUnit = Me.m_DefUnit
        Else
            ' A unit suffix is taken as the last two characters, for example "210mm" gives "mm".
            Me.m_InitUnit = Right(sTmp, 2)
        End If
        Dim sTmp2 As String
        'store initial viewbox for boundary and consistency check
        sTmp2 = Trim(Me.m_xmlDoc.DocumentElement.GetAttribute("viewBox"))

        If Len(sTmp2) = 0 Then
            Me.fNoViewBox = True
        Else
            Me.fNoViewBox = False
        End If

        ' The default unit stays "px" only when width and height are plain numbers and the root
        ' has no viewBox; in every other case it is cleared.
        If IsNumeric(Me.m_xmlDoc.DocumentElement.GetAttribute("width")) And _
            IsNumeric(Me.m_xmlDoc.DocumentElement.GetAttribute("height")) Then
            If sTmp2 = vbNullString Then
                Me.m_DefUnit = "px"
            Else
                Me.m_DefUnit = vbNullString
            End If
        Else
            Me.m_DefUnit = vbNullString
        End If

        ' Reads only the first child of the root; a leading style element supplies the general
        ' style text.
        If UCase(Me.m_xmlDoc.DocumentElement.ChildNodes.Item(0).Name) = "STYLE" Then
            Me.m_sGenStyle = Me.m_xmlDoc.DocumentElement.ChildNodes.Item(0).InnerText
        End If

        If sTmp2 = vbNullString Then
            ' Falls back to the first child's viewBox. If that attribute is missing, the failing
            ' assignment is skipped by the handler and sTmp2 stays empty.
            sTmp2 = Me.m_xmlDoc.DocumentElement.ChildNodes.Item(0).Attributes("viewBox").Value
        End If

        'define width,height,viewbox x/ymin, with/height, default size==0.2822222
        '---------------------------------------------------------------------------------------
        If (Me.m_WidthCM <> 0 And Me.m_HeightCM <> 0) And sTmp2 = vbNullString Then
            ' Builds a viewBox from the size, so width="300" height="200" gives "0 0 300 200"; a
            ' unit such as "210mm" passes through and is reduced to 210 by Val below.
            sTmp2 = "0 0 " & Me.m_xmlDoc.DocumentElement.GetAttribute("width") & " " & Me.m_xmlDoc.DocumentElement.GetAttribute("height")
        End If
        ' A viewBox without a usable size gets a fixed 20 by 20 size, so later divisions by the
        ' size diagonal are not by zero.
        If Me.m_WidthCM = 0 And Me.m_HeightCM = 0 And sTmp2 <> vbNullString Then
            Me.m_WidthCM = 20
            Me.m_HeightCM = 20
            'keep it simple, autosize box 20x20 cm
            'you would get a infinitive font size by devision at 0
        End If
        If Me.m_WidthCM <> 0 And Me.m_HeightCM <> 0 Then
            ' Commas and doubled spaces become single spaces so that "0,0,300,200" tokenises like
            ' "0 0 300 200".
            LibGen.Replacement(sTmp2, "  ", " ")
            LibGen.Replacement(sTmp2, ",", " ")
            If LibGen.GetToken(sTmp2, aToken, " ") = 4 Then
                ' The token array is read from index 1, so the four viewBox numbers are aToken(1)
                ' to aToken(4).
                Me.m_ViewBoxXmin = Val(aToken(1))
                Me.m_ViewBoxYmin = Val(aToken(2))
                Me.m_ViewBoxWidth = Val(aToken(3))
                Me.m_ViewBoxHeight = Val(aToken(4))

                'define the default line/def pattern stroke-width and font-size
                Dim dVBdiag As Single
                Dim dBBdiag As Single
                dVBdiag = Math.Sqrt(Me.m_ViewBoxWidth ^ 2 + Me.m_ViewBoxHeight ^ 2)
                dBBdiag = Math.Sqrt(Me.m_WidthCM ^ 2 + Me.m_HeightCM ^ 2)
                If dBBdiag <> 0 Then
                    ' The default stroke is one tenth of the viewBox-to-size diagonal ratio, times
                    ' C_PixelToMM. A 300x400 viewBox (diagonal 500) at size 15x20 (diagonal 25)
                    ' gives 500/25/10 = 2 times C_PixelToMM.
                    Me.m_DefStrokeWidth = (dVBdiag / dBBdiag / 10) * Me.C_PixelToMM
                Else
                    Me.m_DefStrokeWidth = 0.0282222222222
                End If
            Else
                ' With no four-number viewBox, a fixed default stroke is used and the viewBox is
                ' derived from the size, 10*size/C_PixelToMM on each axis, starting at 0,0.
                Me.m_DefStrokeWidth = 0.0282222222222
                Me.m_ViewBoxXmin = 0
                Me.m_ViewBoxYmin = 0
                Me.m_ViewBoxWidth = 10 * Me.m_WidthCM / Me.C_PixelToMM
                Me.m_ViewBoxHeight = 10 * Me.m_HeightCM / Me.C_PixelToMM
            End If
        End If

        'draw at defined origin instead of svg 0/0, be coordinate independent
        If Not Me.m_IgnoreViewbox Then
            ' These offsets are what SVGx and SVGy add; with m_IgnoreViewbox set they keep
            ' whatever values they already had.
            Me.m_Dx = Me.m_ViewBoxWidth
            Me.m_Dy = Me.m_ViewBoxHeight
        End If

        Me.m_z = z

        ' The properties are copied, so later changes to the caller's array do not reach sProp.
        Me.sProp = VB6.CopyArray(sProperties)

        'define the cooridnate system transformation
        oMath(avIndex).MATidn(l2Ucs)
        '------------------------------------------------------
        '1. First define available cyrazo object handles
        '2. Scan the SVG document
        '3. Cyrazo object handles used by scan
        '4. Move drawing to the defined x/y location
        '------------------------------------------------------

        'get the number of objects before the import
        iBeforeImport = oHandle(avIndex).Handle()

        'scan items in m_xmlDoc.DocumentElement.ChildNodes
        Me.ScanSVGDocument(Me.m_xmlDoc.DocumentElement.ChildNodes, i, j, Dist_X, Dist_Y, l2Ucs)

        'get the number of after the import
        iAfterImport = oHandle(avIndex).Handle()

        'if something done
        If iBeforeImport < iAfterImport Then
            ' The handle counter is read before and after the scan, so every number between them
            ' is an object created by this import. With 10 before and 13 after, aHandles(1..3)
            ' holds 11, 12 and 13, and index 0 is unused.
            ReDim aHandles((iAfterImport - iBeforeImport))
            For i = (iBeforeImport + 1) To iAfterImport
                aHandles(i - iBeforeImport) = i
            Next i

            ' The explode string is saved before MoveItems and written back afterwards, so it ends
            ' the import with the value it had before the move.
            sExplodeStr = oModSxd(avIndex).GetExplodeStr()

            MoveParam.xDist = X
            If Not OriginTopLeft Then
                MoveParam.yDist = Y
            Else
                MoveParam.yDist = Y
            End If
            oCyrazo(avIndex).MoveItems(aHandles, MoveParam)

            oModSxd(avIndex).SetExplodeStr(sExplodeStr)

        End If

        'everything runs ok...
        ImportSVGFile = True
        ' The document is released only on this path; an early exit also clears it, at the root
        ' check.
        Me.m_xmlDoc = Nothing
        Exit Function

' Any failing statement is written to the console and skipped, and execution resumes at the next
' one. Later steps then run on whatever state remains, and the function still reaches True
' unless the document failed to load.
ImportSVGFile_Err:
        Console.WriteLine(Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the 1-based slot in the font table for the first matching name in a comma-separated
    ''' family list. It returns 0 when the list is empty, when nothing matches and no slot is added,
    ''' or when the table already holds 247 or more fonts.
    ''' </summary>
    Public Function GetFontNumber(ByRef sTmp As String) As Short
        Dim i As Integer, j As Integer, num As Integer, iPos As Integer
        Dim NumFonts As Integer
        Dim NewFnt As String
        Dim sFont() As String
        Dim aintWeight() As Integer
        Dim cFont() As String
        ' Split sTmp by commas to get a token array

        On Error GoTo GetFontNumber_err

        ' cFont is read from index 1, so num is the number of requested names.
        num = LibGen.GetToken(sTmp, cFont, ",")

        'check if get token is emty
        If num = 0 Then Exit Function

        NumFonts = oProp(Me.avIndex).GetFonts(sFont, aintWeight)
        ' The font table is the outer loop, so the lowest table slot wins, not the first name in
        ' the list. If the table has Arial at 2 and Verdana at 5, "Verdana, Arial" returns 2.
        For i = 1 To NumFonts
            For j = 1 To num
                NewFnt = Trim(UCase(sFont(i)))
                ' An empty table entry is compared as the current FontName, so a request for that
                ' font matches the first blank slot.
                If NewFnt = vbNullString Then NewFnt = Trim(UCase(oProp(Me.avIndex).FontName))
                If Trim(UCase(cFont(j))) = NewFnt Then
                    GetFontNumber = i
                    Exit Function
                End If
            Next j
        Next i
        ' Only the first requested name is looked up among installed families. A match is appended
        ' as slot NumFonts+1 with weight -1, and the whole table is written back through SetFonts
        ' before the new slot is returned.
        If NumFonts < 247 Then
            For iPos = 0 To FontFamily.Families.Length - 1
                If UCase(Trim(cFont(1))) = UCase(Trim(FontFamily.Families(iPos).Name)) Then
                    ReDim Preserve sFont(NumFonts + 1)
                    ReDim Preserve aintWeight(NumFonts + 1)
                    sFont(NumFonts + 1) = FontFamily.Families(iPos).Name
                    aintWeight(NumFonts + 1) = -1
                    oProp(Me.avIndex).SetFonts(sFont, aintWeight)
                    GetFontNumber = CShort(NumFonts + 1)
                    Exit Function
                End If
            Next
        End If
        Exit Function

GetFontNumber_err:
        ' Any error is skipped and the loops continue, so a failure ends as a return of 0 unless a
        ' match is found afterwards.
        Resume Next
    End Function

End Class

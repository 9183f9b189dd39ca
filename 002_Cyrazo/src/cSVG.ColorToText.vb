' Converts a packed integer colour into the text an SVG paint attribute accepts. The single
' function compares the input against the RGB() value of a long list of SVG colour keywords in one
' Select Case, so the lookup needs no table and keeps no state between calls. A value of -1
' becomes "none". Any other unmatched value is split into bytes by LibMath.LongToBytes and written
' as rgb(r,g,b) in decimal. Because RGB() builds every case value, a caller must pack the input in
' the same byte order, red lowest, for a keyword to match.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Friend Class cSVG

    ''' <summary>
    ''' Turns a colour packed the way RGB() packs it into SVG colour text: a colour keyword where
    ''' one exists, "none" for -1, otherwise rgb(r,g,b). The result is never empty, because every
    ''' branch sets s.
    ''' </summary>
    Function sSVGColor(ByVal lRGBColor As Integer) As String
        ' Holds the result text. It is assigned in every branch of the Select Case, so the final
        ' assignment always returns a set string.
        Dim s As String
        ' The three colour bytes are filled only on the Case Else path. Being Byte, each is
        ' limited to 0 through 255, so every component in the rgb() text has one to three digits,
        ' at most "rgb(255,255,255)".
        Dim bBlue As Byte
        Dim bGreen As Byte
        Dim bRed As Byte
        ' Receives the fourth output of LongToBytes. It is never read afterwards, so whatever
        ' lands there does not appear in the text.
        Dim byNone As Byte

        ' Cases are tried top to bottom and the first match wins. Several names share one value
        ' (aqua and cyan, fuchsia and magenta, and each gray/grey pair), so the earlier entry is
        ' the name produced. Reordering these entries changes the output text.
        Select Case lRGBColor
            ' RGB() puts red in the low byte, green in the next and blue in the third. For
            ' example, RGB(240, 248, 255) = 240 + 248*256 + 255*65536 = 16775408, and only that
            ' exact Integer gives "aliceblue".
            Case RGB(240, 248, 255)
                s = "aliceblue"
            Case RGB(250, 235, 215)
                s = "antiquewhite"
            ' RGB(0, 255, 255) = 0 + 255*256 + 255*65536 = 16776960. An input of 16776960 stops
            ' here as "aqua", so the later "cyan" case with the same value is never reached.
            Case RGB(0, 255, 255)
                s = "aqua"
            Case RGB(127, 255, 212)
                s = "aquamarine"

            Case RGB(240, 255, 255)
                s = "azure"

            Case RGB(245, 245, 220)
                s = "beige"
            Case RGB(255, 228, 196)
                s = "bisque"
            ' RGB(0, 0, 0) is 0, so an input of zero gives "black" rather than falling through to
            ' the rgb() branch.
            Case RGB(0, 0, 0)
                s = "black"
            Case RGB(255, 235, 205)
                s = "blanchedalmond"
            ' RGB(0, 0, 255) = 255*65536 = 16711680. Compare "red" below, which is 255. Swapping
            ' the byte order in a caller's packing would turn red into blue.
            Case RGB(0, 0, 255)
                s = "blue"
            Case RGB(138, 43, 226)
                s = "blueviolet"
            Case RGB(165, 42, 42)
                s = "brown"
            Case RGB(222, 184, 135)
                s = "burlywood"
            Case RGB(95, 158, 160)
                s = "cadetblue"
            Case RGB(127, 255, 0)
                s = "chartreuse"
            Case RGB(210, 105, 30)
                s = "chocolate"
            Case RGB(255, 127, 80)
                s = "coral"
            Case RGB(100, 149, 237)
                s = "cornflowerblue"
            Case RGB(255, 248, 220)
                s = "cornsilk"
            Case RGB(220, 20, 60)
                s = "crimson"
            ' Unreachable, because "aqua" above already matches 16776960.
            Case RGB(0, 255, 255)
                s = "cyan"
            Case RGB(0, 0, 139)
                s = "darkblue"
            Case RGB(0, 139, 139)
                s = "darkcyan"
            Case RGB(184, 134, 11)
                s = "darkgoldenrod"
            Case RGB(169, 169, 169)
                s = "darkgray"
            Case RGB(0, 100, 0)
                s = "darkgreen"
            Case RGB(169, 169, 169)
                s = "darkgrey"
            Case RGB(189, 183, 107)
                s = "darkkhaki"
            Case RGB(139, 0, 139)
                s = "darkmagenta"
            Case RGB(85, 107, 47)
                s = "darkolivegreen"
            Case RGB(255, 140, 0)
                s = "darkorange"
            Case RGB(153, 50, 204)
                s = "darkorchid"
            Case RGB(139, 0, 0)
                s = "darkred"
            Case RGB(233, 150, 122)
                s = "darksalmon"
            Case RGB(143, 188, 143)
                s = "darkseagreen"
            Case RGB(72, 61, 139)
                s = "darkslateblue"
            Case RGB(47, 79, 79)
                s = "darkslategray"
            Case RGB(47, 79, 79)
                s = "darkslategrey"
            Case RGB(0, 206, 209)
                s = "darkturquoise"
            Case RGB(148, 0, 211)
                s = "darkviolet"
            Case RGB(255, 20, 147)
                s = "deeppink"
            Case RGB(0, 191, 255)
                s = "deepskyblue"
            Case RGB(105, 105, 105)
                s = "dimgray"
            Case RGB(105, 105, 105)
                s = "dimgrey"
            Case RGB(30, 144, 255)
                s = "dodgerblue"
            Case RGB(178, 34, 34)
                s = "firebrick"
            Case RGB(255, 250, 240)
                s = "floralwhite"
            Case RGB(34, 139, 34)
                s = "forestgreen"
            ' RGB(255, 0, 255) = 255 + 255*65536 = 16711935. This case produces "fuchsia", so
            ' "magenta" further down never matches.
            Case RGB(255, 0, 255)
                s = "fuchsia"
            Case RGB(220, 220, 220)
                s = "gainsboro"
            Case RGB(248, 248, 255)
                s = "ghostwhite"
            Case RGB(255, 215, 0)
                s = "gold"
            Case RGB(218, 165, 32)
                s = "goldenrod"
            ' RGB(128, 128, 128) = 128 + 32768 + 8388608 = 8421504, which yields "gray". The
            ' "grey" entry that follows repeats this value and is never chosen.
            Case RGB(128, 128, 128)
                s = "gray"
            Case RGB(128, 128, 128)
                s = "grey"
            Case RGB(0, 128, 0)
                s = "green"
            Case RGB(173, 255, 47)
                s = "greenyellow"
            Case RGB(240, 255, 240)
                s = "honeydew"
            Case RGB(255, 105, 180)
                s = "hotpink"
            Case RGB(205, 92, 92)
                s = "indianred"
            Case RGB(75, 0, 130)
                s = "indigo"
            Case RGB(255, 255, 240)
                s = "ivory"
            Case RGB(240, 230, 140)
                s = "khaki"
            Case RGB(230, 230, 250)
                s = "lavender"
            Case RGB(255, 240, 245)
                s = "lavenderblush"
            Case RGB(124, 252, 0)
                s = "lawngreen"
            Case RGB(255, 250, 205)
                s = "lemonchiffon"
            Case RGB(173, 216, 230)
                s = "lightblue"
            Case RGB(240, 128, 128)
                s = "lightcoral"
            Case RGB(224, 255, 255)
                s = "lightcyan"
            Case RGB(250, 250, 210)
                s = "lightgoldenrodyellow"
            Case RGB(211, 211, 211)
                s = "lightgray"
            Case RGB(144, 238, 144)
                s = "lightgreen"
            Case RGB(211, 211, 211)
                s = "lightgrey"
            Case RGB(255, 182, 193)
                s = "lightpink"
            Case RGB(255, 160, 122)
                s = "lightsalmon"
            Case RGB(32, 178, 170)
                s = "lightseagreen"
            Case RGB(135, 206, 250)
                s = "lightskyblue"
            Case RGB(119, 136, 153)
                s = "lightslategray"
            Case RGB(119, 136, 153)
                s = "lightslategrey"
            Case RGB(176, 196, 222)
                s = "lightsteelblue"
            Case RGB(255, 255, 224)
                s = "lightyellow"
            ' RGB(0, 255, 0) = 65280, and this full-green value is named "lime". The "green" case
            ' above is RGB(0, 128, 0) = 32768, a different value, so the two do not collide.
            Case RGB(0, 255, 0)
                s = "lime"
            Case RGB(50, 205, 50)
                s = "limegreen"
            Case RGB(250, 240, 230)
                s = "linen"
            ' Unreachable, because "fuchsia" above has the same value 16711935.
            Case RGB(255, 0, 255)
                s = "magenta"
            Case RGB(128, 0, 0)
                s = "maroon"
            Case RGB(102, 205, 170)
                s = "mediumaquamarine"
            Case RGB(0, 0, 205)
                s = "mediumblue"
            Case RGB(186, 85, 211)
                s = "mediumorchid"
            Case RGB(147, 112, 219)
                s = "mediumpurple"
            Case RGB(60, 179, 113)
                s = "mediumseagreen"
            Case RGB(123, 104, 238)
                s = "mediumslateblue"
            Case RGB(0, 250, 154)
                s = "mediumspringgreen"
            Case RGB(72, 209, 204)
                s = "mediumturquoise"
            Case RGB(199, 21, 133)
                s = "mediumvioletred"
            Case RGB(25, 25, 112)
                s = "midnightblue"
            Case RGB(245, 255, 250)
                s = "mintcream"
            Case RGB(255, 228, 225)
                s = "mistyrose"
            Case RGB(255, 228, 181)
                s = "moccasin"
            Case RGB(255, 222, 173)
                s = "navajowhite"
            Case RGB(0, 0, 128)
                s = "navy"
            Case RGB(253, 245, 230)
                s = "oldlace"
            Case RGB(128, 128, 0)
                s = "olive"
            Case RGB(107, 142, 35)
                s = "olivedrab"
            Case RGB(255, 165, 0)
                s = "orange"
            Case RGB(255, 69, 0)
                s = "orangered"
            Case RGB(218, 112, 214)
                s = "orchid"
            Case RGB(238, 232, 170)
                s = "palegoldenrod"
            Case RGB(152, 251, 152)
                s = "palegreen"
            Case RGB(175, 238, 238)
                s = "paleturquoise"
            Case RGB(219, 112, 147)
                s = "palevioletred"
            Case RGB(255, 239, 213)
                s = "papayawhip"
            Case RGB(255, 218, 185)
                s = "peachpuff"
            Case RGB(205, 133, 63)
                s = "peru"
            Case RGB(255, 192, 203)
                s = "pink"
            Case RGB(221, 160, 221)
                s = "plum"
            Case RGB(176, 224, 230)
                s = "powderblue"
            Case RGB(128, 0, 128)
                s = "purple"
            ' RGB(255, 0, 0) is simply 255, because red occupies the low byte.
            Case RGB(255, 0, 0)
                s = "red"
            Case RGB(188, 143, 143)
                s = "rosybrown"
            Case RGB(65, 105, 225)
                s = "royalblue"
            Case RGB(139, 69, 19)
                s = "saddlebrown"
            Case RGB(250, 128, 114)
                s = "salmon"
            Case RGB(244, 164, 96)
                s = "sandybrown"
            Case RGB(46, 139, 87)
                s = "seagreen"
            Case RGB(255, 245, 238)
                s = "seashell"
            Case RGB(160, 82, 45)
                s = "sienna"
            Case RGB(192, 192, 192)
                s = "silver"
            Case RGB(135, 206, 235)
                s = "skyblue"
            Case RGB(106, 90, 205)
                s = "slateblue"
            Case RGB(112, 128, 144)
                s = "slategray"
            Case RGB(112, 128, 144)
                s = "slategrey"
            Case RGB(255, 250, 250)
                s = "snow"
            Case RGB(0, 255, 127)
                s = "springgreen"
            Case RGB(70, 130, 180)
                s = "steelblue"
            Case RGB(210, 180, 140)
                s = "tan"
            Case RGB(0, 128, 128)
                s = "teal"
            Case RGB(216, 191, 216)
                s = "thistle"
            Case RGB(255, 99, 71)
                s = "tomato"
            Case RGB(64, 224, 208)
                s = "turquoise"
            Case RGB(238, 130, 238)
                s = "violet"
            Case RGB(245, 222, 179)
                s = "wheat"
            ' RGB(255, 255, 255) = 16777215, the largest value RGB() can produce. Any larger input
            ' matches no keyword and goes to the rgb() branch or the -1 test.
            Case RGB(255, 255, 255)
                s = "white"
            Case RGB(245, 245, 245)
                s = "whitesmoke"
            ' RGB(255, 255, 0) = 255 + 65280 = 65535. An input of exactly 65535 therefore reads
            ' "yellow".
            Case RGB(255, 255, 0)
                s = "yellow"
            Case RGB(154, 205, 50)
                s = "yellowgreen"
            ' RGB() only yields values from 0 to 16777215, so -1 can never equal a named colour
            ' above. It is kept as the marker for "no paint", which SVG writes as "none".
            Case -1
                ' Only reached for exactly -1. A caller can use this value to ask for no fill or
                ' stroke, and it can never be mistaken for a packed colour.
                s = "none"
            ' Example: RGB(12, 34, 56) = 12 + 34*256 + 56*65536 = 3678732. That value matches no
            ' keyword above and is not -1, so it is handled here and written out from its bytes.
            Case Else
                ' Every other value, including negatives other than -1, is split into bytes here.
                ' Only red, green and blue are written into the text.
                Call LibMath.LongToBytes(lRGBColor, bRed, bGreen, bBlue, byNone)
                ' Str() puts a leading space before a non-negative number, and Trim strips it. For
                ' example, a red of 12 gives " 12" and then "12", so the output is like
                ' rgb(12,34,56) with no spaces, which SVG accepts.
                s = "rgb(" & Trim(Str(bRed)) & "," & Trim(Str(bGreen)) & "," & Trim(Str(bBlue)) & ")"

        End Select

        ' Assigning to the function name sets the return value. With no Exit Function in any
        ' branch, this is the single point where the result leaves the function.
        sSVGColor = s

    End Function

End Class

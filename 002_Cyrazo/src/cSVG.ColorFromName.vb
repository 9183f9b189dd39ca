' Converts a color string into a packed color integer built with the VB RGB function, where red
' fills the low byte, then green, then blue. The input is lowercased and trimmed, then matched
' against a table of named colors. If no name matches, it tries an rgb(r,g,b) form and then a #rgb
' or #rrggbb hex form. The keyword none yields -1, and anything not recognized yields 0, the same
' value as black. Runtime errors inside the lookup are skipped, so the caller gets a number back
' instead of an error.
Partial Friend Class cSVG

    ''' <summary>
    ''' The parameter is passed ByVal, so the trimming and slicing below never change the caller's
    ''' string.
    ''' </summary>
    Public Function lColorByName(ByVal sColorName As String) As Integer
        On Error GoTo ErrorHandler

        ' Nothing assigns this when the input matches no case, so it keeps its default of 0. An
        ' unknown name, a malformed rgb() or a hex string of the wrong length therefore all come
        ' back as 0, the same as black.
        Dim lColor As Integer
        Dim vTemp() As String
        Dim lLen As Integer
        Dim lIdx As Integer

        ' Lowercasing lets names like "AliceBlue" or "RED" match the table, and it also leaves hex
        ' digits in lowercase, which Val still reads. Only outer spaces are removed, so a name
        ' written with an inner space, such as "alice blue", falls through to the Else branch.
        sColorName = Trim$(LCase$(sColorName))
        Select Case sColorName
            ' Each entry packs its channels as red + green*256 + blue*65536. For aliceblue that is
            ' 240 + 63488 + 16711680 = 16775408. The gray/grey spellings, aqua/cyan and
            ' fuchsia/magenta map to identical values.
            Case "aliceblue" : lColor = RGB(240, 248, 255)
            Case "antiquewhite" : lColor = RGB(250, 235, 215)
            Case "aqua" : lColor = RGB(0, 255, 255)
            Case "aquamarine" : lColor = RGB(127, 255, 212)
            Case "azure" : lColor = RGB(240, 255, 255)
            Case "beige" : lColor = RGB(245, 245, 220)
            Case "bisque" : lColor = RGB(255, 228, 196)
            Case "black" : lColor = RGB(0, 0, 0)
            Case "blanchedalmond" : lColor = RGB(255, 235, 205)
            Case "blue" : lColor = RGB(0, 0, 255)
            Case "blueviolet" : lColor = RGB(138, 43, 226)
            Case "brown" : lColor = RGB(165, 42, 42)
            Case "burlywood" : lColor = RGB(222, 184, 135)
            Case "cadetblue" : lColor = RGB(95, 158, 160)
            Case "chartreuse" : lColor = RGB(127, 255, 0)
            Case "chocolate" : lColor = RGB(210, 105, 30)
            Case "coral" : lColor = RGB(255, 127, 80)
            Case "cornflowerblue" : lColor = RGB(100, 149, 237)
            Case "cornsilk" : lColor = RGB(255, 248, 220)
            Case "crimson" : lColor = RGB(220, 20, 60)
            Case "cyan" : lColor = RGB(0, 255, 255)
            Case "darkblue" : lColor = RGB(0, 0, 139)
            Case "darkcyan" : lColor = RGB(0, 139, 139)
            Case "darkgoldenrod" : lColor = RGB(184, 134, 11)
            Case "darkgray" : lColor = RGB(169, 169, 169)
            Case "darkgreen" : lColor = RGB(0, 100, 0)
            Case "darkgrey" : lColor = RGB(169, 169, 169)
            Case "darkkhaki" : lColor = RGB(189, 183, 107)
            Case "darkmagenta" : lColor = RGB(139, 0, 139)
            Case "darkolivegreen" : lColor = RGB(85, 107, 47)
            Case "darkorange" : lColor = RGB(255, 140, 0)
            Case "darkorchid" : lColor = RGB(153, 50, 204)
            Case "darkred" : lColor = RGB(139, 0, 0)
            Case "darksalmon" : lColor = RGB(233, 150, 122)
            Case "darkseagreen" : lColor = RGB(143, 188, 143)
            Case "darkslateblue" : lColor = RGB(72, 61, 139)
            Case "darkslategray" : lColor = RGB(47, 79, 79)
            Case "darkslategrey" : lColor = RGB(47, 79, 79)
            Case "darkturquoise" : lColor = RGB(0, 206, 209)
            Case "darkviolet" : lColor = RGB(148, 0, 211)
            Case "deeppink" : lColor = RGB(255, 20, 147)
            Case "deepskyblue" : lColor = RGB(0, 191, 255)
            Case "dimgray" : lColor = RGB(105, 105, 105)
            Case "dimgrey" : lColor = RGB(105, 105, 105)
            Case "dodgerblue" : lColor = RGB(30, 144, 255)
            Case "firebrick" : lColor = RGB(178, 34, 34)
            Case "floralwhite" : lColor = RGB(255, 250, 240)
            Case "forestgreen" : lColor = RGB(34, 139, 34)
            Case "fuchsia" : lColor = RGB(255, 0, 255)
            Case "gainsboro" : lColor = RGB(220, 220, 220)
            Case "ghostwhite" : lColor = RGB(248, 248, 255)
            Case "gold" : lColor = RGB(255, 215, 0)
            Case "goldenrod" : lColor = RGB(218, 165, 32)
            Case "gray" : lColor = RGB(128, 128, 128)
            Case "grey" : lColor = RGB(128, 128, 128)
            Case "green" : lColor = RGB(0, 128, 0)
            Case "greenyellow" : lColor = RGB(173, 255, 47)
            Case "honeydew" : lColor = RGB(240, 255, 240)
            Case "hotpink" : lColor = RGB(255, 105, 180)
            Case "indianred" : lColor = RGB(205, 92, 92)
            Case "indigo" : lColor = RGB(75, 0, 130)
            Case "ivory" : lColor = RGB(255, 255, 240)
            Case "khaki" : lColor = RGB(240, 230, 140)
            Case "lavender" : lColor = RGB(230, 230, 250)
            Case "lavenderblush" : lColor = RGB(255, 240, 245)
            Case "lawngreen" : lColor = RGB(124, 252, 0)
            Case "lemonchiffon" : lColor = RGB(255, 250, 205)
            Case "lightblue" : lColor = RGB(173, 216, 230)
            Case "lightcoral" : lColor = RGB(240, 128, 128)
            Case "lightcyan" : lColor = RGB(224, 255, 255)
            Case "lightgoldenrodyellow" : lColor = RGB(250, 250, 210)
            Case "lightgray" : lColor = RGB(211, 211, 211)
            Case "lightgreen" : lColor = RGB(144, 238, 144)
            Case "lightgrey" : lColor = RGB(211, 211, 211)
            Case "lightpink" : lColor = RGB(255, 182, 193)
            Case "lightsalmon" : lColor = RGB(255, 160, 122)
            Case "lightseagreen" : lColor = RGB(32, 178, 170)
            Case "lightskyblue" : lColor = RGB(135, 206, 250)
            Case "lightslategray" : lColor = RGB(119, 136, 153)
            Case "lightslategrey" : lColor = RGB(119, 136, 153)
            Case "lightsteelblue" : lColor = RGB(176, 196, 222)
            Case "lightyellow" : lColor = RGB(255, 255, 224)
            Case "lime" : lColor = RGB(0, 255, 0)
            Case "limegreen" : lColor = RGB(50, 205, 50)
            Case "linen" : lColor = RGB(250, 240, 230)
            Case "magenta" : lColor = RGB(255, 0, 255)
            Case "maroon" : lColor = RGB(128, 0, 0)
            Case "mediumaquamarine" : lColor = RGB(102, 205, 170)
            Case "mediumblue" : lColor = RGB(0, 0, 205)
            Case "mediumorchid" : lColor = RGB(186, 85, 211)
            Case "mediumpurple" : lColor = RGB(147, 112, 219)
            Case "mediumseagreen" : lColor = RGB(60, 179, 113)
            Case "mediumslateblue" : lColor = RGB(123, 104, 238)
            Case "mediumspringgreen" : lColor = RGB(0, 250, 154)
            Case "mediumturquoise" : lColor = RGB(72, 209, 204)
            Case "mediumvioletred" : lColor = RGB(199, 21, 133)
            Case "midnightblue" : lColor = RGB(25, 25, 112)
            Case "mintcream" : lColor = RGB(245, 255, 250)
            Case "mistyrose" : lColor = RGB(255, 228, 225)
            Case "moccasin" : lColor = RGB(255, 228, 181)
            Case "navajowhite" : lColor = RGB(255, 222, 173)
            Case "navy" : lColor = RGB(0, 0, 128)
            Case "oldlace" : lColor = RGB(253, 245, 230)
            Case "olive" : lColor = RGB(128, 128, 0)
            Case "olivedrab" : lColor = RGB(107, 142, 35)
            Case "orange" : lColor = RGB(255, 165, 0)
            Case "orangered" : lColor = RGB(255, 69, 0)
            Case "orchid" : lColor = RGB(218, 112, 214)
            Case "palegoldenrod" : lColor = RGB(238, 232, 170)
            Case "palegreen" : lColor = RGB(152, 251, 152)
            Case "paleturquoise" : lColor = RGB(175, 238, 238)
            Case "palevioletred" : lColor = RGB(219, 112, 147)
            Case "papayawhip" : lColor = RGB(255, 239, 213)
            Case "peachpuff" : lColor = RGB(255, 218, 185)
            Case "peru" : lColor = RGB(205, 133, 63)
            Case "pink" : lColor = RGB(255, 192, 203)
            Case "plum" : lColor = RGB(221, 160, 221)
            Case "powderblue" : lColor = RGB(176, 224, 230)
            Case "purple" : lColor = RGB(128, 0, 128)
            Case "red" : lColor = RGB(255, 0, 0)
            Case "rosybrown" : lColor = RGB(188, 143, 143)
            Case "royalblue" : lColor = RGB(65, 105, 225)
            Case "saddlebrown" : lColor = RGB(139, 69, 19)
            Case "salmon" : lColor = RGB(250, 128, 114)
            Case "sandybrown" : lColor = RGB(244, 164, 96)
            Case "seagreen" : lColor = RGB(46, 139, 87)
            Case "seashell" : lColor = RGB(255, 245, 238)
            Case "sienna" : lColor = RGB(160, 82, 45)
            Case "silver" : lColor = RGB(192, 192, 192)
            Case "skyblue" : lColor = RGB(135, 206, 235)
            Case "slateblue" : lColor = RGB(106, 90, 205)
            Case "slategray" : lColor = RGB(112, 128, 144)
            Case "slategrey" : lColor = RGB(112, 128, 144)
            Case "snow" : lColor = RGB(255, 250, 250)
            Case "springgreen" : lColor = RGB(0, 255, 127)
            Case "steelblue" : lColor = RGB(70, 130, 180)
            Case "tan" : lColor = RGB(210, 180, 140)
            Case "teal" : lColor = RGB(0, 128, 128)
            Case "thistle" : lColor = RGB(216, 191, 216)
            Case "tomato" : lColor = RGB(255, 99, 71)
            Case "turquoise" : lColor = RGB(64, 224, 208)
            Case "violet" : lColor = RGB(238, 130, 238)
            Case "wheat" : lColor = RGB(245, 222, 179)
            Case "white" : lColor = RGB(255, 255, 255)
            Case "whitesmoke" : lColor = RGB(245, 245, 245)
            Case "yellow" : lColor = RGB(255, 255, 0)
            Case "yellowgreen" : lColor = RGB(154, 205, 50)
            ' -1 lies outside the range any RGB call here can produce, so callers can tell "no
            ' paint" apart from every real color, including black at 0.
            Case "none" : lColor = -1
            ' The rgb( test matches that substring anywhere in the string, but the parsing below
            ' assumes the prefix starts at the first character.
            Case Else
                'Look for RGB(#,#,#) format
                If modUpgradeFunctions.InStr(sColorName, "rgb(") Then
                    ' Position 5 is the first character after the four-character prefix "rgb("
                    ' when that prefix begins the string.
                    lIdx = 5
                    ' Looks for the closing parenthesis from position 5 onward. The result is used
                    ' as a 1-based position, with 0 meaning it was not found.
                    lLen = modUpgradeFunctions.InStr(lIdx, sColorName, ")")
                    ' Requires at least two characters between the parentheses. Both "rgb(1)" and
                    ' a missing ")" leave the color at 0.
                    If lLen > lIdx + 1 Then
                        ' Keeps only the text inside the parentheses. For "rgb(10,20,30)" the ")"
                        ' is at 13, so Mid$ takes 8 characters from position 5, giving "10,20,30".
                        sColorName = Mid$(sColorName, lIdx, lLen - lIdx)
                        ' The list is used only when GetToken reports exactly three
                        ' comma-separated pieces, so two or four values leave the color at 0. The
                        ' pieces are then read from indexes 1 to 3.
                        If LibGen.GetToken(sColorName, vTemp, ",") = 3 Then
                            ' Val reads the leading number of each piece and skips blanks, so "
                            ' 20" gives 20. A percentage such as "50%" is read as the plain value
                            ' 50.
                            lColor = RGB(Val(vTemp(1)), Val(vTemp(2)), Val(vTemp(3)))
                        End If
                    End If
                ElseIf modUpgradeFunctions.InStr(sColorName, "#") = 1 Then
                    ' Drops the "#", leaving just the digits.
                    sColorName = Mid$(sColorName, 2, Len(sColorName) - 1)
                    ' The three-digit shorthand doubles each digit, so "#f80" becomes "ff8800",
                    ' the same as the long form.
                    If Len(sColorName) = 3 Then
                        sColorName = Mid$(sColorName, 1, 1) & Mid$(sColorName, 1, 1) & Mid$(sColorName, 2, 1) & Mid$(sColorName, 2, 1) & Mid$(sColorName, 3, 1) & Mid$(sColorName, 3, 1)
                    End If
                    ' Any length other than six after expansion, such as a four- or eight-digit
                    ' value, is ignored and returns 0. Each pair is read as hex through the &H
                    ' prefix: "ff8800" gives 255, 136 and 0, packed as 255 + 136*256 = 35071.
                    If Len(sColorName) = 6 Then
                        'Look for format #RRGGBB
                        lColor = RGB(Val("&H" & Mid$(sColorName, 1, 2)), Val("&H" & Mid$(sColorName, 3, 2)), Val("&H" & Mid$(sColorName, 5, 2)))
                    End If
                End If
        End Select

        ' Exit Function keeps a normal run from falling into the handler below.
        lColorByName = lColor
        Exit Function
ErrorHandler:
        ' A runtime error raised anywhere in the body resumes at the statement after the one that
        ' failed. The function then returns whatever lColor holds instead of passing the error to
        ' the caller.
        Resume Next
    End Function
End Class

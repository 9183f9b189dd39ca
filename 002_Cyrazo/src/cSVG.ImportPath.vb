' Turns the text of an SVG path into Cyrazo shapes, reads an inline SVG style string into colour,
' width and font settings, and maps a stroke dash array to a line-style index. ImportPathToCyrazo
' splits the path at its command letters and turns each command's numbers into vertices in a
' shared 1-based point buffer. Each finished polyline is handed to ImportShapeToCyrazo, either
' directly on an uppercase M or through GS_Lab_AddPath on Z and at the end. GS_Lab_AddPath resets
' the buffer and the point count through its ByRef arguments, so the caller goes on with an empty
' polyline. GetLineStyle reads the line-style list held in prgGlobals.oProp(avIndex) and may add
' an entry to it, as does ImportPathToCyrazo.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cSVG

    ''' <summary>
    ''' Returns the ids of the created shapes starting at index 1, because Lab_Id is created with an
    ''' unused slot 0. An empty path exits before any work, so the result is the default Nothing.
    ''' The current point (I_, J_) starts at 0,0, so a leading relative command is measured from the
    ''' origin.
    ''' </summary>
    Public Function ImportPathToCyrazo(ByVal sPath As String, ByRef FillRGB As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Single, ByVal iStyle As Short) As Integer()
        Dim iSector As Integer
        Dim sToken As String, sToken2() As String
        Dim Cmd(,) As Integer, tmp As String
        Dim I_, J_ As Single
        Dim iCmd, iToken, nCmd As Integer
        Dim iPoint As Short
        Dim PathToken As Byte()
        Dim tmpPx() As Single, tmpPy() As Single
        Dim r, Startx, Starty, Startv2x, Startv2y, EndXArc, EndYArc As Single
        Dim vl, ivl As Integer, iLabId As Integer
        Dim iv As Integer
        Dim dRadius As Single
        Dim Lab_Id() As Integer
        Dim VX(), vy(), VZ() As Single
        Dim tx() As Single
        Dim tY() As Single

        ' Together with the Resume Next at NoValidPath, a runtime error in any statement, such as
        ' a token index past the end, skips only that statement and parsing continues.
        On Error GoTo NoValidPath

        If Len(sPath) = 0 Then Exit Function

        ' Default arc resolution; an arc recomputes iSector only when ArcSegmentsLength is
        ' nonzero, and that value then stays in force for later arcs in the same path.
        iSector = prgGlobals.oProp(avIndex).CircleSectors

        ReDim Lab_Id(0)

        ' Point buffers are 1-based and iPoint counts the slots in use; they start with room for
        ' 1000 points.
        ReDim tx(1000)
        ReDim tY(1000)

        sToken = LibMath.Chr(32)

        ' Byte codes let each character be tested against ASCII letter codes. Cmd(0, n) stores the
        ' 1-based string position of the n-th command letter (iCmd + 1, since the byte array is
        ' 0-based) and Cmd(1, n) stores its code. For "M10 20L30 40", M is at position 1 and L at
        ' position 7.
        PathToken = modUpgradeFunctions.StrConv(sPath, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
        ' Every character could at most be one command, so the path length bounds the command
        ' count.
        ReDim Cmd(1, Len(sPath))                                 'Maximum allocation
        nCmd = 0

        For iCmd = 0 To UBound(PathToken)
            Select Case PathToken(iCmd)
                ' ASCII codes of A C H L M Q S T V Z in upper and lower case. The exponent letters
                ' e and E are not listed, so a number such as 1e-5 does not split a command.
                Case 65, 67, 72, 76, 77, 81, 83, 84, 86, 90, 97, 99, 104, 108, 109, 113, 115, 116, 118, 122
                    nCmd = nCmd + 1
                    Cmd(0, nCmd) = iCmd + 1
                    Cmd(1, nCmd) = PathToken(iCmd)
            End Select
        Next iCmd
        ' Slot 0 is never filled, so commands occupy 1 to nCmd.
        ReDim Preserve Cmd(1, nCmd)

        For iCmd = 1 To nCmd
            If iCmd <> nCmd Then
                ' Takes the parameter text between this letter and the next one; with letters at
                ' positions 1 and 7, Mid(sPath, 2, 5) gives "10 20". The last command takes
                ' everything after its letter.
                tmp = Trim(Mid(sPath, Cmd(0, iCmd) + 1, Cmd(0, iCmd + 1) - Cmd(0, iCmd) - 1))
            Else
                tmp = Trim(Mid(sPath, Cmd(0, iCmd) + 1, Len(sPath) - Cmd(0, iCmd)))
            End If
            ' Puts a space before each minus so "10-5" splits into two numbers. The "  -" step
            ' then collapses the double space this makes in "10 -5", and the "e " steps rejoin
            ' exponents, turning "1e -5" back into "1e-5".
            LibGen.Replacement(tmp, ",", sToken)
            LibGen.Replacement(tmp, "-", sToken & "-")
            LibGen.Replacement(tmp, "  -", sToken & "-")
            LibGen.Replacement(tmp, "e ", "e")
            LibGen.Replacement(tmp, "E ", "E")
            tmp = Trim(tmp)

            ' Q, S and T have no case here, so their numbers are skipped and the current point
            ' stays where it was.
            Select Case Cmd(1, iCmd)
                Case 65, 97                            ' Elliptic arc
                    GoTo VertexArc
                Case 76, 77                            ' Line to abs: L, M
                    GoTo VertexLine
                Case 108, 109                          ' Line to rel: l, m
                    ' Relative moves and lines add each pair to the current point. Lowercase m
                    ' does not end the current polyline; only uppercase M does (code 77 below).
                    iToken = LibGen.GetToken(tmp, sToken2, sToken)
                    ' An odd count keeps just the first pair when there are more than two tokens
                    ' and none when there is one. Five tokens give one point, while four tokens
                    ' give two.
                    If iToken Mod 2 <> 0 Then
                        If iToken > 2 Then
                            iToken = 2
                        Else
                            iToken = 0
                        End If
                    End If

                    ' Tokens are read from index 1, the same 1-based layout used for every
                    ' command.
                    For iv = 1 To iToken Step 2
                        I_ = I_ + SVGValX(sToken2(iv))
                        J_ = J_ + SVGValY(sToken2(iv + 1))
                        iPoint = iPoint + 1
                        If iPoint > 1000 Then
                            ReDim Preserve tx(iPoint)
                        End If
                        ReDim Preserve tY(iPoint)
                        tx(iPoint) = I_
                        tY(iPoint) = J_
                    Next iv
                Case 104, 72                           ' Hor. Line rel/abs: h, H
                    GoTo VertexHorLine
                Case 118, 86                           'Vert. line rel/abs: v, V
                    GoTo VertexVertLine
                Case 67, 99                            'Cubic bezier rel/abs: c, C
                    GoTo VertexBezier
                Case 122, 90                           'Close polygon
                    GoTo EndPolygon
            End Select

            GoTo EndCommand

VertexArc:
            iToken = LibGen.GetToken(tmp, sToken2, sToken)
            ' Each arc needs seven numbers: radii, rotation, large-arc flag, sweep flag and end
            ' point. A count that is not a multiple of seven keeps only the first set if more than
            ' seven are present, and none otherwise.
            If iToken Mod 7 <> 0 Then
                If iToken > 7 Then
                    iToken = 7
                Else
                    iToken = 0
                End If
            End If

            For iv = 1 To iToken Step 7
                ' Only a circular arc (equal nonzero radii, zero rotation) is expanded into
                ' vertices. Any other arc goes to the Else branch, which appends the current point
                ' without moving it to the arc's end.
                If Val(sToken2(iv)) = Val(sToken2(iv + 1)) And Val(sToken2(iv)) <> 0 And Val(sToken2(iv + 2)) = 0 Then          'This parameter will be dealt
                    'as a circle arc instead of an elliptic arc
                    Startx = I_
                    Starty = J_
                    ' Code 65 is uppercase A, whose end point is absolute; lowercase a adds it to
                    ' the current point.
                    If Cmd(1, iCmd) = 65 Then                       'Point coordinate is absolute
                        EndXArc = SVGValX(sToken2(iv + 5))  'Get end point of arcsweep
                        EndYArc = SVGValY(sToken2(iv + 6))
                    Else
                        EndXArc = I_ + SVGValX(sToken2(iv + 5))  'Get end point of arcsweep
                        EndYArc = J_ + SVGValY(sToken2(iv + 6))
                    End If
                    I_ = EndXArc
                    J_ = EndYArc

                    ' The large-arc flag picks the corner (EndX, StartY) and otherwise (StartX,
                    ' EndY); the radius is the distance from the end point to that corner. From
                    ' start (0,0) to end (10,10) with flag 0 the corner is (0,10) and the radius
                    ' is 10. The sweep flag token is not read.
                    If sToken2(iv + 3) = 1 Then                               'Large-arc obtained
                        Startv2x = EndXArc
                        Startv2y = Starty
                    Else
                        Startv2x = Startx
                        Startv2y = EndYArc
                    End If

                    prgGlobals.oMath(avIndex).Distance(EndXArc, EndYArc, Startv2x, Startv2y, dRadius)
                    ' Sectors come from the circumference: radius 10 with segment length 5 gives
                    ' 62.83 / 5, so Int yields 12, which is then clamped to the Min/Max sector
                    ' limits.
                    If prgGlobals.oProp(avIndex).ArcSegmentsLength <> 0 Then
                        r = 6.28318531 * dRadius
                        iSector = Int(r / prgGlobals.oProp(avIndex).ArcSegmentsLength)
                        If iSector < prgGlobals.oProp(avIndex).MinCircleSectors Then iSector = prgGlobals.oProp(avIndex).MinCircleSectors
                        If iSector > prgGlobals.oProp(avIndex).MaxCircleSectors Then iSector = prgGlobals.oProp(avIndex).MaxCircleSectors
                    End If

                    If prgGlobals.oMath(avIndex).GetArcVertices(EndXArc, EndYArc, Startx, Starty, Startv2x, Startv2y, iSector, VX, vy, VZ, True) Then
                        ' Copies the returned vertices in reverse order, from the next-to-last one
                        ' down to index 1, so the vertex at UBound(VX) is left out.
                        For ivl = UBound(VX) - 1 To 1 Step -1
                            iPoint = iPoint + 1
                            If iPoint > 1000 Then
                                ReDim Preserve tx(iPoint)
                            End If
                            ReDim Preserve tY(iPoint)
                            tx(iPoint) = VX(ivl)
                            tY(iPoint) = vy(ivl)
                        Next ivl
                    End If
                Else
                    iPoint = iPoint + 1
                    If iPoint > 1000 Then
                        ReDim Preserve tx(iPoint)
                    End If
                    ReDim Preserve tY(iPoint)
                    tx(iPoint) = I_
                    tY(iPoint) = J_
                End If
            Next iv

            GoTo EndCommand

VertexLine:
            iToken = LibGen.GetToken(tmp, sToken2, sToken)
            ' Code 77 is uppercase M. Before starting a new polyline, the points gathered so far
            ' are trimmed, mapped through AVXx/AVXy and turned into a shape whose id is appended;
            ' the buffers are then reset, as in GS_Lab_AddPath.
            If Cmd(1, iCmd) = 77 And iPoint > 0 Then 'Start of new Polyline is marked with 'M'
                ReDim Preserve tx(iPoint)
                ReDim Preserve tY(iPoint)
                For ivl = 1 To iPoint
                    tx(ivl) = AVXx(tx(ivl))
                    tY(ivl) = AVXy(tY(ivl))
                Next ivl
                ReDim Preserve Lab_Id(UBound(Lab_Id) + 1)
                Lab_Id(UBound(Lab_Id)) = ImportShapeToCyrazo(tx, tY, FillRGB, iLabId, StrokeRGB, StrokeWidth, iStyle, 100)
                iPoint = 0
                ReDim tx(1000)
                ReDim tY(1000)
            End If
            ' Applies the same odd-count rule as the relative l/m case.
            If iToken Mod 2 <> 0 Then
                If iToken > 2 Then
                    iToken = 2
                Else
                    iToken = 0
                End If
            End If

            For iv = 1 To iToken Step 2
                ' Absolute coordinates replace the current point. Every pair adds a vertex, so an
                ' M followed by several pairs adds all of them.
                I_ = SVGValX(sToken2(iv))
                J_ = SVGValY(sToken2(iv + 1))
                iPoint = iPoint + 1
                If iPoint > 1000 Then
                    ReDim Preserve tx(iPoint)
                End If
                ReDim Preserve tY(iPoint)
                tx(iPoint) = I_
                tY(iPoint) = J_
            Next iv

            GoTo EndCommand

VertexHorLine:
            iToken = LibGen.GetToken(tmp, sToken2, sToken)
            ' Each single number gives one vertex while J_ stays unchanged; code 72 is uppercase H
            ' (absolute), otherwise the value is added to I_.
            For iv = 1 To iToken
                If Cmd(1, iCmd) = 72 Then      'horizontal line absolute
                    I_ = SVGValX(sToken2(iv))
                Else
                    I_ = I_ + SVGValX(sToken2(iv))
                End If
                iPoint = iPoint + 1
                If iPoint > 1000 Then
                    ReDim Preserve tx(iPoint)
                End If
                ReDim Preserve tY(iPoint)
                tx(iPoint) = I_
                tY(iPoint) = J_
            Next iv
            GoTo EndCommand

VertexVertLine:
            iToken = LibGen.GetToken(tmp, sToken2, sToken)

            ' Code 86 is uppercase V (absolute), otherwise the value is added to J_; I_ stays
            ' unchanged.
            For iv = 1 To iToken  'vertical line
                If Cmd(1, iCmd) = 86 Then
                    J_ = SVGValY(sToken2(iv))
                Else
                    J_ = J_ + SVGValY(sToken2(iv))
                End If
                iPoint = iPoint + 1
                If iPoint > 1000 Then
                    ReDim Preserve tx(iPoint)
                End If
                ReDim Preserve tY(iPoint)
                tx(iPoint) = I_
                tY(iPoint) = J_
            Next iv
            GoTo EndCommand

VertexBezier:
            iToken = LibGen.GetToken(tmp, sToken2, sToken)
            ' Control points are stored from index 1, with CInt(iToken / 2) slots. Here tokens are
            ' read with Val rather than SVGValX/SVGValY.
            ReDim tmpPx(CInt(iToken / 2))
            ReDim tmpPy(CInt(iToken / 2))
            vl = 0
            Startx = I_
            Starty = J_
            For iv = 1 To iToken Step 2
                vl = vl + 1
                tmpPx(vl) = Val(sToken2(iv))
                tmpPy(vl) = Val(sToken2(iv + 1))
                ' For lowercase c, each triple (two controls and an end point) is relative to the
                ' end of the previous segment. From (10,10), "c 1 1 2 2 3 3 1 1 2 2 3 3" ends the
                ' first segment at (13,13) and the second at (16,16).
                If Cmd(1, iCmd) = 99 Then
                    tmpPx(vl) = tmpPx(vl) + Startx
                    tmpPy(vl) = tmpPy(vl) + Starty
                    If vl Mod 3 = 0 Then
                        Startx = tmpPx(vl)
                        Starty = tmpPy(vl)
                    End If
                End If
            Next iv
            If vl >= 3 Then
                ' The new current point is the end of the last complete triple: with vl = 7, index
                ' 7 - 1 = 6.
                I_ = tmpPx(vl - vl Mod 3)
                J_ = tmpPy(vl - vl Mod 3)
            End If
            If prgSxd4.CulbeVertices(CyrazoPolylineType.Bezier_pt, tmpPx, tmpPy, VX, vy, VZ, avIndex) Then
                iToken = UBound(VX)
                ' When the curve ends on its first vertex, that last vertex is dropped so it is
                ' not stored twice.
                If VX(UBound(VX)) = VX(1) And vy(UBound(vy)) = vy(1) Then
                    iToken = iToken - 1
                End If
                For iv = 1 To iToken
                    iPoint = iPoint + 1
                    If iPoint > 1000 Then
                        ReDim Preserve tx(iPoint)
                    End If
                    ReDim Preserve tY(iPoint)
                    tx(iPoint) = VX(iv)
                    tY(iPoint) = vy(iv)
                Next iv
            End If
            GoTo EndCommand

EndPolygon:
            ' Closing appends a copy of the first vertex, which also becomes the current point,
            ' then flushes the polyline. A Z with no pending points does nothing.
            If iPoint > 0 Then
                I_ = tx(1)
                J_ = tY(1)
                iPoint = iPoint + 1
                If iPoint > 1000 Then
                    ReDim Preserve tx(iPoint)
                End If
                ReDim Preserve tY(iPoint)
                tx(iPoint) = I_
                tY(iPoint) = J_
                GS_Lab_AddPath(iPoint, tx, tY, Lab_Id, FillRGB, StrokeRGB, StrokeWidth, iStyle)
            End If
EndCommand:

        Next iCmd

        ' Flushes a trailing open polyline; this does nothing when the last command already
        ' flushed, as after Z.
        GS_Lab_AddPath(iPoint, tx, tY, Lab_Id, FillRGB, StrokeRGB, StrokeWidth, iStyle)

        ImportPathToCyrazo = VB6.CopyArray(Lab_Id)
        Exit Function

NoValidPath:
        ' Resumes at the statement after the one that failed, so a malformed path still returns
        ' whatever shapes were made.
        Resume Next

    End Function

    ''' <summary>
    ''' Ends one polyline: trims the buffers to iPoint, maps every point through AVXx/AVXy in place,
    ''' creates the shape and appends its id to h. It then resets iPoint to 0 and the buffers to
    ''' 1001 slots; all of this reaches the caller through ByRef. With iPoint 0 nothing changes.
    ''' </summary>
    Public Sub GS_Lab_AddPath(ByRef iPoint As Short, ByRef Px() As Single, ByRef Py() As Single, ByRef h() As Integer, ByRef FillRGB As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Single, ByVal iStyle As Short)
        Dim ivl, iLabId As Integer
        If iPoint > 0 Then
            ReDim Preserve Px(iPoint)
            ReDim Preserve Py(iPoint)
            For ivl = 1 To iPoint
                Px(ivl) = AVXx(Px(ivl))
                Py(ivl) = AVXy(Py(ivl))
            Next ivl
            ReDim Preserve h(UBound(h) + 1)
            h(UBound(h)) = ImportShapeToCyrazo(Px, Py, FillRGB, iLabId, StrokeRGB, StrokeWidth, iStyle, 100)
            iPoint = 0
            ReDim Px(1000)
            ReDim Py(1000)
        End If
    End Sub

    ''' <summary>
    ''' Returns False for an empty style and leaves every output untouched. Otherwise it returns
    ''' True, with defaults fill -1, stroke 0, width 0, font size 0 and the style flags cleared;
    ''' FillPattern and TextFontNumber change only when their property appears. The Changed flags
    ''' are only ever set to True.
    ''' </summary>
    Private Function GetStyle(ByVal sStyle As String, ByRef FillRGB As Integer, ByRef FillPattern As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Single, ByRef FontSize As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef TextFontNumber As Short, Optional ByRef fBoldChanged As Boolean = False, Optional ByRef fItalicChanged As Boolean = False, Optional ByRef fUnderlineChanged As Boolean = False, Optional ByRef fStrikethroughChanged As Boolean = False, Optional ByRef fTextSpan As Boolean = False) As Boolean
        Dim sLabel As String, s As String
        Dim ip1, ip2 As Short
        Dim fVal As Single

        sStyle = Trim(LCase(sStyle))

        If Len(sStyle) = 0 Then
            Exit Function
        Else
            ' Each property is read from its label up to the next ";", so the added ";" ends the
            ' last declaration.
            sStyle = sStyle & ";"       'The last style string will also be tested for #
        End If

        sLabel = "fill:"
        FillRGB = -1
        ' Only the first occurrence of each label is used.
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                ' A value that names a fill pattern gives a nonzero FillPattern and leaves FillRGB
                ' at -1; only otherwise is it read as a colour.
                FillPattern = GetFillPatternId(s)
                If FillPattern = 0 Then FillRGB = lColorByName(s)
            End If
        End If

        sLabel = "stroke:"
        StrokeRGB = 0
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                StrokeRGB = lColorByName(s)
            End If
        End If

        sLabel = "stroke-width:"
        StrokeWidth = 0
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                ' True only for a bare non-negative number written the way Str writes it. "2"
                ' becomes " 2" and matches, while "2px" and "0.5" (which Str turns into " .5") go
                ' through SVGValX instead.
                If Str(Val(s)) = " " & s Then
                    fVal = Val(s)
                    ' A width of zero or less takes the default. Without a viewBox and with units
                    ' other than px, the value is scaled: 2 with a default of 0.5 gives 1.
                    If fVal <= 0 Then fVal = m_DefStrokeWidth
                    If fNoViewBox And m_InitUnit <> "px" Then
                        fVal *= m_DefStrokeWidth
                    End If
                    StrokeWidth = fVal
                Else
                    StrokeWidth = SVGValX(s)
                End If
            End If
        End If

        sLabel = "font-size:"
        FontSize = 0
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                If fNoViewBox AndAlso m_InitUnit = "cm" AndAlso IsNumeric(s) Then
                    ' 28.3464... is points per centimetre (72 / 2.54). For example "10" becomes
                    ' about 184.25 followed by "pt".
                    s = Trim(Str(Val(s) * 0.65 * 28.346456692913385)) & "pt"
                End If
                ' Sizes given in pt go through pFontSize; other sizes are divided by 0.9, so 18
                ' becomes 20.
                If modUpgradeFunctions.InStr(s, "pt") <> 0 Then
                    FontSize = pFontSize(SVGValY(s))
                Else
                    FontSize = SVGValY(s)
                    FontSize /= 0.9F
                End If
            End If
        End If

        sLabel = "font-weight:"
        fBold = False
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                ' Only the exact word "bold" sets the flag; a numeric weight such as 700 leaves it
                ' False but still marks it as changed.
                If s = "bold" Then fBold = True
                fBoldChanged = True
            End If
        End If

        sLabel = "font-style:"
        fItalic = False
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                If s = "italic" Then fItalic = True
                fItalicChanged = True
            End If
        End If

        sLabel = "font-family:"
        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                ' After quotes are removed, the whole family list is passed to GetFontNumber as
                ' one string.
                TextFontNumber = GetFontNumber(s)
            End If
        End If

        sLabel = "text-decoration:"
        fUnderline = False
        fStrikethrough = False

        ip1 = modUpgradeFunctions.InStr(sStyle, sLabel)
        If ip1 <> 0 Then
            ip2 = modUpgradeFunctions.InStr(ip1, sStyle, ";")
            If ip2 <> 0 Then
                s = Mid(sStyle, ip1 + Len(sLabel), ip2 - ip1 - Len(sLabel))
                LibGen.Replacement(s, LibMath.Chr(34), vbNullString)           'no " in grass file
                LibGen.Replacement(s, "'", vbNullString)           'no ' in grass file
                s = Trim(s)
                ' Only the exact values "underline" or "line-through" set a flag; a combined value
                ' sets neither.
                If s = "underline" Then
                    fUnderline = True
                    fUnderlineChanged = True
                ElseIf s = "line-through" Then
                    fStrikethrough = True
                    fStrikethroughChanged = True
                End If
            End If
        End If

        GetStyle = True

    End Function

    ''' <summary>
    ''' Returns the 1-based index of the registered line style whose pattern matches the dash array.
    ''' With no match, and unless 255 styles already exist, it registers a new "SVG" style and
    ''' returns its index; with 255 styles and no match it returns 0.
    ''' </summary>
    Private Function GetLineStyle(ByRef sStrokeDashArray As String) As Integer
        Dim sTemp As String = Replace(sStrokeDashArray, " ", vbNullString)
        sTemp = CorrectSVGLineStyle(sTemp)
        Dim sPattern As String, sNumber As String()
        Dim i As Short, iLinetypes As Short, sNew As String
        Dim iMax As Short
        Dim iParts As Short
        Dim b As Boolean
        Dim saDS As String()

        iLinetypes = CShort(prgGlobals.oProp(avIndex).GetLineStyles(sNumber))
        For i = 1 To iLinetypes
            sPattern = sNumber(i)
            ' A registered entry is "name, values". Its pattern is the text after the first comma
            ' with minus signs and spaces removed, so "SVG1, 5, -3" compares as "5,3" and matches
            ' the input "5, 3".
            sPattern = Mid$(sPattern, modUpgradeFunctions.InStr(sPattern, ",") + 1)
            sPattern = Replace(sPattern, "-", vbNullString)
            sPattern = Replace(sPattern, " ", vbNullString)
            If sPattern = sTemp Then
                GetLineStyle = i
                Exit Function
            End If
        Next i

        'this code needs the SetLinestyle function
        If iLinetypes <> 255 Then
            For i = 1 To iLinetypes
                sPattern = sNumber(i)
                sPattern = Left$(sPattern, modUpgradeFunctions.InStr(sPattern, ",") - 1)
                If Left$(sPattern, 3) = "SVG" Then
                    ' The characters after "SVG" are read as the number in an "SVG" name.
                    If Val(Mid$(sPattern, 4)) > iMax Then
                        iMax = Val(Mid$(sPattern, 4))
                    End If
                End If
            Next i
            saDS = Split(sTemp, ",")
            iParts = CShort(LibGen.aLen(saDS, -1))
            b = True
            For i = 0 To iParts - 1
                ' Values are rounded to two decimals and the signs alternate: b flips before the
                ' test, so index 0 stays positive and index 1 is negated. With a highest name of
                ' SVG1, "5,3.456" becomes "SVG2, 5, -3.46".
                saDS(i) = Trim$(Str$(Math.Round(Val(saDS(i)), 2)))
                b = Not b
                If b = True Then saDS(i) = "-" & saDS(i)
            Next i
            sTemp = vbNullString
            For i = 0 To iParts - 1
                sTemp = sTemp & saDS(i) & ", "
            Next i
            sTemp = Left$(sTemp, Len(sTemp) - 2)
            iMax = iMax + 1
            sNew = "SVG" & iMax & ", " & sTemp
            iLinetypes = iLinetypes + 1
            ReDim Preserve sNumber(iLinetypes)
            sNumber(iLinetypes) = sNew
            prgGlobals.oProp(avIndex).SetLineStyles(sNumber)
            GetLineStyle = iLinetypes
        End If
    End Function

    ''' <summary>
    ''' Replaces every entry that is exactly "0.03" with "0" and rejoins with commas, so "0.03,2"
    ''' becomes "0,2". Entries are compared as text, so "0.030" is left as it is.
    ''' </summary>
    Private Function CorrectSVGLineStyle(ByVal sLineStyle As String) As String
        Dim saLineStyle() As String = Split(sLineStyle, ",")
        Dim i As Short

        For i = 0 To UBound(saLineStyle)
            If saLineStyle(i) = "0.03" Then
                saLineStyle(i) = "0"
            End If
        Next i

        ' Concatenating onto Nothing starts from an empty string; the final Left$ removes the
        ' trailing comma.
        sLineStyle = Nothing

        For i = 0 To UBound(saLineStyle)
            sLineStyle = sLineStyle & saLineStyle(i) & ","
        Next i

        sLineStyle = Left$(sLineStyle, Len(sLineStyle) - 1)

        CorrectSVGLineStyle = sLineStyle
    End Function

End Class

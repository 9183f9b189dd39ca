' Turns a command name and values read from input into drawing output through the dxf routines.
' Barthalitis picks one of four drawing routines by name. Each routine reads its numbers or file
' names in a fixed order through GetAsciiFileNum or GetAsciiFileTxt and stops as soon as a read
' sets problem to 1. GBox and AGWGOS1 draw dimensioned rectangles, and AGWGOS1 adds computed area
' and volume text through taktopoihse. MHKODO and MHKYDR read point records from text files into
' 200-entry arrays, draw a labelled table, and plot elevation lines above it against a datum one
' unit below the lowest elevation, with CenterTextV centring the table labels. The other
' CenterText routines, the RabdosType shapes and AcadCol are further small placement, outline and
' code-mapping helpers.
Namespace avConv
Module prgConv2

#Region "MHK"

    ''' <summary>
    ''' Runs the drawing of this region that Com names; -1 marks a name none of them has.
    ''' </summary>
    Public Sub Barthalitis(ByRef Com As String, ByRef problem As Short)
        ' The chosen routine receives problem by reference, so a value of 1 it sets on a failed
        ' read reaches the caller unchanged.
        If Com = "*GBOX" Then
            GBox(problem)
        ElseIf Com = "*AGWGOS1" Then
            AGWGOS1(problem)
        ElseIf Com = "*MHKODO" Then
            MHKODO(problem)
        ElseIf Com = "*MHKYDR" Then
            MHKYDR(problem)
        Else
            problem = -1
        End If
    End Sub

    ''' <summary>
    ''' Reads a length and then a width, stopping on problem = 1. Draws a closed rectangle with its
    ''' lower-left corner at the origin, dh along x and MaxL along y, plus two dimensions set 1 unit
    ''' outside it. For MaxL = 5 and dh = 3 the corners run (0,0), (0,5), (3,5), (3,0), the width
    ''' dimension lies on y = -1 and the height dimension on x = -1.
    ''' </summary>
    Public Sub GBox(ByRef problem As Short)
        Dim layerTehClass, dimKind As Short
        Dim MaxL As Single
        Dim dh As Single
        Dim zt, Zb, dL, db As Single
        Dim ps, cm, cr As Single
        Dim b, p As Single
        Dim r, g, c As Single
        Call GetAsciiFileNum(MaxL, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Call GetAsciiFileNum(dh, problem)
        If problem = 1 Then
            Exit Sub
        End If
        'REM Gewmetrikh provolh
        r = 0 : g = 0 : zt = 0 : Zb = 0
        'REM Gewmetrikh tomh A-A
        Call dxfLINE(zt, Zb, r, zt, MaxL, g)
        ' The segments chain end to start, so each begins where the last ended and the outline
        ' closes back at the origin; r and g are both 0 and fill the third coordinate.
        Call dxfLINE(zt, MaxL, g, dh, MaxL, r)
        Call dxfLINE(dh, MaxL, r, dh, Zb, g)
        Call dxfLINE(dh, Zb, g, zt, Zb, r)
        'REM Diastaseis
        layerTehClass = 0 : ps = 0.5 : cm = 0 : cr = 0 : b = 1
        ' b is the offset of both dimension lines from the box; dimKind, dL, db, p and c are never
        ' assigned before these calls, so they go in at their default of 0.
        Call PutDimension(layerTehClass, zt, Zb - b, zt + dh, Zb - b, _
dimKind, ps, cm, cr, dL, db, p, c)

        Call PutDimension(layerTehClass, zt - b, Zb, zt - b, Zb + MaxL, dimKind, ps, cm, cr, dL, db, p, c)

    End Sub

#End Region

    ''' <summary>
    ''' Reads five values in the order MaxL, B1, H1, D1, y1, stopping on problem = 1. Draws an outer
    ''' rectangle (B1 + 2·H1) by (D1 + 2·y1) with a B1 by D1 rectangle inset H1 from its left and
    ''' right sides and y1 from its bottom and top, then dimensions it and writes three computed
    ''' values below it.
    ''' </summary>
    Public Sub AGWGOS1(ByRef problem As Short)

        Dim j As Short, J1 As Short
        Dim B1 As Single, H1 As Single, D1 As Single, MaxL As Single
        Dim x1 As Single, y1 As Single, z1 As Single
        Dim y2 As Single
        Dim cm As Single
        Dim tx As Single, ty As Single, b As Single
        Dim p As Single
        Dim o As Single, t As Single
        Dim u As Single, s As String, s1 As String, s2 As String
        Dim f4 As Single
        Call GetAsciiFileNum(MaxL, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Call GetAsciiFileNum(B1, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Call GetAsciiFileNum(H1, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Call GetAsciiFileNum(D1, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Call GetAsciiFileNum(y1, problem)
        If problem = 1 Then
            Exit Sub
        End If

        REM Gewmetrikh tomh C-C
        x1 = 0 : z1 = 0 : y2 = 0
        Call dxfLINE(z1, y2, x1, z1 + B1 + 2 * H1, y2, x1)

        Call dxfLINE(z1 + B1 + 2 * H1, x1, y2, z1 + B1 + 2 * H1, y2 + D1 + 2 * y1, x1)

        Call dxfLINE(z1 + B1 + 2 * H1, y2 + D1 + 2 * y1, x1, z1, y2 + D1 + 2 * y1, x1)

        Call dxfLINE(z1, y2 + D1 + 2 * y1, x1, z1, y2, x1)

        ' Inner outline, shifted H1 across and y1 up, so the band between the rectangles is H1
        ' thick at the sides and y1 thick at top and bottom.
        Call dxfLINE(z1 + H1, y2 + y1, x1, z1 + H1 + B1, y2 + y1, x1)

        Call dxfLINE(z1 + H1 + B1, y2 + y1, x1, z1 + H1 + B1, y2 + y1 + D1, x1)

        Call dxfLINE(z1 + H1 + B1, y2 + y1 + D1, x1, z1 + H1, y2 + y1 + D1, x1)

        Call dxfLINE(z1 + H1, y2 + y1 + D1, x1, z1 + H1, y2 + y1, x1)

        REM Diastaseis kai keimeno
        b = 2 * (D1 + 2 * y1) * MaxL
        ' b is twice the outer height times the length, and f4 is the band area times the length.
        ' For B1 = 1, H1 = 0.2, D1 = 1.5, y1 = 0.25 and MaxL = 10, the outer area is 1.4 × 2.0 =
        ' 2.8 and the inner area is 1.5, so f4 = 13 and b = 2 × 2.0 × 10 = 40.
        f4 = ((B1 + 2 * H1) * (D1 + 2 * y1) - B1 * D1) * MaxL
        ' The three results become strings here, before MaxL is reused below, so the texts keep
        ' the length that was read.
        Call UsingText(2, b, s) : Call UsingText(2, f4, s1) : Call UsingText(2, MaxL, s2)

        j = 0 : o = 0.8 : t = 0 : u = y2 - 1
        ' Horizontal dimensions below the section: the left side band, the right side band, then
        ' the full width, which is passed o + 0.8 = 1.6 where the parts pass 0.8.
        Call PutDimension(j, z1, y2, z1 + H1, y2, J1, o, t, u, p, cm, ty, tx)
        Call PutDimension(j, z1 + H1 + B1, y2, z1 + 2 * H1 + B1, y2, J1, o, t, u, p, cm, ty, tx)
        Call PutDimension(j, z1, y2, z1 + 2 * H1 + B1, y2, J1, (o + 0.8), t, u, p, cm, ty, tx)

        j = 0 : o = 0.8 : t = z1 - 1 : u = y2
        ' Same pattern up the left side: bottom band, top band, then the full height, now with t
        ' set 1 left of the section and u at its base.
        Call PutDimension(j, z1, y2, z1, y2 + y1, J1, o, t, u, p, cm, ty, tx)
        Call PutDimension(j, z1, y2 + y1 + D1, z1, y2 + 2 * y1 + D1, J1, o, t, u, p, cm, ty, tx)
        Call PutDimension(j, z1, y2, z1, y2 + 2 * y1 + D1, J1, (o + 0.8), t, u, p, cm, ty, tx)

        ' From here MaxL is the padding width handed to taktopoihse, not the length.
        D1 = 0.2 : MaxL = 7
        ' The three lines stack 0.4 apart starting 3 units below the section, each value
        ' right-aligned to 7 characters.
        Call taktopoihse(MaxL, s2, Dgr(""), "m", z1, y2 - 3)
        Call taktopoihse(MaxL, s, Dgr("Παράπλευρη επιφάϋDια τοιχεί" & ChrW(&H81) & "E    :"), "m2", z1, y2 - 3.4)
        Call taktopoihse(MaxL, s1, Dgr("Συν" & ChrW(&H81) & "E. " & ChrW(&H81) & "E" & ChrW(&H81) & "E" & ChrW(&H81) & "Eσκυρ" & ChrW(&H81) & "Eέ" & ChrW(&H81) & "Eτο" & ChrW(&H81) & "E       :"), "m3", z1, y2 - 3.8)
    End Sub
    ''' <summary>
    ''' Right-aligns M by padding it on the left with spaces up to maxl characters, prefixes Msg,
    ''' appends a space and the unit, and writes the result at (X, Y) with size 0.2. M is ByRef, so
    ''' the caller's string ends up holding the whole line. For maxl = 7 and M = "13.00", dp = 2 and
    ''' M becomes Msg &amp; "  13.00 m3". A value longer than maxl gives a negative dp, which Space
    ''' rejects with an ArgumentException.
    ''' </summary>
    Sub taktopoihse(ByRef maxl As Single, ByRef M As String, ByRef Msg As String, ByRef unit As String, ByRef X As Single, ByRef Y As Single)
        Dim textStyle As String = "STANDARD", az As Single
        Dim dp As Single
        dp = maxl - Len(M)
        M = Space(dp) + M
        M = Msg + M + " " + unit
        az = 0
        Call dxfTEXT(X, Y, 0, 0.2, az, textStyle, M)
    End Sub
    ''' <summary>
    ''' Centres Msg between xs and xe on the line Ypos, taking each character as h wide. For xs = 0,
    ''' xe = 7, a 10-character Msg and h = 0.3, the text is 3 wide and starts at x = 2. Text wider
    ''' than the span starts left of xs.
    ''' </summary>
    Sub CenterTextH(ByRef xs As Single, ByRef xe As Single, ByRef Ypos As Single, ByRef Msg As String, ByRef h As Single)
        Dim textStyle As String = "STANDARD"
        Dim x1, r, w As Single, b As Single, pc As Single
        w = h
        r = (Len(Msg)) * w
        x1 = ((xe - xs - r) / 2) + xs
        b = 0 : pc = 0
        Call dxfTEXT(x1, Ypos, pc, h, b, textStyle, Msg)
    End Sub
    ''' <summary>
    ''' Centres both ways: x as in CenterTextH from the estimated width Len(Msg) × h, and y so that
    ''' a band of height h sits midway between ys and ye. dy holds the x position and dz holds the y
    ''' position.
    ''' </summary>
    Sub CenterTextHV(ByRef xs As Single, ByRef xe As Single, ByRef ys As Single, ByRef ye As Single, ByRef Msg As String, ByRef h As Single)
        Dim textStyle As String = "STANDARD"
        Dim w As Single, dx As Single, dy As Single, dz As Single, b As Single, pc As Single
        w = h
        dx = (Len(Msg)) * w
        dy = ((xe - xs - dx) / 2) + xs : dz = ((ye - ys - h) / 2) + ys : b = 0 : pc = 0
        Call dxfTEXT(dy, dz, pc, h, b, textStyle, Msg)
    End Sub
    ''' <summary>
    ''' Keeps x at xp and centres a band of height h between ys and ye. The table labels pass h =
    ''' 0.3, so for ys = 0.8 and ye = 2.4 the text sits at 0.8 + (1.6 − 0.3) / 2 = 1.45.
    ''' </summary>
    Sub CenterTextV(ByRef xp As Single, ByRef ys As Single, ByRef ye As Single, ByRef Msg As String, ByRef h As Single)
        Dim textStyle As String = "STANDARD"
        Dim dz, b, pc As Single
        dz = ((ye - ys - h) / 2) + ys : b = 0 : pc = 0
        Call dxfTEXT(xp, dz, pc, h, b, textStyle, Msg)
    End Sub
    ''' <summary>
    ''' Each RabdosType routine draws a fixed outline in drawing units from the anchor (X, Y) at
    ''' depth 0; this one is a straight 6-unit segment to the right.
    ''' </summary>
    Sub RabdosType1(ByRef X As Single, ByRef Y As Single)

        Dim xe, p As Single
        p = 0
        xe = X + 6
        Call dxfLINE(X, Y, p, xe, Y, p)

    End Sub
    ''' <summary>
    ''' 7 units long: level for 1, down 1 over the next unit, level for 3, back up, and level for
    ''' the last unit.
    ''' </summary>
    Sub RabdosType2(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 1, Y, p)
        Call dxfLINE(X + 1, Y, p, X + 2, Y - 1, p)
        Call dxfLINE(X + 2, Y - 1, p, X + 5, Y - 1, p)
        Call dxfLINE(X + 5, Y - 1, p, X + 6, Y, p)
        Call dxfLINE(X + 6, Y, p, X + 7, Y, p)


    End Sub
    ''' <summary>
    ''' Mirror of RabdosType2 about the line Y, raised 1 unit in the middle instead of lowered.
    ''' </summary>
    Sub RabdosType3(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 1, Y, p)
        Call dxfLINE(X + 1, Y, p, X + 2, Y + 1, p)
        Call dxfLINE(X + 2, Y + 1, p, X + 5, Y + 1, p)
        Call dxfLINE(X + 5, Y + 1, p, X + 6, Y, p)
        Call dxfLINE(X + 6, Y, p, X + 7, Y, p)
    End Sub
    ''' <summary>
    ''' Open box hanging 1.5 below Y: down, across 6, and back up, with the top side left undrawn.
    ''' </summary>
    Sub RabdosType4(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y - 1.5, p)
        Call dxfLINE(X, Y - 1.5, p, X + 6, Y - 1.5, p)   'Periwrasmos foudas
        Call dxfLINE(X + 6, Y - 1.5, p, X + 6, Y, p)

    End Sub
    ''' <summary>
    ''' Same open box as RabdosType4, but standing 1.5 above Y.
    ''' </summary>
    Sub RabdosType5(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1.5, p)
        Call dxfLINE(X, Y + 1.5, p, X + 6, Y + 1.5, p)   'Periwrasmos foudas
        Call dxfLINE(X + 6, Y + 1.5, p, X + 6, Y, p)

    End Sub
    ''' <summary>
    ''' Short corner, up 1.5 then right 1.5; RabdosType7, 8 and 9 draw the same L turned the other
    ''' ways.
    ''' </summary>
    Sub RabdosType6(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1.5, p)
        Call dxfLINE(X, Y + 1.5, p, X + 1.5, Y + 1.5, p)

    End Sub
    Sub RabdosType7(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 1.5, Y, p)
        Call dxfLINE(X + 1.5, Y, p, X + 1.5, Y - 1.5, p)

    End Sub
    Sub RabdosType8(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y - 1.5, p)
        Call dxfLINE(X, Y - 1.5, p, X + 1.5, Y - 1.5, p)

    End Sub
    Sub RabdosType9(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 1.5, Y, p)
        Call dxfLINE(X + 1.5, Y, p, X + 1.5, Y + 1.5, p)

    End Sub
    ''' <summary>
    ''' Up 1.5 then a 6-unit top edge, which is two of the three sides of RabdosType5.
    ''' </summary>
    Sub RabdosType10(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1.5, p)
        Call dxfLINE(X, Y + 1.5, p, X + 6, Y + 1.5, p)

    End Sub
    ''' <summary>
    ''' 6 along Y, then down 1.5 at the right end.
    ''' </summary>
    Sub RabdosType11(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 6, Y, p)
        Call dxfLINE(X + 6, Y, p, X + 6, Y - 1.5, p)
    End Sub

    ''' <summary>
    ''' Box open on its right: the bottom from right to left, the left side up 1.5, then the top
    ''' back out to X + 6.
    ''' </summary>
    Sub RabdosType12(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X + 6, Y, p, X, Y, p)
        Call dxfLINE(X, Y, p, X, Y + 1.5, p)
        Call dxfLINE(X, Y + 1.5, p, X + 6, Y + 1.5, p)
    End Sub
    ''' <summary>
    ''' Box open on its left, the opposite of RabdosType12.
    ''' </summary>
    Sub RabdosType13(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 6, Y, p)
        Call dxfLINE(X + 6, Y, p, X + 6, Y + 1.5, p)
        Call dxfLINE(X + 6, Y + 1.5, p, X, Y + 1.5, p)
    End Sub
    ''' <summary>
    ''' Closed 2 by 2 square with Y as its bottom edge.
    ''' </summary>
    Sub RabdosType14(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X + 2, Y, p)
        Call dxfLINE(X + 2, Y, p, X + 2, Y + 2, p)
        Call dxfLINE(X + 2, Y + 2, p, X, Y + 2, p)
        Call dxfLINE(X, Y + 2, p, X, Y, p)
    End Sub
    ''' <summary>
    ''' Unlike the others, this one is centred on the anchor itself, with dR = 1.2.
    ''' </summary>
    Sub RabdosType15(ByRef X As Single, ByRef Y As Single)
        Dim xe, p, dR As Single
        p = 0
        dR = 1.2
        Call dxfCIRCLE(X, Y, p, dR)
    End Sub
    ''' <summary>
    ''' Up 1.5, across 1, a short slope down to Y + 1, then level to X + 6; RabdosType17 is its
    ''' mirror below Y.
    ''' </summary>
    Sub RabdosType16(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1.5, p)
        Call dxfLINE(X, Y + 1.5, p, X + 1, Y + 1.5, p)
        Call dxfLINE(X + 1, Y + 1.5, p, X + 1.5, Y + 1, p)
        Call dxfLINE(X + 1.5, Y + 1, p, X + 6, Y + 1, p)
    End Sub
    Sub RabdosType17(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y - 1.5, p)
        Call dxfLINE(X, Y - 1.5, p, X + 1, Y - 1.5, p)
        Call dxfLINE(X + 1, Y - 1.5, p, X + 1.5, Y - 1, p)
        Call dxfLINE(X + 1.5, Y - 1, p, X + 6, Y - 1, p)
    End Sub
    ''' <summary>
    ''' Starts at Y + 1 rather than at the anchor: level for 4.5, a 0.5 rise, level to X + 6, then
    ''' down to Y.
    ''' </summary>
    Sub RabdosType18(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y + 1, p, X + 4.5, Y + 1, p)
        Call dxfLINE(X + 4.5, Y + 1, p, X + 5, Y + 1.5, p)
        Call dxfLINE(X + 5, Y + 1.5, p, X + 6, Y + 1.5, p)
        Call dxfLINE(X + 6, Y + 1.5, p, X + 6, Y, p)

    End Sub
    ''' <summary>
    ''' Like RabdosType18, but stepping down to Y + 0.5 and ending with a rise to Y + 2 at X + 6.
    ''' </summary>
    Sub RabdosType19(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y + 1, p, X + 4.5, Y + 1, p)
        Call dxfLINE(X + 4.5, Y + 1, p, X + 5, Y + 0.5, p)
        Call dxfLINE(X + 5, Y + 0.5, p, X + 6, Y + 0.5, p)
        Call dxfLINE(X + 6, Y + 0.5, p, X + 6, Y + 2, p)

    End Sub
    ''' <summary>
    ''' Gable: sides 1 unit high at X and X + 6, joined by two slopes that meet 2.5 above Y at the
    ''' middle. RabdosType21 hangs the same shape below Y, and RabdosType22 and 23 draw its left and
    ''' right halves.
    ''' </summary>
    Sub RabdosType20(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1, p)
        Call dxfLINE(X, Y + 1, p, X + 3, Y + 2.5, p)
        Call dxfLINE(X + 3, Y + 2.5, p, X + 6, Y + 1, p)
        Call dxfLINE(X + 6, Y + 1, p, X + 6, Y, p)
    End Sub

    Sub RabdosType21(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y - 1, p)
        Call dxfLINE(X, Y - 1, p, X + 3, Y - 2.5, p)
        Call dxfLINE(X + 3, Y - 2.5, p, X + 6, Y - 1, p)
        Call dxfLINE(X + 6, Y - 1, p, X + 6, Y, p)
    End Sub
    Sub RabdosType22(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X, Y, p, X, Y + 1, p)
        Call dxfLINE(X, Y + 1, p, X + 3, Y + 2.5, p)
    End Sub
    Sub RabdosType23(ByRef X As Single, ByRef Y As Single)
        Dim xe, p As Single
        p = 0
        Call dxfLINE(X + 3, Y + 2.5, p, X + 6, Y + 1, p)
        Call dxfLINE(X + 6, Y + 1, p, X + 6, Y, p)
    End Sub

    Public Sub AcadCol(ByRef I As Short, ByRef J As Short)
        If I = 1 Then
            J = 4
        End If
        If I = 2 Then
            J = 12
        End If
        If I = 3 Then
            J = 2
        End If
        If I = 4 Then
            J = 3
        End If
        If I = 5 Then
            J = 1
        End If
        If I = 6 Then
            J = 5
        End If
        If I = 7 Then
            J = 0
        End If
        If I = 8 Then
            J = 8
        End If
    End Sub

    ''' <summary>
    ''' Reads three strings in order: xx, which is later passed through Val and used as the vertical
    ''' scale; S, the point file; and s0, a second file of marks. Draws a 7-line label table 7 wide,
    ''' reads the point records, extends the table to the last distance, and plots two elevation
    ''' lines above it against a datum.
    ''' </summary>
    Public Sub MHKODO(ByRef problem As Short)

        Dim CHY(7) As Single, CHXL(6) As String
        Dim ONOM(200) As String, AP(200) As Single, KOT(200) As Single, NER(200) As Single
        ' CHY holds the heights of the seven table lines, which bound six label bands.
        CHY(1) = 0 : CHY(2) = 0.8 : CHY(3) = 2.4 : CHY(4) = 3.2 : CHY(5) = 4.8
        CHY(6) = 6.4 : CHY(7) = 8
        Dim dg As Single, Hf As Single, HG As Single, ttmhtxt As Single, Ik As Single, j As Single
        Dim b As Single, L As Single, m As Single, PXK As Single, Px As Single, Ysx As Single, Ysk As Single
        Dim ta As Single, tb As Single, w As Single, z As Single, HS As Single, ps As Single, cm As Single, cr As Single
        Dim D1 As Single, k1 As Single, D2 As Single, K2 As Single, D3 As Single, k3 As Single, pc As Single
        Dim thm As Single, y As Single, xth As Single, xr As Single, ro As Single, b1 As Single
        Dim j1 As String, j2 As String, j3 As String, j4 As String, j5 As String, j6 As String, xxj As String
        Dim lineColor As Short, lineType As Short
        Dim TEXTSTYLE As String = "STANDARD"
        Dim xx As String

        Call GetAsciiFileTxt(xx, problem)
        If problem = 1 Then
            Exit Sub
        End If
        Dim S As String

        Call GetAsciiFileTxt(S, problem)      'Epistrefei to 1 ONOMA TOY 1OY ARXEIOY
        If problem = 1 Then
            Exit Sub
        End If

        Dim s0 As String
        Call GetAsciiFileTxt(s0, problem) 'Opio arxewio kai paw na to diabasw
        If problem = 1 Then
            Exit Sub
        End If
        CHXL(1) = Dgr("XΙΛΙΟΜΕΤΡΗΣΗ")
        CHXL(2) = Dgr("ΑΠΟΣΤΑΣΕΙΣ ΑΠΟ ΑΡΧΗ")
        CHXL(3) = Dgr("ΑΠΟΣΤΑΣΕΙΣ ΜΕΤΑΞΥ")
        CHXL(4) = Dgr("Δ Ι Α Τ Ο Μ Ε Σ")
        CHXL(5) = Dgr("ΥΨΟΜΕΤΡΑ ΕΔΑΦΟΥΣ")
        CHXL(6) = Dgr("ΥΨΟΜΕΤΡΑ ΕΡΥΘΡΑΣ")
        L = 7
        For Ik = 1 To 7
            b = 0
            ' Hf is still 0 here; it is first assigned at the Val line further down.
            Call dxfLINE(b, CHY(Ik), Hf, L, CHY(Ik), Hf)
        Next Ik
        b = 0 : D1 = 0 : D2 = 0
        Call dxfLINE(b, D1, Hf, D2, CHY(7), Hf)
        D2 = 0
        Call dxfLINE(L, D2, Hf, L, CHY(7), Hf)
        'TEXTS
        For Ik = 1 To 6
            ' Band Ik, between CHY(Ik) and CHY(Ik + 1), gets label CHXL(Ik) centred vertically at
            ' x = 0.6 with size 0.3.
            D2 = 0.6 : D1 = 0.3
            Call CenterTextV(D2, CHY(Ik), CHY(Ik + 1), CHXL(Ik), D1)
        Next Ik
        Ik = 0
        ' A result of 1 from FnExist ends the routine with problem = 1 after the table has already
        ' been drawn.
        If FnExist(S) = 1 Then
            problem = 1 : Exit Sub
        End If
        FileOpen(3, S, OpenMode.Input)
        ' Each record is four comma-separated fields: a name, a distance, then the values stored
        ' in KOT and NER. Entries fill from 1, so a 201st record runs past the arrays' upper bound
        ' of 200 and throws an IndexOutOfRangeException.
        Do Until EOF(3)
            Input(3, j6)
            Input(3, ttmhtxt) : Input(3, dg) : Input(3, thm)
            Ik = Ik + 1
            ONOM(Ik) = j6 : AP(Ik) = ttmhtxt : KOT(Ik) = dg : NER(Ik) = thm
        Loop
        FileClose(3)
        ' j is the record count. With no records the scans do not run, the lows stay at 9999, and
        ' the datum becomes 9998.
        j = Ik : HG = 9999 : HS = -9999 : ro = 9999 : xr = -9999
        For Ik = 1 To j
            If HG > KOT(Ik) Then
                HG = KOT(Ik)
            End If
            If HS < KOT(Ik) Then
                HS = KOT(Ik)
            End If
            If ro > NER(Ik) Then
                ro = NER(Ik)
            End If
            If xr < NER(Ik) Then
                xr = NER(Ik)
            End If
        Next Ik
        ' The datum is one below the whole-number floor of the lower of the two minima. A lowest
        ' value of 102.37 gives Int = 102 and a datum of 101; −3.2 gives −4 and then −5, since Int
        ' rounds down.
        If HG < ro Then
            ttmhtxt = HG
        Else
            ttmhtxt = ro
        End If
        ttmhtxt = Int(ttmhtxt) - 1
        ' From here L = 8 is the x where distance 0 sits, 1 unit right of the label table's edge
        ' at 7, and each distance unit spans one drawing unit across.
        L = 8 : m = 2
        Call UsingText(m, ttmhtxt, xxj)
        D2 = 0.5 : D1 = CHY(7) + 0.2 : k1 = 0.3 : K2 = 0
        j1 = Dgr("Ηαναφ ")

        ' The datum caption and its value go just above the table top, at x = 0.5 and x = 3.5.
        Call dxfTEXT(D2, D1, Hf, k1, K2, TEXTSTYLE, j1)

        K2 = 3.5 : D1 = CHY(7) + 0.2 : k1 = 0.3 : D2 = 0
        Call dxfTEXT(K2, D1, Hf, k1, D2, TEXTSTYLE, xxj)

        '#STROFI
        For Ik = 1 To 7
            ' The table lines continue from L to L + AP(j), the last record's distance, with
            ' vertical edges at both ends.
            k1 = L + AP(j)
            Call dxfLINE(L, CHY(Ik), Hf, k1, CHY(Ik), Hf)
        Next Ik
        Call dxfLINE(L, CHY(1), Hf, L, CHY(7), Hf)
        k1 = L + AP(j) : D1 = L + AP(j)
        Call dxfLINE(k1, CHY(1), Hf, D1, CHY(7), Hf)

        ' xx is replaced by its Val, which then scales every height: a value plots at CHY(7) +
        ' (value − datum) × scale. With datum 101, KOT = 105 and scale 0.5, the point sits at 8 +
        ' 4 × 0.5 = 10.
        xx = Val(xx) : Hf = 0

        D1 = j - 1
        ' Joins consecutive records, so j records give j − 1 segments: KOT with lineColor 4, then
        ' NER with lineColor 8.
        For Ik = 1 To D1
            z = L + AP(Ik) : Ysx = CHY(7) + (KOT(Ik) - ttmhtxt) * xx
            HS = L + AP(Ik + 1) : Ysk = CHY(7) + (KOT(Ik + 1) - ttmhtxt) * xx
            k3 = 1 : lineType = 0

            lineColor = 4 : Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)

            z = L + AP(Ik) : Ysx = CHY(7) + (NER(Ik) - ttmhtxt) * xx
            HS = L + AP(Ik + 1) : Ysk = CHY(7) + (NER(Ik + 1) - ttmhtxt) * xx
            lineColor = 8 : Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)
        Next Ik
        '# GRAMMES FERE
        D1 = j
        ' Draws a vertical at each record from the table top up to the higher of KOT and NER.
        ' After the loop, thm holds the last record's higher value.
        For Ik = 1 To D1
            If KOT(Ik) > NER(Ik) Then
                thm = KOT(Ik)
            Else
                thm = NER(Ik)
            End If
            z = L + AP(Ik) : Ysx = CHY(7)
            HS = L + AP(Ik) : Ysk = CHY(7) + (thm - ttmhtxt) * xx

            Call dxfLINE(z, Ysx, Hf, HS, Ysk, Hf)
        Next Ik
        D2 = L + AP(j)
        Call dxfLINE(L, CHY(7), Hf, D2, CHY(7), Hf)
        k1 = CHY(1) + 0.3 : D2 = L + AP(j) : K2 = CHY(1) + 0.3
        Call dxfLINE(L, k1, Hf, D2, K2, Hf)
        k1 = Int(AP(1))
        K2 = Int(AP(j))
        ' Walks every whole distance from the first record's to the last's and marks each multiple
        ' of 50 with a small circle and a label split into thousands and remainder. Str pads
        ' non-negative numbers with a leading space, so 1250 reads " 1+ 250".
        For Ik = k1 To K2
            If Int(Ik / 50) * 50 = Ik Then
                D2 = L + Ik : D1 = CHY(1) + 0.3 : k3 = 0.1
                Call dxfCIRCLE(D2, D1, Hf, k3)
                xth = Int(Ik / 1000) : j4 = Str(xth) : j3 = Str(Ik - xth * 1000) : j5 = j4 + "+" + j3
                D2 = L + Ik - 0.6 : D1 = CHY(1) + 0.4 : k3 = 0.2 : xr = 0
                Call dxfTEXT(D2, D1, Hf, k3, xr, TEXTSTYLE, j5)
            End If
        Next Ik
        '#STHLES-D1AMETROI
        xr = j
        ' For each record, draws a short tick across band 3 to 4. Each value is formatted by
        ' UsingText2 with 2 and 6 and written 0.45 above its band's lower line, 0.04 left of the
        ' record's x, with 90 as the fifth argument: KOT in band 6, NER in band 5, the name in
        ' band 4 and the distance in band 2.
        For Ik = 1 To xr
            m = 2 : xth = 6
            D2 = L + AP(Ik) : D1 = L + AP(Ik)
            Call dxfLINE(D2, CHY(3), Hf, D1, CHY(4), Hf)
            Call UsingText2(m, KOT(Ik), j1, xth) : Call UsingText2(m, NER(Ik), j4, xth) : Call UsingText2(m, AP(Ik), j3, xth)

            tb = (90) : z = 0.45 : y = -0.04
            D2 = L + AP(Ik) + y : D1 = CHY(6) + z : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j1)
            D2 = L + AP(Ik) + y : D1 = CHY(5) + z : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j4)

            D2 = L + AP(Ik) + y : D1 = CHY(4) + z : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, ONOM(Ik))
            D2 = L + AP(Ik) + y : D1 = CHY(2) + z : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j3)

            ' The gap AP(Ik + 1) − AP(Ik) is written in band 3, 0.6 left of the midpoint of the
            ' pair, with 0 as the fifth argument; the last record has no following gap.
            If Ik < j Then
                D1 = L + (AP(Ik) + AP(Ik + 1)) / 2 : tb = CHY(3) + 0.3 : K2 = AP(Ik + 1) - AP(Ik)
                Call UsingText2(m, K2, j2, xth)
                K2 = D1 - 0.6 : D1 = 0.2 : k3 = 0
                Call dxfTEXT(K2, tb, Hf, D1, k3, TEXTSTYLE, j2)
            End If
        Next Ik
        '# ARXEIO D12
        If FnExist(s0) = 1 Then
            problem = 1 : Exit Sub
        End If

        FileOpen(3, s0, OpenMode.Input)

        tb = 90
        Do Until EOF(3)
            ' Each record is a distance followed by the rest of its line as text. It draws a
            ' lineType 7, lineColor 5 vertical from CHY(1) up to thm + 4 on the scale, and writes
            ' the text with 90 as the fifth argument, 12 units below that top.
            Input(3, D3) : j2 = LineInput(3)
            z = L + D3 : Ysx = CHY(1)
            HS = L + D3 : Ysk = CHY(1) + (thm + 4 - ttmhtxt) * xx
            k3 = 1.5 : lineType = 7 : lineColor = 5
            Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)

            Call dxfTEXT(z - 0.1, Ysk - 12, Hf, 0.2, tb, TEXTSTYLE, j2)

        Loop
        FileClose(3)
    End Sub
    ''' <summary>
    ''' Follows the MHKODO layout with eight bands. Reads the scale text S and then s0, the file
    ''' actually opened below, whose records carry a fifth value stored in ERY. Above the table it
    ''' plots KOT, KOT raised by ERY, and NER; the columns add NER − KOT in band 8.
    ''' </summary>
    Public Sub MHKYDR(ByRef problem As Short)

        Dim CHY(9) As Single, CHXL(8) As String
        Dim ONOM(200) As String, AP(200) As Single, KOT(200) As Single, NER(200) As Single, ERY(200) As Single
        CHY(1) = 0 : CHY(2) = 0.8 : CHY(3) = 1.6 : CHY(4) = 3 : CHY(5) = 3.8
        CHY(6) = 4.8 : CHY(7) = 6.4 : CHY(8) = 7.8 : CHY(9) = 9.2
        Dim dg As Single, Hf As Single, HG As Single, ttmhtxt As Single, Ik As Single, j As Single, thype As Single, mey As Single
        Dim b As Single, L As Single, m As Single, PXK As Single, Px As Single, Ysx As Single, Ysk As Single
        Dim ta As Single, tb As Single, w As Single, z As Single, HS As Single, ps As Single, cm As Single, cr As Single
        Dim D1 As Single, k1 As Single, D2 As Single, K2 As Single, D3 As Single, k3 As Single, pc As Single, ero As Single, bathos As Single, akr As Single
        Dim thm As Single, y As Single, xth As Single, xr As Single, ro As Single, b1 As Single
        Dim j1 As String, j2 As String, j3 As String, j4 As String, j5 As String, j6 As String
        Dim lineColor As Short, lineType As Short
        Dim TEXTSTYLE As String = "STANDARD", xx As String
        Dim S As String, s0 As String

        Call GetAsciiFileTxt(S, problem)
        If problem = 1 Then
            Exit Sub
        End If

        Call GetAsciiFileTxt(s0, problem)      'Epistrefei to 1 ONOMA TOY 1OY ARXEIOY
        If problem = 1 Then
            Exit Sub
        End If

        CHXL(1) = Dgr("ΔΙΑΜΕΤΡΟΙ - ΚΛΙΣΕΙΣ")
        CHXL(2) = Dgr("Χ Ι Λ Ι Ο Μ Ε Τ Ρ Η Σ Η")
        CHXL(3) = Dgr("ΑΠΟΣΤΑΣΕΙΣ ΑΠΟ ΑΡΧΗ")
        CHXL(4) = Dgr("ΑΠΟΣΤΑΣΕΙΣ ΜΕΤΑΞΥ")
        CHXL(5) = Dgr("Δ Ι Α Τ Ο Μ Ε Σ ")
        CHXL(6) = Dgr("ΥΨΟΜΕΤΡΑ ΕΔΑΦΟΥΣ")
        CHXL(7) = Dgr("ΥΨΟΜΕΤΡΑ ΡΟΗΣ   ")
        CHXL(8) = Dgr("Β Α Θ Η  Ρ Ο Η Σ")


        ' Table lines run from 0 to 7.5; later L = 8.5 puts distance 0 one unit right of the table
        ' edge.
        L = 7.5
        For Ik = 1 To 9
            b = 0
            Call dxfLINE(b, CHY(Ik), Hf, L, CHY(Ik), Hf)
        Next Ik
        b = 0 : D1 = 0 : D2 = 0
        Call dxfLINE(b, D1, Hf, D2, CHY(9), Hf)
        D2 = 0
        Call dxfLINE(L, D2, Hf, L, CHY(9), Hf)
        'TEXTS
        For Ik = 1 To 8
            D2 = 0.6 : D1 = 0.3
            Call CenterTextV(D2, CHY(Ik), CHY(Ik + 1), CHXL(Ik), D1)
        Next Ik
        Ik = 0
        If FnExist(s0) = 1 Then
            problem = 1 : Exit Sub
        End If
        FileOpen(3, s0, OpenMode.Input)
        ' Five comma-separated fields per record, with xx reused for the name field. As in MHKODO,
        ' entries start at 1 and a record beyond 200 overflows the arrays.
        Do Until EOF(3)
            Input(3, xx)
            Input(3, ttmhtxt) : Input(3, dg) : Input(3, thm) : Input(3, mey)
            Ik = Ik + 1
            ONOM(Ik) = xx : AP(Ik) = ttmhtxt : KOT(Ik) = dg : NER(Ik) = thm : ERY(Ik) = mey
        Loop
        FileClose(3)
        ' Bounds start at ±99999, and the datum is found as in MHKODO: one below Int of the lower
        ' minimum of KOT and NER.
        j = Ik : HG = 99999 : HS = -99999 : ro = 99999 : xr = -99999
        For Ik = 1 To j
            If HG > KOT(Ik) Then
                HG = KOT(Ik)
            End If
            If HS < KOT(Ik) Then
                HS = KOT(Ik)
            End If
            If ro > NER(Ik) Then
                ro = NER(Ik)
            End If
            If xr < NER(Ik) Then
                xr = NER(Ik)
            End If
        Next Ik
        If HG < ro Then
            ttmhtxt = HG
        Else
            ttmhtxt = ro
        End If
        ttmhtxt = Int(ttmhtxt) - 1
        L = 8.5 : m = 2
        Call UsingText(m, ttmhtxt, j1)
        D2 = 0.5 : D1 = CHY(9) + 0.2 : k1 = 0.3 : K2 = 0
        j5 = Dgr("Ηαναφ ")
        Call dxfTEXT(D2, D1, Hf, k1, K2, TEXTSTYLE, j5)

        K2 = 3.5 : D1 = CHY(9) + 0.2 : k1 = 0.3 : D2 = 0
        Call dxfTEXT(K2, D1, Hf, k1, D2, TEXTSTYLE, j1)

        '#STROFI
        For Ik = 1 To 9
            k1 = L + AP(j)
            Call dxfLINE(L, CHY(Ik), Hf, k1, CHY(Ik), Hf)
        Next Ik
        Call dxfLINE(L, CHY(1), Hf, L, CHY(9), Hf)
        k1 = L + AP(j) : D1 = L + AP(j)
        Call dxfLINE(k1, CHY(1), Hf, D1, CHY(9), Hf)

        ' S is replaced by its Val and scales every height above CHY(9).
        S = Val(S) : Hf = 0

        D1 = j - 1
        For Ik = 1 To D1
            z = L + AP(Ik) : Ysx = CHY(9) + (KOT(Ik) - ttmhtxt) * S
            HS = L + AP(Ik + 1) : Ysk = CHY(9) + (KOT(Ik + 1) - ttmhtxt) * S
            k3 = 1 : lineType = 0

            lineColor = 5 : Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)

            ' Both ends are raised by ERY of the segment's first record, so each segment runs
            ' parallel to the KOT segment beneath it.
            z = L + AP(Ik) : Ysx = CHY(9) + (KOT(Ik) + ERY(Ik) - ttmhtxt) * S
            HS = L + AP(Ik + 1) : Ysk = CHY(9) + (KOT(Ik + 1) + ERY(Ik) - ttmhtxt) * S
            lineColor = 5 : Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)

            z = L + AP(Ik) : Ysx = CHY(9) + (NER(Ik) - ttmhtxt) * S
            HS = L + AP(Ik + 1) : Ysk = CHY(9) + (NER(Ik + 1) - ttmhtxt) * S
            lineColor = 8 : Call DXFStyleLine(z, Ysx, Hf, HS, Ysk, Hf, lineColor, lineType, k3)

        Next Ik
        '# GRAMMES FERE
        D1 = j
        For Ik = 1 To D1
            If KOT(Ik) > NER(Ik) Then
                thype = KOT(Ik)
            Else
                thype = NER(Ik)
            End If
            z = L + AP(Ik) : Ysx = CHY(9)
            HS = L + AP(Ik) : Ysk = CHY(9) + (thype - ttmhtxt) * S
            Call dxfLINE(z, Ysx, Hf, HS, Ysk, Hf)
        Next Ik
        D2 = L + AP(j)
        Call dxfLINE(L, CHY(9), Hf, D2, CHY(9), Hf)
        k1 = CHY(2) + 0.3 : D2 = L + AP(j) : K2 = CHY(2) + 0.3
        ' Distance marks sit 0.3 above CHY(2), in band 2 rather than the bottom band, and use the
        ' same thousands-plus-remainder labels.
        Call dxfLINE(L, k1, Hf, D2, K2, Hf)
        k1 = Int(AP(1))
        K2 = Int(AP(j))
        For Ik = k1 To K2
            If Int(Ik / 50) * 50 = Ik Then
                D2 = L + Ik : D1 = CHY(2) + 0.3 : k3 = 0.1
                Call dxfCIRCLE(D2, D1, Hf, k3)
                mey = Int(Ik / 1000) : j4 = Str(mey) : j3 = Str(Ik - mey * 1000) : j5 = j4 + "+" + j3
                D2 = L + Ik - 0.6 : D1 = CHY(2) + 0.4 : k3 = 0.2 : xr = 0
                Call dxfTEXT(D2, D1, Hf, k3, xr, TEXTSTYLE, j5)
            End If
        Next Ik
        '#STHLES-D1AMETROI
        xr = j
        For Ik = 1 To xr
            m = 2 : mey = 6
            D2 = L + AP(Ik) : D1 = L + AP(Ik)
            Call dxfLINE(D2, CHY(4), Hf, D1, CHY(5), Hf)
            Call UsingText2(m, KOT(Ik), j2, mey) : Call UsingText2(m, NER(Ik), j1, mey) : Call UsingText2(m, AP(Ik), j6, mey)
            ' bathos is NER − KOT for each record, so it is negative wherever KOT is higher.
            bathos = NER(Ik) - KOT(Ik)
            Call UsingText2(m, bathos, j4, mey)
            ' Values sit 0.3 above their band's lower line, and NER sits 0.5 above: KOT in band 7,
            ' NER in band 6, the name in band 5, the distance in band 3 and bathos in band 8.
            tb = (90) : W = 0.3 : y = -0.04
            D2 = L + AP(Ik) + y : D1 = CHY(7) + W : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j2)
            D2 = L + AP(Ik) + y : D1 = CHY(6) + W + 0.2 : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j1)
            D2 = L + AP(Ik) + y : D1 = CHY(5) + W : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, ONOM(Ik))
            D2 = L + AP(Ik) + y : D1 = CHY(3) + W : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j6)
            D2 = L + AP(Ik) + y : D1 = CHY(8) + W : k3 = 0.2
            Call dxfTEXT(D2, D1, Hf, k3, tb, TEXTSTYLE, j4)
            ' The gap to the next record goes in band 4 and is placed as in MHKODO.
            If Ik < j Then
                D1 = L + (AP(Ik) + AP(Ik + 1)) / 2 : tb = CHY(4) + 0.3 : K2 = AP(Ik + 1) - AP(Ik)
                Call UsingText2(m, K2, j3, mey)
                K2 = D1 - 0.6 : D1 = 0.2 : k3 = 0
                Call dxfTEXT(K2, tb, Hf, D1, k3, TEXTSTYLE, j3)
            End If
        Next Ik
    End Sub
End Module
End Namespace

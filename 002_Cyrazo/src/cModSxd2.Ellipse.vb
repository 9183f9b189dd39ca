' Draws ellipses, circles and line-styled polylines, and reads a version value from the head of a
' file. PassMinScrView stores the world window and viewport in class fields. SxdEllipse reads
' those fields to drop ellipses that lie wholly off screen, then sends the shape to a DXF circle,
' an SVG circle, a fast circle polygon or ShowPolygonEllipse. passelxym stores the selection
' rectangle and flag that SxdEllipse uses when atr is -1 or -2. SetMakeVertEllipse arms vertex
' collection before drawing, and GetAreaEllipse reads back EArea and EVert afterwards.
' DrawStyleEllipse and DrawStyleShape lay a dash pattern along the perimeter, and both use the
' same centred-repeat arithmetic.
Option Strict Off
Option Explicit On
Partial Friend Class cModSxd2


    ''' <summary>
    ''' Returns 0 for an empty name or a missing file. Otherwise it reads the first 30 characters in
    ''' binary mode and passes them to sxdVer. Any runtime error resumes at the next statement, so
    ''' execution still reaches sxdVer.
    ''' </summary>
    Public Function GetCyrazoFileVer(ByRef sFile As String) As Single
        'returns the Avaxsess version by using only stream functions
        On Error GoTo ErrorFID
        If Len(sFile) = 0 Then Exit Function
        If IsFile(sFile) = False Then Exit Function

        Dim lFid As Short

        lFid = FreeFile
        Dim sItem As String
        ' FileGet into a String reads as many characters as the string already holds, so this
        ' preset length fixes the read at 30. Record number -1 reads from the current position,
        ' which is the start of the newly opened file.
        sItem = New String(Chr(0), 30)

        FileOpen(lFid, sFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

        FileGet(lFid, sItem, -1)
        FileClose(lFid)

        GetCyrazoFileVer = sxdVer(sItem)
        Exit Function
ErrorFID:
        Resume Next
    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub SetItemColor(ByRef atr As Short)
        ' Stores the colour attribute in iItemClr.
        iItemClr = atr
    End Sub
    Public Sub PassMinScrView(ByRef xminv1 As Integer, ByRef xmaxv1 As Integer, ByRef yminv1 As Integer, ByRef ymaxv1 As Integer, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single)

        ' Copies the pixel limits of the viewport into class fields, which the drawing code below
        ' reads.
        xminv = xminv1
        xmaxv = xmaxv1
        yminv = yminv1
        ymaxv = ymaxv1
        Equal4Single(Minx, Miny, Maxx, Maxy, Minx1, Miny1, Maxx1, Maxy1)
        Dim Nx As Single
        Dim Ny As Single

        ' The +1 counts pixels inclusively, so xminv 0 and xmaxv 799 give Nx 800 and danx 2/800 =
        ' 0.0025.
        Nx = xmaxv - xminv + 1
        Dim cnt As Single
        cnt = 2.0#
        If Nx <> 0.0# Then
            danx = cnt / Nx
        Else
            ' Nx is 0 only when xmaxv = xminv - 1. The scale is then set to 0 instead of dividing
            ' by zero.
            danx = 0.0#
        End If
        Ny = ymaxv - yminv + 1

        If Ny <> 0.0# Then
            dany = cnt / Ny
        Else
            dany = 0.0#
        End If


        ' dxww and dyww hold the world width and height of the window.
        dxww = Maxx - Minx
        dyww = Maxy - Miny
    End Sub
    Public Sub passelxym(ByRef selx1m As Single, ByRef selx2m As Single, ByRef sely1m As Single, ByRef sely2m As Single, ByRef OnlyCircleOn As Short)
        ' The selection rectangle is kept in world units. SxdEllipse orders it and converts it to
        ' pixels when atr is -1, and tests the ellipse centre against it at ComeHere.
        eselx1m = selx1m
        eselx2m = selx2m
        esely1m = sely1m
        esely2m = sely2m
        ' When atr is -2, SxdEllipse calls SetSelmxy only if OnlyCircle is 1.
        OnlyCircle = OnlyCircleOn
    End Sub
    '
    Public Sub ShowUnTransfEllipse(ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef aaR As Single, ByRef bbR As Single, ByRef ecx1 As Single, ByRef ecy1 As Single, ByRef ecx2 As Single, ByRef ecy2 As Single, ByRef atr As Short, ByRef iDrawPax As Short, ByRef iDrawStyle As Short, ByRef DivideArc As Short, ByRef sProperties() As String)
        'aaR As Single,bbR As Single,           'The length of two axes

        Dim mat2(3, 3) As Single
        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single, y2 As Single
        Dim Atransf As Short

        Const ix1 As Short = 0
        Const NumberOnly As Short = 0

        Dim AreaStr As String
        ' An identity matrix means no transform is applied.
        MATidn(mat2)

        x1 = ecx1
        y1 = ecy1
        x2 = ecx2
        y2 = ecy2
        Atransf = 0
        ' Arguments bind by position, so ix1 (0) fills Atransf, the local Atransf (0) fills
        ' ArcRange, NumberOnly (0) fills DxfOutOn and AreaStr fills sKey. The result is an
        ' untransformed full ellipse drawn to screen only. ecx1..ecy2 fill the ByRef el* bounds,
        ' so any reordering inside SxdEllipse is written back to the caller.
        SxdEllipse(xc, yc, zc, aaR, bbR, x1, y1, x2, y2, atr, iDrawPax, iDrawStyle, ecx1, ecy1, ecx2, ecy2, ix1, mat2, Atransf, DivideArc, NumberOnly, sProperties, AreaStr)
        Erase mat2
    End Sub
    Public Sub GetAreaEllipse(ByRef EllpseArea As Single, ByRef NewVrt As String)
        ' EArea and EVert are cleared and DivVertOn is reset, so each read starts the next
        ' collection empty.
        EllpseArea = EArea
        NewVrt = EVert
        DivVertOn = 0
        EVert = vbNullString
    End Sub
    '
    Public Sub SetMakeVertEllipse(ByRef MakeVertOn As Short, ByRef VRec As Short)
        ' Pairs with GetAreaEllipse: set the flag and record number here before drawing, then read
        ' the result afterwards.
        DivVertOn = MakeVertOn
        VertRec = VRec
        EVert = vbNullString
    End Sub
    '******************************
    'c Draw Ellipse Code
    '******************************
    Public Sub SxdEllipse(ByRef Bsx1 As Single, ByRef Bsy1 As Single, ByRef z0 As Single, ByRef BaRc As Single, ByRef BbRc As Single, ByRef Becx1 As Single, ByRef Becy1 As Single, ByRef Becx2 As Single, ByRef Becy2 As Single, ByRef atr As Short, ByRef pax As Short, ByRef iDrawStyle As Short, ByRef elx1 As Single, ByRef ely1 As Single, ByRef elx2 As Single, ByRef ely2 As Single, ByRef Atransf As Short, ByRef mat2(,) As Single, ByRef ArcRange As Short, ByRef DivideArc As Short, ByRef DxfOutOn As Short, ByRef sProperties() As String, ByRef sKey As String)
        '**************************************************************************************
        ' Note!! Begin Angle And End Angle,in all refference are in the CCW direction
        '**************************************************************************************
        'mat2(,) As Single,          'a frwt Matrix for Transforming Each Point
        Dim tacx As Single, tacy As Single
        Dim Newvalue As Short

        Dim xlpcenter As Short, ylpcenter As Short
        Dim sx1 As Single, sy1 As Single, xlp2 As Short
        Dim ylp2 As Short
        Dim pixx As Short, pixhx As Short, pixy As Short, pixhy As Short
        Dim xv1 As Short, yv1 As Short

        Dim iDrawPax1 As Short
        Dim iDrawStyle1 As Short
        Dim Gray As Short, Blue As Short
        Dim nverts1 As Single

        ' When drawing is skipped, the ByRef outputs are left untouched.
        If oDim(avIndex).SkipDraw Then Exit Sub
        SwapSingle(Becx1, Becy1, Becx2, Becy2)

        ' The current graph settings supply iDrawStyle1. That value, not the iDrawStyle argument,
        ' chooses the vertex count and whether culling happens.
        oModSxd(avIndex).GetCurrentGraphClretc(iDrawStyle1, Gray, iDrawPax1, DrawPax, DrawStyle, Blue)
        CPolyOn = 0

        Dim absamfixlocal As Single
        Dim Bsx1l As Single, Bsy1l As Single
        Dim BaRcl As Single, BbRcl As Single
        Dim Atransfl As Short

        ' The work uses local copies, so the translation and circle shortcuts below change the
        ' centre and radii without writing back through the ByRef arguments.
        Bsx1l = Bsx1
        Bsy1l = Bsy1
        BaRcl = BaRc
        BbRcl = BbRc
        Atransfl = Atransf
        DivIsOn = 0

        'Alpha angles  into The Bsx1l,Bsy1l

        If dim3 <> 0 Or iDrawStyle1 = 1 Or iDrawStyle1 = 3 Then
            ' 72 vertices gives a 5 degree step for 3D mode or styles 1 and 3. Otherwise 60
            ' vertices gives 6 degrees.
            nverts1 = 72
        Else
            nverts1 = 60
        End If

        ' An untransformed arc only copies its bounds out and draws nothing.
        If Atransfl = 0 And ArcRange = 1 Then
            elx1 = Becx1
            ely1 = Becy1
            elx2 = Becx2
            ely2 = Becy2
            GoTo 999
        End If
        If DivideArc <> 0 Then
            ' DivideArc overrides the vertex count, and a value below 2 draws nothing. DivIsOn
            ' also turns off the off-screen culling below.
            nverts1 = Fnr(DivideArc)
            If nverts1 < 2 Then GoTo 999
            DivIsOn = 1
        End If
        If Atransfl = 1 Then
            ' When Fnzero reports 1 for the diagonal minus 1 and for both off-diagonal terms, the
            ' linear part is identity and the matrix is a pure shift held in row 3. For example,
            ' offsets (5,-2) move a centre at (10,10) to (15,8).
            If Fnzero(mat2(1, 1) - 1) = 1.0# And Fnzero(mat2(2, 2) - 1) = 1.0# And Fnzero(mat2(2, 1)) = 1.0# And Fnzero(mat2(1, 2)) = 1.0# Then
                ' The shape is then drawn as untransformed.
                Atransfl = 0
                Bsx1l = Bsx1l + mat2(3, 1)
                Bsy1l = Bsy1l + mat2(3, 2)
                If ArcRange = 1 Then
                    elx1 = Becx1 + mat2(3, 1)
                    ely1 = Becy1 + mat2(3, 2)
                    elx2 = Becx2 + mat2(3, 1)
                    ely2 = Becy2 + mat2(3, 2)
                    GoTo 999
                End If
            Else
                'Only  A circle then do nor tranfromation
                If Fnzero(BaRcl - BbRcl) = 1.0# And ArcRange = 0 Then
                    tacx = Bsx1l + BaRcl
                    tacy = Bsy1l
                    FastTransForm2xy(tacx, tacy, mat2)
                    FastTransForm2xy(Bsx1l, Bsy1l, mat2)
                    oMath(avIndex).Distance(tacx, tacy, Bsx1l, Bsy1l, BaRcl)
                    BbRcl = BaRcl
                    Atransfl = 0
                End If
            End If
        End If

        Dim xCenterarc As Single, yCenterarc As Single
        Dim estart As Single, emax As Single
        If ArcRange = 0 Then
            '*******************************
            SwapSingle(elx1, ely1, elx2, ely2)
            'PAY ATTENTION elx2>elx1 and ely2>ely1
            '
            If oModSxd(avIndex).GetEraseOn() = 0 Then
                If DivIsOn = 0 And iDrawStyle1 = 0 Then
                    ' Culling uses the world window from PassMinScrView. It applies only when
                    ' erasing is off, division is off and the style is solid, and it exits when
                    ' the box lies wholly outside the window.
                    If elx2 < Minx Or ely2 < Miny Or elx1 > Maxx Or ely1 > Maxy Then Exit Sub
                End If
            End If

        ElseIf ArcRange = 1 Then
            '*******************************
            SwapSingle(estart, emax, xCenterarc, yCenterarc)
            ' The arc bounds start as inverted extremes (minimum 1e7, maximum -1e7). The
            ' transformed branch then passes them ByRef to ShowPolygonEllipse.
            elx2 = -10000000.0#
            elx1 = 10000000.0#
            ely2 = -10000000.0#
            ely1 = 10000000.0#
            '******************************
        End If
        'Check The limits I should integer the selection
        'windows

        'integer the atr variable for selection
        If atr = -1 Then
            ' A selection pass (atr -1) orders the selection rectangle and converts both corners
            ' to pixels.
            SwapSingle(eselx1m, esely1m, eselx2m, esely2m)
            oModSxd(avIndex).SxdIntPoint(eselx1m, esely1m, xlpcenter, ylpcenter)
            oModSxd(avIndex).SxdIntPoint(eselx2m, esely2m, xlp2, ylp2)
        End If

        ' Converting Minx,Miny and Minx+a,Miny+b to pixels and subtracting gives the radii in
        ' pixels.
        sx1 = Minx
        sy1 = Miny
        oModSxd(avIndex).SxdIntPoint(sx1, sy1, pixx, pixy)
        sx1 = Minx + BaRcl
        sy1 = Miny + BbRcl
        oModSxd(avIndex).SxdIntPoint(sx1, sy1, pixhx, pixhy)

        If pixx > 0 Then
            ' Both branches work out pixhx minus pixx. For example, pixx -20 and pixhx 30 give 50.
            absamfixlocal = Fnr(pixhx) - Fnr(pixx)
            pixhx = Fni(absamfixlocal)
        Else
            absamfixlocal = Fnr(pixhx) + Fnr(-pixx)
            pixhx = Fni(absamfixlocal)
        End If
        If pixy > 0 Then
            absamfixlocal = Fnr(pixhy) - Fnr(pixy)
            pixhy = Fni(absamfixlocal)
        Else
            absamfixlocal = Fnr(pixhy) + Fnr(-pixy)
            pixhy = Fni(absamfixlocal)
        End If
        ' ********************************************
        ' PixHx . pixhy up to here have the center point Width And hblock from the origin of axes.
        ' using Them i can optimize excluding outside the screen part of smallddept ellipse.
        ' ********************************************
        'lpcenter,ylpcenter up to here handels the new borders of 2d section
        '
        oModSxd(avIndex).SxdIntPoint(Bsx1l, Bsy1l, xv1, yv1)
        ' The untransformed path can also export. DXF output happens only outside repaint and
        ' handles jobs, and SVG output happens whenever WriteToSVG is set.
        If Atransfl = 0 Then    'if.Atransf=0 Then horis exoume dimcircinto
            If (DxfOutOn = 1 And Not oDim(avIndex).RePaintOn And Not oDim(avIndex).fHandlesJob) Or oDim(avIndex).WriteToSVG Then
                ' Equal radii become a native circle entity. Unequal radii become a polygon, with
                ' DivVertOn held at -1 only for that call.
                If BaRcl = BbRcl Then
                    'setip to draw Pointintd on DXF or svg or wmf
                    If DxfOutOn = 1 Then
                        'setip to draw a circle on DXF
                        oModCyrazo(avIndex).dxfCIRCLE(Bsx1l, Bsy1l, z0, BaRcl)
                    ElseIf oDim(avIndex).WriteToSVG = True Then
                        oCyrazo(avIndex).oSVG.AddCircle(sKey, Bsx1l, Bsy1l, BaRcl, -1, oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth(), iDrawStyle)
                    End If
                Else
                    'Draw polygon represents an ellipse
                    '*****************
                    DivVertOn = -1
                    '*****************
                    'There put the new appx. arc
                    'this arc will put later
                    'Transform the new arc from
                    'original arc
                    ShowPolygonEllipse(Bsx1l, Bsy1l, BaRcl, BbRcl, Atransfl, mat2, nverts1, atr, pax, iDrawStyle, sProperties, sKey, 0, 0, 0, 0, 0)
                    DivVertOn = 0
                End If
            End If
            ' ftojo is 1 and tsel* hold the bounds only while the on-screen draw runs.
            ftojo = 1
            tselx1 = elx1
            tsely1 = ely1
            tselx2 = elx2
            tsely2 = ely2
            Const NewColor As Short = 0
            Const xarxiko As Short = 0
            ' SVG output skips screen drawing, because the shape was already written above.
            If Not oDim(avIndex).WriteToSVG Then
                ' Equal pixel radii with solid style and no WMF export take the faster circle
                ' polygon. Every other case goes through ShowPolygonEllipse.
                If pixhx = pixhy And iDrawStyle = 0 And Not oDim(avIndex).WMFExport Then
                    Dim asx1 As Single, asy1 As Single
                    MakeShowPolygon(NewColor, xarxiko, Bsx1l, Bsy1l, asx1, asy1, BaRcl, nverts1, atr, sProperties, sKey)
                Else
                    ShowPolygonEllipse(Bsx1l, Bsy1l, BaRcl, BbRcl, Atransfl, mat2, nverts1, atr, pax, iDrawStyle, sProperties, sKey, 0, 0, 0, 0, 0)
                End If
            End If
            ftojo = 0
            ' A selected pass (atr -2) records the centre and radii only when OnlyCircle is 1.
            ' Otherwise it jumps to the end.
            If atr = -2 Then
                If OnlyCircle <> 1 Then GoTo 999
                oModSxd(avIndex).SetSelmxy(Bsx1l, Bsy1l, BaRcl, BbRcl)
                Exit Sub
            End If
            'This handels the minimun deltaR circuing was by
            'casxima h,pou tha partei (paxaperatw h paxaperatt)
            'Two cases one where is a literal circle
        Else
            ' A transformed ellipse smaller than a pixel is not drawn. It still goes to the
            ' selection test at ComeHere.
            If pixhx <= 0 And pixhy <= 0 Then
                Newvalue = 1
                GoTo ComeHere
            End If
            '
            ftojo = 1
            tselx1 = elx1
            tsely1 = ely1
            tselx2 = elx2
            tsely2 = ely2
            If DxfOutOn = 1 Then DivVertOn = -1
            '*****************************************************************
            ShowPolygonEllipse(Bsx1l, Bsy1l, BaRcl, BbRcl, Atransfl, mat2, nverts1, atr, pax, iDrawStyle, sProperties, sKey, ArcRange, elx2, elx1, ely2, ely1)
            If DxfOutOn = 1 Then DivVertOn = 0
            'end ellipse from screen
            ftojo = 0
            If atr = -2 Then
                If OnlyCircle <> 1 Then GoTo 999
                oModSxd(avIndex).SetSelmxy(Bsx1l, Bsy1l, BaRcl, BbRcl)
                Exit Sub
            End If
        End If

        ' Paths that jump to 999 leave DivIsOn as it was set. The next call resets it at its
        ' start.
        DivIsOn = 0 'if it is on draw point only and arc angle
        Exit Sub
ComeHere:
        ' atr is ByRef, so turning it into -2 tells the caller that this tiny ellipse's centre
        ' lies inside the selection rectangle.
        If atr = -1 And FnrSingle(Bsx1l, Bsy1l, eselx1m, esely1m, eselx2m, esely2m) = 1.0# Then
            atr = -2
            'In Case of a selected entitie I Draw it.else pass
        End If
        If Newvalue <> 1 Then
            ' The only jump to ComeHere sets Newvalue to 1, so the message appears only if this
            ' label is reached some other way.
            MsgBox("chkoriako_Ret error at SxdEllipse")
        End If

999:
    End Sub
    '
    Public Function DrawStyleEllipse(ByRef xc As Single, ByRef yc As Single, ByRef aR As Single, ByRef bR As Single, ByRef nVert As Short, ByRef atr As Short, ByRef pax As Short, ByRef iDrawStyle As Short, ByRef iTrans As Short, ByRef mat2d(,) As Single) As Boolean
        'theta values between EaMaxIndex and EaMinIndex.
        Dim Delta1 As Single, x0 As Single, y0 As Single
        Dim kk As Integer, K As Integer, jj As Integer
        Dim AngleSpace As Single

        Dim sCosTheta As Single, sSinTheta As Single, kFores As Integer
        Dim sTree As Single
        Dim sAngf As Single
        Dim xNew1 As Single, yNew1 As Single, xNew2 As Single, yNew2 As Single
        Dim xa1 As Single, ya1 As Single, xa2 As Single, ya2 As Single

        ' Treats the perimeter as a straight line unrolled along x, lays the dash pattern along
        ' it, and maps each position back to an angle on the ellipse.
        If oDim(avIndex).SkipDraw Then Exit Function
        'get the styles only once the first time
        If maxStyle = 0 Then GetLtype()
        ' A style above maxStyle returns False, the default value.
        If iDrawStyle > maxStyle Then Exit Function


        Dim perxc As Single
        Dim s1 As Single
        perxc = oMath(avIndex).EllipsePerimeter(aR, bR)
        ' This converts length to degrees. A perimeter of 100 gives 3.6 degrees per unit, so
        ' position 25 maps to 90 degrees.
        sAngf = 360 / perxc 'is the angle in degrees for on unit of lenth
        ' AngleSpace is a length: the longest arc drawn as one chord. A zero perimeter gives 0 and
        ' exits.
        AngleSpace = perxc / nVert  'the angle between two succesive nVert
        If AngleSpace = 0 Then Exit Function

        Dim delta, y2, x2, teta As Single

        delta = perxc
        ' kFores counts whole pattern repeats, and sTree is half the leftover. With a perimeter of
        ' 100 and a scaled pattern of 30, kFores is 3 and sTree is 5, so the pattern sits centred.
        kFores = CType(Int(perxc / (LLn(iDrawStyle) * LtypeScl)), Integer)  'Number of repetitions of operation.

        sTree = (perxc - kFores * LLn(iDrawStyle) * LtypeScl) / 2.0#
        'I calculates the early spaces and late  index
        'of input & inverse angle.
        Dim kk1 As Integer

        oMath(avIndex).LineInclination(delta, y2, x0, y0, x2)
        sCosTheta = oMath(avIndex).FnCos(x2)
        sSinTheta = oMath(avIndex).FnSin(x2)

        'Primary Definition Of Xa1 - Ya1 - xa2 - ya2 for the shape
        'the loopss will erase the previos calculated points.

        kFores = kFores + 2

        Equal4Single(xa1, ya1, xa2, ya2, x0, y0, delta, y2)
        ' A pattern too dense for the perimeter's screen size returns False without drawing
        ' anything.
        If kFores > CtrlUnitsX(perxc, avIndex) + 20 Then
            DrawStyleEllipse = False
            Exit Function
        End If
        'Divide the initial vector into several parts
        For K = 1 To kFores

            ' The first and last passes draw the half-leftover. Each middle pass walks every
            ' element of the pattern, scaled by LtypeScl.
            If K = 1 Or K = kFores Then
                s1 = sTree
                DrawStyleEllipseputTmhma(xa1, ya1, xa2, ya2, sCosTheta, sSinTheta, s1, Delta1, AngleSpace, teta, sAngf, xc, yc, aR, bR, xNew1, yNew1, xNew2, yNew2, iTrans, mat2d, atr, pax, kk, kk1)
            Else
                For jj = 1 To lType(iDrawStyle)
                    s1 = LtypNum(iDrawStyle, jj) * LtypeScl
                    DrawStyleEllipseputTmhma(xa1, ya1, xa2, ya2, sCosTheta, sSinTheta, s1, Delta1, AngleSpace, teta, sAngf, xc, yc, aR, bR, xNew1, yNew1, xNew2, yNew2, iTrans, mat2d, atr, pax, kk, kk1)
                Next
            End If
        Next


        ' True means the styled ellipse was drawn.
        DrawStyleEllipse = True

    End Function

    ''' <summary>
    ''' Moves the pen |dd| along the unrolled line. Only a non-negative dd draws, so negative
    ''' pattern entries act as gaps that still advance the pen. A dash up to sSmalTm long is one
    ''' chord. A longer dash is split into Int(dl/sSmalTm) chords plus one for the remainder, so dl
    ''' 25 with sSmalTm 10 gives two chords and a 5-unit one. kFores and K are the caller's
    ''' counters, reused here as scratch.
    ''' </summary>
    Private Sub DrawStyleEllipseputTmhma(ByRef xA1 As Single, ByRef yA1 As Single, ByRef xA2 As Single, ByRef yA2 As Single, ByRef sCosTheta As Single, ByRef sSinTheta As Single, ByRef dd As Single, ByRef dl As Single, ByRef sSmalTm As Single, ByRef Angle As Single, ByRef sAngf As Single, ByRef xc As Single, ByRef yc As Single, _
                                         ByRef aR As Single, ByRef bR As Single, ByRef xNew1 As Single, ByRef yNew1 As Single, ByRef xNew2 As Single, ByRef yNew2 As Single, ByRef iTrans As Short, ByRef mat2d(,) As Single, ByRef atr As Short, ByRef pax As Short, ByRef kFores As Integer, ByRef K As Integer)
        xA2 = xA1 + sCosTheta * Math.Abs(dd)
        yA2 = yA1 + sSinTheta * Math.Abs(dd)

        If dd >= 0 Then
            oMath(avIndex).Distance(xA1, yA1, xA2, yA2, dl)
            If dl <= sSmalTm Then
                Angle = sAngf * xA1
                DegreesToXY(xc, yc, Angle, aR, bR, xNew1, yNew1)
                Angle = sAngf * xA2
                DegreesToXY(xc, yc, Angle, aR, bR, xNew2, yNew2)
                ' Each chord's endpoints are transformed after they are mapped onto the ellipse,
                ' so the matrix acts on real ellipse points.
                If iTrans Then
                    oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                    oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                End If
                oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
            Else
                kFores = CType(Int(dl / sSmalTm), Integer)
                For K = 1 To kFores
                    Angle = sAngf * (xA1 + (K - 1) * sSmalTm)
                    DegreesToXY(xc, yc, Angle, aR, bR, xNew1, yNew1)
                    Angle = sAngf * (xA1 + K * sSmalTm)
                    DegreesToXY(xc, yc, Angle, aR, bR, xNew2, yNew2)
                    If iTrans Then
                        oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                        oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                    End If
                    oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                Next K
                If kFores * sSmalTm < dl Then
                    Angle = sAngf * (xA1 + kFores * sSmalTm)
                    DegreesToXY(xc, yc, Angle, aR, bR, xNew1, yNew1)
                    Angle = sAngf * xA2

                    DegreesToXY(xc, yc, Angle, aR, bR, xNew2, yNew2)
                    If iTrans Then
                        oMath(avIndex).Transform2xy(xNew1, yNew1, mat2d)
                        oMath(avIndex).Transform2xy(xNew2, yNew2, mat2d)
                    End If
                    oModSxd(avIndex).SxdLineEx(xNew1, yNew1, xNew2, yNew2, atr, pax, 0)
                End If

            End If

        End If
        ' The start point always advances, including after gaps.
        xA1 = xA2 : yA1 = yA2
    End Sub
    ''' <summary>
    ''' Maps an angle in degrees to a point: X is cx + sin θ·rx and Y is cy - cos θ·ry. For example,
    ''' θ 0 gives (cx, cy-ry) and θ 90 gives (cx+rx, cy).
    ''' </summary>
    Public Sub DegreesToXY(ByRef CenterX As Single, ByRef CenterY As Single, ByRef theta As Single, ByRef radiusX As Single, ByRef radiusY As Single, ByRef X As Single, ByRef Y As Single)
        X = CenterX - oMath(avIndex).FnSin(-theta) * radiusX
        Y = CenterY - oMath(avIndex).FnSin(90.0# + theta) * radiusY
    End Sub
    '----------------------------------------------------------------------------------------------
    Public Function DrawStyleShape(ByRef xV() As Single, ByRef yV() As Single, ByRef atr As Short, ByRef pax As Short, ByRef iDrawStyle As Short, ByRef iTrans As Short, ByRef mat2d(,) As Single, ByRef fShape As Boolean, ByRef fClosed As Boolean) As Boolean
        'theta values between EaMaxIndex and EaMinIndex.
        '
        'get the styles only once the first time
        If maxStyle = 0 Then GetLtype()
        Dim x0 As Single, y0 As Single
        Dim kk As Integer, jj As Integer
        Dim AngleSpace As Single

        ' A style above maxStyle returns False.
        If iDrawStyle > maxStyle Then Exit Function

        Dim nVert As Integer, xA2 As Single, yA2 As Single
        Dim sCosTheta As Single, sSinTheta As Single
        Dim sTree As Single
        Dim kFores1 As Integer

        Dim xt() As Single, yt() As Single
        ' The work uses clones, so closing the shape below never changes the caller's arrays.
        ' Indexing runs from 1 to UBound.
        xt = CType(xV.Clone, Single())
        yt = CType(yV.Clone, Single())
        nVert = UBound(xt)
        ' Fewer than two vertices returns False.
        If nVert < 2 Then Exit Function
        '*****************************************************************************
        'all ways here for ellipse and for freehand always centroid parallel
        '*****************************************************************************

        Dim xginon1 As Single
        Dim xginon2 As Single, ss As Single
        Dim x2 As Single
        Dim perim As Single, y2 As Single, delta As Single, teta() As Single
        Dim ikflores As Integer
        Dim kk1 As Integer
        Dim s1 As Single, yy1 As Single, xx2 As Single, xx1 As Single, yy2 As Single
        ' More than 500 vertices skips the pattern and draws plain segments, leaving out
        ' zero-length ones.
        If nVert > 500 Then
            '-----------------------------------------------------------------
            '---------------------------------------------------------------------------------
            For kk = 2 To nVert
                xx2 = xt(kk - 1) : yy2 = yt(kk - 1)
                xx1 = xt(kk) : yy1 = yt(kk)
                '-----------------------------------
                If iTrans <> 0 Then
                    oMath(avIndex).Transform2xy(xx2, yy2, mat2d)
                    oMath(avIndex).Transform2xy(xx1, yy1, mat2d)
                End If
                If Not fSamePoint(xx2, yy2, xx1, yy1) Then
                    oModSxd(avIndex).SxdLineEx(xx2, yy2, xx1, yy1, atr, pax, 0)
                End If

            Next
            DrawStyleShape = True

            Exit Function

        End If
        '
        '--------------------------------------------------------------------------------
        If fShape Then
            If fClosed Then
                ' A closed shape gets the first point appended only when the last point differs
                ' from it.
                If Not oMath(avIndex).IsSamePoint(xt(1), yt(1), xt(nVert), yt(nVert)) Then
                    nVert = nVert + 1
                    ReDim Preserve xt(nVert)
                    ReDim Preserve yt(nVert)
                    '********************************
                    xt(nVert) = xt(1)
                    yt(nVert) = yt(1)

                    '********************************
                End If
            Else
                '********************************
                xt(nVert) = xt(1)
                yt(nVert) = yt(1)

                '********************************
            End If
        End If
        'Check End Points
        '***************************
        '
        ReDim teta(nVert - 1)
        perim = 0.0#
        ' This sums the segment lengths into perim and stores each segment's inclination in teta
        ' for the helper.
        For kk = 2 To nVert
            oMath(avIndex).Distance(xt(kk - 1), yt(kk - 1), xt(kk), yt(kk), delta)
            perim = perim + delta
            oMath(avIndex).LineInclination(xt(kk), yt(kk), xt(kk - 1), yt(kk - 1), teta(kk - 1))
        Next
        ' A zero-length outline returns False.
        If perim = 0.0# Then Exit Function

        AngleSpace = perim
        ' The same centred-repeat arithmetic as DrawStyleEllipse, applied to the polyline length.
        kFores1 = CType(Int(perim / (LLn(iDrawStyle) * LtypeScl)), Integer)
        sTree = (perim - kFores1 * LLn(iDrawStyle) * LtypeScl) / 2.0#
        'I calculates the early spaces and late  index
        'of input & inverse angle.

        Dim aro As Integer, kk10 As Integer

        oMath(avIndex).LineInclination(AngleSpace, y2, x0, y0, x2)
        sCosTheta = oMath(avIndex).FnCos(x2)
        sSinTheta = oMath(avIndex).FnSin(x2)
        'Calculate the x2 - y2 Ordinate
        'Point on the line
        'Primar Definition Of xa1 - ya1 - xa2 - ya2 for the shape
        'the loopss will erase the previos calculated points.

        kFores1 = kFores1 + 2

        'Divide the initial vector into several Segments
        Dim y21 As Single, x21 As Single
        Equal4Single(x21, y21, xA2, yA2, x0, y0, AngleSpace, y2)

        ' Too many repeats for the screen size falls back to a plain polyline. It still returns
        ' True and still gets the end marks.
        If kFores1 > CtrlUnitsX(perim, avIndex) + 20 Then
            For kk = 2 To nVert
                xx2 = xt(kk - 1) : yy2 = yt(kk - 1)
                xx1 = xt(kk) : yy1 = yt(kk)
                If iTrans <> 0 Then
                    oMath(avIndex).Transform2xy(xx2, yy2, mat2d)
                    oMath(avIndex).Transform2xy(xx1, yy1, mat2d)
                End If
                oModSxd(avIndex).SxdLineEx(xx2, yy2, xx1, yy1, atr, pax, 0)
            Next kk
        Else
            For ikflores = 1 To kFores1
                ' The first and last passes draw the half-leftover, and the middle passes walk the
                ' scaled pattern elements.
                If ikflores = 1 Or ikflores = kFores1 Then
                    s1 = sTree
                    DrawStyleShapeputTmhma(x21, y21, xA2, yA2, sCosTheta, sSinTheta, s1, xginon1, xginon2, kk1, kk10, aro, ss, perim, kk, xt, yt, delta, teta, xx2, yy2, xx1, yy1, iTrans, mat2d, atr, pax)
                Else
                    For jj = 1 To lType(iDrawStyle)
                        s1 = LtypNum(iDrawStyle, jj) * LtypeScl
                        DrawStyleShapeputTmhma(x21, y21, xA2, yA2, sCosTheta, sSinTheta, s1, xginon1, xginon2, kk1, kk10, aro, ss, perim, kk, xt, yt, delta, teta, xx2, yy2, xx1, yy1, iTrans, mat2d, atr, pax)
                    Next
                End If
            Next
        End If

        'Joinment of first and end point of Shape
        'the terminal points of every shape are the terminal points of first vector
        xx2 = xt(1) : yy2 = yt(1)
        ' Start and end are the same point, so each call only marks the first and then the last
        ' vertex.
        xx1 = xt(1) : yy1 = yt(1)
        If iTrans <> 0 Then
            oMath(avIndex).Transform2xy(xx2, yy2, mat2d)
            oMath(avIndex).Transform2xy(xx1, yy1, mat2d)
        End If
        oModSxd(avIndex).SxdLineEx(xx2, yy2, xx1, yy1, atr, pax, 0)
        xx2 = xt(nVert) : yy2 = yt(nVert)
        xx1 = xt(nVert) : yy1 = yt(nVert)
        If iTrans <> 0 Then
            oMath(avIndex).Transform2xy(xx2, yy2, mat2d)
            oMath(avIndex).Transform2xy(xx1, yy1, mat2d)
        End If
        oModSxd(avIndex).SxdLineEx(xx2, yy2, xx1, yy1, atr, pax, 0)
        ' True is returned for both the patterned path and the plain fallback path.
        DrawStyleShape = True
    End Function

End Class

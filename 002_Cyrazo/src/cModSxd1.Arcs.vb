' Draws circular arcs through three picked points and records them as polyline segments, and also
' holds screen/drawing coordinate conversion, drawing-file switching and small command-line
' helpers. ShowArc3Points finds the circle with CircleFromThreePoints and then takes one of three
' routes: an ellipse preview, a one-arc curve record ordered by SwapStartEndArc, or
' MakeArc3Points. MakeArc3Points gets angles from FindRealAngle and walks the arc in steps,
' handing each segment to SetNewArcLine, which draws it and appends it to a cAddString.
' AddTojoToPolyline then copies those segments into polyStr, either forward or reversed.
' NearSxdIntPoint and NearSxdLngPoint map drawing points to the screen, while Nearsxdmousexy and
' the NearDrawUnits routines map back the other way.
Partial Friend Class cModSxd1
    ''' <summary>
    ''' Builds the arc through Start, End and NewX,NewY as short segments, drawing them and, unless
    ''' okadd1 is -1, collecting them in cAdd and appending them to polyStr. The sweep follows
    ''' angles around xc,yc or, when ArcCenter is 1, the vertices from GetArcVertices. A complete
    ''' sweep returns okadd1 as 1, and Startx..Endy always come back as the caller passed them.
    ''' </summary>
    Sub MakeArc3Points(ByRef xc As Single, ByRef yc As Single, ByRef zC As Single, ByRef r As Single, ByRef Startx As Single, ByRef Starty As Single, ByRef Endx As Single, ByRef Endy As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef ArcPoints As Single, ByRef polyStr As String, ByRef okadd1 As Short, ByRef atr As Short, ByRef ArcCenter As Short, ByRef sProperties() As String)
        'xc,Yc center in UCS ,r:radious,zc:z of uscpointer
        'X(K): Veritces' Array of Arc2points
        'Y(k): Vertices' Array Of Arc2points Or Leave Them Nothing if you wish
        'arcStartX, arcStarty, arcendx, arcendy; the two points in screen (in sxd screen)
        'NewX, Newy are the 3 point if there are given by the user
        'polystr=string to be polyline.
        'if okadd1=1 add the line in polyline
        'ArcCenter=1 = Arc with its center
        'ArcCenter=0 = Arc without its center
        Dim X() As Single
        Dim Y() As Single
        Dim Z() As Single
        Dim InverArc As Short
        Dim Alpha As Single
        Dim Beta As Single
        Dim Gamma As Single
        Dim delta As Single
        Dim P1x As Single
        Dim P1y As Single
        Dim i As Integer
        Dim ArcAngle As Single
        Dim tanaktis As Single
        Dim Tangle As Single
        Dim V3x As Single
        Dim V3y As Single
        Dim Xa As Single
        Dim yA As Single
        Dim xb As Single
        Dim yB As Single
        Dim getaddtostr As Short
        Dim zc0 As Single
        Dim zc1 As Single
        Dim podif As Single
        Dim jokadd1 As Short
        Dim kfora As Short
        Dim MaskArr As Short
        Dim cAdd As cAddString = New cAddString
        Dim j As Short
        Dim oldStartx As Single
        Dim oldStarty As Single
        Dim yess As Short
        cAdd.BeginAdd()
        ' The start point is saved before any swap so SetNewArcLine can tell which end the first
        ' segment touches and choose the append order.
        oldStartx = Startx
        oldStarty = Starty
        ' Zero segments means the default of 72, which gives 5-degree steps (360 / 72) in the
        ' angle sweep below.
        If ArcPoints = 0 Then
            ArcPoints = 72
        End If
        ' The third point is projected onto the chord's perpendicular bisector: xb,yB is the chord
        ' midpoint, Xa,yA lies 10 units from it at 90 degrees to the chord, and the foot V3x,V3y
        ' is the point passed to GetArcVertices with the two ends. If GetArcVertices returns zero,
        ' control falls through to the centre-based sweep.
        If ArcCenter = 1 Then
            prgGlobals.oMath(avIndex).LineCenter(Startx, Starty, Endx, Endy, xb, yB)
            prgGlobals.oMath(avIndex).LineInclination(Startx, Starty, Endx, Endy, Tangle)
            tanaktis = 10
            Tangle = Tangle + 90
            LibMath.PolarPoint(xb, yB, tanaktis, Tangle, Xa, yA)
            prgGlobals.oMath(avIndex).VertFromPointToLine(NewX, NewY, xb, yB, Xa, yA, V3x, V3y)
            'create selected part of vErtices
            j = prgGlobals.oMath(avIndex).GetArcVertices(Startx, Starty, Endx, Endy, V3x, V3y, CInt(ArcPoints), X, Y, Z, False)
            If j Then
                ' okadd1 codes: -4 and -3 set yess so every segment is also drawn, -3 then carries
                ' on as -2, and -2 sets MaskArr, which makes SetNewArcLine skip NewDrawLine, and
                ' turns okadd1 into 0.
                If okadd1 = -4 Then
                    'lastpoint in
                    yess = 1
                End If
                If okadd1 = -3 Then
                    okadd1 = -2
                    yess = 1
                End If
                If okadd1 = -2 Then
                    okadd1 = 0
                    MaskArr = 1
                End If
                ' Mode -1 only previews: the V3 marker, both end rays and the chord are drawn, and
                ' SetNewArcLine adds nothing to cAdd.
                If okadd1 = -1 Then
                    prgGlobals.oModSxd(avIndex).SxdLine(V3x, V3y, V3x, V3y, atr) 'arc cycle
                    prgGlobals.oModSxd(avIndex).SxdLine(V3x, V3y, Startx, Starty, atr) 'xord 1
                    prgGlobals.oModSxd(avIndex).SxdLine(V3x, V3y, Endx, Endy, atr) 'xord2
                    prgGlobals.oModSxd(avIndex).SxdLine(Startx, Starty, Endx, Endy, atr) 'arc cord
                End If
                ' Vertex 1 only seeds P1; from vertex 2 on, the first segment starts at
                ' Startx,Starty itself so the arc begins exactly at the picked point. A segment
                ' after which okadd1 is 0 ends the arc early.
                For i = 1 To UBound(X)
                    V3x = X(i)
                    V3y = Y(i)
                    If i = 2 Then
                        P1x = Startx
                        P1y = Starty
                    End If
                    If i > 1 Then
                        SetNewArcLine(P1x, P1y, V3x, zc0, V3y, zc1, okadd1, atr, cAdd, _
                                      oldStartx, oldStarty, kfora, MaskArr, jokadd1, sProperties, _
                                      yess)
                        If okadd1 = 0 Then
                            GoTo EndArc
                        End If
                    End If
                    P1x = V3x
                    P1y = V3y
                Next
                ' Reaching the end of the vertex list counts as a completed arc.
                okadd1 = 1
                GoTo EndArc
            End If
        End If
        ' Centre-based path: the same start bookkeeping and okadd1 decoding as above, with MaskArr
        ' and yess cleared first.
        oldStartx = Startx
        oldStarty = Starty
        MaskArr = 0
        yess = 0
        If okadd1 = -4 Then
            'lastpoint in
            yess = 1
        End If
        If okadd1 = -3 Then
            okadd1 = -2
            yess = 1
        End If
        If okadd1 = -2 Then
            okadd1 = 0
            MaskArr = 1
        End If

        ' Preview marker at the centre, radii to both ends and the chord, drawn only in mode -1.
        If okadd1 = -1 Then
            prgGlobals.oModSxd(avIndex).SxdLine(xc, yc, xc, yc, atr) 'arc cycle
            prgGlobals.oModSxd(avIndex).SxdLine(xc, yc, Startx, Starty, atr) 'xord 1
            prgGlobals.oModSxd(avIndex).SxdLine(xc, yc, Endx, Endy, atr) 'xord2
            prgGlobals.oModSxd(avIndex).SxdLine(Startx, Starty, Endx, Endy, atr) 'arc cord
        End If
        'find maximum angle and minimum
        FindRealAngle(Startx, Starty, xc, yc, Beta)
        FindRealAngle(Endx, Endy, xc, yc, Gamma)
        FindRealAngle(NewX, NewY, xc, yc, Alpha)
        ' The sweep always runs upward from Beta to Gamma, so a start angle above the end angle is
        ' handled by swapping the ends and marking the arc inverted.
        If Beta > Gamma Then
            InverArc = 1 'inverted arc
        Else
            InverArc = 0 'nomal arc
        End If
        'now must find real new start and new end in inverted arc
        If InverArc = 1 Then
            LibMath.Swap(Startx, Endx)
            LibMath.Swap(Starty, Endy)
            LibMath.Swap(Beta, Gamma)
        End If
        ' If the third point is not between the two angles, the arc must pass through 0 degrees:
        ' the ends are swapped again and Gamma gets 360 added. Example: start 350, end 10, third
        ' point 0; the first swap gives Beta 10, Gamma 350, Alpha 0 is below Beta, so the second
        ' gives Beta 350, Gamma 370 and InverArc back at 0.
        If Alpha > Gamma Or Alpha < Beta Then
            LibMath.Swap(Startx, Endx)
            LibMath.Swap(Starty, Endy)
            LibMath.Swap(Beta, Gamma)
            Gamma = 360 + Gamma
            If InverArc = 1 Then
                InverArc = 0
            Else
                InverArc = 1
            End If
        End If
        delta = 360 / ArcPoints
        zc0 = zC
        zc1 = zC
        getaddtostr = 0
        'now give stiol to points
        If Math.Abs(Gamma - Beta) <= delta Then
            delta = Math.Abs(Gamma - Beta) / (ArcPoints / 4)
        End If

        ' When Fnzero reports 1 for delta the sweep is skipped and only the closing segment below
        ' joins the last point to the end.
        If LibMath.Fnzero(delta) <> 1 Then
            For ArcAngle = Beta To Gamma Step delta
                ' The angle equal to Gamma is left out because the closing segment ends exactly at
                ' Endx,Endy; angles above 360 from the wrap case are brought back into range
                ' before cos and sin.
                If ArcAngle < Gamma Then
                    getaddtostr = getaddtostr + 1
                    podif = ArcAngle
                    If podif > 360 Then
                        podif = podif - 360
                    End If
                    V3x = xc + r * LibMath.FnCos(podif)
                    V3y = yc + r * LibMath.FnSin(podif)
                    ' As in the vertex path, the first computed point is replaced by the exact
                    ' start point for the first segment.
                    If getaddtostr = 2 Then
                        P1x = Startx
                        P1y = Starty
                    End If
                    If getaddtostr > 1 Then
                        SetNewArcLine(P1x, P1y, V3x, zc0, V3y, zc1, okadd1, atr, cAdd, _
                                                    oldStartx, oldStarty, kfora, MaskArr, jokadd1, sProperties, _
                                                    yess)
                        If okadd1 = 0 Then
                            GoTo EndArc
                        End If
                    End If
                    P1x = V3x
                    P1y = V3y
                End If
            Next ArcAngle
        End If
        ' Closes the arc at the exact end point, since the Single steps stop short of Gamma and
        ' rarely land on it.
        If P1x <> Endx Or P1y <> Endy Then
            V3x = Endx
            V3y = Endy
            SetNewArcLine(P1x, P1y, V3x, zc0, V3y, zc1, okadd1, atr, cAdd, _
                        oldStartx, oldStarty, kfora, MaskArr, jokadd1, sProperties, _
                        yess)
            If okadd1 = 0 Then
                GoTo EndArc
            End If
        End If
        ' A full sweep reports okadd1 as 1 to the caller, whatever mode it entered with.
        okadd1 = 1
EndArc:
        ' Undoes a single remaining swap; after two swaps InverArc is 0 and the ends are already
        ' in their original order.
        If InverArc = 1 Then
            LibMath.Swap(Startx, Endx)
            LibMath.Swap(Starty, Endy)
        End If
        ' In mode -1 nothing was collected, so polyStr is untouched; otherwise the collected
        ' segments are appended and cAdd is reset.
        If okadd1 <> -1 And cAdd.Length <> 0 Then
            AddTojoToPolyline(kfora, polyStr, cAdd)
            cAdd.BeginAdd()
        End If
    End Sub

    ''' <summary>
    ''' Handles one arc segment from x0,y0 to x1,y1: skips it when both ends coincide, records it in
    ''' cAdd unless okadd1 is -1 or -4, and draws it. givstr carries the caller's MaskArr, and mKind
    ''' receives 0 whenever NewDrawLine is called.
    ''' </summary>
    Private Sub SetNewArcLine(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef zc0 As Single, ByRef y1 As Single, ByRef zc1 As Single, ByRef okadd1 As Short, ByRef atr As Short, ByRef cAdd As cAddString, ByRef oldStartx As Single, ByRef oldStarty As Single, ByRef kfora As Short, ByRef givstr As Short, ByRef mKind As Short, ByRef sProperties() As String, ByRef yess As Short)
        Dim thirdb As Boolean
        If x0 = x1 And y0 = y1 Then
            Exit Sub
        End If
        ' kfora is decided only on the first recorded segment: 1 when it touches the caller's
        ' original start point, so AddTojoToPolyline keeps the order, and 0 so it reverses the
        ' blocks.
        If okadd1 <> -1 And okadd1 <> -4 Then
            If cAdd.Length = 0 Then
                'first string
                If (oldStartx = x0 And oldStarty = y0) Or (oldStartx = x1 And oldStarty = y1) Then
                    kfora = 1
                Else
                    kfora = 0
                End If
            End If
            If givstr = 0 Then 'for curve only
                thirdb = False 'for curve only
                mKind = 0
                NewDrawLine(mKind, x0, y0, zc0, x1, y1, zc1, sProperties, thirdb) 'for curve only
            End If
            ' The segment is passed end point first, start point second.
            prgGlobals.oModSxd2(avIndex).AddInPolylineAddstr(cAdd, x1, y1, zc1, x0, y0, zc0, okadd1) 'for line
        End If
        ' Screen drawing happens when givstr is 0 or yess was set by okadd1 -4 or -3, so mode -2
        ' collects segments without drawing them.
        If givstr = 0 Or yess = 1 Then 'for drawing lines
            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x0, y0, atr, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Appends the collected segments to polyStr, in order when kfora is 1 and otherwise as
    ''' 24-character blocks from last to first. Example: a 72-character cAdd is appended as blocks
    ''' 3, 2, 1.
    ''' </summary>
    Sub AddTojoToPolyline(ByRef kfora As Short, ByRef polyStr As String, ByRef cAdd As cAddString)
        Dim i As Single
        Dim pBlock As String
        If kfora = 1 Then
            polyStr = polyStr & cAdd.CurString()
        Else
            For i = cAdd.Length() / 24 To 1 Step -1
                pBlock = Mid(cAdd.CurString(), (i - 1) * 24 + 1, 24)

                polyStr = polyStr & pBlock
            Next i
        End If
        pBlock = Nothing
    End Sub
    ''' <summary>
    ''' Returns in theta the angle in degrees of X,Y seen from xc,yc, folded into 0 to 360 by
    ''' quadrant; when FnzeroD reports xc - X as zero it starts from 90. Example: centre 0,0 and
    ''' point -10,10 gives arctangent -45, absolute 45, and the X&lt;xc, Y&gt;=yc branch makes it
    ''' 135; point 0,-10 gives 90, then 270.
    ''' </summary>
    Sub FindRealAngle(ByRef X As Single, ByRef Y As Single, ByRef xc As Single, ByRef yc As Single, ByRef theta As Single)
        If LibMath.FnzeroD(xc - X) = 1 Then
            theta = 90
        Else
            theta = LibMath.FnArcTan((yc - Y) / (xc - X))
        End If
        theta = Math.Abs(theta)
        If X >= xc And Y < yc Then
            theta = 360 - theta
        ElseIf X < xc And Y < yc Then
            theta = 180 + theta
        ElseIf X < xc And Y >= yc Then
            theta = 180 - theta
        End If
    End Sub
    ''' <summary>
    ''' Returns True when a test point is not among the 72 arc vertices from GetArcVertices for
    ''' start to end around xc,yc, and ShowArc3Points then writes the ends in reverse. The test
    ''' point lies halfway between Pxe,Pye and the chord midpoint that the second LineCenter call
    ''' leaves in Xp,yp.
    ''' </summary>
    Function SwapStartEndArc(ByRef StartX As Single, ByRef StartY As Single, ByRef Endx As Single, ByRef Endy As Single, ByRef Pxe As Single, ByRef Pye As Single, ByRef xc As Single, ByRef yc As Single) As Boolean
        ' Any error is skipped, and the result stays False unless the True assignment is reached.
        On Error Resume Next
        Dim Xp As Single
        Dim yp As Single
        Dim xp2 As Single
        Dim yp2 As Single
        Dim Xa() As Single
        Dim yA() As Single
        Dim Za() As Single
        prgGlobals.oMath(avIndex).VertFromPointToLine(Pxe, Pye, StartX, StartY, Endx, Endy, Xp, yp)
        prgGlobals.oMath(avIndex).LineCenter(StartX, StartY, Endx, Endy, Xp, yp)
        prgGlobals.oMath(avIndex).LineCenter(Pxe, Pye, Xp, yp, xp2, yp2)

        prgGlobals.oMath(avIndex).GetArcVertices(StartX, StartY, Endx, Endy, xc, yc, 72, Xa, yA, Za, True)
        If Not prgGlobals.oMath(avIndex).PointInVertices(xp2, yp2, Xa, yA) Then
            SwapStartEndArc = True
        End If
    End Function
    ''' <summary>
    ''' Draws the three-point arc once CircleFromThreePoints succeeds; nothing is drawn when the
    ''' points give no circle. TojoOn 0 shows it through MakeCircle3Points and ShowUnTransfEllipse.
    ''' Otherwise, in polyline mode, it either builds a one-arc curve record for GetCurveXYZ when
    ''' CurveArcOn is set, or calls MakeArc3Points in mode -1.
    ''' </summary>
    Sub ShowArc3Points(ByRef TojoOn As Short, ByRef polyLnOn As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef Secndx As Single, ByRef Secndy As Single, ByRef newxe As Single, ByRef newye As Single, ByRef Stclr As Short, ByRef ipax As Short, ByRef iStyle As Short, ByRef ArcPoints As Single, ByRef ArcCenter As Short, ByRef sProperties() As String)
        'toj:toj mode(1) or dix mode(0)
        'arcpoint:the number of arc parts
        Dim xc As Single
        Dim yc As Single
        Dim rc As Single
        Dim CC As Single '(central angle)
        Dim ae As Single
        Dim BB As Single 'central angle
        Dim ZC As Single
        Dim ard1 As Single
        Dim art1 As Single
        Dim ard2 As Single
        Dim art2 As Single
        Dim s As Single
        Dim M(,) As Single
        Dim ArcX() As Single
        Dim ArcY() As Single
        Dim ArcZ() As Single
        Dim V0() As Single
        Dim V1() As Single
        Dim v2() As Single
        Dim sxdot As Short
        Dim ArcPoligonos As Short
        Dim sTypeArc As String
        If prgGlobals.oMath(avIndex).CircleFromThreePoints(FirstX, FirstY, Secndx, Secndy, newxe, newye, xc, yc, rc) Then
            If TojoOn = 0 Then
                MakeCircle3Points(xc, yc, rc, ard1, art1, BB, ard2, CC, art2, s, ZC)
                ' The ellipse is shown only when MakeCircle3Points leaves BB and ard2 non-zero;
                ' the chord and a point marker at ard1,art1 are drawn first.
                If BB <> 0 And ard2 <> 0 Then
                    prgGlobals.oModSxd(avIndex).SxdLine(FirstX, FirstY, Secndx, Secndy, Stclr)
                    prgGlobals.oModSxd(avIndex).SxdLine(ard1, art1, ard1, art1, Stclr)
                    'sxddisk stin arxi ton aksonon
                    ArcPoligonos = 0
                    ae = 0
                    prgGlobals.oModSxd2(avIndex).ShowUnTransfEllipse(ard1, art1, ae, BB, ard2, CC, art2, s, ZC, _
                                                                Stclr, ipax, iStyle, ArcPoligonos, sProperties)
                End If
            Else
                ' Record layout: the curve type, the two ends ordered by SwapStartEndArc, the
                ' centre, then the three rows of M as set by MATidn. M is sized 0 to 3, and only
                ' indices 1 to 3 are written.
                If polyLnOn = 1 And prgGlobals.oProp(avIndex).CurveArcOn Then
                    ae = 0
                    ReDim M(3, 3)
                    prgGlobals.oMath(avIndex).MATidn(M)
                    ' ae sits in the slot the first call filled as rc, so the value this call
                    ' leaves there becomes the third component of each point written below.
                    prgGlobals.oMath(avIndex).CircleFromThreePoints(FirstX, FirstY, Secndx, Secndy, newxe, newye, xc, yc, ae)
                    Dim c As cAddString = New cAddString
                    Dim ce As Short

                    ce = prgGlobals.oProp(avIndex).CurveArcType
                    c.BeginAdd()
                    c.AddString(LibMath.Mki(ce))
                    'new make arc (only one arc no break lines arcs)
                    If SwapStartEndArc(FirstX, FirstY, Secndx, Secndy, newxe, newye, xc, yc) Then
                        c.Add3Strings(LibMath.Mks(Secndx), LibMath.Mks(Secndy), LibMath.Mks(ae))
                        c.Add3Strings(LibMath.Mks(FirstX), LibMath.Mks(FirstY), LibMath.Mks(ae))
                    Else
                        c.Add3Strings(LibMath.Mks(FirstX), LibMath.Mks(FirstY), LibMath.Mks(ae))
                        c.Add3Strings(LibMath.Mks(Secndx), LibMath.Mks(Secndy), LibMath.Mks(ae))
                    End If
                    c.Add3Strings(LibMath.Mks(xc), LibMath.Mks(yc), LibMath.Mks(ae))
                    c.Add3Strings(LibMath.Mks(M(1, 1)), LibMath.Mks(M(1, 2)), LibMath.Mks(M(1, 3)))
                    c.Add3Strings(LibMath.Mks(M(2, 1)), LibMath.Mks(M(2, 2)), LibMath.Mks(M(2, 3)))
                    c.Add3Strings(LibMath.Mks(M(3, 1)), LibMath.Mks(M(3, 2)), LibMath.Mks(M(3, 3)))
                    prgCurves.GetCurveXYZ(c.CurString(), ArcX, ArcY, ArcZ, V0, V1, v2, avIndex)
                    prgSxd4.DrawExternalLines(ArcX, ArcY, ArcZ, V0, V1, v2, Stclr, ipax, iStyle, sProperties, avIndex)
                    ' Lines from both picked ends to the centre are drawn over the curve.
                    prgGlobals.oModSxd(avIndex).SxdLine(FirstX, FirstY, xc, yc, Stclr)
                    prgGlobals.oModSxd(avIndex).SxdLine(Secndx, Secndy, xc, yc, Stclr)
                Else
                    If polyLnOn = 1 Then
                        ' okadd1 of -1 makes MakeArc3Points only draw, so sTypeArc receives
                        ' nothing.
                        sxdot = -1 'for all
                        'maybe a bug if not equal z must same
                        ae = 0
                        MakeArc3Points(xc, yc, ae, rc, FirstX, FirstY, Secndx, Secndy, newxe, newye, ArcPoints, sTypeArc, sxdot, Stclr, ArcCenter, sProperties)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prefixes the selection string with the undo kind and stores the result through UndoBuffer
    ''' slot 1.
    ''' </summary>
    Sub PutNowUndoString(ByRef ukind As Short, ByRef Sel As String)
        'when polyline lastundo and undo's
        Dim lpile As String
        lpile = LibMath.Mki(ukind) & Sel
        UndoBuffer(1, lpile)
        lpile = Nothing
    End Sub
    ''' <summary>
    ''' Calls ExecFile for extension ext with sCyrazoFile cleared, so a non-empty name afterwards
    ''' means a file was chosen: boxans becomes 1 and blockname that name, otherwise 0 and an empty
    ''' name. The previous sCyrazoFile is restored in both cases.
    ''' </summary>
    Sub FilerFile(ByRef boxans As Short, ByRef blockname As String, ByRef ext As String)
        'teleutaio filer me extension
        Dim oldfile As String
        prgGlobals.oModLb1(avIndex).mousehide()
        oldfile = prgGlobals.oDim(avIndex).sCyrazoFile
        prgGlobals.oDim(avIndex).sCyrazoFile = vbNullString
        prgGlobals.oModLb1(avIndex).ExecFile(ext)
        boxans = 1
        If Len(prgGlobals.oDim(avIndex).sCyrazoFile) <> 0 Then
            blockname = prgGlobals.oDim(avIndex).sCyrazoFile
        Else
            blockname = vbNullString
            boxans = 0
        End If
        prgGlobals.oDim(avIndex).sCyrazoFile = oldfile 'new 1.3.4
        oldfile = Nothing
    End Sub
    ''' <summary>
    ''' Takes the main drawing name from oCyrazo into sCyrazoFile. When nowfile differs, it saves
    ''' nowfile if SaveOnExit and IsChanged are both set, closes the files, then opens and loads
    ''' sCyrazoFile and copies its name into nowfile. The zoom bitmap is unlocked and deleted and
    ''' the controls are killed afterwards, and TelosExe is called when no name is available.
    ''' </summary>
    Sub SwapSxdDrawFiles(ByRef nowfile As String)
        'exoume to onoma tou kentrikou :nowfile
        'prgGlobals.oDim(avIndex).sCyrazoFile to onoma kathe laden
        'an nowfile=prgGlobals.oDim(avIndex).sCyrazoFile tote den kanei tipota
        'an nowfile<>vbnullstring tote prgGlobals.oDim(avIndex).sCyrazoFile=nowfile
        'an nowfile=altre kanei swap me ton kentriko kai ananeonei to nowfile
        Dim dok As String, ntoc As String, nowfileexit As Short
        prgGlobals.oModLb1(avIndex).mousehide()
        dok = UCase("AVX")
        prgGlobals.oDim(avIndex).sCyrazoFile = prgGlobals.oCyrazo(avIndex).filename
        If Len(nowfile) = 0 And Len(prgGlobals.oDim(avIndex).sCyrazoFile) = 0 Then
            prgGlobals.oModLb1(avIndex).TelosExe()
        End If
        If nowfile <> prgGlobals.oDim(avIndex).sCyrazoFile Then
            'swap files
            If Len(nowfile) <> 0 Then
                'SWAP NOWFILE PREVIUOS FILE if avx is changed and saved autosave
                GiveMeFile(nowfile, ntoc)
                If (prgGlobals.oProp(avIndex).SaveOnExit And prgGlobals.oDim(avIndex).IsChanged) Then
                    prgGlobals.oModSxd(avIndex).SAVEsxdFile(nowfile, nowfileexit)
                End If
                ' IsChanged is cleared whether or not the save ran.
                prgGlobals.oDim(avIndex).IsChanged = 0
                prgGlobals.oModSxd(avIndex).CloseSxdFiles(0)
                ntoc = vbNullString
            End If
            If prgGlobals.oDim(avIndex).sCyrazoFile = vbNullString Then
                prgGlobals.oModLb1(avIndex).TelosExe()
            End If
            'show drawing file
            prgGlobals.oModSxd(avIndex).OpenSxdFiles()
            dok = prgGlobals.oDim(avIndex).sCyrazoFile
            prgGlobals.oModSxd(avIndex).LOADsxdFile(dok)
            nowfile = prgGlobals.oDim(avIndex).sCyrazoFile
            prgGlobals.oBmpScreen(avIndex).oZoomBitmap.LockBitmapDraw = False
            prgGlobals.oBmpScreen(avIndex).DeleteZoomBitmap()
            prgGlobals.oAvControls(avIndex).KillControls()

        End If
    End Sub
    ''' <summary>
    ''' Sets MustReSet to 1 when the file name changed and MustSave to 1 when the file from
    ''' GiveMeFile exists. For an unchanged name whose file exists, the drawing is reloaded by
    ''' closing, reopening and loading it. MustSave otherwise keeps the caller's value, and
    ''' oldnowfile is emptied on return.
    ''' </summary>
    Sub CheckNowFile(ByRef oldnowfile As String, ByRef nowfile As String, ByRef MustSave As Short, ByRef MustReSet As Short)
        Dim dok As String
        MustReSet = 0
        GiveMeFile(nowfile, dok)
        If oldnowfile <> nowfile Then
            MustReSet = 1
        End If
        If LibFileIO.FnExist(dok) = 1 Then
            MustSave = 1
            If oldnowfile = nowfile Then
                prgGlobals.oModSxd(avIndex).CloseSxdFiles(0)
                prgGlobals.oModSxd(avIndex).OpenSxdFiles()
                prgGlobals.oModSxd(avIndex).LOADsxdFile(nowfile)
            End If
        End If
        dok = vbNullString
        oldnowfile = vbNullString
    End Sub
    ''' <summary>
    ''' Sets all three change flags to 1 after EraseMhnSxd.
    ''' </summary>
    Sub ComSwapNewFile(ByRef drawchange As Short, ByRef menuchange As Short, ByRef Scrollchange As Short)
        'computers settings for new drawing file (new,open exit,end etc
        prgGlobals.oModLb1(avIndex).EraseMhnSxd()
        drawchange = 1
        menuchange = 1
        Scrollchange = 1
    End Sub
    Sub UnableComMsg(ByRef delcmnd As Short)
        delcmnd = 1
        ShowMessage(20)
    End Sub
    ''' <summary>
    ''' Switches to polyline input with firstsec cleared, saves the current data through
    ''' SaveSxddata, and copies objpoi and aasxdar into the BAK parameters.
    ''' </summary>
    Sub OpenSxdPolyline(ByRef polyLnOn As Short, ByRef lineon As Short, ByRef firstsec As Short, ByRef aasxdar As Single, ByRef objpoi As Single, ByRef sxdarr() As Short, ByRef BAKaasxdar As Single, ByRef BAKobjpoi As Single)
        polyLnOn = 1
        lineon = 1
        firstsec = 0
        prgGlobals.oModSxd(avIndex).SaveSxddata(aasxdar, sxdarr)
        BAKobjpoi = objpoi
        BAKaasxdar = aasxdar
    End Sub
    ''' <summary>
    ''' Fits J to exactly cmndlinew characters by padding with spaces or cutting; width 10 and "ABC"
    ''' give "ABC" plus seven spaces. The text is written at column cmndlx0 of the row above
    ''' lastline and kept in OldComH, and J is cleared on return.
    ''' </summary>
    Sub StatusLineInside(ByRef J As String, ByRef atr As Short, ByRef cmndlx0 As Short, ByRef inpcomx As Short, ByRef inpcomy As Short, ByRef cmndlinew As Short, ByRef OldComH As String)
        If cmndlinew > Len(J) Then
            J = J & Space(cmndlinew - Len(J))
        Else
            J = Mid(J, 1, cmndlinew)
        End If

        PrgRest.graphlocatecurs((2.0F), inpcomx, inpcomy)
        Call PrgRest.scrdspb(J, cmndlx0, prgGlobals.lastline - 1, atr)
        OldComH = J
        J = Nothing
    End Sub
    'auksomeiosi pano
    Sub XiZoom(ByRef selectw As Short, ByRef xms As Short, ByRef yms As Short, ByRef Stclr As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer)
        Dim kserinx0 As Short
        Dim kserinxmax As Short
        Dim kserinymax As Short
        Dim kserinx As Short
        Dim klik As Short
        Dim kpass As Short
        kserinx0 = prgGlobals.oProp(avIndex).CrossCircleSize
        kserinx = xms - kserinx0
        kserinxmax = xms + kserinx0
        kserinymax = yms + kserinx0
        klik = yms - kserinx0
        For kpass = 1 To 2
            If kpass = 1 Then
                kserinx = xms - kserinx0
                klik = yms - kserinx0
                kserinxmax = xms + kserinx0
                kserinymax = yms + kserinx0
            Else
                kserinx = xms - kserinx0
                klik = yms + kserinx0
                kserinxmax = xms + kserinx0
                kserinymax = yms - kserinx0
            End If
            If LibMath.FnrLong(kserinx, klik, xminv, yminv, xmaxv, ymaxv) = 0 Then
                kserinx = xms
                klik = yms
            End If
            If LibMath.FnrLong(kserinxmax, kserinymax, xminv, yminv, xmaxv, ymaxv) = 0 Then
                kserinxmax = xms
                kserinymax = yms
            End If
            prgGlobals.oModSxd3(avIndex).CyrazoLine(kserinx, klik, kserinxmax, kserinymax, Stclr, 0)
        Next kpass
    End Sub
    ''' <summary>
    ''' Maps drawing point xp,yp to Short screen coordinates with x = synt * (xp - Minx) * horind +
    ''' minscrx; y runs down from minscry when OriginTopLeft is set and up from it otherwise.
    ''' Example: synt 2, xp 15, Minx 10, horind 1, minscrx 0 give x 10.
    ''' </summary>
    Sub NearSxdIntPoint(ByRef xp As Single, ByRef yp As Single, ByRef xx As Short, ByRef yy As Short, ByRef Minx As Single, ByRef Miny As Single, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef horind As Single, ByRef synt As Single)
        'reve of xp, yp point in xx,yy short point
        'xp,yp drawing points
        'xx,yy sxd screen points
        'xmin, ymin current drawing window points
        'minscrx,minscry minimum sxd screen window points
        'horind proseggisi
        'synt metaskimatismos sxd screen -> drawing screen
        Dim xreal As Single
        Dim yreal As Single
        xreal = synt * (xp - Minx)
        xreal = xreal * horind + minscrx
        If prgGlobals.oProp(avIndex).OriginTopLeft Then
            yreal = synt * (yp - Miny) + minscry
        Else
            yreal = synt * (yp - Miny)
            yreal = minscry - yreal
        End If
        xreal = LibMath.FnInteger(xreal)
        yreal = LibMath.FnInteger(yreal)
        xx = LibMath.Fni(xreal)
        yy = LibMath.Fni(yreal)
    End Sub
    ''' <summary>
    ''' Same mapping as NearSxdIntPoint, but computed in Double and rounded by Strogil into Integer
    ''' results.
    ''' </summary>
    Sub NearSxdLngPoint(ByRef xp As Single, ByRef yp As Single, ByRef xx As Integer, ByRef yy As Integer, ByRef Minx As Single, ByRef Miny As Single, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef horind As Single, ByRef synt As Single)
        'reve of xp, yp point in xx,yy short point
        'xp,yp drawing points
        'xx,yy sxd screen points
        'xmin, ymin current drawing window points
        'minscrx,minscry minimum sxd screen window points
        'horind proseggisi
        'synt metaskimatismos sxd screen -> drawing screen
        On Error GoTo ErrorHandler
        Dim xreal As Double
        Dim yreal As Double
        xreal = (synt * (xp - Minx))
        xreal = xreal * horind + minscrx
        If prgGlobals.oProp(avIndex).OriginTopLeft Then
            yreal = synt * (yp - Miny) + minscry
        Else
            yreal = synt * (yp - Miny)
            yreal = minscry - yreal
        End If
        LibMath.Strogil(xreal, 0)
        LibMath.Strogil(yreal, 0)
        xx = xreal
        yy = yreal
        Exit Sub
' An error in any step resumes at the next line, so a failing conversion leaves xx or yy as they
' were.
ErrorHandler:
        Resume Next
    End Sub
    ''' <summary>
    ''' Maps a mouse position inside the view window back to drawing units: X = Minx + ZoomDx * ((xm
    ''' - xminv) / horind) / scrwx, and Y is measured down from yminv or up from ymaxv depending on
    ''' OriginTopLeft. Example: xm 150, xminv 50, horind 1, ZoomDx 20, scrwx 200, Minx 0 give X 10.
    ''' Outside the window, or with scrwx 0, X, Y and vav stay unchanged.
    ''' </summary>
    Sub Nearsxdmousexy(ByRef xm As Short, ByRef ym As Short, ByRef X As Single, ByRef Y As Single, ByRef vav As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef scrwx As Integer, ByRef scrwy As Integer, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef ZoomDx As Single, ByRef ZoomDy As Single, ByRef horind As Single)
        'returns the mouse x And y into sxd data
        Dim xr As Single
        Dim zoomx2a As Single
        Dim zoomy2a As Single
        If LibMath.FnrLong(xm, ym, xminv, yminv, xmaxv, ymaxv) = 1 Then
            ' horind is passed by reference, so a zero becomes 1 for the caller too, which keeps
            ' the division below defined.
            If horind = 0 Then
                horind = 1
            End If
            If scrwx <> 0 Then
                ' vav counts conversions that were carried out.
                vav = vav + 1
                xr = scrwx
                zoomx2a = (xm - xminv) / horind
                X = (Minx + ((ZoomDx * zoomx2a) / xr))
                If prgGlobals.oProp(avIndex).OriginTopLeft Then
                    xr = scrwy
                    zoomy2a = ym - yminv
                    Y = (Miny + ((ZoomDy * zoomy2a) / xr))
                Else
                    xr = scrwy
                    zoomy2a = ymaxv - ym
                    Y = (Miny + ((ZoomDy * zoomy2a) / xr))
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts a screen length xm to drawing units with no offset, as ZoomDx * (xm / horind) /
    ''' scrwx; X is left alone when scrwx is 0.
    ''' </summary>
    Sub NearDrawUnitsX(ByRef xm As Integer, ByRef X As Single, ByRef horind As Single, ByRef scrwx As Integer, ByRef ZoomDx As Single)
        Dim xr As Single
        Dim zoomx2a As Single
        If horind = 0 Then
            horind = 1
        End If
        If scrwx <> 0 Then
            xr = scrwx
            zoomx2a = xm
            zoomx2a = zoomx2a / horind
            X = ((ZoomDx * zoomx2a) / xr)
        End If
    End Sub
    Sub NearDrawUnitsY(ByRef ym As Integer, ByRef Y As Single, ByRef scrwy As Integer, ByRef ZoomDy As Single)
        'returns the y drawing unit of a y screen size
        Dim xr As Single
        Dim zoomy2a As Single
        ' Unlike NearDrawUnitsX no horind factor is applied; Y is left alone when scrwy is 0.
        If scrwy <> 0 Then
            xr = scrwy
            zoomy2a = ym
            Y = ((ZoomDy * zoomy2a) / xr)
        End If
    End Sub
    ''' <summary>
    ''' Computes a padded window wdmin..wdmax around the extents dmin..dmax, with z forced to 0.
    ''' All-zero extents take the stored xMin..yMax limits for both sets, and an axis whose min
    ''' equals its max takes those limits for that axis only. Each axis is widened by DownLeftFactor
    ''' below and UpRightFactor above, so extents 0 to 100 with both factors 0.1 give -10 to 110.
    ''' </summary>
    Sub NearSxdwindowsize(ByRef wdmaxx As Single, ByRef wdminx As Single, ByRef wdmaxy As Single, ByRef wdminy As Single, ByRef wdmaxz As Single, ByRef wdminz As Single, ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single)
        Dim xmin As Single
        Dim xmax As Single
        Dim yMin As Single
        Dim yMax As Single
        Dim zoomyy As Single
        Dim zoomxx As Single
        Dim zoomx2 As Single
        Dim zoomy2 As Single
        xmin = prgGlobals.oProp(avIndex).xMin
        xmax = prgGlobals.oProp(avIndex).xMax
        yMin = prgGlobals.oProp(avIndex).yMin
        yMax = prgGlobals.oProp(avIndex).yMax
        dminz = 0
        dmaxz = 0
        wdminz = dminz
        wdmaxz = dmaxz
        'let us see if minx<>0
        If (dminx = 0 And dminy = 0 And dmaxx = 0 And dmaxy = 0) Then
            Call LibMath.Equal4Single(dminx, dmaxx, dminy, dmaxy, xmin, xmax, yMin, yMax)
            Call LibMath.Equal4Single(wdminx, wdmaxx, wdminy, wdmaxy, xmin, xmax, yMin, yMax)
            Exit Sub
        End If
        If dminx = dmaxx Then
            dminx = xmin
            dmaxx = xmax
        End If
        If dminy = dmaxy Then
            dminy = yMin
            dmaxy = yMax
        End If
        zoomxx = dmaxx - dminx
        zoomyy = dmaxy - dminy
        wdminx = dminx - prgGlobals.oProp(avIndex).DownLeftFactor * zoomxx
        wdmaxx = dmaxx + prgGlobals.oProp(avIndex).UpRightFactor * zoomxx
        wdminy = dminy - prgGlobals.oProp(avIndex).DownLeftFactor * zoomyy
        wdmaxy = dmaxy + prgGlobals.oProp(avIndex).UpRightFactor * zoomyy
        zoomx2 = wdmaxx - wdminx - (xmax - xmin)
        zoomy2 = wdmaxy - wdminy - (yMax - yMin)
        ' zoomx2 and zoomy2 measure how much the padded window exceeds the stored limits; when one
        ' exceeds the other more than 100-fold, the other axis is moved in by half of the larger
        ' amount at each end.
        If zoomy2 <> 0 Then
            If (zoomx2 / zoomy2) > 100 Then
                wdminy = wdminy + zoomx2 / 2
                wdmaxy = wdmaxy - zoomx2 / 2
            End If
        End If
        If zoomx2 <> 0 Then
            If (zoomy2 / zoomx2) > 100 Then
                wdminx = wdminx + zoomy2 / 2
                wdmaxx = wdmaxx - zoomy2 / 2
            End If
        End If
    End Sub

End Class

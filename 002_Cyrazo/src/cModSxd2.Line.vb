' Draws a world-space line segment, or a point marker when both endpoints coincide, on the active
' screen selected by avIndex. NearSxdLine clips the segment, maps it to screen pixels, registers
' it for object snap and routes it to plot or memory buffers. It then draws it solid, as a point
' marker built from chords and ellipses, or as a dash pattern from the line-type tables. Markers
' and dashes are split into world sub-segments: NearSxdLineputTmhma walks along the segment and
' NearSxdLineShowL draws each piece by calling NearSxdLine again with style 0, where 0 and a
' raised iStack. Shared state includes the gOld endpoint and screen-coordinate cache, fNewZoom,
' maxStyle with LLn, lType, LtypNum and LtypeScl, and the pen width pWidth, which is saved and
' restored around each wide draw.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Friend Class cModSxd2

    ''' <summary>
    ''' Draws the segment from (sx1,sy1) to (sx2,sy2) in color atr. where 0 draws directly, 1 also
    ''' pushes it with PushPlotLine, 2 hands it to ShowMemLines and 3 to PushFastLines; 2, 3 and any
    ''' other value then draw it too unless clipping rejected it. iStack is 1 on an outer call and
    ''' larger when this method calls itself for sub-segments. DrawStyle may come back reset to 1,
    ''' and pointW is restored before a point returns.
    ''' </summary>
    Public Sub NearSxdLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef Xhorind As Single, ByRef synt As Single, ByRef scrwy As Integer, ByRef pointW As Single, ByRef where As Short, ByRef inwinsel As Short, ByRef SelClr As Short, ByRef SelPoi As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef BakRnd As Short, ByRef iStack As Integer)

        'DrawStyle=0 default
        'DrawStyle=1 |\|\|\|\
        'DrawStyle=2 |[]|[]|[]|
        'DrawStyle=3 /|/|/|/|
        'DrawStyle=4 |\/|\/|\/|
        'DrawStyle=5 ||\/||\/||
        'DrawStyle=6 |o|o|o|
        'DrawStyle=7 |o o o|
        'DrawStyle=8 |o|o|
        'DrawStyle=9 |o o|
        'DrawStyle=10 |[][]|
        'DrawStyle=11 |o[]|
        'DrawStyle=12 |o o[]|
        'DrawStyle=13 |o_|)o_|)
        'DrawStyle=14 HATCH 45
        'DrawStyle=15 HATCH -45
        'DrawStyle=16 Ellipse solid

        Dim ii As Integer
        ' d1 keeps the caller's pointW so the point branch can restore it at norm after
        ' FixedSizePoint, MinPointSize or the square-root scaling change it.
        Dim d1 As Single
        Dim d2 As Single
        Dim ddxre As Single
        Dim SSx1, SSy1, SSx2, SSy2 As Single
        Dim distre As Single
        ' fNewAxevel1 and fNewAxevel2 become True when an endpoint's screen position is taken from
        ' the gOld cache instead of being recomputed.
        Dim fNewAxevel1, fNewAxevel2 As Boolean
        Dim cCount As Short
        Dim cclrb As Short
        ' kala is True when atr equals SelPoi; the segment is then drawn in SelClr, and a
        ' non-point segment skips its dash pattern and is drawn solid.
        Dim kala As Boolean
        Dim Cos_theta As Single
        Dim Sin_theta As Single
        Dim angA, angB As Single
        ' ep holds pointW while a marker style shrinks it by the square root of two, and is
        ' written back before jumping to norm.
        Dim ep As Single
        Dim iFixSize, iPntSize As Integer
        Dim elx1, ely1, elx2, ely2 As Integer
        Dim oldWidth As Short
        ' olddr and oldwhere are scratch slots that NearSxdLineShowL uses to put DrawStyle and
        ' where back after its nested call.
        Dim olddr, oldwhere As Short
        ' PolS_Ret is the return address for the Gcjump1 block: each marker step sets it before
        ' jumping there, and the Select Case at the end of Gcjump1 jumps to the matching RetN
        ' label, or to norm after the last step of a style.
        Dim PolS_Ret As Short
        Dim memMode As Short
        Dim sLines() As String
        Dim dscr As Single
        Dim dfitm As Single
        Dim distmal, distmikro As Single
        Dim dd, dd2 As Single
        Dim to1, to2, yo1, yo2 As Single

        ' For memory lines the ratio of the horizontal to the vertical scale goes to ShowMemLines
        ' as d2; with synt 0 it stays 0 and no division happens. Example: Xhorind 4 and synt 2
        ' give d2 = 2.
        If where = 2 Then
            If synt <> 0 Then
                d2 = Xhorind / synt
            End If
        End If

        Dim vax, vay, wax, way As Integer
        Dim idx As Short
        Dim distli As Single

        ' cCount is the pen width count for DrawPax; 1 means a thin line.
        cCount = DrawFWidth(DrawPax)

        ' The work is done on copies so clipping and the Minx and Miny offsets below leave
        ' sx1..sy2 intact for the snap, point and dash code that follows.
        Equal4Single(SSx1, SSy1, SSx2, SSy2, sx1, sy1, sx2, sy2)

        ' With a zoom bitmap active, the bitmap maps the coordinates itself and no clipping is
        ' done; idx is set to 1 so the segment is never rejected.
        If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
            vax = (prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetX(sx1))
            vay = (prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetY(sy1))
            wax = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetX(sx2)
            way = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetY(sy2)
            idx = 1
            prgGlobals.oMath(avIndex).Distance(SSx1, SSy1, SSx2, SSy2, distli)

        Else
            ' Clips the working copy against the Minx..Maxy window and sets idx; an idx of 2 skips
            ' mapping and snapping and sends control to bend.
            PrgRest.psalidisilineW(Minx, Miny, Maxx, Maxy, SSx1, SSy1, SSx2, SSy2, idx)
            prgGlobals.oMath(avIndex).Distance(SSx1, SSy1, SSx2, SSy2, distli)
            If idx <> 2 Then
                ' Unless fNewZoom is set, an endpoint equal to either endpoint of the previous
                ' segment reuses that endpoint's stored screen coordinates. Joined polyline
                ' segments therefore share exactly the same pixels and skip the multiply. fNewZoom
                ' disables this for one call and is cleared below.
                If Not fNewZoom Then
                    If gOldx1 = SSx1 And gOldy1 = SSy1 Then
                        vax = gOldvqx1
                        vay = gOldvqy1
                        fNewAxevel1 = True
                    ElseIf gOldx2 = SSx1 And gOldy2 = SSy1 Then
                        vax = gOldvqx2
                        vay = gOldvqy2
                        fNewAxevel1 = True
                    End If

                    If gOldx1 = SSx2 And gOldy1 = SSy2 Then
                        wax = gOldvqx1
                        way = gOldvqy1
                        fNewAxevel2 = True
                    ElseIf gOldx2 = SSx2 And gOldy2 = SSy2 Then
                        wax = gOldvqx2
                        way = gOldvqy2
                        fNewAxevel2 = True
                    End If

                End If

                ' Remembers this segment's clipped endpoints for the next call's comparison.
                gOldx1 = SSx1
                gOldy1 = SSy1
                gOldx2 = SSx2
                gOldy2 = SSy2


                ' For a vertical segment only the first endpoint is mapped and the second copies
                ' its x, so both ends land in the same pixel column.
                If SSx1 = SSx2 Then
                    If Not fNewAxevel1 Then
                        SSx1 = SSx1 - Minx
                        ' Assigning the Single product to an Integer rounds it, which Option
                        ' Strict Off allows implicitly. Example: Minx 0, SSx1 10.3, Xhorind 2 and
                        ' minscrx 5 give 20.6, which rounds to 21, plus 5 gives vax 26.
                        vax = (SSx1 * Xhorind)
                        vax = vax + minscrx
                    End If
                    wax = vax
                Else
                    If Not fNewAxevel1 Then
                        SSx1 = SSx1 - Minx
                        vax = (SSx1 * Xhorind)
                        vax = vax + minscrx
                    End If

                    ' Endpoint 2 is mapped on its own only when it did not come from the cache.
                    If Not fNewAxevel2 Then
                        SSx2 = SSx2 - Minx
                        wax = (SSx2 * Xhorind)
                        wax = wax + minscrx
                    End If

                End If
                ' With a top-left origin, y grows downward and is scaled by Xhorind like x;
                ' otherwise y is flipped below minscry and scaled by synt.
                If prgGlobals.oProp(avIndex).OriginTopLeft Then
                    If SSy1 = SSy2 Then
                        If Not fNewAxevel1 Then
                            SSy1 = SSy1 - Miny
                            vay = (SSy1 * Xhorind) + minscry
                        End If
                        way = vay
                    Else
                        If Not fNewAxevel1 Then
                            SSy1 = SSy1 - Miny
                            vay = (SSy1 * Xhorind) + minscry
                        End If

                        If Not fNewAxevel2 Then
                            SSy2 = SSy2 - Miny
                            way = (SSy2 * Xhorind) + minscry
                        End If

                    End If
                Else

                    If SSy1 = SSy2 Then

                        If Not fNewAxevel1 Then
                            SSy1 = SSy1 - Miny
                            ' Example: Miny 0, SSy1 10, synt 2 and minscry 500 give vay = 500 - 20
                            ' = 480, so a larger world y moves up the screen.
                            vay = (SSy1 * synt)
                            vay = minscry - vay
                        End If
                        way = vay
                    Else
                        If Not fNewAxevel1 Then
                            SSy1 = SSy1 - Miny
                            vay = (SSy1 * synt)
                            vay = minscry - vay
                        End If

                        If Not fNewAxevel2 Then
                            SSy2 = SSy2 - Miny

                            way = (SSy2 * synt)
                            way = minscry - way
                        End If

                    End If

                End If

                ' Stores the screen positions paired with gOldx1..gOldy2 for reuse by the next
                ' segment.
                gOldvqx1 = vax
                gOldvqy1 = vay
                gOldvqx2 = wax
                gOldvqy2 = way

                fNewZoom = False

            End If

        End If

        ' A clipped-away segment skips snapping and drawing; bend still routes where 2 and 3 to
        ' their buffers.
        If idx = 2 Then GoTo bend

        ' Object snap records the segment only when AutoOSnap is on, there is no zoom bitmap, the
        ' crosshair is off and iStack is 1, so sub-segments called with a higher iStack are not
        ' registered. The record uses the unclipped endpoints and their bounding box, and a
        ' zero-length segment is registered as a point.
        If prgGlobals.oProp(avIndex).AutoOSnap <> 0 And Not prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
            If Not prgGlobals.oDim(avIndex).CrossHairOn And iStack = 1 Then
                Dim oObj As OsnapObject
                If sx1 = sx2 And sy1 = sy2 Then
                    oObj.ObjectType = CyrazoItemType.Point_i
                Else
                    oObj.ObjectType = CyrazoItemType.Line_i
                End If

                oObj.x1 = sx1
                oObj.y1 = sy1
                oObj.x2 = sx2
                oObj.y2 = sy2

                ' Orders the bounds so Minx <= Maxx and Miny <= Maxy whatever the drawing
                ' direction.
                If sx1 < sx2 Then
                    oObj.Minx = sx1
                    oObj.Maxx = sx2
                Else
                    oObj.Minx = sx2
                    oObj.Maxx = sx1
                End If

                If sy1 < sy2 Then
                    oObj.Miny = sy1
                    oObj.Maxy = sy2
                Else
                    oObj.Miny = sy2
                    oObj.Maxy = sy1
                End If


                prgGlobals.oProp(avIndex).oAutoOSnap.SetOSnapObject(oObj)

            End If

        End If

        ' Only the drawing color is swapped to SelClr; atr itself is passed unchanged to nested
        ' calls, which repeat this test.
        cclrb = atr

        kala = False

        If atr = SelPoi Then
            cclrb = SelClr
            kala = True
        End If

        ' This fast path covers a thin, unstyled line drawn straight to the screen, zero-length
        ' ones included, and none of the code below is needed for it.
        If cCount = 1 And DrawStyle = 0 And where = 0 Then
            prgGlobals.oModSxd3(avIndex).CyrazoLine(vax, vay, wax, way, cclrb, kala)
            Exit Sub
        End If

        ' GetLtype is called while maxStyle is still 0, before the tables LLn, lType and LtypNum
        ' are read below.
        If maxStyle = 0 Then
            GetLtype()
        End If

        If where = 0 Then GoTo v1

        If where = 1 Then

            If idx = 2 Then GoTo bend

            ' where 1 records the world segment with its width count, style and display color,
            ' then still draws it on screen through v1.
            prgGlobals.oModCyrazo(avIndex).PushPlotLine(sx1, sy1, sx2, sy2, cCount, DrawStyle, cclrb)


            GoTo v1
        End If

' This label is reached in order for where 2 and 3, and from bend when the segment was clipped
' away. The buffers therefore receive the world segment even when nothing shows on screen.
nomemlines:
        If where = 2 Then
            memMode = 1
            ' memMode 1 and the scale ratio d2 go along with the world endpoints; atr is passed,
            ' not the selection color.
            ShowMemLines(memMode, sx1, sy1, sx2, sy2, atr, Tmp, d2, minscrx, minscry, synt, sLines)
            GoTo nexstr
        End If

        If where = 3 Then
            ' PushFastLines receives the pen index DrawPax and the style rather than the resolved
            ' width.
            PushFastLines(sx1, sy1, sx2, sy2, atr, DrawPax, DrawStyle)
            GoTo nexstr
        End If

' After buffering, a visible segment is also drawn on screen; a rejected one ends here.
nexstr:
        If idx = 2 Then GoTo end1

v1:

        ' A zero-length segment is a point: its marker is built from chords and ellipses placed
        ' around (sx1,sy1) at distance pointW.
        If sx1 = sx2 And sy1 = sy2 Then

            d1 = pointW

            ' FixedSizePoint gives the marker a constant size, converted by DrawUnitsX; it
            ' overrides pointW and skips the minimum-size check.
            If prgGlobals.oProp(avIndex).FixedSizePoint > 0 Then
                iFixSize = prgGlobals.oProp(avIndex).FixedSizePoint
                pointW = prgGlobals.oModSxd(avIndex).DrawUnitsX(iFixSize)
                GoTo djump1
            End If

            ' Otherwise the marker is enlarged to MinPointSize when pointW, measured through
            ' CtrlUnitsY, is smaller. Example: if CtrlUnitsY gives 2 and MinPointSize is 5, pointW
            ' becomes DrawUnitsX(5).
            If prgGlobals.oProp(avIndex).MinPointSize > 0 Then
                iPntSize = CtrlUnitsY(pointW, avIndex)
                If iPntSize < prgGlobals.oProp(avIndex).MinPointSize Then
                    iPntSize = prgGlobals.oProp(avIndex).MinPointSize
                    pointW = prgGlobals.oModSxd(avIndex).DrawUnitsX(iPntSize)
                End If
            End If

djump1:

            ' Style 0 draws the point as a zero-length line with the pen width. Wide pens use
            ' CyrazoWidthLine with pWidth set to 1, and the original pWidth is put back
            ' afterwards.
            If DrawStyle = 0 Then

                oldWidth = prgGlobals.oCyrazo(avIndex).pWidth


                If NoWidthOn = 1 Then
                    prgGlobals.oCyrazo(avIndex).pWidth = 1
                Else
                    prgGlobals.oCyrazo(avIndex).pWidth = cCount
                End If

                If cCount > 1 Then
                    prgGlobals.oCyrazo(avIndex).pWidth = 1
                    prgGlobals.oModSxd3(avIndex).CyrazoWidthLine(vax, vay, wax, way, cclrb, cCount, kala)
                Else
                    prgGlobals.oModSxd3(avIndex).CyrazoLine(vax, vay, wax, way, cclrb, kala)
                End If

                prgGlobals.oCyrazo(avIndex).pWidth = oldWidth

                GoTo norm

            ElseIf DrawStyle = 1 Then

                ' Each step stores an angle pair and a return index, then Gcjump1 draws the chord
                ' between the two points at those angles. Style 1 uses the same two pairs as the
                ' final Else.
                angA = 45
                angB = 225
                PolS_Ret = 1
                GoTo Gcjump1
Ret1:
                angA = 135
                angB = -45
                PolS_Ret = 2
                GoTo Gcjump1

            ElseIf DrawStyle = 2 Then

                ep = pointW
                ' pointW is scaled by the reciprocal of the square root of two; for example, 10
                ' becomes about 7.07, so these shapes come out smaller than the style 1 chords. ep
                ' holds the old value for Ret4.
                pointW = Sqrt((pointW ^ 2) / 2)

                angA = 90
                angB = -90
                PolS_Ret = 3
                GoTo Gcjump1
Ret3:
                angA = 0
                angB = 180
                PolS_Ret = 4
                GoTo Gcjump1
Ret4:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 3 Then

                angA = 135
                angB = 225
                PolS_Ret = 5
                GoTo Gcjump1
Ret5:
                angA = 135
                angB = 45
                PolS_Ret = 6
                GoTo Gcjump1
Ret6:
                angA = 45
                angB = -45
                PolS_Ret = 7
                GoTo Gcjump1
Ret7:
                angA = -45
                angB = 225
                PolS_Ret = 8
                GoTo Gcjump1

            ElseIf DrawStyle = 4 Then

                angA = 135
                angB = 225
                PolS_Ret = 9
                GoTo Gcjump1
Ret9:
                angA = 135
                angB = 45
                PolS_Ret = 10
                GoTo Gcjump1
Ret10:
                angA = 45
                angB = -45
                PolS_Ret = 11
                GoTo Gcjump1
Ret11:
                angA = -45
                angB = 225
                PolS_Ret = 12
                GoTo Gcjump1
Ret12:
                angA = 45
                angB = 225
                PolS_Ret = 13
                GoTo Gcjump1
Ret13:
                angA = 135
                angB = -45
                PolS_Ret = 14
                GoTo Gcjump1

            ElseIf DrawStyle = 5 Then

                angA = 135
                angB = 225
                PolS_Ret = 15
                GoTo Gcjump1
Ret15:
                angA = 135
                angB = 45
                PolS_Ret = 16
                GoTo Gcjump1
Ret16:
                angA = 45
                angB = -45
                PolS_Ret = 17
                GoTo Gcjump1
Ret17:
                angA = -45
                angB = 225
                PolS_Ret = 18
                GoTo Gcjump1
Ret18:
                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 90
                angB = -90
                PolS_Ret = 19
                GoTo Gcjump1
Ret19:
                angA = 0
                angB = 180
                PolS_Ret = 20
                GoTo Gcjump1
Ret20:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 6 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 180
                angB = 90
                PolS_Ret = 21
                GoTo Gcjump1
Ret21:
                angA = 90
                angB = 0
                PolS_Ret = 22
                GoTo Gcjump1
Ret22:
                angA = 0
                angB = 270
                PolS_Ret = 23
                GoTo Gcjump1
Ret23:
                angA = 270
                angB = 180
                PolS_Ret = 24
                GoTo Gcjump1
Ret24:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 7 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 180
                angB = 90
                PolS_Ret = 25
                GoTo Gcjump1
Ret25:
                angA = 90
                angB = 0
                PolS_Ret = 26
                GoTo Gcjump1
Ret26:
                angA = 0
                angB = 180
                PolS_Ret = 27
                GoTo Gcjump1
Ret27:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 8 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 180
                angB = 0
                PolS_Ret = 28
                GoTo Gcjump1
Ret28:
                angA = 0
                angB = 270
                PolS_Ret = 29
                GoTo Gcjump1
Ret29:
                angA = 270
                angB = 180
                PolS_Ret = 30
                GoTo Gcjump1
Ret30:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 9 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 180
                angB = 90
                PolS_Ret = 31
                GoTo Gcjump1
Ret31:
                angA = 90
                angB = 270
                PolS_Ret = 32
                GoTo Gcjump1
Ret32:
                angA = 270
                angB = 180
                PolS_Ret = 33
                GoTo Gcjump1
Ret33:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 10 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 90
                angB = 0
                PolS_Ret = 34
                GoTo Gcjump1
Ret34:
                angA = 0
                angB = 270
                PolS_Ret = 35
                GoTo Gcjump1
Ret35:
                angA = 270
                angB = 90
                PolS_Ret = 36
                GoTo Gcjump1
Ret36:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 11 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                angA = 180
                angB = 90
                PolS_Ret = 37
                GoTo Gcjump1
Ret37:
                angA = 90
                angB = 0
                PolS_Ret = 38
                GoTo Gcjump1
Ret38:
                angA = 0
                angB = 270
                PolS_Ret = 39
                GoTo Gcjump1
Ret39:
                angA = 270
                angB = 180
                PolS_Ret = 40
                GoTo Gcjump1
Ret40:
                angA = 90
                angB = -90
                PolS_Ret = 41
                GoTo Gcjump1
Ret41:
                angA = 0
                angB = 180
                PolS_Ret = 42
                GoTo Gcjump1
Ret42:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 12 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                ' SingleToLong is applied to (0,0) and to (pointW,pointW); the absolute
                ' differences become the two size arguments of the ellipse, and Abs keeps them
                ' positive.
                prgGlobals.oCyrazo(avIndex).SingleToLong(0, 0, elx1, ely1)
                prgGlobals.oCyrazo(avIndex).SingleToLong(pointW, pointW, elx2, ely2)
                oldWidth = prgGlobals.oCyrazo(avIndex).pWidth
                If NoWidthOn = 1 Then
                    prgGlobals.oCyrazo(avIndex).pWidth = 1
                Else
                    prgGlobals.oCyrazo(avIndex).pWidth = cCount
                End If
                ' The ellipse is drawn at the mapped point (vax,vay) with the pen width, which is
                ' restored right after.
                prgGlobals.oModSxd3(avIndex).CyrazoEllipse(vax, vay, CShort(Abs(elx2 - elx1)), CShort(Abs(ely2 - ely1)), cclrb, kala)
                prgGlobals.oCyrazo(avIndex).pWidth = oldWidth
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 13 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                prgGlobals.oCyrazo(avIndex).SingleToLong(0, 0, elx1, ely1)
                prgGlobals.oCyrazo(avIndex).SingleToLong(pointW, pointW, elx2, ely2)
                oldWidth = prgGlobals.oCyrazo(avIndex).pWidth
                If NoWidthOn = 1 Then
                    prgGlobals.oCyrazo(avIndex).pWidth = 1
                Else
                    prgGlobals.oCyrazo(avIndex).pWidth = cCount
                End If
                ' Style 13 draws the outline ellipse first and then the chords for the angle pairs
                ' 90/-90 and 0/180.
                prgGlobals.oModSxd3(avIndex).CyrazoEllipse(vax, vay, CShort(Abs(elx2 - elx1)), CShort(Abs(ely2 - ely1)), cclrb, kala)
                prgGlobals.oCyrazo(avIndex).pWidth = oldWidth

                angA = 90
                angB = -90
                PolS_Ret = 43
                GoTo Gcjump1
Ret43:
                angA = 0
                angB = 180
                PolS_Ret = 44
                GoTo Gcjump1
Ret44:
                pointW = ep
                GoTo norm

            ElseIf DrawStyle = 14 Then

                angA = 135
                angB = 45
                PolS_Ret = 45
                GoTo Gcjump1
Ret45:
                angA = 45
                angB = 225
                PolS_Ret = 46
                GoTo Gcjump1
Ret46:
                angA = 225
                angB = -45
                PolS_Ret = 47
                GoTo Gcjump1
Ret47:
                angA = -45
                angB = 135
                PolS_Ret = 48
                GoTo Gcjump1

            ElseIf DrawStyle = 15 Then

                angA = 135
                angB = -45
                PolS_Ret = 49
                GoTo Gcjump1
Ret49:
                angA = -45
                angB = 45
                PolS_Ret = 50
                GoTo Gcjump1
Ret50:
                angA = 45
                angB = 225
                PolS_Ret = 51
                GoTo Gcjump1
Ret51:
                angA = 225
                angB = 135
                PolS_Ret = 52
                GoTo Gcjump1

            ElseIf DrawStyle = 16 Then

                ep = pointW
                pointW = Sqrt((pointW ^ 2) / 2)
                prgGlobals.oCyrazo(avIndex).SingleToLong(0, 0, elx1, ely1)
                prgGlobals.oCyrazo(avIndex).SingleToLong(pointW, pointW, elx2, ely2)
                oldWidth = prgGlobals.oCyrazo(avIndex).pWidth
                If NoWidthOn = 1 Then
                    prgGlobals.oCyrazo(avIndex).pWidth = 1
                Else
                    prgGlobals.oCyrazo(avIndex).pWidth = cCount
                End If
                ' Style 16 passes cclrb for both color arguments of the solid ellipse.
                prgGlobals.oModSxd3(avIndex).CyrazoEllipseSolid(vax, vay, CShort(Abs(elx2 - elx1)), CShort(Abs(ely2 - ely1)), cclrb, kala, cclrb)
                prgGlobals.oCyrazo(avIndex).pWidth = oldWidth
                pointW = ep
                GoTo norm

            Else

                ' Any DrawStyle outside 0 to 16 draws the same two chords as style 1.
                angA = 45
                angB = 225
                PolS_Ret = 53
                GoTo Gcjump1
Ret53:
                angA = 135
                angB = -45
                PolS_Ret = 54
                GoTo Gcjump1
            End If

' Every marker path ends here. pointW goes back to the caller's value, which undoes the
' FixedSizePoint and MinPointSize changes.
norm:

            pointW = d1
            Exit Sub

        End If

        ' Dashing needs a style, loaded line types and an unselected line; anything else is drawn
        ' solid at show.
        If DrawStyle > 0 And maxStyle > 0 And Not kala Then GoTo Gcjump2
        GoTo show

Gcjump2:

        ' A style index above maxStyle falls back to pattern 1; DrawStyle is ByRef, so the caller
        ' sees the change.
        If DrawStyle > maxStyle Then DrawStyle = 1


        ' On an outer call the whole segment is first drawn in the background color BakRnd with
        ' the pen width, unless a polygon is being filled, so the dash gaps show BakRnd.
        If iStack = 1 Then


            oldWidth = prgGlobals.oCyrazo(avIndex).pWidth

            If NoWidthOn = 1 Then
                prgGlobals.oCyrazo(avIndex).pWidth = 1
            Else
                prgGlobals.oCyrazo(avIndex).pWidth = cCount
            End If

            If Not prgGlobals.oDim(avIndex).IsFillPolygon Then prgGlobals.oModSxd3(avIndex).CyrazoLine(vax, vay, wax, way, BakRnd, kala)

            prgGlobals.oCyrazo(avIndex).pWidth = oldWidth

        End If
        ' distre is measured on the unclipped world segment, and distli was measured on the
        ' clipped copy before screen mapping.
        prgGlobals.oMath(avIndex).Distance(sx1, sy1, sx2, sy2, distre)

        ' The line is drawn solid when it is shorter than one pattern period (LLn times LtypeScl),
        ' when the pattern length is 0, or when it is longer than 10,000,000 units.
        If distre < LLn(DrawStyle) * LtypeScl Or LLn(DrawStyle) = 0 Or distre > 10000000 Then GoTo show

        ' Example: a period of 5 times 2 = 10 and distre 53 give distmal 5 whole periods and
        ' distmikro (53 - 50) / 2 = 1.5. The leftover is split between both ends, which centres
        ' the pattern.
        distmal = VB.Int(distre / (LLn(DrawStyle) * LtypeScl))

        ' ii counts periods in the clipped length. If there are more than the screen length in
        ' pixels plus 20, the dashes would be finer than pixels, so the solid line is drawn
        ' instead.
        ii = VB.Int(distli / (LLn(DrawStyle) * LtypeScl))

        distmikro = (distre - (distmal * LLn(DrawStyle) * LtypeScl)) / 2

        prgGlobals.oMath(avIndex).Distance(CSng(vax), CSng(vay), CSng(wax), CSng(way), dscr)

        If VB.Int(dscr) + 20 < ii Then GoTo show

        ' FindRealAngle derives dfitm from the endpoints; its cosine and sine are the unit step
        ' NearSxdLineputTmhma uses when walking from (sx1,sy1).
        prgGlobals.oModSxd1(avIndex).FindRealAngle(sx2, sy2, sx1, sy1, dfitm)
        Cos_theta = FnCos(dfitm)
        Sin_theta = FnSin(dfitm)

        ' Two extra iterations hold the half-leftover pieces at the start and end. In the example,
        ' 7 iterations draw 1.5, five full patterns and 1.5, which totals 53.
        distmal = distmal + 2

        ' The walk starts at (sx1,sy1), held in to1 and to2; yo1 and yo2 are overwritten by each
        ' step.
        Equal4Single(to1, to2, yo1, yo2, sx1, sy1, sx2, sy2)

        ' This background stroke runs at every iStack level and is never drawn as selected.
        If Not prgGlobals.oDim(avIndex).IsFillPolygon Then prgGlobals.oModSxd3(avIndex).CyrazoLine(vax, vay, wax, way, BakRnd, False)

        If distmal > 10000 Then distmal = 10000
        For dd = 1 To distmal

            If dd = 1 Or dd = distmal Then
                ddxre = distmikro

                NearSxdLineputTmhma(olddr, where, oldwhere, iStack, to1, to2, yo1, yo2, atr, minscrx, minscry, Xhorind, synt, scrwy, pointW, inwinsel, SelClr, SelPoi, BakRnd, Cos_theta, Sin_theta, ddxre)
            Else
                ' Each pattern entry LtypNum(DrawStyle, dd2), scaled by LtypeScl, is one piece.
                ' NearSxdLineputTmhma draws entries that are not negative as dashes and steps over
                ' negative ones as gaps.
                For dd2 = 1 To lType(DrawStyle)
                    ddxre = LtypNum(DrawStyle, dd2) * LtypeScl

                    NearSxdLineputTmhma(olddr, where, oldwhere, iStack, to1, to2, yo1, yo2, atr, minscrx, minscry, Xhorind, synt, scrwy, pointW, inwinsel, SelClr, SelPoi, BakRnd, Cos_theta, Sin_theta, ddxre)
                Next

            End If
        Next
        Exit Sub
' Draws the already mapped screen endpoints solid, with the resolved color and pen width count.
show:
        NearShowLine(cCount, kala, vax, vay, wax, way, cclrb, xminv, yminv, xmaxv, ymaxv)

        Exit Sub

' Rejected segments still reach the memory or fast buffers for where 2 and 3; other where values
' just end.
bend:
        If where > 1 Then GoTo nomemlines
        GoTo end1

' This pseudo-subroutine serves the marker steps. The chord ends lie at distance pointW from
' (sx1,sy1) along angles angA and angB and are drawn as one solid nested line.
Gcjump1:
        yo1 = sx1 + FnCos(angA) * pointW
        yo2 = sy1 + FnSin(angA) * pointW
        to1 = sx1 + FnCos(angB) * pointW
        to2 = sy1 + FnSin(angB) * pointW

        NearSxdLineShowL(olddr, where, oldwhere, iStack, to1, to2, yo1, yo2, atr, minscrx, minscry, Xhorind, synt, scrwy, pointW, inwinsel, SelClr, SelPoi, BakRnd)
        NearSxdLineputTmhma(olddr, where, oldwhere, iStack, to1, to2, yo1, yo2, atr, minscrx, minscry, Xhorind, synt, scrwy, pointW, inwinsel, SelClr, SelPoi, BakRnd, Cos_theta, Sin_theta, ddxre)

        ' Jumps back to the step after the one that set PolS_Ret; the final step of each style
        ' goes to norm.
        Select Case PolS_Ret
            Case 1
                GoTo Ret1
            Case 2
                GoTo norm
            Case 3
                GoTo Ret3
            Case 4
                GoTo Ret4
            Case 5
                GoTo Ret5
            Case 6
                GoTo Ret6
            Case 7
                GoTo Ret7
            Case 8
                GoTo norm
            Case 9
                GoTo Ret9
            Case 10
                GoTo Ret10
            Case 11
                GoTo Ret11
            Case 12
                GoTo Ret12
            Case 13
                GoTo Ret13
            Case 14
                GoTo norm
            Case 15
                GoTo Ret15
            Case 16
                GoTo Ret16
            Case 17
                GoTo Ret17
            Case 18
                GoTo Ret18
            Case 19
                GoTo Ret19
            Case 20
                GoTo Ret20
            Case 21
                GoTo Ret21
            Case 22
                GoTo Ret22
            Case 23
                GoTo Ret23
            Case 24
                GoTo Ret24
            Case 25
                GoTo Ret25
            Case 26
                GoTo Ret26
            Case 27
                GoTo Ret27
            Case 28
                GoTo Ret28
            Case 29
                GoTo Ret29
            Case 30
                GoTo Ret30
            Case 31
                GoTo Ret31
            Case 32
                GoTo Ret32
            Case 33
                GoTo Ret33
            Case 34
                GoTo Ret34
            Case 35
                GoTo Ret35
            Case 36
                GoTo Ret36
            Case 37
                GoTo Ret37
            Case 38
                GoTo Ret38
            Case 39
                GoTo Ret39
            Case 40
                GoTo Ret40
            Case 41
                GoTo Ret41
            Case 42
                GoTo Ret42
            Case 43
                GoTo Ret43
            Case 44
                GoTo Ret44
            Case 45
                GoTo Ret45
            Case 46
                GoTo Ret46
            Case 47
                GoTo Ret47
            Case 48
                GoTo norm
            Case 49
                GoTo Ret49
            Case 50
                GoTo Ret50
            Case 51
                GoTo Ret51
            Case 52
                GoTo norm
            Case 53
                GoTo Ret53
            Case 54
                GoTo norm
        End Select
        ' This is reached only if PolS_Ret holds none of the listed values; the method then ends
        ' at end1.
        MsgBox("PolS_Ret error at NearSxdLine")
end1:

    End Sub
    ''' <summary>
    ''' Draws one piece of a dash pattern. The end point lies |dd| along (sCosTheta, sSinTheta) from
    ''' (xa1,ya1); the piece is drawn only when dd is not negative, and the start then moves to the
    ''' end. Example: start (0,0), cos 1, sin 0 and dd -3 give end (3,0); nothing is drawn, and the
    ''' next piece starts at (3,0).
    ''' </summary>
    Private Sub NearSxdLineputTmhma(ByRef olddr As Short, ByRef where As Short, ByRef oldwhere As Short, ByRef iStack As Integer, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef atr As Short, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef Xhorind As Single, ByRef synt As Single, ByRef scrwy As Integer, ByRef pointW As Single, ByRef inwinsel As Short, ByRef SelClr As Short, ByRef SelPoi As Short, ByRef BakRnd As Short, ByRef sCosTheta As Single, ByRef sSinTheta As Single, ByRef dd As Single)

        ' Abs lets a negative entry advance the walk by its size while still marking it as a gap.
        xa2 = xa1 + sCosTheta * Abs(dd)
        ya2 = ya1 + sSinTheta * Abs(dd)

        If dd >= 0 Then
            NearSxdLineShowL(olddr, where, oldwhere, iStack, xa1, ya1, xa2, ya2, atr, minscrx, minscry, Xhorind, synt, scrwy, pointW, inwinsel, SelClr, SelPoi, BakRnd)
        End If

        ' Because xa1 and ya1 are ByRef, the caller's start point advances for the next piece.
        xa1 = xa2
        ya1 = ya2

    End Sub
    ''' <summary>
    ''' Draws one sub-segment by calling NearSxdLine again with style 0 and where 0, so it is drawn
    ''' solid and is not buffered a second time. DrawStyle and where are saved into olddr and
    ''' oldwhere and put back afterwards.
    ''' </summary>
    Private Sub NearSxdLineShowL(ByRef olddr As Short, ByRef where As Short, ByRef oldwhere As Short, ByRef iStack As Integer, ByRef xa1 As Single, ByRef ya1 As Single, ByRef xa2 As Single, ByRef ya2 As Single, ByRef atr As Short, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef Xhorind As Single, ByRef synt As Single, ByRef scrwy As Integer, ByRef pointW As Single, ByRef inwinsel As Short, ByRef SelClr As Short, ByRef SelPoi As Short, ByRef BakRnd As Short)

        olddr = DrawStyle
        DrawStyle = 0

        oldwhere = where
        where = 0

        ' Raising iStack above 1 makes the nested call skip object snap and the background stroke.
        iStack = iStack + 1  ' no recursive show line

        ' Minx..ymaxv and DrawPax here are the names visible in this class scope, not
        ' NearSxdLine's parameters, and DrawStyle is the value just set to 0.
        NearSxdLine(xa1, ya1, xa2, ya2, atr, Minx, Miny, Maxx, Maxy, xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, pointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, iStack)

        DrawStyle = olddr
        where = oldwhere
    End Sub
    ''' <summary>
    ''' Wide pens go through CyrazoWidthLine unless NoWidthOn is 1. The pen width is forced to 1
    ''' during the draw and restored afterwards.
    ''' </summary>
    Public Sub NearShowLine(ByRef Paxos As Short, ByRef fIsSel As Boolean, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef Lxrv As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer)
        Dim dwidth As Short

        dwidth = prgGlobals.oCyrazo(avIndex).pWidth

        prgGlobals.oCyrazo(avIndex).pWidth = 1


        ' Paxos is the width count: 1 selects the thin CyrazoLine even when NoWidthOn is 0, and
        ' any other value is passed on as the width of CyrazoWidthLine.
        If Paxos = 1 Or NoWidthOn = 1 Then
            prgGlobals.oModSxd3(avIndex).CyrazoLine(x1, y1, x2, y2, Lxrv, fIsSel)
        Else
            prgGlobals.oModSxd3(avIndex).CyrazoWidthLine(x1, y1, x2, y2, Lxrv, Paxos, fIsSel)
        End If


        prgGlobals.oCyrazo(avIndex).pWidth = dwidth


    End Sub
    ''' <summary>
    ''' Hands the current line-type scale and point width out through the ByRef arguments.
    ''' </summary>
    Public Sub GetStyleParaM(ByRef LtScl As Single, ByRef Lpw As Single)

        LtScl = LtypeScl
        Lpw = PointWd

    End Sub


    ''' <summary>
    ''' Passes each endpoint, widened to Integer, to LongInRange together with the window
    ''' xminv..ymaxv.
    ''' </summary>
    Public Sub CheckRangePoints(ByRef x1m As Short, ByRef y1m As Short, ByRef x2m As Short, ByRef y2m As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer)

        LongInRange(CInt(x1m), CInt(y1m), xminv, yminv, xmaxv, ymaxv)
        LongInRange(CInt(x2m), CInt(y2m), xminv, yminv, xmaxv, ymaxv)

    End Sub
    ''' <summary>
    ''' Sets the shared MyClr flag to 1 for a drawable color and to 0 when cclrb is negative, equals
    ''' the background BakRnd or equals the selection marker SelPoi. Example: cclrb 7 with BakRnd 0
    ''' and SelPoi 5 leaves MyClr at 1, while cclrb 0 gives 0.
    ''' </summary>
    Public Sub BlockColor(ByRef cclrb As Short, ByRef BakRnd As Short, ByRef SelPoi As Short, ByRef SelClr As Short)

        MyClr = 1

        If cclrb < 0 Then
            MyClr = 0
        End If

        If cclrb = BakRnd Then
            MyClr = 0
        End If

        If cclrb = SelPoi Then
            MyClr = 0
        End If
    End Sub
    ''' <summary>
    ''' Appends FF to aA when the combined length is at most pr1 or at most pr2, that is at most the
    ''' larger of the two. okadd reports 1 for an append, and 0 when the result would be too long,
    ''' leaving aA unchanged. Example: lengths 70 and 15 with pr1 80 and pr2 100 give 85, which
    ''' appends through the second branch.
    ''' </summary>
    Public Sub addinselstr(ByRef aA As String, ByRef FF As String, ByRef pr1 As Single, ByRef pr2 As Single, ByRef okadd As Short)

        Dim apot As Single

        okadd = 1

        apot = VB.Len(aA) + VB.Len(FF)
        If apot <= pr1 Then
            aA = aA & FF
        ElseIf apot > pr1 And apot <= pr2 Then
            aA = aA & FF
        Else
            okadd = 0
        End If
    End Sub
    ''' <summary>
    ''' Uses the same length rule as addinselstr, measured with cAddString.Length and appended with
    ''' AddString.
    ''' </summary>
    Public Sub addInAddStr(ByRef sObjStr As cAddString, ByRef FF As String, ByRef pr1 As Single, ByRef pr2 As Single, ByRef okadd As Short)

        Dim apot As Single

        okadd = 1

        apot = sObjStr.Length + VB.Len(FF)
        If apot <= pr1 Then
            sObjStr.AddString(FF)
        ElseIf apot > pr1 And apot <= pr2 Then
            sObjStr.AddString(FF)
        Else
            okadd = 0
        End If
    End Sub
    ''' <summary>
    ''' Transforms both endpoints by mat2 through FastTransForm2xy and draws the result with
    ''' SxdLine; the copies are transformed, so x1..y2 keep their values for the caller.
    ''' </summary>
    Public Sub ShowTranfLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef mat2(,) As Single, ByRef atr As Short)

        Dim xout1, xout2, yout1, yout2 As Single

        ' The copies pair up as (xout1,xout2) for the first point and (yout1,yout2) for the
        ' second, which is how FastTransForm2xy and SxdLine receive them.
        Equal4Single(xout1, xout2, yout1, yout2, x1, y1, x2, y2)
        FastTransForm2xy(xout1, xout2, mat2)
        FastTransForm2xy(yout1, yout2, mat2)


        prgGlobals.oModSxd(avIndex).SxdLine(xout1, xout2, yout1, yout2, atr)

    End Sub
End Class

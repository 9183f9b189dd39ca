' Draws arcs, lines, points and circles for the drawing slot chosen by avIndex, and opens and
' saves the sxd temporary files. Each draw routine does nothing while SkipDraw is set. Otherwise
' it sends the shape down a zoom-bitmap path and a screen path. Both paths get the shared view
' state (Minx..Maxy, minscrx, minscry, Xhorind, synt and the selection colours) and go to the
' oModSxd2 or oModSxd3 helpers. Lines with a complex style are split into pattern pieces through
' DrawComplexLineTypes. DrawPax and DrawStyle are class-wide pen settings: SxdLineEx and SxdPoint
' override and restore them, while SxdLine and SxdCircle read them as they are.
Option Strict Off
Option Explicit On
Partial Friend Class cModSxd
	
	
	
	
	''' <summary>
	''' Maps the arc's centre, start point and radius from world units to pixels twice. The first
	''' mapping uses the zoom bitmap's own GetX, GetY and GetHeight, and the second uses the screen
	''' transform. Each result goes to CyrazoArc with the angles unchanged.
	''' </summary>
	Friend Sub SxdArcEx(ByVal xc As Single, ByVal yc As Single, ByVal xStart As Single, ByVal yStart As Single, ByVal r As Single, ByVal eStartAngle As Single, ByVal eEndAngle As Single, ByRef atr As Short, ByRef drPax As Short, ByRef drStyle As Short)
        If Not oDim(avIndex).SkipDraw Then
            Dim atrarc As Short
            Dim xcenter As Integer
            Dim ycenter As Integer
            Dim xstart1 As Integer
            Dim ystart1 As Integer
            Dim xx As Single
            Dim yy As Single
            Dim bClrChanged As Boolean
            Dim r1 As Integer
            atrarc = atr
            bClrChanged = False
            ' The selection-marker attribute is drawn in the selection colour. bClrChanged reports
            ' this swap only to the screen CyrazoArc call, because the zoom-bitmap call always
            ' passes False.
            If atr = SelPoi Then
                atrarc = SelClr
                bClrChanged = True
            End If


            ' The double negation reduces to: the zoom bitmap exists and where is 0, or erase mode
            ' is on. In either case nothing goes to the zoom bitmap while the crosshair is shown.
            If (Not (Not oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Or where <> 0) Or oModSxd(avIndex).GetEraseOn <> 0) AndAlso Not oDim(avIndex).CrossHairOn Then

                ' m_ZoomBitmap is True only for this one CyrazoArc call and is cleared again
                ' before the screen pass below.
                oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = True

                xcenter = oBmpScreen(avIndex).oZoomBitmap.GetX(xc)
                ycenter = oBmpScreen(avIndex).oZoomBitmap.GetY(yc)
                xstart1 = oBmpScreen(avIndex).oZoomBitmap.GetX(xStart)
                ystart1 = oBmpScreen(avIndex).oZoomBitmap.GetY(yStart)

                r1 = oBmpScreen(avIndex).oZoomBitmap.GetHeight(r)

                oModSxd3(avIndex).CyrazoArc(xcenter, ycenter, xstart1, ystart1, r1, eStartAngle, eEndAngle, atrarc, False)

                oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False

            End If

            xx = xc - Minx
            ' Screen x is (world x - Minx) * Xhorind + minscrx, rounded by CInt.
            xcenter = CInt(xx * Xhorind + minscrx)

            ' With a top-left origin, y uses the x scale Xhorind and grows with world y. Otherwise
            ' y is scaled by synt and subtracted from minscry, so a larger world y gives a smaller
            ' pixel y.
            If oProp(avIndex).OriginTopLeft Then
                yy = yc - Miny
                ycenter = CInt(yy * Xhorind + minscry)
            Else
                yy = yc - Miny
                ycenter = CInt(yy * synt)
                ycenter = minscry - ycenter
            End If

            xx = xStart - Minx
            xstart1 = CInt(xx * Xhorind + minscrx)

            If oProp(avIndex).OriginTopLeft Then
                yy = yStart - Miny
                ystart1 = CInt(yy * Xhorind + minscry)
            Else
                yy = yStart - Miny
                ystart1 = CInt(yy * synt)
                ystart1 = minscry - ystart1
            End If
            ' The radius is converted by mapping both 0 and r through the x transform and taking
            ' the absolute difference, so the Minx and minscrx offsets cancel. For example,
            ' Minx=10, Xhorind=2, minscrx=5 and r=3 give CInt(-15) and CInt(-9), so r1 = 6.
            xx = 0.0# - Minx
            r1 = CInt(xx * Xhorind + minscrx)

            xx = r - Minx
            r1 = Math.Abs(CInt(xx * Xhorind + minscrx) - r1)

            oModSxd3(avIndex).CyrazoArc(xcenter, ycenter, xstart1, ystart1, r1, eStartAngle, eEndAngle, atrarc, bClrChanged)
        End If
    End Sub

    ''' <summary>
    ''' Draws a line with a width and style given by the caller. DrawPax and DrawStyle are switched
    ''' to drPax and drStyle for the duration and restored at the end, so the class-wide pen is the
    ''' same afterwards.
    ''' </summary>
    Friend Sub SxdLineEx(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef drPax As Short, ByRef drStyle As Short)
        If Not oDim(avIndex).SkipDraw Then
            Dim atr1 As Short
            Dim atr2 As Short
            Dim bhit As Short
            Dim linecount As Integer
            Dim lLineCount As Integer
            Dim lStyle As String
            Dim dx As Single
            Dim vX0() As Single
            Dim vY0() As Single
            Dim vB0() As Single
            Dim vX1() As Single
            Dim vY1() As Single
            Dim vB1() As Single
            Dim i As Integer
            Dim X1 As Single
            Dim Y1 As Single
            Dim X2 As Single
            Dim Y2 As Single
            Dim dist As Single
            ' Save current draw attributes
            atr1 = DrawPax
            atr2 = DrawStyle

            'set the draw attributes
            DrawPax = drPax
            DrawStyle = drStyle

            ' lLineCount starts at 1 and is handed to every NearSxdLine call below.
            lLineCount = 1

            ' Complex styles are drawn as pattern pieces. X1..Y2 receive the endpoints, so the
            ' clip test works on them rather than on sx1..sy2.
            If oProp(avIndex).IsComplexLineStyle(drStyle) Then
                dx = oProp(avIndex).LineStyleScale
                lStyle = oProp(avIndex).GetLineStyle(drStyle)

                Equal4Single(X1, Y1, X2, Y2, sx1, sy1, sx2, sy2)
                psalidisilineW(Minx, Miny, Maxx, Maxy, X1, Y1, X2, Y2, bhit)

                ' A bhit of 2 from psalidisilineW skips the line completely; any other result
                ' draws it.
                If bhit <> 2 Then
                    oMath(avIndex).Distance(X1, Y1, X2, Y2, dist)
                    ' Pattern pieces are built only when the line is shorter than 200
                    ' pattern-scale units. For example, dist 500 with dx 2 gives 250, so linecount
                    ' stays 0 and the solid fallback below is used.
                    If (dist / dx) < 200 Then

                        ' Before the pieces are drawn, the whole line is painted into the zoom
                        ' bitmap in the background colour BakRnd with style 0, so the gaps between
                        ' pieces show background there.
                        oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, BakRnd, Minx, Miny, Maxx, Maxy, xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd)

                        ' DrawComplexLineTypes fills the 1-based arrays vX0/vY0 and vX1/vY1 with
                        ' the start and end points of each piece, and returns the number of
                        ' pieces.
                        linecount = DrawComplexLineTypes(sx1, sy1, sx2, sy2, dx, lStyle, vX0, vY0, vB0, vX1, vY1, vB1, avIndex)
                    End If

                    ' With no pieces, the line is drawn solid with style 0 at twice DrawPax, both
                    ' into the zoom bitmap and on screen.
                    If linecount = 0 Then
                        'write to zoom bitmap if necessary
                        oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                                                     xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                                     scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax * 2, 0, BakRnd)


                        oModSxd2(avIndex).NearSxdLine(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                         xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                         scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax * 2, 0, BakRnd, lLineCount)
                    Else
                        ' Each piece is drawn solid at the plain DrawPax width, first to the zoom
                        ' bitmap and then to the screen.
                        For i = 1 To linecount


                            'write to zoom bitmap if necessary
                            oModSxd2(avIndex).NearSxdLineZoomBitmap(vX0(i), vY0(i), vX1(i), vY1(i), atr, Minx, Miny, Maxx, Maxy, _
                                                                                         xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                                         scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd)

                            oModSxd2(avIndex).NearSxdLine(vX0(i), vY0(i), vX1(i), vY1(i), atr, Minx, Miny, Maxx, Maxy, _
                                                             xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                             scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd, lLineCount)
                        Next


                    End If
                End If
            Else
                'write to bitmap if necessary
                oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                                             xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                             scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd)
                ' Simple styles skip the clip and length checks and pass DrawStyle through
                ' unchanged.
                oModSxd2(avIndex).NearSxdLine(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                  xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                  scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, lLineCount)
            End If
            ' Restore draw attributes
            DrawPax = atr1
            DrawStyle = atr2
        End If
    End Sub

    ''' <summary>
    ''' Sets the class-wide pen width and returns the previous width so the caller can put it back
    ''' later. DrawWidth reads the current value.
    ''' </summary>
    Friend Function SetDrawWidth(ByRef drPax As Short) As Short
        Dim oldDrPax As Short
        oldDrPax = DrawPax
        DrawPax = drPax
        SetDrawWidth = oldDrPax
    End Function

    ''' <summary>
    ''' Draws a point as a zero-length line through the same zoom-bitmap and screen helpers used for
    ''' lines. A pStyle or pPax of -1 keeps the current DrawStyle or DrawPax. Both values are
    ''' restored on exit, so the pen is unchanged afterwards.
    ''' </summary>
    Friend Sub SxdPoint(ByRef sx1 As Single, ByRef sy1 As Single, ByRef atr As Short, _
                            ByRef pStyle As Short, ByRef pPax As Short, ByRef sProperties() As String)
        If Not oDim(avIndex).SkipDraw Then
            Dim x2 As Single
            Dim y2 As Single
            Dim savedStyle As Short
            Dim savedWeight As Short
            Dim LCount As Integer
            ' We'll treat it as a line with identical starting
            ' and ending points.
            x2 = sx1
            y2 = sy1
            ' Set "DrawStyle" and "DrawPax" private variables to the
            ' passed arguments "pStyle" and "pPax" but
            ' save their original values first:
            savedStyle = DrawStyle
            savedWeight = DrawPax
            If pStyle <> -1 Then DrawStyle = pStyle
            If pPax <> -1 Then DrawPax = pPax
            '
            oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, x2, y2, atr, Minx, Miny, Maxx, Maxy, _
                                                   xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                   scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd)
            LCount = 1
            oModSxd2(avIndex).NearSxdLine(sx1, sy1, x2, y2, atr, Minx, Miny, Maxx, Maxy, _
                                            xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                            scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, LCount)
            ' Restore original values of private variables
            DrawStyle = savedStyle
            DrawPax = savedWeight
        End If
    End Sub

    ''' <summary>
    ''' Draws a circle with the current DrawPax and DrawStyle. It draws into the zoom bitmap first,
    ''' under the same condition SxdArcEx uses, and then on screen. NearSxdCircle receives world
    ''' coordinates together with the view values.
    ''' </summary>
    Friend Sub SxdCircle(ByRef cx As Single, ByRef cy As Single, ByRef r As Single, ByRef atr As Short)
        If Not oDim(avIndex).SkipDraw Then
            Dim LCount As Integer

            ' Steps are as follows
            ' - draw circle through zoombitmap function

            If (Not (Not oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Or where <> 0) Or oModSxd(avIndex).GetEraseOn <> 0) AndAlso Not oDim(avIndex).CrossHairOn Then
                LCount = 1

                ' m_ZoomBitmap is raised only around the zoom-bitmap call and lowered before the
                ' screen call.
                oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = True

                oModSxd2(avIndex).NearSxdCircle(cx, cy, r, atr, Minx, Miny, Maxx, Maxy, xminv, yminv, _
                                                xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, _
                                                SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, LCount)

                oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False
            End If
            ' LCount is set to 1 again, so the screen call starts from the same count as the
            ' zoom-bitmap call.
            LCount = 1

            oModSxd2(avIndex).NearSxdCircle(cx, cy, r, atr, Minx, Miny, Maxx, Maxy, xminv, yminv, _
                                            xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, _
                                            SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, LCount)

        End If
    End Sub

    ''' <summary>
    ''' Follows the same path as SxdLineEx but takes the current DrawPax and DrawStyle instead of
    ''' passed values, so the pen is neither changed nor restored. Unlike SxdLineEx, the solid
    ''' fallback for a complex style keeps DrawPax rather than doubling it.
    ''' </summary>
    Friend Sub SxdLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short)
        Dim LineCount As Integer

        ' LineCount is set before the SkipDraw check and passed to each NearSxdLine call below.
        LineCount = 1

        If Not oDim(avIndex).SkipDraw Then

            Dim bhit As Short
            Dim complexCount As Integer
            Dim lStyle As String
            Dim dx As Single
            Dim vX0() As Single
            Dim vY0() As Single
            Dim vB0() As Single
            Dim vX1() As Single
            Dim vY1() As Single
            Dim vB1() As Single
            Dim i As Integer
            Dim X1 As Single
            Dim Y1 As Single
            Dim X2 As Single
            Dim Y2 As Single
            Dim dist As Single

            If oProp(avIndex).IsComplexLineStyle(DrawStyle) Then
                dx = oProp(avIndex).LineStyleScale
                lStyle = oProp(avIndex).GetLineStyle(DrawStyle)

                Equal4Single(X1, Y1, X2, Y2, sx1, sy1, sx2, sy2)
                psalidisilineW(Minx, Miny, Maxx, Maxy, X1, Y1, X2, Y2, bhit)

                If bhit <> 2 Then
                    oMath(avIndex).Distance(X1, Y1, X2, Y2, dist)
                    ' This is the same 200-unit limit as in SxdLineEx: once dist/dx reaches 200,
                    ' complexCount stays 0 and the line is drawn solid.
                    If (dist / dx) < 200 Then

                        oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, BakRnd, Minx, Miny, Maxx, Maxy, xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd)

                        complexCount = DrawComplexLineTypes(sx1, sy1, sx2, sy2, dx, lStyle, vX0, vY0, vB0, vX1, vY1, vB1, avIndex)
                    End If

                    If complexCount = 0 Then
                        'write to zoom bitmap if necessary
                        oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                                                     xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                                     scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd)

                        oModSxd2(avIndex).NearSxdLine(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                         xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                         scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd, LineCount)
                    Else
                        For i = 1 To complexCount


                            'write to zoom bitmap if necessary
                            oModSxd2(avIndex).NearSxdLineZoomBitmap(vX0(i), vY0(i), vX1(i), vY1(i), atr, Minx, Miny, Maxx, Maxy, _
                                                                                         xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                                         scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd)

                            oModSxd2(avIndex).NearSxdLine(vX0(i), vY0(i), vX1(i), vY1(i), atr, Minx, Miny, Maxx, Maxy, _
                                                             xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                             scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, 0, BakRnd, LineCount)
                        Next


                    End If
                End If
            Else
                oModSxd2(avIndex).NearSxdLineZoomBitmap(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                                             xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                                             scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd)
                oModSxd2(avIndex).NearSxdLine(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, _
                                                  xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, _
                                                  scrwy, SlPointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, LineCount)
            End If
        End If
    End Sub

    Friend Function DrawWidth() As Short
        DrawWidth = DrawPax
    End Function

    ''' <summary>
    ''' Stores the four given values into the module fields selx1m, sely1m, selx2m and sely2m, in
    ''' that order.
    ''' </summary>
    Friend Sub SetSelmxy(ByRef slx1m As Single, ByRef sly1m As Single, ByRef slx2m As Single, ByRef sly2m As Single)
        Equal4Single(selx1m, sely1m, selx2m, sely2m, slx1m, sly1m, slx2m, sly2m)
    End Sub

    ''' <summary>
    ''' Sets up maxHandle sxd temporary files in the working directory, each named sxd, then Fnst of
    ''' its index, then .tmp. Each file is opened through Openf, with its handle stored in sxdhndl.
    ''' Because the loop starts at 1, index 0 of sxdhndl and sxdfile stays empty. After the files,
    ''' it calls NearLshow0 and resets oHandle.
    ''' </summary>
    Friend Sub OpenSxdFiles()
        Dim lngstart As Single
        Dim lngLen As Single
        Dim rc As Single
        Dim iFileHwnd As Single
        Dim iOpenOpt As Short

        ' With maxHandle fixed at 1, the loop opens exactly one file.
        maxHandle = 1

        ReDim sxdhndl(maxHandle)
        ReDim sxdfile(maxHandle)
        For lngstart = 1 To maxHandle
            lngLen = 0
            rc = 2 'open for Output binary
            iFileHwnd = 0

            sxdfile(lngstart) = oDim(avIndex).sWorkDir & "sxd" & Fnst(lngstart) & ".tmp"
            Openf(lngLen, rc, sxdfile(lngstart), sxdhndl(lngstart), iOpenOpt, iFileHwnd, False)
        Next lngstart

        oModCyrazo(avIndex).NearLshow0(wasopen, LShow)

        oHandle(avIndex).ResetHandle()
    End Sub

    ''' <summary>
    ''' Saves the drawing under sxdfl. okSv is 0 on entry and stays 0 when the name is empty, in
    ''' which case nothing else happens. Otherwise okSv becomes 1 after the handles are gathered.
    ''' The changed flag is then cleared and the gathered handle list erased.
    ''' </summary>
    Friend Sub SAVEsxdFile(ByRef sxdfl As String, ByRef okSv As Short)
        Dim sOldCyrazoFile As String

        okSv = 0

        If Len(sxdfl) Then
            ' GiveMeFile receives the target name together with savefile, which is emptied again
            ' once the objects have been shown.
            oModSxd1(avIndex).GiveMeFile(sxdfl, savefile)

            ' sCyrazoFile points at the target only while handles are gathered and objects are
            ' shown; then the old name is put back. fIsSaving is True only around GetAllHandles.
            sOldCyrazoFile = oDim(avIndex).sCyrazoFile
            oDim(avIndex).sCyrazoFile = sxdfl
            fIsSaving = True
            GetAllHandles(lExistHandles, 0, False)
            fIsSaving = False

            okSv = 1
            ' onlyselect is set to 3 before ShowObjects(0) and is not reset in this routine.
            onlyselect = 3

            ' Objects are shown while sCyrazoFile still names the target and savefile is still
            ' set. Both are cleared or put back only after this call.
            Call ShowObjects(0)

            savefile = vbNullString
            oDim(avIndex).IsChanged = False
            oDim(avIndex).sCyrazoFile = sOldCyrazoFile
            Erase lExistHandles
        End If
    End Sub
End Class

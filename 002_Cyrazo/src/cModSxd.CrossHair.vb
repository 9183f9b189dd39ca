' Mouse-cursor drawing, zoom-view bookkeeping, layer-flag packing and small state accessors for
' one drawing instance, all going through the per-instance objects in prgGlobals selected by
' avIndex (mIndex in CyrazoAction_EndLineOn). CrossHair is the entry point for the cursor: it runs
' ExtraCrossHair, then sends the position either to StaurosMouse for the main view or to
' StaurosWindowMouse, which switches the scale to the zoom box and back. StaurosMouse draws its
' previews in draw mode 1 and always returns the mode to 0 at the Nxt label. ZoomRange recomputes
' the screen-to-drawing scale that SxdMouseXY, SxdIntPoint and the DrawUnits functions depend on,
' so it must run after any change of visible range.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class cModSxd


	Private Sub CyrazoAction_EndLineOn(ByRef mIndex As Integer, ByRef noshst As Short, ByRef fSelPointsDone As Boolean, ByRef LineCnt As Short, ByRef tVertexSel As String, ByRef sProperties() As String)
        ' The cursor is redrawn only when noshst is 0; a nonzero noshst suppresses this one redraw
        ' and is reset to 0, so the next call draws again.
        prgGlobals.oDim(mIndex).WriteTohDC = False
        
        If noshst = 0 Then
            CrossHair(prgGlobals.oDim(mIndex).AvMouseX, prgGlobals.oDim(mIndex).AvMouseY, stauroson, selecton)
        Else
            noshst = 0
        End If
        If fSelPointsDone Then
            fSelPointsDone = False
            prgGlobals.oModSxd1(mIndex).CancelLine(lineon, lineoff, firstsec, points3On, pointOn, ArcOn, LineCnt)
            ' The selection is copied before CancelVertexSel because VertexSel is passed ByRef and
            ' may be changed by it; the event then reports the selection as it stood before
            ' cancelling.
            tVertexSel = VertexSel
            prgGlobals.oModSxd1(mIndex).CancelVertexSel(VertexSel, VertRec, BakRnd, SelectV, sProperties)
            prgGlobals.oDim(mIndex).fExitAction = False
            prgGlobals.oModCyrazo(mIndex).RaiseEventSelectedPointsDone(tVertexSel, VertRec, True)
            tVertexSel = vbNullString
        End If
	End Sub
	
	Public Sub AddToZoomStack(ByRef mzx1 As Single, ByRef mzy1 As Single, ByRef mzx2 As Single, ByRef mzy2 As Single)
        ' An upper bound of 0 is taken as an unallocated zoom stack, and the call is ignored
        ' without setting fZmAllChange.
        If UboundSngX(zoomxy) = 0 Then Exit Sub
		If Not prgGlobals.oDim(avIndex).MagnifyOn Then
			If Not prgGlobals.oDim(avIndex).fNotAddInStack Then
				' The index advances only for a new entry; with fNotAddInStack set, the current
				' slot is rewritten in place. At the top, e.g. maxzoom 10 and zoompoint 10, it
				' goes to 11 and is clamped back to 10, so the last slot is overwritten.
				zoompoint = zoompoint + 1
				If zoompoint > maxzoom Then
					zoompoint = maxzoom
				End If
			End If
            ' Runs only when magnify mode is off; Equal4Single gets the four slots of row
            ' zoompoint together with the new window corners.
            Equal4Single(zoomxy(zoompoint, 1), zoomxy(zoompoint, 2), zoomxy(zoompoint, 3), zoomxy(zoompoint, 4), mzx1, mzy1, mzx2, mzy2)
        End If
        prgGlobals.oDim(avIndex).fZmAllChange = True
	End Sub
	
	Public Sub RefreshPenProperties()
        ' ReadPenProperties fills the Gr* fields ByRef, so it has to run before the calls below
        ' that read them.
        prgGlobals.oProp(avIndex).ReadPenProperties(GrClr, GrPax, GrStyle, GrSthZ1, GrSthZ2, GrTxtSt, GrtxtScl, LtypeScl, GrPtype)
        prgGlobals.oModSxd2(avIndex).SetLtypeScale(LtypeScl, SlPointW)
		DrawPax = GrPax
        DrawStyle = GrStyle
        prgGlobals.oModSxd2(avIndex).SetCurLCW(LayerNo, GrClr, GrPax)
	End Sub


    Public Sub RefreshGrid()
        If Not prgGlobals.oProp(avIndex).AutoRedraw Then Exit Sub
        ' AfterPaint is raised before the grid checks, so it fires even when the grid stays
        ' hidden.
        prgGlobals.oModEvents(avIndex).RaiseAfterPaint()

        'Redraw Grid if needed
        If prgGlobals.oDim(avIndex).NoShowGrid Then Exit Sub
SkipGrid:
        ' Only the value 1 draws the grid; any other GridOn value leaves it off.
        If GridOn <> 1 Then Exit Sub
        ' Anti-aliasing is saved, forced off for the grid and put back afterwards, so the caller's
        ' setting is unchanged.
        Dim bAAOn As Boolean = prgGlobals.oProp(avIndex).AntiAliasingOn 'turn AA off ( for grid)
        prgGlobals.oProp(avIndex).AntiAliasingOn = False
        prgGlobals.oModSxd2(avIndex).ShowSxdGriD(GridDX, GridDY, GridClr, Minx, Miny, Maxx, Maxy)
        prgGlobals.oProp(avIndex).AntiAliasingOn = bAAOn
    End Sub

    Private Sub MyMsgBox(ByVal s As String)
        MsgBox(s)
    End Sub
    Public Sub ResetSxdData()
        'Set initial array for sxd data in sxd file

        'Erase dynamic arrays which are dimension by Maxlayer
        If MaxLayer = 0 Then
            ' MaxLayer 0 means the layer arrays have never been sized; 255 gives 256 entries,
            ' index 0 to 255, the size SetLayerOff and GetLayerOff expect.
            MaxLayer = 255
            ReDim LayerOff(MaxLayer), LayerLock(MaxLayer), LayerNonPrintable(MaxLayer)
        End If

        MaxBytes = 64000!
        ' 64000 / 2 is 32000, so sxdarr gets upper bound 32004; ReDim without Preserve discards
        ' its previous contents.
        ReDim sxdarr(Int(MaxBytes / 2) + 4)
        prgGlobals.oModSxd1(avIndex).NearResetSxdData(LayerNo, sxdheader, objpoi, aasxdar, nonew, arxcc, telch, BFKill, BLKlen, StartPos, aaChange, chr1, chr0, chrS, oldlastrec)
        prgGlobals.oDim(avIndex).fZmAllChange = False
        ' ResetOn stays True until fResetOn reads and clears it.
        prgGlobals.oDim(avIndex).ResetOn = True

        ' The page arrays are reallocated and cleared on every reset, while the layer arrays above
        ' are sized only once.
        ReDim xMinPage(MaxLayer), yMinPage(MaxLayer), xMaxPage(MaxLayer), yMaxPage(MaxLayer), PageObjectsCount(MaxLayer), PageHasBorder(MaxLayer)

    End Sub
    Public Sub SetLayerOff(ByRef myLayerOff() As Short)

        ' Only an array with upper bound 255 is accepted; any other size is ignored without error.
        If UboundIntX(myLayerOff) <> 255 Then Exit Sub

        'Set array for Layers off in Sxd file
        Dim rrr As Short, flera As Boolean
        If MaxLayer = 0 Then
            MaxLayer = 255
            ReDim LayerOff(MaxLayer), LayerLock(MaxLayer), LayerNonPrintable(MaxLayer)
        End If

        For rrr = 0 To MaxLayer
            ' Each entry packs three bit flags: 1 hidden, 2 locked, 4 non-printable. For example 5
            ' sets LayerOff and LayerNonPrintable to 1 and LayerLock to 0.
            If (myLayerOff(rrr) And 1) = 1 Then
                LayerOff(rrr) = 1
            Else
                LayerOff(rrr) = 0
            End If
            If (myLayerOff(rrr) And 2) = 2 Then
                LayerLock(rrr) = 1
            Else
                LayerLock(rrr) = 0
            End If
            If (myLayerOff(rrr) And 4) = 4 Then
                LayerNonPrintable(rrr) = 1
            Else
                LayerNonPrintable(rrr) = 0
            End If
        Next rrr
        'Erase page border in previews page (prgGlobals.oDim(avIndex).PageFirst, prgGlobals.oDim(avIndex).PageLast)
        ErasePageBorder()

    End Sub
    Public Sub GetLayerOff(ByRef myLayerOff() As Short)
        'Get array for Layers off in Sxd file

        If UboundIntX(myLayerOff) <> 255 Then ReDim myLayerOff(255)

        Dim rrr As Short
        If MaxLayer = 0 Then
            MaxLayer = 255
            ReDim LayerOff(MaxLayer), LayerLock(MaxLayer), LayerNonPrintable(MaxLayer)
        End If

        For rrr = 0 To MaxLayer
            ' This is the reverse of SetLayerOff: a layer that is both hidden and locked yields 1
            ' Or 2 = 3.
            myLayerOff(rrr) = 0
            If LayerOff(rrr) = 1 Then myLayerOff(rrr) = myLayerOff(rrr) Or 1
            If LayerLock(rrr) = 1 Then myLayerOff(rrr) = myLayerOff(rrr) Or 2
            If LayerNonPrintable(rrr) = 1 Then myLayerOff(rrr) = myLayerOff(rrr) Or 4
        Next rrr

    End Sub

    Public Function LayerOffVal(ByRef index0 As Short) As Short
        ' The three flags are ORed together, so the result is nonzero if any of them is set but
        ' does not tell which one.
        LayerOffVal = LayerOff(index0) Or LayerLock(index0) Or LayerNonPrintable(index0)
    End Function

    Public Sub RedrawLastObjects(ByRef sLastObjs As String)
        Dim bOldWriteToHdc As Boolean
        Dim bOldDrawChange As Short
        Dim mSelectStr As String

        If VB.Len(sLastObjs) = 0 Then Exit Sub
        bOldWriteToHdc = prgGlobals.oDim(avIndex).WriteTohDC
        ' Without AutoRedraw, the redraw is kept off the device context for its duration, and the
        ' saved value is restored at the end.
        If Not prgGlobals.oProp(avIndex).AutoRedraw Then prgGlobals.oDim(avIndex).WriteTohDC = False

        bOldDrawChange = drawchange
        drawchange = 0
        ' The current selection string is pushed aside so ShowObjects draws only sLastObjs.
        ' RedrawLast is 1 only during this call, and the selection is popped back afterwards.
        prgGlobals.oModSxd1(avIndex).PushSelectStr(SelectStr, mSelectStr)

        SelectStr = sLastObjs

        RedrawLast = 1
        ShowObjects(0)
        RedrawLast = 0
        SelectStr = vbNullString
        prgGlobals.oModSxd1(avIndex).PopSelectStr(mSelectStr, SelectStr)
        mSelectStr = vbNullString

        drawchange = bOldDrawChange
        prgGlobals.oDim(avIndex).WriteTohDC = bOldWriteToHdc
        prgGlobals.oAvControls(avIndex).RefreshControls(0)
    End Sub

    Public Function fResetOn() As Boolean
        ' Read-and-clear: returns True once after ResetSxdData, then False until the next reset.
        fResetOn = prgGlobals.oDim(avIndex).ResetOn
        prgGlobals.oDim(avIndex).ResetOn = False
    End Function
    Public Function GetLastRecStr() As String
        GetLastRecStr = LastRec
    End Function
    Public Sub MainExplodeStr()
        ' The first call fills ExplodeStr with two copies of LastRec. Later calls overwrite at
        ' most three characters from position 4 without changing its length, so with a
        ' three-character LastRec only the second copy changes.
        If VB.Len(ExplodeStr) = 0 Then
            ExplodeStr = LastRec & LastRec
            Exit Sub
        End If
        Mid(ExplodeStr, 4, 3) = LastRec
    End Sub
    Public Sub statuslinemsg(ByRef J As String, ByRef atr As Short)
        prgGlobals.oModSxd1(avIndex).StatusLineInside(J, atr, cmndlx0, inpcomx, inpcomy, cmndlinew, OldComH)
    End Sub
    Public Sub sxdmsg(ByRef msg As String, ByRef soundon As Short)
        Dim widis As String

        Dim cmndline As String

        ' Only cmndline is used from this call; widis is discarded at once.
        prgGlobals.oModSxd1(avIndex).GiveMeCmndLStr(cmndlinew, widis, cmndlx0, inpcomy, cmndline)
        widis = vbNullString

        If VB.Len(cmndline) Then
            ' A non-empty command line is scrolled up first, so the message does not overwrite it.
            prgGlobals.oModSxd1(avIndex).scrollcmndline(upycmnd, prgGlobals.lastline - 2, prgGlobals.mauro, cmndlx0, cmndlinew, inpcomx, inpcomy)
            cmndline = vbNullString
        End If
        ' The message always goes out with the prgGlobals.mauro attribute, prefixed by msgline;
        ' soundon = 1 also calls hxos.
        statuslinemsg(msgline & msg, prgGlobals.mauro)
        If soundon = 1 Then hxos()
    End Sub
    Public Sub EraseSelStr()
        SelectStr = vbNullString
        NeedSelStr = 0
    End Sub

    Public Sub getdspentolimsg(ByRef energty As Short, ByRef enterm As String)
        prgGlobals.oModCyrazo(avIndex).Neargetdspentolimsg(energty, enterm, maxkvd, entolmsg, cmndline, sxdk)

    End Sub
    Public Sub ReSetClick()
        Click = -1
    End Sub


    Public Function sxdkleidi(ByRef cs As String) As Boolean

        ' The view bounds and mouse and click state are passed ByRef, so FastSxdKleidi may update
        ' them along with returning its result.
        sxdkleidi = prgGlobals.oModSxd2(avIndex).FastSxdKleidi(cs, SnapOn, GridMdx, GridMdy, xminv, yminv, xmaxv, ymaxv, eventmouse, OrthoOn, stauroson, oldstauros, oldxm, oldym, nowin, checkclick, selecton, oldselecton, oldeventm, klikevent, lineon, klikx, kliky, zoomon, Click, Mmove)

    End Function
    Public Sub CrossHair(ByRef oldxm As Short, ByRef oldym As Short, ByRef oldstauros As Short, ByRef oldselecton As Short)

        Dim vVert As Single
        Dim vhoriz As Single
        Dim oldPause As Boolean

        If prgGlobals.oProp(avIndex).CrossHairOff Then Exit Sub
        ' Zoom-bitmap drawing is paused while the cursor is drawn and then restored to its
        ' previous value rather than forced off, so an outer pause stays in effect.
        oldPause = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw
        prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = True
        prgGlobals.oModSxd3(avIndex).ExtraCrossHair(oldxm, oldym, oldstauros, oldselecton, xminv, yminv, xmaxv, ymaxv, Click)

        ' Without an active zoom box, or while zoomon is nonzero, the cursor is always drawn in
        ' the main view.
        If ZoomBox = 0 Or ZoomBon = 0 Or zoomon <> 0 Then
            StaurosMouse(oldxm, oldym, oldstauros, oldselecton)
        Else
            If oldxm >= xminv And oldxm <= xmaxv Then
                If oldym >= yminv And oldym <= ymaxv Then
                    If oldstauros = 1 Then

                        ' In the zoom-box case nothing is drawn unless the cursor is inside the
                        ' view and oldstauros is 1. The pixel position is converted to drawing
                        ' units to test it against the tzx1..tzx2, tzy1..tzy2 box.
                        SxdMouseXY(oldxm, oldym, vhoriz, vVert, 0!)

                        If vhoriz >= tzx1 And vhoriz <= tzx2 Then
                            If vVert >= tzy1 And vVert <= tzy2 Then
                                ' Inside the box the select cursor is marked as not visible, and
                                ' the cursor is drawn with the zoom box's scale instead.
                                prgGlobals.oDim(avIndex).SelectIsVisible = False
                                StaurosWindowMouse(oldxm, oldym, oldstauros, oldselecton)
                            Else
                                StaurosMouse(oldxm, oldym, oldstauros, oldselecton)
                            End If
                        Else
                            StaurosMouse(oldxm, oldym, oldstauros, oldselecton)
                        End If
                    End If
                End If
            End If
        End If
        prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = oldPause

    End Sub

    Public Sub StaurosWindowMouse(ByRef xms As Short, ByRef yms As Short, ByRef staur As Short, ByRef selec As Short)

        Dim y As Single
        Dim wh As Single
        Dim bInside As Single
        Dim tx As Short
        Dim ty As Short
        ' If first staurosMouse cursor is in the zoom window then
        ' if xms , yms are inside the zoom window Then
        'the possibility that staurosmouse cursor may include but be
        'bigger than zoom window boundaries has to be tested too.
        '
        If ZoomBox = 0 Or ZoomBon = 0 Then Exit Sub
        bInside = 0
        ' bInside is preset to 0 because SxdMouseXY changes nothing when horind is 0; in that
        ' case, or when the point falls outside, the method returns without drawing. y and wh
        ' receive the drawing X and Y.
        SxdMouseXY(xms, yms, y, wh, bInside)
        If bInside = 0 Then Exit Sub

        prgGlobals.oModCyrazo(avIndex).CalcSxdScreen(ntx1, nty1, ntx2, nty2, horind, xminv, yminv, xmaxv, ymaxv, scrwx, scrwy, minscrx, minscry)

        ' The scale is switched to the zoom box before converting the drawing point back to
        ' pixels, so the cursor lands where that point appears inside the box.
        ZoomRange(tzx1, tzy1, tzx2, tzy2)
        SxdIntPoint(y, wh, tx, ty)
        StaurosMouse(tx, ty, staur, selec)

        ' The main view's screen parameters and zoom range are restored; without this, later
        ' coordinate conversions would keep using the zoom-box scale.
        prgGlobals.oModCyrazo(avIndex).PopScreenPar(zx1, zy1, zx2, zy2, scrwx, scrwy, synt, wdmaxx, wdmaxy, Minx, Miny, Maxx, Maxy, ZoomDx, ZoomDy, xminv, yminv, xmaxv, ymaxv, minscrx, minscry)
        ZoomRange(zx1, zy1, zx2, zy2)

    End Sub


    Public Sub StaurosMouse(ByRef xms As Short, ByRef yms As Short, ByRef staur As Short, ByRef selec As Short)

        Dim strclr As String
        Dim TransDrp() As String
        Dim newzoompage As Single
        Dim newx As Single, newy As Single
        Dim CentX As Single, CentY As Single, RadX As Single, RadY As Single
        Dim StartAngle As Single, EndAngle As Single, Slanted As Single, Skewed As Single
        Dim secndxL As Single, selxcL As Single, selycL As Single
        Dim slx As Single, soldx As Single
        Dim stauros3 As Single
        Dim klikx0 As Short, OffX As Short, klik0 As Short
        Dim dstyle As Short, dpax As Short
        Dim bCircleRect As Short, boldon As Short
        Dim sWall As Short
        Dim iObjs As Short

        Dim oldtextincreasing As Short
        Dim pause As Boolean
        Dim bShowBox As Boolean

        ' Nothing is drawn while MacroClick is 1, while NoCursorOn is set, or unless the pixel
        ' lies inside xminv..xmaxv, yminv..ymaxv and staur is exactly 1.
        If MacroClick = 1 Then
            Exit Sub
        End If

        If prgGlobals.oDim(avIndex).NoCursorOn Then Exit Sub

        ' A nonzero staur sets pause, which is passed only to ShowBoxWithCross.
        pause = False
        If staur <> 0 Then
            pause = True
        End If
        If xms >= xminv And xms <= xmaxv Then
            If yms >= yminv And yms <= ymaxv Then
                If staur = 1 Then
                    'XOR mode sto DC

                    prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(1)

                    ' selec 3 marks a selection made while the zoom window is active, so no select
                    ' cursor is drawn for it.
                    If selec <> 0 And zoomon = 0 And selec <> 3 Then '3= mselect cause ZoomWindow is in action
                        prgGlobals.oDim(avIndex).SelectIsVisible = True
                        prgGlobals.oModSxd2(avIndex).SelectStauros(xms, selectw, horind, yms, xminv, yminv, xmaxv, ymaxv, Stclr, mselect, selecton, selx1m, sely1m, selx2m, sely2m)
                    Else
                        prgGlobals.oDim(avIndex).SelectIsVisible = False
                    End If
SelectRect:
                    'erase selectrect if on screen
                    If selec = 2 And zoomon = 0 And selec <> 3 Then GoTo Nxt '3= mselect cause ZoomWindow is in action
                    ' NearStauros1 is skipped only when selec is 0 and SelectForHideOn is set, no
                    ' line is in progress and point selection is off.
                    If Not (selec = 0 And prgGlobals.oDim(avIndex).SelectForHideOn) Or lineon <> 0 Or prgGlobals.oDim(avIndex).SelectPoints Then
                        prgGlobals.oModSxd1(avIndex).NearStauros1(xms, yms, xminv, yminv, xmaxv, ymaxv, Stclr, lineon, selectw, zoomon)
                    End If
                    ' Previews are drawn with style 0, and with width 1 when lineon > 1; both are
                    ' restored just before Nxt.
                    dstyle = DrawStyle
                    DrawStyle = 0
                    If lineon > 1 Then
                        dpax = DrawPax
                        DrawPax = 1
                    End If

                    ' newzoompage receives the fifth output here and is reused further down as a
                    ' loop counter.
                    SxdMouseXY(xms, yms, newx, newy, newzoompage)

                    ' Rubber-band preview from the first picked point (firstsec 1) in two-point
                    ' mode. OrthoSecondPoint may adjust newx and newy before drawing, and a
                    ' zero-length line is not drawn.
                    If lineon <> 0 And firstsec = 1 And BreakOn = 0 And points3On = 0 Then

                        prgGlobals.oModSxd1(avIndex).OrthoSecondPoint(OrthoOn, ArcOn, FirstX, FirstY, newx, newy)

                        If ArcOn = 0 Then
                            If (FirstX <> newx) Or (FirstY <> newy) Then
                                If bShowBox Then
                                    prgSxd4.ShowBoxWithCross(FirstX, FirstY, newx, newy, Stclr, pause, avIndex)
                                Else
                                    SxdLine(FirstX, FirstY, newx, newy, Stclr)
                                End If
                            End If
                        Else
                            checkclick = 1
                            If ArcOn = 1 Then

                                prgGlobals.oModSxd1(avIndex).MakeEllipse(CentRadOn, FirstX, FirstY, newx, newy, CentX, CentY, RadX, RadY, StartAngle, EndAngle, Slanted, Skewed)
                                ' An ellipse with a zero radius on either axis is not drawn.
                                If RadX <> 0 And RadY <> 0 Then
                                    prgGlobals.oModSxd2(avIndex).ShowUnTransfEllipse(CentX, CentY, 0!, RadX, RadY, StartAngle, EndAngle, Slanted, Skewed, Stclr, GrPax, GrStyle, 0, TransDrp)
                                End If
                                '
                            ElseIf ArcOn = 2 Or ArcOn = 3 Then


                                ' ArcOn 3 draws a rectangle with a cross; ArcOn 2 goes through
                                ' MakeShowPolygon with bCircleRect 0.
                                If ArcOn = 3 Then
                                    bCircleRect = 1
                                Else
                                    bCircleRect = 0
                                End If

                                boldon = 0

                                If bCircleRect = 1 Then
                                    prgGlobals.oModSxd2(avIndex).ShowRectWithCross(FirstX, FirstY, newx, newy, Stclr)
                                Else
                                    prgGlobals.oModSxd2(avIndex).MakeShowPolygon(bCircleRect, boldon, FirstX, FirstY, newx, newy, secndxL, numberVrt, Stclr, TransDrp, Nothing)
                                End If

                            End If
                        End If
                        ' Drag preview of selected objects, only for lineon 2 with mirror, multi
                        ' and offset off; point selection skips it entirely.
                        If lineon = 2 And mirroron = 0 And MultiOn = 0 And OffsetOn = 0 Then
                            If prgGlobals.oDim(avIndex).SelectPoints Then GoTo NoSelectOffset
                            prgGlobals.oModSxd1(avIndex).NearStauros2(checkclick, klikx0, mselect, OffX, selecton, klik0, onlyselect, slx, x1dist, soldx, y1dist)
                            If transtart = 1 Then
                                'erase dragged objects
                                x1dist = 0.0#
                                y1dist = 0.0#
                                prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(0)
                                iObjs = 0
                                ShowObjects(iObjs)
                                prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(1)
                            End If
                            ' NearStauros3 computes the x1dist and y1dist offsets from the
                            ' rotation or first point to the cursor; the stretch rectangle below
                            ' is shifted by the same offsets.
                            prgGlobals.oModSxd1(avIndex).NearStauros3(onlyselect, RotX, FirstX, RotY, FirstY, x1dist, newx, y1dist, newy)

                            ShowObjects(iObjs)
                            If StretchOn = 1 Then
                                prgGlobals.oModSxd2(avIndex).MakeShowPolygon(1, 0, selx1L + x1dist, sely1L + y1dist, selx2L + x1dist, sely2L + y1dist, selxcL, selycL, Stclr, TransDrp, Nothing)
                            End If
                            prgGlobals.oModCyrazo(avIndex).NearStauros4(mselect, klikx0, selecton, OffX, onlyselect, klik0, x1dist, slx, y1dist, soldx)
NoSelectOffset:
                        End If

                    ElseIf lineon <> 0 And BreakOn = 0 And points3On = 1 Then
                        If firstsec = 1 Then
                            prgGlobals.oModSxd1(avIndex).OrthoSecondPoint(OrthoOn, ArcOn, FirstX, FirstY, newx, newy)
                            SxdLine(FirstX, FirstY, newx, newy, Stclr)
                        ElseIf firstsec = 2 Then
                            ' Int truncates, e.g. ArcPoints 25 gives 12.
                            stauros3 = Int(ArcPoints / 2)

                            checkclick = 1

                            If ArcOn = 1 Then
                                If WallOn = 1 Or WallOn = 2 Then
                                    If WallOn = 2 Then
                                        ' WallOn 2 derives the wall width from the three points;
                                        ' WallOn 1 keeps the current WallWidth.
                                        WallWidth = prgSxd4.WallWidth3points(FirstX, FirstY, Secndx, Secndy, newx, newy, avIndex)
                                    Else
                                        WallWidth = WallWidth
                                    End If
                                    sWall = 0
                                    ' ShowWall is used only when Fnzero returns 0; otherwise just
                                    ' the first segment is drawn as a line.
                                    If Fnzero(WallWidth) = 0.0# Then
                                        prgGlobals.oModCyrazo(avIndex).ShowWall(sWall, WallWidth, FirstX, FirstY, Secndx, Secndy, newx, newy, Stclr, TransDrp)
                                    Else
                                        SxdLine(FirstX, FirstY, Secndx, Secndy, Stclr)
                                    End If
                                Else
                                    ' With ArcCenter 2 the cursor is passed as the second point
                                    ' and Secndx/Secndy as the third, and both chords are drawn
                                    ' too; otherwise the points go in pick order.
                                    If ArcCenter = 2 Then

                                        prgGlobals.oModSxd1(avIndex).ShowArc3Points(TojoOn, polyLnOn, FirstX, FirstY, newx, newy, Secndx, Secndy, Stclr, 1, 0, stauros3, ArcCenter, TransDrp)
                                        SxdLine(FirstX, FirstY, Secndx, Secndy, Stclr)
                                        SxdLine(Secndx, Secndy, newx, newy, Stclr)

                                    Else

                                        prgGlobals.oModSxd1(avIndex).ShowArc3Points(TojoOn, polyLnOn, FirstX, FirstY, Secndx, Secndy, newx, newy, Stclr, 1, 0, stauros3, ArcCenter, TransDrp)

                                    End If
                                End If
                            End If
                        End If

                    ElseIf SelectV = 1 Then ' xtest in command selectV

                        checkclick = 1
                        If prgGlobals.oDim(avIndex).SelectPoints Then
                            prgGlobals.oModCyrazo(avIndex).ShowPathVerices(VertexSel, VertRec, newx, newy, Stclr, OrthoOn, SnapOn, GridMdx, GridMdy, TransDrp)
                        ElseIf VB.Len(VertexSel) >= 2 * VertRec Then
                            strclr = Mid(VertexSel, 1, VertRec) + Right(VertexSel, VertRec) + Mks(newx) + Mks(newy)
                            newzoompage = 1.0#
                            ' The loop runs exactly twice, calling ShowVertices with counter
                            ' values 1 and 2.
                            While newzoompage <= 2.0#
                                prgGlobals.oModCyrazo(avIndex).ShowVertices(strclr, VertRec, Stclr, False)
                                newzoompage = newzoompage + 1.0#
                            End While
                            strclr = vbNullString
                        End If
                    End If
                    If lineon > 1 Then DrawPax = dpax
                    DrawStyle = dstyle
Nxt:
                    prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(0)
                End If
            End If
        End If
    End Sub

    Public Sub SxdMouseXY(ByRef xm As Short, ByRef ym As Short, ByRef X As Single, ByRef Y As Single, ByRef vav As Single)
        ' With horind 0 nothing is computed and X, Y and vav keep whatever the caller put in them.
        If horind <> 0 Then
            prgGlobals.oModSxd1(avIndex).Nearsxdmousexy(xm, ym, X, Y, vav, xminv, yminv, xmaxv, ymaxv, scrwx, scrwy, Minx, Miny, Maxx, Maxy, ZoomDx, ZoomDy, horind)
        End If
    End Sub
    Public Function DrawUnitsX(ByRef xm As Integer) As Single
        Dim vr As Single, vavas As Single
        ' Only the magnitude is converted and the sign is put back, e.g. -20 converts 20 and
        ' negates the result; 0 always gives 0.
        prgGlobals.oModSxd1(avIndex).NearDrawUnitsX(Math.Abs(xm), vr, horind, scrwx, ZoomDx)
        DrawUnitsX = System.Math.Sign(xm) * vr
    End Function
    Public Function DrawUnitsY(ByVal ym As Integer) As Single
        Dim vr As Single
        prgGlobals.oModSxd1(avIndex).NearDrawUnitsY(Math.Abs(ym), vr, scrwy, ZoomDy)
        DrawUnitsY = System.Math.Sign(ym) * vr
    End Function
    Public Sub NormalizeZoomRange(ByVal zx1 As Single, ByVal zy1 As Single, ByVal zx2 As Single, ByVal zy2 As Single)

        ' The corners are passed ByVal here, so any adjustment MakeZoomRange makes to them stays
        ' local, unlike a direct ZoomRange call.
        ZoomRange(zx1, zy1, zx2, zy2)

    End Sub
    Public Sub GeZoomPoint(ByRef zpoint As Short)
        zpoint = zoompoint
    End Sub
    Public Sub SeZoomPoint(ByRef zpoint As Short)
        ' The value is stored as given; only AddToZoomStack clamps zoompoint, and only when it
        ' advances it.
        zoompoint = zpoint
    End Sub

    Public Sub ZoomRange(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single)

        ' MakeZoomRange recomputes the scale and the Minx..Maxy bounds used by every coordinate
        ' conversion; the corner arguments are ByRef and may be changed.
        prgGlobals.oModSxd1(avIndex).MakeZoomRange(zx1, zy1, zx2, zy2, scrwx, scrwy, synt, wdmaxx, wdmaxy, Minx, Miny, Maxx, Maxy, ZoomDx, ZoomDy)
        'Το in_range εξαρταται απο το zoomrange (πολυ σημαντικό για τη ζουμαριστη απεικονιση)
        prgGlobals.oModSxd2(avIndex).PassMinScrView(xminv, xmaxv, yminv, ymaxv, Minx, Miny, Maxx, Maxy)
        prgGlobals.oModSxd2(avIndex).fNewZoom = True
        Xhorind = synt * horind
        ' The pixel resolution is refreshed only when a pixel width in millimetres is set and the
        ' view is not printing.
        If prgGlobals.oProp(avIndex).PixelWidth_MM <> 0 AndAlso Not prgGlobals.oDim(avIndex).IsPrinting Then
            prgGlobals.oCyrazo(avIndex).SetPixelRes(prgGlobals.oCyrazo(avIndex).hDC)
        End If

        ' Controls are recalculated only if the control set for this instance exists.
        If Not prgGlobals.oAvControls(avIndex) Is Nothing Then
            prgGlobals.oAvControls(avIndex).ReCalcControls()
        End If
    End Sub


    Public Sub GiveSelect(ByRef Sel As Short)
        Sel = mselect
    End Sub
    Public Sub Set_mSelect(ByVal Sel As Short)
        mselect = Sel
    End Sub
    Public Sub GetCurrentOsnap(ByRef intersec As Short, ByRef endpoint As Short, ByRef inwinsl As Short)
        intersec = intersecon
        endpoint = endpointon
        inwinsl = inwinsel
    End Sub

    Public Function SxdSelectLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, Optional ByRef atr As Short = 0) As Boolean
        ' The selection rectangle, intersection and select-mode fields are passed ByRef, so the
        ' hit test can update them along with its result.
        SxdSelectLine = prgGlobals.oModSxd2(avIndex).FastNearsxdselectline(sx1, sy1, sx2, sy2, atr, selx1m, sely1m, selx2m, sely2m, selxc, selyc, mselect, icx1, icy1, icx2, icy2, intersecon, selecton, inwinsel)
    End Function

    Public Sub SxdIntPoint(ByRef xp As Single, ByRef yp As Single, ByRef xx As Short, ByRef yy As Short)
        ' Any error, for example a result that does not fit a Short, is ignored and leaves xx and
        ' yy as they were.
        On Error Resume Next
        ' When the zoom bitmap is active its own GetX and GetY mapping is used instead of the view
        ' scale.
        If Not prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
            prgGlobals.oModSxd1(avIndex).NearSxdIntPoint(xp, yp, xx, yy, Minx, Miny, minscrx, minscry, horind, synt)
        Else
            xx = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetX(xp)
            yy = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetY(yp)
        End If
    End Sub

    ''' <summary>
    ''' Same mapping as SxdIntPoint but into Integer, and without error suppression.
    ''' </summary>
    Public Sub SxdLngPoint(ByRef xp As Single, ByRef yp As Single, ByRef xx As Integer, ByRef yy As Integer)
        If Not prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
            prgGlobals.oModSxd1(avIndex).NearSxdLngPoint(xp, yp, xx, yy, Minx, Miny, minscrx, minscry, horind, synt)
        Else
            xx = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetX(xp)
            yy = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetY(yp)
        End If
    End Sub
    Public Sub GetCurrentGraphClretc(ByRef Wh As Short, ByRef sclr As Short, ByRef spoi As Short, ByRef pax As Short, ByRef styl As Short, ByRef bkr As Short)
        Wh = where
        sclr = SelClr
        spoi = SelPoi
        pax = DrawPax
        styl = DrawStyle
        bkr = BakRnd
    End Sub


    Public Sub GetPalette1(ByRef LayerNo1 As Short, ByRef GrClr1 As Short, ByRef GrPax1 As Short, ByRef GrStyle1 As Short, ByRef GrSthZ1a As Single, ByRef GrSthZ2a As Single, ByRef GrPnt1 As Short, ByRef GrPtype1 As Short, ByRef DrawPax1 As Short, ByRef DrawStyle1 As Short)
        ' Mirrors SetPalette1 argument for argument, so a Get followed by a Set restores this
        ' layer and pen state.
        LayerNo1 = LayerNo
        GrClr1 = GrClr
        GrPax1 = GrPax
        GrStyle1 = GrStyle
        GrSthZ1a = GrSthZ1
        GrSthZ2a = GrSthZ2
        GrPnt1 = GrPnt
        GrPtype1 = GrPtype
        DrawPax1 = DrawPax
        DrawStyle1 = DrawStyle
    End Sub

    Public Sub SetPalette1(ByRef LayerNo1 As Short, ByRef GrClr1 As Short, ByRef GrPax1 As Short, ByRef GrStyle1 As Short, ByRef GrSthZ1a As Single, ByRef GrSthZ2a As Single, ByRef GrPnt1 As Short, ByRef GrPtype1 As Short, ByRef DrawPax1 As Short, ByRef DrawStyle1 As Short)
        LayerNo = LayerNo1
        GrClr = GrClr1
        GrPax = GrPax1
        GrStyle = GrStyle1
        GrSthZ1 = GrSthZ1a
        GrSthZ2 = GrSthZ2a
        GrPnt = GrPnt1
        GrPtype = GrPtype1
        DrawPax = DrawPax1
        DrawStyle = DrawStyle1
    End Sub

End Class

' Handles pointer and keyboard input for a drawing view and the drawing that follows from it. It
' draws the rubber-band drag box, watches for pointer movement that cancels a click, and reduces
' one round of input to an event code. It also records drag corners, draws the background grid and
' snaps to it, and appends packed coordinates to strings. All routines share per-view objects in
' prgGlobals chosen by avIndex, and they pass most working state through ByRef arguments the
' caller keeps between calls. FastSxdKleidi also keeps state of its own in Static locals.
Option Strict Off
Option Explicit On
Partial Friend Class cModSxd2


    ''' <summary>
    ''' Draws the box between (oldx1m,oldy1m) and (oldx2m,oldy2m), but only when CheckOldXYm accepts
    ''' the corners, the box has some width or height, and FnrLong1 returns 1 for both corners. With
    ''' a transparent box enabled at non-zero opacity, selecton = 3 and zoomon = 2, it repaints the
    ''' view and overlays a translucent box. Otherwise it draws an outline in overwrite mode and
    ''' calls XiZoom.
    ''' </summary>
    Public Sub MakeDragSxdBox(ByRef selectw As Short, ByRef oldx1m As Short, ByRef oldy1m As Short, ByRef oldx2m As Short, ByRef oldy2m As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef Stclr As Short, ByRef selecton As Short, ByRef zoomon As Short)

        ' The early exit comes before PauseBitmapDraw is touched, so nothing needs restoring on
        ' this path.
        If prgGlobals.oProp(avIndex).CrossHairOff Then Exit Sub

        Dim OkCont31 As Short
        Dim crclrsel, xm2v, ym2v, xm1v, ym1v As Single, PauseBitmapDraw As Boolean

        ' The caller's PauseBitmapDraw value is saved and forced to True while drawing. Nothing
        ' between here and the restore at the end exits the Sub, so the saved value is always put
        ' back.
        PauseBitmapDraw = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw
        prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = True

        ' Only OkCont31 = 1 lets drawing go ahead. Identical corners, a zero-size box, also draw
        ' nothing.
        PrgRest.CheckOldXYm(oldx1m, oldy1m, oldx2m, oldy2m, OkCont31)

        If OkCont31 = 1 AndAlso (oldx1m <> oldx2m Or oldy1m <> oldy2m) Then

            xm1v = LibMath.FnrLong1(oldx1m, oldy1m, xminv, yminv, xmaxv, ymaxv)
            xm2v = LibMath.FnrLong1(oldx2m, oldy2m, xminv, yminv, xmaxv, ymaxv)

            If xm1v = 1 And xm2v = 1 Then

                If prgGlobals.oProp(avIndex).TransparentSelectBoxOn And prgGlobals.oProp(avIndex).TransparentSelectBoxOpacityPercentage <> 0.0# And selecton = 3 And zoomon = 2 Then

                    ' If the graphics lock fails, the transparent option is switched off for later
                    ' calls, including the check in DragEnd. The current call still repaints and
                    ' unlocks.
                    If prgGlobals.oBmpScreen(avIndex).LockGraphics(xminv, yminv, xmaxv, ymaxv) = False Then
                        prgGlobals.oProp(avIndex).TransparentSelectBoxOn = False
                    End If

                    prgGlobals.oBmpScreen(avIndex).RedrawBox(xminv, yminv, xmaxv, ymaxv)

                    prgGlobals.oCyrazo(avIndex).TransparentDragBox(oldx1m, oldy1m, oldx2m, oldy2m, xminv, yminv, xmaxv, ymaxv)

                    prgGlobals.oBmpScreen(avIndex).UnLockGraphics(xminv, yminv, xmaxv, ymaxv)

                Else
                    ' Overwrite mode 1 is held only for the outline and XiZoom and is reset to 0
                    ' right after. crclrsel passes Stclr to graphlinebox as a Single.
                    prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(1)
                    crclrsel = Stclr
                    prgGlobals.oModSxd3(avIndex).graphlinebox(oldx1m, oldy1m, oldx2m, oldy2m, crclrsel)
                    prgGlobals.oModSxd1(avIndex).XiZoom(selectw, oldx2m, oldy2m, Stclr, xminv, yminv, xmaxv, ymaxv)
                    prgGlobals.oModCyrazo(avIndex).OverwriteDrawMode(0)
                End If
            End If
        End If

        ' Puts back the PauseBitmapDraw value saved on entry.
        prgGlobals.oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = PauseBitmapDraw

    End Sub
    ''' <summary>
    ''' Sets Mcancel to 1 when gMouse mode 5 leaves Mmvent at 2 and the position differs from the
    ''' one kept in the Static LastPosX/LastPosY. Once Mcancel is 1, later calls return at once, so
    ''' the caller must clear it. For example, with the last position at (0,0), a report at (10,20)
    ''' sets Mcancel and stores (10,20); another report at (10,20) then leaves Mcancel alone.
    ''' </summary>
    Sub MouseCancel(ByRef Mcancel As Short)
        Dim Mx, Mmvent, Mmvx, Mmvy, PosX, PosY As Short
        Static LastPosX, LastPosY As Short
        If Mcancel = 1 Then Exit Sub
        Mx = 5
        ' Mmvent is zeroed before the call, so only a 2 left in it afterwards counts as movement.
        Mmvent = 0
        prgGlobals.oModCyrazo(avIndex).gMouse(Mx, Mmvent, PosX, PosY, True)
        If Mmvent <> 2 Then Exit Sub
        If LastPosX <> PosX Or LastPosY <> PosY Then Mcancel = 1 : LastPosX = PosX : LastPosY = PosY

    End Sub

#Region "Kleidi Fast"

    ''' <summary>
    ''' Runs one round of input. It returns the key text in cs, or sets eventmouse to 0 (nothing or
    ''' a key), 1 (moved, button up), 2 (pressed outside the view), 3 (pressed after moving), 4
    ''' (follow-up to an event 2) or 5 (pressed in the view while selecting or drawing a line). A
    ''' cancel returns Chr(3) in cs. The result is False only when MouseNow fails.
    ''' </summary>
    Public Function FastSxdKleidi(ByRef cs As String, ByRef SnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef eventmouse As Short, ByRef OrthoOn As Short, ByRef stauroson As Short, ByRef oldstauros As Short, ByRef oldxm As Short, ByRef oldym As Short, ByRef nowin As Short, ByRef checkclick As Short, ByRef selecton As Short, ByRef oldselecton As Short, ByRef oldeventm As Short, ByRef klikevent As Short, ByRef lineon As Short, ByRef klikx As Short, ByRef kliky As Short, ByRef zoomon As Short, ByRef Click As Short, ByRef Mmove As Short) As Boolean
        ' True is the default, so the pan/zoom exit and every normal path return True.
        FastSxdKleidi = True

        Dim IntersectX, IntersectY, xrv1, yrv1, keyprin As Single
        Dim eventmt, kevent, mbs, shifdw, oldxpos, oldk, oldypos, okstauros As Short
        Dim sBuff As String
        Dim OkSelect As Short
        Dim x1pos, OkLie, OkLockbool, ockecont1 As Short
        Dim mxd, ermy, LiveEventMouse1, LiveEventMouse As Short
        Dim Mx, Mmvent, Mmvx, Mmvy, PosX, PosY As Short, cnt1 As Short
        Dim x5pos, y5pos, xmouseA, ymouseA As Short
        Dim KlikCancel As Short

        ' These Statics persist between calls. xposr5/yposr5 hold the pointer position at the end
        ' of the previous call, and the next call compares against them to see whether the pointer
        ' moved in between.
        Static xpos5, ypos5, xposr5, yposr5 As Short
        Static CurMouseType As Single

        ' During pan or dynamic zoom the call returns at once, before cs is cleared, so cs keeps
        ' the caller's value.
        If prgGlobals.oDim(avIndex).PanOn = True Or prgGlobals.oDim(avIndex).ZoomDynamicOn = True Then Exit Function
        cs = vbNullString

        Mmove = 0
        ' keyprin is never assigned, so it is 0 here. Keys are read in a loop only while
        ' CurMouseType is still 0, and that loop does not end until keystroke returns non-empty
        ' text. Otherwise MouseSetup gets the remembered type.
        If prgGlobals.oDim(avIndex).MouseType = 5000 Then
            If keyprin = CurMouseType Then
LoopPasxaInput:
                prgGlobals.oModLb1(avIndex).keystroke(cs)
KleidiFast1:
                If Len(cs) = 0 Then GoTo LoopPasxaInput
            Else
                PrgRest.MouseSetup(CurMouseType)
            End If
        Else
            ' Remembers the last mouse type other than 5000, for use by the 5000 branch above.
            CurMouseType = prgGlobals.oDim(avIndex).MouseType
            MouseCancel(KlikCancel)

            prgGlobals.oModCyrazo(avIndex).gMouse(5, 0, xpos5, ypos5, True)
            OkLockbool = False

            ' If the pointer moved since the previous call ended and no click is pending, Click
            ' becomes 2. That makes the poll below use takelastpress instead of MouseNow.
            If (xpos5 <> xposr5 Or ypos5 <> yposr5) And Click = 0 Then
                Click = 2
            End If

            ' Click = 1 forces an immediate click at the current pointer, provided no cancel is
            ' pending and FnrLong1 returns 0. The position becomes AvMouseX/AvMouseY, goes through
            ' the snap step, and then joins the event table at Kleidi7.
            If Click = 1 Then
StartaFs:
                If KlikCancel = 1 Then
                    ' Assigning False clears KlikCancel to 0, so the cancel is used up here rather
                    ' than reported.
                    KlikCancel = False
                    GoTo LoopinputFS1
                End If
                Click = 0
                prgGlobals.oModCyrazo(avIndex).gMouse(5, 0, x5pos, y5pos, True)
                If CShort(LibMath.FnrLong1(x5pos, y5pos, xminv, yminv, xmaxv, ymaxv)) <> 0 Then GoTo LoopinputFS1
                OkSelect = 0
                nowin = 0
                oldk = 1
                prgGlobals.oDim(avIndex).AvMouseX = x5pos
                prgGlobals.oDim(avIndex).AvMouseY = y5pos
                prgGlobals.oModLb1(avIndex).mouseput()
                LiveEventMouse1 = 1
                GoTo FSys970000
            End If

            ' A cancel seen before polling goes straight to the exit, which returns Chr(3).
            If KlikCancel = 1 Then GoTo Kleidi4
LoopinputFS1:
            ' A previous event 5 is reduced to 4, so the tests further down never see a stored 5.
            If oldeventm = 5 Then oldeventm = 4
KL00:
            ' KL00 is the re-poll point used when the pointer moves during a pending click check.
            eventmouse = 0
            OkSelect = 0
            sBuff = vbNullString
            prgGlobals.oModLb1(avIndex).keystroke(cs)

            ' A key press wins. Mouse handling is skipped and eventmouse stays 0.
            If Len(cs) <> 0 Then eventmouse = 0 : GoTo Kleidi4
            If Click = 2 Then
                prgGlobals.oModSxd1(avIndex).takelastpress(oldk)
            Else
                If prgGlobals.oModSxd1(avIndex).MouseNow(oldk) = False Then 'Εαν το mousenow ειναι false και κανεις δεξιο κλικ γινεται loop για 20 χρονια
                    ' On failure the call jumps past Kleidi4, so oldeventm and xposr5/yposr5 keep
                    ' their old values.
                    FastSxdKleidi = False
                    GoTo Kleidi3222
                End If
                ' A button state of 2 is turned into a cancel, which Kleidi4 reports as Chr(3).
                If oldk = 2 Then KlikCancel = 1
            End If
            MouseCancel(KlikCancel)
            Click = 0
            ' Records where the pointer was at the poll, for the movement test after the crosshair
            ' update.
            prgGlobals.oModCyrazo(avIndex).gMouse(5, 0, oldxpos, oldypos, True)
            IntersectY = 0#
            ' With snap on and neither selection nor zoom active, the snap step runs first. It
            ' returns to FsmaKleidi0 because LiveEventMouse1 is 2.
            If SnapOn = 1 And selecton = 0 And zoomon = 0 Then
                LiveEventMouse1 = 2
                GoTo FSys970000
            End If

FsmaKleidi0:
            ' nowin is FnrLong1 of the current position. At 1 the system cursor is hidden and the
            ' crosshair stands in for it; otherwise the cursor is shown.
            nowin = LibMath.FnrLong1(prgGlobals.oDim(avIndex).AvMouseX, prgGlobals.oDim(avIndex).AvMouseY, xminv, yminv, xmaxv, ymaxv)
            If nowin = 0 Then prgGlobals.oModLb1(avIndex).mouseshow() Else prgGlobals.oModLb1(avIndex).mousehide()

            ' Work here happens only when the position differs from the one stored for the
            ' crosshair. If snap locked a point, xrv1/yrv1 already hold the snapped coordinates
            ' and are not computed again.
            If oldxm <> prgGlobals.oDim(avIndex).AvMouseX Or oldym <> prgGlobals.oDim(avIndex).AvMouseY Then
                If nowin = 1 Then
                    If OkLockbool = 0 Then prgGlobals.oModSxd(avIndex).SxdMouseXY((prgGlobals.oDim(avIndex).AvMouseX), (prgGlobals.oDim(avIndex).AvMouseY), xrv1, yrv1, IntersectY)
                    StauroNhma(OrthoOn, sBuff, xrv1, yrv1)
                End If
                ' CrossHair is called first with the stored position and state, then again after
                ' they are updated. oldxm/oldym only move on while stauroson is 1.
                prgGlobals.oModSxd(avIndex).CrossHair(oldxm, oldym, oldstauros, oldselecton)
                If stauroson = 1 Then oldxm = prgGlobals.oDim(avIndex).AvMouseX : oldym = prgGlobals.oDim(avIndex).AvMouseY
                oldstauros = stauroson
                oldselecton = selecton
                prgGlobals.oModSxd(avIndex).CrossHair(oldxm, oldym, oldstauros, oldselecton)
                sxdputmhn(sBuff)
                sBuff = vbNullString
                ' OkSelect marks movement for the event table, and Mmove tells the caller the
                ' pointer moved.
                OkSelect = 1
                Mmove = 1
            End If

            MouseCancel(KlikCancel)
            prgGlobals.oModCyrazo(avIndex).gMouse(5, 0, x5pos, y5pos, True)
            ' If checkclick was set and the pointer moved since the poll, a key-free, button-up
            ' state re-polls as a pending click (Click = 2). Any other state marks Click as -1.
            ' checkclick is cleared in every case.
            If (x5pos <> oldxpos Or y5pos <> oldypos) And checkclick = 1 Then
                If Len(cs) = 0 And oldk = 0 Then
                    Click = 2
                    GoTo KL00
                End If
                Click = -1
            End If
            checkclick = 0
Kleidi7:
            ' MousePress is 1 whenever any button state is non-zero.
            If oldk Then prgGlobals.oDim(avIndex).MousePress = 1 Else prgGlobals.oDim(avIndex).MousePress = 0
            ' A press inside the view while selecting or drawing a line gives event 5 with the
            ' click point. For example, selecton = 1 and zoomon = 0 at (120,80) set klikx = 120,
            ' kliky = 80 and eventmouse = 5. Under zoom, the click point is tracked and mouseput
            ' runs only once per press, guarded by klikevent.
            If oldk And nowin = 1 Then
                If (selecton Or lineon) And zoomon = 0 Then
                    klikx = prgGlobals.oDim(avIndex).AvMouseX
                    kliky = prgGlobals.oDim(avIndex).AvMouseY
                    eventmouse = 5
                    GoTo Kleidi4
                ElseIf zoomon Then
                    klikx = prgGlobals.oDim(avIndex).AvMouseX
                    kliky = prgGlobals.oDim(avIndex).AvMouseY
                    If klikevent Then
                    Else
                        klikevent = 1
                        prgGlobals.oModLb1(avIndex).mouseput()
                    End If
                Else
KleidiFsZoom1:
                    ' A press inside the view with no mode active is handled by the secondary
                    ' table below.
                    GoTo KleidiFsEvent1
                End If
            ElseIf oldk = 0 And zoomon And nowin = 1 Then
                klikx = prgGlobals.oDim(avIndex).AvMouseX
                kliky = prgGlobals.oDim(avIndex).AvMouseY
                klikevent = 0
            ElseIf oldk And nowin = 0 Then
                eventmouse = 2
            ElseIf oldk = 0 And OkSelect = 1 Then
                eventmouse = 1
            ElseIf oldk = 0 And OkSelect = 0 Then
                eventmouse = 0
            Else 'eventmouse
KleidiFsEvent1:
                If oldk And OkSelect = 1 Then
                    eventmouse = 3

                ElseIf oldk And OkSelect = 0 Then
                    ' After an event 2, this waits while gMouse mode 3 reports the button held. If
                    ' the pointer leaves AvMouseX/AvMouseY, the whole poll restarts. A release on
                    ' the same spot gives event 4.
                    If oldeventm = 2 Then
                        Do While oldk
                            prgGlobals.oModCyrazo(avIndex).gMouse(3, oldk, xmouseA, ymouseA, False)
                            If xmouseA <> prgGlobals.oDim(avIndex).AvMouseX Or ymouseA <> prgGlobals.oDim(avIndex).AvMouseY Then GoTo LoopinputFS1
                        Loop
                        eventmouse = 4
                    Else
                        If oldeventm = 3 Then
                            eventmouse = 3
                        Else
                            eventmouse = 2
                        End If
                    End If
                ElseIf oldk = 0 And OkSelect = 1 Then
                    eventmouse = 1
                Else
                    If oldeventm = 2 Then eventmouse = 4
                End If
            End If

' Kleidi4 is the shared exit. It makes a last cancel check and stores the end position that the
' next call's movement test compares with.
Kleidi4:
            MouseCancel(KlikCancel)

            prgGlobals.oModCyrazo(avIndex).gMouse(5, 0, xposr5, yposr5, True)
            If KlikCancel = 1 Then
                ' A cancel overrides everything else. cs becomes Chr(3), and FsKaffa clears the
                ' event, klikevent and MousePress and sets Click to -1 before the normal return.
                cs = LibMath.Chr(3)
                mxd = 3
                GoTo FsKaffa
            End If
Fastsxdkleidret:
            ' The stored event feeds the next call's tests on oldeventm.
            oldeventm = eventmouse
            Exit Function

' FSys970000 acts as a subroutine reached by GoTo, with LiveEventMouse1 picking where it returns.
' Snap runs unless both point-selection flags are True. When it locks, the snapped point replaces
' AvMouseX/AvMouseY, and OkLockbool stops FsmaKleidi0 from recomputing it.
FSys970000:
            If SnapOn = 1 And selecton = 0 And zoomon = 0 Then
                If prgGlobals.oDim(avIndex).SelectPoints = False Or prgGlobals.oDim(avIndex).SelectPointsFree = False Then
                    prgGlobals.oModSxd(avIndex).SxdMouseXY((prgGlobals.oDim(avIndex).AvMouseX), (prgGlobals.oDim(avIndex).AvMouseY), xrv1, yrv1, IntersectY)
                    StrogSnap(SnapOn, GridMdx, GridMdy, xrv1, yrv1, OkLockbool)
                    If OkLockbool Then prgGlobals.oModSxd(avIndex).SxdIntPoint(xrv1, yrv1, PosX, PosY) : prgGlobals.oDim(avIndex).AvMouseX = PosX : prgGlobals.oDim(avIndex).AvMouseY = PosY
                End If
            End If
            Select Case LiveEventMouse1
                Case 1
                    GoTo Kleidi7
                Case 2
                    GoTo FsmaKleidi0

            End Select
            ' Shown callers set LiveEventMouse1 to 1 or 2. Any other value shows this message and
            ' falls into FsKaffa, where mxd is 0, so a second message appears and the function
            ' exits.
            MsgBox("MakeNewXYmouse_Ret error at FastSxdKleidi")
FsKaffa:

            eventmouse = 0
            klikevent = 0
            Click = -1
            prgGlobals.oDim(avIndex).MousePress = 0
            If mxd = 3 Then
                GoTo Fastsxdkleidret
            Else
                MsgBox("EscMouse_Ret error at FastSxdKleidi")
                Exit Function
            End If

        End If

' Target for the MouseNow failure path, which leaves every output as it was at that point.
Kleidi3222:

    End Function
#End Region

    ''' <summary>
    ''' Returns False, changing nothing, when psalidisiline reports OkJack = 2. Otherwise it returns
    ''' True and updates either the selection or the intersection segment from (sx1,sy1)-(sx2,sy2),
    ''' and it always clears mselect.
    ''' </summary>
    Public Function FastNearsxdselectline(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef selxc As Single, ByRef selyc As Single, ByRef mselect As Short, ByRef icx1 As Single, ByRef icy1 As Single, ByRef icx2 As Single, ByRef icy2 As Single, ByRef intersecon As Short, ByRef selecton As Short, ByRef inwinsel As Short) As Boolean

        Dim xmini1 As Single
        Dim ymini1 As Single
        Dim xmaxi1 As Single
        Dim ymaxi1 As Single
        Dim cntr1, cntr2, myselect As Single
        Dim OkJack As Short

        ' Equal4Single assigns its first four arguments from its last four, so this copies the
        ' segment ends into the bounds passed to psalidisiline.
        LibMath.Equal4Single(xmaxi1, ymaxi1, xmini1, ymini1, sx1, sy1, sx2, sy2)

        PrgRest.psalidisiline((selecton), inwinsel, selx1m, sely1m, selx2m, sely2m, xmaxi1, ymaxi1, xmini1, ymini1, OkJack)

        If OkJack = 2 Then Exit Function Else FastNearsxdselectline = True

        If intersecon = 0 Then

            If selecton < 3 Then

                ' The centre of the current selection line is taken before selecton = 1 overwrites
                ' that line with the segment. The perpendicular foot from the old centre onto the
                ' segment then goes to selxc/selyc.
                prgGlobals.oMath(avIndex).LineCenter(selx1m, sely1m, selx2m, sely2m, cntr1, cntr2)
                If selecton = 1 Then selx1m = sx1 : sely1m = sy1 : selx2m = sx2 : sely2m = sy2
                prgGlobals.oMath(avIndex).VertFromPointToLine(cntr1, cntr2, sx1, sy1, sx2, sy2, selxc, selyc)
            End If

        Else
            ' With intersection on, the segment is stored as the intersection line instead.
            LibMath.Equal4Single(icx1, icy1, icx2, icy2, sx1, sy1, sx2, sy2)


        End If


        mselect = 0

    End Function
    ''' <summary>
    ''' Offsets the point in xyz(1..3) by the three distances, packs it with FnMks3 and appends it.
    ''' xyz is read from index 1, so it needs at least 4 elements.
    ''' </summary>
    Public Sub AddObjXYZdist(ByRef sObjStr As cAddString, ByRef xyz() As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef z1dist As Single)
        sObjStr.AddString((LibMath.FnMks3(xyz(1) + x1dist, xyz(2) + y1dist, xyz(3) + z1dist)))

    End Sub
    ''' <summary>
    ''' Same as AddObjXYZdist, but for two points in xyz(1..6), appended one after the other. xyz
    ''' needs at least 7 elements.
    ''' </summary>
    Public Sub AddObjXYZdist2(ByRef sObjStr As cAddString, ByRef xyz() As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef z1dist As Single)

        sObjStr.AddString((LibMath.FnMks3(xyz(1) + x1dist, xyz(2) + y1dist, xyz(3) + z1dist)))
        sObjStr.AddString((LibMath.FnMks3(xyz(4) + x1dist, xyz(5) + y1dist, xyz(6) + z1dist)))
    End Sub

    ''' <summary>
    ''' Packs the segment with FnMks6 and passes it to addinselstr with r1 = 4000 and r2 = 9600 (4 *
    ''' 2400). okadd comes back from that call.
    ''' </summary>
    Public Sub AddInPolyline(ByRef ss As String, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef okadd As Short)

        Dim r1 As Single, r2 As Single, ss2 As String
        r1 = 4000
        r2 = 4.0# * 2400
        ss2 = LibMath.FnMks6(x1, y1, z1, x2, y2, z2)
        addinselstr(ss, ss2, r1, r2, okadd)
        ss2 = vbNullString

    End Sub

    ''' <summary>
    ''' Does the same as AddInPolyline, but appends through addInAddStr to a cAddString.
    ''' </summary>
    Public Sub AddInPolylineAddstr(ByRef sObjStr As cAddString, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef okadd As Short)

        Dim r1 As Single, r2 As Single, ss2 As String
        r1 = 4000
        r2 = 4.0# * 2400
        ss2 = LibMath.FnMks6(x1, y1, z1, x2, y2, z2)
        addInAddStr(sObjStr, ss2, r1, r2, okadd)
        ss2 = vbNullString

    End Sub

    ''' <summary>
    ''' The first call (dragon = 0) anchors the first corner at klikx/kliky and sets dragon. Under
    ''' zoom inside the view, it also passes the view bounds to gMouse modes 7 and 8 and returns the
    ''' current pointer in xMouse/yMouse. Later calls only move the second corner to xMouse/yMouse.
    ''' </summary>
    Public Sub DragStart(ByRef xMouse As Short, ByRef yMouse As Short, ByRef dragon As Short, ByRef drgx1m As Short, ByRef drgy1m As Short, ByRef drgx2m As Short, ByRef drgy2m As Short, ByRef klikx As Short, ByRef kliky As Short, ByRef zoomon As Short, ByRef nowin As Short, ByRef xminv As Integer, ByRef xmaxv As Integer, ByRef yminv As Integer, ByRef ymaxv As Integer)

        If prgGlobals.oProp(avIndex).MovingMouseButton Then Exit Sub
        Dim mpx4, mpy4, xm4pos, ym4pos As Short

        If dragon = 0 Then
            drgx1m = klikx
            drgy1m = kliky

            dragon = 1

            If zoomon And nowin = 1 Then
                ' Arguments in parentheses are passed as copies, so gMouse cannot change the
                ' caller's view bounds.
                prgGlobals.oModCyrazo(avIndex).gMouse(7, 0, (xminv), (xmaxv), True)
                prgGlobals.oModCyrazo(avIndex).gMouse(8, 0, (yminv), (ymaxv), True)
                xMouse = prgGlobals.oDim(avIndex).AvMouseX
                yMouse = prgGlobals.oDim(avIndex).AvMouseY
            End If

        Else
            drgx2m = xMouse
            drgy2m = yMouse

        End If

    End Sub
    ''' <summary>
    ''' While dragging, the second corner becomes the click point, unless the first corner still
    ''' holds -1. A box counts as a drag only if both width and height are non-zero. For example,
    ''' (10,10) to (50,10) is handled as a plain click, which ends the drag and clears klikx/kliky
    ''' to -1 in selection or line mode.
    ''' </summary>
    Public Sub DragEnd(ByRef dragon As Short, ByRef dragoff As Short, ByRef drgx1m As Short, ByRef drgy1m As Short, ByRef drgx2m As Short, ByRef drgy2m As Short, ByRef klikx As Short, ByRef kliky As Short, ByRef selecton As Short, ByRef selectoff As Short, ByRef lineon As Short, ByRef zoomon As Short)

        If dragon = 1 Then
            If drgx1m <> -1 And drgy1m <> -1 Then
                drgx2m = klikx
                drgy2m = kliky

            End If
            If drgx1m <> drgx2m And drgy1m <> drgy2m Then
                If prgGlobals.oProp(avIndex).TransparentSelectBoxOn And prgGlobals.oProp(avIndex).TransparentSelectBoxOpacityPercentage <> 0.0# And selecton = 3 And zoomon = 2 Then
                    ' Repaints the view when the drag box was drawn as a transparent overlay.
                    prgGlobals.oBmpScreen(avIndex).Redraw(True)
                End If

                dragon = 0
                dragoff = 1
            Else

                dragon = 0
                If selecton Then
                    PrgRest.hxos()
                    klikx = -1 : kliky = -1
                ElseIf lineon Then
                    klikx = -1 : kliky = -1
                End If
            End If
            If zoomon Then
                ' Under zoom, mouserange runs after every finished drag or click.
                prgGlobals.oModLb1(avIndex).mouserange()
            End If

        Else

            ' With no drag in progress, the four corners and -1 go to Let4Integer. The
            ' first-corner test above checks for that -1.
            prgGlobals.oModSxd1(avIndex).Let4Integer(drgx1m, drgy1m, drgx2m, drgy2m, -1)

        End If
    End Sub
    ''' <summary>
    ''' Draws the grid as dots, or as lines when GridLinesOn is set. Drawing is skipped if either
    ''' spacing is 0. DrawMode, PauseRepainted and GridIsDrawingNow are set for the duration and
    ''' restored at the end.
    ''' </summary>
    Public Sub ShowSxdGriD(ByRef GridDX As Single, ByRef GridDY As Single, ByRef GridClr As Short, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single)
        On Error GoTo errorshowsxdgrid

        If GridDX * GridDY = 0.0# Then Exit Sub

        Dim okcont1 As Boolean, ogr, dxg, dyg, xgr, ygr, Savexgr, Prevxgr, Prevygr, oldygr As Single
        Dim OldIntY, OldIntX, IntY, IntX, VRectSx As Integer
        Dim OrjDie As Integer
        OrjDie = prgGlobals.oCyrazo(avIndex).DrawMode

        prgGlobals.oCyrazo(avIndex).DrawMode = prgGlobals.oProp(avIndex).GridMaskPen()

        Dim arto, okmhpwssxesh As Boolean
        arto = prgGlobals.oDim(avIndex).PauseRepainted
        prgGlobals.oDim(avIndex).GridIsDrawingNow = True
        prgGlobals.oDim(avIndex).PauseRepainted = True
        prgGlobals.oModLb1(avIndex).mousehide()
        prgSxd4.DoStrogXY(Minx, Miny, GridDX, GridDY)
        okcont1 = False

        ' Finds the smallest multiple ogr of the grid step, from 1 to 99, that is at least 2
        ' pixels on both axes or 0 on either. For example, if one step maps to 1 pixel, ogr = 1
        ' fails and ogr = 2 gives 2 pixels. Reaching 100 falls back to 1.
        ogr = 1

        prgGlobals.oModSxd(avIndex).SxdIntPoint(Minx, Miny, IntX, IntY)
        Do While okcont1 = False

            prgGlobals.oModSxd(avIndex).SxdIntPoint(Minx + GridDX * ogr, Miny + GridDY * ogr, OldIntX, OldIntY)
            If (Math.Abs(OldIntX - IntX) >= 2 And Math.Abs(OldIntY - IntY) >= 2) Or Math.Abs(OldIntX - IntX) = 0 Or Math.Abs(OldIntY - IntY) = 0 Then
                okcont1 = True
            Else
                ogr = ogr + 1
                If ogr = 100 Then ogr = 1 : okcont1 = True
            End If
        Loop

        dxg = GridDX * ogr
        dyg = GridDY * ogr

        If dxg Then
            ' Limits the number of columns to the primary screen width. With width 1920, a range
            ' of 100000 and dxg = 1, dxg becomes 10 * 100000 / 1920, about 520.8, or about 192
            ' columns. dyg keeps its ratio to dxg.
            If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width < (Maxx - Minx) / dxg Then
                Dim yk As Single

                yk = dyg / dxg
                dxg = (Maxx - Minx) / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                dxg = 10 * dxg
                dyg = yk * dxg
                okmhpwssxesh = True
            End If
        End If
        ' The height is capped the same way only when the width was not capped and dyg is
        ' non-zero.
        If okmhpwssxesh = False Then If dyg Then If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width < (Maxy - Miny) / dyg Then dyg = (Maxy - Miny) / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width : dyg = 10 * dyg

        xgr = Minx
        If prgGlobals.oProp(avIndex).GridLinesOn = False Then

            VRectSx = 0

            For xgr = Minx To Maxx Step dxg
                For ygr = Miny To Maxy Step dyg
                    prgGlobals.oModSxd(avIndex).SxdIntPoint(xgr, ygr, IntX, IntY)
                    ' VRectSx = 0 forces the first dot, since OldIntX/OldIntY still hold the last
                    ' probe from the step search. After that, a dot on the same pixel as the
                    ' previous one is skipped.
                    If IntX <> OldIntX Or IntY <> OldIntY Or VRectSx = 0 Then prgGlobals.oModSxd3(avIndex).CyrazoPSet(IntX, IntY, GridClr, False)

                    OldIntX = IntX : OldIntY = IntY
                    VRectSx = 1
                Next ygr
            Next xgr
        Else

            VRectSx = 0
            For xgr = Minx To Maxx Step dxg

                prgGlobals.oModSxd(avIndex).SxdIntPoint(xgr, Miny, IntX, IntY)
                prgGlobals.oModSxd(avIndex).SxdIntPoint(xgr, Maxy, Prevxgr, Prevygr)

                ' Vertical lines come first. A line whose two screen endpoints match the previous
                ' line's is not drawn again.
                If IntX <> OldIntX Or IntY <> OldIntY Or Prevxgr <> Savexgr Or Prevygr <> oldygr Or VRectSx = 0 Then
                    prgGlobals.oModSxd3(avIndex).CyrazoLine(IntX, IntY, Prevxgr, Prevygr, GridClr, False)

                End If

                OldIntX = IntX : OldIntY = IntY : Savexgr = Prevxgr : oldygr = Prevygr
                VRectSx = 1
            Next xgr
            ' The flag is reset so the first horizontal line is always drawn.
            VRectSx = 0
            For ygr = Miny To Maxy Step dyg
                prgGlobals.oModSxd(avIndex).SxdIntPoint(Minx, ygr, IntX, IntY)
                prgGlobals.oModSxd(avIndex).SxdIntPoint(Maxx, ygr, Prevxgr, Prevygr)
                If IntX <> OldIntX Or IntY <> OldIntY Or Prevxgr <> Savexgr Or Prevygr <> oldygr Or VRectSx = 0 Then
                    prgGlobals.oModSxd3(avIndex).CyrazoLine(Prevxgr, Prevygr, IntX, IntY, GridClr, False)

                End If

                OldIntX = IntX : OldIntY = IntY : Savexgr = Prevxgr : oldygr = Prevygr
                VRectSx = 1
            Next ygr
        End If
        prgGlobals.oDim(avIndex).PauseRepainted = arto
        prgGlobals.oCyrazo(avIndex).DrawMode = OrjDie
        prgGlobals.oDim(avIndex).GridIsDrawingNow = False

        prgGlobals.oModLb1(avIndex).mouseshow()
        Exit Sub

errorshowsxdgrid:
        ' Error 6 is an overflow. It sets dyg to 1 and ends the step search, and Resume Next
        ' continues after the failing statement.
        If Err.Number = 6 Then

            dyg = 1
            okcont1 = True
        End If
        Resume Next

    End Sub
    ''' <summary>
    ''' If either grid spacing is 0, snapping is switched off in the caller's SnapOn. Otherwise maa
    ''' is 1 when SnapStrogXY reports a snap and 0 when not. With SnapOn 0, maa is left as it was.
    ''' </summary>
    Public Sub StrogSnap(ByRef SnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef xrv1 As Single, ByRef yrv1 As Single, ByRef maa As Short)
        If SnapOn Then
            If GridMdx * GridMdy = 0.0# Then SnapOn = 0 : Exit Sub
            If prgSxd4.SnapStrogXY(xrv1, yrv1, avIndex) Then
                maa = 1

            Else
                maa = 0

            End If
        End If

    End Sub
    ''' <summary>
    ''' Copies dmaxx1, dminx1, dmaxy1, dminy1, the z limits, intersecoff, okdfl and the tlx1m..tly2m
    ''' line into the caller's variables. Equal4Single assigns its first four arguments from its
    ''' last four.
    ''' </summary>
    Public Sub GetMinXYZ1near(ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single, ByRef interoff As Short, ByRef lx1m As Single, ByRef ly1m As Single, ByRef lx2m As Single, ByRef ly2m As Single, ByRef okd1 As Short)
        LibMath.Equal4Single(dmaxx, dminx, dmaxy, dminy, dmaxx1, dminx1, dmaxy1, dminy1)
        dmaxz = dmaxz1
        dminz = dminz1
        interoff = intersecoff
        okd1 = okdfl
        LibMath.Equal4Single(lx1m, ly1m, lx2m, ly2m, tlx1m, tly1m, tlx2m, tly2m)
    End Sub


    ''' <summary>
    ''' Stores the 3D flag, the two block Z values and the plane number in dim3, BlockZ1, BlockZ2
    ''' and NowPlane.
    ''' </summary>
    Public Sub Set3dStatus(ByRef d3 As Short, ByRef z1 As Single, ByRef z2 As Single, ByRef NPlane As Short)
        dim3 = d3
        BlockZ1 = z1
        BlockZ2 = z2
        NowPlane = NPlane

    End Sub
    Public Function GetPropKey(ByVal sKeyProp() As String) As String
        On Error Resume Next
        Dim sTmp As String
        GetPropKey = vbNullString
        sTmp = sKeyProp(UboundStrX(sKeyProp))
        ' The bare marker returns vbNullString here, rather than the empty string Mid would give.
        If sTmp = "@SVGKEY=" Then Exit Function
        If Mid(sTmp, 1, Len("@SVGKEY=")) = "@SVGKEY=" Then
            GetPropKey = Mid(sTmp, Len("@SVGKEY=") + 1)
        End If

    End Function

End Class

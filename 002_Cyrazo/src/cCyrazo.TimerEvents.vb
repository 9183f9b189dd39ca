' Turns internal notifications and a periodic timer into the control's public events and screen
' upkeep. Handlers for oModEventsC and PicControl forward or act on events only once guard flags
' such as fStart, Enabled and PauseCyrazoEvents allow it. They copy whatever a host handler
' changed in the event args back to the raiser. On each Timer1 tick with no active command,
' pending input is cleared, one animation frame may be drawn and the cursor is chosen. SetEvents
' then runs; it compares shared state with values remembered from earlier passes to raise mouse,
' selection, change, repaint and zoom events. Initialization builds the helper objects and
' captures the device context and window handle, and InitControl leaves Timer1 disabled.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Nothing is raised until fStart is set, while the control is disabled, or while
    ''' PauseCyrazoEvents is on; in those cases the caller's ByRef arrays are left exactly as
    ''' passed.
    ''' </summary>
    Private Sub oModEventsC_SetExternalLines(ByRef sName As String, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) Handles oModEventsC.SetExternalLines
        SetIndex()
        If fStart = False Then Exit Sub
        If Enabled = False Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub

        Dim e As New SetExternalLinesEventArgs(sName, x1, y1, z1, x2, y2, z2)
        RaiseEvent SetExternalLines(Me, e)
        ' Copies of whatever arrays the handler left in the args replace the caller's ByRef
        ' arrays, so a handler can resize or refill them and the raiser sees the result.
        x1 = VB6.CopyArray(e.x1)
        y1 = VB6.CopyArray(e.y1)
        z1 = VB6.CopyArray(e.z1)
        x2 = VB6.CopyArray(e.x2)
        y2 = VB6.CopyArray(e.y2)
        z2 = VB6.CopyArray(e.z2)

    End Sub

    ''' <summary>
    ''' Undo and Redo pass their type straight through; unlike the line and picture handlers they do
    ''' not test Enabled before raising.
    ''' </summary>
    Private Sub oModEventsC_Undo(ByRef UndoType As CyrazoUndo) Handles oModEventsC.Undo
        SetIndex()
        If fStart = False Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub

        RaiseEvent Undo(UndoType)

    End Sub

    Private Sub oModEventsC_Redo(ByRef RedoType As CyrazoUndo) Handles oModEventsC.Redo
        SetIndex()
        If fStart = False Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub

        RaiseEvent Redo(RedoType)

    End Sub

    ''' <summary>
    ''' There is no fStart, Enabled or PauseCyrazoEvents check here; only a zero handle suppresses
    ''' the event.
    ''' </summary>
    Private Sub oModEventsC_UserOsnap(ByRef SelectedHandle As Integer, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef fNoResult As Boolean) Handles oModEventsC.UserOsnap
        If SelectedHandle = 0 Then Exit Sub

        Dim e As New UserOsnapEventArgs(SelectedHandle, selx1m, sely1m, selx2m, sely2m, NewX, NewY, fNoResult)

        RaiseEvent UserOsnap(Me, e)

        ' Every field is written back from the args, so a handler that sets fNoResult or moves
        ' NewX and NewY changes what the raiser receives through its ByRef parameters.
        SelectedHandle = e.SelectedHandle
        selx1m = e.selx1m
        sely1m = e.sely1m
        selx2m = e.selx2m
        sely2m = e.sely2m
        NewX = e.NewX
        NewY = e.NewY
        fNoResult = e.fNoResult

    End Sub

    ''' <summary>
    ''' Zooms the drawing to a pixel rectangle reported by a picture control, converting it to
    ''' drawing units first.
    ''' </summary>
    Private Sub PicControl_PicGotoZoom(ByVal Sender As Object, ByVal e As PicControl.PicGotoZoomEventArgs) Handles PicControl.PicGotoZoom
        Dim Index As Short = PicControl.GetIndex(Sender)
        Dim lX As Integer = e.PicX
        Dim lY As Integer = e.PicY
        Dim lWidth As Integer = e.PicWidth
        Dim lHeight As Integer = e.PicHeight
        SetIndex()
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        ' The sender's index is resolved before the guards, so only the picture control whose
        ' index matches oDimC.PicControlIndex acts, and only while magnify is on.
        If Index <> oDimC.PicControlIndex Then Exit Sub
        If oDimC.MagnifyOn = False Then Exit Sub
        If fStart = False Then Exit Sub
        If Enabled = False Then Exit Sub

        LongToSingle(lX, lY, x1, y1)
        ' The far corner comes from width and height: PicX 10, PicY 20, PicWidth 100 and PicHeight
        ' 50 give corners (10,20) and (110,70), each converted by LongToSingle and passed through
        ' LibMath.SwapSingle before SetBoundsZoom.
        Dim lRight As Integer = lX + lWidth
        Dim lBottom As Integer = lY + lHeight
        LongToSingle(lRight, lBottom, x2, y2)
        LibMath.SwapSingle(x1, y1, x2, y2)
        SetBoundsZoom(x1, y1, x2, y2)
    End Sub

    Private Sub PicControl_PicMouseButton(ByVal Sender As Object, ByVal e As PicControl.PicMouseButtonEventArgs) Handles PicControl.PicMouseButton
        Dim Index As Short = PicControl.GetIndex(Sender)
        Dim Button As Short = e.Button
        ' A button value of 2 on the active picture control while magnify is on ends magnify;
        ' other buttons and other picture controls are ignored.
        If Index = oDimC.PicControlIndex AndAlso oDimC.MagnifyOn AndAlso Button = 2 Then
            EndMagnify()
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        SetIndex()
        If fStart = False Then Exit Sub
        If Enabled = False Then Exit Sub
        If fPauseTimeEvents = True Then Exit Sub
        ' fPauseTimeEvents and StopTimerOn suspend the whole tick including SetEvents, whereas
        ' PauseCyrazoEvents only silences the events raised inside it.
        If oDimC.StopTimerOn = True Then Exit Sub

        ' Input clearing, animation and cursor selection happen only while no command is active;
        ' animation and clearing are also skipped while OtherHasFocus is set.
        If oCyrazoC.Command = CyrazoCommand.None_c Then
            If oCyrazoC.OtherHasFocus = False Then
                'clear current input
                Action(False)
                PlayAnimationCyrazo()
            End If
            SetMousePointer()
        End If

        ' SetEvents runs on every tick that passes the guards, even while a command is active.
        SetEvents()

    End Sub

    ''' <summary>
    ''' Draws the items of one animation frame per qualifying call; lFrame is static so the frame
    ''' number survives between ticks, and it drops back to 0 whenever the animation store is empty.
    ''' </summary>
    Private Sub PlayAnimationCyrazo()
        Static lFrame As Integer
        SetIndex()
        If fStart = False Then Exit Sub
        If Enabled = False Then Exit Sub
        If avIndex = 0 Then Exit Sub
        If oCyrazoC.ActionInProgress = True Then Exit Sub
        If oPropC.AnimationOn = False Then Exit Sub

        If oMemAnimationC.MaxItems = 0 Then lFrame = 0 : Exit Sub

        Dim iWaitTime As Integer = oPropC.AnimationInterVal
        ' Tightens the timer so ticks are no coarser than the wait: with Interval 500 ms and
        ' AnimationInterVal 20, 500/10 = 50 exceeds 20, so Interval becomes 200.
        If (Timer1.Interval / 10) > iWaitTime Then
            Timer1.Interval = iWaitTime * 10
        End If

        ' Mod binds after the multiply, so this is hundredths of seconds since midnight modulo the
        ' wait; at Timer 12.34 the value is 1234, which with a wait of 10 leaves 4 and skips the
        ' frame, while a wait of 2 leaves 0 and draws.
        If Math.Round(DateAndTime.Timer, 2) * 100 Mod iWaitTime Then
            Exit Sub
        ElseIf oDimC.IsPrinting Or oCyrazoC.PrintDevice <> 0 Then
            Exit Sub
        End If

        Dim iIndex As Integer
        Dim iPos As Integer
        Dim iBytes() As Byte
        Dim iValues() As Integer
        Dim iCount As Integer
        Dim lMax As Integer
        Dim pPoint() As POINTAPI
        Dim fPictureIsClosed As Boolean
        Dim iHandle As Integer
        Dim lPoints As Integer
        Dim iPoint As Integer
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        'Display time for this item
        lFrame += 1

        If lFrame > oMemAnimationC.ExtraMemData Then
            lFrame = 1
        End If

        Dim Operation As String = "[" & VB6.Format(lFrame) & "]"
        Dim i As Integer
        Dim iCountItems As Integer

        Dim iImageName() As String
        ' The item names come back in a 1-based array, which is why the loop below starts at 1.
        iCountItems = oMemAnimationC.GetAllWithSameMainIds(Operation, iImageName)

        'Store the data with .Popdata this is the data to draw
        Dim iOldBlockData() As Byte
        Dim lCount As Integer

        If iCountItems Then
            ' One bOpen flag is handed to every player call for this frame's items.
            Dim bOpen As Boolean = False
            For i = 1 To iCountItems
                If oMemAnimationC.PopData(iImageName(i), iOldBlockData) Then
                    lCount = 0
                    ' Each stored block ends in a trailer of 32-bit values: four bounds, lCount
                    ' x/y pairs, a closed flag, a handle and finally lCount itself in the last
                    ' four bytes, giving 2*lCount+7 values.
                    CopyMemory4(VarPtr(lCount), VarPtr(iOldBlockData, UBound(iOldBlockData) - 3), 4)
                    lMax = (2 * lCount) + 7
                    ' With lCount 3 the trailer is 13 values or 52 bytes; for a 152-byte block
                    ' (UBound 151) iPos is 99 and bytes 100..151 are copied out.
                    iPos = UBound(iOldBlockData) - (lMax * 4)
                    ReDim iBytes(((lMax * 4) - 1))
                    For iIndex = 1 To (lMax * 4)
                        iBytes(iIndex - 1) = iOldBlockData(iPos + iIndex)
                    Next
                    ReDim iValues(lMax - 1)
                    CopyMemory4(VarPtr(iValues, 0), VarPtr(iBytes, 0), lMax * 4)
                    x1 = iValues(0)
                    y1 = iValues(1)
                    x2 = iValues(2)
                    y2 = iValues(3)
                    iCount = 3
                    ' pPoint has room for 2*lCount entries, but only the first lPoints (= lCount)
                    ' are filled from the pairs.
                    ReDim pPoint(lMax - 7 - 1)
                    lPoints = (lMax - 7) / 2
                    For iPoint = 1 To lPoints
                        iCount += 1
                        pPoint(iPoint - 1).X = iValues(iCount)
                        iCount += 1
                        pPoint(iPoint - 1).Y = iValues(iCount)
                    Next 'iPoint
                    iCount += 1
                    If iValues(iCount) = 1 Then fPictureIsClosed = True Else fPictureIsClosed = False
                    iCount += 1
                    iHandle = iValues(iCount)
                    ' Cutting the array to bytes 0..iPos leaves only the picture payload that
                    ' precedes the trailer for the players.
                    ReDim Preserve iOldBlockData(iPos)
                    ' An item is redrawn only when the cursor square misses its outline or the
                    ' mouse is off the control; its bounding box, inclusive of both corners (hence
                    ' the +1), is wiped first.
                    If MouseOutOffRegion(lPoints, pPoint) Or oCyrazoC.MouseIsOver = False Then
                        '..erase previous item
                        prgSxd4.ClearRect(hdc, BackColor, x1, y1, x2 - x1 + 1, y2 - y1 + 1)
                        ' The payload's header decides between the AVI player and the metafile
                        ' player.
                        If IsAVIHeader(iOldBlockData) Then
                            oBmpScreenC.oBMPGraph.PlayByteAVI(hdc, x1, y1, x2, y2, Me.ClientRectangle.Width, Me.ClientRectangle.Height, iOldBlockData, iHandle, lPoints, fPictureIsClosed, bOpen, oCyrazoC.hwnd)
                        Else
                            PrgRest.PlayByteMetafileX(hdc, x1, y1, x2, y2, Me.ClientRectangle.Width, Me.ClientRectangle.Height, iOldBlockData, iHandle, lPoints, pPoint, fPictureIsClosed, bOpen, avIndex, 100, True)
                        End If
                    End If
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the mouse point lies outside the polygon and a square of
    ''' SelectCursorSize around it does not touch the polygon either; any guard failure returns
    ''' False.
    ''' </summary>
    Private Function MouseOutOffRegion(ByRef lMax As Integer, ByRef pPoint() As POINTAPI) As Boolean
        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function
        Dim iCursor As Integer = oPropC.SelectCursorSize
        ' lMax is the number of points; fill mode 2 is the GDI WINDING mode.
        Dim hRegion As Integer = CreatePolygonRgn(pPoint(0), lMax, 2)
        Dim x As Integer
        Dim y As Integer
        oCyrazoC.GetMouseXY(x, y)

        ''Test that the mouse isnt over the region
        If PtInRegion(hRegion, x, y) = 0 Then
            'Mouse out of region

            Dim iSave As Integer = SaveDC(hdc)
            SelectClipRgn(hdc, hRegion)

            'Check if CursorSize is in the region
            Dim x1 As Integer = (x - iCursor)
            Dim y1 As Integer = (y - iCursor)
            Dim x2 As Integer = (x + iCursor)
            Dim y2 As Integer = (y + iCursor)

            ' IntersectClipRect returns NULLREGION (1) when the clip becomes empty: with cursor
            ' size 8 at (100,100) the square (92,92)-(108,108) empties the clip only if it misses
            ' the polygon.
            Dim iRes As Integer = IntersectClipRect(hdc, x1, y1, x2, y2)
            RestoreDC(hdc, iSave)
            If iRes = 1 Then
                MouseOutOffRegion = True
            End If
        End If          ' point is in region; exit
        ' The region is deleted whichever branch was taken.
        DeleteObject(hRegion)
    End Function

    ''' <summary>
    ''' Public way for the host to run the same event pass the timer runs; True means the pass
    ''' raised, or was ready to raise, at least one event.
    ''' </summary>
    Public Function GetCyrazoEvents() As Boolean
        GetCyrazoEvents = SetEvents()
    End Function

    ''' <summary>
    ''' Raises the control's state-change events by comparing current state with what earlier passes
    ''' saw, then performs the redraws and regens those changes require; returns True when any event
    ''' path was taken with events not paused.
    ''' </summary>
    Private Function SetEvents() As Boolean
        ' The last zoom bounds reported, kept across calls so ZoomChange is raised only when they
        ' actually move.
        Static lMin_x As Single
        Static lMin_y As Single
        Static lMax_x As Single
        Static lMax_y As Single
        Dim iFixHandles(0) As Integer
        Static fRunning As Boolean
        Dim fHasHandles As Boolean
        Dim bQueryCommandHandles As Boolean
        Dim xMin As Single
        Dim yMin As Single
        Dim xMax As Single
        Dim yMax As Single
        Dim pHandles() As Integer
        Dim iHandle As Integer

        On Error GoTo ErrorTrap

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' A call made while a pass is still running, for example from an event handler through
        ' GetCyrazoEvents, returns False at once instead of nesting.
        If fRunning = True Then Exit Function
        fRunning = True

        'If the mouse moves into the CYRAZO control then
        'trigger the MOUSEIN event:  it typically redraws
        'any np or wp text...
        Dim fMouseOver As Boolean = oCyrazoC.MouseIsOver
        ' fMouseIn remembers the previous state, so MouseIn and MouseOut fire once per crossing
        ' rather than on every tick.
        If fMouseOver And fMouseIn = False Then
            fMouseIn = True
            If PauseCyrazoEvents = False Then
                SetEvents = True
                RaiseEvent MouseIn()
            End If
        ElseIf fMouseOver = False And fMouseIn Then
            fMouseIn = False
            ' Leaving the control also resets the control hover count and fTap even when events
            ' are paused.
            oAvControlsC.MouseOnControlCnt = 0
            fTap = False
            If PauseCyrazoEvents = False Then
                SetEvents = True
                RaiseEvent MouseOut()
            End If
        End If

        ' MouseStop fires once after a period of movement; fMouseWasMoving is set again only when
        ' the mouse moves while over the control.
        If fMouseOver And fMouseWasMoving Then
            If oCyrazoC.MouseIsStop Then
                If PauseCyrazoEvents = False Then
                    SetEvents = True
                    RaiseEvent MouseStop()
                End If
                fMouseWasMoving = False
            End If
        End If
        If fMouseOver = False Then
            fMouseWasMoving = False
        ElseIf oCyrazoC.MouseIsStop = False Then
            fMouseWasMoving = True
        End If

        'check to see if any handles have been added
        'to the drawing - if so, then do
        'whatever the user wants to do with them

        Dim iInternalHandles() As Integer

        ' Newly added handles are reported only when the user added them and no polyline is being
        ' drawn.
        If oHandleC.lNewHandles Then
            If oHandleC.fUser Then
                ' The array is sized 0..lNewHandles before GetNewHandles fills it.
                ReDim iInternalHandles(oHandleC.lNewHandles)

                If oHandleC.GetNewHandles(iInternalHandles) And oModSxdC.GetPolyLnOn = False Then
                    If PauseCyrazoEvents = False Then
                        SetEvents = True
                        If fPauseNewUserItemsEvent = False Then
                            Dim e As New NewUserItemsEventArgs(iInternalHandles)
                            RaiseEvent NewUserItems(Me, e)
                            iInternalHandles = e.NewHandles
                        End If  'fPauseNewUserItemsEvent 
                    End If 'PauseCyrazoEvents 
                End If
                Erase iInternalHandles
            End If  'oHandleC.fUser 
        End If  'oHandleC.lNewHandles 
        ' Both the pause flag and the pending handle list are cleared on every pass, whether or
        ' not NewUserItems was raised.
        fPauseNewUserItemsEvent = False
        oHandleC.EraseNewHandles()

        Const IntSelectHidden As Short = -1

        'ALWAYS CHECK THIS BEFORE TRIGGERING AN EVENT
        '** do this after all of the program processing
        '** don't want to execute this while another change is pending

        If oModSxdC.fResetOn Then
            OldSelectStr = vbNullString
            oDimC.ShapeWasSelected = False
        Else
            ' While an action is in progress the comparison is deferred to a later pass.
            If oCyrazoC.ActionInProgress Then
            ElseIf oModSxdC.CurrentSelectStr = OldSelectStr Then
                'OK
            Else
                'SelectStr has changed
                If oAvControlsC.RedrawBackofftheOpenList Then oAvControlsC.KillAllOpenList()

                EraseZoomFiles()
                OldSelectStr = oModSxdC.CurrentSelectStr
                iHandle = oModSxdC.LastSelectStrHandle
                If oPropC.SelectRegionOn Then
                    oCyrazoC.BoundsSelectedItems_Get(0, 0, 0, 0, 0, 0)
                End If
                fHasHandles = True
                ' With touch screen and select regions on, panning is enabled only when nothing is
                ' selected, so a touch on a selection does not pan.
                If oPropC.TouchScreenOn Then
                    'avoid trying to pan when something is selected.
                    If oPropC.SelectRegionOn = True Then
                        If Len(oModSxdC.CurrentSelectStr) = 0 Then
                            EnableTouchScreenPanning(hwnd)
                        Else
                            DisableTouchScreenPanning(hwnd)
                        End If
                    End If
                End If

                If PauseCyrazoEvents = False Then
                    SetEvents = True
                    Dim e As New SelectChangeEventArgs(iHandle)
                    RaiseEvent SelectChange(Me, e)
                    iHandle = e.LastSelectedHandle
                End If
            End If
        End If  'fResetOn
        ' Drawing changes are likewise deferred while an action is in progress.
        If oCyrazoC.ActionInProgress Then
        ElseIf oDimC.GetDrawingChange Then
            'If the visible drawing is from a bitmap, then
            're-draw the zoom bitmap
            oBmpScreenC.RedrawCurrentZoomBitmap()

            If PauseCyrazoEvents = False Then
                SetEvents = True
                RaiseEvent Change()
            End If

            If oDimC.DocumentChanged = True Then
                Regen()
                oDimC.DocumentChanged = False
            End If

            If oPropC.AutoRedraw Then
                ' AutoRedraw repaints only when oHandleC.Handle is at most 1000 or a tile or
                ' background picture file is set.
                If oHandleC.Handle <= 1000 Or Len(oPropC.TilePictureFile) <> 0 Or Len(oPropC.BackgroundPictureFile) <> 0 Then
                    ExecCommand(CyrazoCommand.RePaint_c)
                End If 'Handle <= 1000
            End If 'AutoRedraw
        End If

        ' When back-bitmap drawing is off, a zoom change with no zoom bitmap rebuilds it, unless
        ' an action is running.
        If oDimC.ZoomChange And oPropC.BackBitmapDrawingOn = False Then
            'the drawing bitmap is used when panning and zooming
            If oBmpScreenC.oZoomBitmap.fHasBitmap = False And oCyrazoC.ActionInProgress = False Then
                oBmpScreenC.Regen()
            End If 'HasBitmap
        End If 'ZoomChange
        ' GetDrawingRepainted fills pHandles with the repainted handles and decides between the
        ' full repaint path and the shape-order-only path below.
        If oDimC.GetDrawingRepainted(pHandles) Then 'RePainted....
            If oDimC.DrawingBMPOn Then
                ExecCommand(CyrazoCommand.Action_CancelCmd_c) 'Quit our of the any current actions
            End If
            If oPropC.ShapeZorderOn Then
                If oDimC.ShapeWasSelected Then
                    RedrawItems(iFixHandles, IntSelectHidden, CyrazoItemType.Shape_i)
                    oDimC.ShapeWasSelected = False
                End If
            End If
            SetIndex()
            oCyrazoC.DeleteNowMarkRegion()
            fHasHandles = True
            DemoMessage()
            oModSxdC.RefreshGrid()
            If oDimC.DrawingBMPOn Then
                oBmpScreenC.Redraw(True)
            End If
            If PauseCyrazoEvents Then
            Else
                'Suspended attrib change from code - RePaint
                If oDimC.PauseZoomEvents = False And oDimC.fNoPaintEvents = False Then
                    SetEvents = True
                    ' The object count is stored before the event so a handler can read it.
                    m_ObjectsOnCYRAZOScreen = UboundLngX(pHandles)
                    Dim e As New DrawingRepaintedEventArgs(pHandles)
                    RaiseEvent DrawingRepainted(Me, e)
                    ' The handler's array is cloned back so later use does not share the args'
                    ' array.
                    pHandles = e.pHandles.Clone()
                End If
                SetIndex()
                If oDimC.ZoomChange Then 'Did Zoom change?
                    oAvControlsC.ReCalcControls()
                    HideCyrazoControl()
                    oDimC.ZoomChange = False
                    oModSxdC.GetZoomBounds(xMin, xMax, yMin, yMax)

                    ' ZoomChange fires only if any bound differs from the last pass; a repaint at
                    ' identical bounds refreshes controls but raises nothing.
                    If (lMin_x <> xMin) Or (lMin_y <> yMin) Or (lMax_x <> xMax) Or (lMax_y <> yMax) Then
                        If oDimC.PauseZoomEvents = False Then
                            Dim e As New ZoomChangeEventArgs(xMin, yMin, xMax, yMax)
                            RaiseEvent ZoomChange(Me, e)
                            xMin = e.xMin
                            yMin = e.yMin
                            xMax = e.xMax
                            yMax = e.yMax
                        End If
                    End If  'Zoom Change 
                    ' The remembered bounds take the values after the handler, so a handler's
                    ' edits become the baseline for the next comparison.
                    lMin_x = xMin
                    lMin_y = yMin
                    lMax_x = xMax
                    lMax_y = yMax
                    RefreshPicControlPicture(oDimC.PicControlIndex)
                End If  'ZoomChange 
            End If  'PauseCyrazoEvents

        ElseIf oPropC.ShapeZorderOn Then
            If oDimC.ShapeWasSelected Then
                If oDimC.DrawingBMPOn Then
                    ExecCommand(CyrazoCommand.Action_CancelCmd_c) 'Quit our of the any current actions
                End If
                RedrawItems(iFixHandles, IntSelectHidden, CyrazoItemType.Shape_i)
                oDimC.ShapeWasSelected = False
                DemoMessage()
                oModSxdC.RefreshGrid()
                If oDimC.DrawingBMPOn Then
                    oBmpScreenC.Redraw(True)
                End If
                SetIndex()
                oCyrazoC.DeleteNowMarkRegion()
                fHasHandles = True
            End If
        End If  'GetDrawingRepainted
        ' Any selection change or repaint refreshes scroll positions when panning or dynamic zoom
        ' is on, then the select region and grid.
        If fHasHandles Then
            SetIndex()
            If oDimC.PanOn Or oDimC.ZoomDynamicOn Then
                bQueryCommandHandles = True
                SetScrollPositions()
            End If
            ' The select region is refreshed unless nothing is selected while a zoom bitmap
            ' exists; the zoom bitmap itself is redrawn only with no selection and no action
            ' running.
            If Not (isSelected() = False And oBmpScreenC.oZoomBitmap.fHasBitmap) Then
                oCyrazoC.RefreshSelectRegion(bQueryCommandHandles)
            End If
            If isSelected() = False And oCyrazoC.ActionInProgress = False Then
                oBmpScreenC.RedrawCurrentZoomBitmap()
            End If 'Selected
            oModSxdC.RefreshGrid()
        End If 'Has Handles
        ' A pending controls refresh is handled here only when attributes did not change, because
        ' the next block erases zoom files and regens in that case.
        If oAvControlsC.m_RefreshControls And oDimC.m_AttributesWereChanged = False Then
            EraseZoomFiles()
            RegenControlsZoomBitmap()
            oAvControlsC.m_RefreshControls = False
        End If

        If oDimC.m_AttributesWereChanged Then
            EraseZoomFiles()
            Regen()
            oDimC.m_AttributesWereChanged = False
        End If
        Erase pHandles
        ' Because the error trap resumes at the next statement, execution still reaches this reset
        ' after a failing step.
        fRunning = False
        Exit Function

ErrorTrap:
        Resume Next
    End Function

    ''' <summary>
    ''' The cursor this class created itself, kept so it can be disposed when replaced.
    ''' </summary>
    Private m_OwnCursor As System.Windows.Forms.Cursor

    ''' <summary>
    ''' The new cursor is assigned before the old one is disposed, so the control never holds a
    ''' disposed cursor; stock cursors assigned directly to Cursor are not tracked here.
    ''' </summary>
    Private Sub SetOwnCursor(ByVal oNew As System.Windows.Forms.Cursor)
        Dim oOld As System.Windows.Forms.Cursor = m_OwnCursor
        m_OwnCursor = oNew
        Cursor = oNew
        If oOld IsNot Nothing Then oOld.Dispose()
    End Sub

    ''' <summary>
    ''' Chooses the control's cursor from drag, region, embedded control and selection state, in the
    ''' precedence listed below.
    ''' </summary>
    Private Sub SetMousePointer()
        On Error GoTo ErrorTrap

        SetIndex()

        ' While dragging over the control the cursor is left alone; leaving the control cancels
        ' the drag.
        If fDragStart = True Then
            If oCyrazoC.MouseIsOver = False Then
                CancelDrag()
            Else

                Exit Sub
            End If
        End If

        ' pt is the region under the mouse, -1 for none; touch screen mode always treats it as
        ' none.
        Dim pt As Short = oCyrazoC.MouseInRgn
        If oPropC.TouchScreenOn Then
            pt = -1
        End If

        Dim iControlIndex As Integer
        iControlIndex = oCyrazoC.MouseInControl()

        Dim controltype As CyrazoControlType
        Dim iStatus As CyrazoControlStatus
        Dim lLeft As Integer
        Dim lTop As Integer
        Dim sCaption As String
        Dim sName As String

        ' Labels and controls whose behavior has mouseOn False are treated as no control, so they
        ' never set a cursor.
        If iControlIndex <> -1 Then
            oAvControlsC.GetControl(iControlIndex, controltype, lLeft, lTop, sCaption, sName, iStatus)
            'do not set the cursor to busy if label
            If controltype = CyrazoControlType.Label Then
                iControlIndex = -1
            End If

            Dim mouseOn As Boolean
            Dim mouseClick As Boolean
            Dim clickOn As Boolean
            oAvControlsC.GetControlBehavior(iControlIndex, mouseOn, mouseClick, clickOn)
            If mouseOn = False Then
                iControlIndex = -1
            End If
        End If

        ' These guards come after the region and control lookups, so a drag is cancelled even when
        ' the control is disabled or paused.
        If fStart = False Or Enabled = False Or PauseCyrazo = True Then
            Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        If oCyrazoC.MouseIsOver = False Then
            Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        'Order of cursor precedence
        'Panning
        'Region (going through regions)
        'Deleting
        'Other has focus  'Message Window/InputBox******
        'Dynamic Zoom
        'Selecting

        If oDimC.PanOn Then
            SetOwnCursor(New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Cyrazo.Pan.cur")))
        ElseIf oDimC.ZoomDynamicOn Then
            SetOwnCursor(New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Cyrazo.ZoomDyn.cur")))
        ElseIf pt <> -1 Then
            ' Entering a region or an active control cancels any current action before its cursor
            ' is shown.
            ExecCommand(CyrazoCommand.Action_CancelCmd_c) 'Quit our of the any current actions
            Cursor = oCyrazoC.MouseRgnPointer(pt)
        ElseIf iControlIndex <> -1 Then
            'Set the control to allow mouse processing
            ExecCommand(CyrazoCommand.Action_CancelCmd_c) 'Quit our of the any current actions
            Cursor = GetCursorFromMousePointer(oAvControlsC.ControlMousePointer(iControlIndex))
        ElseIf oCyrazoC.OtherHasFocus() Then
            If oPropC.TouchScreenOn Then
                SetOwnCursor(New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Cyrazo.None.cur")))
            Else
                Cursor = System.Windows.Forms.Cursors.Default
            End If
        ElseIf oDimC.Loading Then
        ElseIf oPropC.SelectCursorHideOn And oDimC.SelectForHideOn And (oDimC.SelectPoints = False) Or oPropC.CrossHairOff Then
            ' SelectCursorMousePointerNum -1 selects the embedded empty cursor, 99 a cursor loaded
            ' from SelectCursorFile, and any other value the SelectCursorMousePointer property.
            If oPropC.SelectCursorMousePointerNum = -1 Then
                SetOwnCursor(New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Cyrazo.None.cur")))
            ElseIf oPropC.SelectCursorMousePointerNum = 99 Then
                Dim sCursorFile As String = oPropC.SelectCursorFile
                ' A missing cursor file falls back to the default arrow.
                If LibFileIO.IsFile(sCursorFile) = False Then
                    Cursor = System.Windows.Forms.Cursors.Default
                    Exit Sub
                End If
                If fSelectCursor = False Then fSelectCursor = True
                SetOwnCursor(New Cursor(oPropC.SelectCursorFile))
            Else
                Cursor = oPropC.SelectCursorMousePointer
            End If
        Else
            SetOwnCursor(New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Cyrazo.None.cur")))
        End If
        Exit Sub
ErrorTrap:
        Resume Next
    End Sub

    Private Sub cCyrazo_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Enter
        SetIndex()
        If Enabled = False Then Exit Sub
        If PauseCyrazoEvents = False Then
            RaiseEvent EnterFocus(Me, Nothing)
        End If
        oModCyrazoC.CtrlEnterFocus = True
    End Sub

    Private Sub cCyrazo_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Leave
        SetIndex()
        If Enabled = False Then Exit Sub
        If PauseCyrazoEvents = False Then
            RaiseEvent ExitFocus(Me, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' One-time setup: native helpers, demo state, helper classes, child control layout, handles
    ''' and default properties; any exception is shown in a message box and stops the rest of the
    ''' setup.
    ''' </summary>
    Private Sub UserControl_Initialize()

        Dim iDemoKey As Short

        Try

            ' Resize may have run this already: the Graphics that handed out m_hDC stays.
            If oGraphNet Is Nothing Then oGraphNet = Me.CreateGraphics

            PrgRest.SetupDLLs()

            ''Store the control handle and create the classes for manipulating
            ''the control
            ''
            ''This code is called once during initialization
            ''

            prgSxd4.RegionalSettingsTest()

            InitProgramID()
            D_DemoMSG = "Not Registered - Cyrazo Vector .NET"
            GetCyrazoSN()
            ' Under a debugger a non-demo result is rechecked against the stored serial number.
            fDemoMode = IntegerToBoolean(GetDemoMode)
            If (Not fDemoMode) Then
                If Debugger.IsAttached Then
                    fDemoMode = Not IntegerToBoolean(CheckRegValidationString(m_UserSerialNumber))
                End If
            End If

            ' Outside a debugger a positive CheckForCyrazoCAD result replaces the demo state: a
            ' nonzero iDemoKey clears demo mode, zero sets it and switches the demo message.
            If Not Debugger.IsAttached Then

                If IntegerToBoolean(PrgRest.CheckForCyrazoCAD(iDemoKey)) Then
                    fCYRAZO_CAD = True
                    fDemoMode = False
                    If Not IntegerToBoolean(iDemoKey) Then
                        D_DemoMSG = "Not Registered - Cyrazo-CAD"
                        fDemoMode = True
                    Else
                        fDemoMode = False
                    End If
                End If
            End If

            '******************************************************************
            'Module constants need to equal the handles for that particular
            'instance of the application.
            'The first time you initialize a control on the form, the avIndex
            'is zero, then the other cyrazo variables are set equal to avIndex
            '******************************************************************

            SetIndex()

            ' Helper classes are created only for a nonzero avIndex whose global slot is still
            ' empty, so a second initialization reuses them.
            If avIndex Then
                If prgGlobals.oCyrazo(avIndex) Is Nothing Then
                    InitClasses()
                End If
            End If

            InitCyrazoControls()
            PicTemp.Visible = False
            Shape1.Visible = False
            ' The temporary and first picture controls are moved just past the control's right and
            ' bottom edges.
            PicTemp.Left = Me.Width + 200
            PicControl(0).Left = Me.Width + 1
            PicControl(0).Top = Me.Height + 1
            ' Captured before InitControl, which passes m_hDC on to oCyrazoC.
            If m_hDC = 0 Then m_hDC = MyHdc()
            m_hWnd = Me.Handle.ToInt32
            SetIndex()
            InitControl()
            'Default Property Values:
            UserControl_InitProperties()
            ' The demo flag is copied to oDimC after the default properties are applied.
            oDimC.fDemoMode = fDemoMode


        Catch eX As Exception
            MsgBox(eX.Message, MsgBoxStyle.Critical, "UserControl_Initialize")
        End Try

    End Sub

    ''' <summary>
    ''' Creates a fresh instance of every helper the control uses, including five separate memory
    ''' streams and separate screen and printer graphics.
    ''' </summary>
    Private Sub InitClasses()
        oMathC = New avMath.cCyrazoMath
        oMouseC = New cMouse
        oCyrazoC = New cCyrazoNav
        oHandleC = New cHandle
        oPropC = New cCyrazoProp
        oDimC = New cCyrazoDim
        oDirectC = New cDirect
        oMemBLKC = New cMemStream
        oMemCoordinateC = New cMemStream
        oMemWMFC = New cMemStream
        oMemBMPC = New cMemStream
        oMemAnimationC = New cMemStream
        oModSxd1C = New cModSxd1
        oModSxd2C = New cModSxd2
        oModSxd3C = New cModSxd3
        oModSxdC = New cModSxd
        oModEventsC = New cModEvents
        oModCyrazoC = New cModCyrazo
        oModLb1C = New cModLb1
        oXmemC = New cXmem
        oBmpScreenC = New cBmpScreen
        oMarkRegionC = New cAvMarkRegion

        oAvControlsC = New cAvControls

        oScreenGraphC = New cGraphics
        oPrinterGraphC = New cGraphics

    End Sub
    ''' <summary>
    ''' Resets per-instance state and pushes the DC and size into oCyrazoC; errors are ignored so
    ''' later steps still run.
    ''' </summary>
    Private Sub InitControl()
        On Error Resume Next
        SetIndex()
        'initialize or reset values for this instance of the control
        SetMousePointer()

        OldSelectStr = vbNullString

        'bring the control to the top of the Z order

        _PicControl_0.BringToFront()

        'show the scroll bars
        VScroll.Visible = True
        VScroll.BringToFront()
        HScroll.Visible = True
        HScroll.BringToFront()

        fMouseIn = False

        fPauseTimeEvents = False
        ' The timer is left disabled here, so no tick logic runs until it is enabled elsewhere.
        Timer1.Enabled = False
        PauseCyrazoTimer = False
        Pic_Temp.Visible = False
        Pic_Temp.Enabled = False

        'clean up
        ExecCommand(CyrazoCommand.None_c)
        ' oCyrazoC draws through the DC captured before this call.
        oCyrazoC.hDC = m_hDC
        oCyrazoC.Top = 0
        oCyrazoC.Left = 0
        oCyrazoC.Width = Me.Width
        oCyrazoC.Height = Me.Height
        oCyrazoC.ScaleWidth = rScaleWidth
        oCyrazoC.ScaleHeight = rScaleHeight

        oCyrazoC.BackColor = System.Drawing.Color.White
        ScrollsRect.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

        'set the current pen color
        oCyrazoC.SetPen(0, 1, ForeColor)
    End Sub

    ''' <summary>
    ''' Reports a picture or AVI file's size in millimetres through ByRef sWidth and sHeight;
    ''' returns False for a missing file or any error.
    ''' </summary>
    Private Function GetPictureSizeMM(ByRef sPictureFile As String, ByRef sWidth As Single, ByRef sHeight As Single) As Boolean
        Dim lWidth As Integer
        Dim lHeight As Integer
        Dim oGraph As System.Drawing.Graphics

        On Error GoTo ErrorTrap

        If LibFileIO.IsFile(sPictureFile) = False Then Exit Function

        ' AVI files give their frame size directly; other files are loaded into Pic_Temp to read
        ' the image size, icons via a bitmap conversion.
        If PrgRest.AVISize(sPictureFile, lWidth, lHeight) Then
            Pic_Temp.Width = lWidth
            Pic_Temp.Height = lHeight
        Else
            Pic_Temp.SizeMode = PictureBoxSizeMode.AutoSize

            Dim sExt As String
            Dim sFile As String

            sFile = sPictureFile
            sExt = IO.Path.GetExtension(sFile).ToUpper
            If sExt = ".ICO" Then
                Dim iconImage As System.Drawing.Icon
                iconImage = New System.Drawing.Icon(sFile)

                Pic_Temp.Image = iconImage.ToBitmap
                iconImage.Dispose()
            Else
                Pic_Temp.Load(sPictureFile)
            End If
            lWidth = Pic_Temp.Image.Width
            lHeight = Pic_Temp.Image.Height

        End If

        oGraph = Pic_Temp.CreateGraphics
        ' Pixels become inches through the Graphics DPI and then millimetres: 960 pixels at 96 DPI
        ' gives 10 times MM_PER_INCH.
        sWidth = lWidth / oGraph.DpiX * MM_PER_INCH
        sHeight = lHeight / oGraph.DpiY * MM_PER_INCH
        oGraph.Dispose()
        If Pic_Temp.Image IsNot Nothing Then Pic_Temp.Image.Dispose()

        Pic_Temp.Image = Nothing
        GetPictureSizeMM = True
        Exit Function
ErrorTrap:
        ' On error the Graphics is released and the message written to the console; the result
        ' stays False.
        If oGraph IsNot Nothing Then oGraph.Dispose()
        Console.WriteLine(Err.Description)
    End Function

    ''' <summary>
    ''' Returns True when available physical memory is between 0 and 10000 KB; the warning box
    ''' appears at most once per process and not when silenced.
    ''' </summary>
    Private Function CheckMemory() As Boolean
        Static iLowMemoryShown As Integer
        Dim m_memSTATUS As MEMORYSTATUS
        GlobalMemoryStatus(m_memSTATUS)
        ' Bytes are divided by 1024, so 8,192,000 bytes gives 8000 KB, which counts as low.
        Dim lMemory As Integer = m_memSTATUS.dwAvailPhys / 1024
        If lMemory < 10000 And lMemory > 0 Then
            CheckMemory = True
            If iLowMemoryShown = 0 Then
                If bSilence() = False Then MsgBox("Low memory...", vbCritical, My.Application.Info.ProductName)
                iLowMemoryShown = 1
            End If
        End If  'lMemory 
    End Function

    ''' <summary>
    ''' Returns False when properties are not created yet, so early warnings still show.
    ''' </summary>
    Private Function bSilence() As Boolean
        If oPropC Is Nothing Then Exit Function
        bSilence = oPropC.SilenceOn
    End Function
End Class

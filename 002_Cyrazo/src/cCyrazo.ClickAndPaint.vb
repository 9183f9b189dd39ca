' Handles the control's mouse clicks, painting, scroll-bar layout and the loading of saved
' properties. A click is first checked against an active drag. It is then sent to an embedded
' sub-control or raised as a plain OnClick, and may then run a drawing action through Action.
' Paint either restores the screen from a bitmap or runs a full repaint command. Each method first
' calls SetIndex, and they share the flags fStart, fDragStart, fAction and fTap.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl



    ''' <summary>
    ''' Returns fDragStart only while pan, dynamic zoom or region selection is on. In every other
    ''' mode the result stays at the Boolean default False, so a click that ends a drag in those
    ''' modes is not treated as a click.
    ''' </summary>
    Private Function HasDrag() As Boolean
        SetIndex()
        If oDimC.PanOn Or oDimC.ZoomDynamicOn Then
            HasDrag = fDragStart
        ElseIf oPropC.SelectRegionOn Then
            HasDrag = fDragStart
        End If
    End Function

    ''' <summary>
    ''' Clears all drag coordinates and the drag flag, so a later HasDrag call returns False until a
    ''' new drag starts.
    ''' </summary>
    Private Sub EraseDrag()
        SetIndex()
        DragStartX = 0
        DragStartY = 0
        DragEndX = 0
        DragEndY = 0
        RelDragX = 0
        RelDragY = 0
        fDragStart = False
    End Sub

    ''' <summary>
    ''' Order matters here: the touch action runs first, then the embedded-control or OnClick
    ''' events, then the general click action, and last the pointer update.
    ''' </summary>
    Private Sub cCyrazo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Click

        Dim ParentHandle As Integer
        Dim parenthandletag As Integer
        Dim CyrazoControlType As CyrazoControlType
        Dim ControlTag As String
        Dim Data As String
        Dim ControlNumber As Integer

        Dim OldControlTag As String
        Dim ControlStatus As CyrazoControlStatus

        Dim ControlCnt As Integer

        Dim bEnabled As Boolean
        Dim bVisible As Boolean
        Dim bHasEvent As Boolean

        Dim OldControlValue As Short
        Dim NewControlValue As Short

        Dim DbControlValue As Double

        SetIndex()
        If fStart Then
            ' A touch that is not a tap runs a click action as if mouse button 1 were pressed.
            ' fTap is cleared right after, so it affects only this one click.
            If oPropC.TouchScreenOn And (oMouseC.MaxTouches() > 0) And Not fTap Then
                oPropC.MovingMouseButton = 1
                Action(True)
            End If
        End If
        fTap = False


        ' Clicks that end a drag, and clicks suppressed through PauseClick, raise no click events.
        If (Not HasDrag()) And (Not oDimC.PauseClick) Then
            ParentHandle = oAvControlsC.ParentHandleControlClick(CyrazoControlType, parenthandletag, ControlNumber, Data, ControlTag)
            ' A zero handle means no embedded control was hit, so any open list controls are
            ' closed and only OnClick is raised.
            If ParentHandle = CLng(0) Then
                oAvControlsC.CloseAllListControls()
                RaiseEvent OnClick(Me, eventArgs)
            Else
                ControlCnt = oAvControlsC.ControlCntByHandle(ParentHandle, parenthandletag)
                oAvControlsC.GetControlBehavior(ControlCnt, bEnabled, bVisible, bHasEvent)
                If bHasEvent Then
                    ' The old value of a check box or option is saved before any handler runs, so
                    ' a change made by the handler can be detected afterwards.
                    If CyrazoControlType = CyrazoControlType.CheckBox Or CyrazoControlType = CyrazoControlType.CheckOption Then
                        OldControlValue = oAvControlsC.GetControlValue(ControlCnt)
                    End If
                    ' bControlEventOn stays True only while the control's handlers run and is
                    ' reset at the end of the block.
                    bControlEventOn = True
                    OldControlTag = ControlTag
                    RaiseEvent CyrazoControlClick(CyrazoControlType, ParentHandle, parenthandletag, ControlNumber, Data, ControlTag, ControlStatus) 'raiseevent
                    ' If a handler changed ControlTag, the new tag is stored back on the control.
                    If Not OldControlTag = ControlTag Then
                        oAvControlsC.SetControlTag(ControlCnt, ControlTag)
                    End If
                    If CyrazoControlType = CyrazoControlType.CheckBox Or CyrazoControlType = CyrazoControlType.CheckOption Then
                        ' The handler gets the old value as a Double and may change it. Any
                        ' nonzero result becomes 1, so 0.5 or -2 give 1 and 0 gives 0. The value
                        ' is stored and the zoom bitmaps are rebuilt only when this differs from
                        ' the old value.
                        DbControlValue = CDbl(OldControlValue)
                        RaiseEvent CyrazoControlValue(CyrazoControlType, ParentHandle, parenthandletag, Data, ControlTag, ControlStatus, DbControlValue) 'raiseevent
                        If Not DbControlValue = 0 Then
                            NewControlValue = 1
                        Else
                            NewControlValue = 0
                        End If
                        If Not NewControlValue = OldControlValue Then
                            oAvControlsC.SetControlValue(ControlCnt, NewControlValue)
                            EraseZoomFiles()
                            RegenControlsZoomBitmap()
                        End If
                    End If
                    bControlEventOn = False
                End If
            End If
        End If
        ' PauseClick is cleared after every click, so it suppresses only a single click.
        oDimC.PauseClick = False

        ' If not started, or if the mouse is stopped, the action is skipped. Paused time events
        ' leave the method at once, which also skips the snap hiding and the pointer update below.
        If Not fStart Then
        ElseIf fPauseTimeEvents Then
            Exit Sub
        ElseIf oDimC.StopMouseOn Then
        Else
            Action(True)
            ' Events are set again only when the timer is paused or no action is still running.
            If PauseCyrazoTimer Or oCyrazoC.ActionInProgress = False Then
                SetEvents()
            End If
        End If

        ' A click hides the auto-snap marker shape together with its visibility flag.
        If oPropC.AutoOSnap Then
            Shape1.Visible = False
            oPropC.oAutoOSnap.AutoOSnapVisible = False
        End If

        SetMousePointer()

    End Sub

    ''' <summary>
    ''' fAction and fFormOn act as a busy guard: an action starts only when the control is enabled
    ''' and no other action, form, drag or stop is active, and both flags are cleared again after
    ''' the call.
    ''' </summary>
    Private Sub Action(Optional ByRef fClick As Boolean = False)

        SetIndex()
        If fStart Then
            'Not Busy with any other action
            If Enabled = True AndAlso (oCyrazoC.fFormOn = False) AndAlso fAction = False AndAlso fDragStart = False AndAlso oDimC.StopActionsOn = False Then
                fAction = True
                oCyrazoC.fFormOn = True
                Dim act1 As Short
                ' act1 is 1 for a plain action and 2 for a click.
                act1 = 1
                If fClick Then
                    act1 = 2
                End If
                oModSxdC.CyrazoAction(act1)
                oCyrazoC.fFormOn = False
                fAction = False
                ' TelosExe runs only if act1 reads -1 after CyrazoAction returns.
                If act1 = -1 Then
                    oModLb1C.TelosExe()
                End If
                ' Scroll bars are moved only when the action reports a change in scroll position.
                If oModSxdC.GetScrollChange Then
                    SetScrollPositions()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Before start the screen is cleared and DemoMessage is shown instead of the drawing.
    ''' </summary>
    Private Sub cCyrazo_Paint(ByVal Sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        SetIndex()
        If Not fStart Then
            oCyrazoC.ClearScreen()
            DemoMessage()
        Else
            ' When bitmap drawing is on, the bitmap redraw is tried first. Only if it fails is the
            ' full RePaint command run. If it succeeds, just the mark and selection regions are
            ' refreshed.
            If oDimC.DrawingBMPOn Then
                ExecCommand(CyrazoCommand.KMemWantsRePaint_c)
                If Not oBmpScreenC.Redraw(True) Then
                    oDimC.fDrawingRepainted = True
                    ExecCommand(CyrazoCommand.RePaint_c)
                Else
                    oCyrazoC.DeleteNowMarkRegion()
                    oCyrazoC.RefreshSelectRegion(False)
                End If
            Else
                oDimC.fDrawingRepainted = True
                ExecCommand(CyrazoCommand.RePaint_c)
            End If
            ' OnPaint is not raised while Cyrazo events are paused.
            If PauseCyrazoEvents = False Then
                RaiseEvent OnPaint(Me, e)
            End If
        End If
        SetMousePointer()
    End Sub

    ''' <summary>
    ''' The L0 handler resumes at the next statement, so a failing step is skipped and the remaining
    ''' setup still runs.
    ''' </summary>
    Private Sub SetScrollBars()
        On Error GoTo L0
        SetIndex()
        Select Case m_ScrollBars
            Case CyrazoScrollBarsStatus.BothScrollBars
                HScroll.Visible = True
                VScroll.Visible = True
                ScrollsRect.Visible = True
            Case CyrazoScrollBarsStatus.HorizontalScrollBar
                HScroll.Visible = True
                VScroll.Visible = False
                ScrollsRect.Visible = True
            Case CyrazoScrollBarsStatus.NoScrollBars
                HScroll.Visible = False
                VScroll.Visible = False
                ScrollsRect.Visible = False
            Case CyrazoScrollBarsStatus.VerticalScrollBar
                HScroll.Visible = False
                VScroll.Visible = True
                ScrollsRect.Visible = True
        End Select

        'RESET VIEW WINDOW PERCENT
        NowVScroll = 0
        ' The view is reset to scroll position zero, and both bars are flagged for refresh before
        ' SetScrollPositions runs.
        NowHScroll = 0
        RefrVScroll = True
        RefrHScroll = True
        fScrollAll = False

        HScroll.Parent = Me
        VScroll.Parent = Me

        SetScrollPositions()

        ' The scale size is copied to oCyrazoC after the scroll bars are placed.
        oCyrazoC.ScaleWidth = rScaleWidth
        oCyrazoC.ScaleHeight = rScaleHeight


        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' InitControl runs first so every property already has a value. With On Error Resume Next, a
    ''' read that fails leaves the value InitControl set, while a missing key gives the stated
    ''' default.
    ''' </summary>
    Private Sub UserControl_ReadProperties(ByRef PropBag As Object)
        'ReadProperties from the property bag
        On Error Resume Next


        SetIndex()

        InitControl()

        ScrollBars = PropBag.ReadProperty("ScrollBars", D_ScrollBars)
        Enabled = PropBag.ReadProperty("Enabled", True)

        ' Colours are read as OLE colour integers and converted to Color values.
        BackColor = ColorTranslator.FromOle(CInt(PropBag.ReadProperty("BackColor", D_BackColor)))
        ForeColor = ColorTranslator.FromOle(CInt(PropBag.ReadProperty("ForeColor", &H0)))
        AutoRedraw = PropBag.ReadProperty("AutoRedraw", oPropC.Def_AutoRedraw)
        UndoRecorderOn = PropBag.ReadProperty("UndoRecorderOn", False)
        PauseCyrazoEvents = PropBag.ReadProperty("PauseCyrazoEvents", False)

        PenColor = PropBag.ReadProperty("PenColor", oPropC.Def_ColorPenIndex)
        PenWidth = PropBag.ReadProperty("PenWidth", oPropC.Def_WidthPen)
        PenLayer = PropBag.ReadProperty("PenLayer", oPropC.Def_LayerPen)
        PenLineStyle = PropBag.ReadProperty("PenLineStyle", oPropC.Def_LineStyle)
        PenPointStyle = PropBag.ReadProperty("PenPointStyle", oPropC.Def_PointStyle)
        Pen3DElevetion = PropBag.ReadProperty("Pen3DElevetion", oPropC.Def_Elevation3D)
        Pen3DHeight = PropBag.ReadProperty("Pen3DHeight", oPropC.Def_Height3D)
        PenFontNumber = PropBag.ReadProperty("PenFontNumber", oPropC.Def_FontNumber)
        PenFontScale = PropBag.ReadProperty("PenFontScale", oPropC.Def_TextScale)
        PenLineStyleScale = PropBag.ReadProperty("PenLineStyleScale", oPropC.Def_LineStyleScale)
        PenPointRadius = PropBag.ReadProperty("PenPointRadius", oPropC.Def_PointRadius)

        Language = PropBag.ReadProperty("Language", oPropC.Def_Language)
        FontName = PropBag.ReadProperty("FontName", oPropC.Def_FontName)
        FontBold = PropBag.ReadProperty("FontBold", oPropC.Def_FontBold)
        FontItalic = PropBag.ReadProperty("FontItalic", oPropC.Def_FontItalic)
        FontStrikethrough = PropBag.ReadProperty("FontStrikethrough", oPropC.Def_FontStrikethrough)
        FontUnderline = PropBag.ReadProperty("FontUnderline", oPropC.Def_FontUnderline)
        FontCharset = PropBag.ReadProperty("FontCharset", oPropC.Def_FontCharset)
        FontSize = PropBag.ReadProperty("FontSize", oPropC.Def_FontSize)

        BorderStyle = PropBag.ReadProperty("BorderStyle", 0)

        LockEdit = PropBag.ReadProperty("LockEdit", False)

        UserSerialNumber = CStr(PropBag.ReadProperty("UserSerialNumber", D_DemoMSG))
        UserName = PropBag.ReadProperty("UserName", Nothing)
        System.Diagnostics.Debug.WriteLine("UserControl_ReadProperties:2")

    End Sub

End Class

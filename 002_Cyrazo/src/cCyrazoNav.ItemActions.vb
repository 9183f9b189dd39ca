' Item-level operations for the drawing control: transforming and deleting items, aligning one
' item to a rectangle, fitting the view, undo queries, mouse and coordinate helpers, drawing a
' temporary line, and drawing the selection-region marks. ScaleItems and DeleteItems route through
' DoCyrazoAction, which builds a handle selection string, loads the parameters for the requested
' command and then assigns the Command property. AlignItem reads an item's coordinates through
' GetProperties and moves it with MoveItems. Every per-instance object is reached through the
' avIndex slot. Several methods temporarily change a shared flag (ScaleStay, StopTimerOn,
' AutoRedraw, PauseBitmapDraw, the palette) and put the saved value back before returning.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Friend Class cCyrazoNav

    ''' <summary>
    ''' Overrides the ScaleStay property with fScaleStay only for this call and restores the
    ''' previous value afterwards. The return value is DoCyrazoAction's result.
    ''' </summary>
    Public Function ScaleItems(ByRef avMyHandles() As Integer, ByRef ScaleParam As CyrazoScale_t, ByRef fScaleStay As Boolean) As Boolean
        Dim Command As CyrazoCommand = CyrazoCommand.Scale_c
        Dim fNewHandles As Boolean
        Dim OutHandles() As Integer
        Dim vOut As Object
        Dim errCode As Integer
        Dim ScaleStay As Boolean
        ' The old value is restored below on every path: DoCyrazoAction traps its own errors, so
        ' control always comes back here.
        ScaleStay = oProp(avIndex).ScaleStay
        oProp(avIndex).ScaleStay = fScaleStay
        ScaleItems = DoCyrazoAction(avMyHandles, ScaleParam, Command, fNewHandles, OutHandles, vOut, errCode)
        ' The caller's handle array is replaced by OutHandles only when fScaleStay is set, the
        ' action succeeded and new handles were reported.
        If fScaleStay And ScaleItems And fNewHandles Then
            ' The array is replaced by a copy, so the caller does not share storage with
            ' OutHandles.
            avMyHandles = VB6.CopyArray(OutHandles)
        End If
        oProp(avIndex).ScaleStay = ScaleStay
        SmallCancel()
    End Function

    ''' <summary>
    ''' vIn is passed unset because the Erase command has no case in DoCyrazoAction's Select; only
    ''' the handle selection matters for it.
    ''' </summary>
    Public Function DeleteItems(ByRef avMyHandles() As Integer) As Boolean
        Dim vIn As Object
        Dim Command As CyrazoCommand = CyrazoCommand.Erase_c
        Dim fNewHandles As Boolean
        Dim OutHandles() As Integer
        Dim vOut As Object
        Dim errCode As Integer
        DeleteItems = DoCyrazoAction(avMyHandles, vIn, Command, fNewHandles, OutHandles, vOut, errCode)
        SmallCancel()
    End Function

    ''' <summary>
    ''' Returns True when the command was issued. errCode is 0 on success, 1 when the Block
    ''' arguments have the wrong shape, and 2 for a bad handle count or any runtime error, including
    ''' an Object-to-structure cast failing for a wrong vIn type.
    ''' </summary>
    Public Function DoCyrazoAction(ByRef InHandles() As Integer, ByRef vIn As Object, ByRef myAction As CyrazoCommand, ByRef fNewHandles As Boolean, ByRef OutHandles() As Integer, ByRef vOut As Object, ByRef errCode As Integer) As Boolean
        Dim NewActionStarted As Boolean
        Dim UpDateControls As Boolean
        On Error GoTo ErrDoCyrazoAction
        fNewHandles = False
        DoCyrazoAction = False
        errCode = 0
        ' Rejects an empty array, or one whose upper bound (as computed by UboundLngX) exceeds
        ' 10000, before any flag has been changed, so nothing needs restoring on this exit.
        Dim num As Integer = UboundLngX(InHandles)
        If num <= 0 Or num > 10000 Then
            '*ErrMessInvalidData*
            errCode = 2
            Exit Function
        End If
        ' When a selection already exists during a running action, the method remembers to return
        ' to single-pick mode at the end.
        If oModSxd(avIndex).HasSelectStr() And ActionInProgress() Then NewActionStarted = True
        ' Timer and mouse stops are saved here and forced on while the action is prepared. Both
        ' the normal exit and each error label put them back.
        Dim StopTimerWasOn As Boolean = oDim(avIndex).StopTimerOn
        Dim StopMouseWasOn As Boolean = oDim(avIndex).StopMouseOn
        oDim(avIndex).StopTimerOn = True
        oDim(avIndex).StopMouseOn = True
        ' Any command other than Block first cancels the current command. Block keeps the current
        ' state.
        If myAction <> CyrazoCommand.Block_c Then Command = CyrazoCommand.Cancel_c
        oModSxd(avIndex).EraseArrays()
        ' fAction stays True only while the selection and parameters are set up. Each exit path
        ' clears it.
        fAction = True
        ' The action also goes ahead when the selection string could not be built if CopyCYRAZO
        ' is 2.
        If oModSxd(avIndex).MakeHandleSelectStr(InHandles) Or oDim(avIndex).CopyCYRAZO = 2 Then
            Select Case myAction
                Case CyrazoCommand.Block_c
                    Dim vArray() As String
                    Dim sTxt1 As String
                    Dim X1 As Single
                    Dim Y1 As Single
                    vArray = vIn
                    ' The Block string array is read from index 1. With upper bound 3 it holds
                    ' name, X and Y, for example ("", "door", "10", "5") gives block "door" at
                    ' 10,5. With upper bound 1 it holds only the name. Val turns non-numeric text
                    ' into 0.
                    If UBound(vArray) = 3 Then
                        sTxt1 = vArray(1)
                        X1 = CSng(Val(vArray(2)))
                        Y1 = CSng(Val(vArray(3)))
                        oModCyrazo(avIndex).SetBlockName(sTxt1)
                        oModSxd(avIndex).SetCordXY(X1, Y1)
                    ElseIf UBound(vArray) = 1 Then
                        sTxt1 = vArray(1)
                        oModCyrazo(avIndex).SetBlockName(sTxt1)
                    Else
                        '*ErrMessInvalidCommand*
                        errCode = 1
                        ' Leaves through the label that restores the flags but skips
                        ' ExecNullCommand and the control refresh.
                        GoTo Err_DoCyrazoAction
                    End If
                Case CyrazoCommand.Move_c, CyrazoCommand.Copy_c
                    ' Move and Copy share the same distance data; which one runs depends only on
                    ' the Command assigned later.
                    Dim Move As CyrazoMove_t = vIn
                    oModSxd(avIndex).SetMoveData(Move.xDist, Move.yDist)
                    UpDateControls = True
                Case CyrazoCommand.Rotate_c
                    Dim Rotate As CyrazoRotate_t = vIn
                    oModSxd(avIndex).SetRotateData(Rotate.RotX, Rotate.RotY, Rotate.theta)
                    UpDateControls = True
                Case CyrazoCommand.Mirror_c
                    Dim Mirror As CyrazoMirror_t = vIn
                    oModSxd(avIndex).SetMirrorData(Mirror.mirX1, Mirror.mirY1, Mirror.mirX2, Mirror.mirY2)
                    UpDateControls = True
                Case CyrazoCommand.Scale_c
                    Dim Scale As CyrazoScale_t = vIn
                    oModSxd(avIndex).SetScaleData(Scale.sclx1, Scale.scly1, Scale.sclx2, Scale.scly2)
                    UpDateControls = True
                Case CyrazoCommand.Scale_3d
                    ' The incoming matrix replaces this 0..3 by 0..3 array and is passed through
                    ' unchanged.
                    Dim mData(3, 3) As Single
                    mData = vIn
                    oModSxd(avIndex).SetTransformArray(mData)
                    UpDateControls = True
            End Select
            ' A nonzero command value is issued by assigning Command, with AutoAction set only
            ' around that assignment. With a zero value the call succeeds only if a selection
            ' string exists, and it then switches to pick mode.
            If myAction Then
                oDim(avIndex).AutoAction = True
                fAction = False
                Command = myAction
                oDim(avIndex).AutoAction = False
                DoCyrazoAction = True
                ' Block skips SmallCancel so the block state built above is left in place.
                If myAction <> CyrazoCommand.Block_c Then SmallCancel()
            ElseIf oModSxd(avIndex).HasSelectStr Then
                DoCyrazoAction = True
                NewActionStarted = True
            End If
        End If
        fAction = False
        If NewActionStarted Then Command = CyrazoCommand.PickSingle_c
        ' The refresh flag is set only for the transform commands, which changed item geometry.
        If UpDateControls Then oAvControls(avIndex).m_RefreshControls = True
        oDim(avIndex).StopTimerOn = StopTimerWasOn
        oDim(avIndex).StopMouseOn = StopMouseWasOn
        ExecNullCommand()
        Exit Function
Err_DoCyrazoAction:
        fAction = False
        oDim(avIndex).StopTimerOn = StopTimerWasOn
        oDim(avIndex).StopMouseOn = StopMouseWasOn
        Exit Function
ErrDoCyrazoAction:
        DoCyrazoAction = False
        errCode = 2
        fAction = False
        oDim(avIndex).StopTimerOn = StopTimerWasOn
        oDim(avIndex).StopMouseOn = StopMouseWasOn
        '*ErrMessInvalidData*
        Exit Function
    End Function

    ''' <summary>
    ''' Moves one item so that its extent lines up with the rectangle according to the bit flags in
    ''' Align. Returns False when Align is zero, the handle is 0, opposite edges are both requested,
    ''' the properties cannot be read, or an error occurs.
    ''' </summary>
    Public Function AlignItem(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef myHandle As Integer, ByRef Align As CyrazoAlignConstants) As Boolean
        Dim stype() As CyrazoItemType
        Dim vParam() As Object
        Dim vValue() As Object
        Dim X1 As Single
        Dim Y1 As Single
        Dim num2 As Integer
        Dim iCord As Integer
        Dim nCords As Integer
        Dim xx1 As Single
        Dim yy1 As Single
        Dim xx2 As Single
        Dim yy2 As Single
        Dim hasleft As Boolean
        Dim hasright As Boolean
        Dim hasbottom As Boolean
        Dim hastop As Boolean
        Dim VCords() As Single
        Dim HCords() As Single
        Dim DCords() As Single
        Dim Move As CyrazoMove_t
        Dim xL As Single
        Dim yL As Single
        Dim xLL As Single
        Dim yLL As Single
        Dim xDim As Single
        Dim xDimL As Single
        Dim xDimH As Single
        Dim yDim As Single
        Dim yDimL As Single
        Dim yDimH As Single
        Dim xC As Single
        Dim yC As Single
        Dim h(1) As Integer
        If Align Then
            If myHandle = 0 Then Exit Function

            ' The rectangle corners pass through SwapSingle before any edge or midpoint is taken
            ' from them.
            SwapSingle(xMin, yMin, xMax, yMax)
            If Align And CyrazoAlignConstants.Top_a Then hastop = True
            If Align And CyrazoAlignConstants.Bottom_a Then hasbottom = True
            If Align And CyrazoAlignConstants.Left_a Then hasleft = True
            If Align And CyrazoAlignConstants.Right_a Then hasright = True
            Dim hasCx As Boolean = Align And CyrazoAlignConstants.Center_a
            Dim hasCy As Boolean = Align And CyrazoAlignConstants.Middle_a
            ' Left with Right, or Top with Bottom, is rejected. Center and Middle are not checked,
            ' and their assignments below run last, so Left_a Or Center_a ends up using the
            ' centre.
            If (hasleft And hasright) Or (hastop And hasbottom) Then Exit Function
            On Error GoTo ErrAlignItem
            h(1) = myHandle
            If Not GetProperties(h, stype, vParam, vValue) Then Exit Function
            ' Coordinates come in triples per point, so an upper bound of 6 gives 2 points. The
            ' third value of each triple is not read by the extent loop below.
            Dim CordData As Single() = vValue(1)
            num2 = UboundSngX(CordData) / 3
            If num2 = 0 Then Exit Function
            ' For a document item, entries 1, 2, 4 and 5 are taken as opposite box corners and
            ' entries 6 to 13 as a transform. The four box vertices are transformed and their
            ' border becomes the extent.
            If stype(1) = CyrazoItemType.Document_i Then
                X1 = CordData(1)
                Y1 = CordData(2)
                xx2 = CordData(4)
                yy2 = CordData(5)
                oMath(avIndex).GetBoxVertices(X1, Y1, xx2 - X1, yy2 - Y1, VCords, HCords, DCords)
                Dim xFmat(3, 3) As Single
                xFmat(1, 1) = CordData(6)
                xFmat(1, 2) = CordData(7)
                xFmat(1, 3) = CordData(8)
                xFmat(2, 1) = CordData(9)
                xFmat(2, 2) = CordData(10)
                xFmat(2, 3) = CordData(11)
                xFmat(3, 1) = CordData(12)
                xFmat(3, 2) = CordData(13)
                oMath(avIndex).TransformVertices(xFmat, VCords, HCords)
                oMath(avIndex).VerticesBorder(VCords, HCords, X1, Y1, xx2, yy2)
                xLL = X1
                yLL = Y1
                xL = xx2
                yL = yy2
            Else
                ' Ellipses and text use only their first two points, whatever the stored count.
                Select Case stype(1)
                    Case CyrazoItemType.Ellipse_i
                        num2 = 2
                    Case CyrazoItemType.Text_i
                        num2 = 2
                End Select
                iCord = 0
                For nCords = 1 To num2
                    ' yy1 receives the first value of each triple and feeds the x extents (xLL,
                    ' xL); xx1 receives the second and feeds the y extents.
                    yy1 = CordData(iCord + 1)
                    xx1 = CordData(iCord + 2)
                    If nCords = 1 Then
                        xLL = yy1
                        xL = yy1
                        yLL = xx1
                        yL = xx1
                    End If
                    If yy1 > xL Then xL = yy1
                    If yy1 < xLL Then xLL = yy1
                    If xx1 > yL Then yL = xx1
                    If xx1 < yLL Then yLL = xx1
                    iCord = iCord + 3
                Next
            End If
            ' Each flag of the combination moves its own axis; a combination such as Top_a Or
            ' Left_a moves both.
                If hasleft Then
                    ' Example: target xMin 0 and item left edge 5 give xDist -5, moving the item
                    ' left by 5.
                    Move.xDist = xMin - xLL
                End If
                If hasright Then
                    Move.xDist = xMax - xL
                End If
                If hasbottom Then
                    Move.yDist = yMin - yLL
                End If
                If hastop Then
                    Move.yDist = yMax - yL
                End If
                ' Example: target 0..10 has centre 5, item 2..4 has centre 3, so xDist is 2.
                If hasCx Then
                    xDimH = xMax - xMin
                    xC = xMin + (xDimH / 2)
                    xDimL = xL - xLL
                    xDim = xLL + (xDimL / 2)
                    Move.xDist = xC - xDim
                End If
                If hasCy Then
                    yDimH = yMax - yMin
                    yC = yMin + (yDimH / 2)
                    yDimL = yL - yLL
                    yDim = yLL + (yDimL / 2)
                    Move.yDist = yC - yDim
                End If
            ' An axis that no flag touched keeps a zero distance in Move, so the item moves on one
            ' axis only.
            AlignItem = MoveItems(h, Move)
            Exit Function
' The error label sits inside the If; errors are trapped only after the flag checks above.
ErrAlignItem:
            AlignItem = False
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Zeroes both margin factors only while AutoLimits runs, then restores them, so the fit uses
    ''' no extra margin. It always returns True.
    ''' </summary>
    Public Function FitToCyrazo() As Boolean
        Dim curUpRightFactor As Single
        Dim curDownLeftFactor As Single
        curUpRightFactor = oProp(avIndex).UpRightFactor
        curDownLeftFactor = oProp(avIndex).DownLeftFactor
        oProp(avIndex).UpRightFactor = 0
        oProp(avIndex).DownLeftFactor = 0
        Command = CyrazoCommand.AutoLimits_c
        oProp(avIndex).UpRightFactor = curUpRightFactor
        oProp(avIndex).DownLeftFactor = curDownLeftFactor
        FitToCyrazo = True
    End Function

    Public Sub SetUndoRecorderOn(ByVal v As Boolean)
        m_UndoRecorderOn = v
    End Sub

    ''' <summary>
    ''' Delegates to the shared undo bookkeeping for this instance's slot.
    ''' </summary>
    Public Function CurrentUndo(Optional ByRef UndoType As CyrazoUndo = CyrazoUndo.None_u) As Integer
        CurrentUndo = GetCurrentUndo(UndoType, avIndex)
    End Function

    Public Function CurrentRedo(Optional ByRef RedoType As CyrazoUndo = CyrazoUndo.None_u) As Integer
        CurrentRedo = GetCurrentRedo(RedoType, avIndex)
    End Function

    Public Function DeleteAllItems() As Boolean
        ' Returns False when there are no items. True only when the count is zero after erasing.
        ' The file last saved as no longer holds the drawing (filename loads it again).
        m_SavedAs = vbNullString
        ' A nonzero item count is treated as True. Any running action or selection is cancelled
        ' first, so Select_All followed by Erase acts on every item.
        If GetAllHandlesCnt(CShort(0), avIndex) Then
            If ActionInProgress() Or isSelected() Then
                Command = CyrazoCommand.Cancel_c
            End If
            Dim autoredraw As Boolean = oProp(avIndex).AutoRedraw
            ' Redraw is suspended during the bulk erase and the cleanup of animation data, fast
            ' memory, controls and shape recorder, and then restored.
            oProp(avIndex).AutoRedraw = False
            Command = CyrazoCommand.Select_All_c
            Command = CyrazoCommand.Erase_c
            oMemAnimation(avIndex).DeleteAllData()
            oModSxd2(avIndex).KillAllFastMem()
            oAvControls(avIndex).KillControls()
            oDim(avIndex).KillShapeRecorder()
            oProp(avIndex).AutoRedraw = autoredraw
            If GetAllHandlesCnt(CShort(0), avIndex) = 0 Then DeleteAllItems = True
        End If
    End Function

    ''' <summary>
    ''' Builds a bit mask: left 1, right 2, middle 4. Left and right held together give 3.
    ''' </summary>
    Public Function MouseButton() As Integer
        Dim msb As Integer = 0
        oMouse(avIndex).Parent = hwnd
        If oMouse(avIndex).ButtonDownLeft Then msb = msb Or 1
        If oMouse(avIndex).ButtonDownRight Then msb = msb Or 2
        If oMouse(avIndex).ButtonDownMiddle Then msb = msb Or 4
        MouseButton = msb
    End Function

    ''' <summary>
    ''' Converts the current mouse client position to drawing coordinates. X and Y seed the
    ''' conversion and are overwritten only when the mouse is over the control and SxdMouseXY
    ''' reports z = 1; otherwise they keep their values and the result is False.
    ''' </summary>
    Public Function CurrentXY(ByRef X As Single, ByRef Y As Single) As Boolean
        Dim z As Single
        Dim xx As Single
        Dim yy As Single
        xx = X
        yy = Y
        oMouse(avIndex).Parent = hwnd
        Dim xm As Short = oMouse(avIndex).ClientX
        Dim ym As Short = oMouse(avIndex).ClientY
        If oModCyrazo(avIndex).fMouseIsOver(xm, ym) Then
            oModSxd(avIndex).SxdMouseXY(xm, ym, xx, yy, z)
            If z = 1 Then
                Dim status As CyrazoStatus_t
                oModSxd(avIndex).GetCyrazoStatus(status)
                ' When the status flag lineon is set, the point is passed through SnapStrogXY
                ' before being returned.
                If status.lineon Then SnapStrogXY(xx, yy, avIndex)
                X = xx
                Y = yy
                CurrentXY = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Always returns True; no range check is done on the conversion.
    ''' </summary>
    Public Function SingleToLong(ByRef xS As Single, ByRef yS As Single, ByRef xL As Integer, ByRef yL As Integer) As Boolean
        oModSxd(avIndex).SxdLngPoint(xS, yS, xL, yL)
        SingleToLong = True
    End Function

    Public Function LongToSingle(ByRef xL As Integer, ByRef yL As Integer, ByRef xS As Single, ByRef yS As Single) As Boolean
        Dim z As Single
        ' The conversion takes Short pixel values, so anything outside -32768..32767 (for example
        ' 40000) returns False and leaves xS and yS untouched.
        If xL > 32767 Or xL < -32768 Then Exit Function
        If yL > 32767 Or yL < -32768 Then Exit Function
        Dim xM As Short = xL
        Dim ym As Short = yL
        oModSxd(avIndex).SxdMouseXY(xM, ym, xS, yS, z)
        If z = 1 Then LongToSingle = True
    End Function

    ''' <summary>
    ''' Samples the mouse once and then 20 more times. It returns True only when every sample gives
    ''' back sdist as 3 with no button and the same position as the first sample; any difference or
    ''' a failed sample returns False at once.
    ''' </summary>
    Public Function MouseIsStop() As Boolean
        Dim sdist As Short = 3
        Dim dummy As Boolean = False
        Dim sbtn As Short
        Dim sx2 As Short
        Dim sy2 As Short
        oModCyrazo(avIndex).gMouse(sdist, sbtn, sx2, sy2, dummy)
        If sdist = 3 And sbtn = 0 Then
            Dim count As Short
            For count = 1 To 20
                Dim sdist2 As Short = 3
                Dim sbtn2 As Short
                Dim sx2b As Short
                Dim sy2b As Short
                dummy = False
                If Not oModCyrazo(avIndex).gMouse(sdist2, sbtn2, sx2b, sy2b, dummy) Then Exit Function
                If sdist2 <> 3 Or sbtn2 <> 0 Then Exit Function
                If sx2 <> sx2b Then Exit Function
                If sy2 <> sy2b Then Exit Function
            Next
            MouseIsStop = True
        End If
    End Function

    Public Function MouseIsOver() As Boolean
        ' Any error while reading the mouse leaves the result False.
        On Error Resume Next
        Dim xm As Short
        Dim ym As Short
        oMouse(avIndex).Parent = hwnd
        xm = oMouse(avIndex).ClientX
        ym = oMouse(avIndex).ClientY
        MouseIsOver = oModCyrazo(avIndex).fMouseIsOver(xm, ym)
    End Function

    ''' <summary>
    ''' Returns raw client pixel coordinates with no conversion to drawing units.
    ''' </summary>
    Public Sub GetMouseXY(ByRef X As Integer, ByRef Y As Integer)
        oMouse(avIndex).Parent = hwnd
        X = oMouse(avIndex).ClientX
        Y = oMouse(avIndex).ClientY
    End Sub

    ''' <summary>
    ''' True when another window holds mouse capture, when the mouse is over a selection-mark
    ''' handle, or when the cursor is over a different window whose class is not on the list below.
    ''' An error resumes at the following statement.
    ''' </summary>
    Public Function OtherHasFocus() As Boolean
        Dim myhwnd As Integer
        On Error GoTo OtherHasFocus_Error
        myhwnd = m_hWnd
        Dim otherhwnd As Integer = GetCapture()
        If otherhwnd <> 0 And otherhwnd <> myhwnd Then
            OtherHasFocus = True
            Exit Function
        End If
        If MouseInRgn() <> -1 Then
            OtherHasFocus = True
            Exit Function
        End If
        ' When the mouse is not over this control, the method returns False without checking which
        ' window lies under the cursor.
        If Not MouseIsOver() Then Exit Function
        Dim pnt As POINTAPI
        Dim RetLenXY As Integer = GetCursorPos(pnt)
        If RetLenXY = 0 Then Exit Function
        otherhwnd = WindowFromPoint(pnt.X, pnt.Y)
        If otherhwnd = myhwnd Then Exit Function
        ' The buffer holds 256 characters, GetClassName copies at most 255, and the result is cut
        ' to the returned length before the case-insensitive comparisons.
        Dim sClass As String = New String(CChar(Chr(0)), 256)
        Dim RetLen As Integer = GetClassName(otherhwnd, sClass, 255)
        If RetLen > 0 Then
            sClass = Mid(sClass, 1, RetLen)
            If StrComp(sClass, "VBBubble", CompareMethod.Text) = 0 Then Exit Function
            If StrComp(sClass, "VbaWindow", CompareMethod.Text) = 0 Then Exit Function
            ' Any class name beginning with HwndWrapper[DefaultDomain is treated as not taking
            ' focus.
            If Strings.Left(UCase(sClass), Len("HwndWrapper[DefaultDomain")) = UCase("HwndWrapper[DefaultDomain") Then Exit Function
        End If
        OtherHasFocus = True
        Exit Function
OtherHasFocus_Error:
        Resume Next
    End Function

    Public Function myHdc() As Integer
        ' A nonzero print device handle takes precedence over the control's own device context.
        If PrintDevice Then
            myHdc = PrintDevice
        Else
            myHdc = m_hDC
        End If
    End Function

    ''' <summary>
    ''' Draws one line directly to the device context with the given width and style. It pauses zoom
    ''' bitmap drawing and forces WriteTohDC during the draw, then restores the palette width and
    ''' style, WriteTohDC and the pause flag in reverse order.
    ''' </summary>
    Public Sub Draw_Line(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short)
        Dim Red As Short
        Dim Green As Short
        Dim Blue As Short
        Dim alfa As Short
        Dim Wratio As Single
        Dim hratio As Single
        Dim HatchStyle As Short
        Dim FillStyle As Short
        Dim Width As Short
        Dim Style As Short
        Dim Width1 As Short
        Dim Style1 As Short
        Dim WriteDevice As Boolean
        Dim WriteTohDC As Boolean
        WriteTohDC = oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw
        oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = True
        oModSxd(avIndex).GetPalette1(Red, Green, Blue, alfa, Wratio, hratio, HatchStyle, FillStyle, Width, Style)
        Width1 = Width
        Style1 = Style
        Width = iWidth
        Style = iStyle
        ' The palette keeps its colour, fill and hatch values; only width and style are swapped
        ' in.
        oModSxd(avIndex).SetPalette1(Red, Green, Blue, alfa, Wratio, hratio, HatchStyle, FillStyle, Width, Style)
        WriteDevice = oDim(avIndex).WriteTohDC
        oDim(avIndex).WriteTohDC = True
        oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, iClr, iWidth, iStyle)
        oDim(avIndex).WriteTohDC = WriteDevice
        Width = Width1
        Style = Style1
        oModSxd(avIndex).SetPalette1(Red, Green, Blue, alfa, Wratio, hratio, HatchStyle, FillStyle, Width, Style)
        oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = WriteTohDC
    End Sub

    ''' <summary>
    ''' Does nothing and returns False unless region marking is on and something is selected. A box
    ''' collapsed to a single point turns borders off without redrawing. Otherwise the marks are
    ''' redrawn with DoRefr forced True, so they appear even during an action.
    ''' </summary>
    Public Function SetSelectRegionBoundingBox(ByVal xMin As Single, ByVal yMin As Single, ByVal xMax As Single, ByVal yMax As Single) As Boolean
        If oProp(avIndex).SelectRegionOn = 0 Then Exit Function
        If Not isSelected() Then Exit Function
        SwapSingle(xMin, yMin, xMax, yMax)
        oDim(avIndex).xMinSelB = xMin
        oDim(avIndex).yMinSelB = yMin
        oDim(avIndex).xMaxSelB = xMax
        oDim(avIndex).yMaxSelB = yMax
        If FnSamePoint(xMin, yMin, xMax, yMax) Then
            oDim(avIndex).RegionHasBorders = False
        Else
            oDim(avIndex).RegionHasBorders = True
            Dim bForceDraw As Boolean = True
            RefreshSelectRegion(bForceDraw)
        End If
        SetSelectRegionBoundingBox = True
    End Function

    ''' <summary>
    ''' Reads the xMinSel family of fields, not the xMinSelB fields written by
    ''' SetSelectRegionBoundingBox.
    ''' </summary>
    Public Function GetSelectRegionBorders(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean
        If oProp(avIndex).SelectRegionOn = 0 Then Exit Function
        If Not isSelected() Then Exit Function
        xMin = oDim(avIndex).xMinSel
        yMin = oDim(avIndex).yMinSel
        xMax = oDim(avIndex).xMaxSel
        yMax = oDim(avIndex).yMaxSel
        GetSelectRegionBorders = True
    End Function

    ''' <summary>
    ''' The old marks are erased before the other checks, so a call that exits early still leaves no
    ''' marks on screen.
    ''' </summary>
    Public Sub RefreshSelectRegion(Optional ByRef DoRefr As Boolean = False)
        Dim xMin As Single
        Dim yMin As Single
        Dim xMax As Single
        Dim yMax As Single
        Dim sxmin As Integer
        Dim symin As Integer
        Dim sxmax As Integer
        Dim symax As Integer
        If oProp(avIndex).SelectRegionOn = 0 Then Exit Sub
        DeleteOldMarkRegion()
        If ActionInProgress() And Not DoRefr Then Exit Sub
        If Not isSelected() Then Exit Sub
        xMin = oDim(avIndex).xMinSel
        yMin = oDim(avIndex).yMinSel
        xMax = oDim(avIndex).xMaxSel
        yMax = oDim(avIndex).yMaxSel
        ' An all-zero selection box counts as no region, and nothing is drawn.
        If xMin = 0 And yMin = 0 And xMax = 0 And yMax = 0 Then Exit Sub
        oModSxd(avIndex).SxdLngPoint(xMin, yMin, sxmin, symin)
        oModSxd(avIndex).SxdLngPoint(xMax, yMax, sxmax, symax)
        ' With a bottom-left origin the screen y values are swapped so symin is the upper pixel
        ' row.
        If oProp(avIndex).OriginTopLeft = 0 Then SwapLng(symin, symax)
        Dim color1 As Integer = oProp(avIndex).RegionRGBColor
        Dim mkwidth As Integer = oProp(avIndex).RegionMarkWidth
        If oProp(avIndex).TouchScreenOn Then
            Dim MaxT As Integer = oMouse(avIndex).MaxTouches()
            If MaxT > 0 Then
                ' On touch screens the mark width grows: a base width of 2 becomes 24 when touches
                ' are supported and 8 otherwise.
                mkwidth = mkwidth * 12
            Else
                mkwidth = mkwidth * 4
            End If
        End If
        Dim BoundingBoxOn As Boolean = oProp(avIndex).RegionBoundingBoxOn
        oMarkRegion(avIndex).InitRegions(m_hDC, mkwidth, color1, m_Backcolor, BoundingBoxOn)
        oMarkRegion(avIndex).SetBoundingRegion(sxmin, symin, sxmax, symax)
        oMarkRegion(avIndex).Draw()
    End Sub

    Public Sub DeleteNowMarkRegion()
        If oProp(avIndex).SelectRegionOn = 0 Then Exit Sub
        oMarkRegion(avIndex).KillRegions()
    End Sub

    ''' <summary>
    ''' Unlike DeleteNowMarkRegion, this calls Draw once more before killing the regions.
    ''' </summary>
    Public Sub DeleteOldMarkRegion()
        If oProp(avIndex).SelectRegionOn = 0 Then Exit Sub
        oMarkRegion(avIndex).Draw()
        oMarkRegion(avIndex).KillRegions()
    End Sub

    ''' <summary>
    ''' Returns -1 when there is no mark-region object, an action is running, or region dragging is
    ''' disabled. Otherwise it returns the controls' hit-test result for the mouse position.
    ''' </summary>
    Public Function MouseInControl() As Integer
        If oMarkRegion(avIndex) Is Nothing = False And Not ActionInProgress() And Not oProp(avIndex).RegionDragDisable Then
            oMouse(avIndex).Parent = hwnd
            Dim xL As Integer = oMouse(avIndex).ClientX
            Dim yL As Integer = oMouse(avIndex).ClientY
            MouseInControl = oAvControls(avIndex).MouseInControl(xL, yL)
        Else
            MouseInControl = -1
        End If
    End Function

    ''' <summary>
    ''' Uses the same -1 conditions as MouseInControl; OtherHasFocus treats any other value as the
    ''' mouse being over a mark.
    ''' </summary>
    Public Function MouseInRgn() As Short
        If oMarkRegion(avIndex) Is Nothing = False And Not ActionInProgress() And Not oProp(avIndex).RegionDragDisable Then
            oMouse(avIndex).Parent = hwnd
            Dim xL As Integer = oMouse(avIndex).ClientX
            Dim yL As Integer = oMouse(avIndex).ClientY
            MouseInRgn = oMarkRegion(avIndex).ClickMark(xL, yL)
        Else
            MouseInRgn = -1
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when no mark-region object exists.
    ''' </summary>
    Public Function MouseRgnPointer(ByRef iRgn As Short) As Cursor
        If oMarkRegion(avIndex) Is Nothing = False Then MouseRgnPointer = oMarkRegion(avIndex).MouseRgnPointer(iRgn)
    End Function

End Class

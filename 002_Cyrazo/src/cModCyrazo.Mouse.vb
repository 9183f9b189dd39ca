' Mouse polling, click replay and a set of helpers for this partial class: record loading,
' selection and undo/redo strings, object record packing, key and command pickup, and program
' start-up. gMouse is the core. With m1 = 3 it samples the mouse, and while a button is held and
' fFreeze is set it stays in a polling loop raising MouseMove events, then raises BeforeClick. The
' fields bo, bm and bp carry a recorded click from one call to the next: a left click or a
' deferred touch-screen click in mode 3 stores them, mode 5 replays and clears them, and mode 99
' clears the flag. lClickType, lShift, fMouseIsOver and CIntX supply gMouse with the click kind,
' modifier bits, the hit test and coordinate clamping.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.ControlChars
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Class cModCyrazo
    ''' <summary>
    ''' bo and bm hold the x and y of the last recorded click and bp its flag (1 or 0). gMouse mode
    ''' 3 writes them, and mode 3 also loads m2 from bp at its start; mode 5 hands them back and
    ''' clears bp; mode 99 clears bp alone.
    ''' </summary>
    Dim bm As Short
    Dim bo As Short
    Dim bp As Short

    ''' <summary>
    ''' Reads record number aard into sxdarr from one of two sources, picked by that record's
    ''' 5-character entry in sxdheader: one flag character followed by a 4-character value.
    ''' </summary>
    Public Sub NearLoadSxddata(ByRef aard As Single, ByRef sxdarr() As Short, ByRef sxdhndl() As Short, ByRef sxdheader As String, ByRef kMaxBytes As Single)
        Dim ccode As String
        Dim controlside As Short
        Dim txx As Single
        Dim tempbytes As Single
        Dim sn As Single
        Dim controlor As Short

        ' vTrue starts at 0 and is handed to whichever read runs; a non-zero value afterwards
        ' makes the routine beep three times.
        Dim vTrue As Short = 0
        Dim file As Single
        Dim tempread As Integer
        Dim bytesneed As Short
        Dim sxdchar As Single
        ' Entries are 5 characters wide, so aard = 3 gives sxdchar = 11: the flag is character 11
        ' and the 4-character value is characters 12 to 15.
        sxdchar = (aard - 1) * 5 + 1

        ccode = Mid(sxdheader, sxdchar, 1)
        ' A flag character with code 1 selects the oXmem path, using the 4-character value,
        ' converted by cvl, as the location and kMaxBytes as the byte count.
        If LibMath.Asc(ccode) = 1 Then
            ccode = Mid(sxdheader, (sxdchar + 1), 4)
            tempread = cvl(ccode)
            tempbytes = kMaxBytes
            controlside = 1
            oXmem(avIndex).moveFromToXmem(controlside, tempread, sn, tempbytes, sxdarr, vTrue, 0)

        Else
            ' Any other flag reads from stream sxdhndl(1) at byte offset (aard - 1) * kMaxBytes;
            ' for example aard = 3 with kMaxBytes = 128 gives offset 256.
            bytesneed = Fni(kMaxBytes)
            file = 1
            txx = (aard - 1) * kMaxBytes
            controlor = 0
            ReadStream(sxdhndl(file), txx, vTrue, sxdarr, bytesneed, controlor)
        End If
        If vTrue <> 0 Then
            threebeeps()
        End If
    End Sub
    ''' <summary>
    ''' Applies Equal4Single to the selection corners and the Spz corners, then runs
    ''' MiniNearExpEllipse in mode 1. Only if that leaves mselect at 1 is mselect reset to 0 and
    ''' selxc/selyc computed by LineCenter from the two corners.
    ''' </summary>
    Public Sub SelectMthNear1(ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef selxc As Single, ByRef selyc As Single, ByRef Spzx1 As Single, ByRef Spzy1 As Single, ByRef Spzx2 As Single, ByRef Spzy2 As Single, ByRef mselect As Short, ByRef xyzC1 As Single, ByRef xyzC2 As Single, ByRef xyzR1 As Single, ByRef xyzR2 As Single, ByRef BLKtrans As Short, ByRef BLKT2(,) As Single, ByRef exnber As Single, ByRef sProperties() As String)
        Equal4Single(selx1m, sely1m, selx2m, sely2m, Spzx1, Spzy1, Spzx2, Spzy2)
        MiniNearExpEllipse(1, mselect, vbNullString, xyzC1, xyzC2, xyzR1, xyzR2, BLKtrans, BLKT2, exnber, sProperties, Nothing)
        If mselect = 1 Then
            mselect = 0
            oMath(avIndex).LineCenter(selx1m, sely1m, selx2m, sely2m, selxc, selyc)
        End If
    End Sub
    Public Sub NearSelct2(ByRef flcnt As Short, ByRef firstff As String, ByRef I As Single, ByRef vCount As Short, ByRef fletx1 As Single, ByRef flety1 As Single, ByRef fletx2 As Single, ByRef flety2 As Single, ByRef selxc As Single, ByRef selyc As Single, ByRef flx11 As Single, ByRef fly11 As Single, ByRef flx12 As Single, ByRef fly12 As Single, ByRef flx21 As Single, ByRef fly21 As Single, ByRef flx22 As Single, ByRef fly22 As Single, ByRef xyz11 As Single, ByRef xyz12 As Single, ByRef xyz14 As Single, ByRef xyz15 As Single)
        flcnt = flcnt + 1
        If flcnt = 1 Then
            firstff = LibMath.Chr(I) + mki(vCount)
            fletx1 = selxc : flety1 = selyc
            Equal4Single(flx11, fly11, flx12, fly12, xyz11, xyz12, xyz14, xyz15)
        ElseIf flcnt = 2 Then
            fletx2 = selxc : flety2 = selyc
            Equal4Single(flx21, fly21, flx22, fly22, xyz11, xyz12, xyz14, xyz15)
        End If
    End Sub
    ''' <summary>
    ''' Turns the saved undo string into a fresh selection. If blokl = 1, its last 8 characters are
    ''' a block key; they go to mikra via BFKl and are cut off. The first 2 characters, the mki
    ''' code, are then dropped, so after any cut undostr must still hold at least 2 characters for
    ''' VB.Right to accept the length.
    ''' </summary>
    Public Sub NearKind1(ByRef selectm As String, ByRef entolmsg As String, ByRef delcmnd As Short, ByRef blokl As Short, ByRef BFKl As String, ByRef undostr As String, ByRef SelectStr As String, ByRef SelRecs As Short, ByRef llnff As Short, ByRef kind As Short, ByRef eraseon As Short, ByRef drawchange As Short, ByRef redostr As String)
        selectm = entolmsg
        delcmnd = False
        If blokl = 1 Then
            BFKl = VB.Right(undostr, 8)
            mikra(BFKl)
            undostr = Mid(undostr, 1, Len(undostr) - 8)
        End If
        SelectStr = VB.Right(undostr, Len(undostr) - 2)
        ' SelectStr is made of fixed records llnff characters long; for example 60 characters with
        ' llnff = 20 gives SelRecs = 3.
        SelRecs = (Len(SelectStr) / llnff)
        ' kind 1 sets eraseon to 2; every other kind sets it to 1.
        If kind = 1 Then eraseon = 2 Else eraseon = 1
        drawchange = 2
        ' Both history strings are emptied once their content has moved into SelectStr.
        undostr = Nothing
        redostr = Nothing
    End Sub
    ''' <summary>
    ''' Builds redostr as an mki code followed by SelectStr. For kind 1, code 2 is used only when
    ''' noselected = 0. For other kinds, only when noselected = 1: code 15 with the block key
    ''' appended if blokl = 1, else code 19 for a range selection, else code 4.
    ''' </summary>
    Public Sub NearKind(ByRef kind As Short, ByRef noselected As Short, ByRef redostr As String, ByRef SelectStr As String, ByRef blokl As Short, ByRef BFKill As String, ByRef BFKl As String, ByRef ShowBl As String, ByRef SetBlock As Short, ByRef RangeSel As Short)
        If kind = 1 Then
            If noselected = 0 Then
                redostr = Mki(2) & SelectStr
            End If
            If blokl = 1 Then
                ' Clearing BFKill when it equals the block being shown keeps the other branch from
                ' later passing that key to KillBlockFiles.
                If BFKill = BFKl Then BFKill = Nothing
                SetBlock = 1 : ShowBl = BFKl
            End If
        Else
            If noselected = 1 Then
                If blokl = 1 Then
                    redostr = Mki(15) + SelectStr + BFKl
                    ' A non-empty BFKill from an earlier call has its first 8 characters passed to
                    ' KillBlockFiles before BFKl takes its place, so only one key is ever pending.
                    If Len(BFKill) Then KillBlockFiles(Mid(BFKill, 1, 8))
                    BFKill = BFKl
                ElseIf RangeSel = 1 Then
                    redostr = Mki(19) + SelectStr
                Else
                    redostr = Mki(4) + SelectStr
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Packs or measures an object record, chosen by asisobj. Values outside 0 to 3 change nothing.
    ''' </summary>
    Public Sub NearWriteSxdObject(ByRef asisobj As Short, ByRef Objp As String, ByRef arxcc As Short, ByRef telch As Short, ByRef km As String, ByRef bytes As Single, ByRef svbytes As Short)
        Dim xn As Short
        If asisobj = 0 Then
            ' Mode 0 layout: 2-byte total length, the arxcc character, Objp, then the telch
            ' character. For example, a 10-character Objp gives xn = 14: bytes 1-2 hold 14, byte 3
            ' is arxcc, 4-13 are Objp and 14 is telch. xn is a Short, so Objp must stay under
            ' 32764 characters.
            xn = Len(Objp) + 4
            km = New String(VB.Chr(0), xn)
            Mid(km, 1, 2) = mki(xn)
            Mid(km, 3, 1) = LibMath.Chr(arxcc)
            Mid(km, 4, xn - 4) = Objp
            Mid(km, xn, 1) = LibMath.Chr(telch)
            Objp = Nothing
            bytes = xn
        ElseIf asisobj = 1 Then
            ' Mode 1 leaves km untouched and takes the byte count from Fnr(svbytes).
            bytes = Fnr(svbytes)
        Else
            If asisobj = 2 Then
                ' Mode 2 has no trailing telch and resets asisobj to 0. Its length prefix counts
                ' the prefix itself: a 10-character Objp gives 11 characters, then a prefix value
                ' of 13, so bytes = 13.
                asisobj = 0
                km = LibMath.Chr(arxcc) + Objp
                Objp = Nothing
                km = mki(Len(km) + 2) & km
                bytes = Len(km)
            Else
                ' Mode 3 only measures Objp and leaves km and Objp as they are.
                If asisobj = 3 Then bytes = Len(Objp)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Samples the mouse through gMouse mode 3 with fFreeze False, so no polling loop or
    ''' BeforeClick event runs and only the current client coordinates come back.
    ''' </summary>
    Public Sub MousePosition(ByRef xms As Short, ByRef yms As Short)
        oModCyrazo(avIndex).gMouse(3, 0, xms, yms, False)
    End Sub
    ''' <summary>
    ''' m1 selects the mode: 0 sets m1 to -1, 3 samples, 5 replays the recorded click, 99 forgets
    ''' it, and 1, 2 and 4 do nothing. The result is True unless a path jumps to testout, which
    ''' happens when fFreeze is False on a button path or when BeforeClick cancels.
    ''' </summary>
    Public Function gMouse(ByRef m1 As Short, ByRef m2 As Short, ByRef xms As Short, ByRef yms As Short, Optional ByRef fFreeze As Boolean = True) As Boolean

        ' gMouse is used where a snapshot of the mouse status
        ' is needed during execution
        '
        Const kM24 As Short = -1
        Dim lastMouseX As Single ' keeps track of the last x mouse position
        Dim lastMouseY As Single ' keeps track of the last y mouse position
        Dim lastMouseShift As Short ' keeps track of the last shift key status
        ' These trackers are locals, so they restart on every call. lastMouseButton starts at -1,
        ' which no real button matches, so the first loop pass always raises MouseMove.
        Dim lastMouseButton As Short = kM24 ' keeps track of the last mouse button

        Dim ControlStatus As CyrazoControlStatus
        Dim ControlType As CyrazoControlType
        Dim ControlGrp As Integer
        Dim ControlIdx As Integer
        Dim ControlPrompt As String
        Dim ControlProperty As String
        Dim button As Short

        ' first thing, no mouse button is down,
        oProp(avIndex).MouseIsBlocked = False

        ' set the Mouse's parent to this instance's form
        oMouse(avIndex).Parent = oCyrazo(avIndex).hwnd

        Select Case m1
            Case 0
                m1 = -1
            Case 3
                ' check to see if the other app has focus, in which case this app does not
                Dim bOtherHasFocus As Boolean
                bOtherHasFocus = oCyrazo(avIndex).OtherHasFocus
                ' m2 starts as the recorded flag bp. The both-button and right-button paths keep
                ' that value; the left-button and no-button paths overwrite it.
                Dim x, y As Integer

                ' get the mouse coords in the client area of this instance
                m2 = bp
                xms = oMouse(avIndex).ClientX
                yms = oMouse(avIndex).ClientY
                x = xms
                y = yms

                ' check to see if the mouse is over this applications client area
                If fMouseIsOver(xms, yms) And Not bOtherHasFocus Then

                    ' Both buttons held are reported as button 3.
                    If oMouse(avIndex).ButtonDownRight And oMouse(avIndex).ButtonDownLeft Then
                        Dim myButton As Short = 3
                        If (fFreeze) Then
                            Do While oMouse(avIndex).ButtonDownRight And oMouse(avIndex).ButtonDownLeft
                                ' set the flag for the clients of this mouse class
                                ' they poll the mouse and manufacture real mouse events
                                oProp(avIndex).MouseIsBlocked = True

                                button = 3
                                Dim flags As Short = oMouse(avIndex).KeyShiftControlAlt()
                                Dim X1, y1 As Single
                                X1 = oMouse(avIndex).ClientX
                                y1 = oMouse(avIndex).ClientY

                                ' MouseMove is raised only when the button, modifiers or position
                                ' changed since the last pass. Its handler can clear
                                ' MouseIsBlocked to end the loop early.
                                If ((lastMouseButton <> button) Or (lastMouseShift <> flags) Or (lastMouseX <> X1) Or (lastMouseY <> y1)) Then

                                    oModEvents(avIndex).RaiseEventMouseMove(button, flags, X1, y1)
                                    If Not oProp(avIndex).MouseIsBlocked Then Exit Do  ' unblocked here
                                End If
                                lastMouseButton = button
                                lastMouseShift = flags
                                lastMouseX = X1
                                lastMouseY = y1
                            Loop
                            oProp(avIndex).MouseIsBlocked = False
                        End If
                        ' The position is read again after the loop so that BeforeClick sees where
                        ' the buttons were released, not where they were pressed.
                        xms = oMouse(avIndex).ClientX
                        yms = oMouse(avIndex).ClientY
                        x = xms
                        y = yms

                        If Not fFreeze Then GoTo testout
                        Dim cancel As Boolean
                        ' lClickType classifies button 1 only, so for buttons 2 and 3 it returns
                        ' the enum's default value.
                        oModEvents(avIndex).RaiseEventBeforeClick(myButton, lShift, x, y, lClickType(myButton), cancel)
                        If cancel Then GoTo testout
                        ' CIntX turns any coordinate outside 0 to 32767 into 0, so the Short
                        ' outputs cannot overflow.
                        xms = CIntX(x)
                        yms = CIntX(y)

                    ElseIf oMouse(avIndex).ButtonDownRight Then
                        ' The right button alone follows the same pattern as the both-button path,
                        ' but with button 2.
                        Dim myButton As Short = 2

                        If (fFreeze) Then
                            Do While oMouse(avIndex).ButtonDownRight
                                ' set the flag for the clients of this mouse class
                                ' they poll the mouse and manufacture real mouse events
                                oProp(avIndex).MouseIsBlocked = True

                                button = 2
                                Dim flags As Short = oMouse(avIndex).KeyShiftControlAlt()
                                Dim X1, y1 As Single
                                X1 = oMouse(avIndex).ClientX
                                y1 = oMouse(avIndex).ClientY

                                If ((lastMouseButton <> button) Or (lastMouseShift <> flags) Or (lastMouseX <> X1) Or (lastMouseY <> y1)) Then

                                    oModEvents(avIndex).RaiseEventMouseMove(button, flags, X1, y1)
                                    If Not oProp(avIndex).MouseIsBlocked Then Exit Do  ' unblocked here
                                End If
                                lastMouseButton = button
                                lastMouseShift = flags
                                lastMouseX = X1
                                lastMouseY = y1
                            Loop
                            oProp(avIndex).MouseIsBlocked = False
                        End If
                        xms = oMouse(avIndex).ClientX
                        yms = oMouse(avIndex).ClientY
                        x = xms
                        y = yms
                        If Not fFreeze Then GoTo testout
                        Dim cancel As Boolean
                        oModEvents(avIndex).RaiseEventBeforeClick(myButton, lShift, x, y, lClickType(myButton), cancel)
                        If cancel Then GoTo testout
                        xms = CIntX(x)
                        yms = CIntX(y)
                    ElseIf oMouse(avIndex).ButtonDownLeft Then
                        ' Default mouse button is 1
                        Dim myButton As Short = 1

                        ' get any control under the mouse and highlight the button if a button
                        Dim avClick As Integer
                        ' Before any waiting, a button control under the pointer is repainted, but
                        ' only when no action is in progress.
                        avClick = oCyrazo(avIndex).MouseInControl()
                        If avClick > 0 And Not oModSxd(avIndex).fActionInProgress Then

                            Call oAvControls(avIndex).GetControl(avClick, ControlType, ControlGrp, ControlIdx, ControlPrompt, ControlProperty, ControlStatus)
                            If ControlType = CyrazoControlType.Button Then
                                oAvControls(avIndex).RepaintControl(avClick)
                            End If
                        End If

                        If (fFreeze) Then
                            ' If the left button is already up during a touch-screen action, the
                            ' drag loop is skipped and the click is reported through testoutmv.
                            If Not oMouse(avIndex).ButtonDownLeft() AndAlso (oProp(avIndex).TouchScreenOn And oModSxd(avIndex).fActionInProgress) Then
                                oProp(avIndex).MovingMouseButton = myButton
                                oProp(avIndex).MouseIsBlocked = False
                                GoTo testoutmv
                            End If
                            ' Detect drags
                            Do While oMouse(avIndex).ButtonDownLeft() = True
                                ' set the flag for the clients of this mouse class
                                ' they poll the mouse and manufacture real mouse events
                                oProp(avIndex).MouseIsBlocked = True

                                button = 1
                                Dim flags As Short = oMouse(avIndex).KeyShiftControlAlt()
                                Dim X1, y1 As Single
                                X1 = oMouse(avIndex).ClientX
                                y1 = oMouse(avIndex).ClientY

                                If ((lastMouseButton <> button) Or (lastMouseShift <> flags) Or (lastMouseX <> X1) Or (lastMouseY <> y1)) Then
                                    oModEvents(avIndex).RaiseEventMouseMove(button, flags, X1, y1)
                                    If Not oProp(avIndex).MouseIsBlocked Then Exit Do  ' unblocked here
                                End If
                                lastMouseButton = button
                                lastMouseShift = flags
                                lastMouseX = X1
                                lastMouseY = y1

                                ' While drawing freehand, the loop ends after one pass, so the
                                ' click is handled while the button is still down.
                                If (oModSxd(avIndex).FreehandLineOn <> 0) Then
                                    ' only delay the up click while drawing a polyline freehand
                                    Exit Do
                                End If

                                ' store which button was pressed
                                ' to assist with disabling the control at the correct time
                                If oProp(avIndex).TouchScreenOn And oModSxd(avIndex).fActionInProgress Then

                                    ' During a touch-screen action, a held button ends the loop at
                                    ' once. A released button goes to testoutmv with
                                    ' MovingMouseButton set.
                                    X1 = oMouse(avIndex).ClientX
                                    y1 = oMouse(avIndex).ClientY

                                    If oMouse(avIndex).ButtonDownLeft Then
                                        oProp(avIndex).MovingMouseButton = button
                                        Exit Do
                                    Else
                                        oProp(avIndex).MovingMouseButton = button
                                        oProp(avIndex).MouseIsBlocked = False
                                        GoTo testoutmv
                                    End If
                                End If
                            Loop
                            oProp(avIndex).MouseIsBlocked = False
                        End If

                        ' Only the second-corner selection click takes the release position. Every
                        ' other click type keeps x and y as sampled before the drag loop.
                        If lClickType(myButton) = CyrazoClickType.Select_ct Then
                            xms = oMouse(avIndex).ClientX
                            yms = oMouse(avIndex).ClientY
                            x = xms
                            y = yms
                        End If

                        If Not fFreeze Then GoTo testout
                        Dim cancel As Boolean

                        oModEvents(avIndex).RaiseEventBeforeClick(myButton, lShift, x, y, lClickType(myButton), cancel)
                        If cancel Then GoTo testout
                        xms = CIntX(x)
                        yms = CIntX(y)

                        ' store the first up click
                        m2 = 1
                        ' The accepted left click is recorded in bp, bo and bm so that a later
                        ' mode 5 call can replay it.
                        bp = m2
                        bo = xms
                        bm = yms

                    Else
                        ' A non-zero MovingMouseButton means a click was deferred. It is reported
                        ' here, on a later button-free call or by a jump from the left-button
                        ' path, using the x and y sampled at the start of this call.
                        If oProp(avIndex).MovingMouseButton Then
testoutmv:
                            ' substitutes the latest mouse click status
                            Dim X1, y1 As Single
                            X1 = oMouse(avIndex).ClientX
                            y1 = oMouse(avIndex).ClientY

                            xms = CIntX(x)
                            yms = CIntX(y)
                            m2 = 0

                            If Not oCyrazo(avIndex).OtherHasFocus Then
                                If fMouseIsOver(xms, yms) Then
                                    ' m2 becomes 1 only when no other application has focus and
                                    ' the point passes fMouseIsOver; a cancelling BeforeClick
                                    ' handler resets it to 0.
                                    m2 = 1  ' a click arrived and could be a new focus app
                                End If
                            End If

                            If fFreeze Then
                                Dim mybutton As Short = oProp(avIndex).MovingMouseButton
                                Dim cancel As Boolean
                                oModEvents(avIndex).RaiseEventBeforeClick(mybutton, lShift, x, y, lClickType(mybutton), cancel)
                                If cancel Then m2 = 0
                            End If
                            bp = m2
                            bo = xms
                            bm = yms

                            ' Clearing MovingMouseButton makes each deferred click report only
                            ' once.
                            oProp(avIndex).MovingMouseButton = 0
                        Else
                            'user is dragging, register a negative click to cancel the
                            'action in progress

                            m2 = 0
                            ' Only when FreehandLineOn exceeds 1 during an action does this assign
                            ' Cancel_c and then FreehandPolyline_c to Command, which GetActionID
                            ' later reads and clears.
                            If oModSxd(avIndex).FreehandLineOn > 1 And oModSxd(avIndex).fActionInProgress Then
                                oCyrazo(avIndex).Command = CyrazoCommand.Cancel_c
                                oCyrazo(avIndex).Command = CyrazoCommand.FreehandPolyline_c
                            End If
                        End If
                    End If

                Else
                    ' Off the window, or with another application focused, no click is reported,
                    ' but bp is kept for a later replay.
                    m2 = 0
                End If

            Case 5
                ' only send the previous click position
                xms = bo
                yms = bm

                If fMouseIsOver(xms, yms) Then
                    m2 = bp
                    ' Clearing bp after handing it out makes each recorded click replay at most
                    ' once.
                    bp = 0
                End If
            Case 99
                ' Drops the recorded click without reporting it; bo and bm keep their values.
                bp = 0

            Case 1

            Case 2

            Case 4

        End Select
        ' The testout label sits after this assignment, so any jump to it leaves the result False.
        gMouse = True
testout:
    End Function

    ''' <summary>
    ''' Clamps rather than wraps: -5 and 40000 both give 0, while 500 gives 500.
    ''' </summary>
    Private Function CIntX(ByRef X As Integer) As Short
        If X > 32767 Or X < 0 Then
            CIntX = 0
        Else
            CIntX = X
        End If

    End Function


    ''' <summary>
    ''' Only button 1 is classified, and the checks run in order of precedence. For example, with
    ''' pointOn and zoomon both set the result is Point_ct. Any other button returns the enum's
    ''' default value.
    ''' </summary>
    Public Function lClickType(ByRef Button As Short) As CyrazoClickType
        Dim avstat As CyrazoStatus_t
        ' If the button is pressed then
        ' return the appropriate click type
        oModSxd(avIndex).GetCyrazoStatus(avstat)

        If Button = 1 Then
            If avstat.pointOn Then
                lClickType = CyrazoClickType.Point_ct
            ElseIf avstat.lineon Or avstat.SelectVertices Then
                lClickType = CyrazoClickType.LineVertex_ct
            ElseIf avstat.selecton = 3 Or avstat.selecton = 1 Then
                'pressing the mouse key creates the first corner of the perimiter for
                'a selection window, zoom window or a click-one-corner window
                lClickType = CyrazoClickType.SelectWindowCorner_ct
            ElseIf avstat.zoomon Then
                lClickType = CyrazoClickType.ZoomWindowCorner_ct
            ElseIf avstat.selecton = 2 Then
                'releasing the mouse key creates the second corner of the perimiter
                'for a selection, zoom or click-one-corner window
                lClickType = CyrazoClickType.Select_ct
            Else
                lClickType = CyrazoClickType.None_ct
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Shift as bit 1 and Control as bit 2, so both held give 3; Alt is not included.
    ''' </summary>
    Public Function lShift() As Short
        Dim i As Short
        i = 0
        'Set current shift state
        If oMouse(avIndex).KeyShift Then i = i Or 1
        If oMouse(avIndex).KeyControl Then i = i Or 2
        lShift = i
    End Function


    ''' <summary>
    ''' A cheap test against the window rectangle, edges included, comes first. Then the point must
    ''' hit the main window or, failing that, the parent check that includes the Shape1 window.
    ''' </summary>
    Public Function fMouseIsOver(ByRef xms As Short, ByRef yms As Short) As Boolean
        'A. determine if the mouse is over the form
        'B. if over return true
        Dim R_left, R_Top, R_right, R_bottom As Integer

        fMouseIsOver = False

        oCyrazo(avIndex).GetMyWindowRect(R_left, R_Top, R_right, R_bottom)

        If xms >= R_left And xms <= R_right Then
            If yms >= R_Top And yms <= R_bottom Then
                Dim ix As Integer = xms
                Dim iy As Integer = yms
                Dim hWndCyrazo As Integer = oCyrazo(avIndex).hwnd
                If Not oMouse(avIndex).MouseIsInMyWindow(hWndCyrazo, ix, iy) Then
                    If Not oMouse(avIndex).MouseIsInMyWindowParent(hWndCyrazo, oCyrazo(avIndex).Shape1hWnd, ix, iy) Then
                        Exit Function
                    End If
                End If
                fMouseIsOver = True
            End If
        End If
    End Function
    ''' <summary>
    ''' A non-zero pending command is handed out once and reset to 0. When none is pending, energty
    ''' keeps its old value.
    ''' </summary>
    Public Sub GetActionID(ByRef energty As Short)
        If oCyrazo(avIndex).Command Then
            energty = oCyrazo(avIndex).Command
            oCyrazo(avIndex).Command = 0
        End If
    End Sub
    ''' <summary>
    ''' Takes the pending key code and clears it, so each key is delivered once. The two-character
    ''' code Chr(0)+Chr(121) is delivered as Chr(0)+Chr(68).
    ''' </summary>
    Public Sub WinKeyStroke(ByRef cs As String)
        cs = oCyrazo(avIndex).KeyCode
        If cs = LibMath.Chr(0) + LibMath.Chr(121) Then
            cs = LibMath.Chr(0) + LibMath.Chr(68)
        End If
        oCyrazo(avIndex).KeyCode = vbNullString
    End Sub
    ''' <summary>
    ''' Startup runs in order: a temporary work directory, its print folder, the option folder,
    ''' mouse setup, global defaults, the oModLb1 routines, and then the main CyrazoAction call,
    ''' which returns only when the session ends.
    ''' </summary>
    Public Sub StartCyrazo()
        'PROGRAM INITIALIZATION
        MBF_Format = False
        SerialNum = 1000
        oDim(avIndex).sWorkDir = CreateTempDirectory()
        'Leave deleting the temporary database files to the system.
        Dim sPrtPath As String
        sPrtPath = oDim(avIndex).sWorkDir & "~PRINTFILES" & ChrW(92)
        MakeDirectory(sPrtPath)
        ' When sDirOpt is empty or not an existing folder, a folder under the work directory takes
        ' its place.
        If Len(oDim(avIndex).sDirOpt) = 0 Or Not isDirectory(oDim(avIndex).sDirOpt) Then
            Dim sOptCyrazoRoot As String = NormalizePath(oDim(avIndex).sWorkDir) & "~OPTAVAX\"
            oDim(avIndex).sDirOpt = sOptCyrazoRoot
            ' The fallback folder is created first. The option files are created only when it
            ' exists.
            MakeDirectory(sOptCyrazoRoot)
            If isDirectory(sOptCyrazoRoot) Then
                PrgRest.CreateAllOptFiles(sOptCyrazoRoot)
            End If
        End If
        oMouse(avIndex).Parent = oCyrazo(avIndex).hwnd
        oDim(avIndex).MouseType = oMouse(avIndex).ButtonCount
        ' A button count above 3 or at most 0 is treated as 3; for example, 5 becomes 3 and 0
        ' becomes 3.
        If oDim(avIndex).MouseType > 3 Or oDim(avIndex).MouseType <= 0 Then oDim(avIndex).MouseType = 3
        filehelp = Nothing
        lastline = 25
        screenmode = 0
        oDim(avIndex).sCyrazoFile = vbNullString
        drive = Nothing
        init = 2

        If drive = vbNullString Then driv(drive)

        oModLb1(avIndex).ArxiExe()
        oModLb1(avIndex).SetSwapProgram()
        oModLb1(avIndex).KillAllTemp()
        oModLb1(avIndex).Mouseins()
        Dim iProgram As Short
        iProgram = 0
        'this variable will go true when the form is exposed
        oCyrazo(avIndex).fFormOn = True
        oModSxd(avIndex).CyrazoAction(iProgram)
        oCyrazo(avIndex).fFormOn = False ' force to false in all cases once outside of cyrazo

        ' iProgram is set by CyrazoAction. -1 runs TelosExe after the session ends.
        If iProgram = -1 Then oModLb1(avIndex).TelosExe()
    End Sub

End Class

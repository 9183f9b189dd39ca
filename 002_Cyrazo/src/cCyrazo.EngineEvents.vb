' Relays events from the control's embedded combo box and two text boxes, and from the oModEventsC
' engine object, to the host as this control's own public events. The keyboard and text handlers
' look up the current embedded control through oAvControlsC and pass its type, parent handle,
' index, name, tag and status. The engine handlers forward their arguments to the host. The
' Before*, mouse-move, printing and custom point events copy the host's edits from an EventArgs
' object back into the ByRef parameters, so the engine receives them. bControlEventOn is set True
' before each CyrazoControl* event is raised and set False afterwards. Value, text, caption and
' behavior changes, and every list event, erase cached zoom data, and SelectedPoints also runs the
' built-in break, paste and print commands.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design


Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl


#Region "Private Events"

#Region "TextBoxes Events"
    ''' <summary>
    ''' Forwards a key release in the embedded combo box to the host as CyrazoControlKeyUp,
    ''' describing the current embedded control; nothing is raised when no parent handle is current.
    ''' </summary>
    Private Sub CyrazoComboBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoComboBox.KeyUp
        
        ' SetIndex runs before any current-control field of oAvControlsC is read, and the other
        ' keyboard and text handlers below keep the same order.
        SetIndex()
        ' A parent handle of 0 means no embedded control is current, so the key is not reported.
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        ' ControlCntByHandle is called with the current parent handle and index ahead of
        ' RaiseEvent, so the host receives the fields only after this call has run.
        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        ' bControlEventOn is True only while the host handler runs; other code in the class can
        ' read it to tell that a control event is in progress.
        bControlEventOn = True
        ' CShort on the Boolean e.Shift gives -1 when Shift is held and 0 otherwise, so the host
        ' gets a numeric flag rather than the full modifier mask.
        RaiseEvent CyrazoControlKeyUp( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                e.KeyCode, _
                CShort(e.Shift))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Same relay as the combo box key-up handler, but for key downs in the multiline text box,
    ''' raised as CyrazoControlKeyDown.
    ''' </summary>
    Private Sub CyrazoTextBoxMultiline_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoTextBoxMultiline.KeyDown
        
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        bControlEventOn = True
        RaiseEvent CyrazoControlKeyDown( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                e.KeyCode, _
                CShort(e.Shift))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Key-press relay for the multiline text box; Asc turns the typed character into its character
    ''' code, for example 'A' becomes 65.
    ''' </summary>
    Private Sub CyrazoTextBoxMultiline_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CyrazoTextBoxMultiline.KeyPress
        
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        bControlEventOn = True
        RaiseEvent CyrazoControlKeyPress( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                Asc(e.KeyChar))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Key-up relay for the multiline text box, in the same order as the combo box handler.
    ''' </summary>
    Private Sub CyrazoTextBoxMultiline_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoTextBoxMultiline.KeyUp
        
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        bControlEventOn = True
        RaiseEvent CyrazoControlKeyUp( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                e.KeyCode, _
                CShort(e.Shift))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Reports the multiline text box's new text to the host through CyrazoControlChange and
    ''' applies any replacement text that comes back in the event argument.
    ''' </summary>
    Private Sub CyrazoTextBoxMultiline_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxMultiline.TextChanged
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub
        ' SText keeps the text as typed, while rText is the variable handed to the event and
        ' possibly overwritten there.
        Dim rText As String, SText As String
        rText = CyrazoTextBoxMultiline.Text
        SText = rText
        bControlEventOn = True
        RaiseEvent CyrazoControlChange( _
                            oAvControlsC.CurrentCyrazoControlType, _
                            oAvControlsC.CurrentCyrazoControlParentHandle, _
                            oAvControlsC.CurrentCyrazoControlIndex, _
                            oAvControlsC.CurrentCyrazoControlName, _
                            oAvControlsC.CurrentCyrazoControlTag, _
                            oAvControlsC.CurrentCyrazoControlStatus, _
                            rText)
        bControlEventOn = False
        ' rText is a local, so it can differ from SText only if a handler replaced it through the
        ' event argument; unchanged text skips the redraw entirely.
        If rText <> SText Then
            ' The zoom bitmap is cleared before the box is rewritten. Setting Text to a different
            ' value raises TextChanged again, so this handler re-runs and raises
            ' CyrazoControlChange for the replaced text before RegenControlsZoomBitmap is reached.
            oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
            CyrazoTextBoxMultiline.Text = rText
            RegenControlsZoomBitmap()
        End If

    End Sub
     ''' <summary>
     ''' Unlike the other key handlers, this relay sits inside an If instead of an early Exit Sub,
     ''' so the Enter check below still runs when no embedded control is current.
     ''' </summary>
     Private Sub CyrazoTextBoxSimple_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoTextBoxSimple.KeyDown
         
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle <> 0 Then

            oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

            bControlEventOn = True
            RaiseEvent CyrazoControlKeyDown( _
                    oAvControlsC.CurrentCyrazoControlType, _
                    oAvControlsC.CurrentCyrazoControlParentHandle, _
                    oAvControlsC.CurrentCyrazoControlIndex, _
                    oAvControlsC.CurrentCyrazoControlName, _
                    oAvControlsC.CurrentCyrazoControlTag, _
                    oAvControlsC.CurrentCyrazoControlStatus, _
                    e.KeyCode, _
                    CShort(e.Shift))
            bControlEventOn = False
        End If
        ' Enter hides the simple text box through HideCyrazoControl, after the host has already
        ' received the KeyDown.
        If e.KeyCode = Keys.Enter Then
            HideCyrazoControl()
        End If

    End Sub
    ''' <summary>
    ''' Key-press relay for the simple text box, with the same shape as the multiline one.
    ''' </summary>
    Private Sub CyrazoTextBoxSimple_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CyrazoTextBoxSimple.KeyPress
        
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        bControlEventOn = True
        RaiseEvent CyrazoControlKeyPress( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                Asc(e.KeyChar))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Key-up relay for the simple text box.
    ''' </summary>
    Private Sub CyrazoTextBoxSimple_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoTextBoxSimple.KeyUp
        
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub

        oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)

        bControlEventOn = True
        RaiseEvent CyrazoControlKeyUp( _
                oAvControlsC.CurrentCyrazoControlType, _
                oAvControlsC.CurrentCyrazoControlParentHandle, _
                oAvControlsC.CurrentCyrazoControlIndex, _
                oAvControlsC.CurrentCyrazoControlName, _
                oAvControlsC.CurrentCyrazoControlTag, _
                oAvControlsC.CurrentCyrazoControlStatus, _
                e.KeyCode, _
                CShort(e.Shift))
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Same text hand-off as the multiline TextChanged handler, applied to the simple text box.
    ''' </summary>
    Private Sub CyrazoTextBoxSimple_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxSimple.TextChanged
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle = 0 Then Exit Sub
        Dim rText As String, SText As String
        rText = CyrazoTextBoxSimple.Text
        SText = rText

        bControlEventOn = True
        RaiseEvent CyrazoControlChange( _
                            oAvControlsC.CurrentCyrazoControlType, _
                            oAvControlsC.CurrentCyrazoControlParentHandle, _
                            oAvControlsC.CurrentCyrazoControlIndex, _
                            oAvControlsC.CurrentCyrazoControlName, _
                            oAvControlsC.CurrentCyrazoControlTag, _
                            oAvControlsC.CurrentCyrazoControlStatus, _
                            rText)
        bControlEventOn = False
        ' Host-replaced text clears the zoom bitmap, writes the text back (which fires this
        ' handler again) and then regenerates the bitmap.
        If rText <> SText Then
            oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
            CyrazoTextBoxSimple.Text = rText
            RegenControlsZoomBitmap()
        End If

    End Sub
#End Region

#Region "ModEvents Events"
    ''' <summary>
    ''' Passes an erase notice from the engine to the host, then clears the zoom bitmap while
    ''' bControlEventOn is still True.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlErased(ByRef ParentHandle As Integer) Handles oModEventsC.CyrazoControlErased
        bControlEventOn = True
        RaiseEvent CyrazoControlErased(ParentHandle)
        oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Counterpart of the erased handler, used when a control is restored; it also clears the zoom
    ''' bitmap.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlUnErased(ByRef ParentHandle As Integer) Handles oModEventsC.CyrazoControlUnErased
        bControlEventOn = True
        RaiseEvent CyrazoControlUnErased(ParentHandle)
        oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Forwards the picture-file event as it is; no value is compared and no cache is cleared
    ''' afterwards.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlPictureFile( _
                        ByRef eType As CyrazoControlType, _
                        ByRef ParentHandle As Integer, _
                        ByRef Index As Integer, _
                        ByRef sName As String, _
                        ByRef sTag As String, _
                        ByRef lStatus As CyrazoControlStatus, _
                        ByRef sPictureFile As String) _
                                                        Handles oModEventsC.CyrazoControlPictureFile
        
        bControlEventOn = True
        RaiseEvent CyrazoControlPictureFile(eType, ParentHandle, Index, sName, sTag, lStatus, sPictureFile)
        bControlEventOn = False
    End Sub
    ''' <summary>
    ''' Lets the host override a control's value before oAvControlsC stores it.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlValue( _
                        ByRef eType As CyrazoControlType, _
                        ByRef ParentHandle As Integer, _
                        ByRef Index As Integer, _
                        ByRef sName As String, _
                        ByRef sTag As String, _
                        ByRef lStatus As CyrazoControlStatus, _
                        ByRef dNewValue As Double) _
                                                         Handles oModEventsC.CyrazoControlValue
        
        Dim dOldValue As Double
        ' dOldValue holds the proposed value. If a handler writes 7.5 over a proposed 5, the two
        ' differ, so RefreshValue stores 7.5 and EraseZoomFiles drops cached zoom images. A NaN
        ' never equals itself, so a NaN value also takes the refresh path.
        dOldValue = dNewValue
        bControlEventOn = True
        RaiseEvent CyrazoControlValue(eType, ParentHandle, Index, sName, sTag, lStatus, dNewValue)
        bControlEventOn = False
        If dNewValue <> dOldValue Then
            oAvControlsC.RefreshValue(eType, ParentHandle, Index, dNewValue)
            EraseZoomFiles()
        End If
    End Sub
    Private Sub oModEventsC_CyrazoControlList( _
                        ByRef eType As CyrazoControlType, _
                        ByRef ParentHandle As Integer, _
                        ByRef Index As Integer, _
                        ByRef sName As String, _
                        ByRef sTag As String, _
                        ByRef lStatus As CyrazoControlStatus, _
                        ByRef sList() As String) _
                                                        Handles oModEventsC.CyrazoControlList
        
        bControlEventOn = True
        RaiseEvent CyrazoControlList(eType, ParentHandle, Index, sName, sTag, lStatus, sList)
        bControlEventOn = False
        ' Unlike value, text and caption, the list is not compared, so RefreshsList and
        ' EraseZoomFiles run after every list event, whether or not the host changed sList.
        oAvControlsC.RefreshsList(eType, ParentHandle, Index, sList)
        EraseZoomFiles()
    End Sub
    ''' <summary>
    ''' Same override pattern as the value handler, but only the text is compared; a change to
    ''' iDecimals alone does not trigger RefreshText.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlText( _
                        ByRef eType As CyrazoControlType, _
                        ByRef ParentHandle As Integer, _
                        ByRef Index As Integer, _
                        ByRef sName As String, _
                        ByRef sTag As String, _
                        ByRef lStatus As CyrazoControlStatus, _
                        ByRef iDecimals As Short, _
                        ByRef sNewText As String) _
                                                        Handles oModEventsC.CyrazoControlText
        Dim sOldText As String
        sOldText = sNewText
        bControlEventOn = True
        RaiseEvent CyrazoControlText(eType, ParentHandle, Index, sName, sTag, lStatus, iDecimals, sNewText)
        bControlEventOn = False
        If sOldText <> sNewText Then
            oAvControlsC.RefreshText(eType, ParentHandle, Index, sNewText)
            EraseZoomFiles()
        End If
    End Sub
    Private Sub oModEventsC_CyrazoControlBehavior( _
                       ByRef eType As CyrazoControlType, _
                       ByRef ParentHandle As Integer, _
                       ByRef Index As Integer, _
                       ByRef sName As String, _
                       ByRef sTag As String, _
                       ByRef lStatus As CyrazoControlStatus, _
                       ByRef bVisible As Boolean, _
                       ByRef bEnabled As Boolean, _
                       ByRef bLocked As Boolean) _
                                                        Handles oModEventsC.CyrazoControlBehavior
        
        ' All three flags are saved so that a change to any single one can be detected after the
        ' host runs.
        Dim bOldVisible As Boolean, bOldEnabled As Boolean, bOldLocked As Boolean
        bOldVisible = bVisible
        bOldEnabled = bEnabled
        bOldLocked = bLocked

        bControlEventOn = True
        RaiseEvent CyrazoControlBehavior(eType, ParentHandle, Index, sName, sTag, lStatus, bVisible, bEnabled, bLocked)
        bControlEventOn = False
        ' Or evaluates every comparison. If only bEnabled flips from True to False, the condition
        ' is True and RefreshBehavior receives all three current flags together.
        If bOldVisible <> bVisible Or bOldEnabled <> bEnabled Or bOldLocked <> bLocked Then
            oAvControlsC.RefreshBehavior(eType, ParentHandle, Index, bVisible, bEnabled, bLocked)
            EraseZoomFiles()
        End If
    End Sub
    ''' <summary>
    ''' Caption override: RefreshCaption and EraseZoomFiles run only when the host returned a
    ''' caption different from the proposed one.
    ''' </summary>
    Private Sub oModEventsC_CyrazoControlCaption( _
                        ByRef eType As CyrazoControlType, _
                        ByRef ParentHandle As Integer, _
                        ByRef Index As Integer, _
                        ByRef sName As String, _
                        ByRef sTag As String, _
                        ByRef lStatus As CyrazoControlStatus, _
                        ByRef sNewCaption As String) _
                                                        Handles oModEventsC.CyrazoControlCaption
        
        Dim sOldCaption As String
        sOldCaption = sNewCaption
        bControlEventOn = True
        RaiseEvent CyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sNewCaption)
        bControlEventOn = False
        If sOldCaption <> sNewCaption Then
            oAvControlsC.RefreshCaption(eType, ParentHandle, Index, sNewCaption)
            EraseZoomFiles()
        End If
    End Sub
    ''' <summary>
    ''' Lets the host change or cancel a click before the engine acts on it; nothing happens before
    ''' fStart is set or while the control is disabled.
    ''' </summary>
    Private Sub oModEventsC_BeforeClick( _
                 ByRef Button As Short, _
                 ByRef Shift As Short, _
                 ByRef x As Integer, _
                 ByRef y As Integer, _
                 ByRef ClickType As CyrazoClickType, _
                 ByRef fCancel As Boolean) _
                                                        Handles oModEventsC.BeforeClick
        
        SetIndex()
        If fStart AndAlso Enabled Then
            ' With LockEdit on, every click type except ZoomWindowCorner_ct is pre-cancelled, and
            ' this holds even when PauseCyrazoEvents suppresses the host event.
            If LockEdit Then
                If ClickType <> CyrazoClickType.ZoomWindowCorner_ct Then fCancel = True
            End If
            If PauseCyrazoEvents = False Then
                ' The arguments, including any fCancel already set by LockEdit, are packed into
                ' BeforeClickEventArgs, so a host handler sees the pre-cancel and can also clear
                ' it.
                Dim BeforeClickEventArg As New BeforeClickEventArgs(Button, Shift, x, y, ClickType, fCancel)
                RaiseEvent BeforeClick(Me, BeforeClickEventArg)
                ' Every field is copied back into the ByRef parameters so the engine receives the
                ' host's edits.
                Button = BeforeClickEventArg.Button
                Shift = BeforeClickEventArg.Shift
                x = BeforeClickEventArg.x
                y = BeforeClickEventArg.y
                ClickType = BeforeClickEventArg.ClickType
                fCancel = BeforeClickEventArg.fCancel
            End If
        End If
    End Sub
    ''' <summary>
    ''' The Before* transform handlers share this guard chain: the control must be started and
    ''' enabled, events must not be paused, and at least one item must be selected.
    ''' </summary>
    Private Sub oModEventsC_BeforeMirror( _
                    ByRef mirX1 As Single, _
                    ByRef mirY1 As Single, _
                    ByRef mirX2 As Single, _
                    ByRef mirY2 As Single, _
                    ByRef fCancel As Boolean _
                                                    ) _
                                                        Handles oModEventsC.BeforeMirror
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        Dim lHandles() As Integer
        ' GetSelectedHandlesArr fills lHandles and returns a count. A result of 0 or less raises
        ' no BeforeMirror, and fCancel stays as the engine passed it.
        If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub

        ' The selected handles travel with the two mirror points so the host knows which items the
        ' operation will touch.
        Dim BeforeMirrorEventArg As New BeforeMirrorEventArgs(lHandles, mirX1, mirY1, mirX2, mirY2, fCancel)
        RaiseEvent BeforeMirror(Me, BeforeMirrorEventArg)
        lHandles = BeforeMirrorEventArg.lHandles
        mirX1 = BeforeMirrorEventArg.mirX1
        mirY1 = BeforeMirrorEventArg.mirY1
        mirX2 = BeforeMirrorEventArg.mirX2
        mirY2 = BeforeMirrorEventArg.mirY2
        fCancel = BeforeMirrorEventArg.fCancel
    End Sub
    ''' <summary>
    ''' Lets the host change the cDx, cDy offsets of a copy or cancel it, with the same guards and
    ''' copy-back as the mirror handler.
    ''' </summary>
    Private Sub oModEventsC_BeforeCopy( _
                    ByRef cDx As Single, _
                    ByRef cDy As Single, _
                    ByRef fCancel As Boolean) _
                                                Handles oModEventsC.BeforeCopy
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        Dim lHandles() As Integer
        If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub

        Dim BeforeCopyEventArg As New BeforeCopyEventArgs(lHandles, cDx, cDy, fCancel)
        RaiseEvent BeforeCopy(Me, BeforeCopyEventArg)
        lHandles = BeforeCopyEventArg.lHandles
        cDx = BeforeCopyEventArg.cDx
        cDy = BeforeCopyEventArg.cDy
        fCancel = BeforeCopyEventArg.fCancel

    End Sub
    ''' <summary>
    ''' Move hand-off: the host can change the mDx, mDy offsets or cancel the move, under the same
    ''' guards as the copy handler.
    ''' </summary>
    Private Sub oModEventsC_BeforeMove( _
                    ByRef mDx As Single, _
                    ByRef mDy As Single, _
                    ByRef fCancel As Boolean) _
                                                        Handles oModEventsC.BeforeMove
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        Dim lHandles() As Integer
        If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub

        Dim BeforeMoveEventArg As New BeforeMoveEventArgs(lHandles, mDx, mDy, fCancel)
        RaiseEvent BeforeMove(Me, BeforeMoveEventArg)
        lHandles = BeforeMoveEventArg.lHandles
        mDx = BeforeMoveEventArg.mDx
        mDy = BeforeMoveEventArg.mDy
        fCancel = BeforeMoveEventArg.fCancel

    End Sub
    ''' <summary>
    ''' Rotation hand-off: the host can change RotAngle and the rx, ry values, or cancel, for the
    ''' selected handles.
    ''' </summary>
    Private Sub oModEventsC_BeforeRotate( _
                    ByRef RotAngle As Single, _
                    ByRef rx As Single, _
                    ByRef ry As Single, _
                    ByRef fCancel As Boolean) _
                                                        Handles oModEventsC.BeforeRotate

        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        Dim lHandles() As Integer
        If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub

        Dim BeforeRotateEventArg As New BeforeRotateEventArgs(lHandles, RotAngle, rx, ry, fCancel)
        RaiseEvent BeforeRotate(Me, BeforeRotateEventArg)
        lHandles = BeforeRotateEventArg.lHandles
        RotAngle = BeforeRotateEventArg.RotAngle
        rx = BeforeRotateEventArg.rx
        ry = BeforeRotateEventArg.ry
        fCancel = BeforeRotateEventArg.fCancel


    End Sub
    ''' <summary>
    ''' Scale hand-off: the host can change ScaleX, ScaleY and the sx, sY values, or cancel, for the
    ''' selected handles.
    ''' </summary>
    Private Sub oModEventsC_BeforeScale( _
                    ByRef ScaleX As Single, _
                    ByRef ScaleY As Single, _
                    ByRef sx As Single, _
                    ByRef sY As Single, _
                    ByRef fCancel As Boolean) _
                                                        Handles oModEventsC.BeforeScale
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        Dim lHandles() As Integer
        If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub

        Dim BeforeScaleEventArg As New BeforeScaleEventArgs(lHandles, ScaleX, ScaleY, sx, sY, fCancel)
        RaiseEvent BeforeScale(Me, BeforeScaleEventArg)
        lHandles = BeforeScaleEventArg.lHandles
        ScaleX = BeforeScaleEventArg.ScaleX
        ScaleY = BeforeScaleEventArg.ScaleY
        sx = BeforeScaleEventArg.sx
        sY = BeforeScaleEventArg.sY
        fCancel = BeforeScaleEventArg.fCancel

    End Sub
    ''' <summary>
    ''' This is the only handler here wrapped in Try; an exception from SetIndex, the selection
    ''' lookup or a host handler is shown in a message box instead of reaching oModEventsC.
    ''' </summary>
    Private Sub oModEventsC_BeforeTransform( _
                    ByRef TransArray3x3(,) As Single, _
                    ByRef fCancel As Boolean) _
                                    Handles oModEventsC.BeforeTransform

        Dim lHandles() As Integer
        Try

            SetIndex()
            If fStart = False Then Exit Sub
            If Not Enabled Then Exit Sub
            If PauseCyrazoEvents = True Then Exit Sub
            If GetSelectedHandlesArr(lHandles) <= 0 Then Exit Sub
            Dim BeforeTransformEventArg As New BeforeTransformEventArgs(lHandles, TransArray3x3, fCancel)
            RaiseEvent BeforeTransform(Me, BeforeTransformEventArg)
            lHandles = BeforeTransformEventArg.lHandles
            ' CopyArray hands the engine a copy of the host's matrix, so later changes to the
            ' EventArgs array do not reach TransArray3x3.
            TransArray3x3 = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(BeforeTransformEventArg.TransArray3x3), Single(,))
            fCancel = BeforeTransformEventArg.fCancel
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Lets the engine ask this control to run SetEvents directly.
    ''' </summary>
    Private Sub oModEventsC_DirectSetEvents() Handles oModEventsC.DirectSetEvents
        SetEvents()
    End Sub
    ''' <summary>
    ''' Sends a mouse move to the per-control events when the pointer is over an embedded control,
    ''' and to the general OnMouseMove otherwise.
    ''' </summary>
    Private Sub oModEventsC_MouseMove( _
                     ByRef Button As Short, _
                     ByRef Shift As Short, _
                     ByRef x As Single, _
                     ByRef y As Single) _
                                                            Handles oModEventsC.MouseMove
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub

        Dim lHandle As Integer
        ' MouseInControl returns a positive handle when the pointer is over an embedded control; 0
        ' or less goes to the OnMouseMove branch.
        lHandle = oCyrazoC.MouseInControl
        If lHandle > 0 Then
            Dim Type As CyrazoControlType
            Dim ParentHandle As Integer
            Dim Index As Integer
            Dim sName As String
            Dim sTag As String
            Dim lStatus As CyrazoControlStatus
            ' GetControl fills the locals with the hovered control's description, which both
            ' events below use.
            oAvControlsC.GetControl(lHandle, _
                                    Type, ParentHandle, Index, sName, sTag, lStatus)

            bControlEventOn = True
            RaiseEvent CyrazoControlMouseMove( _
                                Type, _
                                ParentHandle, _
                                Index, _
                                sName, _
                                sTag, _
                                lStatus, _
                                Button, Shift, x, y)
            bControlEventOn = False

            Dim sToolTip As String

            ' RTrim strips trailing spaces from the stored tooltip, so "Hint   " reaches the host
            ' as "Hint".
            sToolTip = RTrim(oAvControlsC.ControlToolTip(lHandle))
            bControlEventOn = True
            ' The host may replace the tooltip text; what is left in sToolTip afterwards is saved
            ' with SetControlToolTip, even if it is empty.
            RaiseEvent CyrazoControlTooltip( _
                    Type, _
                    ParentHandle, _
                    Index, _
                    sName, _
                    sTag, _
                    lStatus, _
                    sToolTip)
            bControlEventOn = False

            oAvControlsC.SetControlToolTip(lHandle, sToolTip)
            ' An empty tooltip is stored but not shown, because VB treats an empty string as equal
            ' to vbNullString in this comparison.
            If sToolTip <> vbNullString Then
                mdlToolTip.ShowToolTip(hwnd, sToolTip, Nothing, mdlToolTip.CyrazoToolTipStyleEnum.Tip_Normal, mdlToolTip.CyrazoToolTipTypeEnum.Tip_Info, -1, -1)
            End If
        Else
            ' A move outside any embedded control raises OnMouseMove and copies the host's edits
            ' back into the ByRef arguments.
            Dim MouseMoveEventArg As New MouseMoveEventArgs(Button, Shift, x, y)
            RaiseEvent OnMouseMove(Me, MouseMoveEventArg)
            Button = MouseMoveEventArg.Button
            Shift = MouseMoveEventArg.Shift
            x = MouseMoveEventArg.x
            y = MouseMoveEventArg.y
        End If
    End Sub
    ''' <summary>
    ''' AfterPaint is forwarded without the fStart, Enabled or pause checks used elsewhere.
    ''' </summary>
    Private Sub oModEventsC_AfterPaint() Handles oModEventsC.AfterPaint
        RaiseEvent AfterPaint()
    End Sub
    Private Sub oModEventsC_PrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer) Handles oModEventsC.PrintingPage
        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        If PauseCyrazoEvents = True Then Exit Sub
        ' The host hears about printing only while oDimC.PrintingPageChanged is True, and it can
        ' adjust the current and maximum page numbers.
        If oDimC.PrintingPageChanged Then
            Dim PrintingPageEventArg As New PrintingPageEventArgs(lNowPage, lMaxPage)
            RaiseEvent PrintingPage(Me, PrintingPageEventArg)
            lNowPage = PrintingPageEventArg.lNowPage
            lMaxPage = PrintingPageEventArg.lMaxPage
        End If
    End Sub
    ''' <summary>
    ''' Progress passes straight through with ByVal arguments, so the host cannot alter the values
    ''' the engine sent.
    ''' </summary>
    Private Sub oModEventsC_Progress(ByVal ProgressType As Cyrazo.CyrazoProgress, ByVal Percent As Single) Handles oModEventsC.Progress
        RaiseEvent Progress(ProgressType, Percent)
    End Sub
    ''' <summary>
    ''' Invalidate only queues a paint of the control, so DemoMessage and the grid refresh run right
    ''' away, before that paint happens.
    ''' </summary>
    Private Sub oModEventsC_RePaint() Handles oModEventsC.RePaint
        SetIndex()

        Me.Invalidate()

        DemoMessage()
        oModSxdC.RefreshGrid()
    End Sub
    ''' <summary>
    ''' Handles point picks from the engine: three internal ids are served here, and every other id
    ''' is passed to the host.
    ''' </summary>
    Private Sub oModEventsC_SelectedPoints( _
                            ByRef SelectId As String, _
                            ByRef lPointNumber As Integer, _
                            ByRef x1() As Single, _
                            ByRef y1() As Single, _
                            ByRef z1() As Single) Handles oModEventsC.SelectedPoints

        
        SetIndex()
        If fStart = False Then Exit Sub
        If Not Enabled Then Exit Sub
        Dim SelectedHandle As Integer
        ' The internal ids end in Chr(0), so a host id collides with them only if it carries the
        ' same trailing character.
        Select Case SelectId
            Case "@_Break_c" & Chr(0)
                ' Break takes two picks: the first switches Command to Nearest_c, and the second
                ' applies the break.
                If lPointNumber = 1 Then
                    Command = CyrazoCommand.Nearest_c
                ElseIf lPointNumber = 2 Then
                    Dim ID() As Integer
                    ' The break runs only when GetSelectedHandlesArr returns 1 and that handle,
                    ' read from index 1, is a polyline.
                    If GetSelectedHandlesArr(ID) = 1 Then
                        If ItemType(ID(1)) = CyrazoItemType.Polyline_i Then
                            BreakPolyline(ID(1), x1, y1, z1)
                        End If
                    End If
                    ' oCyrazoC.Command is cancelled after the second pick whether or not the break
                    ' ran.
                    oCyrazoC.Command = CyrazoCommand.Cancel_c
                End If
            Case "@_Paste_Win" & Chr(0)
                If lPointNumber = 1 Then
                    ' Paste_Win pastes at the first picked point. Under Option Strict Off a
                    ' nonzero returned handle converts to True and triggers a repaint, while 0
                    ' does not.
                    SelectedHandle = Paste_Win(x1(1), y1(1))
                    If SelectedHandle Then
                        oModEventsC_RePaint()
                    End If
                End If

            Case "@_Print" & Chr(0)
                ' Print acts on the second pick and uses the two picked points as the print area.
                If lPointNumber = 2 Then
                    Dim bKeepSelect As Boolean


                    ' The command is cancelled before printing, keeping the selection if there is
                    ' one, and bKeepSelect passes that choice on to PrintToPrinter.
                    If isSelected() Then
                        oCyrazoC.Command = CyrazoCommand.Cancel_Keep_Select_c
                        bKeepSelect = True
                    Else
                        oCyrazoC.Command = CyrazoCommand.Cancel_c
                        bKeepSelect = False
                    End If

                    oModEventsC_RePaint()

                    Dim PrintUnit As Single
                    PrintUnit = oPropC.PrintUnit_MM

                    ' SwapSingle receives both points before the same-point test; when fSamePoint
                    ' reports the two picks as one point, nothing is printed.
                    SwapSingle(x1(1), y1(1), x1(2), y1(2))
                    If fSamePoint(x1(1), y1(1), x1(2), y1(2)) = False Then

                        PrintToPrinter(Nothing, 0, PrintUnit, x1(1), y1(1), x1(2), y1(2), bKeepSelect, False, oPropC.PrintExtendsOn, True)
                    End If
                End If
            ' Only this branch checks PauseCyrazoEvents, so the built-in break, paste and print
            ' ids still run while events are paused.
            Case Else
                ' Don't confuse the commands above with custom commands
                If PauseCyrazoEvents = False Then
                    Dim SelectedPointsEventArg As New SelectedPointsEventArgs(SelectId, lPointNumber, x1, y1, z1)
                    RaiseEvent SelectedPoints(Me, SelectedPointsEventArg)
                    SelectId = SelectedPointsEventArg.SelectId
                    lPointNumber = SelectedPointsEventArg.lPointNumber
                    ' The coordinate arrays are copied back with CopyArray, so the engine receives
                    ' separate arrays rather than the ones held by the EventArgs object.
                    x1 = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(SelectedPointsEventArg.x1), Single())
                    y1 = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(SelectedPointsEventArg.y1), Single())
                    z1 = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(SelectedPointsEventArg.z1), Single())
                End If
        End Select
    End Sub

#End Region

#End Region


End Class

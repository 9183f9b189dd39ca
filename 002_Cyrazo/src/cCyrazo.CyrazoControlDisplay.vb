' Routes this user control's keyboard and mouse input either to overlay edit boxes placed over
' embedded controls or to host-level events. Every handler first calls SetIndex, which stores this
' instance's helper objects into arrays at its slot so code that reads those arrays by index works
' on this instance. On mouse down or up, MouseInControl finds any embedded control under the
' pointer. If there is one, ShowCyrazoControl places a real TextBox or ComboBox over it. Otherwise
' HideCyrazoControl validates and writes back the edited text, and InitCyrazoControls parks the
' overlays off-screen and clears the Current* record. When fStart is set, the mouse handlers then
' record click positions, run drag start or end, and call Action.
Option Strict Off
Option Explicit On

Partial Public Class cCyrazo
	Inherits System.Windows.Forms.UserControl

	'Events to Provide
	'

	'

	'Local Cyrazo instance variables

	'
	Private Sub SetIndex()
		' On any error the message is shown and Resume Next continues with the following
		' statement, so one failed assignment does not stop the rest.
		On Error GoTo Bye
		' An avIndex of 0 means this instance has no slot yet. It takes the next value of
		' o_MaxIndex; for example, if IncMaxIndex makes it 3, the instance uses slot 3 from then
		' on because avIndex is no longer 0.
		If avIndex = 0 Then
			IncMaxIndex()
			avIndex = o_MaxIndex
		End If
		o_index = avIndex
		' InitClasses runs only while the slot is still empty, which is normally the first call
		' for this instance.
		If oCyrazo(avIndex) Is Nothing Then
			InitClasses()
		End If

		oCyrazo(avIndex) = oCyrazoC
		oMath(avIndex) = oMathC
		oMouse(avIndex) = oMouseC
		oHandle(avIndex) = oHandleC
		oProp(avIndex) = oPropC
		oDim(avIndex) = oDimC
		oDirect(avIndex) = oDirectC
		oMemBLK(avIndex) = oMemBLKC
		oMemCoordinate(avIndex) = oMemCoordinateC
		oMemWMF(avIndex) = oMemWMFC
		oMemBMP(avIndex) = oMemBMPC
		oMemAnimation(avIndex) = oMemAnimationC
		oModCyrazo(avIndex) = oModCyrazoC
		oModLb1(avIndex) = oModLb1C
		oModSxd(avIndex) = oModSxdC
		oModEvents(avIndex) = oModEventsC
		oModSxd1(avIndex) = oModSxd1C
		oModSxd2(avIndex) = oModSxd2C
		oModSxd3(avIndex) = oModSxd3C
		oXmem(avIndex) = oXmemC
		oBmpScreen(avIndex) = oBmpScreenC
		oMarkRegion(avIndex) = oMarkRegionC
		oAvControls(avIndex) = oAvControlsC
		oScreenGraph(avIndex) = oScreenGraphC
		oPrinterGraph(avIndex) = oPrinterGraphC
		' The device context and window handle are copied again on every call, so oCyrazoC always
		' has the current values.
		oCyrazoC.hDC = m_hDC
		oCyrazoC.hwnd = m_hWnd
		' With no Shape1, the method returns before Shape1hWnd is set; a disposed Shape1 leaves
		' the old value in place.
		If Shape1 Is Nothing Then
			Exit Sub
		Else
			If Not Shape1.IsDisposed Then
				oCyrazoC.Shape1hWnd = CInt(Shape1.Handle)
			End If
		End If

		Exit Sub
Bye:
		MsgBox(Err.Description, MsgBoxStyle.Critical, "SetIndex")
		Resume Next
	End Sub

	' ===================================================================================
	' Method:  cCyrazo_DoubleClick
	' ==> Handles DoubleClick event to raise the double click events.
	' ===================================================================================
	Private Sub cCyrazo_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick

		Dim i_Handle As Integer
		Dim iKey As Integer
		Dim eType As CyrazoControlType
		Dim LibTypes As Integer
		Dim ParentHandle As Integer
		Dim Index As Integer
		Dim sName As String
		Dim sTag As String
		Dim Status As CyrazoControlStatus
		Dim HandleCnt As Integer
		Dim Touchable As Boolean
		Dim MouseScrollable As Boolean
		Dim NoEventable As Boolean

		SetIndex()
		' A double click clears the tap flag that MouseDown sets for touch input.
		fTap = False
		' Nothing is raised while a drag is in progress, so ending a drag does not also count as a
		' double click.
		If Not HasDrag Then

			' Returns 0 when no embedded control was hit; otherwise it fills eType, LibTypes,
			' Index, sName and sTag by reference.
			i_Handle = oAvControlsC.ParentHandleControlClick(eType, LibTypes, Index, sName, sTag)

			If i_Handle = 0 Then

				' Open list overlays are closed before the host receives the plain DblClick.
				oAvControlsC.CloseAllListControls()

				RaiseEvent DblClick(Me, Nothing)

			Else

				'Raise the control click DblClick
				HandleCnt = oAvControlsC.ControlCntByHandle(i_Handle, LibTypes)

				' The control's behavior flags decide whether the control-level double click is
				' raised.
				oAvControlsC.GetControlBehavior(HandleCnt, Touchable, MouseScrollable, NoEventable)

				If NoEventable Then
					' bControlEventOn is true only while a control event is being raised, so code
					' run from the handler can tell that it is inside one.
					bControlEventOn = True
					RaiseEvent CyrazoControlDblClick(eType, i_Handle, LibTypes, Index, sName, sTag, Status)
					bControlEventOn = False
				End If

			End If

		End If
		SetMousePointer()
	End Sub

	Private Sub cCyrazo_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Integer division by &H10000 drops the key code and moves the modifier bits down: Shift
		' gives 1, Control 2 and Alt 4, so Ctrl+Shift gives 3.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		SetIndex()
		RaiseEvent OnKeyDown(Me, New KeyDownEventArgs(KeyCode, Shift))
		SetMousePointer()
	End Sub

	Private Sub cCyrazo_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		SetIndex()
		Dim e As New KeyPressEventArgs(KeyAscii)
		RaiseEvent OnKeyPress(Me, e)
		' The host can change KeyAscii through the event args; the result replaces the typed
		' character.
		KeyAscii = e.KeyAscii
		SetMousePointer()
		eventArgs.KeyChar = Chr(KeyAscii)
		' A KeyAscii of 0 marks the key as handled, so the character is suppressed.
		If KeyAscii = 0 Then eventArgs.Handled = True
	End Sub

	Private Sub cCyrazo_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		SetIndex()
		RaiseEvent OnKeyUp(Me, New KeyUpEventArgs(KeyCode, Shift))
		SetMousePointer()
	End Sub

	Private Sub ShowCyrazoControl(ByRef lControl As Integer, ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String)
		' Any failing step is skipped and the next one runs, so a partly configured overlay can
		' still be shown.
		On Error Resume Next
		Dim X As Integer
		Dim Y As Integer
		Dim Xwidth As Integer
		Dim Yheight As Integer
		Dim FormHandle As Integer
		Dim ScreenWdx As Integer
		Dim ScreenHgt As Integer
		Dim sText As String
		Dim oVBFont As Font
		Dim sFaceName As String
		Dim CharWidth As Single
		Dim Multilines As Integer
		Dim BorderColor As Integer
		Dim BackColor As Integer
		Dim ForeColor As Integer
		Dim BorderStyle As Integer
		Dim Status As CyrazoControlStatus
		Dim Touchable As Boolean
		Dim MouseScrollable As Boolean
		Dim NoEventable As Boolean
		Dim sToolTip As String
		Dim iDecimals As Short
		Dim iDDHeight As Integer
		Dim iFontSize As Integer
		Dim bBold As Boolean
		Dim bItalic As Boolean
		Dim bUnderline As Boolean
		Dim bStrikeOut As Boolean
		Dim iCharSet As Integer
		Dim FontHeight As Integer
		Dim Visible As Boolean
		Dim ComboLines As Short

		' No overlay is shown while an action is running or while something is selected.
		If ActionInProgress Or isSelected Then Exit Sub

		' An overlay that is already open is validated and closed first, so only one control is
		' edited at a time.
		If oAvControlsC.CurrentCyrazoControlParentHandle <> 0 Then
			HideCyrazoControl()
		End If

		' Only TextBox and ComboBox get an overlay; the listed types are drawn by the library and
		' need none.
		If eType = CyrazoControlType.Button Or eType = CyrazoControlType.CheckBox Or eType = CyrazoControlType.CheckOption Or eType = CyrazoControlType.PictureBox Or eType = CyrazoControlType.Label Then Exit Sub

		'Show the current control
		'Get control size and fonts if any
		If oAvControlsC.GetControlSize(lControl, X, Y, Xwidth, Yheight, Multilines) Then

			oAvControlsC.GetControlFont(lControl, sFaceName, CharWidth, bBold, bItalic, bUnderline, bStrikeOut, iCharSet)
			oAvControlsC.GetControlColors(lControl, BackColor, BorderColor, BorderStyle, ForeColor, FormHandle)
			oAvControlsC.GetControlBehavior(lControl, Touchable, MouseScrollable, NoEventable)

			sToolTip = RTrim(oAvControlsC.ControlToolTip(lControl))

			iDecimals = oAvControlsC.ControlDecimals(lControl)

			iDDHeight = oAvControlsC.ControlDropDownHeight(lControl)
			' The tooltip and behavior events are raised with bControlEventOn set. The tooltip
			' that results is then stored back on the control.
			bControlEventOn = True
			RaiseEvent CyrazoControlTooltip(eType, ParentHandle, Index, sName, sTag, Status, sToolTip)
			oModEventsC_CyrazoControlBehavior(eType, ParentHandle, Index, sName, sTag, Status, Touchable, NoEventable, MouseScrollable)
			bControlEventOn = False
			oAvControlsC.SetControlToolTip(lControl, sToolTip)

			If eType = CyrazoControlType.TextBox Then 'Textbox control

				sText = oAvControlsC.GetControlText(lControl)
				' The host sees the stored text and may format it, for example using iDecimals,
				' before it is saved and shown.
				oModEventsC.RaiseEventCyrazoControlText(eType, ParentHandle, Index, sName, sTag, Status, iDecimals, sText)
				oAvControlsC.SetControlText(lControl, sText)

				' More than one line uses the bordered multiline box; otherwise the borderless
				' single-line box is used, and the other box is hidden.
				If Multilines > 1 Then 'show Multiline Texbox

					'position
					CyrazoTextBoxMultiline.ReadOnly = MouseScrollable
					CyrazoTextBoxMultiline.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
					CyrazoTextBoxMultiline.Text = sText
					CyrazoTextBoxMultiline.BackColor = System.Drawing.ColorTranslator.FromOle(BackColor)
					CyrazoTextBoxMultiline.ForeColor = System.Drawing.ColorTranslator.FromOle(ForeColor)
					CyrazoToolTipTextBoxMultiline.SetToolTip(CyrazoTextBoxMultiline, sToolTip)

					' Font size is the inner height shared across the lines. With Yheight 24,
					' CharWidth 1, Multilines 2 and PointsPerPixel 0.75, this gives 20 × 0.75 / 2
					' = 7.5 points. Only negative heights are clamped to 1.
					FontHeight = Yheight - 4
					If FontHeight < 0 Then FontHeight = 1

					CyrazoTextBoxMultiline.Font = GetFont(sFaceName, CharWidth * FontHeight * PointsPerPixel / Multilines, bBold, bItalic, bUnderline, bStrikeOut, CByte(iCharSet))

					' The box is inset one pixel on each side; a control at (10,20) that is 100×24
					' gets a box at (11,21) that is 98×22.
					CyrazoTextBoxMultiline.SetBounds(X + 1, Y + 1, Xwidth - 2, Yheight - 2)

					' All text starts selected, so typing replaces it.
					CyrazoTextBoxMultiline.SelectionStart = 0
					CyrazoTextBoxMultiline.SelectionLength = Len(sText)
					CyrazoTextBoxMultiline.Visible = Touchable
					CyrazoTextBoxSimple.Visible = False
				Else 'show Texbox Simple
					CyrazoTextBoxSimple.ReadOnly = MouseScrollable
					CyrazoTextBoxSimple.BorderStyle = System.Windows.Forms.BorderStyle.None
					CyrazoTextBoxSimple.Text = sText
					CyrazoTextBoxSimple.BackColor = System.Drawing.ColorTranslator.FromOle(BackColor)
					CyrazoTextBoxSimple.ForeColor = System.Drawing.ColorTranslator.FromOle(ForeColor)
					CyrazoToolTipTextBoxMultiline.SetToolTip(CyrazoTextBoxSimple, sToolTip)
					FontHeight = Yheight - 4
					If FontHeight < 0 Then FontHeight = 1
					CyrazoTextBoxSimple.Font = GetFont(sFaceName, CharWidth * FontHeight * PointsPerPixel / Multilines, bBold, bItalic, bUnderline, bStrikeOut, CByte(iCharSet))
					CyrazoTextBoxSimple.SetBounds(X + 1, Y + 1, Xwidth - 2, Yheight - 2)
					CyrazoTextBoxSimple.SelectionStart = 0
					CyrazoTextBoxSimple.SelectionLength = Len(sText)
					CyrazoTextBoxSimple.Visible = Touchable
					CyrazoTextBoxMultiline.Visible = False
				End If

				' The click is raised only when the overlay is actually shown.
				If Touchable Then
					RaiseEvent CyrazoControlClick(eType, ParentHandle, Index, 0, sName, sTag, Status)
				End If

				' The Current* values record which control the overlay belongs to.
				' HideCyrazoControl and InitCyrazoControls read them to write the text back
				' and raise LostFocus.
				oAvControlsC.CurrentCyrazoMultilines = Multilines
				oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.TextBox
				oAvControlsC.CurrentCyrazoControlParentHandle = ParentHandle
				oAvControlsC.CurrentCyrazoControlIndex = Index
				oAvControlsC.CurrentCyrazoControlName = sName
				oAvControlsC.CurrentCyrazoControlTag = sTag
				oAvControlsC.CurrentCyrazoControlStatus = Status
				If Multilines > 1 Then
					CyrazoTextBoxMultiline.Focus()
				Else
					CyrazoTextBoxSimple.Focus()
				End If

			ElseIf eType = CyrazoControlType.ComboBox Then 'ComboBox control

				' A scroll-only combo is forced disabled, because Enabled follows NoEventable.
				If MouseScrollable Then NoEventable = False
				CyrazoComboBox.Enabled = NoEventable
				' A drop-down height of zero or less keeps the combo's current setting.
				If iDDHeight > 0 Then CyrazoComboBox.DropDownHeight = iDDHeight

				oAvControlsC.GetComboData(lControl, Visible, ComboLines)
				sText = oAvControlsC.GetControlText(lControl)
				oModEventsC.RaiseEventCyrazoControlText(eType, ParentHandle, Index, sName, sTag, Status, iDecimals, sText)

				Dim DropDownList() As String
				' The host supplies the list entries through this event.
				oModEventsC.RaiseEventCyrazoControlList(eType, ParentHandle, Index, sName, sTag, Status, DropDownList)

				CyrazoComboBox.Items.Clear()
				Dim iLast As Integer = UboundStrX(DropDownList)
				Dim iItem As Integer
				' Entries are read from index 1, so element 0 of the list is never added.
				For iItem = 1 To iLast
					CyrazoComboBox.Items.Add(DropDownList(iItem))
				Next iItem

				CyrazoComboBox.Text = sText
				CyrazoComboBox.BackColor = System.Drawing.ColorTranslator.FromOle(BackColor)
				CyrazoComboBox.ForeColor = System.Drawing.ColorTranslator.FromOle(ForeColor)
				CyrazoToolTipComboBox.SetToolTip(CyrazoComboBox, sToolTip)

				' The combo font is 65% of the control height, scaled by CharWidth and not by
				' PointsPerPixel; for example, Yheight 20 gives 13. Its height is not set, because
				' the combo's height follows its font.
				FontHeight = CInt(0.65 * Yheight)
				If FontHeight < 0 Then FontHeight = 1
				CyrazoComboBox.Font = GetFont(sFaceName, CharWidth * FontHeight, bBold, bItalic, bUnderline, bStrikeOut, CByte(iCharSet))
				CyrazoComboBox.Left = X
				CyrazoComboBox.Top = Y
				CyrazoComboBox.Width = Xwidth
				CyrazoComboBox.Visible = Touchable
				' CurrentCyrazoMultilines is not set here; it keeps the value 1 that
				' InitCyrazoControls left.
				oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.ComboBox
				oAvControlsC.CurrentCyrazoControlParentHandle = ParentHandle
				oAvControlsC.CurrentCyrazoControlIndex = Index
				oAvControlsC.CurrentCyrazoControlName = sName
				oAvControlsC.CurrentCyrazoControlTag = sTag
				oAvControlsC.CurrentCyrazoControlStatus = Status
				CyrazoComboBox.Focus()

			End If
		End If

		Exit Sub
	End Sub

	Private Sub HideCyrazoControl()
		On Error Resume Next
		Dim sAsText As String
		Dim sText As String
		Dim AsLib As Integer
		Dim [lib] As Integer
		Dim iDecimals As Short
		Dim Status As CyrazoControlStatus

		' With no control recorded (type 0), the method only resets the overlays.
		If oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.TextBox Then

			If oAvControlsC.CurrentCyrazoControlParentHandle <> 0 Then
				' Finds the library entry for the recorded control, so its stored text and
				' decimals can be compared with the edit.
				[lib] = oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)
				' sAsText is the stored text from before editing, kept for comparison after
				' validation.
				sAsText = oAvControlsC.GetControlText([lib])
				iDecimals = oAvControlsC.ControlDecimals([lib])

				If oAvControlsC.CurrentCyrazoMultilines > 1 Then
					sText = CyrazoTextBoxMultiline.Text
					bControlEventOn = True
					' Validate is raised before the comparison, so the host can change or format
					' sText before it is stored.
					RaiseEvent CyrazoControlValidate(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, iDecimals, sText)
					bControlEventOn = False
				Else
					sText = CyrazoTextBoxSimple.Text
					bControlEventOn = True
					RaiseEvent CyrazoControlValidate(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, iDecimals, sText)
					bControlEventOn = False
				End If

				' Redrawing happens only when the text changed. The zoom bitmap is cleared before
				' the text is refreshed, and the zoom files are erased and rebuilt afterwards, so
				' no old zoom image shows the old text.
				If sText <> sAsText Then
					oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
					oAvControlsC.RefreshText(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, sText)
					EraseZoomFiles()
					RegenControlsZoomBitmap()
				End If

			End If

		ElseIf oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.ComboBox Then

			If oAvControlsC.CurrentCyrazoControlParentHandle <> 0 Then
				[lib] = oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)
				sAsText = oAvControlsC.GetControlText([lib])
				iDecimals = oAvControlsC.ControlDecimals([lib])
				sText = CyrazoComboBox.Text
				bControlEventOn = True
				RaiseEvent CyrazoControlValidate(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, iDecimals, sText)
				bControlEventOn = False

				If sText <> sAsText Then
					oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
					oAvControlsC.RefreshText(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, sText)
					EraseZoomFiles()
					RegenControlsZoomBitmap()
				End If

			End If

		End If

		' Always runs last, whether or not anything was written back, so the overlays are hidden
		' and LostFocus is raised.
		InitCyrazoControls()
		Exit Sub
	End Sub

	Private Sub InitCyrazoControls()
		On Error Resume Next
		' Each overlay is hidden and, if it holds focus, focus returns to the user control before
		' the overlay is moved away.
		CyrazoTextBoxMultiline.Visible = False
		If CyrazoTextBoxMultiline.Focused Then
			Me.Focus()
		End If
		CyrazoTextBoxMultiline.SelectionStart = 0
		CyrazoTextBoxMultiline.SelectionLength = 0
		' Parking the box off-screen at 1×1 keeps it from catching clicks while hidden.
		CyrazoTextBoxMultiline.SetBounds(-100, -100, 1, 1)

		CyrazoTextBoxSimple.Visible = False
		If CyrazoTextBoxSimple.Focused Then
			Me.Focus()
		End If
		CyrazoTextBoxSimple.SelectionStart = 0
		CyrazoTextBoxSimple.SelectionLength = 0
		CyrazoTextBoxSimple.SetBounds(-100, -100, 1, 1)

		CyrazoTextBoxMultiline.ReadOnly = False

		CyrazoComboBox.Visible = False

		If CyrazoComboBox.Focused Then
			Me.Focus()
		End If
		' The combo keeps its font attributes but drops to size 1, so its font-driven height can
		' shrink to the 1×1 parked size.
		CyrazoComboBox.Font = GetFont(CyrazoComboBox.Font.Name, 1, CyrazoComboBox.Font.Bold, CyrazoComboBox.Font.Italic, CyrazoComboBox.Font.Underline, CyrazoComboBox.Font.Strikeout, CyrazoComboBox.Font.GdiCharSet)
		CyrazoComboBox.Left = -100
		CyrazoComboBox.Top = -100
		CyrazoComboBox.Width = 1
		CyrazoComboBox.Height = 1
		' Re-enables the combo, which ShowCyrazoControl may have disabled.
		CyrazoComboBox.Enabled = True

		' LostFocus must be raised before the record is cleared below, because it reports the
		' recorded values.
		If oAvControlsC.CurrentCyrazoControlParentHandle <> 0 Then
			RaiseEvent CyrazoControlLostFocus(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
		End If

		' These resets mark that no overlay is open; ShowCyrazoControl and HideCyrazoControl test
		' the parent handle against 0.
		oAvControlsC.CurrentCyrazoControlType = 0
		' 1 is the neutral value: the next text overlay counts as single-line until
		' ShowCyrazoControl sets it.
		oAvControlsC.CurrentCyrazoMultilines = 1
		oAvControlsC.CurrentCyrazoControlName = vbNullString
		oAvControlsC.CurrentCyrazoControlTag = vbNullString
		oAvControlsC.CurrentCyrazoControlParentHandle = 0
		oAvControlsC.CurrentCyrazoControlIndex = 0
		Exit Sub
	End Sub

	Private Sub cCyrazo_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		Dim [lib] As Integer

		Dim eType As CyrazoControlType
		Dim LibTypes As Integer
		Dim ParentHandle As Integer
		Dim Index As Integer
		Dim sName As String
		Dim sTag As String
		Dim Status As CyrazoControlStatus
		Dim Touchable As Boolean
		Dim MouseScrollable As Boolean
		Dim NoEventable As Boolean
		' Dividing by &H100000 maps the button flags to 1 for left, 2 for right and 4 for middle.
		Dim Button As Short = CShort(eventArgs.Button \ &H100000)
		Dim Shift As Short = CShort(Control.ModifierKeys \ &H10000)
		Dim x As Single = CSng(eventArgs.X)
		Dim y As Single = CSng(eventArgs.Y)
		SetIndex()

		' With touch input on, fTap records whether the left button is down, for detecting a
		' double tap.
		If oPropC.TouchScreenOn And oMouseC.MaxTouches > 0 Then 'Process the double Tap
			oMouseC.Parent = hwnd
			fTap = oMouseC.ButtonDownLeft
		End If

		' A positive result identifies the embedded control under the pointer; 0 or less means the
		' plain surface was hit.
		[lib] = oCyrazoC.MouseInControl()
		If [lib] > 0 Then
			oAvControlsC.GetControl([lib], eType, ParentHandle, Index, sName, sTag, Status)
			' Buttons are repainted on both press and release.
			If eType = CyrazoControlType.Button Then
				oAvControlsC.RepaintControl([lib])
			End If
			ShowCyrazoControl([lib], eType, ParentHandle, Index, sName, sTag)
			bControlEventOn = True
			RaiseEvent CyrazoControlMouseDown(eType, ParentHandle, Index, sName, sTag, Status, Button, Shift, x, y)
			bControlEventOn = False
		Else
			' Clicking the surface commits and closes any open overlay before the host receives
			' OnMouseDown.
			HideCyrazoControl()
			Dim e As New MouseDownEventArgs(Button, Shift, x, y)
			RaiseEvent OnMouseDown(Me, e)
			' The host may change the button, shift state or position through the event args; the
			' code below uses the changed values.
			Button = e.Button
			Shift = e.Shift
			x = e.x
			y = e.y
		End If

		If fStart Then
			' The left-button position is recorded once per press. MouseUp clears EventMouseDown
			' and MouseDown clears EventMouseUp, so each flag marks the latest edge.
			If Button = 1 And Not oModCyrazoC.EventMouseDown Then
				oModCyrazoC.CtrlMouseX = CInt(x)
				oModCyrazoC.CtrlMouseY = CInt(y)
				oModCyrazoC.EventMouseDown = True
			End If
			oModCyrazoC.EventMouseUp = False

			' While time events are paused, drag handling, Action and SetMousePointer are all
			' skipped.
			If fPauseTimeEvents Then GoTo Bye

			If Not oDimC.StopMouseOn Then
				' Action runs only when DragStart did not begin a drag.
				If Button = 1 Then DragStart(x, y)
				If Not fDragStart Then
					Action(False)
					If PauseCyrazoTimer Then
						SetEvents()
					End If
				End If
			End If
		End If
		SetMousePointer()
Bye:
	End Sub

	Private Sub cCyrazo_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
		Dim [lib] As Integer

		Dim eType As CyrazoControlType
		Dim LibTypes As Integer
		Dim ParentHandle As Integer
		Dim Index As Integer
		Dim sName As String
		Dim sTag As String
		Dim Status As CyrazoControlStatus
		Dim Touchable As Boolean
		Dim MouseScrollable As Boolean
		Dim NoEventable As Boolean
		'Raise event OnMouseUp
		Dim Button As Short = CShort(eventArgs.Button \ &H100000)
		Dim Shift As Short = CShort(Control.ModifierKeys \ &H10000)
		Dim x As Single = CSng(eventArgs.X)
		Dim y As Single = CSng(eventArgs.Y)
		SetIndex()

		[lib] = oCyrazoC.MouseInControl()

		If [lib] > 0 Then
			oAvControlsC.GetControl([lib], eType, ParentHandle, Index, sName, sTag, Status)
			If eType = CyrazoControlType.Button Then
				oAvControlsC.RepaintControl([lib])
			End If
			ShowCyrazoControl([lib], eType, ParentHandle, Index, sName, sTag)
			bControlEventOn = True
			' The control MouseUp event is held back during a drag, but bControlEventOn is still
			' set and cleared.
			If Not HasDrag Then
				RaiseEvent CyrazoControlMouseUp(eType, ParentHandle, Index, sName, sTag, Status, Button, Shift, x, y)
			End If
			bControlEventOn = False
		Else
			HideCyrazoControl()
			If Not HasDrag Then
				Dim e As New MouseUpEventArgs(Button, Shift, x, y)
				RaiseEvent OnMouseUp(Me, e)
				Button = e.Button
				Shift = e.Shift
				x = e.x
				y = e.y
			End If
		End If

		If fStart Then
			If Button = 1 And Not oModCyrazoC.EventMouseUp Then
				oModCyrazoC.CtrlMouseX = CInt(x)
				oModCyrazoC.CtrlMouseY = CInt(y)
				oModCyrazoC.EventMouseUp = True
			End If
			oModCyrazoC.EventMouseDown = False

			If fPauseTimeEvents Then GoTo Bye

			If Button = 1 Then
				' PauseClick is set before DragEnd when a drag took place, so that release does
				' not count as a click.
				If HasDrag Then oDimC.PauseClick = True
				DragEnd(x, y)
			End If

			' Unlike MouseDown, Action runs on every release that is not paused, including one
			' that ends a drag.
			If Not oDimC.StopMouseOn Then
				Action(False)
				If PauseCyrazoTimer Then
					SetEvents()
				End If
			End If
		End If
		SetMousePointer()
Bye:
	End Sub
End Class

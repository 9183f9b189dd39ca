' A user control that shows and edits one point's X, Y and Z coordinates plus a key string, and
' reports each committed edit through the SetBlock event. SetProps loads the values with events
' paused. Each text box commits when it loses focus or gets Enter, and then pSetAttributes raises
' SetBlock carrying the handle given to SetHandle. The pick button sends a point-selection request
' to the cCyrazo object supplied by SetProps, and that object's SelectedPoints reply writes back X
' and Y. Initialize supplies the panel that the resize and cursor handlers use, and SetProps must
' run before the pick button is used.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class BlockProperties
	Inherits System.Windows.Forms.UserControl
	
	
	''' <summary>
	''' Raised only from pSetAttributes, carrying the handle, the three coordinates and the key as
	''' they stand at that moment.
	''' </summary>
	Public Event SetBlock(ByVal Sender As Object, ByVal e As SetBlockEventArgs)
	
	''' <summary>
	''' Current coordinates. SetProps rounds them to six decimals, while edits typed into the boxes
	''' replace them without rounding.
	''' </summary>
	Private m_x As Single
	Private m_y As Single
	Private m_z As Single
	''' <summary>
	''' Not read here except to be copied into every SetBlock event.
	''' </summary>
	Private m_lHandle As Integer
	''' <summary>
	''' True only while SetProps fills the text boxes, so that the Leave handlers, which check it,
	''' do not treat loading as a user edit.
	''' </summary>
	Private m_bPauseEvents As Boolean
	Private m_sKey As String
	
	''' <summary>
	''' Tags the selection request so the SelectedPoints handler can ignore replies to requests made
	''' by other code.
	''' </summary>
	Const C_sSelectID As String = "Select Point"
	
	Public ReadOnly Property MaxHeight() As Short
		Get
			' Converts 3045 twips to pixels; at 15 twips per pixel this gives 203.
			MaxHeight = 3045 / VB6.TwipsPerPixelY()
		End Get
	End Property
	
	''' <summary>
	''' Sets the fonts, stores the panel, then replaces each caption with the translator's text for
	''' that control's Tag. An empty translation leaves the designer caption in place.
	''' </summary>
	Public Sub Initialize(ByRef oPic As Panel)
		pChangeControlsFont()
		' Assigning the WithEvents field hooks the panel's Resize event to m_oPic_Resize.
		m_oPic = oPic
		
		Dim sVal As String
		sVal = g_oTranslator.GetText(Frame1.Tag)
		If Len(sVal) <> 0 Then
			Frame1.Text = sVal
		End If
		
		
		sVal = g_oTranslator.GetText(Frame2.Tag)
		If Len(sVal) <> 0 Then
			Frame2.Text = sVal
		End If
		
		
		sVal = g_oTranslator.GetText(CStr(lblKey.Tag))
		If Len(sVal) <> 0 Then
			lblKey.Text = sVal
		End If
		
		sVal = g_oTranslator.GetText(CStr(cmdPickPoint.Tag))
		If Len(sVal) <> 0 Then
			cmdPickPoint.Text = sVal
		End If
		
	End Sub
	
	Public Sub SetHandle(ByRef lHandle As Integer)
		m_lHandle = lHandle
	End Sub
	
	''' <summary>
	''' Loads a new point without raising SetBlock. It also stores the cCyrazo object whose
	''' SelectedPoints event this control then handles.
	''' </summary>
	Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sKey As String)
		m_bPauseEvents = True
		
		m_oCyrazo = oCyrazo
		
		' Rounds to six decimals before display; for example, 1.23456789 is stored as about
		' 1.234568.
		m_x = System.Math.Round(x, 6)
		m_y = System.Math.Round(y, 6)
		m_z = System.Math.Round(z, 6)
		
		m_sKey = sKey
		
		txtX.Text = CStr(m_x)
		txtY.Text = CStr(m_y)
		txtZ.Text = CStr(m_z)
		txtKey.Text = m_sKey
		
		m_bPauseEvents = False
	End Sub
	
	
	''' <summary>
	''' Like the other MouseMove handlers, it resets the panel's cursor to the default arrow
	''' whenever the pointer is over this control. The Button, Shift, X and Y locals play no part in
	''' that.
	''' </summary>
	Private Sub cmdPickPoint_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
		
	End Sub
	
	
	Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub cmdPickPoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint.Click

		' Arrays sized 0 to 1 hold the current X and Y at index 1. The Z array stays all zero.
		Dim xarray(), yarray(), zarray() As Single
		Dim i As Integer
		
		' Point count passed to SelectPoints; the reply handler likewise accepts only a point
		' number of 2.
		i = 2
		ReDim xarray(1)
		ReDim yarray(1)
		ReDim zarray(1)
		xarray(1) = m_x
		yarray(1) = m_y
		
		m_oCyrazo.SelectPoints(C_sSelectID, i, xarray, yarray, zarray)
	End Sub
	
	Private WithEvents m_oCyrazo As Cyrazo.cCyrazo
	
	Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
		' Acts only on replies carrying this control's select ID and a point number of 2. It then
		' takes index 2 as the new X and Y, leaving Z and the key unchanged.
		If e.SelectID = C_sSelectID Then
			If e.lPointNumber = 2 Then
				
				m_x = e.x1(2)
				m_y = e.y1(2)
				txtX.Text = CStr(m_x)
				txtY.Text = CStr(m_y)
				
				' Cleared before raising the event so later Leave handlers are not left blocked.
				m_bPauseEvents = False
				
				Call pSetAttributes()
			End If
		End If
	End Sub
	
	Private WithEvents m_oPic As System.Windows.Forms.Panel
	''' <summary>
	''' Keeps this control 15 pixels narrower than the panel. Errors while setting Width are
	''' ignored.
	''' </summary>
	Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
		On Error Resume Next

		If Not m_oPic Is Nothing Then
			Width = m_oPic.Width - 15
		End If

	End Sub
	
	''' <summary>
	''' Enter commits the key the same way leaving the box does.
	''' </summary>
	Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Enter Then
			Call txtKey_Leave(txtKey, New System.EventArgs())
		End If
	End Sub
	
	Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
		' Raises SetBlock only when the text differs from the stored key, so leaving without a
		' change does nothing.
		If Not m_bPauseEvents Then
			If txtKey.Text <> m_sKey Then
				
				m_sKey = txtKey.Text
				
				Call pSetAttributes()
				
			End If
			
		End If
		
	End Sub
	
	Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtX_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Enter Then
			Call txtX_Leave(txtX, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Commas are read as decimal points, so "1,5" becomes "1.5" and Val yields 1.5. Text that is
	''' still not numeric, such as "abc", restores the last value and raises nothing.
	''' </summary>
	Private Sub txtX_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX.Leave
		If Not m_bPauseEvents Then
			Dim i_val As Single
			
			Dim sVal As String
			sVal = Replace(txtX.Text, ",", ".")
			If Not IsNumeric(sVal) Then
				txtX.Text = CStr(m_x)
				Exit Sub
			End If
			
			i_val = Val(Replace(txtX.Text, ",", "."))
			
			' An unchanged value raises no event, which avoids repeat SetBlock events when focus
			' simply passes through.
			If i_val <> m_x Then
				
				m_x = i_val
				
				Call pSetAttributes()
				
			End If
			
		End If
		
	End Sub
	
	Private Sub txtX_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtY_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Enter Then
			Call txtY_Leave(txtY, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same rules as txtX_Leave, applied to Y.
	''' </summary>
	Private Sub txtY_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY.Leave
		If Not m_bPauseEvents Then
			Dim i_val As Single
			
			Dim sVal As String
			sVal = Replace(txtY.Text, ",", ".")
			If Not IsNumeric(sVal) Then
				txtY.Text = CStr(m_y)
				Exit Sub
			End If
			
			i_val = Val(Replace(txtY.Text, ",", "."))
			
			If i_val <> m_y Then
				
				m_y = i_val
				
				Call pSetAttributes()
				
			End If
			
		End If
	End Sub
	
	Private Sub txtY_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtZ_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Enter Then
			Call txtZ_Leave(txtZ, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same rules as txtX_Leave, applied to Z.
	''' </summary>
	Private Sub txtZ_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ.Leave
		If Not m_bPauseEvents Then
			Dim i_val As Single
			
			Dim sVal As String
			sVal = Replace(txtZ.Text, ",", ".")
			If Not IsNumeric(sVal) Then
				txtZ.Text = CStr(m_z)
				Exit Sub
			End If
			
			i_val = Val(Replace(txtZ.Text, ",", "."))
			
			If i_val <> m_z Then
				
				m_z = i_val
				
				Call pSetAttributes()
				
			End If
			
		End If
	End Sub
	
	Private Sub txtZ_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim Y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Stretches both frames so their right margin matches their left. For example, with a width of
	''' 300 and Left 8, each frame becomes 284 wide. The guard skips this when the control is too
	''' narrow.
	''' </summary>
	Private Sub BlockProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		On Error Resume Next

		If Me.Width - 2 * Frame1.Left > 0 Then
			Frame1.Width = Me.Width - 2 * Frame1.Left
		End If
		
		If Me.Width - 2 * Frame2.Left > 0 Then
			Frame2.Width = Me.Width - 2 * Frame2.Left
		End If
		
	End Sub
	
	''' <summary>
	''' Drops the references to the cCyrazo object and the panel, which also detaches their
	''' WithEvents handlers.
	''' </summary>
	Private Sub UserControl_Terminate()
		
		m_oCyrazo = Nothing
		m_oPic = Nothing
		
	End Sub
	
	
	''' <summary>
	''' Public fields hold a copy of the handle, coordinates and key taken when the event is raised.
	''' </summary>
	<System.Runtime.InteropServices.ProgId("SetBlockEventArgs_NET.SetBlockEventArgs")> _
	Public NotInheritable Class SetBlockEventArgs
		Inherits EventArgs
		Public lHandle As Integer
		Public X As Single
		Public y As Single
		Public z As Single
		Public sKey As String
		Sub New(ByRef lHandle As Integer, ByRef X As Single, ByRef y As Single, ByRef z As Single, ByRef sKey As String)
			Me.lHandle = lHandle
			Me.X = X
			Me.y = y
			Me.z = z
			Me.sKey = sKey
		End Sub
	End Class
	
	''' <summary>
	''' Single point through which every edit path raises SetBlock. It is skipped while
	''' fProgramIsTerminating is set.
	''' </summary>
	Private Sub pSetAttributes()
		
		If Not fProgramIsTerminating Then
			RaiseEvent SetBlock(Me, New SetBlockEventArgs(m_lHandle, m_x, m_y, m_z, m_sKey))
		End If
		
	End Sub
	
	''' <summary>
	''' Applies the font name and charset from GetFontName and GetFontCharset to each control
	''' directly in Me.Controls. Errors on any one control are skipped so the loop continues.
	''' </summary>
	Private Sub pChangeControlsFont()
		
		On Error Resume Next

		Dim oCtl As System.Windows.Forms.Control
		For Each oCtl In Me.Controls
			oCtl.Font = VB6.FontChangeName(oCtl.Font, GetFontName())
			oCtl.Font = VB6.FontChangeGdiCharSet(oCtl.Font, GetFontCharset())
		Next 
		
	End Sub
	
	
	
	''' <summary>
	''' Reruns the panel-based width rule whenever visibility changes, so the control matches the
	''' panel when shown.
	''' </summary>
	Private Sub BlockProperties_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		Call m_oPic_Resize(sender, e)
	End Sub
End Class

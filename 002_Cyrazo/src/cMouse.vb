''' <summary>
''' Wraps user32 pointer and key calls. Coordinates are screen pixels unless a member converts them
''' against Parent.
''' </summary>
<System.Runtime.InteropServices.ProgId("cMouse_NET.cMouse")> Public Class cMouse
	Private Structure RECT_TYPE
		
		Dim Left As Integer
		
		Dim Top As Integer
		
		Dim Right As Integer
		
		Dim Bottom As Integer
	End Structure
	Private Structure POINTAPI
		
		Dim X As Integer
		
		Dim Y As Integer
	End Structure
	
	''' <summary>
	''' A stored zero counts as unset, so reading falls back to o_index and keeps that value from
	''' then on.
	''' </summary>
	Public Property avIndex() As Integer
		Get
			If m_Index = 0 Then
				m_Index = o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal Value As Integer)
			m_Index = Value
		End Set
	End Property
	''' <summary>
	''' Window handle that ClientX, ClientY and mouseput measure against. It stays zero until set.
	''' </summary>
	Public Property Parent() As Integer
		Get
			Parent = m_hWnd
		End Get
		Set(ByVal Value As Integer)
			m_hWnd = Value
		End Set
	End Property
	Public Property CurrentX() As Integer
		Get
			Dim lpPoint As POINTAPI
			GetCursorPos(lpPoint)
			CurrentX = lpPoint.X
		End Get
		Set(ByVal Value As Integer)
			' Reads the current position first so only X moves and Y stays where it is.
			Dim lpPoint As POINTAPI
			GetCursorPos(lpPoint)
			lpPoint.X = Value
			SetCursorPos(lpPoint.X, lpPoint.Y)
		End Set
	End Property
	Public Property CurrentY() As Integer
		Get
			Dim lpPoint As POINTAPI
			GetCursorPos(lpPoint)
			CurrentY = lpPoint.Y
		End Get
		Set(ByVal Value As Integer)
			Dim lpPoint As POINTAPI
			GetCursorPos(lpPoint)
			lpPoint.Y = Value
			SetCursorPos(lpPoint.X, lpPoint.Y)
		End Set
	End Property
	
	''' <summary>
	''' Converts against the Parent window. Values above 32767 come back as -1, while negative
	''' values, such as a pointer above the client area, pass through unchanged.
	''' </summary>
	Public ReadOnly Property ClientY() As Integer
		Get
			Dim lpPoint As POINTAPI
			
			Const SMALL_MOUSE_VALUE As Short = 32767 'bail out values
			
			GetCursorPos(lpPoint)
			ScreenToClient(m_hWnd, lpPoint)
			
			If lpPoint.Y <= SMALL_MOUSE_VALUE Then
				ClientY = lpPoint.Y
			Else
				ClientY = -1
			End If
		End Get
	End Property
	Public ReadOnly Property ClientX() As Integer
		Get
			Dim lpPoint As POINTAPI
			
			Const SMALL_MOUSE_VALUE As Short = 32767 'bail out values
			
			GetCursorPos(lpPoint)
			ScreenToClient(m_hWnd, lpPoint)
			
			If lpPoint.X <= SMALL_MOUSE_VALUE Then
				ClientX = lpPoint.X
			Else
				ClientX = -1
			End If
		End Get
	End Property
	Public Property Visible() As Boolean
		Get
			Dim lngReturn As Short
			' ShowCursor raises the display counter by one and returns the new count. The call
			' below lowers it again, so reading leaves the counter as it was.
			lngReturn = ShowCursor(-1)
			'reset the counter in the API system
			ShowCursor(0)
			
			Visible = (lngReturn > 0)
		End Get
		Set(ByVal Value As Boolean)
			
			'if the mouse is supposed to appear on the screen..then the counter
			'needs to return something greater than -1
			Dim lngCount As Short
			' Each call moves the counter by only one step, so it may take several calls. For
			' example, from -3 showing needs four calls (-2, -1, 0, 1) before the loop ends.
			If Value = True Then
				lngCount = -1
				While lngCount < 1
					lngCount = ShowCursor(-1)
				End While
				'if the mouse is supposed to be hidded then the counter has to
				'returns a number of -1 or less
			Else
				lngCount = 1
				While lngCount >= 0
					lngCount = ShowCursor(0)
				End While
			End If
			
			
		End Set
	End Property
	Public Sub ButtonsSwap()
		' Any nonzero argument swaps the buttons. ButtonsUnswap passes zero to restore them.
		SwapMouseButton(-1)
	End Sub
	
	Public Function IsPresent() As Boolean
		IsPresent = (GetSystemMetrics(SM_MOUSEPRESENT) = 1)
		
	End Function
	Public Sub ButtonsUnswap()
		
		SwapMouseButton(False)
	End Sub
	Public Function ButtonsSwapped() As Boolean
		ButtonsSwapped = (GetSystemMetrics(SM_SWAPBUTTON) = 1)
	End Function
	
	''' <summary>
	''' True only when the hit is myhWnd itself, not one of its children. Otherwise the result stays
	''' False.
	''' </summary>
	Public Function MouseIsInMyWindow(ByRef myhWnd As Integer, ByRef X As Integer, ByRef Y As Integer) As Boolean
		'tests if the coordinates are in the window identified by the handle. Use GetParent when
		'on subclassing environment
		If ChildWindowFromPoint(myhWnd, X, Y) = myhWnd Then
			MouseIsInMyWindow = True
		End If
	End Function
	Public Function MouseIsInMyWindowParent(ByRef myhWnd As Integer, ByVal myChildhWnd As Integer, ByRef X As Integer, ByRef Y As Integer) As Boolean
		'tests if the coordinates are in the window identified by the handle. Use GetParent when
		'on subclassing environment
		If ChildWindowFromPoint(myhWnd, X, Y) = myChildhWnd Then
			MouseIsInMyWindowParent = True
		End If
	End Function
	Public Function ButtonDownLeft() As Boolean
		' Returns False unless CtrlEnterFocus is set for this avIndex. When the buttons are
		' swapped, the physical right button is read as the logical left.
		If oModCyrazo(avIndex).CtrlEnterFocus Then
			'detects the state of the left button (primary) 
			If ButtonsSwapped = False Then
				'if buttons are unswapped then test the first
				GetAsyncKeyState(VK_LBUTTON)
				ButtonDownLeft = GetAsyncKeyState(VK_LBUTTON) And &H8000 <> 0
			Else
				'if buttons are swapped, then test the second..but report it as first
				GetAsyncKeyState(VK_RBUTTON)
				ButtonDownLeft = GetAsyncKeyState(VK_RBUTTON) And &H8000 <> 0
			End If
		End If
	End Function
	Public Function ButtonDownMiddle() As Boolean
		'detects the state of the middle button
		GetAsyncKeyState(VK_MBUTTON)
		ButtonDownMiddle = GetAsyncKeyState(VK_MBUTTON) And &H8000 <> 0
	End Function
	Public Function ButtonDownRight() As Boolean
		'detects the state of the right button (secondary)
		If ButtonsSwapped = False Then
			GetAsyncKeyState(VK_RBUTTON)
			ButtonDownRight = GetAsyncKeyState(VK_RBUTTON) And &H8000 <> 0
		Else
			'if swapped then test the left button instead
			GetAsyncKeyState(VK_LBUTTON)
			ButtonDownRight = GetAsyncKeyState(VK_LBUTTON) And &H8000 <> 0
		End If
	End Function
	Public Sub Move(ByRef X As Integer, ByRef Y As Integer)
		'move the mouse. the coordinates are in pixel, with respect to
		'the screen upper left corner
		SetCursorPos(X, Y)
	End Sub
	
	''' <summary>
	''' Offsets are taken from the outer window rectangle, border and title bar included. For
	''' example, a window at (100, 50) with mouseput(10, 20) puts the pointer at (110, 70).
	''' </summary>
	Public Sub mouseput(ByRef X As Integer, ByRef Y As Integer)
		'define the proper coordinates in client space...the ones for a form,
		'for example
		Dim WinPos As RECT_TYPE
		Dim ptx As Integer
		Dim pty As Integer
		
		'get the coordinates of the parent window
		GetWindowRect(Parent, WinPos)
		
		'then generates the right coordinates
		ptx = WinPos.Left + X
		pty = WinPos.Top + Y
		
		'and feed to the callmouse
		SetCursorPos(ptx, pty)
		
	End Sub
	
	''' <summary>
	''' ctl is late bound and must expose hwnd. The pointer is centred first, so the clip never
	''' starts with it outside. For example, a rect from 100 to 300 wide gives x = 200.
	''' </summary>
	Public Sub ClipToControl(ByVal ctl As Object)
		'restrain the mouse movement within the control beg passed as argument
		Dim WinPos As RECT_TYPE
		
		GetWindowRect(ctl.hwnd, WinPos)
		SetCursorPos(WinPos.Left + (WinPos.Right - WinPos.Left) / 2, WinPos.Top + (WinPos.Bottom - WinPos.Top) / 2)
		ClipCursor(WinPos)
	End Sub
	
	Public Sub ClipToDesktop()
		'semi-frees up the mouse by restraining it inside the desktop
		Dim DeskTop As Integer
		Dim DeskRect As RECT_TYPE
		
		DeskTop = GetDesktopWindow
		GetWindowRect(DeskTop, DeskRect)
		ClipCursor(DeskRect)
	End Sub
	
	''' <summary>
	''' Values go to ClipCursor as they are, with no client-to-screen conversion. For example, (100,
	''' 50, 200, 100) clips to 100..300 by 50..150 and centres the pointer at (200, 100).
	''' </summary>
	Public Sub ClipToRectangle(ByRef Left As Integer, ByRef Top As Integer, ByRef Width As Integer, ByRef Height As Integer)
		'restrain the mouse movement within a rectangle in client coordinates (pixels)
		Dim WinRect As RECT_TYPE
		
		
		WinRect.Left = Left
		WinRect.Top = Top
		WinRect.Right = Left + Width
		WinRect.Bottom = Top + Height
		
		SetCursorPos(WinRect.Left + (WinRect.Right - WinRect.Left) / 2, WinRect.Top + (WinRect.Bottom - WinRect.Top) / 2)
		ClipCursor(WinRect)
	End Sub
	Public Sub New()
		MyBase.New()
		avIndex = o_index
	End Sub
	''' <summary>
	''' Zero when no touch input is present.
	''' </summary>
	Public Function MaxTouches() As Integer
		
		MaxTouches = GetSystemMetrics(SM_MAXIMUMTOUCHES)
	End Function
	Public Function ButtonCount() As Integer
		'returns how many functional buttons the mouse has
		ButtonCount = GetSystemMetrics(SM_CMOUSEBUTTONS)
	End Function
	Public Function IsOver() As Integer
		'identify the handle of the window the mouse is over
		Dim lpPoint As POINTAPI
		GetCursorPos(lpPoint)
		IsOver = WindowFromPoint(lpPoint.X, lpPoint.Y)
	End Function
	''' <summary>
	''' keyarray must hold at least 256 bytes, one per virtual key. The result is True only when the
	''' call returns a positive value.
	''' </summary>
	Public Function KeyState(ByRef keyarray() As Byte) As Boolean
		'detects the key status of all the keys on the keyboard
		If GetKeyboardState(keyarray(0)) > 0 Then
			KeyState = 1
		End If
	End Function
	Public Function KeyShift() As Boolean
		GetAsyncKeyState(VK_SHIFT)
		KeyShift = GetAsyncKeyState(VK_SHIFT) And &H8000 <> 0
	End Function
	Public Function KeyControl() As Boolean
		GetAsyncKeyState(VK_CONTROL)
		KeyControl = GetAsyncKeyState(VK_CONTROL) And &H8000 <> 0
	End Function
	Public Function KeyAlt() As Boolean
		GetAsyncKeyState(VK_MENU)
		KeyAlt = GetAsyncKeyState(VK_MENU) And &H8000 <> 0
	End Function
	''' <summary>
	''' Bit mask with Shift = 1, Ctrl = 2 and Alt = 4. For example, Ctrl+Alt gives 6.
	''' </summary>
	Public Function KeyShiftControlAlt() As Integer
		Dim ScaMask As Integer
		
		'detects the states of the control, shift and alt keys
		'if the key is depressed then the corresponding bit in ScaMask is set to 1
		If KeyShift Then
			ScaMask = 1
		End If
		If KeyControl Then
			ScaMask = ScaMask Or 2
		End If
		If KeyAlt Then
			ScaMask = ScaMask Or 4
		End If
		KeyShiftControlAlt = ScaMask
	End Function
	
	Private m_Index As Integer
	
	#Region "declares and constants for this library"
	'global declarations for cMouse_NET.DLL
	
	Private Const SM_MOUSEPRESENT As Short = 19
	Private Const SM_SWAPBUTTON As Short = 23
	Private Const SM_CMOUSEBUTTONS As Short = 43
	Private Const SM_MAXIMUMTOUCHES As Short = 95
	
	'generic
	Private Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
	Private Declare Function GetKeyboardState Lib "user32" (ByRef pbKeyState As Byte) As Integer
	Private Declare Function ScreenToClient Lib "user32" (ByVal hwnd As Integer, ByRef lpPoint As POINTAPI) As Integer
	Private Declare Function ShowCursor Lib "user32" (ByVal bShow As Integer) As Integer
	Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short
	
	'for genericFreeMouse
	Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT_TYPE) As Integer
	Private Declare Function ClipCursor Lib "user32" (ByRef lpRect As RECT_TYPE) As Integer
	Private Declare Function GetDesktopWindow Lib "user32" () As Integer
	
	'for ButtonsSwap
	Private Declare Function SwapMouseButton Lib "user32" (ByVal bSwap As Integer) As Integer
	
	'for IsOver
	Private Declare Function WindowFromPoint Lib "user32" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
	
	Dim m_hWnd As Integer
	
	#End Region
End Class

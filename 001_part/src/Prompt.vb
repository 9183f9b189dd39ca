' Implements a console-style prompt control that paints a scrolling history and one input line
' onto an inner panel. Key presses arrive through KeyPressPrompt, which edits the input buffer. On
' Enter it appends the line to the history and raises ReturnLine, then redraws. Most setters store
' a value, raise their change event and call Draw, which trims the history to fit and paints it
' above the prompt line. Colour, font and border live on the panel itself rather than in fields,
' and Load applies defaults before sizing the panel to fill the control.
Option Strict Off
Option Explicit On
Partial Public Class Prompt
	Inherits System.Windows.Forms.UserControl
	
	Public Enum BStyle
		None = 0
		FixedSingle = 1
	End Enum
	
	
	Event FontChange()
	Event CommandChange()
	Event BackcolorChange()
	Event FlashCursorChange()
	Event BorderstyleChange()
	Event EnableInputChange()
	Event PrefixChange()
	Event FlashFrequencyChange()
	Event ForecolorChange()
	Event CursorChange()
	
	Private cPrefix As String
	Private cCursor As String
	Private cInput As String
	Private cLine As Short
	Private fDrawCursor As Boolean
	Private fFlash As Boolean
	Private cInputEnable As Boolean
	
	Public ReadOnly Property hWnd() As String
		Get
			hWnd = CStr(Handle.ToInt32)
		End Get
	End Property
	
	''' <summary>
	''' Holds earlier lines joined by line breaks; Draw paints the prefix and input line separately
	''' below it.
	''' </summary>
	Private m_cHist As String ' history minus the current line
	Public Property Hist() As String
		Get
			Hist = m_cHist
		End Get
		Set(ByVal Value As String)
			m_cHist = Value
		End Set
	End Property
	
	Public Property FlashCursor() As Boolean
		Get
			FlashCursor = fDrawCursor
		End Get
		Set(ByVal Value As Boolean)
			fDrawCursor = Value
			' fFlash is the inverse of fDrawCursor, and Draw appends the cursor text only when
			' fFlash is True, so FlashCursor = True leaves the cursor string undrawn.
			If Not fDrawCursor Then fFlash = True Else fFlash = False
			RaiseEvent FlashCursorChange()
			Draw()
		End Set
	End Property
	
	Public Property EnableInput() As Boolean
		Get
			EnableInput = cInputEnable
		End Get
		Set(ByVal value As Boolean)
			cInputEnable = value
			RaiseEvent EnableInputChange()
			Draw()
		End Set
	End Property
	
	Public Property BorderStyle() As BStyle
		Get
            ' Seems to be missing on a design form
			If pnlPrompt.IsHandleCreated Then BorderStyle = pnlPrompt.BorderStyle
		End Get
		Set(ByVal Value As BStyle)
			' The BStyle values 0 and 1 line up with None and FixedSingle of the Windows Forms
			' BorderStyle, so the implicit conversion keeps the meaning.
			pnlPrompt.BorderStyle = Value
			RaiseEvent BorderstyleChange()
		End Set
	End Property
	
	Public Property Forecolor() As System.Drawing.Color
		Get
			' Until the panel has a handle this returns the default Color; Draw is never affected
			' because it exits early in that state.
			If pnlPrompt.IsHandleCreated Then
				Forecolor = pnlPrompt.ForeColor
			End If
		End Get
		Set(ByVal Value As System.Drawing.Color)
			pnlPrompt.ForeColor = Value
			RaiseEvent ForecolorChange()
			Draw()
		End Set
	End Property
	
	Public Property Backcolor() As System.Drawing.Color
		Get
			If pnlPrompt.IsHandleCreated Then
				Backcolor = pnlPrompt.BackColor
			End If
		End Get
		Set(ByVal Value As System.Drawing.Color)
			pnlPrompt.BackColor = Value
			Draw()
			RaiseEvent BackcolorChange()
		End Set
	End Property
	Public Property Command() As String
		Get
			Command = cInput
		End Get
		Set(ByVal Value As String)
			cInput = Value
			RaiseEvent CommandChange()
			Draw()
		End Set
	End Property
	Public Property sCursor() As String
		Get
			sCursor = cCursor
		End Get
		Set(ByVal Value As String)
			cCursor = Value
			RaiseEvent CursorChange()
			Draw()
		End Set
	End Property
	Public Property Prefix() As String
		Get
			Prefix = cPrefix
		End Get
		Set(ByVal Value As String)
			cPrefix = Value
			RaiseEvent PrefixChange()
			Draw()
		End Set
	End Property
	Public Overloads Property Font() As System.Drawing.Font
		Get
			' Returns Nothing before the panel handle exists, and falls back to the control's own
			' font if reading the panel fails.
			Try
				If pnlPrompt.IsHandleCreated Then
					Font = pnlPrompt.Font
				End If
			Catch ex As Exception
				Font = MyBase.Font
			End Try
		End Get
		Set(ByVal Value As System.Drawing.Font)
			If Not pnlPrompt Is Nothing Then
				pnlPrompt.Font = Value
				RaiseEvent FontChange()
				Draw()
			End If
		End Set
	End Property
	
	
	Private m_LastCommand As String
	Public Property LastCommand() As String
		Get
			LastCommand = m_LastCommand
		End Get
		Set(ByVal Value As String)
			m_LastCommand = Value
		End Set
	End Property
	
	Public Event ReturnLine(ByVal Sender As Object, ByVal e As ReturnLineEventArgs)
	
	Sub KeyPressPrompt(ByVal e As KeyPressEventArgs)
		On Error Resume Next
		' With On Error Resume Next, backspace on an empty input asks Mid for length -1, which
		' raises; the error is skipped, so cInput stays empty and Draw still runs.
		Select Case e.KeyAscii
			Case Asc(vbBack) ' backspace
				If cInputEnable Then cInput = Mid(cInput, 1, Len(cInput) - 1)
			Case Asc(vbCr)
				If cInputEnable Then
					' Empty input is not added to the history, but ReturnLine is still raised with
					' an empty string.
					If cInput <> "" Then
						If m_cHist <> vbNullString Then m_cHist = m_cHist & vbCrLf
						' add the line to the hist string
						m_cHist = m_cHist & cPrefix & cInput
					End If
					Dim cChk As String
					cChk = cInput
					RaiseEvent ReturnLine(Me, New ReturnLineEventArgs(cInput))
					' If a ReturnLine handler set Command, for example from "dir" to "dir /w", the
					' new text is kept as the input, LastCommand is not updated, and Exit Sub
					' skips the Draw below because the Command setter has already redrawn.
					If cChk = cInput Then
						m_LastCommand = cInput
						cInput = ""
					Else
						Exit Sub
					End If
				End If
			Case Else
				If cInputEnable Then
					' Every other key code is appended as a character, control codes included.
					cInput = cInput & Chr(e.KeyAscii)
				End If
		End Select
		Draw()
	End Sub
	
	''' <summary>
	''' Removes at most one leading line per call, so an overfull history shrinks by one line on
	''' each Draw. For example "a" &amp; vbCrLf &amp; "b" becomes "b". One line height is kept free
	''' for the prompt line.
	''' </summary>
	Private Sub TrimToFit(ByRef g As System.Drawing.Graphics)
        On Error Resume Next
		Dim ypos As Integer
		ypos = g.MeasureString(m_cHist, Font).Height
		
		Dim i As Integer
		If ypos >= pnlPrompt.Height - g.MeasureString(" ", Font).Height Then
			' The search starts at position 2; with no line break i is 0, so Mid starts at 2 and
			' "abc" becomes "bc".
			i = InStr(2, m_cHist, vbCrLf)
			m_cHist = Mid(m_cHist, i + 2, Len(m_cHist))
		End If
		
	End Sub
	
	Public Sub PrintLine(ByVal sValue As String)
		' Carriage returns and line feeds are stripped so each call adds exactly one history line;
		' on an empty history this still leaves a blank first line.
		m_cHist = m_cHist & Environment.NewLine & Replace(Replace(sValue, Chr(13), ""), Chr(10), "")
		Draw()
	End Sub
	
	Public Sub Draw()
        ' Drawing needs the panel handle, which also keeps the colour and font getters from
        ' returning empty values here.
        If Not pnlPrompt.IsHandleCreated Then Exit Sub
        Dim g As System.Drawing.Graphics = pnlPrompt.CreateGraphics
        g.Clear(Backcolor)
		Dim lineHeight As Integer
		Dim ypos As Integer
		lineHeight = g.MeasureString(" ", Font).Height
        TrimToFit(g)
        Dim B As New System.Drawing.SolidBrush(Forecolor)

        Dim sLine As String
		If m_cHist <> vbNullString Then
			g.DrawString(m_cHist, Font, B, 0, ypos)
			' The measured height of the whole history places the prompt line directly beneath it.
			lineHeight = g.MeasureString(m_cHist, Font).Height
			ypos = ypos + lineHeight
		End If
		
		sLine = cPrefix & cInput
		If fFlash Then sLine = sLine & cCursor
		' With input disabled only the history is shown.
		If cInputEnable Then g.DrawString(sLine, Font, B, 0, ypos)
		
		B.Dispose()
		g.Dispose()
		
	End Sub
	
	Public Sub Clear()
		m_cHist = ""
		' This clears the control's own surface rather than the panel; Draw then repaints the
		' panel with the emptied history.
		Dim g As System.Drawing.Graphics = CreateGraphics
		g.Clear(Backcolor)
		g.Dispose()
		Draw()
	End Sub
	
	Private Sub pnlPrompt_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlPrompt.Paint
		Draw()
	End Sub
	
	Private Sub pnlPrompt_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles pnlPrompt.Resize
		On Error Resume Next
		Draw()
	End Sub
	
    Private Sub Prompt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These OLE colour values give a black background and light grey text.
        Backcolor = System.Drawing.ColorTranslator.FromOle(&H0S)
        Forecolor = System.Drawing.ColorTranslator.FromOle(&HC0C0C0)
        BorderStyle = BStyle.FixedSingle
        ' Rebuilds the current font under the base control's font name.
        Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(Font, MyBase.Font.Name)
        sCursor = "_"
        Prefix = "Command>"
        Command = ""
        EnableInput = True
        FlashCursor = True
        LastCommand = ""
        pResize()
        Draw()
    End Sub
	
	Private Sub Prompt_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		Draw()
	End Sub
	
	Private Sub Prompt_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		pResize()
	End Sub
	
	''' <summary>
	''' Keeps the panel filling the client area so that TrimToFit measures against the visible
	''' height.
	''' </summary>
	Private Sub pResize()
		On Error Resume Next
		pnlPrompt.Left = 0
		pnlPrompt.Top = 0
        pnlPrompt.Width = ClientRectangle.Width
        pnlPrompt.Height = ClientRectangle.Height
	End Sub
	
	
	<System.Runtime.InteropServices.ProgId("KeyPressEventArgs_NET.KeyPressEventArgs")> Public NotInheritable Class KeyPressEventArgs
		Inherits System.EventArgs
		Public KeyAscii As Short
		
		
		''' <summary>
		''' The value is copied into the field, so changing KeyAscii on the object does not flow
		''' back to the caller's variable.
		''' </summary>
		Public Sub New(ByRef KeyAscii As Short)
			MyBase.New()
			
			Me.KeyAscii = KeyAscii
		End Sub
	End Class
	
	
	<System.Runtime.InteropServices.ProgId("MouseDownEventArgs_NET.MouseDownEventArgs")> Public NotInheritable Class MouseDownEventArgs
		Inherits System.EventArgs
		Public Button As Short
		Public Shift As Short
		Public X As Single
		Public Y As Single
		
		
		''' <summary>
		''' All four values are only copied; the ByRef arguments are never written back.
		''' </summary>
		Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
			MyBase.New()
			
			Me.Button = Button
			Me.Shift = Shift
			Me.X = X
			Me.Y = Y
		End Sub
	End Class
	
	
	<System.Runtime.InteropServices.ProgId("MouseMoveEventArgs_NET.MouseMoveEventArgs")> Public NotInheritable Class MouseMoveEventArgs
		Inherits System.EventArgs
		Public Button As Short
		Public Shift As Short
		Public X As Single
		Public Y As Single
		
		
		Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
			MyBase.New()
			
			Me.Button = Button
			Me.Shift = Shift
			Me.X = X
			Me.Y = Y
		End Sub
	End Class
	
	
	<System.Runtime.InteropServices.ProgId("ReturnLineEventArgs_NET.ReturnLineEventArgs")> Public NotInheritable Class ReturnLineEventArgs
		Inherits System.EventArgs
		Public sCmd As String
		
		
		''' <summary>
		''' sCmd is a copy of the input taken at Enter; a handler must set Command, not sCmd, to
		''' change what the prompt keeps.
		''' </summary>
		Public Sub New(ByVal sCmd As String)
			MyBase.New()
			
			Me.sCmd = sCmd
		End Sub
	End Class
End Class

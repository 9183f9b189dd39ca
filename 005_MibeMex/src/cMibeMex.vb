' Draws a numeric ruler along one axis of a Windows Forms control: tick marks and value labels go
' through GDI into an off-screen bitmap DC, which is then copied onto the control's screen DC.
' SetRulerDimensions supplies the world range and step, and AutoStep picks a step that fits the
' labels when none is given. Refresh and the Paint handler go through ReDraw, which clears the
' bitmap, runs DrawRuler and BitBlts the result. oZoom is shared by DrawRuler, AutoStep and
' GetAutoStep to turn world values into pixels. The fStart flag stays False until the first
' SetRulerDimensions call, and until then nothing is drawn and no mouse or key event is forwarded.
Option Strict Off
Option Explicit On 

imports System.Runtime.InteropServices
imports System.ComponentModel
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

<System.Drawing.ToolboxBitmap(GetType(cMibeMex), "RULER.ICO")> Partial Public Class cMibeMex

	''' <summary>
	''' These argument-less change events are raised by the property setters only while fStart is
	''' False, so they stop once SetRulerDimensions has run; DrawWidth, DrawStyle, DrawMode and
	''' ScaleFactor raise none.
	''' </summary>
	Public Event FontSizeChange()
	Public Event BorderStyleChange()
	Public Event OriginTopLeftChange()
	Public Event FontItalicChange()
	Public Event BackColorChange()
	Public Event EnabledChange()
	Public Event FontUnderlineChange()
	Public Event FontStrikethroughChange()
	Public Event FontCharsetChange()
	Public Event FontNameChange()
	Public Event OrientationChange()
	Public Event FontBoldChange()
    ''' <summary>
    ''' Set True by SetRulerDimensions and not reset anywhere in this file; it gates DrawRuler, the
    ''' cursor-line methods and every event forwarder, and it also turns off the property change
    ''' events.
    ''' </summary>
    Dim fStart As Boolean
	Public Event ForeColorChange()

    ''' <summary>
    ''' The GDI+ Graphics object of the control; MyHdc takes its HDC once into m_hDCNet and keeps it
    ''' until UserControl_Terminate releases it.
    ''' </summary>
    Private oGraphNet As System.Drawing.Graphics
    Private m_hDCNet As IntPtr
	
	''' <summary>
	''' GDI handles held as Integer. m_BmpDC and m_BmpMemory are the off-screen DC and its bitmap,
	''' m_SavedDC is the SaveDC token, and the m_Old* fields are the objects that DC held when it
	''' was created, which DeleteBmpDC selects back in before deleting the DC.
	''' </summary>
	Dim m_SavedDC As Integer
	Dim m_OldBitmap As Integer
	Dim m_BmpDC As Integer
	Dim m_BmpMemory As Integer
	''' <summary>
	''' The screen DC from MyHdc; ReDraw copies the bitmap onto it and the cursor line is drawn
	''' straight onto it.
	''' </summary>
	Dim m_hDC As Integer
	Dim m_DrawWidth As Integer ' Width of the drawing pen
	Dim m_DrawStyle As Integer ' Style of the Drawing pen
	Dim m_DrawMode As Integer ' The drawing mode to use for graphical methods
	Dim m_LastBrush As Integer ' The hbrush of the back color
	Dim m_LastPen As Integer ' The hPen of the Forecolor
	''' <summary>
	''' Pen setters compare the pen displaced by SelectObject against m_OldPen so that the DC's
	''' original pen is never deleted.
	''' </summary>
	Dim m_OldPen As Integer
	Dim m_OldBrush As Integer
	Dim m_OldBkMode As Integer
	Dim m_Enabled As Boolean
	
	''' <summary>
	''' X orientations lay the scale out horizontally with vertical ticks, and Y orientations lay it
	''' out vertically; HORIZONTAL and VERTICAL share the values of the first two members. With
	''' Orientation_None, DrawRuler and AutoStep draw and compute nothing until Resize chooses one.
	''' </summary>
	Public Enum MibeMexOrientation
		Orientation_X_Up
		Orientation_Y_Left
		Orientation_X_Down
		Orientation_Y_Right
		Orientation_None = -1
		HORIZONTAL = Orientation_X_Up
		VERTICAL = Orientation_Y_Left
	End Enum
	
	Dim m_Orientation As MibeMexOrientation
	
	''' <summary>
	''' oMath builds the scale matrix used by ScaleXY; oZoom holds the current world-to-pixel
	''' mapping and is set again by every SetZoomFactor call below.
	''' </summary>
	Dim oMath As Cyrazo.avMath.cCyrazoMath
	Dim oZoom As New Cyrazo.cZoom
	''' <summary>
	''' Scaling state: ScaleXY applies mat2d only while fIsScale is True, and ScaleFactor keeps the
	''' three fields consistent.
	''' </summary>
	Dim fIsScale As Boolean
	Dim mat2d(,) As Single
	Dim m_ScaleFactor As Single
	''' <summary>
	''' fFirst and the Old* coordinates remember the cursor line now on the screen DC, so the next
	''' DrawRulerLine or DeleteRulerLine can draw the same segment again to take it off.
	''' </summary>
	Dim fFirst As Boolean
	Dim Oldx1 As Integer
	Dim Oldy1 As Integer
	Dim Oldx2 As Integer
	Dim Oldy2 As Integer
	''' <summary>
	''' World range of the ruler and its tick step; SetRulerDimensions and AutoStep always store the
	''' same value in m_xStep and m_yStep.
	''' </summary>
	Dim m_xMin As Single
	Dim m_yMin As Single
	Dim m_xMax As Single
	Dim m_yMax As Single
	Dim m_xStep As Single
	Dim m_yStep As Single
	''' <summary>
	''' Set by UserControl_InitProperties so that the next Resize skips the automatic orientation
	''' choice; every Resize clears it.
	''' </summary>
	Dim fNewCtrl As Boolean
	''' <summary>
	''' Step and span recorded by the last SetRulerDimensions call; GetAutoStep reuses the old step
	''' when a proposed range has the same span.
	''' </summary>
	Dim OldStepX As Single
	Dim OldStepY As Single
	Dim OldDx As Single
	Dim OldDy As Single
	'
	Dim m_OriginTopLeft As Integer
	''' <summary>
	''' Pixel offsets of the drawn area, used both for the clear rectangle in ColorCls and for the
	''' source and destination origin of the BitBlt in ReDraw.
	''' </summary>
	Dim m_Top As Integer
	Dim m_Left As Integer
    ''' <summary>
    ''' When True, AutoStep may halve its increment to fit more labels; when False the first
    ''' measured step is accepted without that test.
    ''' </summary>
    Public TrySmallerOn As Boolean
    '
    Const c_BoldText As Short = 400
	Const c_NormalText As Short = 100
	Const c_TxtAddHeight As Integer = 1
	
    ''' <summary>
    ''' Forwarded input events with VB6-style arguments; the handlers below raise them only after
    ''' fStart is set and while Enabled is True.
    ''' </summary>
    Public Event OnKeyDown(ByVal Sender As System.Object, ByVal e As KeyDownEventArgs)
    Public Event OnKeyPress(ByVal Sender As System.Object, ByVal e As KeyPressEventArgs)
    Public Event OnKeyUp(ByVal Sender As System.Object, ByVal e As KeyUpEventArgs)
    Public Event OnClick(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    Public Event DblClick(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    Public Event EnterFocus(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    Public Event ExitFocus(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnMouseDown(ByVal Sender As System.Object, ByVal e As MouseDownEventArgs)
    Public Event OnMouseUp(ByVal Sender As System.Object, ByVal e As MouseUpEventArgs)
    Public Event OnMouseMove(ByVal Sender As System.Object, ByVal e As MouseMoveEventArgs)

    ''' <summary>
    ''' The designer part must run first, because UserControl_Initialize sizes the bitmap from Width
    ''' and Height and then applies the default properties.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
        UserControl_Initialize()
    End Sub

    ''' <summary>
    ''' Focus, click and double-click forwarders pass Nothing as the event arguments and stay silent
    ''' before SetRulerDimensions or while disabled.
    ''' </summary>
    Private Sub cMibeMex_Enter(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Enter
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent EnterFocus(Me, Nothing)
    End Sub
    Private Sub cMibeMex_Leave(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Leave
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent ExitFocus(Me, Nothing)
    End Sub

    Private Sub cMibeMex_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.DoubleClick
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent DblClick(Me, Nothing)
    End Sub

    Private Sub cMibeMex_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Click
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnClick(Me, Nothing)
    End Sub

    Private Sub cMibeMex_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' The modifier bits of KeyData are shifted down to VB6 shift flags; for example Ctrl+A has
        ' KeyData &H20041, which gives KeyCode &H41 and Shift 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnKeyDown(Me, New KeyDownEventArgs(KeyCode, Shift))
    End Sub

    Private Sub cMibeMex_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If Not fStart Or Not Enabled Then
        Else
            Dim e As New KeyPressEventArgs(KeyAscii)
            RaiseEvent OnKeyPress(Me, e)
            KeyAscii = e.KeyAscii
        End If
        ' The character is written back even when no event was raised; a handler that sets
        ' KeyAscii to 0 makes the key count as handled, so it is swallowed.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

    Private Sub cMibeMex_KeyUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnKeyUp(Me, New KeyUpEventArgs(KeyCode, Shift))
    End Sub

    Private Sub cMibeMex_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' MouseButtons values are divided down to VB6 button flags (Left &H100000 gives 1, Right
        ' 2, Middle 4), and Shift comes from Control.ModifierKeys at the moment the handler runs
        ' rather than from the event.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000
        Dim x As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnMouseDown(Me, New MouseDownEventArgs(Button, Shift, x, y))
    End Sub

    Private Sub cMibeMex_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000
        Dim x As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnMouseMove(Me, New MouseMoveEventArgs(Button, Shift, x, y))
    End Sub

    Private Sub cMibeMex_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000
        Dim x As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not fStart Or Not Enabled Then Exit Sub
        RaiseEvent OnMouseUp(Me, New MouseUpEventArgs(Button, Shift, x, y))
    End Sub

    ''' <summary>
    ''' Gets the screen DC and the bitmap DC on demand, clears the bitmap to BackColor, draws the
    ''' ruler into it and copies it to the screen at (m_Left, m_Top). It returns True only when both
    ''' DCs exist and BitBlt reports success.
    ''' </summary>
    Private Function ReDraw() As Boolean
        If 0 = m_hDC Then
            m_hDC = MyHdc()
        End If
        If 0 = m_BmpDC Then
            CreateBMPHandle()
        End If
        ColorCls(m_BmpDC, BackColor)
        DrawRuler()
        Dim retval As Integer
        If 0 <> m_BmpDC And 0 <> m_hDC Then
            ' Only this copy puts the ruler on screen; drawing done through hdc stays invisible
            ' until the next ReDraw.
            retval = LibApi.BitBlt(m_hDC, m_Left, m_Top, Width, Height, m_BmpDC, m_Left, m_Top, LibApi.SRCCOPY)
            If 0 <> retval Then
                ReDraw = True
            End If
        End If

    End Function
	
    ''' <summary>
    ''' Builds a fresh off-screen DC and bitmap matching the current size and selects a pen from the
    ''' stored style, width and ForeColor. Resize calls it, so the bitmap follows the control's
    ''' size, and any previous DC is released first.
    ''' </summary>
    Private Sub CreateBMPHandle()
		Dim nRetValue As Integer
		m_hDC = MyHdc()
		If 0 <> m_BmpDC Then
			DeleteBmpDC()
		End If
		
		' The memory DC is made compatible with the screen DC so that the later BitBlt needs no
		' format conversion.
		m_BmpDC = LibApi.CreateCompatibleDC(m_hDC)
		
		' The DC's original pen, brush and bitmap are recorded before anything else is selected;
		' DeleteBmpDC puts them back, and the pen setters use m_OldPen to avoid deleting it.
		m_OldPen = LibApi.GetCurrentObject(m_BmpDC, LibApi.OBJ_PEN)
		m_OldBrush = LibApi.GetCurrentObject(m_BmpDC, LibApi.OBJ_BRUSH)
		m_OldBitmap = LibApi.GetCurrentObject(m_BmpDC, LibApi.OBJ_BITMAP)

		m_SavedDC = LibApi.SaveDC(m_BmpDC)

		If 0 <> m_BmpMemory Then
            LibApi.DeleteObject(CType(m_BmpMemory, System.IntPtr))
            m_BmpMemory = 0
		End If

		' One pixel larger in each direction, because ColorCls fills a rectangle that reaches
		' Width + 1 and Height + 1.
		m_BmpMemory = LibApi.CreateCompatibleBitmap(m_hDC, Width + 1, Height + 1)

        ' The returned handle is not kept; the original bitmap is already held in m_OldBitmap.
        nRetValue = LibApi.SelectObject(CType(m_BmpDC, System.IntPtr), CType(m_BmpMemory, System.IntPtr)).ToInt32
        ColorCls(m_BmpDC, BackColor)
        If 0 <> m_BmpDC Then
            Dim lPenColor As System.Drawing.Color = MyBase.ForeColor
            ' The hdc property called inside SetCurrentPen now returns the new bitmap DC, so the
            ' pen lands on that DC.
            SetCurrentPen(m_DrawStyle, m_DrawWidth, lPenColor)
        End If

    End Sub
 	
    ''' <summary>
    ''' Stored in an Integer field, so True is kept as -1; DrawRuler copies this value into oZoom
    ''' only while it maps the points of a Y ruler.
    ''' </summary>
    Public Property OriginTopLeft() As Boolean
        Get
            OriginTopLeft = (m_OriginTopLeft)
        End Get
		Set(ByVal Value As Boolean)
			m_OriginTopLeft = Value
            If Not fStart Then
                RaiseEvent OriginTopLeftChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the off-screen bitmap DC, creating it on first use, so every caller of hdc draws
    ''' into the bitmap and not onto the window.
    ''' </summary>
    ReadOnly Property hdc() As Integer
        Get
            If 0 = m_BmpDC Then CreateBMPHandle()
            hdc = m_BmpDC
        End Get
    End Property
	
    ''' <summary>
    ''' Returns the cached screen DC when there is one; otherwise it takes the HDC of the control's
    ''' Graphics object (creating that object if needed) and records it in m_hDCNet for release at
    ''' UserControl_Terminate. It does not store the result in m_hDC itself; ReDraw and
    ''' CreateBMPHandle do that.
    ''' </summary>
    Private Function MyHdc() As Integer
        If 0 <> m_hDC Then
            MyHdc = m_hDC
        Else
            If oGraphNet Is Nothing Then oGraphNet = CreateGraphics()
            m_hDCNet = oGraphNet.GetHdc
            MyHdc = m_hDCNet.ToInt32
        End If

    End Function
	
	ReadOnly Property hwnd() As Integer
        Get
            hwnd = Handle.ToInt32
        End Get
    End Property
	
    ''' <summary>
    ''' The value is kept in m_Enabled; the drawing helpers and the event forwarders test this
    ''' property.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            Enabled = m_Enabled
        End Get
		Set(ByVal Value As Boolean)
			m_Enabled = Value
            If Not fStart Then
                RaiseEvent EnabledChange()
            End If
        End Set
    End Property
	
    ''' <summary>
    ''' Recreates the pen as soon as the width changes. For example, a value of 0 or -3 is stored as
    ''' 1.
    ''' </summary>
    Public Property DrawWidth() As Integer
        Get
            DrawWidth = m_DrawWidth
        End Get
		Set(ByVal Value As Integer)
			Dim lColor As System.Drawing.Color
			Dim ret As Integer
			If Not Value > 0 Then Value = 1
			m_DrawWidth = Value
			If 0 <> hdc Then
				' The pen colour is snapped to the nearest colour the bitmap DC can show before
				' the pen is created.
				lColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(MyBase.ForeColor)))
				If 0 <> m_LastPen Then
					LibApi.DeleteObject(CType(m_LastPen, System.IntPtr))
					m_LastPen = 0
				End If
				m_LastPen = LibApi.CreatePen(m_DrawStyle, Value, System.Drawing.ColorTranslator.ToOle(lColor))
				ret = LibApi.SelectObject(CType(hdc, System.IntPtr), CType(m_LastPen, System.IntPtr)).ToInt32
				' The pen displaced by selecting the new one is deleted unless it is the DC's
				' original pen.
				If ret <> m_OldPen Then
					LibApi.DeleteObject(CType(ret, System.IntPtr))
					
				End If
			End If

        End Set
    End Property
    ''' <summary>
    ''' The setter stores the colour after passing it through LibApi.TranslateColor, then rebuilds
    ''' the current pen in that colour using the stored style and width. Note that mText and mLine
    ''' also assign this property while drawing.
    ''' </summary>
    Public Shadows Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = MyBase.ForeColor
        End Get
		Set(ByVal Value As System.Drawing.Color)
            Dim lRulerColor As System.Drawing.Color
			Dim ret As Integer
			Value = System.Drawing.ColorTranslator.FromOle(LibApi.TranslateColor(Value))
            MyBase.ForeColor = Value
			' Reading hdc creates the bitmap DC when needed, so this exit is taken only when no DC
			' could be made.
			If 0 = hdc Then Exit Property
            lRulerColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(Value)))
			If 0 <> m_LastPen Then
				LibApi.DeleteObject(CType(m_LastPen, System.IntPtr))
				m_LastPen = 0
			End If
            m_LastPen = LibApi.CreatePen(m_DrawStyle, m_DrawWidth, System.Drawing.ColorTranslator.ToOle(lRulerColor))
			ret = LibApi.SelectObject(CType(hdc, System.IntPtr), CType(m_LastPen, System.IntPtr)).ToInt32
			If ret <> m_OldPen Then
				LibApi.DeleteObject(CType(ret, System.IntPtr))
			End If
			If Not fStart Then
                RaiseEvent ForeColorChange()
            End If
        End Set
    End Property
	
	Public Overloads Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            BorderStyle = MyBase.BorderStyle
        End Get
		Set(ByVal Value As System.Windows.Forms.BorderStyle)
			
            ' Any value other than None, FixedSingle or Fixed3D falls back to None.
            If (Value <> 0 And Value <> System.Windows.Forms.BorderStyle.FixedSingle And Value <> System.Windows.Forms.BorderStyle.Fixed3D) Then
                Value = System.Windows.Forms.BorderStyle.None
            End If
            MyBase.BorderStyle = Value
			If Not fStart Then
				RaiseEvent BorderStyleChange()
			End If
		End Set
	End Property
	
    ''' <summary>
    ''' Rebuilds the current pen with the new style; mLine switches this property to dotted and back
    ''' for selected items.
    ''' </summary>
    Public Property DrawStyle() As Integer
        Get
            DrawStyle = m_DrawStyle
        End Get
		Set(ByVal Value As Integer)
			Dim Ret As Integer
            Dim lRulerColor As System.Drawing.Color
			m_DrawStyle = Value
            If 0 = hdc Then Exit Property
            lRulerColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(MyBase.ForeColor)))
			If 0 <> m_LastPen Then
				LibApi.DeleteObject(CType(m_LastPen, System.IntPtr))
				m_LastPen = 0
			End If
            m_LastPen = LibApi.CreatePen(Value, m_DrawWidth, System.Drawing.ColorTranslator.ToOle(lRulerColor))
			Ret = LibApi.SelectObject(CType(hdc, System.IntPtr), CType(m_LastPen, System.IntPtr)).ToInt32
			If Ret <> m_OldPen Then
				LibApi.DeleteObject(CType(Ret, System.IntPtr))
			End If
		End Set
    End Property
	
    ''' <summary>
    ''' Sets the base back colour and the text background colour of the bitmap DC. The visible fill
    ''' comes from ColorCls, which reads BackColor on every redraw. Before fStart the setter also
    ''' refreshes the control.
    ''' </summary>
    Public Shadows Property BackColor() As System.Drawing.Color
        Get
            BackColor = MyBase.BackColor
        End Get
		Set(ByVal Value As System.Drawing.Color)
            Dim lRulerColor As System.Drawing.Color
            Dim retint As Integer
			Value = System.Drawing.ColorTranslator.FromOle(LibApi.TranslateColor(Value))
            MyBase.BackColor = Value
            If 0 = hdc Then Exit Property
            lRulerColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(Value)))
			' SetBkColor matters only where the background mode is opaque; mDrawText switches to
			' transparent mode while it draws.
			retint = LibApi.SetBkColor(hdc, System.Drawing.ColorTranslator.ToOle(lRulerColor))
            If Not fStart Then Refresh()
            If Not fStart Then
                RaiseEvent BackColorChange()
            End If
        End Set
    End Property
	
    ''' <summary>
    ''' Reads and writes the raster operation of the screen DC, not of the bitmap. The getter
    ''' returns the live value once a screen DC exists; before then, the setter only stores the
    ''' value.
    ''' </summary>
    Public Property DrawMode() As Integer
        Get
            If 0 <> m_hDC Then
                m_DrawMode = LibApi.GetROP2(m_hDC)
            End If
            DrawMode = m_DrawMode
        End Get
		Set(ByVal Value As Integer)
			m_DrawMode = Value
			If 0 = m_hDC Then Exit Property
            LibApi.SetROP2(m_hDC, m_DrawMode)
        End Set
    End Property

    ''' <summary>
    ''' The font properties below each replace the base Font with a copy changed in one attribute
    ''' through the VB6 compatibility helpers; DrawRuler and AutoStep read them back when they build
    ''' their label fonts.
    ''' </summary>
    Public Property FontName() As String
        Get
            FontName = MyBase.Font.Name
        End Get
		Set(ByVal Value As String)
			MyBase.Font = VB6.FontChangeName(MyBase.Font, Value)
			If Not fStart Then
				RaiseEvent FontNameChange()
			End If
		End Set
	End Property
	
    Public Property FontUnderline() As Boolean
        Get
            FontUnderline = MyBase.Font.Underline
        End Get
		Set(ByVal Value As Boolean)
			MyBase.Font = VB6.FontChangeUnderline(MyBase.Font, Value)
			If Not fStart Then
				RaiseEvent FontUnderlineChange()
			End If
		End Set
	End Property
	
    Public Property FontStrikethrough() As Boolean
        Get
            FontStrikethrough = MyBase.Font.Strikeout
        End Get
		Set(ByVal Value As Boolean)
			MyBase.Font = VB6.FontChangeStrikeout(MyBase.Font, Value)
			If Not fStart Then
				RaiseEvent FontStrikethroughChange()
			End If
		End Set
	End Property
	
    Public Property FontItalic() As Boolean
        Get
            FontItalic = MyBase.Font.Italic
        End Get
		Set(ByVal Value As Boolean)
			MyBase.Font = VB6.FontChangeItalic(MyBase.Font, Value)
			If Not fStart Then
				RaiseEvent FontItalicChange()
			End If
		End Set
	End Property
	
    Public Property FontBold() As Boolean
        Get
            FontBold = MyBase.Font.Bold
        End Get
		Set(ByVal Value As Boolean)
			MyBase.Font = VB6.FontChangeBold(MyBase.Font, Value)
			If Not fStart Then
				RaiseEvent FontBoldChange()
			End If
		End Set
	End Property
	
    Public Property FontCharset() As Integer
        Get
            FontCharset = MyBase.Font.GdiCharSet
        End Get
		Set(ByVal Value As Integer)
			MyBase.Font = VB6.FontChangeGdiCharSet(MyBase.Font, CByte(Value))
			If Not fStart Then
				RaiseEvent FontCharsetChange()
			End If
		End Set
	End Property
	
    Public Property FontSize() As Integer
        Get
            ' SizeInPoints is rounded by CInt, which rounds halves to even; for example 8.5 points
            ' reads back as 8.
            FontSize = CInt(MyBase.Font.SizeInPoints)
        End Get
        Set(ByVal Value As Integer)
            ' Sizes of zero or less become 1.
            If Not Value > 0 Then Value = 1
            MyBase.Font = VB6.FontChangeSize(MyBase.Font, Value)
            If Not fStart Then RaiseEvent FontSizeChange()
        End Set
    End Property
	
    ''' <summary>
    ''' A factor other than 1 builds a scale matrix that ScaleXY applies to the coordinates in
    ''' mLine, mDrawText, mCircle, mEllipse and mPSet; a factor of 1 turns scaling off.
    ''' </summary>
    Public Property ScaleFactor() As Single
        Get
            ScaleFactor = m_ScaleFactor
        End Get
		Set(ByVal Value As Single)
			' Zero and negative factors are treated as 1.
			If Value <= 0 Then Value = 1
			m_ScaleFactor = Value
			If 1 <> Value Then
				' When the matrix builder reports failure, the factor falls back to 1 and scaling
				' is turned off, so fIsScale is never True without a matrix.
				If CreateScaleMat Then
					fIsScale = True
				Else
					mat2d = Nothing
					fIsScale = False
					m_ScaleFactor = 1
				End If
			Else
				fIsScale = False
                mat2d = Nothing
			End If

        End Set
    End Property
	
    Public Property Orientation() As MibeMexOrientation
        Get
            Orientation = m_Orientation
        End Get
		Set(ByVal Value As MibeMexOrientation)
			' Any value outside the five named members becomes Orientation_X_Up.
			If Value <> 0 And Value <> MibeMexOrientation.Orientation_Y_Left And Value <> MibeMexOrientation.Orientation_X_Down And Value <> MibeMexOrientation.Orientation_Y_Right And Value <> MibeMexOrientation.Orientation_None Then
				Value = MibeMexOrientation.Orientation_X_Up
			End If
			m_Orientation = Value
			If Not fStart Then
				RaiseEvent OrientationChange()
			End If
        End Set
    End Property
    ''' <summary>
    ''' Creates a pen from the given style, width and colour (snapped to the nearest colour of the
    ''' bitmap DC) and selects it into that DC. It does not store them in m_DrawStyle, m_DrawWidth
    ''' or ForeColor; SetPen does that.
    ''' </summary>
    Public Sub SetCurrentPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
		
        Dim lRulerColor As System.Drawing.Color
        Dim Ret As Integer
		If 0 = hdc Then Exit Sub
        lRulerColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(lForeColor)))
		If 0 <> m_LastPen Then
			LibApi.DeleteObject(CType(m_LastPen, System.IntPtr))
			m_LastPen = 0
		End If
        m_LastPen = LibApi.CreatePen(lDrawStyle, lDrawWidth, System.Drawing.ColorTranslator.ToOle(lRulerColor))
		Ret = LibApi.SelectObject(CType(hdc, System.IntPtr), CType(m_LastPen, System.IntPtr)).ToInt32
		If Ret <> m_OldPen Then
			LibApi.DeleteObject(CType(Ret, System.IntPtr))
		End If
	End Sub
    ''' <summary>
    ''' Frees the bitmap, selects the original pen, brush and bitmap back into the DC while deleting
    ''' what they displace, restores the saved state and deletes the DC. Afterwards m_BmpDC is 0, so
    ''' the next read of hdc rebuilds everything.
    ''' </summary>
    Private Sub DeleteBmpDC()
		
		If 0 <> m_BmpMemory Then
            LibApi.DeleteObject(CType(m_BmpMemory, System.IntPtr))
            m_BmpMemory = 0
        End If
		If 0 <> m_BmpDC Then
            ' The pen displaced here is the one m_LastPen refers to, so the field is cleared.
            LibApi.DeleteObject(LibApi.SelectObject(CType(m_BmpDC, System.IntPtr), CType(m_OldPen, System.IntPtr)))
            m_LastPen = 0
            LibApi.DeleteObject(LibApi.SelectObject(CType(m_BmpDC, System.IntPtr), CType(m_OldBrush, System.IntPtr)))
            LibApi.DeleteObject(LibApi.SelectObject(CType(m_BmpDC, System.IntPtr), CType(m_OldBitmap, System.IntPtr)))

            If 0 <> m_SavedDC Then
                LibApi.RestoreDC(m_BmpDC, m_SavedDC)
                m_SavedDC = 0
            End If

            LibApi.DeleteDC(m_BmpDC)
            m_BmpDC = 0
        End If
    End Sub
    
    ''' <summary>
    ''' Stores all three pen settings and then builds the pen. Unlike the ForeColor setter, it
    ''' writes the base colour directly, so there is no TranslateColor pass and no ForeColorChange
    ''' event.
    ''' </summary>
    Public Sub SetPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
		
        m_DrawStyle = lDrawStyle
        m_DrawWidth = lDrawWidth
        MyBase.ForeColor = lForeColor
        SetCurrentPen(lDrawStyle, lDrawWidth, lForeColor)
    End Sub
    ''' <summary>
    ''' Creates the helpers, resets scaling to 1, builds the bitmap DC and then applies the default
    ''' properties. The defaults go through the property setters while fStart is still False, so
    ''' they raise change events and the BackColor setter refreshes the control.
    ''' </summary>
    Private Sub UserControl_Initialize()
		If oGraphNet Is Nothing Then oGraphNet = CreateGraphics()
		
        oMath = New Cyrazo.avMath.cCyrazoMath
        fIsScale = False
        m_ScaleFactor = 1
        CreateBMPHandle()
        UserControl_InitProperties()

    End Sub
	
    ''' <summary>
    ''' Takes the cursor line off the screen by drawing the stored segment once more in DrawMode 10,
    ''' the mode DrawRulerLine used, and then forgets it. The previous DrawMode is restored
    ''' afterwards.
    ''' </summary>
    Public Sub DeleteRulerLine()
		Dim oldDrawMode As Integer
		Dim ret As Integer
		If Not fStart Or Not Enabled Then Exit Sub
		oldDrawMode = DrawMode
        DrawMode = 10
		If fFirst Then
            ret = mLine(m_hDC, Oldx1, Oldy1, Oldx2, Oldy2)
		End If
		Oldx1 = 0
		Oldx2 = 0
		Oldy1 = 0
		Oldy2 = 0
		fFirst = False
		DrawMode = oldDrawMode
	End Sub

    ''' <summary>
    ''' Moves the cursor line on the screen DC. It first redraws the previous segment in DrawMode 10
    ''' to remove it, then draws a full-height line at x for X rulers or a full-width line at y for
    ''' Y rulers, and records that segment. With Orientation_None nothing new is drawn, but a
    ''' zero-length segment at (0,0) is recorded and fFirst becomes True.
    ''' </summary>
    Public Sub DrawRulerLine(ByRef x As Integer, ByRef y As Integer)
		Dim lX1, lX2, lY1, lY2 As Integer
		Dim oldDrawMode As Integer
		Dim lret As Boolean
		If Not fStart Or Not Enabled Then Exit Sub
		
		oldDrawMode = DrawMode
        DrawMode = 10
		If fFirst Then
            lret = mLine(m_hDC, Oldx1, Oldy1, Oldx2, Oldy2)
		End If
		If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
			lX1 = x
			lX2 = x
			lY1 = 0
			lY2 = Height
            lret = mLine(m_hDC, lX1, lY1, lX2, lY2)
		ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
			lX1 = 0
			lX2 = Width
			lY1 = y
			lY2 = y
            lret = mLine(m_hDC, lX1, lY1, lX2, lY2)
		End If
		Oldx1 = lX1
		Oldx2 = lX2
		Oldy1 = lY1
		Oldy2 = lY2
		fFirst = True
		DrawMode = oldDrawMode
	End Sub
	
    ''' <summary>
    ''' Every paint rebuilds the whole ruler in the bitmap and copies it over the window, which also
    ''' removes any cursor line.
    ''' </summary>
    Private Sub cMibeMex_Paint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ReDraw()

    End Sub
    ''' <summary>
    ''' Draws every tick and label into the bitmap DC for the current range and step; it does
    ''' nothing before fStart or while disabled. For an X ruler each tick runs from the edge of the
    ''' cross range to its middle, with its label starting at the tick's x position. A Y ruler does
    ''' the same rotated, with labels turned by escapement 900, that is 90 degrees in the
    ''' tenths-of-a-degree unit of LOGFONT.
    ''' </summary>
    Private Sub DrawRuler()
        If Not fStart Or Not Enabled Then Exit Sub
        Dim lTxt As String
        Dim lFname As String
        Dim lTxtEscapement, lTxtWeight As Integer
        Dim lTxtWidth, lTxtHeight As Integer
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrikeOut As Boolean
        Dim lCharSet As Integer
        '
        Dim TstLinePos As Integer
        Dim ret As Integer
        '
        Dim lWidth, lHeight As Integer
        lWidth = Width
        lHeight = Height
        ' Maps the world rectangle (xMin, yMin)-(xMax, yMax) onto the control's pixel size; all
        ' PointToLong calls below depend on it.
        oZoom.SetZoomFactor(lWidth, lHeight, m_xMin, m_yMin, m_xMax, m_yMax)

        lFname = FontName
        If FontBold Then
            lTxtWeight = c_BoldText
        Else
            lTxtWeight = c_NormalText
        End If
        fItalic = FontItalic
        fUnderline = FontUnderline
        fStrikeOut = FontStrikethrough
        lCharSet = FontCharset

        ' A zero lfWidth lets the font mapper choose the character width from the height.
        lTxtWidth = 0

        Dim z, w, z1, w1 As Single
        Dim zLoop, wLoop As Single
        Dim x1, y1, x2, y2 As Integer
        Dim lxMin As Single
        Dim lyMin As Single
        Dim lxMax As Single
        Dim lyMax As Single

        lxMin = m_xMin
        lyMin = m_yMin
        lxMax = m_xMax
        lyMax = m_yMax
        ' The loop bounds go through DoStrogXY with the current steps before they are used as the
        ' start and end of the tick loop.
        DoStrogXY(lxMin, lyMin, m_xStep, m_yStep)
        DoStrogXY(lxMax, lyMax, m_xStep, m_yStep)

        Dim k1 As Short
        Dim ftr As Single
        Dim sftr As String
        ' ftr counts the digits after the decimal point of the step and sets how many decimals
        ' UsingText gives each label; for example Str(2.5) trims to "2.5", InStr finds the point
        ' at 2, and ftr = 3 - 2 = 1.
        If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
            sftr = LTrim(Str(m_xStep))
            k1 = InStr(sftr, ".")
            If 0 <> k1 Then
                ftr = Len(sftr) - k1
            Else
                ftr = 0
            End If
            ' With a step of 0 this loop would never advance, so a step must be set by
            ' SetRulerDimensions or AutoStep before fStart allows drawing.
            For zLoop = lxMin To lxMax Step m_xStep
                z = zLoop
                z1 = zLoop
                ' X_Up ticks start at yMin and reach the middle of the y range; for example, with
                ' y from 0 to 10 the tick runs from w = 0 to w1 = 5. X_Down ticks mirror this from
                ' yMax.
                If Orientation = MibeMexOrientation.Orientation_X_Up Then
                    w = m_yMin
                    w1 = m_yMin + (m_yMax - m_yMin) / 2
                Else
                    w = m_yMax
                    w1 = m_yMax - (m_yMax - m_yMin) / 2
                End If
                DoStrogXY(z, w, m_xStep, m_yStep)
                DoStrogXY(z1, w1, m_xStep, m_yStep)
                ' The cross coordinates are set again after DoStrogXY so that only the along-axis
                ' values it returns are used; each tick keeps to the ruler's edge.
                If Orientation = MibeMexOrientation.Orientation_X_Up Then
                    w = m_yMin
                    w1 = m_yMin + (m_yMax - m_yMin) / 2
                Else
                    w = m_yMax
                    w1 = m_yMax - (m_yMax - m_yMin) / 2
                End If
                oZoom.PointToLong(z, w, x1, y1)
                oZoom.PointToLong(z1, w1, x2, y2)
                ret = mLine(hdc, x1, y1, x2, y2)
                ' Labels are half the control's height plus one pixel; for example, a height of 30
                ' gives 16, and a very small control still gets at least 1.
                lTxtHeight = CInt(Height / 2 + 1)
                If 0 >= lTxtHeight Then lTxtHeight = 1
                UsingText(ftr, zLoop, lTxt)
                TstLinePos = x1
                ' X_Up labels sit at the top; X_Down labels start at lTxtHeight - 1, for example
                ' 15 when the height is 30.
                If Orientation = MibeMexOrientation.Orientation_X_Up Then
                    y1 = 0
                Else
                    y1 = lTxtHeight - 1
                End If
                lTxtEscapement = 0
                ret = mText(lTxt, lFname, TstLinePos, y1, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet)
            Next
        ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
            ' Reading m_xStep gives the Y step too, because both step fields always hold the same
            ' value.
            sftr = LTrim(Str(m_xStep))
            k1 = InStr(sftr, ".")
            If 0 <> k1 Then
                ftr = Len(sftr) - k1
            Else
                ftr = 0
            End If
            For wLoop = lyMin To lyMax Step m_yStep
                ' Y_Left ticks start at xMax and run to the middle of the x range; Y_Right ticks
                ' start at xMin.
                If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                    z = m_xMax
                    z1 = m_xMax - (m_xMax - m_xMin) / 2
                Else
                    z = m_xMin
                    z1 = m_xMin + (m_xMax - m_xMin) / 2
                End If
                w = wLoop
                w1 = wLoop
                DoStrogXY(z, w, m_xStep, m_yStep)
                DoStrogXY(z1, w1, m_xStep, m_yStep)
                If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                    z = m_xMax
                    z1 = m_xMax - (m_xMax - m_xMin) / 2
                Else
                    z = m_xMin
                    z1 = m_xMin + (m_xMax - m_xMin) / 2
                End If
                ' Only the Y ruler maps its points with OriginTopLeft.
                oZoom.OriginDownLeft = OriginTopLeft
                oZoom.PointToLong(z, w, x1, y1)
                oZoom.PointToLong(z1, w1, x2, y2)
                oZoom.OriginDownLeft = False
                ret = mLine(hdc, x1, y1, x2, y2)
                ' For Y rulers the label size comes from the control's width, because the rotated
                ' text runs along the height.
                lTxtHeight = CInt(Width / 2 + 1)
                If 0 >= lTxtHeight Then lTxtHeight = 1
                UsingText(ftr, wLoop, lTxt)
                TstLinePos = y1
                If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                    x1 = 0
                Else
                    x1 = lTxtHeight - 1
                End If
                ' Y_Left labels start at x = 0 and Y_Right labels at lTxtHeight - 1; TstLinePos
                ' puts each label on its tick's y position.
                lTxtEscapement = 900
                ret = mText(lTxt, lFname, x1, TstLinePos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet)
            Next
        End If

    End Sub
	
    ''' <summary>
    ''' Sets the ruler range and, optionally, its step, and enables drawing. A step of 0 or less
    ''' keeps the current step, or computes a new one through AutoStep when any bound has changed.
    ''' Both step fields receive the same value, and the control refreshes only when a bound or the
    ''' step actually changed.
    ''' </summary>
    Public Sub SetRulerDimensions(ByRef xmin As Single, ByRef ymin As Single, ByRef xmax As Single, ByRef ymax As Single, Optional ByVal xyStep As Single = 0)
        Dim lNeedUp As Boolean
        lNeedUp = False
        ' From here on, the control draws and forwards input, and the property change events stop.
        fStart = True
        If m_xMin <> xmin Then lNeedUp = True
        m_xMin = xmin
        If m_yMin <> ymin Then lNeedUp = True
        m_yMin = ymin
        If m_xMax <> xmax Then lNeedUp = True
        m_xMax = xmax
        If m_yMax <> ymax Then lNeedUp = True
        m_yMax = ymax
        If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
            ' For example, a first call with (0, 0, 100, 10) and no step changes every bound, so
            ' AutoStep runs and its m_xStep becomes the step.
            If xyStep <= 0 Then
                If lNeedUp Then AutoStep()
                xyStep = m_xStep
            End If
            ' A step equal to the current one does not by itself cause a refresh.
            If m_xStep <> xyStep Then lNeedUp = True
            m_xStep = xyStep
            m_yStep = xyStep
        ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
            If xyStep <= 0 Then
                If lNeedUp Then AutoStep()
                xyStep = m_yStep
            End If
            If m_yStep <> xyStep Then lNeedUp = True
            m_yStep = xyStep
            m_xStep = xyStep
        End If
        ' With Orientation_None neither branch runs, so the steps stay as they were and only bound
        ' changes trigger the refresh.
        If lNeedUp Then Refresh()
        ' These values are recorded whether or not anything changed, so GetAutoStep compares
        ' against the latest call.
        OldStepX = m_xStep
        OldStepY = m_yStep
        OldDx = xmax - xmin
        OldDy = ymax - ymin
    End Sub
	
    ''' <summary>
    ''' Returns the step the ruler would use for a proposed range without changing the ruler. The
    ''' range fields are swapped in temporarily, a step is chosen, and then the range, the steps and
    ''' the oZoom mapping are all restored. For Orientation_None it returns 0.
    ''' </summary>
    Public Function GetAutoStep(ByRef xmin As Single, ByRef ymin As Single, ByRef xmax As Single, ByRef ymax As Single) As Single
        Dim xyStep As Single
        Dim oStepX As Single
        Dim oStepY As Single
        Dim oxmin, oymin As Single
        Dim oxmax, oymax As Single
        oStepX = m_xStep
        oStepY = m_yStep
        oxmin = m_xMin
        oymin = m_yMin
        oxmax = m_xMax
        oymax = m_yMax
        m_xMin = xmin
        m_yMin = ymin
        m_xMax = xmax
        m_yMax = ymax
        ' When the span along the axis equals the span of the last SetRulerDimensions call, the
        ' old step is reused without measuring text. For example, after a call with 0 to 100,
        ' asking for 50 to 150 returns the step stored then.
        If OldDx = xmax - xmin And (Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down) Then
            m_xStep = OldStepX
        ElseIf OldDy = ymax - ymin And (Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right) Then 
            m_yStep = OldStepY
        Else
            AutoStep()
        End If
        If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
            xyStep = m_xStep
        ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
            xyStep = m_yStep
        End If
        ' AutoStep overwrites both steps and the zoom mapping, so these restores and the
        ' SetZoomFactor below are needed to leave the displayed ruler untouched.
        m_xStep = oStepX
        m_yStep = oStepY
        m_xMin = oxmin
        m_yMin = oymin
        m_xMax = oxmax
        m_yMax = oymax
        Dim lWidth, lHeight As Integer
        lWidth = Width
        lHeight = Height
        oZoom.SetZoomFactor(lWidth, lHeight, m_xMin, m_yMin, m_xMax, m_yMax)
        GetAutoStep = xyStep
    End Function
	
    ''' <summary>
    ''' Chooses m_xStep and m_yStep for the current range by measuring label sizes in the bitmap DC.
    ''' The step starts at an increment and grows by that increment whenever a label would run into
    ''' the one before it. If TrySmallerOn is set, the increment is halved while the labels would
    ''' fit more ticks than the range gives. The oZoom mapping is left set to the current range.
    ''' </summary>
    Private Sub AutoStep()
        Dim lFname As String
        Dim lTxt, lTxtMax As String
        Dim lTxtEscapement, lTxtWeight As Integer
        Dim lTxtHeight As Integer
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrikeOut As Boolean
        Dim lCharSet As Integer
        '
        Dim TstLinePos As Integer
        '
        Dim lWidth, lHeight As Integer
        '
        Dim z, w, z1, w1 As Single
        Dim zLoop, wLoop As Single
        Dim x1, y1, x2, y2 As Integer
        Dim lxMin As Single
        Dim lyMin As Single
        Dim lxMax As Single
        Dim lyMax As Single
        Dim lTxtWidthReal, lTxtHeightReal As Integer
        Dim lXStep As Single
        Dim ixLeft As Integer
        Dim k1 As Short
        Dim ftr As Single
        Dim sftr As String
        Dim fIsChanged As Boolean

        Dim LastEndX As Integer
        '
        lXStep = 1
        '
        m_xStep = 0
        ' Both steps start at 0, so the first pass of the outer loop makes the step equal to the
        ' increment.
        m_yStep = 0
        lWidth = Width
        lHeight = Height
        oZoom.SetZoomFactor(lWidth, lHeight, m_xMin, m_yMin, m_xMax, m_yMax)
        Dim lw1 As Single, lw2 As Single
        ' The first increment comes from the span along the ruler's axis. For example, 0 to 1000
        ' gives Int(5) + 1 = 6, and the first pass tries a step of 6.
        lw1 = (m_xMax - m_xMin) / 200
        lw2 = (m_yMax - m_yMin) / 200
        If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
            lXStep = Int(lw1) + 1
        Else
            lXStep = Int(lw2) + 1
        End If
        lFname = FontName
        If FontBold Then
            lTxtWeight = c_BoldText
        Else
            lTxtWeight = c_NormalText
        End If
        fItalic = FontItalic
        fUnderline = FontUnderline
        fStrikeOut = FontStrikethrough
        lCharSet = FontCharset

        ' Each pass of the outer loop raises the step by one increment before measuring again.
        lTxtEscapement = 0
        ' The outer loop ends when a branch sets fIsChanged. With Orientation_None no step is
        ' computed.
        Do While Not fIsChanged
            lxMin = m_xMin
            lyMin = m_yMin
            lxMax = m_xMax
            lyMax = m_yMax
            If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
                ' Each pass starts from the step reached so far; a jump back to the loop head
                ' through Continue Do below comes here and adds another increment.
                m_xStep = m_xStep + lXStep
                m_yStep = m_xStep
                Do
                    ' The decimals come from the increment; halving it, for example from 1 to 0.5,
                    ' gives one decimal.
                    sftr = LTrim(Str(lXStep))
                    k1 = InStr(sftr, ".")
                    If 0 <> k1 Then
                        ftr = Len(sftr) - k1
                    Else
                        ftr = 0
                    End If
                    DoStrogXY(lxMin, lyMin, m_xStep, m_yStep)
                    DoStrogXY(lxMax, lyMax, m_xStep, m_yStep)
                    ' Whichever of the first and last labels is longer is measured as the widest
                    ' expected label.
                    UsingText(ftr, lxMin, lTxt)
                    UsingText(ftr, lxMax, lTxtMax)
                    If Len(lTxtMax) > Len(lTxt) Then lTxt = lTxtMax
                    lTxtHeight = CInt(Height / 2 + 1)
                    If 0 >= lTxtHeight Then lTxtHeight = 1
                    TstLinePos = 0
                    Call mTextDxDy(lTxt, lFname, lTxtHeight, TstLinePos, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, lTxtWidthReal, lTxtHeightReal)
                    If 0 = lTxtWidthReal Then lTxtWidthReal = 1
                    If 0 = lTxtHeightReal Then lTxtHeightReal = 1
                    If Not TrySmallerOn Then Exit Do
                    Dim lNumberOfText As Integer
                    Dim lNumberOfStep As Integer
                    ' lNumberOfText estimates how many labels fit across the width. For example, a
                    ' width of 400 px and a 20 px label "100" give Int(400 / 20) / 3, so
                    ' CInt(6.67) is 7. lNumberOfStep is the number of steps in the range at the
                    ' current step.
                    lNumberOfText = CInt(Int(lWidth / lTxtWidthReal) / Len(lTxt))
                    lNumberOfStep = CInt(Int((lxMax - lxMin) / m_xStep))
                    ' When there are fewer steps than label slots, the increment is halved and
                    ' becomes the new step. For example, a range of 10 with step 1 gives 10 steps;
                    ' against 40 slots, the step drops to 0.5 and the test runs again with the
                    ' longer labels. A step count of 0 ends the test.
                    If lNumberOfStep < lNumberOfText And 0 <> lNumberOfStep Then
                        m_xStep = m_xStep - lXStep
                        m_yStep = m_xStep
                        lXStep = lXStep / 2
                        m_xStep = lXStep
                        m_yStep = m_xStep

                    Else
                        Exit Do
                    End If
                Loop
                ' Walks the ticks at the chosen step, checking each label's left edge against the
                ' end of the previous label plus a gap one label wide.
                LastEndX = 0
                For zLoop = lxMin To lxMax Step m_xStep
                    z = zLoop
                    z1 = zLoop
                    If Orientation = MibeMexOrientation.Orientation_X_Up Then
                        w = m_yMin
                        w1 = m_yMin + (m_yMax - m_yMin) / 2
                    Else
                        w = m_yMax
                        w1 = m_yMax - (m_yMax - m_yMin) / 2
                    End If
                    DoStrogXY(z, w, m_xStep, m_yStep)
                    DoStrogXY(z1, w1, m_xStep, m_yStep)
                    If Orientation = MibeMexOrientation.Orientation_X_Up Then
                        w = m_yMin
                        w1 = m_yMin + (m_yMax - m_yMin) / 2
                    Else
                        w = m_yMax
                        w1 = m_yMax - (m_yMax - m_yMin) / 2
                    End If
                    oZoom.PointToLong(z, w, x1, y1)
                    oZoom.PointToLong(z1, w1, x2, y2)
                    lTxtHeight = CInt(Height / 2 + 1)
                    If 0 >= lTxtHeight Then lTxtHeight = 1
                    TstLinePos = 0
                    ixLeft = x1
                    ' An overlap jumps to the next pass of the outer Do While, because the inner
                    ' Do has already ended; fIsChanged is still False there, so the step grows by
                    ' one increment and the measuring repeats. For example, ticks 30 px apart with
                    ' 20 px labels end the first label at 0 + 40 = 40, which is past 30.
                    If zLoop <> lxMin And LastEndX > ixLeft Then
                        Continue Do
                    End If
                    UsingText(ftr, zLoop, lTxt)
                    If Orientation = MibeMexOrientation.Orientation_X_Up Then
                        y1 = 0
                    Else
                        y1 = lTxtHeight - 1
                    End If
                    lTxtEscapement = 0
                    Call mTextDxDy(lTxt, lFname, lTxtHeight, TstLinePos, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, lTxtWidthReal, lTxtHeightReal)

                    If 0 = lTxtWidthReal Then lTxtWidthReal = 1
                    If 0 = lTxtHeightReal Then lTxtHeightReal = 1
                    ' LastEndX is the label's left edge plus twice its width, so neighbouring
                    ' labels keep at least one label width of space.
                    LastEndX = ixLeft + 2 * lTxtWidthReal
                Next
                fIsChanged = True
            ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
                ' Same search for Y rulers: the label slots are counted along the height, and
                ' pixel y falls as the value rises.
                m_yStep = m_yStep + lXStep
                m_xStep = m_yStep
                Do
                    sftr = LTrim(Str(lXStep))
                    k1 = InStr(sftr, ".")
                    If 0 <> k1 Then
                        ftr = Len(sftr) - k1
                    Else
                        ftr = 0
                    End If
                    DoStrogXY(lxMin, lyMin, m_xStep, m_yStep)
                    DoStrogXY(lxMax, lyMax, m_xStep, m_yStep)
                    UsingText(ftr, lyMin, lTxt)
                    UsingText(ftr, lyMax, lTxtMax)
                    If Len(lTxtMax) > Len(lTxt) Then lTxt = lTxtMax
                    lTxtHeight = CInt(Width / 2 + 1)
                    If 0 >= lTxtHeight Then lTxtHeight = 1
                    TstLinePos = 0
                    lTxtEscapement = 900
                    Call mTextDxDy(lTxt, lFname, lTxtHeight, TstLinePos, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, lTxtWidthReal, lTxtHeightReal)
                    If 0 = lTxtWidthReal Then lTxtWidthReal = 1
                    If 0 = lTxtHeightReal Then lTxtHeightReal = 1
                    If Not TrySmallerOn Then Exit Do
                    Dim lNumberOfText As Integer
                    Dim lNumberOfStep As Integer
                    lNumberOfText = CInt(Int(lHeight / lTxtHeightReal) / Len(lTxt))
                    ' The step count is doubled here, so halving starts only when the labels leave
                    ' room for more than twice the number of steps.
                    lNumberOfStep = CInt(2 * Int((lyMax - lyMin) / m_yStep))
                    If lNumberOfStep < lNumberOfText And 0 <> lNumberOfStep Then
                        m_yStep = m_yStep - lXStep
                        m_xStep = m_yStep
                        lXStep = lXStep / 2
                        m_yStep = lXStep
                        m_xStep = m_yStep
                    Else
                        Exit Do
                    End If
                Loop
                LastEndX = 0
                For wLoop = lyMin To lyMax Step m_yStep
                    If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                        z = m_xMax
                        z1 = m_xMax - (m_xMax - m_xMin) / 2
                    Else
                        z = m_xMin
                        z1 = m_xMin + (m_xMax - m_xMin) / 2
                    End If
                    w = wLoop
                    w1 = wLoop
                    DoStrogXY(z, w, m_xStep, m_yStep)
                    DoStrogXY(z1, w1, m_xStep, m_yStep)
                    If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                        z = m_xMax
                        z1 = m_xMax - (m_xMax - m_xMin) / 2
                    Else
                        z = m_xMin
                        z1 = m_xMin + (m_xMax - m_xMin) / 2
                    End If
                    oZoom.PointToLong(z, w, x1, y1)
                    oZoom.PointToLong(z1, w1, x2, y2)
                    lTxtHeight = CInt(Width / 2 + 1)
                    If 0 >= lTxtHeight Then lTxtHeight = 1
                    TstLinePos = 0
                    ixLeft = y1
                    ' Tick y positions fall as the loop moves up the range, so an overlap shows as
                    ' the next tick lying below LastEndX; the gap here is three label heights.
                    If wLoop <> lyMin And LastEndX < ixLeft Then
                        Continue Do
                    End If
                    ' These labels use VB6.Format with an empty pattern instead of UsingText, so
                    ' ftr does not affect this overlap test.
                    lTxt = VB6.Format(wLoop, "")
                    If Orientation = MibeMexOrientation.Orientation_Y_Left Then
                        x1 = 0
                    Else
                        x1 = lTxtHeight - 1
                    End If
                    lTxtEscapement = 900
                    Call mTextDxDy(lTxt, lFname, lTxtHeight, TstLinePos, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, lTxtWidthReal, lTxtHeightReal)
                    If 0 = lTxtWidthReal Then lTxtWidthReal = 1
                    If 0 = lTxtHeightReal Then lTxtHeightReal = 1
                    LastEndX = ixLeft - 3 * lTxtHeightReal
                Next
                fIsChanged = True
            Else
                fIsChanged = True
            End If
        Loop
    End Sub
	
    ''' <summary>
    ''' Returns the stored range and the step for the current orientation; with Orientation_None,
    ''' xyStep is left as the caller passed it.
    ''' </summary>
    Public Sub GetRulerDimensions(ByRef xmin As Single, ByRef ymin As Single, ByRef xmax As Single, ByRef ymax As Single, ByRef xyStep As Single)
        xmin = m_xMin
        ymin = m_yMin
        xmax = m_xMax
        ymax = m_yMax
        If Orientation = MibeMexOrientation.Orientation_X_Up Or Orientation = MibeMexOrientation.Orientation_X_Down Then
            xyStep = m_xStep
        ElseIf Orientation = MibeMexOrientation.Orientation_Y_Left Or Orientation = MibeMexOrientation.Orientation_Y_Right Then 
            xyStep = m_yStep
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the ruler at once. Before SetRulerDimensions it only clears the bitmap and copies
    ''' it to the screen; while disabled it does nothing. Otherwise it clears the bitmap, draws the
    ''' ruler and copies it through ReDraw, which clears and draws again. The copy covers the
    ''' screen, so any cursor line is gone, and fFirst is reset to match.
    ''' </summary>
    Public Overrides Sub Refresh()
        Dim oldDrawMode As Integer
        Dim ret As Integer

        fFirst = False
        If Not fStart Then
            Call Cls()
            Call ReDraw()
            Exit Sub
        End If
        If Not Enabled Then Exit Sub
        Call Cls()
        DrawRuler()
        oldDrawMode = DrawMode
        DrawMode = 10
        If fFirst Then
            ret = mLine(m_hDC, Oldx1, Oldy1, Oldx2, Oldy2)
        End If
        DrawMode = oldDrawMode
        ReDraw()
    End Sub
    ''' <summary>
    ''' Frees the bitmap DC, drops the scale matrix and the math helper, and gives back the screen
    ''' HDC before disposing of the Graphics object it came from.
    ''' </summary>
    Private Sub UserControl_Terminate()
        If 0 <> m_BmpDC Then
            DeleteBmpDC()
        End If
        fIsScale = False
        m_ScaleFactor = 1
        mat2d = Nothing
        oMath = Nothing
        ' The screen DC taken in MyHdc goes back before its Graphics.
        If m_hDCNet <> IntPtr.Zero Then oGraphNet.ReleaseHdc(m_hDCNet)
        If oGraphNet IsNot Nothing Then oGraphNet.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds the bitmap at the new size. When the orientation is still None after the first
    ''' resize, it is chosen from the shape of the control; for example, a control 30 wide and 400
    ''' tall becomes Orientation_Y_Left.
    ''' </summary>
    Private Sub cMibeMex_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        CreateBMPHandle()
        If Orientation = MibeMexOrientation.Orientation_None And Not fNewCtrl Then
            fNewCtrl = False
            If Width < Height Then
                Orientation = MibeMexOrientation.Orientation_Y_Left
            Else
                Orientation = MibeMexOrientation.Orientation_X_Up
            End If
        End If
        fNewCtrl = False
    End Sub

    ''' <summary>
    ''' Defaults start with Orientation_None and fNewCtrl set, so the first Resize leaves the
    ''' orientation unset and a later resize chooses it.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        FontName = "Arial"
        Orientation = MibeMexOrientation.Orientation_None
        Enabled = True
        BackColor = System.Drawing.Color.Silver
        ForeColor = System.Drawing.Color.Black
        fNewCtrl = True
        OriginTopLeft = False
        BorderStyle = Windows.Forms.BorderStyle.Fixed3D
    End Sub
	
    ''' <summary>
    ''' The palette index is not used: every call returns ForeColor as an OLE colour, so all helpers
    ''' draw in the current foreground colour.
    ''' </summary>
    Private Function GetPalColor(ByRef atr As Short) As Integer
        GetPalColor = System.Drawing.ColorTranslator.ToOle(ForeColor)
    End Function
	
    ''' <summary>
    ''' Fills mat2d, with indices 0 to 3 in each dimension, with equal x and y scaling by
    ''' ScaleFactor through oMath. A nonzero sing value from the builder counts as success.
    ''' </summary>
    Private Function CreateScaleMat() As Boolean
        Dim sing As Short
        Dim lScale As Single
        ReDim mat2d(3, 3)
        lScale = ScaleFactor
        oMath.Scale2dMat(lScale, lScale, 0, 0, sing, mat2d)
        If 0 <> sing Then
            CreateScaleMat = True
        End If
    End Function
	
    ''' <summary>
    ''' Transforms a point through mat2d only while scaling is on, then rounds with CInt, which
    ''' rounds halves to even; for example, scale 1.5 turns x = 3 into 4.5 and then 4.
    ''' </summary>
    Private Sub ScaleXY(ByRef x As Integer, ByRef y As Integer)
        Dim lx, ly As Single
        If Not fIsScale Then Exit Sub
        lx = x
        ly = y
        oMath.Transform2xy(lx, ly, mat2d)
        x = CInt(lx)
        y = CInt(ly)
    End Sub
	
    ''' <summary>
    ''' Draws one label into the bitmap DC with a GDI font built from the given LOGFONT fields, in
    ''' transparent background mode. The font, text colour and background mode are restored
    ''' afterwards, and the temporary font is deleted. It returns True only after TextOut has run;
    ''' when disabled, when the name or text is Nothing, or when the font cannot be created, it
    ''' returns False.
    ''' </summary>
    Private Function mDrawText(ByRef sText As String, ByRef sFontName As String, ByVal xPos As Integer, ByVal yPos As Integer, ByVal TxtHeight As Integer, ByVal TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef lRulerColor As System.Drawing.Color, ByRef fIsSel As Boolean) As Boolean

        Dim ret As Integer
        Dim lgfont As LibApi.LOGFONT
        Dim hFontPrev As Integer
        Dim hFont As Integer
        Dim sName() As Byte
        Dim cindex As Integer
        Dim i As Integer
        Dim lc As Integer
        Dim lOldTextColor As Integer
        Dim lOldBkMode As Integer
        '
        On Error GoTo EH
        '
        If Not Enabled Then
            Exit Function
        End If
        If sFontName = Nothing Then
            Exit Function
        End If
        If sText = Nothing Then
            Exit Function
        End If
        '
        ScaleXY(xPos, yPos)
        ' The font height and width are scaled through the same matrix as the position, so labels
        ' grow with ScaleFactor.
        ScaleXY(TxtHeight, TxtWidth)
        '
        lgfont.lfHeight = TxtHeight
        lgfont.lfWidth = TxtWidth
        lgfont.lfEscapement = TxtEscapement
        lgfont.lfWeight = TxtWeight

        If fItalic Then
            lgfont.lfItalic = 1
        End If
        If fUnderline Then
            lgfont.lfUnderline = 1
        End If
        If fStrikeOut Then
            lgfont.lfStrikeOut = 1
        End If
        lgfont.lfOutPrecision = 0
        lgfont.lfClipPrecision = 0
        lgfont.lfQuality = 0
        lgfont.lfPitchAndFamily = 0
        ' A charset of -1 is replaced by 1; any other value must fit in a Byte, or CByte raises an
        ' error that the handler below catches.
        If lCharSet = -1 Then
            lgfont.lfCharSet = 1
        Else
            lgfont.lfCharSet = CByte(lCharSet)
        End If
        ' The face name is converted to ANSI bytes with a terminating null and copied byte by byte
        ' into the fixed face-name fields; bytes past index 31 are ignored by the Select Case.
        sName = modUpgradeFunctions.StrConv(sFontName & vbNullChar, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)

        cindex = UBound(sName)
        For i = 0 To cindex
            Select Case i
                Case 0
                    lgfont.lfFacename0 = sName(i)
                Case 1
                    lgfont.lfFacename1 = sName(i)
                Case 2
                    lgfont.lfFacename2 = sName(i)
                Case 3
                    lgfont.lfFacename3 = sName(i)
                Case 4
                    lgfont.lfFacename4 = sName(i)
                Case 5
                    lgfont.lfFacename5 = sName(i)
                Case 6
                    lgfont.lfFacename6 = sName(i)
                Case 7
                    lgfont.lfFacename7 = sName(i)
                Case 8
                    lgfont.lfFacename8 = sName(i)
                Case 9
                    lgfont.lfFacename9 = sName(i)
                Case 10
                    lgfont.lfFacename10 = sName(i)
                Case 11
                    lgfont.lfFacename11 = sName(i)
                Case 12
                    lgfont.lfFacename12 = sName(i)
                Case 13
                    lgfont.lfFacename13 = sName(i)
                Case 14
                    lgfont.lfFacename14 = sName(i)
                Case 15
                    lgfont.lfFacename15 = sName(i)
                Case 16
                    lgfont.lfFacename16 = sName(i)
                Case 17
                    lgfont.lfFacename17 = sName(i)
                Case 18
                    lgfont.lfFacename18 = sName(i)
                Case 19
                    lgfont.lfFacename19 = sName(i)
                Case 20
                    lgfont.lfFacename20 = sName(i)
                Case 21
                    lgfont.lfFacename21 = sName(i)
                Case 22
                    lgfont.lfFacename22 = sName(i)
                Case 23
                    lgfont.lfFacename23 = sName(i)
                Case 24
                    lgfont.lfFacename24 = sName(i)
                Case 25
                    lgfont.lfFacename25 = sName(i)
                Case 26
                    lgfont.lfFacename26 = sName(i)
                Case 27
                    lgfont.lfFacename27 = sName(i)
                Case 28
                    lgfont.lfFacename28 = sName(i)
                Case 29
                    lgfont.lfFacename29 = sName(i)
                Case 30
                    lgfont.lfFacename30 = sName(i)
                Case 31
                    lgfont.lfFacename31 = sName(i)
            End Select
        Next i
        hFont = LibApi.CreateFontIndirect(lgfont)
        If hFont = 0 Then
            Exit Function
        End If
        ' The colour is snapped to the nearest colour the bitmap DC can show before it is used as
        ' the text colour.
        lRulerColor = System.Drawing.ColorTranslator.FromOle(LibApi.GetNearestColor(hdc, System.Drawing.ColorTranslator.ToOle(lRulerColor)))
        lOldTextColor = LibApi.SetTextColor(hdc, System.Drawing.ColorTranslator.ToOle(lRulerColor))
        hFontPrev = LibApi.SelectObject(hdc, CType(hFont, System.IntPtr)).ToInt32
        lOldBkMode = LibApi.GetBkMode(hdc)
        ' Transparent mode keeps the label from painting a background box over the ticks; the old
        ' mode is restored only when it was changed.
        If lOldBkMode <> LibApi.TRANSPARENT Then
            lc = LibApi.SetBkMode(hdc, LibApi.TRANSPARENT)
        End If
        lc = LibApi.TextOut(hdc, xPos, yPos, sText, Len(sText))
        lc = LibApi.SelectObject(hdc, hFontPrev).ToInt32
        lc = LibApi.DeleteObject(CType(hFont, System.IntPtr))
        LibApi.SetTextColor(hdc, lOldTextColor)
        If lOldBkMode <> LibApi.TRANSPARENT Then
            lc = LibApi.SetBkMode(hdc, lOldBkMode)
        End If
        Return True
' Reached only on an error, since the success path returns above; the function then returns False
' after the font is freed.
EH:
        If hFont <> 0 Then
            lc = LibApi.DeleteObject(CType(hFont, System.IntPtr))
        End If
    End Function

    ''' <summary>
    ''' Measures the pixel size of a string in a font built the same way as in mDrawText, without
    ''' scaling, by selecting the font into the bitmap DC and calling GetTextExtentPoint32. It
    ''' returns True and sets dx and dy only when that call returns 1.
    ''' </summary>
    Private Function mTextDxDy(ByRef sText As String, ByRef sFontName As String, ByRef TxtHeight As Integer, ByRef TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef dx As Integer, ByRef dy As Integer) As Boolean

        Dim ret As Integer
        Dim lgfont As LibApi.LOGFONT
        Dim hFontPrev As Integer
        Dim hFont As Integer
        Dim sName() As Byte
        Dim cindex As Integer
        Dim i As Integer
        Dim lc As Integer
        Dim myLngSize As Win.Size
        '
        On Error GoTo EH
        '
        dx = 0
        ' Both sizes are cleared first so that callers see 0 on any failure; AutoStep replaces 0
        ' by 1 before dividing by it.
        dy = 0
        If sFontName = Nothing Then
            Exit Function
        End If
        If sText = Nothing Then
            Exit Function
        End If

        lgfont.lfHeight = TxtHeight
        lgfont.lfWidth = TxtWidth
        lgfont.lfEscapement = TxtEscapement
        lgfont.lfWeight = TxtWeight

        If fItalic Then
            lgfont.lfItalic = 1
        End If
        If fUnderline Then
            lgfont.lfUnderline = 1
        End If
        If fStrikeOut Then
            lgfont.lfStrikeOut = 1
        End If
        lgfont.lfOutPrecision = 0
        lgfont.lfClipPrecision = 0
        lgfont.lfQuality = 0
        lgfont.lfPitchAndFamily = 0
        If lCharSet = -1 Then
            lgfont.lfCharSet = 1
        Else
            lgfont.lfCharSet = CByte(lCharSet)
        End If

        sName = modUpgradeFunctions.StrConv(sFontName & vbNullChar, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)

        cindex = UBound(sName)
        For i = 0 To cindex
            Select Case i
                Case 0
                    lgfont.lfFacename0 = sName(i)
                Case 1
                    lgfont.lfFacename1 = sName(i)
                Case 2
                    lgfont.lfFacename2 = sName(i)
                Case 3
                    lgfont.lfFacename3 = sName(i)
                Case 4
                    lgfont.lfFacename4 = sName(i)
                Case 5
                    lgfont.lfFacename5 = sName(i)
                Case 6
                    lgfont.lfFacename6 = sName(i)
                Case 7
                    lgfont.lfFacename7 = sName(i)
                Case 8
                    lgfont.lfFacename8 = sName(i)
                Case 9
                    lgfont.lfFacename9 = sName(i)
                Case 10
                    lgfont.lfFacename10 = sName(i)
                Case 11
                    lgfont.lfFacename11 = sName(i)
                Case 12
                    lgfont.lfFacename12 = sName(i)
                Case 13
                    lgfont.lfFacename13 = sName(i)
                Case 14
                    lgfont.lfFacename14 = sName(i)
                Case 15
                    lgfont.lfFacename15 = sName(i)
                Case 16
                    lgfont.lfFacename16 = sName(i)
                Case 17
                    lgfont.lfFacename17 = sName(i)
                Case 18
                    lgfont.lfFacename18 = sName(i)
                Case 19
                    lgfont.lfFacename19 = sName(i)
                Case 20
                    lgfont.lfFacename20 = sName(i)
                Case 21
                    lgfont.lfFacename21 = sName(i)
                Case 22
                    lgfont.lfFacename22 = sName(i)
                Case 23
                    lgfont.lfFacename23 = sName(i)
                Case 24
                    lgfont.lfFacename24 = sName(i)
                Case 25
                    lgfont.lfFacename25 = sName(i)
                Case 26
                    lgfont.lfFacename26 = sName(i)
                Case 27
                    lgfont.lfFacename27 = sName(i)
                Case 28
                    lgfont.lfFacename28 = sName(i)
                Case 29
                    lgfont.lfFacename29 = sName(i)
                Case 30
                    lgfont.lfFacename30 = sName(i)
                Case 31
                    lgfont.lfFacename31 = sName(i)
            End Select
        Next i
        hFont = LibApi.CreateFontIndirect(lgfont)
        If hFont = 0 Then
            Exit Function
        End If

        hFontPrev = LibApi.SelectObject(hdc, CType(hFont, System.IntPtr)).ToInt32
        ret = LibApi.GetTextExtentPoint32(hdc, sText, Len(sText), myLngSize)
        If ret = 1 Then
            mTextDxDy = True
            dx = myLngSize.cx
            dy = myLngSize.cy
        End If
        lc = LibApi.SelectObject(hdc, hFontPrev).ToInt32
        lc = LibApi.DeleteObject(CType(hFont, System.IntPtr))

        Exit Function
EH:
        If hFont <> 0 Then
            lc = LibApi.DeleteObject(CType(hFont, System.IntPtr))
        End If
    End Function
	
    ''' <summary>
    ''' Clears the bitmap DC to BackColor; it does not touch the screen.
    ''' </summary>
    Private Function Cls() As Boolean
        Cls = ColorCls(hdc, BackColor)
    End Function
    ''' <summary>
    ''' Fills the area from (m_Left, m_Top) to Width + 1 and Height + 1 past it with a brush of the
    ''' nearest colour to crColor, then frees the brush. For example, with a width of 200, a height
    ''' of 30 and zero offsets the rectangle is 0,0-201,31, and FillRect leaves out the right and
    ''' bottom edges, so it covers exactly the bitmap made by CreateBMPHandle.
    ''' </summary>
    Private Function ColorCls(ByRef hTargetDC As Integer, ByVal crColor As System.Drawing.Color) As Boolean
        If 0 = hTargetDC Then Exit Function
        Dim retval As Integer
        Dim lRect As Win.RECT
        Dim lBrushColor As Integer
        Dim nRet As Integer
        Dim fRet As Integer
        lBrushColor = LibApi.GetNearestColor(hTargetDC, System.Drawing.ColorTranslator.ToOle(crColor))

        If 0 <> m_LastBrush Then
            LibApi.DeleteObject(CType(m_LastBrush, System.IntPtr))
            m_LastBrush = 0
        End If
        m_LastBrush = LibApi.CreateSolidBrush(lBrushColor)
        Dim prehwnd As Integer
        prehwnd = LibApi.SelectObject(CType(hTargetDC, System.IntPtr), CType(m_LastBrush, System.IntPtr)).ToInt32

        lRect.Top = m_Top
        lRect.Left = m_Left
        lRect.Right = m_Left + Width + 1
        lRect.Bottom = m_Top + Height + 1
        retval = LibApi.FillRect(hTargetDC, lRect, m_LastBrush)


        ' The previous brush goes back before the new one is deleted, and m_LastBrush is 0 again
        ' after every call.
        nRet = LibApi.SelectObject(CType(hTargetDC, System.IntPtr), CType(prehwnd, System.IntPtr)).ToInt32
        fRet = LibApi.DeleteObject(CType(m_LastBrush, System.IntPtr))
        m_LastBrush = 0
        If retval <> 0 Then
            ColorCls = True
        End If
    End Function
	
    ''' <summary>
    ''' Draws one label in the palette colour for atr, which GetPalColor always turns into
    ''' ForeColor. Assigning ForeColor rebuilds the current pen on each call. It returns False when
    ''' disabled, when there is no bitmap DC or when atr is negative.
    ''' </summary>
    Private Function mText(ByRef sText As String, ByRef sFontName As String, ByRef xPos As Integer, ByRef yPos As Integer, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, Optional ByRef atr As Short = 0, Optional ByRef fIsSel As Boolean = False) As Boolean
		
		If Not Enabled Then Exit Function
		' Default return value
		If 0 = hdc Then Exit Function
		If atr < 0 Then Exit Function
        Dim lRulerColor As System.Drawing.Color
        lRulerColor = System.Drawing.ColorTranslator.FromOle(GetPalColor(atr))
		ForeColor = lRulerColor
        Dim fret As Boolean
        fret = mDrawText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, lRulerColor, fIsSel)
        mText = fret
	End Function
	
    Private Function mLine(ByRef hTargetDC As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, Optional ByRef atr As Short = 0, Optional ByRef fIsSel As Boolean = False) As Boolean
		
		If Not Enabled Then Exit Function
		' Default return value
		
		If 0 = hTargetDC Then Exit Function
		If atr < 0 Then Exit Function
		'
		Dim ret As Integer
		Dim gpoint As modUpgradeFunctions.POINTAPI
		Dim xp, yp As Integer
		'
		If System.Drawing.ColorTranslator.ToOle(ForeColor) <> GetPalColor(atr) Then ForeColor = System.Drawing.ColorTranslator.FromOle(GetPalColor(atr))
		' Selected items are drawn dotted, and the style goes back to solid afterwards; both
		' changes rebuild the pen through DrawStyle.
		If fIsSel Then DrawStyle = LibApi.PS_DOT
		xp = x1
		yp = y1
		' Both endpoints are scaled separately before MoveToEx and LineTo; the function returns
		' True once they have run, whatever GDI reports.
		ScaleXY(xp, yp)
        ret = LibApi.MoveToEx(hTargetDC, xp, yp, gpoint)
		xp = x2
		yp = y2
		ScaleXY(xp, yp)
        ret = LibApi.LineTo(hTargetDC, xp, yp)
		If fIsSel Then DrawStyle = LibApi.PS_SOLID
		'
		mLine = True
		
	End Function
	
    ''' <summary>
    ''' Draws a circle into the bitmap DC as an ellipse in the square around the centre. For
    ''' example, centre (50, 50) with radius 10 gives the box (40, 40)-(60, 60), and the corners are
    ''' scaled separately.
    ''' </summary>
    Private Function mCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, Optional ByRef atr As Short = 0, Optional ByRef fIsSel As Boolean = False) As Boolean
		
		If Not Enabled Then Exit Function
		' Default return value
		
		If 0 = hdc Then Exit Function
		If atr < 0 Then Exit Function
		'
		Dim x1, y1, x2, y2 As Integer
		Dim rad As Short
		'
		If System.Drawing.ColorTranslator.ToOle(ForeColor) <> GetPalColor(atr) Then ForeColor = System.Drawing.ColorTranslator.FromOle(GetPalColor(atr))
		If fIsSel Then DrawStyle = LibApi.PS_DOT
		' CShort raises an overflow error for radii outside the Short range.
		rad = CShort(aR)
		x1 = x11 - aR
		y1 = y11 - rad
		x2 = x11 + aR
		y2 = y11 + rad
		ScaleXY(x1, y1)
		ScaleXY(x2, y2)
        Dim lret As Integer
        lret = LibApi.Ellipse(hdc, x1, y1, x2, y2)
		If fIsSel Then DrawStyle = LibApi.PS_SOLID
		'
		If lret Then
			mCircle = True
		End If
		
	End Function
	
    ''' <summary>
    ''' Same as mCircle with separate horizontal and vertical radii; it returns True only when
    ''' Ellipse reports success.
    ''' </summary>
    Private Function mEllipse(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, Optional ByRef atr As Short = 0, Optional ByRef fIsSel As Boolean = False) As Boolean
		
		If Not Enabled Then Exit Function
		' Default return value
		
		If 0 = hdc Then Exit Function
		If atr < 0 Then Exit Function
		'
		Dim x1, y1, x2, y2 As Integer
		'
		If System.Drawing.ColorTranslator.ToOle(ForeColor) <> GetPalColor(atr) Then ForeColor = System.Drawing.ColorTranslator.FromOle(GetPalColor(atr))
		If fIsSel Then DrawStyle = LibApi.PS_DOT
		x1 = x11 - aR
		y1 = y11 - bR
		x2 = x11 + aR
		y2 = y11 + bR
		ScaleXY(x1, y1)
		ScaleXY(x2, y2)
        Dim lret As Integer
        lret = LibApi.Ellipse(hdc, x1, y1, x2, y2)
		If fIsSel Then DrawStyle = LibApi.PS_SOLID
		'
		If lret Then
			mEllipse = True
		End If
		
	End Function
	
    Private Function mPSet(ByRef x11 As Integer, ByRef y11 As Integer, Optional ByRef atr As Short = 0, Optional ByRef fIsSel As Boolean = False) As Boolean

        If Not Enabled Then Exit Function
        ' Default return value

        If 0 = hdc Then Exit Function
        If atr < 0 Then Exit Function
        ' Draw the pixel
        Dim ARGBColor As Integer
        Dim l_Ret, lx, ly As Integer
        ARGBColor = GetPalColor(atr)
        ' proto. assumes find nearest color:
        ARGBColor = LibApi.GetNearestColor(hdc, ARGBColor)
        lx = x11
        ly = y11
        ScaleXY(lx, ly)
        ' Sets a single pixel directly in the nearest colour, so the current pen, its style and
        ' its width play no part.
        l_Ret = LibApi.SetPixel(hdc, lx, ly, ARGBColor)

        mPSet = True
    End Function
    ''' <summary>
    ''' Arguments for OnMouseMove; Button and Shift hold the VB6-style flags worked out in the mouse
    ''' handlers, and x and y are pixel positions within the control.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("MouseMoveEventArgs_NET.MouseMoveEventArgs")> Public NotInheritable Class MouseMoveEventArgs
        Inherits System.EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            MyBase.New()
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub

    End Class
    <System.Runtime.InteropServices.ProgId("MouseUpEventArgs_NET.MouseUpEventArgs")> Public NotInheritable Class MouseUpEventArgs
        Inherits System.EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            MyBase.New()
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub
    End Class
    <System.Runtime.InteropServices.ProgId("MouseDownEventArgs_NET.MouseDownEventArgs")> Public NotInheritable Class MouseDownEventArgs
        Inherits System.EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            MyBase.New()
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub
    End Class
    <System.Runtime.InteropServices.ProgId("KeyUpEventArgs_NET.KeyUpEventArgs")> Public NotInheritable Class KeyUpEventArgs
        Inherits System.EventArgs
        Public KeyCode As Short
        Public Shift As Short
        Sub New(ByRef KeyCode As Short, ByRef Shift As Short)
            MyBase.New()
            Me.KeyCode = KeyCode
            Me.Shift = Shift
        End Sub
    End Class
    ''' <summary>
    ''' Arguments for OnKeyPress; the field is writable, and the KeyPress handler copies it back
    ''' into the key event, so setting it to 0 swallows the key.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("KeyPressEventArgs_NET.KeyPressEventArgs")> Public NotInheritable Class KeyPressEventArgs
        Inherits System.EventArgs
        Public KeyAscii As Short

        Sub New(ByRef KeyAscii As Short)
            MyBase.New()
            Me.KeyAscii = KeyAscii
        End Sub
    End Class
    <System.Runtime.InteropServices.ProgId("KeyDownEventArgs_NET.KeyDownEventArgs")> Public NotInheritable Class KeyDownEventArgs
        Inherits System.EventArgs
        Public KeyCode As Short
        Public Shift As Short

        Sub New(ByRef KeyCode As Short, ByRef Shift As Short)
            MyBase.New()
            Me.KeyCode = KeyCode
            Me.Shift = Shift
        End Sub
    End Class
End Class

' Draws a console-style command prompt onto the picPrompt child control. It shows finished lines
' kept in a history, then the line being typed, followed by a blinking cursor string. The host
' forwards keystrokes through KeyPressPrompt, which edits the pending input; on Enter it appends
' that input to the history and raises ReturnLine, and PrintLine appends output text the same way.
' History lives in two parallel arrays, one of strings and one of the Y offset each is drawn at,
' plus a running Y for the next line; picPrompt_Paint replays them on every Refresh. Property
' setters store the value, raise a matching change event and mostly call Refresh, while tmrDraw
' toggles the cursor's visibility.
Option Explicit On
Option Strict On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

<System.Drawing.ToolboxBitmapAttribute(GetType(Prompt), "Prompt.ico")> _
Partial Public Class Prompt
	Inherits System.Windows.Forms.UserControl
#Region "Variables"
    Private cPrefix As String
    Private cCursor As String
    Private cInput As String
    Private cLine As Short
    ''' <summary>
    ''' True while the cursor should blink; tmrDraw_Tick toggles fFlash only when this is set.
    ''' </summary>
    Private fDrawCursor As Boolean
    ''' <summary>
    ''' Whether the cursor string is appended in the current paint; it stays True when flashing is
    ''' off, so the cursor then shows steadily.
    ''' </summary>
    Private fFlash As Boolean
    Private cInputEnable As Boolean

    ''' <summary>
    ''' Stores the last typed command by the user.
    ''' </summary>
    ''' <remarks>The value is only set if the user pressed the enter key
    ''' and no ReturnLine handler changed the command.</remarks>
    Private m_LastCommand As String
#End Region


    ''' <summary>
    ''' Parallel to m_CurrentYs: entry i is drawn at Y m_CurrentYs(i). Both are Nothing while the
    ''' history is empty, which pAddToHistory and picPrompt_Paint test for.
    ''' </summary>
    Private m_Commands() As String
    ''' <summary>
    ''' Y offset in pixels of the next row; the pending input line is drawn here.
    ''' </summary>
    Private m_CurrentY As Integer
    Private m_CurrentYs() As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent so picPrompt and tmrDraw exist when the default property
        ' setters touch them.
        UserControl_Initialize()
    End Sub

    ''' <summary>
    ''' Keyboard press event.
    ''' </summary>
    ''' <param name="e">Event arguments.</param>
    Public Sub KeyPressPrompt(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' On an empty input, Len - 1 is -1 and Mid raises; Resume Next then skips the assignment
        ' and the input stays empty.
        On Error Resume Next
        Select Case Asc(e.KeyChar)
            Case 8 'backspace
                If cInputEnable Then cInput = Mid(cInput, 1, Len(cInput) - 1)
            Case 13 'enter
                If cInputEnable Then
                    ' The line is recorded before the event fires, so a handler that calls
                    ' PrintLine adds its output below it.
                    pAddToHistory(cInput)
                    Dim tmp As String = cInput
                    ' A handler that assigns a different value to Command keeps that value
                    ' pending: the comparison sees the change and the Sub exits, skipping the
                    ' clear and the LastCommand update, and the Command setter has already
                    ' refreshed. Assigning e.sCmd only replaces the field in the event args and
                    ' leaves cInput unchanged.
                    RaiseEvent ReturnLine(Me, New ReturnLineEventArgs(cInput))
                    If tmp = cInput Then
                        m_LastCommand = cInput
                        cInput = Nothing
                    Else
                        Exit Sub
                    End If
                End If
            Case Else
                ' Covers every other character, including control characters other than 8 and 13.
                If cInputEnable Then cInput = cInput & e.KeyChar
        End Select

        Refresh()
    End Sub

#Region "Sub Functions"
    ''' <summary>
    ''' Grows both arrays by one, because ReDim Preserve to an upper bound equal to the old length
    ''' adds one slot. It stores the current Y for the new entry, then advances m_CurrentY by the
    ''' measured height of sValue alone, without the prefix. Example: with m_CurrentY 30 and a text
    ''' height of 15, the entry is stored at 30 and the next row starts at 45.
    ''' </summary>
    Private Sub pAddToHistory(ByVal sValue As String)
        Dim gfx As Graphics = CreateGraphics()
        If m_CurrentYs Is Nothing Then
            ReDim m_CurrentYs(0)
            ReDim m_Commands(0)
        Else
            ReDim Preserve m_CurrentYs(m_CurrentYs.Length)
            ReDim Preserve m_Commands(m_Commands.Length)
        End If
        m_CurrentYs(m_CurrentYs.Length - 1) = m_CurrentY
        m_CurrentY = CInt(m_CurrentY + gfx.MeasureString(sValue, picPrompt.Font).Height)
        gfx.Dispose()
        m_Commands(m_Commands.Length - 1) = sValue
    End Sub

    ''' <summary>
    ''' Adds a new row into the internal storage of the control, then
    ''' automatically redraws it.
    ''' </summary>
    ''' <param name="sValue">String to display.</param>
    ''' <remarks>This function filters out any \n or \r characters.</remarks>
    Public Sub PrintLine(ByVal sValue As String)
        ' Removing CR and LF keeps each call to a single measured row.
        sValue = Replace(Replace(sValue, vbCr, vbNullString), vbLf, vbNullString)
        pAddToHistory(sValue)
        Refresh()
    End Sub

    ''' <summary>
    ''' Clears the history and commands.
    ''' </summary>
    Public Sub Clear()
        ' No Refresh here: the cleared history vanishes and the input line returns to the top on
        ' the next repaint.
        m_Commands = Nothing
        m_CurrentYs = Nothing
        m_CurrentY = 0
    End Sub

#End Region


#Region "Events"

    Public Event FontChange()

    ''' <summary>
    ''' Raised when the Command property is set.
    ''' </summary>
    Public Event CommandChange()


    ''' <summary>
    ''' Raised when the Backcolor property changes.
    ''' </summary>
    Public Event BackcolorChange()

    ''' <summary>
    ''' Raised when the FlashCursor property changes its state.
    ''' </summary>
    Public Event FlashCursorChange()

    Public Event BorderstyleChange()

    Public Event EnableInputChange()
    Public Event PrefixChange()


    ''' <summary>
    ''' Raised when the FlashFrequency property changes.
    ''' </summary>
    Public Event FlashFrequencyChange()


    ''' <summary>
    ''' Raised when the control's forecolor property was changed.
    ''' </summary>
    Public Event ForecolorChange()


    Public Event CursorChange()

    Public Event ReturnLine(ByVal Sender As Object, ByVal e As Prompt.ReturnLineEventArgs)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Interval of tmrDraw in milliseconds, which is the time between cursor toggles.
    ''' </summary>
    Public Property FlashFrequency() As Integer
        Get
            Return tmrDraw.Interval
        End Get
        Set(ByVal value As Integer)
            tmrDraw.Interval = value
            RaiseEvent FlashFrequencyChange()
            Refresh()

        End Set
    End Property
    Public Property FlashCursor() As Boolean
        Get
            Return fDrawCursor
        End Get
        Set(ByVal Value As Boolean)
            ' Turning flashing off forces fFlash True so the cursor stays visible; turning it on
            ' starts from hidden, and the timer toggles from there.
            fDrawCursor = Value
            If fDrawCursor = False Then
                fFlash = True
            Else
                fFlash = False
            End If
            RaiseEvent FlashCursorChange()
            Refresh()
        End Set
    End Property

    Public Property EnableInput() As Boolean
        Get
            Return cInputEnable
        End Get
        Set(ByVal value As Boolean)
            ' When False, picPrompt_Paint skips the input line and KeyPressPrompt ignores keys,
            ' but the history still draws.
            cInputEnable = value
            RaiseEvent EnableInputChange()
            Refresh()
        End Set
    End Property

    Public Property BorderStyle() As BStyle
        Get
            ' BStyle members carry the WinForms BorderStyle values, so the casts both ways map one
            ' to one. This setter does not refresh.
            Return CType(picPrompt.BorderStyle, BStyle)
        End Get
        Set(ByVal value As BStyle)
            picPrompt.BorderStyle = CType(value, System.Windows.Forms.BorderStyle)
            RaiseEvent BorderstyleChange()
        End Set
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return picPrompt.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            picPrompt.ForeColor = Value
            RaiseEvent ForecolorChange()
            Refresh()
        End Set
    End Property

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return picPrompt.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            picPrompt.BackColor = Value
            RaiseEvent BackcolorChange()
            Refresh()
        End Set
    End Property

    Public Property Command() As String
        Get
            Return cInput
        End Get
        Set(ByVal Value As String)
            ' Setting this inside a ReturnLine handler makes KeyPressPrompt keep the new text as
            ' the pending line.
            cInput = Value
            RaiseEvent CommandChange()
            Refresh()
        End Set
    End Property
    Public Property Cursor() As String
        Get
            Return cCursor
        End Get
        Set(ByVal Value As String)
            cCursor = Value
            RaiseEvent CursorChange()
            Refresh()
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return cPrefix
        End Get
        Set(ByVal Value As String)
            cPrefix = Value
            RaiseEvent PrefixChange()
            Refresh()
        End Set
    End Property
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
            ' picPrompt can be Nothing when Font is set before InitializeComponent has created it.
            If Not (picPrompt Is Nothing) Then
                picPrompt.Font = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last command.
    ''' </summary>
    Public Property LastCommand() As String
        Get
            Return m_LastCommand
        End Get
        Set(ByVal Value As String)
            m_LastCommand = Value
        End Set
    End Property

#End Region

#Region "Events "

    Private Sub picPrompt_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picPrompt.Resize
        Refresh()

    End Sub

    'flashes the cursor
    Private Sub tmrDraw_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrDraw.Tick
        ' In design mode the timer stops itself on its first tick and leaves the cursor as it was.
        If (fDrawCursor = True) And Not Me.DesignMode Then
            fFlash = Not fFlash
            Refresh()

        End If
        If Me.DesignMode Then
            tmrDraw.Enabled = False
            Refresh()

        End If

    End Sub

    Private Sub UserControl_Initialize()
        LastCommand = Nothing
        UserControl_InitProperties()
        Refresh()

    End Sub

    Private Sub UserControl_InitProperties()
        BackColor = System.Drawing.ColorTranslator.FromOle(0)
        ForeColor = System.Drawing.ColorTranslator.FromOle(12632256)
        BorderStyle = BStyle.FixedSingle
        ' Reassigns a font with the base font's name so that it passes through the Font setter and
        ' reaches picPrompt.
        Font = VB6.FontChangeName(Font, MyBase.Font.Name)
        Cursor = "_"
        Prefix = "Command>"
        Command = Nothing
        EnableInput = True
        ' Leaves fFlash False, so the cursor starts hidden until tmrDraw toggles it.
        FlashCursor = True
        FlashFrequency = 400 'milliseconds

    End Sub

    'resize the picture control - picprompt
    Private Sub Prompt_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' Keeps picPrompt filling the whole client area, so the drawing and its border follow the
        ' control's size.
        On Error Resume Next
        picPrompt.Left = 0
        picPrompt.Top = 0
        picPrompt.Width = ClientRectangle.Width
        picPrompt.Height = ClientRectangle.Height
    End Sub

    Private Sub TrimToFit(ByVal g As Graphics)
        On Error Resume Next
        Dim lSize As Integer
        If (Not(m_Commands) Is Nothing) Then
            Dim i As Integer
            For i = 0 To m_Commands.Length - 1
                lSize = CInt(lSize + g.MeasureString(m_Commands(i), picPrompt.Font).Height)
            Next
        End If
        If lSize >= CInt(picPrompt.Height * 0.8) Then
            Console.WriteLine("asdas")
        End If
    End Sub

    ''' <summary>
    ''' Each history entry is drawn with the current prefix at its stored Y, so a later change of
    ''' Prefix or Font restyles old lines without moving them.
    ''' </summary>
    Private Sub picPrompt_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPrompt.Paint
        Dim sStr As String
        Dim foreBrush As New SolidBrush(picPrompt.ForeColor)
        If m_Commands Is Nothing = False Then
            Dim i As Integer
            For i = 0 To m_Commands.Length - 1
                e.Graphics.DrawString(cPrefix & m_Commands(i), picPrompt.Font, foreBrush, 0, m_CurrentYs(i))
            Next
        End If

        sStr = cPrefix & cInput
        If fFlash Then sStr = sStr & cCursor

        ' The input line sits at m_CurrentY, just below the last history entry.
        If cInputEnable = True Then e.Graphics.DrawString(sStr, picPrompt.Font, foreBrush, 0, m_CurrentY)
        foreBrush.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Exposes only two of the WinForms border styles to the BorderStyle property.
    ''' </summary>
    Public Enum BStyle
        None = System.Windows.Forms.BorderStyle.None
        FixedSingle = System.Windows.Forms.BorderStyle.FixedSingle
    End Enum

    <System.Runtime.InteropServices.ProgId("ReturnLineEventArgs_NET.ReturnLineEventArgs")> _
    Public NotInheritable Class ReturnLineEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' The line as it stood when Enter was pressed.
        ''' </summary>
        Public sCmd As String

        Public Sub New(ByVal sCmd As String)
            MyBase.New()
            Me.sCmd = sCmd
        End Sub
    End Class

End Class

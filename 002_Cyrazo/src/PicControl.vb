' Shows the drawing at control size with a round lens over it that enlarges the place under the
' mouse, and turns mouse and arrow-key input into lens moves and zoom requests. Both images come
' from outside through PicAll and Picture. Every move goes through MoveLens, which stores the
' centre and invalidates, so OnPaint is the only place that draws. LensSource gives the square of
' control pixels under the lens: OnPaint scales it by MagnifyQualityScale to read Picture, while
' OnMouseDown raises it unscaled. PicControlArray re-raises each element's two events as its own.
Option Strict Off
Option Explicit On

''' <summary>
''' The magnifier: laid over the whole control, it shows PicAll (the drawing at control size) and a
''' round lens that follows the mouse and shows the same place from Picture (the drawing rendered
''' MagnifyQualityScale times larger), enlarged Magnify times. A left click asks for a zoom to the
''' lens area (PicGotoZoom, in control pixels); every button press is reported (PicMouseButton,
''' 1 left, 2 right, 4 middle). Arrow keys move the lens by ScrollSpeed pixels.
''' </summary>
Public Class PicControl
    Inherits System.Windows.Forms.UserControl

    Public Enum AlignNB
        peLeft = 0
    End Enum

    ''' <summary>
    ''' Shadows hides the inherited BorderStyle property inside this class, which is why the border
    ''' is reached through MyBase.BorderStyle in BorderStyle_Renamed.
    ''' </summary>
    Public Shadows Enum BorderStyle
        peNone = 0
    End Enum

    ''' <summary>Lens diameter 100, 150 or 200 pixels for the values 0, 1 and 2.</summary>
    Public Enum LensSizeProps
        peSmall = 0
    End Enum

    ''' <summary>Enlargement in percent.</summary>
    Public Enum MagnifyProperties
        pe150 = 150
    End Enum

    ''' <summary>
    ''' Holds the LensSource square after CInt rounding, so fractional edges round to the nearest
    ''' whole pixel.
    ''' </summary>
    Public Class PicGotoZoomEventArgs
        Inherits System.EventArgs
        Public ReadOnly PicX As Integer
        Public ReadOnly PicY As Integer
        Public ReadOnly PicWidth As Integer
        Public ReadOnly PicHeight As Integer
        Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
            PicX = X : PicY = Y : PicWidth = Width : PicHeight = Height
        End Sub
    End Class

    Public Class PicMouseButtonEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' Stays 0 for any button other than left, right or middle, because OnMouseDown then sets
        ''' no value.
        ''' </summary>
        Public ReadOnly Button As Short
        Public Sub New(ByVal iButton As Short)
            Button = iButton
        End Sub
    End Class

    ''' <summary>
    ''' Raised only for a left press, after PicMouseButton.
    ''' </summary>
    Public Event PicGotoZoom(ByVal Sender As Object, ByVal e As PicGotoZoomEventArgs)
    Public Event PicMouseButton(ByVal Sender As Object, ByVal e As PicMouseButtonEventArgs)

    Private m_AlignNavBar As AlignNB
    Private m_LenzSize As LensSizeProps
    Private m_Magnify As Single = 1.5!
    Private m_QualityScale As Single = 1
    Private m_ScrollSpeed As Integer = 10
    Private m_Picture As System.Drawing.Image
    Private m_PicAll As System.Drawing.Image
    ''' <summary>
    ''' (-1,-1) means no lens yet: OnPaint skips the lens until the mouse or a key has moved it.
    ''' </summary>
    Private m_Lens As System.Drawing.Point = New System.Drawing.Point(-1, -1)

    Public Sub New()
        MyBase.New()
        ' Every mouse move repaints the whole control, so drawing goes through a back buffer.
        Me.DoubleBuffered = True
        ' Needed so that Focus in OnMouseDown takes keyboard focus and arrow keys reach OnKeyDown.
        Me.SetStyle(System.Windows.Forms.ControlStyles.Selectable, True)
    End Sub

    Public Property AlignNavBar() As AlignNB
        Get
            Return m_AlignNavBar
        End Get
        Set(ByVal Value As AlignNB)
            m_AlignNavBar = Value
        End Set
    End Property

    Public Property BorderStyle_Renamed() As BorderStyle
        Get
            Return CType(MyBase.BorderStyle, BorderStyle)
        End Get
        Set(ByVal Value As BorderStyle)
            ' The cast keeps the number, so peNone (0) maps to BorderStyle.None.
            MyBase.BorderStyle = CType(Value, System.Windows.Forms.BorderStyle)
        End Set
    End Property

    Public Property LenzSize() As LensSizeProps
        Get
            Return m_LenzSize
        End Get
        Set(ByVal Value As LensSizeProps)
            m_LenzSize = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>The enlargement factor; values of 10 and above are read as percent (pe150 is 1.5).</summary>
    Public Property Magnify() As Single
        Get
            Return m_Magnify
        End Get
        Set(ByVal Value As Single)
            If Value >= 10 Then Value = Value / 100
            ' Zero or negative values keep the previous factor, though the control still repaints.
            If Value > 0 Then m_Magnify = Value
            Invalidate()
        End Set
    End Property

    Public Property MagnifyQualityScale() As Single
        Get
            Return m_QualityScale
        End Get
        Set(ByVal Value As Single)
            ' Does not repaint; the new scale is used from the next paint and must match how much
            ' larger Picture is than the control.
            If Value > 0 Then m_QualityScale = Value
        End Set
    End Property

    Public Property MousePointer() As System.Windows.Forms.Cursor
        Get
            Return Me.Cursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            Me.Cursor = Value
        End Set
    End Property

    Public Property ScrollSpeed() As Integer
        Get
            Return m_ScrollSpeed
        End Get
        Set(ByVal Value As Integer)
            ' Not checked; a negative value reverses the arrow keys.
            m_ScrollSpeed = Value
        End Set
    End Property

    ''' <summary>The drawing rendered MagnifyQualityScale times the control size; the lens reads from it.</summary>
    Public Property Picture() As System.Drawing.Image
        Get
            Return m_Picture
        End Get
        Set(ByVal Value As System.Drawing.Image)
            m_Picture = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>The drawing at control size, shown around the lens.</summary>
    Public Property PicAll() As System.Drawing.Image
        Get
            Return m_PicAll
        End Get
        Set(ByVal Value As System.Drawing.Image)
            m_PicAll = Value
            Invalidate()
        End Set
    End Property

    Private ReadOnly Property LensDiameter() As Integer
        Get
            ' LenzSize 1 gives 100 + 50 = 150 pixels.
            Return 100 + 50 * CInt(m_LenzSize)
        End Get
    End Property

    ''' <summary>The part of the control, in its own pixels, that the lens enlarges.</summary>
    Private Function LensSource() As System.Drawing.RectangleF
        ' With a 150-pixel lens and Magnify 1.5, nSide is 100, a square centred on the lens; near
        ' the edges it can reach outside the control.
        Dim nSide As Single = LensDiameter / m_Magnify
        Return New System.Drawing.RectangleF(m_Lens.X - nSide / 2, m_Lens.Y - nSide / 2, nSide, nSide)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim d As Integer = LensDiameter
        Dim rLens As System.Drawing.Rectangle
        Dim rSrc As System.Drawing.RectangleF
        Dim oClip As System.Drawing.Drawing2D.GraphicsPath
        MyBase.OnPaint(e)
        ' Drawn at its own pixel size from the top-left corner, not stretched to the control.
        If Not m_PicAll Is Nothing Then g.DrawImage(m_PicAll, 0, 0, m_PicAll.Width, m_PicAll.Height)
        If m_Picture Is Nothing Or m_Lens.X < 0 Then Exit Sub
        ' Integer division: a 150 diameter puts the box 75 pixels left of and above the centre.
        rLens = New System.Drawing.Rectangle(m_Lens.X - d \ 2, m_Lens.Y - d \ 2, d, d)
        rSrc = LensSource()
        ' Lens at (200,100), diameter 150, Magnify 1.5, scale 2: the source (150,50,100,100)
        ' becomes (300,100,200,200) in Picture.
        rSrc = New System.Drawing.RectangleF(rSrc.X * m_QualityScale, rSrc.Y * m_QualityScale, rSrc.Width * m_QualityScale, rSrc.Height * m_QualityScale)
        oClip = New System.Drawing.Drawing2D.GraphicsPath
        oClip.AddEllipse(rLens)
        ' The square image is drawn through this circle, so only the round part shows.
        g.SetClip(oClip)
        ' Parts of the source outside Picture show the back colour instead of PicAll beneath.
        g.FillEllipse(New System.Drawing.SolidBrush(Me.BackColor), rLens)
        g.DrawImage(m_Picture, rLens, rSrc, System.Drawing.GraphicsUnit.Pixel)
        ' The clip is cleared first so the outline is not half cut away by the circle's edge.
        g.ResetClip()
        g.DrawEllipse(System.Drawing.Pens.Black, rLens)
        oClip.Dispose()
    End Sub

    Private Sub MoveLens(ByVal X As Integer, ByVal Y As Integer)
        m_Lens = New System.Drawing.Point(X, Y)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        MoveLens(e.X, e.Y)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim iButton As Short
        Dim r As System.Drawing.RectangleF
        MyBase.OnMouseDown(e)
        Me.Focus()
        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Left : iButton = 1
            Case System.Windows.Forms.MouseButtons.Right : iButton = 2
            Case System.Windows.Forms.MouseButtons.Middle : iButton = 4
        End Select
        ' The lens is moved to the click point before the events, so the zoom square is centred
        ' there.
        MoveLens(e.X, e.Y)
        RaiseEvent PicMouseButton(Me, New PicMouseButtonEventArgs(iButton))
        If iButton = 1 Then
            r = LensSource()
            ' A left click at (200,100) with diameter 150 and Magnify 1.5 asks for
            ' (150,50,100,100).
            RaiseEvent PicGotoZoom(Me, New PicGotoZoomEventArgs(CInt(r.X), CInt(r.Y), CInt(r.Width), CInt(r.Height)))
        End If
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            ' Arrows normally move focus between controls; returning True sends them to OnKeyDown
            ' instead. Only plain arrows match, since a modifier changes keyData.
            Case System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Down
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        Select Case e.KeyCode
            ' Steps start from the stored centre; from (-1,-1) with speed 10, Right gives (9,-1),
            ' which makes the lens visible at the top edge.
            Case System.Windows.Forms.Keys.Left : MoveLens(m_Lens.X - m_ScrollSpeed, m_Lens.Y)
            Case System.Windows.Forms.Keys.Right : MoveLens(m_Lens.X + m_ScrollSpeed, m_Lens.Y)
            Case System.Windows.Forms.Keys.Up : MoveLens(m_Lens.X, m_Lens.Y - m_ScrollSpeed)
            Case System.Windows.Forms.Keys.Down : MoveLens(m_Lens.X, m_Lens.Y + m_ScrollSpeed)
        End Select
    End Sub
End Class

''' <summary>The indexed PicControl elements of cCyrazo; raises their events with the element as Sender.</summary>
Public Class PicControlArray
    Inherits Microsoft.VisualBasic.Compatibility.VB6.BaseControlArray(Of PicControl)

    ''' <summary>
    ''' Handlers receive the element itself as Sender, since the lambdas pass s on unchanged.
    ''' </summary>
    Public Event PicGotoZoom(ByVal Sender As Object, ByVal e As PicControl.PicGotoZoomEventArgs)
    Public Event PicMouseButton(ByVal Sender As Object, ByVal e As PicControl.PicMouseButtonEventArgs)

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.New(Container)
    End Sub

    Public Shadows Sub SetIndex(ByVal o As PicControl, ByVal Index As Short)
        MyBase.SetIndex(o, Index)
        AddHandler o.PicGotoZoom, Sub(s, e) RaiseEvent PicGotoZoom(s, e)
        AddHandler o.PicMouseButton, Sub(s, e) RaiseEvent PicMouseButton(s, e)
    End Sub

    ''' <summary>A new element like element 0 that also takes over its lens settings.</summary>
    Public Shadows Sub Load(ByVal Index As Short)
        ' The element with the lowest index serves as the template.
        Dim src As PicControl = Item(LBound())
        Dim o As PicControl
        MyBase.Load(Index)
        o = Item(Index)
        ' Only these three lens settings are copied; the images and MagnifyQualityScale are not.
        o.Magnify = src.Magnify
        o.LenzSize = src.LenzSize
        o.ScrollSpeed = src.ScrollSpeed
        AddHandler o.PicGotoZoom, Sub(s, e) RaiseEvent PicGotoZoom(s, e)
        AddHandler o.PicMouseButton, Sub(s, e) RaiseEvent PicMouseButton(s, e)
        ' Puts the new element above those loaded earlier.
        o.BringToFront()
    End Sub
End Class

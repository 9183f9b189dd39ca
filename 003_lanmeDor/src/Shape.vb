' Draws a rectangle, square, oval or circle inside the control's client area, with an optional
' dashed border and a solid or hatched fill. The enums hold the selectable shape, back style, fill
' and border values. Each property setter stores its value and calls Invalidate, so the Paint
' handler redraws from the current settings. Paint builds a pen and a brush from those settings,
' computes the drawing rectangle, then fills and outlines it. Two helper functions map the border
' and fill enums onto GDI+ dash and hatch styles. The constructor sets every default through the
' same setters.
Partial Class Shape

    ''' <summary>
    ''' Selects the figure drawn by Shape_Paint. The rounded values go down the same
    ''' FillRectangle/DrawRectangle path as the plain ones, so no corner rounding is applied.
    ''' </summary>
    Public Enum ShapeConstants As Integer
        vbShapeCircle = 3
        vbShapeOval = 2
        vbShapeRectangle = 0
        vbShapeRoundedRectangle = 4
        vbShapeRoundedSquare = 5
        vbShapeSquare = 1
    End Enum

    ''' <summary>
    ''' Only matters for hatched fills: vbOpaque uses ShapeBackColor behind the hatch lines, while
    ''' vbTransparent uses the parent's BackColor instead.
    ''' </summary>
    Public Enum BackStyleConstants As Integer
        vbTransparent
        vbOpaque
    End Enum

    ''' <summary>
    ''' vbFSTransparent and vbFSSolid give solid brushes in Shape_Paint; every other value becomes a
    ''' HatchBrush through pGetFillStyle.
    ''' </summary>
    Public Enum FillStyleConstants As Integer
        vbCross = 6
        vbDiagonalCross = 7
        vbDownwardDiagonal = 5
        vbFSSolid = 0
        vbFSTransparent = 1
        vbHorizontalLine = 2
        vbUpwardDiagonal = 4
        vbVerticalLine = 3
    End Enum

    ''' <summary>
    ''' vbTransparent (0) means no pen is created and no outline is drawn; every other value is
    ''' turned into a pen dash style by pGetBorderStyle.
    ''' </summary>
    Public Enum BorderStyleConstants As Integer
        vbBSDash = 2
        vbBSDashDot = 4
        vbBSDashDotDot = 5
        vbBSDot = 3
        vbBSInsideSolid = 6
        vbBSSolid = 1
        vbTransparent = 0
    End Enum


#Region "Declarations"
    ''' <summary>
    ''' Backing fields for the Shape* properties and i; all are read by Shape_Paint through their
    ''' properties.
    ''' </summary>
    Dim m_shapeBackStyle As BackStyleConstants, _
        m_shape As ShapeConstants, _
        m_shapeBackColor As Color, _
        m_shapeBorderWidth As Integer, _
        m_shapeBorderColor As Color, _
        m_shapeBorderStyle As BorderStyleConstants, _
        m_shapeFillColor As Color, _
        m_shapeFillStyle As FillStyleConstants
#End Region

#Region "Properties"

    ''' <summary>
    ''' Unlike the other setters, this one calls Invalidate even when the new value equals the old
    ''' one.
    ''' </summary>
    Public Property i() As ShapeConstants
        Get
            i = m_shape
        End Get
        Set(ByVal value As ShapeConstants)
            m_shape = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Overridden only so that a change of the base back color triggers a repaint. ShapeFillColor
    ''' and ShapeBackColor copy this value once, in Initialize, and do not follow later changes.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            BackColor = MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Each setter compares first and invalidates only on a real change, so assigning the
            ' same value repeatedly causes no extra repaint requests.
            If Not Object.Equals(MyBase.BackColor, value) Then
                MyBase.BackColor = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShapeBackColor() As System.Drawing.Color
        Get
            ShapeBackColor = m_shapeBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            If Not Object.Equals(m_shapeBackColor, value) Then
                m_shapeBackColor = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passed straight to the Pen constructor as its width; no range check is made here.
    ''' </summary>
    Public Property ShapeBorderWidth() As Integer
        Get
            ShapeBorderWidth = m_shapeBorderWidth
        End Get
        Set(ByVal value As Integer)
            If Not Object.Equals(m_shapeBorderWidth, value) Then
                m_shapeBorderWidth = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShapeBorderColor() As System.Drawing.Color
        Get
            ShapeBorderColor = m_shapeBorderColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            If Not Object.Equals(m_shapeBorderColor, value) Then
                m_shapeBorderColor = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShapeBorderStyle() As BorderStyleConstants
        Get
            ShapeBorderStyle = m_shapeBorderStyle
        End Get
        Set(ByVal value As BorderStyleConstants)
            If Not Object.Equals(m_shapeBorderStyle, value) Then
                m_shapeBorderStyle = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShapeBackStyle() As BackStyleConstants
        Get
            ShapeBackStyle = m_shapeBackStyle
        End Get
        Set(ByVal value As BackStyleConstants)
            If Not Object.Equals(m_shapeBackStyle, value) Then
                m_shapeBackStyle = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShapeFillColor() As System.Drawing.Color
        Get
            ShapeFillColor = m_shapeFillColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            If Not Object.Equals(m_shapeFillColor, value) Then
                m_shapeFillColor = value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeFillStyle() As FillStyleConstants
        Get
            ShapeFillStyle = m_shapeFillStyle
        End Get
        Set(ByVal value As FillStyleConstants)
            If Not Object.Equals(m_shapeFillStyle, value) Then
                m_shapeFillStyle = value
                Invalidate()
            End If
        End Set
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Initialize runs last so the BackColor it copies into the fill and back colors is whatever
    ''' the base and designer setup left.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Initialize()

    End Sub

    ''' <summary>
    ''' Defaults go through the property setters. A value equal to the field's zero default, such as
    ''' vbTransparent for ShapeBackStyle or vbShapeRectangle for i (which still invalidates), needs
    ''' no separate field write.
    ''' </summary>
    Private Sub Initialize()

        ShapeBackStyle = BackStyleConstants.vbTransparent
        ShapeBorderColor = Drawing.Color.Black
        ShapeBorderStyle = BorderStyleConstants.vbBSSolid
        ShapeBorderWidth = 1
        ShapeFillColor = BackColor
        ShapeFillStyle = FillStyleConstants.vbFSTransparent
        i = ShapeConstants.vbShapeRectangle
        ShapeBackColor = BackColor
        ' Starting size of 137 by 73. For a circle or square this gives a centred 72 by 72 figure
        ' at X 32.
        Width = 137
        Height = 73

    End Sub
    ''' <summary>
    ''' when form is maximized there is no flickering, but when manualy changed shape size flickeres too much
    ''' </summary>
    Private Sub Shape_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim brsBrush As Brush, penPen As Pen
        Dim rRectangle As Rectangle

        Try
            'Set Pen Attributes
            If ShapeBorderStyle <> BorderStyleConstants.vbTransparent Then
                penPen = New Pen(ShapeBorderColor, ShapeBorderWidth)
                penPen.DashStyle = pGetBorderStyle(ShapeBorderStyle)
            End If

            'Set Brush
            Select Case ShapeFillStyle
                Case FillStyleConstants.vbFSTransparent
                    ' A transparent fill style still paints the whole figure, solid in
                    ' ShapeBackColor.
                    brsBrush = New SolidBrush(ShapeBackColor)
                Case FillStyleConstants.vbFSSolid
                    brsBrush = New SolidBrush(ShapeFillColor)
                Case Else
                    ' Hatch lines always use ShapeFillColor. The gaps use ShapeBackColor when
                    ' opaque, otherwise the parent's BackColor to imitate see-through.
                    If ShapeBackStyle = BackStyleConstants.vbOpaque Then
                        brsBrush = New Drawing2D.HatchBrush(pGetFillStyle(ShapeFillStyle), ShapeFillColor, ShapeBackColor)
                    Else
                        brsBrush = New Drawing2D.HatchBrush(pGetFillStyle(ShapeFillStyle), ShapeFillColor, Parent.BackColor)
                    End If
            End Select

            ' Draw Shape
            Select Case i
                Case ShapeConstants.vbShapeOval, ShapeConstants.vbShapeCircle
                    If i = ShapeConstants.vbShapeOval Then
                        ' One pixel is taken off width and height so the right and bottom border
                        ' lines fall inside the client area rather than being clipped.
                        rRectangle = New Rectangle(ClientRectangle.X, ClientRectangle.Y, _
                                                   ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                    Else
                        ' A circle uses the shorter side and is centred along the longer one. With
                        ' 137 by 73: X = 0 + 68.5 - 36.5 = 32, and the size is 72 by 72.
                        If ClientRectangle.Width > ClientRectangle.Height Then
                            ' The / operator yields Double; the result is converted implicitly to
                            ' Integer when passed to Rectangle, so half-pixel offsets are rounded.
                            rRectangle = New Rectangle(ClientRectangle.X + ClientRectangle.Width / 2 - ClientRectangle.Height / 2, _
                                                       ClientRectangle.Y, _
                                                       ClientRectangle.Height - 1, _
                                                       ClientRectangle.Height - 1)
                        Else
                            rRectangle = New Rectangle(ClientRectangle.X, _
                                                       ClientRectangle.Y + ClientRectangle.Height / 2 - ClientRectangle.Width / 2, _
                                                       ClientRectangle.Width - 1, _
                                                       ClientRectangle.Width - 1)
                        End If
                    End If
                    ' The fill is drawn before the outline so the border stays on top.
                    e.Graphics.FillEllipse(brsBrush, rRectangle)
                    If ShapeBorderStyle <> BorderStyleConstants.vbTransparent Then e.Graphics.DrawEllipse(penPen, rRectangle)
                Case ShapeConstants.vbShapeRectangle, ShapeConstants.vbShapeSquare, ShapeConstants.vbShapeRoundedRectangle, ShapeConstants.vbShapeRoundedSquare
                    If i = ShapeConstants.vbShapeRectangle Or i = ShapeConstants.vbShapeRoundedRectangle Then
                        rRectangle = New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                    Else
                        ' Same centring rule as the circle: the side is the shorter client
                        ' dimension minus one.
                        If ClientRectangle.Width > ClientRectangle.Height Then

                            rRectangle = New Rectangle(ClientRectangle.X + ClientRectangle.Width / 2 - ClientRectangle.Height / 2, ClientRectangle.Y, ClientRectangle.Height - 1, ClientRectangle.Height - 1)
                        Else

                            rRectangle = New Rectangle(ClientRectangle.X, ClientRectangle.Y + ClientRectangle.Height / 2 - ClientRectangle.Width / 2, ClientRectangle.Width - 1, ClientRectangle.Width - 1)

                        End If
                    End If
                    e.Graphics.FillRectangle(brsBrush, rRectangle)
                    If ShapeBorderStyle <> BorderStyleConstants.vbTransparent Then e.Graphics.DrawRectangle(penPen, rRectangle)
            End Select
        Catch ex As Exception
        Finally
            ' Brush and pen are created on every paint, so they are released here each time,
            ' including after an exception.
            If brsBrush IsNot Nothing Then brsBrush.Dispose()
            If penPen IsNot Nothing Then penPen.Dispose()
        End Try
    End Sub

#End Region

#Region "Helper Function"

    ''' <summary>
    ''' vbTransparent has no Case and returns the default DashStyle; Shape_Paint never calls this
    ''' function for that value.
    ''' </summary>
    Private Function pGetBorderStyle(ByVal drawStyle As Integer) As Drawing2D.DashStyle
        Select Case drawStyle
            Case BorderStyleConstants.vbBSDash
                Return Drawing2D.DashStyle.Dash
            Case BorderStyleConstants.vbBSDashDot
                Return Drawing2D.DashStyle.DashDot
            Case BorderStyleConstants.vbBSDashDotDot
                Return Drawing2D.DashStyle.DashDotDot
            Case BorderStyleConstants.vbBSDot
                Return Drawing2D.DashStyle.Dot
            ' Inside-solid is drawn the same as plain solid; the pen is not inset.
            Case BorderStyleConstants.vbBSInsideSolid, BorderStyleConstants.vbBSSolid
                Return Drawing2D.DashStyle.Solid
        End Select
    End Function

    ''' <summary>
    ''' Shape_Paint calls this only for hatch styles. The vbFSSolid and vbFSTransparent branches are
    ''' not reached from there, because those values are handled before the hatch branch.
    ''' </summary>
    Private Function pGetFillStyle(ByVal drawStyle As Integer) As Drawing2D.HatchStyle
        Select Case drawStyle
            Case FillStyleConstants.vbCross
                Return Drawing2D.HatchStyle.Cross
            Case FillStyleConstants.vbDiagonalCross
                Return Drawing2D.HatchStyle.DiagonalCross
            Case FillStyleConstants.vbDownwardDiagonal
                Return Drawing2D.HatchStyle.BackwardDiagonal
            Case FillStyleConstants.vbFSSolid
                Return Drawing2D.HatchStyle.SolidDiamond
            ' Empty case: the function returns the default HatchStyle value.
            Case FillStyleConstants.vbFSTransparent
            Case FillStyleConstants.vbHorizontalLine
                Return Drawing2D.HatchStyle.Horizontal
            Case FillStyleConstants.vbUpwardDiagonal
                Return Drawing2D.HatchStyle.ForwardDiagonal
            Case FillStyleConstants.vbVerticalLine
                Return Drawing2D.HatchStyle.Vertical
        End Select
    End Function

#End Region

End Class

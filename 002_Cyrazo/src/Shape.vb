' Draws a rectangle, square, oval or circle on a control surface from a set of appearance
' properties. Each property setter stores its value in a private field and calls Invalidate, so
' the next Paint event redraws with the new settings. Shape_Paint builds a pen from the border
' settings and a brush from the fill settings, picks a bounding rectangle from ClientRectangle,
' fills it, outlines it, and then disposes both objects. The constructor sets the defaults and a
' 137 by 73 size before the first paint.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Friend Class Shape

#Region "   Shape Declarations"
    ''' <summary>
    ''' BackStyle is read only when FillStyle is a hatch pattern, where it decides whether the hatch
    ''' background is ShapeBackColor or the parent's BackColor.
    ''' </summary>
    Enum BackStyleConstants
        vbTransparent = 0    'Transparent color is used.
        vbOpaque = 1         'Opaque, background color is used to fill.
    End Enum

    ''' <summary>
    ''' BorderStyle 0 means no pen is created at all; every other value is mapped to a DashStyle by
    ''' pGetBorderStyle, and inside solid is drawn the same as solid.
    ''' </summary>
    Enum BorderStyleConstants
        vbBSDash = 2       'Dashed line.
        vbBSDashDot = 4    'Alternating dashes and dots.
        vbBSDashDotDot = 5 'Alternating dashes and double dots.
        vbBSDot = 3        'Dotted line.
        vbBSInsideSolid = 6    'Inside solid.
        vbBSSolid = 1  'Solid (default).
        vbTransparent = 0    'Transparent line.
    End Enum

    ''' <summary>
    ''' Values 2 to 7 are hatch patterns turned into a HatchStyle by pGetFillStyle; 0 and 1 give
    ''' plain solid brushes in Paint instead.
    ''' </summary>
    Enum FillStyleConstants
        vbCross = 6    'Cross.
        vbDiagonalCross = 7    'Diagonal crosshatch.
        vbDownwardDiagonal = 5 'Downward hatch.
        vbFSSolid = 0 'Solid.
        vbFSTransparent = 1 'Transparent (default).
        vbHorizontalLine = 2   'Horizontal line.
        vbUpwardDiagonal = 4   'Upward hatch.
        vbVerticalLine = 3 'Vertical line.
    End Enum

    ''' <summary>
    ''' Paint groups these into ellipse kinds (2, 3) and rectangle kinds (0, 1, 4, 5); circle,
    ''' square and rounded square are fitted into the largest square centred in the client area.
    ''' </summary>
    Enum ShapeConstants
        vbShapeCircle = 3  'Circle.
        vbShapeOval = 2    'Oval.
        vbShapeRectangle = 0   'Rectangle (default).
        vbShapeRoundedRectangle = 4    'Rounded Rectangle.
        vbShapeRoundedSquare = 5   'RoundSquare.
        vbShapeSquare = 1  'Square.
    End Enum
#End Region

    ''' <summary>
    ''' Backing fields for the properties below; Paint reads them only through the properties.
    ''' </summary>
    Private m_shapeBackStyle As BackStyleConstants
    Private m_shape As ShapeConstants
    Private m_shapeBackColor As Color
    Private m_shapeBorderWidth As Integer
    Private m_shapeBorderColor As Color
    Private m_shapeBorderStyle As BorderStyleConstants
    Private m_shapeFillColor As Color
    Private m_shapeFillStyle As FillStyleConstants

    ''' <summary>
    ''' Unlike the other setters, this one invalidates on every assignment, even when the shape kind
    ''' is unchanged.
    ''' </summary>
    Public Property ps() As ShapeConstants
        Get
            ps = m_shape
        End Get
        Set(ByVal Value As ShapeConstants)
            m_shape = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Only the base BackColor changes here; ShapeFillColor and ShapeBackColor, copied from it at
    ''' construction, keep their old values.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            BackColor = MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            If Equals(MyBase.BackColor, Value) = False Then
                MyBase.BackColor = Value
                Invalidate()
            End If
        End Set
    End Property

#Region "Shape Properties"
    Public Property ShapeBackColor() As Color
        Get
            ShapeBackColor = m_shapeBackColor
        End Get
        Set(ByVal Value As Color)
            ' Equals here is the shared Object.Equals, which compares the boxed values, so a
            ' repaint is requested only on a real change; every setter below uses the same
            ' pattern.
            If Equals(m_shapeBackColor, Value) = False Then
                m_shapeBackColor = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeBorderWidth() As Integer
        Get
            ShapeBorderWidth = m_shapeBorderWidth
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check, so any width, including zero or a negative number, is
            ' passed unchanged to the Pen in Paint.
            If Equals(m_shapeBorderWidth, Value) = False Then
                m_shapeBorderWidth = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeBorderColor() As Color
        Get
            ShapeBorderColor = m_shapeBorderColor
        End Get
        Set(ByVal Value As Color)
            If Equals(m_shapeBorderColor, Value) = False Then
                m_shapeBorderColor = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeBorderStyle() As BorderStyleConstants
        Get
            ShapeBorderStyle = m_shapeBorderStyle
        End Get
        Set(ByVal Value As BorderStyleConstants)
            If Equals(m_shapeBorderStyle, Value) = False Then
                m_shapeBorderStyle = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeBackStyle() As BackStyleConstants
        Get
            ShapeBackStyle = m_shapeBackStyle
        End Get
        Set(ByVal Value As BackStyleConstants)
            If Equals(m_shapeBackStyle, Value) = False Then
                m_shapeBackStyle = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeFillColor() As Color
        Get
            ShapeFillColor = m_shapeFillColor
        End Get
        Set(ByVal Value As Color)
            If Equals(m_shapeFillColor, Value) = False Then
                m_shapeFillColor = Value
                Invalidate()
            End If
        End Set
    End Property
    Public Property ShapeFillStyle() As FillStyleConstants
        Get
            ShapeFillStyle = m_shapeFillStyle
        End Get
        Set(ByVal Value As FillStyleConstants)
            If Equals(m_shapeFillStyle, Value) = False Then
                m_shapeFillStyle = Value
                Invalidate()
            End If
        End Set
    End Property
#End Region

    Public Sub New()
        InitializeComponent()
        ' Initialize runs after InitializeComponent, so the BackColor it copies is the one in
        ' effect at that point.
        Initialize()
    End Sub

    ''' <summary>
    ''' Each assignment goes through a property setter, so any value that differs from the field
    ''' default also calls Invalidate. The fill and shape back colors start equal to the control's
    ''' own BackColor.
    ''' </summary>
    Private Sub Initialize()
        ShapeBackStyle = BackStyleConstants.vbTransparent
        ShapeBorderColor = Color.Black
        ShapeBorderStyle = BorderStyleConstants.vbBSSolid
        ShapeBorderWidth = 1
        ShapeFillColor = BackColor
        ShapeFillStyle = FillStyleConstants.vbFSTransparent
        ps = ShapeConstants.vbShapeRectangle
        ShapeBackColor = BackColor
        Width = 137
        Height = 73
    End Sub
    ''' <summary>
    ''' The pen and brush are created on each paint and released in Finally. Any exception inside
    ''' the Try is caught and ignored, so a failed paint leaves the control partly or wholly undrawn
    ''' rather than raising.
    ''' </summary>
    Private Sub Shape_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        Dim oFill As Brush = Nothing
        Dim oPen As Pen = Nothing
        Try
            'Define the pen and fill brush of the shape
            If ShapeBorderStyle = BorderStyleConstants.vbTransparent = False Then
                ' The condition above reads as (ShapeBorderStyle = vbTransparent) = False. A pen
                ' therefore exists only for a visible border, and the drawing steps below repeat
                ' the same test so oPen is never used while Nothing.
                oPen = New Pen(ShapeBorderColor, ShapeBorderWidth)
                oPen.DashStyle = pGetBorderStyle(ShapeBorderStyle)
            End If
            ' Solid fill uses ShapeFillColor. The transparent style still paints a solid
            ' ShapeBackColor. All other styles become two-color hatches, with ShapeFillColor as
            ' the pattern color.
            Select Case ShapeFillStyle
                Case FillStyleConstants.vbFSSolid
                    oFill = New SolidBrush(ShapeFillColor)
                Case FillStyleConstants.vbFSTransparent
                    oFill = New SolidBrush(ShapeBackColor)
                Case Else
                    If ShapeBackStyle = BackStyleConstants.vbOpaque Then
                        oFill = New HatchBrush(pGetFillStyle(ShapeFillStyle), ShapeFillColor, ShapeBackColor)
                    Else
                        ' If Parent is Nothing, reading its BackColor raises an exception; the
                        ' Catch absorbs it and nothing is drawn in this paint.
                        oFill = New HatchBrush(pGetFillStyle(ShapeFillStyle), ShapeFillColor, Parent.BackColor)
                    End If
            End Select

            'To handle all the shape do like a big switch loop that will draw the right shape
            Select Case ps
                Case ShapeConstants.vbShapeOval, ShapeConstants.vbShapeCircle
                    'All oval or circle shapes
                    Dim shapeDefinition As Rectangle
                    If ps = ShapeConstants.vbShapeOval Then
                        'an oval is just drawn on the whole surface
                        shapeDefinition = New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                    ElseIf ClientRectangle.Width > ClientRectangle.Height Then
                        ' For a circle in a wide area, the square has the Height as its side and
                        ' is centred horizontally. For a 137 by 73 client, X = 68.5 - 36.5 = 32,
                        ' giving a 72 by 72 square.
                        shapeDefinition = New Rectangle(CInt(ClientRectangle.X + ClientRectangle.Width / 2 - ClientRectangle.Height / 2), ClientRectangle.Y, ClientRectangle.Height - 1, ClientRectangle.Height - 1)
                    Else
                        ' For a tall or square area, the side is the Width and the square is
                        ' centred vertically. For 50 by 90, Y = 45 - 25 = 20, giving a 49 by 49
                        ' square.
                        shapeDefinition = New Rectangle(ClientRectangle.X, CInt(ClientRectangle.Y + ClientRectangle.Height / 2 - ClientRectangle.Width / 2), ClientRectangle.Width - 1, ClientRectangle.Width - 1)
                    End If
                    e.Graphics.FillEllipse(oFill, shapeDefinition)

                    If ShapeBorderStyle = BorderStyleConstants.vbTransparent = False Then
                        ' The outline is drawn after the fill so the border sits on top of the
                        ' filled area.
                        e.Graphics.DrawEllipse(oPen, shapeDefinition)
                    End If
                Case ShapeConstants.vbShapeRectangle, ShapeConstants.vbShapeSquare, ShapeConstants.vbShapeRoundedRectangle, ShapeConstants.vbShapeRoundedSquare
                    'All rectangle style objects
                    Dim shapeDefinition As Rectangle
                    ' Rectangle and rounded rectangle use the whole client area; square and
                    ' rounded square are fitted the same way as the circle above.
                    If ps = ShapeConstants.vbShapeRectangle Or ps = ShapeConstants.vbShapeRoundedRectangle Then
                        ' Width and Height are reduced by one because a GDI+ outline of width w
                        ' spans w+1 pixels. Without this, the right and bottom border lines would
                        ' fall outside the client area.
                        shapeDefinition = New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                    ElseIf ClientRectangle.Width > ClientRectangle.Height Then
                        shapeDefinition = New Rectangle(CInt(ClientRectangle.X + ClientRectangle.Width / 2 - ClientRectangle.Height / 2), ClientRectangle.Y, ClientRectangle.Height - 1, ClientRectangle.Height - 1)
                    Else
                        shapeDefinition = New Rectangle(ClientRectangle.X, CInt(ClientRectangle.Y + ClientRectangle.Height / 2 - ClientRectangle.Width / 2), ClientRectangle.Width - 1, ClientRectangle.Width - 1)
                    End If
                    e.Graphics.FillRectangle(oFill, shapeDefinition)
                    If ShapeBorderStyle = BorderStyleConstants.vbTransparent = False Then
                        e.Graphics.DrawRectangle(oPen, shapeDefinition)
                    End If
            End Select
        Catch ex As Exception
        Finally
            ' Finally runs even after a swallowed exception, so the pen and brush are released on
            ' every paint.
            If Not (oFill Is Nothing) Then oFill.Dispose()
            If Not (oPen Is Nothing) Then oPen.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Takes the enum as an Integer. A value with no Case, such as vbTransparent, returns the
    ''' default DashStyle, Solid, but Paint calls this only for visible borders.
    ''' </summary>
    Private Function pGetBorderStyle(ByVal drawStyle As Integer) As DashStyle
        Select Case drawStyle
            Case BorderStyleConstants.vbBSDash
                pGetBorderStyle = Drawing.Drawing2D.DashStyle.Dash
            Case BorderStyleConstants.vbBSSolid, BorderStyleConstants.vbBSInsideSolid
                pGetBorderStyle = Drawing.Drawing2D.DashStyle.Solid
            Case BorderStyleConstants.vbBSDashDot
                pGetBorderStyle = Drawing.Drawing2D.DashStyle.DashDot
            Case BorderStyleConstants.vbBSDashDotDot
                pGetBorderStyle = Drawing.Drawing2D.DashStyle.DashDotDot
            Case BorderStyleConstants.vbBSDot
                pGetBorderStyle = Drawing.Drawing2D.DashStyle.Dot
        End Select
    End Function
    ''' <summary>
    ''' From Paint, only hatch styles 2 to 7 reach this function. Downward maps to BackwardDiagonal
    ''' and upward maps to ForwardDiagonal, and an unmatched value returns HatchStyle 0, Horizontal.
    ''' </summary>
    Private Function pGetFillStyle(ByVal drawStyle As Integer) As HatchStyle
        Select Case drawStyle
            Case FillStyleConstants.vbCross
                pGetFillStyle = HatchStyle.Cross
            Case FillStyleConstants.vbDiagonalCross
                pGetFillStyle = HatchStyle.DiagonalCross
            Case FillStyleConstants.vbDownwardDiagonal
                pGetFillStyle = HatchStyle.BackwardDiagonal
            Case FillStyleConstants.vbFSSolid
                pGetFillStyle = HatchStyle.SolidDiamond
            Case FillStyleConstants.vbHorizontalLine
                pGetFillStyle = HatchStyle.Horizontal
            Case FillStyleConstants.vbUpwardDiagonal
                pGetFillStyle = HatchStyle.ForwardDiagonal
            Case FillStyleConstants.vbVerticalLine
                pGetFillStyle = HatchStyle.Vertical
        End Select
    End Function
End Class

Option Strict Off
Option Explicit On

''' <summary>
''' Colour button: a raised square filled with its colour. BackColor is an OLE colour (Integer);
''' clicking raises Click.
''' </summary>
Friend Class PaletteButton
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw Or System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)
        Me.Size = New System.Drawing.Size(20, 20)
    End Sub

    Private m_lColor As Integer = &H8000000F ' button face, the default BackColor

    ''' <summary>
    ''' Returns the OLE colour as set, system colours (&amp;H80000000 + index) included.
    ''' </summary>
    Public Shadows Property BackColor() As Integer
        Get
            BackColor = m_lColor
        End Get
        Set(ByVal Value As Integer)
            m_lColor = Value
            MyBase.BackColor = System.Drawing.ColorTranslator.FromOle(Value)
        End Set
    End Property

    Public Property Visible_Renamed() As Boolean
        Get
            Visible_Renamed = MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Public ReadOnly Property hwnd() As Integer
        Get
            hwnd = Handle.ToInt32
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, System.Windows.Forms.Border3DStyle.Raised)
    End Sub
End Class

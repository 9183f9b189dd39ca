' Exposes the four bounds of a privately held CRect extent as read-only values, so callers can
' read a box without changing it.
Option Explicit On
Option Strict On

Namespace avShpIO
    Friend Class CShape
        Private Extent As CRect

        Public Sub New()
            MyBase.New()
            ' A new CRect holds two fresh CPoints, so all four bounds start at 0.0.
            Extent = New CRect()

        End Sub

        ''' <summary>
        ''' Top and Left read the extent's first corner point; Bottom and Right read its second.
        ''' </summary>
        Public ReadOnly Property Top() As Double
            Get
                Top = Extent.Top

            End Get
        End Property

        Public ReadOnly Property Bottom() As Double
            Get
                Bottom = Extent.Bottom

            End Get
        End Property

        Public ReadOnly Property Left() As Double
            Get
                Left = Extent.Left

            End Get
        End Property

        Public ReadOnly Property Right() As Double
            Get
                Right = Extent.Right

            End Get
        End Property
    End Class
End Namespace

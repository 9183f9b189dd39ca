' Holds an ordered set of CPoint objects together with a bounding box that grows as points are
' added. The box and a null flag are exposed through the _IShape interface by private members.
' Friend setters let other code in the assembly overwrite each edge of the box or the null flag
' directly. Points are read by 1-based index or by enumeration over the underlying Collection.
Imports System.Math
Imports avDBF.modDBFMain
Namespace avShpIO
Friend Class CMultiPoint
    Implements System.Collections.IEnumerable, _IShape
    ''' <summary>
    ''' Bounding box of the points. Add widens it, while Remove and the Friend edge setters do not
    ''' recompute it from the points.
    ''' </summary>
    Private Extent As New CRect
    Private MULTIP As Collection
    ''' <summary>
    ''' Null-shape flag reported through _IShape.IsNull. SetNull and _IShape.MakeNull both write it.
    ''' </summary>
    Private NullShape As Boolean

    ''' <summary>
    ''' The number of points in CMultiPoint Collection
    ''' </summary>
    ''' <remarks>CMultiPoint Collection can only contain CPoint objects</remarks>
    ''' <returns>number of CPoint in collection</returns>
    Public ReadOnly Property Count() As Integer
        Get
            Count = MULTIP.Count
        End Get
    End Property
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    ''' <summary>
    ''' The edge setters replace one side of the box without looking at the stored points.
    ''' </summary>
    Friend WriteOnly Property Left() As Double
        Set(ByVal Value As Double)
            Extent.Left = Value
        End Set
    End Property
    Friend WriteOnly Property Right() As Double
        Set(ByVal Value As Double)
            Extent.Right = Value
        End Set
    End Property
    Friend WriteOnly Property Top() As Double
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Friend WriteOnly Property Bottom() As Double
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property

    Private ReadOnly Property DoBottom() As Double Implements _IShape.Bottom
        Get
            Return Extent.Bottom
        End Get
    End Property

    Private ReadOnly Property DoIsNull() As Boolean Implements _IShape.IsNull
        Get
            Return NullShape
        End Get
    End Property

    Private ReadOnly Property DoLeft() As Double Implements _IShape.Left
        Get
            Return Extent.Left
        End Get
    End Property

    Private WriteOnly Property DoMakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    Private ReadOnly Property DoRight() As Double Implements _IShape.Right
        Get
            Return Extent.Right
        End Get
    End Property

    Private ReadOnly Property DoTop() As Double Implements _IShape.Top
        Get
            Return Extent.Top
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = MULTIP.GetEnumerator
    End Function
    Public Function Item(ByVal index As Integer) As CPoint
        On Error GoTo oops
        ' The index is 1-based, as in the underlying Collection.
        Item = MULTIP.Item(index)
        Exit Function
oops:   Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Public Sub Add(ByVal aPoint As CPoint)
        On Error GoTo oops
        ' The type check compares the runtime type name, so only objects whose type is named
        ' exactly "CPoint" are accepted.
        If TypeName(aPoint) = "CPoint" Then
            ' The first point sets all four edges, so the box starts as a single point and later
            ' points only push edges outward.
            If MULTIP.Count = 0 Then
                Extent.Left = aPoint.X : Extent.Right = aPoint.X
                Extent.Bottom = aPoint.Y : Extent.Top = aPoint.Y
            Else
                ' One ElseIf branch is enough for each axis, because once Left <= Right a value
                ' cannot lie both left of Left and right of Right. Adding (2,5) and then (4,1)
                ' gives Left 2, Right 4, Bottom 1, Top 5.
                If aPoint.X < Extent.Left Then
                    Extent.Left = aPoint.X
                Else
                    If aPoint.X > Extent.Right Then Extent.Right = aPoint.X
                End If
                If aPoint.Y < Extent.Bottom Then
                    Extent.Bottom = aPoint.Y
                Else
                    If aPoint.Y > Extent.Top Then Extent.Top = aPoint.Y
                End If
            End If
        Else
            Err.Raise(&H8004020F, "CMultiPoint::Add", "CMultiPoint Add can only accept objects of type CPoints")
        End If
        ' The point is stored only after the box is updated, and a rejected object raises first,
        ' so it never reaches the collection.
        MULTIP.Add(aPoint)
        Exit Sub
oops:   Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        On Error GoTo oops
        MULTIP.Remove(index)
        Exit Sub
' Replaces the source with this class's name before re-raising, so a bad index is reported as
' coming from CMultiPoint::Remove.
oops:   Err.Source = "CMultiPoint::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub

    Private Function DoDistance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED")
        DoDistance = 0#
    End Function

    Public Sub New()
        Extent.MakeEmpty()
        ' The collection is created here and not at the field, so Count, Item and Add depend on
        ' this constructor having run.
        MULTIP = New Collection
        NullShape = False
    End Sub
End Class
End Namespace

Imports LibMath
Namespace avShpIO
''' <summary>
''' Ordered CPoints with a bounding extent that Add widens and Remove recalculates.
''' </summary>
Friend Class CPart
    Implements System.Collections.IEnumerable


    ''' <summary>
    ''' The VB Collection is 1 based, so valid indexes run from 1 to Count.
    ''' </summary>
    Private part As New Collection
    Private Extent As New CRect

    ''' <summary>The Left of the Extent</summary>
    Public Property Left() As Double
        Get
            Left = Extent.Left
        End Get
        Set(ByVal Value As Double)
            ' Setting an edge directly is later overwritten when Remove rescans the points.
            Extent.Left = Value
        End Set
    End Property

    ''' <summary>The Right of the Extent</summary>
    Public Property Right() As Double
        Get
            Right = Extent.Right
        End Get
        Set(ByVal Value As Double)
            Extent.Right = Value
        End Set
    End Property

    ''' <summary>The Top of the Extent</summary>
    Public Property Top() As Double
        Get
            Top = Extent.Top
        End Get
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property

    ''' <summary>The Bottom of the Extent</summary>
    Public Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property

    ''' <summary>The number of CPoints in the CPart</summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = part.Count
        End Get
    End Property
    ''' <summary>Get a CPoint from the CPart using a 1 based index</summary>
    ''' <param name="index">The 1 based index to the CPoint</param>
    ''' <returns>The specified CPoint</returns>
    Public Function Item(ByVal index As Integer) As CPoint
        On Error GoTo oops
        Item = part.Item(index)
        Exit Function
oops:   Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = part.GetEnumerator
    End Function
    ''' <summary>Remove a CPoint from the CPart using a 1 based Index</summary>
    ''' <remarks>after removing the CPoint the CPart Bounding Box is recalculated.</remarks>
    Public Sub Remove(ByVal index As Integer)
        On Error GoTo oops
        Dim Point As CPoint
        ' The point is removed before the rescan. An edge can only shrink by rebuilding from all
        ' remaining points.
        part.Remove(index)
        Dim Counter As Integer = 1
        ' If no points remain, the loop never runs and the extent keeps its old values.
        For Each Point In part
            ' The first remaining point seeds all four edges. Later points only push them outward.
            If Counter = 1 Then
                Extent.Left = Point.X : Extent.Right = Point.X
                Extent.Bottom = Point.Y : Extent.Top = Point.Y
            Else
                If Point.X < Extent.Left Then
                    Extent.Left = Point.X
                ElseIf Point.X > Extent.Right Then
                    Extent.Right = Point.X
                End If
                If Point.Y < Extent.Bottom Then
                    Extent.Bottom = Point.Y
                ElseIf Point.Y > Extent.Top Then
                    Extent.Top = Point.Y
                End If
            End If
            Counter = Counter + 1
        Next
        Exit Sub
' Source is replaced so the re-raised error names CPart rather than the Collection.
oops:   Err.Source = "CPart::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    ''' <summary>Add a CPoint to the CPart</summary>
    ''' <remarks>Adding a CPoint Affects the BoundBox of the CPart</remarks>
    ''' <param name="aPoint">Point to be added to the part</param>
    Public Sub Add(ByVal aPoint As CPoint)
        On Error GoTo oops
        ' aPoint is typed CPoint, so this rejects Nothing and any subclass, whose TypeName
        ' differs.
        If TypeName(aPoint) <> "CPoint" Then Err.Raise(&H8004020F, "CPart::Add", "CPart can only accept objects of type CPoint")
        If part.Count = 0 Then
            ' With no points yet, the extent is built from this point instead of widened from
            ' earlier values.
            Extent.Make(aPoint, aPoint)
        Else
            If aPoint.X < Extent.Left Then
                Extent.Left = aPoint.X
            ElseIf aPoint.X > Extent.Right Then
                Extent.Right = aPoint.X
            End If
            If aPoint.Y < Extent.Bottom Then
                Extent.Bottom = aPoint.Y
            ElseIf aPoint.Y > Extent.Top Then
                Extent.Top = aPoint.Y
            End If
        End If
        ' The point is stored only after the extent update succeeds.
        part.Add(aPoint)
        Exit Sub
oops:   Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
End Class
End Namespace

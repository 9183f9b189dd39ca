Option Explicit On
Option Strict On

Namespace avShpIO

    ' cl_CPolygon
    '
    ' Declares a polygon object
    '
    ' References:
    '
    ' Last Modified: 3/6/2001 3:14:24 PM
    Friend Class CPolygon
        Implements _IShape
        Implements System.Collections.IEnumerable


        ' Variable declarations
        Private Extent As CRect
        ''' <summary>
        ''' A Visual Basic Collection, indexed from 1; Item, Remove and the indexed loops in CPoint
        ''' count from 1.
        ''' </summary>
        Private POLYG As Collection   ' of CPart objects

        ''' <summary>
        ''' Set through SetNull or the interface's MakeNull; both write this one flag.
        ''' </summary>
        Private NullShape As Boolean

        ' Property name:  Count
        '  Description:  number of CPart objects in the collection
        ' Return Values:  integer
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 11/19/01: Made public to work with Viewer

        Public ReadOnly Property Count() As Integer
            Get
                Count = POLYG.Count
            End Get
        End Property

        ' Property name:  GetEnumerator
        '  Description:  gets the collection enumerator to permit foreach on object
        ' Return Values:  enumerator
        '     Arguments:
        '    Revisions:  added 11/18/2003 bugzilla 96
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Lets For Each walk the parts directly, as the distance routines in CPoint do.
            Return POLYG.GetEnumerator
        End Function

        ' Property name:  Item
        '  Description:  gets the ith part object in the collection
        ' Return Values:  CPart
        '     Arguments:  integer index number
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 5:24:43 PM RESOLVED

        Public Function Item(ByVal index As Integer) As CPart

            'make sure the index is within bounds
            On Error GoTo HandleErr

            ' index counts from 1. An out-of-range index or a non-CPart entry raises, and
            ' HandleErr passes the error on unchanged.
            Item = CType(POLYG.Item(index), CPart)
            Exit Function

HandleErr:
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Function

        ' Property name:  SetNull
        '  Description:  sets a polygon shape to null--used internally only
        ' Return Values:  none--shape is set to null
        '     Arguments:  none
        '    Revisions:

        Friend WriteOnly Property SetNull() As Boolean
            Set(ByVal Value As Boolean)
                NullShape = Value
            End Set
        End Property

        ' Property name:  Left
        '  Description:  sets the left value of the extent
        Friend WriteOnly Property Left() As Double
            Set(ByVal Value As Double)
                ' These setters overwrite the extent directly. A later Add still only widens it
                ' from whatever was set here.
                Extent.Left = Value
            End Set
        End Property

        ' Property name:  Right
        '  Description:  sets the right value of the extent
        Friend WriteOnly Property Right() As Double
            Set(ByVal Value As Double)
                Extent.Right = Value
            End Set
        End Property

        ' Property name:  Top
        '  Description:  sets the top value of the extent
        Friend WriteOnly Property Top() As Double
            Set(ByVal Value As Double)
                Extent.Top = Value
            End Set
        End Property

        ' Property name:  Bottom
        '  Description:  sets the bottom value of the extent
        Friend WriteOnly Property Bottom() As Double
            Set(ByVal Value As Double)
                Extent.Bottom = Value
            End Set
        End Property

        ' Property name:  Bottom
        '  Description:  returns the bottom value of the extent
        Private ReadOnly Property IShape_Bottom() As Double Implements _IShape.Bottom
            Get
                IShape_Bottom = Extent.Bottom
            End Get
        End Property

        ' Property name:  IsNull
        '  Description:  returns the NullShape value
        Private ReadOnly Property IShape_IsNull() As Boolean Implements _IShape.IsNull
            Get
                IShape_IsNull = NullShape
            End Get
        End Property

        ' Property name:  Left
        '  Description:  returns the left value of the extent
        Private ReadOnly Property IShape_Left() As Double Implements _IShape.Left
            Get
                IShape_Left = Extent.Left
            End Get
        End Property

        ' Property name:  MakeNull
        '  Description:  write-only property--used internally
        Private WriteOnly Property IShape_MakeNull() As Boolean Implements _IShape.MakeNull
            Set(ByVal Value As Boolean)
                NullShape = Value
            End Set
        End Property

        ' Property name:  Right
        '  Description:  returns the right value of the extent
        Private ReadOnly Property IShape_Right() As Double Implements _IShape.Right
            Get
                IShape_Right = Extent.Right
            End Get
        End Property

        ' Property name:  Top
        '  Description:  returns the top value of the extent
        Private ReadOnly Property IShape_Top() As Double Implements _IShape.Top
            Get
                IShape_Top = Extent.Top
            End Get
        End Property

        ' Sub name:  Add
        '  Description:  Adds a CPart object to the collection
        ' Return Values:
        '     Arguments:  aPart as CPart
        '         Calls:
        '    Revisions:

        Public Sub Add(ByVal aPart As CPart)

            'check inputs
            On Error GoTo HandleErr

            ' TypeName gives "Nothing" for a missing part and the exact class name otherwise. So
            ' Nothing is rejected along with any other class.
            If TypeName(aPart) = "CPart" Then
                ' The first part copies its bounds outright. MakeEmpty left the extent at 0,0,0,0,
                ' and widening from that would pull it to the origin: a part spanning x 10 to 20
                ' would get Left 0.
                If POLYG.Count = 0 Then
                    Extent.Left = aPart.Left
                    Extent.Right = aPart.Right
                    Extent.Bottom = aPart.Bottom
                    Extent.Top = aPart.Top
                Else
                    ' Later parts only widen the box: Left and Bottom take the minimum, Right and
                    ' Top the maximum.
                    If aPart.Left < Extent.Left Then
                        Extent.Left = aPart.Left
                    End If
                    If aPart.Right > Extent.Right Then
                        Extent.Right = aPart.Right
                    End If
                    If aPart.Bottom < Extent.Bottom Then
                        Extent.Bottom = aPart.Bottom
                    End If
                    If aPart.Top > Extent.Top Then
                        Extent.Top = aPart.Top
                    End If
                End If
            Else
                Err.Raise(vbObjectError + 527, "CPolygon::Add", "CPolygon Add can only accept objects of type CPart")
                    Exit Sub
            End If

            ' Reached only for a CPart, since the raise above jumps to HandleErr.
            POLYG.Add(aPart)
            Exit Sub

HandleErr:
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Sub

        ' Sub Name:  Remove
        '  Description:  removes the i-th object from the array
        ' Return Value:  None
        '     Arguments:
        '    Revisions:  10/28/2003 handle polygon correctly bugzilla 40

        Public Sub Remove(ByVal index As Integer)
            ' Error Handler
            On Error GoTo HandlerErr
            ' remove the ith item from the collection
            POLYG.Remove(index)

            ' Rebuild the extent from the parts that remain; with none left it stays empty.
            Dim remaining As Collection = POLYG
            Dim i As Integer
            POLYG = New Collection
            Extent.MakeEmpty()
            For i = 1 To remaining.Count
                Add(CType(remaining.Item(i), CPart))
            Next i
            Exit Sub
HandlerErr:
            ' Error Handler
            Err.Source = "C_Polygon::Remove"
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Sub

        ' Function name:  IShape_Distance
        '  Description:  returns the distance between two shapes
        ' Return Values:  double--the distance
        '     Arguments:  aShape--the variant object
        '         Calls:  DistanceTo -- point, polyline, polygon
        '    Revisions:
        '       3/5/2001 3:25:50PM  Not Implemented

        Private Function IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
            MsgBox("NOT IMPLEMENTED")
            IShape_Distance = 0.0

        End Function

        ' Function name:  CPolygon
        '  Description:  class constructor
        ' Return Values:  none
        '     Arguments:  none
        '    Revisions:

        Public Sub New()
            MyBase.New()
            ' Because these are primitive variables, there is no need to create
            ' new instances of them unliked arrays of collections.  Primitive
            ' variables will call their Initialize function as soon as they are
            ' declared at the Class level. 
            ' (from GotDotNet)

            Extent = New CRect()
            ' Gives the extent a defined starting box before any part arrives; Add replaces it
            ' wholesale for the first part.
            Extent.MakeEmpty()
            ' Created here so Count is 0 and Item, Add and For Each work on a polygon with no
            ' parts.
            POLYG = New Collection
            NullShape = False

        End Sub

    End Class

End Namespace

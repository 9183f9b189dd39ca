Option Explicit On
Option Strict On

Namespace avShpIO

    ' cl_CRect
    '
    ' Declares a rectangular object
    '
    ' References:
    '
    ' Last Modified: 3/6/2001 3:14:24 PM

    Friend Class CRect
        Implements _IShape


        ' Variable declarations
        Private POINT1 As CPoint
        ''' <summary>
        ''' POINT1 holds Left and Top; Point2 holds Right and Bottom. Nothing orders them, so the
        ''' rectangle keeps whatever values it is given.
        ''' </summary>
        Private Point2 As CPoint

        Private NullShape As Boolean

        ' Property name:  Top
        '  Description:  returns the y-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return

        Public Property Top() As Double
            Get
                ' Dereferences POINT1, so every accessor relies on the constructor having created
                ' both points.
                Top = POINT1.Y
            End Get
            Set(ByVal newValue As Double)
                POINT1.Y = newValue
            End Set
        End Property

        ' Property name:  Left
        '  Description:  returns the x-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Public Property Left() As Double
            Get
                Left = POINT1.X
            End Get
            Set(ByVal newValue As Double)
                POINT1.X = newValue
            End Set
        End Property

        ' Property name:  Bottom
        '  Description:  gets/sets the y-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 5:24:43 PM RESOLVED
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Public Property Bottom() As Double
            Get
                Bottom = Point2.Y
            End Get
            Set(ByVal newValue As Double)
                Point2.Y = newValue
            End Set
        End Property

        ' Property name:  Right
        '  Description:  gets/sets the x-coordinate
        ' Return Values:  double
        '     Arguments:  
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Public Property Right() As Double
            Get
                Right = Point2.X
            End Get
            Set(ByVal newValue As Double)
                Point2.X = newValue
            End Set
        End Property

        ' Property name:  SetNull
        '  Description:  sets a CRect shape to null--used internally only
        ' Return Values:  none--shape is set to null
        '     Arguments:  none
        '    Revisions:

        Friend WriteOnly Property SetNull() As Boolean
            Set(ByVal Value As Boolean)
                ' Writes the same flag as the interface's MakeNull.
                NullShape = Value
            End Set
        End Property

        ' Property name:  Bottom
        '  Description:  returns the bottom value
        ' Return Values:  double
        '     Arguments:  
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
            Get
                _IShape_Bottom = Point2.Y
            End Get

        End Property

        ' Property name:  IsNull
        '  Description:  returns the NullShape value
        ' Return Values:  Boolean
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return

        Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
            Get
                _IShape_IsNull = NullShape
            End Get

        End Property

        ' Property name:  Left
        '  Description:  returns the left value
        ' Return Values:  Double
        '     Arguments:  
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Private ReadOnly Property _IShape_Left() As Double Implements _IShape.Left
            Get
                _IShape_Left = POINT1.X
            End Get

        End Property

        ' Property name:  MakeNull
        '  Description:  write-only property
        ' Return Values:  Double
        '     Arguments:  none
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull

            Set(ByVal Value As Boolean)
                NullShape = Value
            End Set

        End Property

        ' Property name:  Right
        '  Description:  returns right value
        ' Return Values:  Double
        '     Arguments:  
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return
        Private ReadOnly Property _IShape_Right() As Double Implements _IShape.Right
            Get
                _IShape_Right = Point2.X
            End Get

        End Property

        ' Property name:  Top
        '  Description:  returns the top value
        ' Return Values:  Double
        '     Arguments:  
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return

        Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
            Get
                _IShape_Top = POINT1.Y
            End Get

        End Property

        ' Sub name:  MakeEmpty
        '  Description:  nullifies the Original and Sizing points
        ' Return Values:
        '     Arguments:  none
        '    Revisions:

        Public Sub MakeEmpty()
            ' reset original point to 0,0
            ' reset sized point to 0,0
            POINT1.X = 0.0
            ' The result equals a freshly built rectangle, since a new CPoint starts at 0,0.
            ' CPolygon and CPolyLine still call this to make their starting extent explicit.
            POINT1.Y = 0.0
            Point2.X = 0.0
            Point2.Y = 0.0

        End Sub

        ' Sub name:  Make
        '  Description:  creates the rectangle object
        ' Return Values:  none
        '     Arguments:  originPoint  and sizePoint
        '    Revisions:

        Public Sub Make(ByVal originPoint As CPoint, ByVal sizePoint As CPoint)
            ' set the rectangles top,left point to the origin point
            ' set the rectangles bottom,right point to the size point
            POINT1.X = originPoint.X
            ' Coordinates are copied, so later changes to originPoint or sizePoint do not move the
            ' rectangle.
            POINT1.Y = originPoint.Y
            Point2.X = sizePoint.X
            Point2.Y = sizePoint.Y

        End Sub

        ' Sub name:  MakeXY
        '  Description:  similar to Make, create the rectangle object
        ' Return Values:  none
        '     Arguments:  x1, y1, x2, y2 coordinates
        '    Revisions:

        Public Sub MakeXY(ByVal x1 As Double, ByVal y1 As Double, _
                           ByVal x2 As Double, ByVal y2 As Double)
            ' set the rectangles top,left x and y coordinates to x1 and y1
            ' set the rectangles bottom, right x and y coordinates to x2 and y2
            POINT1.X = x1
            ' Example: MakeXY(0, 10, 5, 2) gives Left 0, Top 10, Right 5, Bottom 2. CPolygon.Add
            ' treats Top as the larger y, so y1 is expected to be the greater value.
            POINT1.Y = y1
            Point2.X = x2
            Point2.Y = y2

        End Sub

        ' Function name:  IShape_Distance
        '  Description:  returns the distance between two shapes
        ' Return Values:  double--the distance
        '     Arguments:  aShape--the variant object
        '         Calls:  DistanceTo -- point, polyline, polygon
        '    Revisions:
        '       3/5/2001 3:25:50PM  Not Implemented

        Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
            MsgBox("NOT IMPLEMENTED")
            _IShape_Distance = 0.0

        End Function

        ' Function name:  CRect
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
            On Error GoTo HandleErr
            ' Both points must exist before any accessor or MakeEmpty runs; a failure here is
            ' raised again under this source.
            POINT1 = New CPoint
            Point2 = New CPoint
            Exit Sub
HandleErr:
            Err.Source = "CRect::Class_Initialize"
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Sub

    End Class

End Namespace

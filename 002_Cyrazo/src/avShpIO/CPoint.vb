Option Explicit On
Option Strict On

Namespace avShpIO

    ' cl_CPoint
    '
    ' Declares a point object
    '
    ' References:
    '
    ' Last Modified: 3/6/2001 3:14:24 PM

    Friend Class CPoint
        Implements _IShape

        ' Variable declarations
        Private Xcoord As Double
        Private Ycoord As Double

        ''' <summary>
        ''' Marks a shape with no coordinates. Distance refuses to measure to or from a shape with
        ''' this flag set.
        ''' </summary>
        Private NullShape As Boolean

        ' Property name:  X
        '  Description:  gets or sets the x-coordinate
        ' Return Values:  double x coordinate
        '     Arguments:
        '    Revisions:
        '       3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return

        Property X() As Double
            Get
                X = Xcoord
            End Get
            Set(ByVal newValue As Double)
                Xcoord = newValue
            End Set
        End Property

        ' Property name:  Y
        '  Description:  gets or sets the Y-coordinate
        ' Return Values:  double y coordinate
        '     Arguments:
        '    Revisions:
        '     3/5/2001 7 3:12:26 PM had problem with return values
        ' 3/29/2001 12:12:40 PM assignment worked; need to see return

        Property Y() As Double
            Get
                Y = Ycoord
            End Get
            Set(ByVal newValue As Double)
                Ycoord = newValue
            End Set
        End Property

        ' Property name:  SetNull
        '  Description:  sets a point shape to null--used internally only
        ' Return Values:  none--shape is set to null
        '     Arguments:  none
        '    Revisions:

        Friend WriteOnly Property SetNull() As Boolean
            Set(ByVal Value As Boolean)
                ' This Friend setter writes the same flag as the interface's MakeNull.
                NullShape = Value
            End Set
        End Property

        ' Property name:  Bottom
        '  Description:  returns y-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  intially set to NullShape
        Private ReadOnly Property Bottom() As Double Implements _IShape.Bottom
            Get
                ' A point's extent collapses onto the point itself, so Bottom and Top both give Y,
                ' and Left and Right both give X.
                Bottom = Ycoord
            End Get
        End Property

        ' Property name:  IsNull
        '  Description:  returns NullShape
        ' Return Values:  boolean
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  initially set to NullShape
        Private ReadOnly Property IsNull() As Boolean Implements _IShape.IsNull
            Get
                IsNull = NullShape
            End Get
        End Property

        ' Property name:  Left
        '  Description:  returns x-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  initially set to NullShape
        Private ReadOnly Property Left() As Double Implements _IShape.Left
            Get
                Left = Xcoord
            End Get
        End Property

        ' Property name:  MakeNull
        '  Description:  write-only property--used internally
        ' Return Values:  boolean
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  initially set to NullShape
        Private WriteOnly Property MakeNull() As Boolean Implements _IShape.MakeNull
            Set(ByVal Value As Boolean)
                NullShape = Value
            End Set
        End Property

        ' Property name:  Right
        '  Description:  returns x-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  initially set to NullShape
        Private ReadOnly Property Right() As Double Implements _IShape.Right
            Get
                Right = Xcoord
            End Get
        End Property

        ' Property name:  Top
        '  Description:  returns y-coordinate
        ' Return Values:  double
        '     Arguments:  none
        '    Revisions:
        '     3/5/2001 9:02:27 AM  initially set to NullShape

        Private ReadOnly Property Top() As Double Implements _IShape.Top
            Get
                Top = Ycoord
            End Get
        End Property
        ' Function name:  IShape_Distance
        '  Description:  returns the distance between two shapes
        ' Return Values:  double--the distance
        '     Arguments:  aShape--the variant object
        '         Calls:  DistanceTo -- point, polyline, polygon
        '    Revisions:
        '       3/5/2001 3:25:50PM 
        '       3/11/2001 4:21:01 PM



        Private Function IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance

            ' Every failure below lands in HandleErr and is raised again with its number, source
            ' and description kept. That includes the null check's own raise and a failed cast of
            ' aShape to _IShape.
            On Error GoTo HandleErr

            ' Make sure shapes are not null

            If CType(aShape, _IShape).IsNull Or NullShape Then
                ' Or evaluates both sides, so aShape must implement _IShape even when this point
                ' is itself null.
                Err.Raise(vbObjectError + 530, "CPoint::IShape_Distance", "Cannot compute distance to a null shape")
            End If

            ' TypeName gives the bare class name, so only these three classes are measured. Any
            ' other shape, CRect included, falls through and the result is 0.
            Select Case TypeName(aShape)

                Case "CPoint"
                    Dim shape1 As CPoint
                    shape1 = CType(aShape, CPoint)
                    IShape_Distance = DistanceToPoint(shape1)
                    ' aShape is ByRef; it is written back with the same object it already held.
                    aShape = shape1
                    Exit Function

                Case "CPolyLine"
                    Dim shape2 As CPolyLine
                    shape2 = CType(aShape, CPolyLine)
                    IShape_Distance = DistanceToPolyLine(shape2)
                    aShape = shape2
                    Exit Function

                Case "CPolygon"
                    Dim shape3 As CPolygon
                    shape3 = CType(aShape, CPolygon)
                    IShape_Distance = DistanceToPolygon(shape3)
                    aShape = shape3
                    Exit Function

            End Select

            Exit Function

HandleErr:
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Function

        ' Function name:  DistanceToPoint
        '  Description:  private function
        ' Return Values:  double distance
        '     Arguments:  aPoint--the point being tested
        '         Calls:
        '    Revisions:
        '       3/5/2001 3:41:02PM 
        '       3/11/2001 4:22:16 PM

        Private Function DistanceToPoint(ByRef aPoint As CPoint) As Double

            On Error GoTo HandleErr


            If Xcoord = aPoint.X And Ycoord = aPoint.Y Then
                DistanceToPoint = 0.0
            Else
                ' Example: from (0,0) to (3,4) the distance is sqrt(9 + 16) = 5.
                DistanceToPoint = Math.Sqrt((Xcoord - aPoint.X) ^ 2 + (Ycoord - aPoint.Y) ^ 2)
            End If

            Exit Function

HandleErr:
            Err.Source = "CPoint::DistanceToPoint"
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Function

        ' Function name:  DistanceToPolyLine
        '  Description:  private function
        ' Return Values:  double distance
        '     Arguments:  aPolyLine--the polyline being tested
        '         Calls:
        '    Revisions:
        '       3/5/2001 3:41:02PM 
        '       3/11/2001 4:22:16 PM

        Private Function DistanceToPolyLine(ByRef aPolyLine As CPolyLine) As Double

            'variable declarations
            Dim prevPoint As CPoint = Nothing
            Dim startPoint As CPoint
            Dim endPoint As CPoint
            Dim MyPart As CPart

            Dim nextPoint As CPoint

            Dim d1 As Double, uStar As Double, xVector As Double, yVector As Double
            Dim xTemp As Double, yTemp As Double, segVector As Double

            Dim i As Integer, numParts As Integer
            Dim numCoords As Integer
            Dim shortCoordNum() As Integer
            Dim Dist As Double
            Dim tempX As Double, tempY As Double
            Dim HasNext As Boolean

            ' Indexed by part number from 1, matching the Collection, so slot 0 stays unused. Each
            ' slot ends up holding the vertex whose neighbouring segments are tested in the second
            ' pass.
            ReDim shortCoordNum(aPolyLine.Count)

            Dim flag As Boolean

            ' Dist is seeded from the very first vertex of the first part. Every later vertex is
            ' compared against that running minimum.
            flag = False


            ' With no parts, or parts holding no points, Dist is never assigned and the result is
            ' 0.
            numParts = 0
            For Each MyPart In aPolyLine ' the parts of the polyline
                numParts = numParts + 1
                numCoords = 0
                For Each startPoint In MyPart ' the points in each part
                    numCoords = numCoords + 1

                    ' begin distance processing
                    If numCoords = 1 Then
                        If flag = False Then
                            Dist = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)
                            shortCoordNum(numParts) = numCoords
                            flag = True
                        Else

                            tempX = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)
                            ' Each part's slot starts at vertex 1, whether or not that vertex
                            ' beats Dist.
                            shortCoordNum(numParts) = numCoords

                            If tempX < Dist Then
                                Dist = tempX

                            End If

                        End If


                    Else

                        tempX = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)

                        If tempX < Dist Then

                            Dist = tempX
                            ' A later vertex takes the slot only when it beats the minimum so far
                            ' across all parts, not just within this part.
                            shortCoordNum(numParts) = numCoords

                        End If
                    End If

                    ' Every segment ending at this vertex is measured as well.
                    If numCoords > 1 Then
                        d1 = SegmentDistance(prevPoint, startPoint)
                        If d1 < Dist Then Dist = d1
                    End If
                    prevPoint = startPoint


                Next

            Next

            ' find the two ends points around each point
            For i = 1 To aPolyLine.Count

                ' The nearest point on a line can lie inside a segment rather than at a vertex. So
                ' this second pass tests the segments touching each part's chosen vertex.
                MyPart = aPolyLine.Item(i)
                numCoords = MyPart.Count

                Select Case shortCoordNum(i)

                    ' Case 1 is tested before Case numCoords. Both end branches assume the part
                    ' holds at least two points.
                    Case 1

                        startPoint = MyPart.Item(1)
                        endPoint = MyPart.Item(2)
                        ' An end vertex has only one neighbouring segment.
                        HasNext = False
                    Case numCoords

                        startPoint = MyPart.Item(numCoords)
                        endPoint = MyPart.Item(numCoords - 1)
                        HasNext = False

                    Case Else
                        startPoint = MyPart.Item(shortCoordNum(i))
                        endPoint = MyPart.Item(shortCoordNum(i) - 1)
                        nextPoint = MyPart.Item(shortCoordNum(i) + 1)
                        HasNext = True
                End Select

                ' (xVector, yVector) runs along the segment from startPoint; (xTemp, yTemp) runs
                ' from startPoint to this point.
                xVector = endPoint.X - startPoint.X
                yVector = endPoint.Y - startPoint.Y

                xTemp = (Xcoord - startPoint.X)
                yTemp = (Ycoord - startPoint.Y)

                segVector = Math.Sqrt(xVector ^ 2 + yVector ^ 2)
                ' uStar is the signed length of this point's projection onto the segment. A
                ' zero-length segment from a repeated vertex gives 0/0, which is NaN, so every
                ' comparison below fails and the segment is skipped.
                uStar = (xVector * xTemp + yVector * yTemp) / (segVector)

                ' Only a foot falling strictly between the two vertices is used. Beyond either end
                ' the nearest point is a vertex, already measured in the first pass.
                If uStar > 0 Then
                    ' Projection vector: uStar times the unit direction of the segment.
                    tempX = uStar * 1 / segVector * xVector
                    tempY = uStar * 1 / segVector * yVector

                    If Math.Sqrt(tempX ^ 2 + tempY ^ 2) < segVector Then
                        ' Perpendicular distance. Example: segment (0,0) to (4,0) and point (1,3)
                        ' give uStar = 4/4 = 1 and foot (1,0); since 1 < 4, d1 = 3.
                        d1 = Math.Sqrt((xTemp - tempX) ^ 2 + (yTemp - tempY) ^ 2)
                        If d1 < Dist Then Dist = d1
                    End If
                End If

                ' An interior vertex also gets the segment to its following vertex tested.
                If HasNext Then

                    xVector = nextPoint.X - startPoint.X
                    yVector = nextPoint.Y - startPoint.Y

                    xTemp = (Xcoord - startPoint.X)
                    yTemp = (Ycoord - startPoint.Y)

                    segVector = Math.Sqrt(xVector ^ 2 + yVector ^ 2)
                    uStar = (xVector * xTemp + yVector * yTemp) / (segVector)

                    If uStar > 0 Then
                        tempX = uStar * 1 / segVector * xVector
                        tempY = uStar * 1 / segVector * yVector

                        If Math.Sqrt(tempX ^ 2 + tempY ^ 2) < segVector Then
                            d1 = Math.Sqrt((xTemp - tempX) ^ 2 + (yTemp - tempY) ^ 2)
                            If d1 < Dist Then Dist = d1
                        End If
                    End If

                End If

            Next

            DistanceToPolyLine = Dist

        End Function

        ' Function name:  DistanceToPolygon
        '  Description:  private function
        ' Return Values:  double distance
        '     Arguments:  aPolygon--the polygon being tested
        '         Calls:
        '    Revisions:
        '       3/5/2001 3:41:02PM 
        '       3/11/2001 4:22:16 PM

        Private Function DistanceToPolygon(ByRef aPolygon As CPolygon) As Double

            'variable declarations
            Dim prevPoint As CPoint = Nothing
            Dim startPoint As CPoint
            Dim endPoint As CPoint
            Dim MyPart As CPart

            Dim nextPoint As CPoint

            Dim d1 As Double, uStar As Double, xVector As Double, yVector As Double
            Dim xTemp As Double, yTemp As Double, segVector As Double

            Dim i As Integer, numParts As Integer
            Dim numCoords As Integer
            Dim shortCoordNum() As Integer
            Dim Dist As Double
            Dim tempX As Double, tempY As Double

            ReDim shortCoordNum(aPolygon.Count)

            Dim flag As Boolean

            ' Seeding and slot rules are the same as in DistanceToPolyLine.
            flag = False


            numParts = 0
            For Each MyPart In aPolygon ' the parts of the polygon
                numParts = numParts + 1
                numCoords = 0
                For Each startPoint In MyPart ' the points in each part
                    numCoords = numCoords + 1

                    ' begin distance processing
                    If numCoords = 1 Then
                        If flag = False Then
                            Dist = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)
                            shortCoordNum(numParts) = numCoords
                            flag = True
                        Else

                            tempX = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)
                            shortCoordNum(numParts) = numCoords

                            If tempX < Dist Then
                                Dist = tempX

                            End If

                        End If


                    Else

                        tempX = Math.Sqrt((Xcoord - startPoint.X) ^ 2 + (Ycoord - startPoint.Y) ^ 2)

                        If tempX < Dist Then

                            Dist = tempX
                            shortCoordNum(numParts) = numCoords

                        End If
                    End If

                    ' Every segment ending at this vertex is measured as well.
                    If numCoords > 1 Then
                        d1 = SegmentDistance(prevPoint, startPoint)
                        If d1 < Dist Then Dist = d1
                    End If
                    prevPoint = startPoint


                Next

            Next

            ' find the two ends points around each point
            For i = 1 To aPolygon.Count

                MyPart = aPolygon.Item(i)
                numCoords = MyPart.Count

                ' Unlike the polyline case, every vertex of a ring has two neighbouring segments,
                ' so both are always tested.
                Select Case shortCoordNum(i)

                    Case 1

                        startPoint = MyPart.Item(1)
                        endPoint = MyPart.Item(2)
                        ' The ring is taken as closed, with its last point repeating the first. So
                        ' the segment before vertex 1 runs to numCoords - 1, not to numCoords.
                        nextPoint = MyPart.Item(numCoords - 1)
                    Case numCoords

                        startPoint = MyPart.Item(numCoords)
                        endPoint = MyPart.Item(numCoords - 1)
                        ' The last vertex, being the first again, takes vertex 2 as its following
                        ' neighbour.
                        nextPoint = MyPart.Item(2)

                    Case Else


                        startPoint = MyPart.Item(shortCoordNum(i))
                        endPoint = MyPart.Item(shortCoordNum(i) - 1)
                        nextPoint = MyPart.Item(shortCoordNum(i) + 1)
                End Select


                ' start with the previous segment
                xVector = endPoint.X - startPoint.X
                yVector = endPoint.Y - startPoint.Y

                xTemp = (Xcoord - startPoint.X)
                yTemp = (Ycoord - startPoint.Y)

                segVector = Math.Sqrt(xVector ^ 2 + yVector ^ 2)
                ' Same projection test as in DistanceToPolyLine; a repeated vertex yields NaN and
                ' is skipped.
                uStar = (xVector * xTemp + yVector * yTemp) / (segVector)

                If uStar > 0 Then
                    tempX = uStar * 1 / segVector * xVector
                    tempY = uStar * 1 / segVector * yVector

                    If Math.Sqrt(tempX ^ 2 + tempY ^ 2) < segVector Then
                        d1 = Math.Sqrt((xTemp - tempX) ^ 2 + (yTemp - tempY) ^ 2)
                        If d1 < Dist Then Dist = d1
                    End If
                End If

                ' now do the following segment

                xVector = nextPoint.X - startPoint.X
                yVector = nextPoint.Y - startPoint.Y

                xTemp = (Xcoord - startPoint.X)
                yTemp = (Ycoord - startPoint.Y)

                segVector = Math.Sqrt(xVector ^ 2 + yVector ^ 2)
                uStar = (xVector * xTemp + yVector * yTemp) / (segVector)

                If uStar > 0 Then
                    tempX = uStar * 1 / segVector * xVector
                    tempY = uStar * 1 / segVector * yVector

                    If Math.Sqrt(tempX ^ 2 + tempY ^ 2) < segVector Then
                        d1 = Math.Sqrt((xTemp - tempX) ^ 2 + (yTemp - tempY) ^ 2)
                        If d1 < Dist Then Dist = d1
                    End If
                End If

            Next

            ' This is the distance to the outline only. A point inside the polygon gets its
            ' distance to the nearest edge, not 0.
            DistanceToPolygon = Dist

        End Function

        ' Function name:  CPoint
        '  Description:  class constructor
        ' Return Values:  none
        '     Arguments:  none
        '    Revisions:

        ' Perpendicular distance to the segment p1-p2 when the foot lies strictly inside it;
        ' otherwise Double.MaxValue.
        Private Function SegmentDistance(ByVal p1 As CPoint, ByVal p2 As CPoint) As Double
            Dim xVector As Double = p2.X - p1.X
            Dim yVector As Double = p2.Y - p1.Y
            Dim xTemp As Double = Xcoord - p1.X
            Dim yTemp As Double = Ycoord - p1.Y
            Dim segVector As Double = Math.Sqrt(xVector ^ 2 + yVector ^ 2)
            Dim uStar As Double = (xVector * xTemp + yVector * yTemp) / segVector
            SegmentDistance = Double.MaxValue
            If uStar > 0 And uStar < segVector Then
                SegmentDistance = Math.Sqrt((xTemp - uStar / segVector * xVector) ^ 2 + (yTemp - uStar / segVector * yVector) ^ 2)
            End If
        End Function

        Public Sub New()
            MyBase.New()
            ' Because these are primitive variables, there is no need to create
            ' new instances of them unliked arrays of collections.  Primitive
            ' variables will call their Initialize function as soon as they are
            ' declared at the Class level. 
            ' (from GotDotNet)

            NullShape = False

        End Sub

    End Class

End Namespace

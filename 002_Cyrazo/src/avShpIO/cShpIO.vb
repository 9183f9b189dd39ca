' Reads the geometry of a shapefile and flattens it into one Single array, together with a number
' for the geometry kind. AddShapeFile checks that the .shp file and its .shx file exist and opens
' the file through CShapeFile. It shifts every coordinate so the file's Left/Bottom corner lands
' at the given x0/y0, then packs the points in a layout that depends on the shape type. Point and
' multipoint files give a count followed by x,y pairs, while polyline and polygon files give a
' point count before each part's pairs. Read errors are raised again to the caller, and IShape
' implements _IShape and declares a set of error codes.
Imports Microsoft.VisualBasic.Compatibility

Namespace avShpIO
<System.Runtime.InteropServices.ProgId("cShpIO_NET.cShpIO")> Public Class cShpIO
    ''' <summary>
    ''' Returns True only when the file opened and held at least one record. vData receives the
    ''' packed coordinates, and pType receives 1 to 4 for point, multipoint, polyline and polygon
    ''' files, or 5 just before any other type is raised as an error.
    ''' </summary>
    Public Function AddShapeFile(ByRef sSHPFile As String, ByVal x0 As Single, ByVal y0 As Single, ByRef vData As Object, ByRef pType As Short) As Boolean
        Dim NumOfShapes As Integer
        Dim Counter As Integer, i As Integer, Cnt As Integer

        Dim aFile As CFileName
        Dim aShp As CShapeFile

        Dim aPoint As CPoint
        Dim aMulti As CMultiPoint
        Dim aPoly As CPolygon
        Dim aPart As CPart
        Dim aPoly2 As CPolyLine

        Dim sngData() As Single

        aFile = New CFileName
        aShp = New CShapeFile

        ' vData gets a one-element array before any early exit, so a missing .shp or .shx returns
        ' False with vData holding a single 0.
        ReDim sngData(0)
        vData = VB6.CopyArray(sngData)

        If sSHPFile = vbNullString Then Exit Function
        If Not IsFile(sSHPFile) Then Exit Function

        'open the shapefile
        Dim strShx As String
        ' The .shx name is built by cutting a three-letter extension. IsFile is also False for a
        ' zero-length file.
        strShx = sTrimExt3(sSHPFile) & ".shx"

        If Not IsFile(strShx) Then Exit Function

        aFile.SetFileSpec = sSHPFile

        On Error GoTo Err_AddShapeFile

        aShp.SetFileSpec(aFile, CShapeFile.OPENCREATE.OPENIT, CShapeFile.SHAPEFILETYPE.typeNullShape)

        'get number of shapes in the shapefile
        NumOfShapes = aShp.Count

        ' x0 and y0 become offsets, so each stored coordinate is X - Left + x0: with Left 100, x0
        ' 5 and X 130 the stored value is 35. Both are ByVal, so the caller's values are
        ' untouched.
        x0 = x0 - aShp.Left
        y0 = y0 - aShp.Bottom

        'Return the data
        Select Case aShp.FileType
            Case CShapeFile.SHAPEFILETYPE.typePoint

                'set the output type

                pType = 1

                'dimension the data
                ReDim sngData(NumOfShapes * 2)

                ' Element 0 is kept for the point count and slots 1 to 2N hold the pairs, skipping
                ' null records. With 3 records of which 1 is null, Cnt ends at 4, the array is
                ' trimmed to 0..4 and element 0 becomes 2.
                Cnt = 0
                i = 0

                'Organize data in format
                'numpoints, pt1x,pt1y,pt2x,pt2y...ptNx,ptNy

                For Counter = 1 To NumOfShapes

                    aPoint = aShp.Item(Counter)

                    If Not CType(aPoint, _IShape).IsNull Then

                        Cnt = Cnt + 1
                        sngData(Cnt) = aPoint.X + x0 : Cnt = Cnt + 1
                        sngData(Cnt) = aPoint.Y + y0

                    End If

                Next

                'Remove the unused elements at the end
                ReDim Preserve sngData(Cnt)

                'Add total number of points to first element in array
                sngData(i) = Cnt / 2

                'Return the data
                vData = VB6.CopyArray(sngData)

            Case CShapeFile.SHAPEFILETYPE.typeMultiPoint

                'set the output type

                pType = 2

                ' The array grows by one slot per coordinate. Cnt counts points, not coordinates,
                ' across all records, and ends up in element 0.
                ReDim sngData(0)

                Cnt = 0
                i = 0

                'Organize data in format
                'numpoints, pt1x,pt1y,pt2x,pt2y...ptNx,ptNy

                For Counter = 1 To NumOfShapes

                    aMulti = aShp.Item(Counter)

                    If Not CType(aMulti, _IShape).IsNull Then

                        For Each aPoint In aMulti

                            Cnt = Cnt + 1
                            ReDim Preserve sngData(UBound(sngData) + 1)
                            sngData(UBound(sngData)) = aPoint.X + x0
                            ReDim Preserve sngData(UBound(sngData) + 1)
                            sngData(UBound(sngData)) = aPoint.Y + y0

                        Next aPoint

                    End If

                Next

                'Add total number of points to first element in array
                sngData(i) = Cnt

                'Return the data
                vData = VB6.CopyArray(sngData)

            Case CShapeFile.SHAPEFILETYPE.typePolyLine

                'set the output type
                pType = 3

                For Counter = 1 To NumOfShapes

                    aPoly2 = aShp.Item(Counter)

                    If Not CType(aPoly2, _IShape).IsNull Then

                        ' Each part is preceded by a slot for its point count. i marks that slot,
                        ' it is filled after the part's points are added, and then a fresh slot is
                        ' appended for the next part or record. Two parts of 2 and 3 points give
                        ' [2, four values, 3, six values, 0], where the last appended slot stays
                        ' 0. There is no overall count.
                        i = UBound(sngData)
                        Cnt = 0

                        For Each aPart In aPoly2

                            For Each aPoint In aPart
                                Cnt = Cnt + 1
                                ReDim Preserve sngData(UBound(sngData) + 1)
                                sngData(UBound(sngData)) = aPoint.X + x0
                                ReDim Preserve sngData(UBound(sngData) + 1)
                                sngData(UBound(sngData)) = aPoint.Y + y0
                            Next aPoint

                            'save the number of points of sngData accordingly
                            sngData(i) = Cnt

                            Cnt = 0
                            ReDim Preserve sngData(UBound(sngData) + 1)
                            i = UBound(sngData)

                        Next aPart

                    End If

                Next

                'Return the data
                vData = VB6.CopyArray(sngData)

            Case CShapeFile.SHAPEFILETYPE.typePolygon

                'set the output type
                pType = 4

                For Counter = 1 To NumOfShapes

                    aPoly = aShp.Item(Counter)

                    If Not CType(aPoly, _IShape).IsNull Then

                        ' Same layout as polylines: a point count for each part, followed by that
                        ' part's x,y pairs.
                        i = UBound(sngData)
                        Cnt = 0

                        For Each aPart In aPoly

                            For Each aPoint In aPart
                                Cnt = Cnt + 1
                                ReDim Preserve sngData(UBound(sngData) + 1)
                                sngData(UBound(sngData)) = aPoint.X + x0
                                ReDim Preserve sngData(UBound(sngData) + 1)
                                sngData(UBound(sngData)) = aPoint.Y + y0
                            Next aPoint

                            'save the number of points of sngData accordingly
                            sngData(i) = Cnt

                            Cnt = 0
                            ReDim Preserve sngData(UBound(sngData) + 1)
                            i = UBound(sngData)
                        Next aPart

                    End If

                Next

                'Return the data
                vData = VB6.CopyArray(sngData)

            Case Else

                'set the output type
                pType = 5

                ' The raise jumps to Err_AddShapeFile, which raises it again to the caller; pType
                ' is already 5 by then.
                Err.Raise(9999, "button click", "Unsupported shape type", Nothing, Nothing)
        End Select

        ' A file with zero records returns False even though it opened and vData was filled.
        If NumOfShapes <> 0 Then AddShapeFile = (True)

        aFile = Nothing
        aShp = Nothing

        Exit Function
' Raises the error again with the same number, source and description, so the cleanup above is
' skipped on failure.
Err_AddShapeFile:
        'Error trapping
        Err.Raise(Err.Number, Err.Source, Err.Description, Nothing, Nothing)
    End Function

End Class

Friend Class IShape
    Implements _IShape

    ''' <summary>
    ''' Each code is an offset from vbObjectError, the range set aside for object-defined errors.
    ''' </summary>
    Public Enum ERRORCODES
        NoSuchRecord = vbObjectError + 516
        RecordsNotMatch = vbObjectError + 517
        OffsetPastEOF = vbObjectError + 518
        InvalidShapeFile = vbObjectError + 519
        WrongShapeType = vbObjectError + 521
        TypeNotSupported = vbObjectError + 523
        FileDoesNotExist = vbObjectError + 524
        ArgNotOptional = vbObjectError + 525
        ShapeNotMatch = vbObjectError + 526
        InvalidObject = vbObjectError + 527
        CollectionERROR = vbObjectError + 528
        InvalidShapeType = vbObjectError + 529
        NullShape = vbObjectError + 530
    End Enum


    ReadOnly Property Top() As Double Implements _IShape.Top
        Get

        End Get
    End Property

    ReadOnly Property Bottom() As Double Implements _IShape.Bottom
        Get

        End Get
    End Property

    ReadOnly Property Left() As Double Implements _IShape.Left
        Get

        End Get
    End Property

    ReadOnly Property Right() As Double Implements _IShape.Right
        Get

        End Get
    End Property

    Public ReadOnly Property IsNull() As Boolean Implements _IShape.IsNull
        Get

        End Get
    End Property

    Public WriteOnly Property MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public Function Distance(ByRef aShape As Object) As Double Implements _IShape.Distance

    End Function

End Class
End Namespace

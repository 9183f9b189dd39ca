Namespace avShpIO
Friend Class CShapeFile
    ''' <summary>
    ''' Field order and sizes must stay as they are. Nine Integers (36 bytes) plus eight Doubles (64
    ''' bytes) make the 100-byte main header that one FileGet or FilePut moves. FileCode through
    ''' FileLength are stored big-endian and need Swap_32. version, shapeType and the box are
    ''' little-endian and are used as read.
    ''' </summary>
    Private Structure T_MainFileHeader
        Dim FileCode As Integer
        Dim u1 As Integer
        Dim u2 As Integer
        Dim u3 As Integer
        Dim u4 As Integer
        Dim u5 As Integer
        Dim FileLength As Integer
        Dim version As Integer
        Dim shapeType As Integer
        Dim BndBoxXmin As Double
        Dim BndBoxYmin As Double
        Dim BndBoxXmax As Double
        Dim BndBoxYmax As Double
        Dim BndBoxZmin As Double
        Dim BndBoxZmax As Double
        Dim BndboxMmin As Double
        Dim BndBoxMmax As Double
    End Structure

    Private Structure T_ShpRecordHeader
        Dim RecordNumber As Integer
        Dim ContentLength As Integer
    End Structure

    Private Structure T_ShxRecordHeader
        Dim offset As Integer
        Dim ContentLength As Integer
    End Structure

    Private Structure FourByteType
        Dim b1 As Byte
        Dim b2 As Byte
        Dim b3 As Byte
        Dim b4 As Byte
    End Structure

    Private Structure LongType
        Dim l As Integer
    End Structure

    Public Enum OPENCREATE
        OPENIT = 0
        CREATEIT = 1
    End Enum

    ''' <summary>
    ''' 1-based byte positions of the header fields as FileGet and FilePut use them. PutExtent
    ''' writes at 37, 45, 53 and 61, and the record writers put the file length at 25.
    ''' </summary>
    Private Enum HEADEROFFSETS
        FileCode = 1
        u1 = 5
        u2 = 9
        u3 = 13
        u4 = 17
        u5 = 21
        FileLength = 25
        version = 29
        ShpType = 33
        Xmin = 37
        Ymin = 45
        Xmax = 53
        Ymax = 61
        zmin = 69
        zmax = 77
        mmin = 85
        mmax = 93
    End Enum
    ''' <summary>
    ''' Sizes in bytes: the main header, one index entry (offset and length), and one main record
    ''' header (number and length).
    ''' </summary>
    Private Enum FILESIZES
        MainHeaderSize = 100
        IndexRecSize = 8
        shpRecSize = 8
    End Enum
    Private Const shpFileCode As Short = 9994
    Public Enum SHAPEFILETYPE
        typeNullShape = 0
        typePoint = 1
        typePolyLine = 3
        typePolygon = 5
        typeMultiPoint = 8
        typePointZ = 11
        typePolyLineZ = 13
        typePolygonZ = 15
        typeMultiPointZ = 18
        typePointM = 21
        typePolyLineM = 23
        typePolygonM = 25
        typeMultiPointM = 28
        typeMultiPatch = 31
    End Enum
    Private shapeType As Integer
    Private CFName As CFileName     'Stores our parsed filespec
    Private ShpMainFileHeader As T_MainFileHeader
    Private ShxMainFileHeader As T_MainFileHeader
    Private ShpRecordHeader As T_ShpRecordHeader
    Private ShxRecordHeader As T_ShxRecordHeader
    Private ShxFileHandle As Integer
    Private ShpFileHandle As Integer

    Private RecordCount As Integer
    Private ShpIsOpen As Boolean
    Private ShxIsOpen As Boolean
    Private Extent As CRect     'our currently stored extent
    Private HasExtent As Boolean    'True once a non-null shape's box is in Extent
    ReadOnly Property Left() As Double
        Get
            Left = Extent.Left
        End Get
    End Property
    ReadOnly Property Right() As Double
        Get
            Right = Extent.Right
        End Get
    End Property
    ReadOnly Property Top() As Double
        Get
            Top = Extent.Top
        End Get
    End Property
    ReadOnly Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
    End Property
    ReadOnly Property Count() As Integer
        Get
            Count = RecordCount
        End Get
    End Property
    ReadOnly Property FileType() As SHAPEFILETYPE
        Get
            FileType = shapeType
        End Get
    End Property

    ''' <summary>
    ''' Returns the record at a 1-based index as the class that matches the file's type. For any
    ''' other type nothing is assigned, and the result is Nothing.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As Object
        On Error GoTo ERR_HANDLER
        Select Case shapeType
            Case SHAPEFILETYPE.typePoint
                Item = ReadPoint(index)
            Case SHAPEFILETYPE.typePolygon
                Item = ReadPolygon(index)
            Case SHAPEFILETYPE.typePolyLine
                Item = ReadPolyLine(index)
            Case SHAPEFILETYPE.typeMultiPoint
                Item = (ReadMultiPoint(index))
            Case 2
            Case 4
        End Select

        Exit Function
ERR_HANDLER:
        Err.Source = "CShapeFile::Item"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' OPENIT needs both the .shp and the .shx file to exist, or error 12 is raised. CREATEIT
    ''' deletes any existing pair and writes fresh headers for aShapeType. Both files stay open on
    ''' this object's handles afterwards.
    ''' </summary>
    Public Sub SetFileSpec(ByRef FileSpec As CFileName, ByRef status As OPENCREATE, Optional ByRef aShapeType As SHAPEFILETYPE = SHAPEFILETYPE.typeNullShape)
        On Error GoTo ERR_HANDLER
        Dim ShpExists As Boolean, ShxExists As Boolean
        ShpExists = False
        ShxExists = False
        'set extension, and check for existense
        CFName = New CFileName
        CFName.SetExtension = "shp"     'sets the extension in the object
        CFName.SetFileSpec = FileSpec.GetFileSpec
        ' Dir$ returns the matching file name, compared here without regard to case.
        If UCase(Dir$(CFName.GetFileSpec)) = UCase(CFName.GetBaseName & "." & CFName.GetExtension) Then
            ShpExists = True
        End If
        'handle file setup
        If ((Not ShpExists) And (status = OPENCREATE.OPENIT)) Then
            Err.Raise(vbObjectError + 512 + 12, "C_ShapeFile::SetFileSpec", "The specified file " & CFName.GetFileSpec & " does not exist.")
        End If
        ' CREATEIT deletes an existing file so the new one starts empty, with the header written
        ' at position 1.
        If ShpExists And (status = OPENCREATE.CREATEIT) Then
            Kill(CFName.GetFileSpec)
        End If
        'Now handle the shx version.
        CFName.SetExtension = "shx"
        If UCase(Dir$(CFName.GetFileSpec)) = UCase(CFName.GetBaseName & "." & CFName.GetExtension) Then
            ShxExists = True
        End If
        'handle file setup
        If ((Not ShxExists) And (status = OPENCREATE.OPENIT)) Then
            Err.Raise(vbObjectError + 512 + 12, "C_ShapeFile::SetFileSpec", "The specified file " & CFName.GetFileSpec & " does not exist.")
        End If
        If ShxExists And (status = OPENCREATE.CREATEIT) Then
            Kill(CFName.GetFileSpec)
        End If
        'open the shx file, it's righ the index, doesn't need no stinkin seek to geometry etc
        CFName.SetExtension = "shx"
        ' FreeFile returns the same number until that number is opened, so each call must come
        ' right before the FileOpen that uses it.
        ShxFileHandle = FreeFile()
        'opens shp for reading or writing, shared not supportex. Access denied on all other attempts
        FileOpen(ShxFileHandle, CFName.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.Default)
        ShpFileHandle = FreeFile()
        CFName.SetExtension = "shp"     'sets the extension in the object
        FileOpen(ShpFileHandle, CFName.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.Default)
        If status = OPENCREATE.OPENIT Then
            'Read the headers from the shp and shx files
            FileGet(ShxFileHandle, ShxMainFileHeader)
            'have to reverse byte order shapefile specs says big endian
            With ShxMainFileHeader
                .FileCode = Swap_32(.FileCode)
                .FileLength = Swap_32(.FileLength)
                .u1 = Swap_32(.u1)
                .u2 = Swap_32(.u2)
                .u3 = Swap_32(.u3)
                .u4 = Swap_32(.u4)
                .u5 = Swap_32(.u5)

                'dont set shapefile type, the main file is authoritive
                'Do a minimal check of header validity
                If .FileCode <> shpFileCode Then
                    LibFileIO.FileClose(ShxFileHandle)
                    LibFileIO.FileClose(ShpFileHandle)
                    Err.Raise(vbObjectError + 512 + 7, "C_ShapeFile::SetFileSpec", "The shx file has an invalid shape code in the main header.")
                End If
            End With
            FileGet(ShpFileHandle, ShpMainFileHeader)
            'We only use the extent from the shp file header. This is the case because
            'the shp file extent refers to the extent of data written, the shx file
            'extent refers to the extent of the data supposed to be,but perhaps not
            'written yet.
            With ShpMainFileHeader
                ' The box doubles are little-endian, so the extent is taken as read; only the
                ' integer fields below need swapping.
                Extent.Left = .BndBoxXmin
                Extent.Right = .BndBoxXmax
                Extent.Top = .BndBoxYmax
                Extent.Bottom = .BndBoxYmin

                .FileCode = Swap_32(.FileCode)
                .FileLength = Swap_32(.FileLength)
                .u1 = Swap_32(.u1)
                .u2 = Swap_32(.u2)
                .u3 = Swap_32(.u3)
                .u4 = Swap_32(.u4)
                .u5 = Swap_32(.u5)
                If .FileCode <> shpFileCode Then
                    LibFileIO.FileClose(ShpFileHandle)
                    LibFileIO.FileClose(ShxFileHandle)
                    Err.Raise(vbObjectError + 512 + 7, "C_ShapeFile::SetFileSpec", "The shp file has an invalid shape code in the main header.")
                End If
            End With
            'we can just derive it from the file lengths
            'Assume every recordcount is present. Hard to verify without a lot more
            'file I/O, due to the big endian bit
            RecordCount = (ShxMainFileHeader.FileLength - 50) / 4
            HasExtent = RecordCount > 0
            'if we have an open file then I think the shapeType from the already
            'existing shapefile should be the canonical value (despite the
            'need for Shapefilex to open mixed shapetype shapefiles.
            shapeType = ShpMainFileHeader.shapeType
            ShpIsOpen = True
            ShxIsOpen = True
        Else
            If aShapeType = SHAPEFILETYPE.typeNullShape Then
                'Cannot create a file(new) without knowing what type to create
                LibFileIO.FileClose(ShxFileHandle)
                LibFileIO.FileClose(ShpFileHandle)
                Err.Raise(vbObjectError + 512 + 13, "C_ShapeFile::SetFileSpec", "The ShapeType argument is not optional when argument status is CREATEIT")
            End If
            shapeType = aShapeType
            Extent.Left = 0
            Extent.Right = 0
            Extent.Bottom = 0
            Extent.Top = 0
            'the following method puts the main file headers, both shx and shp, initializing the
            'files for addition of records
            PutMainHeaders()
            RecordCount = 0
            HasExtent = False
        End If
        Exit Sub

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    ''' <summary>
    ''' The shape's TypeName must match the type the file was opened or created with, or error 16 is
    ''' raised; any other class raises error 17. A null shape becomes a null record and skips the
    ''' extent update.
    ''' </summary>
    Public Sub Add(ByRef aShape As Object)
        On Error GoTo ERR_HANDLER
        Dim aMyShape As _IShape = aShape
        'W need to make sure that we are writing a shape of the correct type
        'to the file we have initialized. Accordingly we use typenames checking
        Select Case TypeName(aShape)
            Case "CPoint"
                If shapeType <> SHAPEFILETYPE.typePoint Then
                    Err.Raise(vbObjectError + 512 + 16, "CShapeFile::Add", "Cannot add type CPoint to a ShapeFile initialized as other type")
                End If
                If aMyShape.IsNull Then
                    PutNull()
                    Exit Sub
                Else
                    Dim aPoint As CPoint = aShape
                    Me.PutPoint(aPoint)
                    aShape = aPoint
                End If
            Case "CPolyLine"
                If shapeType <> SHAPEFILETYPE.typePolyLine Then
                    Err.Raise(vbObjectError + 512 + 16, "CShapeFile::Add", "Cannot add type CPolyline to a ShapeFile initialized as other type")
                End If
                If aMyShape.IsNull Then
                    PutNull()
                    Exit Sub
                Else
                    Dim aPolyLine As CPolyLine = aShape
                    Me.PutPolyLine(aPolyLine)
                    aShape = aPolyLine
                End If
            Case "CPolygon"
                If shapeType <> SHAPEFILETYPE.typePolygon Then
                    Err.Raise(vbObjectError + 512 + 16, "CShapeFile::Add", "Cannot add type CPolygon to a ShapeFile initialized as other type")
                End If
                If aMyShape.IsNull Then
                    PutNull()
                    Exit Sub
                Else
                    Dim aPolygon As CPolygon = aShape
                    Me.PutPolygon(aPolygon)
                    aShape = aPolygon

                End If
            Case "CMultiPoint"
                If shapeType <> SHAPEFILETYPE.typeMultiPoint Then
                    Err.Raise(vbObjectError + 512 + 16, "CShapeFile::Add", "Cannot add type CMultiPoint to a ShapeFile initialized as other type")
                End If
                If aMyShape.IsNull Then
                    PutNull()
                    Exit Sub
                Else
                    Dim amultiPoint As CMultiPoint = aShape
                    Me.PutMultiPoint(amultiPoint)
                    aShape = amultiPoint
                End If
            Case Else
                Err.Raise(vbObjectError + 512 + 17, "CShapeFile::Add", "Invalid shape type")
        End Select
        Exit Sub

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Function ReadPoint(ByVal index As Integer) As CPoint
        On Error GoTo ERR_HANDLER
        Dim x As Double, y As Double, nt As Integer
        'make sure we can find the offset for the record
        If Not FindOffset(index) Then
            Exit Function
        End If
        ' The index offset is in 16-bit words. Doubling it gives bytes and adding 1 makes a
        ' 1-based FileGet position, so offset 50 reads the record header at byte 101.
        GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
        'be sure that we are reading the correct thing
        If ShpRecordHeader.RecordNumber <> index Then   'protect fro file corruption? 
            Err.Raise(vbObjectError + 512 + 5, "CShapeFile::ReadPoint", "Index Record does not match main file Record")
        End If

        'read the correct thing from the file at shx indicated record
        FileGet(ShpFileHandle, nt)
        ' A null record (type 0) is returned as a null point; any type other than the file's
        ' own raises error 14.
        If (nt <> shapeType) And (nt <> 0) Then
            Err.Raise(vbObjectError + 512 + 14, "CShapeFile::ReadPoint", "A shape type does not match main header type.")
        End If
        If nt = 0 Then
            ReadPoint = New CPoint
            ReadPoint.SetNull = True
            Exit Function
        End If


        FileGet(ShpFileHandle, x)   'get X coodr
        FileGet(ShpFileHandle, y)   'get Y coodr
        ReadPoint = New CPoint
        ReadPoint.X = x
        ReadPoint.Y = y
        Exit Function

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Private Function ReadPolyLine(ByVal index As Integer) As CPolyLine
        On Error GoTo ERR_HANDLER
        Dim x As Double, y As Double, ntype As Integer, numParts As Integer, I As Integer, _
        j As Integer, pointCount As Integer, parts() As Integer
        Dim aPolyLine As CPolyLine
        Dim aPart As CPart
        Dim aPoint As CPoint

        'make sure we can find the offset for the record
        If Not FindOffset(index) Then
            Err.Raise(vbObjectError + 512 + 6, "CShapeFile::ReadPolyLine", "The offset read from index file is larger then the mainfile size")
            Exit Function
        End If
        GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
        'be sure that we are reading the correct Record
        If ShpRecordHeader.RecordNumber <> index Then   'protect fro file corruption?
            Err.Raise(vbObjectError + 512 + 5, "CShapeFile::ReadPolyLine", "Index Record does not match main file Record")
        End If

        'Read the shapetype from the featureFile
        FileGet(ShpFileHandle, ntype)
        If (ntype <> shapeType) And (ntype <> 0) Then
            Err.Raise(vbObjectError + 512 + 14, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")
        End If
        If ntype = 0 Then
            aPolyLine = New CPolyLine
            aPolyLine.SetNull = True
            ReadPolyLine = aPolyLine
            Exit Function
        End If
        aPolyLine = New CPolyLine

        'Read the extent into our Rectangle
        FileGet(ShpFileHandle, x)   'Get Left
        aPolyLine.Left = x
        FileGet(ShpFileHandle, x)   'Get Bottom
        aPolyLine.Bottom = x
        FileGet(ShpFileHandle, x)   'get Right
        aPolyLine.Right = x
        FileGet(ShpFileHandle, x)   'get Top
        aPolyLine.Top = x

        FileGet(ShpFileHandle, numParts)    'Get numbParts
        FileGet(ShpFileHandle, pointCount)  'Get total pointCount for all parts
        ' The counts come from the file, so they are checked against the bytes left before any
        ' array is sized or point read. The products are Long so that large counts cannot overflow
        ' Integer arithmetic.
        If numParts < 0 OrElse pointCount < 0 OrElse Not DataFits(4L * numParts + 16L * pointCount) Then
            Err.Raise(vbObjectError + 512 + 15, "CShapeFile::ReadPolyLine", "The part or point count of a record exceeds the main file size")
        End If

        ReDim parts(numParts - 1)
        FileGet(ShpFileHandle, parts)
        ' Part starts must not go down and must not pass pointCount. Then each loop below reads
        ' zero or more points, and together the loops read exactly pointCount.
        If Not PartsInRange(parts, pointCount) Then
            Err.Raise(vbObjectError + 512 + 15, "CShapeFile::ReadPolyLine", "A part index of a record lies outside its point count")
        End If
        For I = 0 To numParts - 1   'for each part
            aPart = New CPart
            If I <> numParts - 1 Then
                ' A part runs from its start index up to the next part's start, and the last part
                ' runs to pointCount. Parts {0, 3} with pointCount 5 give parts of 3 and 2 points.
                For j = parts(I) To parts(I + 1) - 1
                    aPoint = New CPoint
                    FileGet(ShpFileHandle, x)   'get X coodr
                    FileGet(ShpFileHandle, y)   'get Y coodr
                    aPoint.X = x
                    aPoint.Y = y

                    aPart.Add((aPoint))
                Next j
            Else
                For j = parts(I) To pointCount - 1
                    aPoint = New CPoint
                    FileGet(ShpFileHandle, x)   'get X coodr
                    FileGet(ShpFileHandle, y)   'get Y coodr
                    aPoint.X = x
                    aPoint.Y = y

                    aPart.Add((aPoint))
                Next j

            End If
            aPolyLine.Add(aPart)
        Next I

        ReadPolyLine = aPolyLine
        Exit Function

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Private Function ReadPolygon(ByVal index As Integer) As CPolygon
        On Error GoTo ERR_HANDLER
        Dim x As Double, y As Double, ntype As Integer, numParts As Integer, I As Integer, _
        j As Integer, pointCount As Integer, parts() As Integer
        Dim aPolygon As CPolygon
        Dim aPart As CPart
        Dim aPoint As CPoint

        'make sure we can find the offset for the record
        If Not FindOffset(index) Then
            Err.Raise(vbObjectError + 512 + 6, "CShapeFile::ReadPolygon", "The offset read from index file is larger then the mainfile size")
            Exit Function
        End If
        GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
        'be sure that we are reading the correct Record
        If ShpRecordHeader.RecordNumber <> index Then   'protect fro file corruption?
            Err.Raise(vbObjectError + 512 + 5, "CShapeFile::ReadPolygon", "Index Record does not match main file Record")
        End If

        'Read the shapetype from the featureFile
        FileGet(ShpFileHandle, ntype)
        If (ntype <> shapeType) And (ntype <> 0) Then
            Err.Raise(vbObjectError + 512 + 14, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")
        End If
        If ntype = 0 Then
            aPolygon = New CPolygon
            aPolygon.SetNull = True
            ReadPolygon = aPolygon
            Exit Function
        End If
        aPolygon = New CPolygon

        'Read the extent into our Rectangle
        FileGet(ShpFileHandle, x)   'Get Left
        aPolygon.Left = x
        FileGet(ShpFileHandle, x)   'Get Bottom
        aPolygon.Bottom = x
        FileGet(ShpFileHandle, x)   'get Right
        aPolygon.Right = x
        FileGet(ShpFileHandle, x)   'get Top
        aPolygon.Top = x

        FileGet(ShpFileHandle, numParts)    'Get numbParts
        FileGet(ShpFileHandle, pointCount)  'Get total pointCount for all parts
        ' Same checks as in ReadPolyLine, made before sizing parts or reading points.
        If numParts < 0 OrElse pointCount < 0 OrElse Not DataFits(4L * numParts + 16L * pointCount) Then
            Err.Raise(vbObjectError + 512 + 15, "CShapeFile::ReadPolygon", "The part or point count of a record exceeds the main file size")
        End If

        ReDim parts(numParts - 1)
        FileGet(ShpFileHandle, parts)
        If Not PartsInRange(parts, pointCount) Then
            Err.Raise(vbObjectError + 512 + 15, "CShapeFile::ReadPolygon", "A part index of a record lies outside its point count")
        End If
        For I = 0 To numParts - 1   'for each part
            aPart = New CPart
            If I <> numParts - 1 Then
                For j = parts(I) To parts(I + 1) - 1
                    aPoint = New CPoint
                    FileGet(ShpFileHandle, x)   'get X coodr
                    FileGet(ShpFileHandle, y)   'get Y coodr
                    aPoint.X = x
                    aPoint.Y = y

                    aPart.Add((aPoint))
                Next j
            Else
                For j = parts(I) To pointCount - 1
                    aPoint = New CPoint
                    FileGet(ShpFileHandle, x)   'get X coodr
                    FileGet(ShpFileHandle, y)   'get Y coodr
                    aPoint.X = x
                    aPoint.Y = y

                    aPart.Add((aPoint))
                Next j

            End If
            aPolygon.Add(aPart)
        Next I

        ReadPolygon = aPolygon
        Exit Function

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Private Function ReadMultiPoint(ByVal index As Integer) As CMultiPoint
        On Error GoTo ERR_HANDLER
        Dim x As Double, y As Double, i As Integer, nt As Integer, nPt As Integer
        'make sure we can find the offset for the record
        Dim mP As CMultiPoint
        Dim aPt As CPoint
        If Not FindOffset(index) Then
            Err.Raise(vbObjectError + 512 + 6, "C_ShapeFile::ReadMultiPoint", "The offset read from index file is larger then the mainfile size")
            Exit Function
        End If
        GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
        'be sure that we are reading the correct thing
        If ShpRecordHeader.RecordNumber <> index Then   'protect fro file corruption?
            Err.Raise(vbObjectError + 512 + 5, "CShape_IO::ReadMultiPoint", "Index Record does not match main file Record")
        End If
        FileGet(ShpFileHandle, nt)
        If (nt <> shapeType) And (nt <> 0) Then
            Err.Raise(vbObjectError + 512 + 14, "C_ShapeFile::ReadPolys", "A shape type does not match main header type.")
        End If
        If (nt = 0) Then
            mP = New CMultiPoint
            mP.SetNull = True
            ReadMultiPoint = mP
            Exit Function
        End If

        mP = New CMultiPoint

        'Read the extent into our Rectangle
        FileGet(ShpFileHandle, x)   'Get Left
        mP.Left = x
        FileGet(ShpFileHandle, x)   'Get Bottom
        mP.Bottom = x
        FileGet(ShpFileHandle, x)   'get Right
        mP.Right = x
        FileGet(ShpFileHandle, x)   'get Top
        mP.Top = x
        FileGet(ShpFileHandle, nPt)
        If Not DataFits(16L * nPt) Then
            Err.Raise(vbObjectError + 512 + 15, "C_ShapeFile::ReadMultiPoint", "The point count of a record exceeds the main file size")
        End If
        For i = 0 To (nPt - 1)
            aPt = New CPoint
            FileGet(ShpFileHandle, x)
            FileGet(ShpFileHandle, y)
            aPt.X = x
            aPt.Y = y

            mP.Add((aPt))
        Next i
        ReadMultiPoint = mP
        Exit Function

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' Seek gives the 1-based position of the next byte, so the bytes left are LOF - Seek + 1. With
    ''' LOF 200 and Seek 101 there are 100.
    ''' </summary>
    Private Function DataFits(ByVal byteCount As Long) As Boolean
        'true when byteCount bytes remain in the main file from the current position
        DataFits = byteCount <= LOF(ShpFileHandle) - Seek(ShpFileHandle) + 1
    End Function
    ''' <summary>
    ''' Returns False at the first index that is lower than the one before it (or below 0 for the
    ''' first) or above pointCount. An empty array passes.
    ''' </summary>
    Private Function PartsInRange(ByRef parts() As Integer, ByVal pointCount As Integer) As Boolean
        Dim I As Integer, prev As Integer
        prev = 0
        For I = 0 To UBound(parts)
            If parts(I) < prev OrElse parts(I) > pointCount Then
                Exit Function
            End If
            prev = parts(I)
        Next I
        PartsInRange = True
    End Function
    Private Function FindOffset(ByVal RecordNumber As Integer) As Boolean
        On Error GoTo ERR_HANDLER
        Dim offset As Integer
        If RecordNumber = 1 Then
            offset = 101    'offset to first record
        Else
            ' Index entries are 8 bytes each after the 100-byte header, at 1-based positions, so
            ' record 3 starts at 100 + 2 * 8 + 1 = 117.
            offset = (FILESIZES.MainHeaderSize) + ((RecordNumber - 1) * (FILESIZES.IndexRecSize)) + 1
        End If
        ' The last full entry starts 8 bytes before the end, which at 1-based positions is
        ' LOF - 7. With 140 bytes that is 133, the start of record 5.
        If offset > (LOF(ShxFileHandle) - 7) Then
            Exit Function
        Else
            FileGet(ShxFileHandle, ShxRecordHeader, offset)
            'reverse byte order
            With ShxRecordHeader
                .ContentLength = Swap_32(.ContentLength)
                .offset = Swap_32(.offset)
            End With
        End If
        FindOffset = True
        Exit Function

ERR_HANDLER:
        Err.Source = "C_ShapeFile::FindOffset"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' Reverses the byte order of a 32-bit value, converting between the big-endian header fields
    ''' and native Integers. The file code 9994 (0x0000270A), read raw as little-endian, is
    ''' 0x0A270000, and swapping gives back 9994. Applying it twice returns the input.
    ''' </summary>
    Private Function Swap_32(ByRef n As Integer) As Integer
        On Error GoTo ERR_HANDLER
        Dim X As LongType, Y As FourByteType, Z As FourByteType
        X.l = n
        LongToBytes(X.l, Y.b1, Y.b2, Y.b3, Y.b4)
        With Z
            .b1 = Y.b4
            .b2 = Y.b3
            .b3 = Y.b2
            .b4 = Y.b1
            BytesToLong(.b1, .b2, .b3, .b4, X.l)
        End With
        Swap_32 = X.l
        Exit Function

ERR_HANDLER:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' a1 gets the byte at the lowest address of myLong and d1 the highest. BytesToLong puts them
    ''' back in the same order.
    ''' </summary>
    Public Function LongToBytes(ByRef myLong As Integer, ByRef a1 As Byte, ByRef b1 As Byte, ByRef c1 As Byte, ByRef d1 As Byte)

        'Get the four Bytes of a Long
        CopyMemory(VarPtr(a1), VarPtr(myLong), 1)
        CopyMemory(VarPtr(b1), VarPtr(myLong) + 1, 1)
        CopyMemory(VarPtr(c1), VarPtr(myLong) + 2, 1)
        CopyMemory(VarPtr(d1), VarPtr(myLong) + 3, 1)
    End Function
    Public Function BytesToLong(ByRef a1 As Byte, ByRef b1 As Byte, ByRef c1 As Byte, ByRef d1 As Byte, ByRef myLong As Integer)

        'Get the four Bytes of a Long
        CopyMemory(VarPtr(myLong), VarPtr(a1), 1)
        CopyMemory(VarPtr(myLong) + 1, VarPtr(b1), 1)
        CopyMemory(VarPtr(myLong) + 2, VarPtr(c1), 1)
        CopyMemory(VarPtr(myLong) + 3, VarPtr(d1), 1)
    End Function
    Private Sub PutMainHeaders()
        On Error GoTo ERR_HANDLER
        With ShxMainFileHeader
            ' The file code is stored big-endian, so it is swapped before writing. version and
            ' shapeType are written as they are.
            .FileCode = Swap_32(shpFileCode)
            .FileLength = Swap_32(50)
            .version = 1000
            .shapeType = shapeType
            .u1 = 0
            .u2 = 0
            .u3 = 0
            .u4 = 0
            .u5 = 0
            .BndBoxXmax = Extent.Right
            .BndBoxXmin = Extent.Left
            .BndBoxYmax = Extent.Top
            .BndBoxYmin = Extent.Bottom
            .BndBoxMmax = 0
            .BndboxMmin = 0
            .BndBoxZmax = 0
            .BndBoxZmin = 0

        End With
        With ShpMainFileHeader
            .FileCode = Swap_32(shpFileCode)
            .FileLength = Swap_32(50)
            .version = 1000
            .shapeType = shapeType
            .u1 = 0
            .u2 = 0
            .u3 = 0
            .u4 = 0
            .u5 = 0
            .BndBoxXmax = Extent.Right
            .BndBoxXmin = Extent.Left
            .BndBoxYmax = Extent.Top
            .BndBoxYmin = Extent.Bottom
            .BndBoxMmax = 0
            .BndboxMmin = 0
            .BndBoxZmax = 0
            .BndBoxZmin = 0
        End With
        FilePut(ShpFileHandle, (ShpMainFileHeader))
        FilePut(ShxFileHandle, (ShxMainFileHeader))
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutMainHeaders"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    ''' <summary>
    ''' Appends a record with shape type 0 and leaves the stored extent as it is.
    ''' </summary>
    Private Sub PutNull()
        On Error GoTo ERR_HANDLER
        'calc the offset put in file
        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        'write content length
        FilePut(ShxFileHandle, Swap_32(2))
        'Put the actual record into the main file including recordtype header
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(2))
        FilePut(ShpFileHandle, 0)
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25) 'write file length
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25) 'write index length

        RecordCount = RecordCount + 1
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutNull"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Sub PutPoint(ByRef aPoint As CPoint)
        On Error GoTo ERR_HANDLER
        'Assumes everything is open at this point
        'calc the offset put in file
        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        'write content length
        FilePut(ShxFileHandle, Swap_32(10))
        'Put the actual record into the main file including recordtype header
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(10))
        FilePut(ShpFileHandle, (shapeType))
        FilePut(ShpFileHandle, (aPoint.X))
        FilePut(ShpFileHandle, (aPoint.Y))
        ' The file length goes at byte 25 in 16-bit words, after the record is appended. One point
        ' gives 100 + 8 + 20 = 128 bytes, written as 64; the index has 108 bytes, written as 54.
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25) 'write file length
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25) 'write index length

        RecordCount = RecordCount + 1

        'PutHeadersToDisk
        PutExtent(aPoint)
        Exit Sub

ERR_HANDLER:
        Err.Source = "C_ShapeFile::PutPoints"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Sub PutPolyLine(ByRef aShape As CPolyLine)
        On Error GoTo ERR_HANDLER
        'Assumes everything is open at this point
        Dim j As Integer, numPts As Integer, numParts As Integer, _
        ContLength As Integer, aPart As CPart, aPoint As CPoint, parts() As Integer
        Dim aMyShape As _IShape = aShape
        numParts = aShape.Count
        numPts = 0
        j = 0
        ' With no parts this gives an empty array, and the record holds no part indexes.
        ReDim parts(numParts - 1)
        ' Each entry of parts is the number of points in all earlier parts. Part sizes 3, 4 and 2
        ' give {0, 3, 7}, and numPts ends at 9.
        For Each aPart In aShape
            numPts = numPts + aPart.Count
            If j = 0 Then
                parts(j) = 0
            Else
                parts(j) = numPts - aPart.Count
            End If
            j = j + 1
        Next aPart
        ' Content is 44 fixed bytes (type, four box doubles, part count and point count), plus 4
        ' per part index and 16 per point. Parts of 3, 4 and 2 points give 44 + 12 + 144 = 200
        ' bytes, written as 100 words. The sum is always even, so halving it is exact.
        ContLength = (numParts * 4) + (numPts * _
         (8 + 8)) + (4 + 8 + 8 + 8 + 8 + 4 + 4)
        'write header offset and content lenght to .shx
        FilePut(ShxFileHandle, Swap_32((LOF(ShpFileHandle) / 2)), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32((ContLength / 2)))

        'write a record to the filefile .shp
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(ContLength / 2))
        FilePut(ShpFileHandle, (shapeType))
        With aMyShape
            FilePut(ShpFileHandle, (.Left))
            FilePut(ShpFileHandle, (.Bottom))
            FilePut(ShpFileHandle, (.Right))
            FilePut(ShpFileHandle, (.Top))
        End With
        FilePut(ShpFileHandle, (numParts))
        FilePut(ShpFileHandle, (numPts))

        FilePut(ShpFileHandle, (parts))

        'write point data
        For Each aPart In aShape
            For Each aPoint In aPart
                FilePut(ShpFileHandle, (aPoint.X))
                FilePut(ShpFileHandle, (aPoint.Y))
            Next aPoint
        Next aPart
        'Write ShpFileSize and Shx file size
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25) 'write index length

        RecordCount = RecordCount + 1

        'PutHeadersToDisk
        PutExtent(aShape)
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutPolyLine"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Sub PutPolygon(ByRef aShape As CPolygon)
        On Error GoTo ERR_HANDLER
        'Assumes everything is open at this point
        Dim j As Integer, numPts As Integer, numParts As Integer, _
        ContLength As Integer, aPart As CPart, aPoint As CPoint, parts() As Integer
        Dim aMyShape As _IShape = aShape
        numParts = aShape.Count
        numPts = 0
        j = 0
        ReDim parts(numParts - 1)
        For Each aPart In aShape
            numPts = numPts + aPart.Count
            If j = 0 Then
                parts(j) = 0
            Else
                parts(j) = numPts - aPart.Count
            End If
            j = j + 1
        Next aPart
        ' Same layout as a polyline: 44 fixed bytes plus 4 per part and 16 per point, always even.
        ContLength = (numParts * 4) + (numPts * _
        (8 + 8)) + (4 + 8 + 8 + 8 + 8 + 4 + 4)
        'write header offset and content lenght to .shx
        FilePut(ShxFileHandle, Swap_32((LOF(ShpFileHandle) / 2)), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32((ContLength / 2)))

        'write a record to the filefile .shp
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(ContLength / 2))
        FilePut(ShpFileHandle, (shapeType))
        With aMyShape
            FilePut(ShpFileHandle, (.Left))
            FilePut(ShpFileHandle, (.Bottom))
            FilePut(ShpFileHandle, (.Right))
            FilePut(ShpFileHandle, (.Top))
        End With
        FilePut(ShpFileHandle, (numParts))
        FilePut(ShpFileHandle, (numPts))

        FilePut(ShpFileHandle, (parts))

        'write point data
        For Each aPart In aShape
            For Each aPoint In aPart
                FilePut(ShpFileHandle, (aPoint.X))
                FilePut(ShpFileHandle, (aPoint.Y))
            Next aPoint
        Next aPart
        'Write ShpFileSize and Shx file size
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25) 'write index length

        RecordCount = RecordCount + 1

        'PutHeadersToDisk
        PutExtent(aShape)
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutPolygon"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Sub PutMultiPoint(ByRef aShape As CMultiPoint)
        On Error GoTo ERR_HANDLER
        'Assumesall is open
        Dim numPts As Integer, _
        ContLength As Integer, aPoint As CPoint
        Dim aMyShape As _IShape = aShape
        numPts = aShape.Count
        ' Content is 40 fixed bytes (type, four box doubles, point count) plus 16 per point. Three
        ' points give 88 bytes, or 44 words.
        ContLength = (numPts * (8 + 8)) + (4 + 8 + 8 + 8 + 8 + 4)
        'write header offset and content lenght to .shx
        FilePut(ShxFileHandle, Swap_32((LOF(ShpFileHandle) / 2)), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32((ContLength / 2)))
        'write a record to the filefile .shp
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(ContLength / 2))
        FilePut(ShpFileHandle, (shapeType))
        With aMyShape
            FilePut(ShpFileHandle, (.Left))
            FilePut(ShpFileHandle, (.Bottom))
            FilePut(ShpFileHandle, (.Right))
            FilePut(ShpFileHandle, (.Top))
        End With
        FilePut(ShpFileHandle, (numPts))
        'write point data
        For Each aPoint In aShape
            FilePut(ShpFileHandle, (aPoint.X))
            FilePut(ShpFileHandle, (aPoint.Y))

        Next
        'Write ShpFileSize and Shx file size
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25) 'write index length
        RecordCount = RecordCount + 1

        'PutHeadersToDisk
        PutExtent(aShape)
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutMultiPoints"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    ''' <summary>
    ''' Widens the stored extent to cover aShape and rewrites the header box only when a side
    ''' changed.
    ''' </summary>
    Private Sub PutExtent(ByRef aShape As Object)
        On Error GoTo ERR_HANDLER
        Dim aMyShape As _IShape = aShape
        Dim needsUpdate As Boolean
        needsUpdate = False
        ' HasExtent is False until the first non-null shape is written to an empty file, so that
        ' shape's box replaces the zero extent instead of being merged with it.
        If Not HasExtent Then     'First Shape being added take it's extent for the fileextent
            HasExtent = True
            Extent.Left = aMyShape.Left
            Extent.Right = aMyShape.Right
            Extent.Top = aMyShape.Top
            Extent.Bottom = aMyShape.Bottom
            needsUpdate = True
        Else    'check to see if we need to adjust the file extent
            If aMyShape.Left < Extent.Left Then
                Extent.Left = aMyShape.Left
                needsUpdate = True
            End If
            If aMyShape.Right > Extent.Right Then
                Extent.Right = aMyShape.Right
                needsUpdate = True
            End If
            If aMyShape.Top > Extent.Top Then
                Extent.Top = aMyShape.Top
                needsUpdate = True
            End If
            If aMyShape.Bottom < Extent.Bottom Then
                Extent.Bottom = aMyShape.Bottom
                needsUpdate = True
            End If
        End If
        'Save the extent to disk, it it changed
        ' write extents to both files
        If needsUpdate Then
            ' These positions match Xmax, Xmin, Ymax and Ymin in HEADEROFFSETS. Both headers get
            ' the same box.
            FilePut(ShpFileHandle, (Extent.Right), 53)  'Xmax
            FilePut(ShpFileHandle, (Extent.Left), 37)   'Xmin
            FilePut(ShpFileHandle, (Extent.Top), 61)    'Ymax
            FilePut(ShpFileHandle, (Extent.Bottom), 45) 'Ymin

            FilePut(ShxFileHandle, (Extent.Right), 53)  'Xmax
            FilePut(ShxFileHandle, (Extent.Left), 37)   'Xmin
            FilePut(ShxFileHandle, (Extent.Top), 61)    'Ymax
            FilePut(ShxFileHandle, (Extent.Bottom), 45) 'Ymin
        End If
        Exit Sub

ERR_HANDLER:
        Err.Source = "CShapeFile::PutExtent"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Sub GetRecordHeader(ByRef offset As Integer)
        On Error GoTo ERR_HANDLER
        FileGet(ShpFileHandle, ShpRecordHeader, offset)
        With ShpRecordHeader
            .ContentLength = Swap_32(.ContentLength)
            .RecordNumber = Swap_32(.RecordNumber)
        End With
        Exit Sub

ERR_HANDLER:
        Err.Source = "C_ShapeFile::GetRecordHeader"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    ''' <summary>
    ''' Extent must exist before SetFileSpec writes its fields.
    ''' </summary>
    Public Sub New()
        On Error GoTo ERR_HANDLER
        ShpIsOpen = False
        ShxIsOpen = False
        Extent = New CRect
        Exit Sub

ERR_HANDLER:
        Err.Source = "C_ShapeFile::Class_Initialize"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
End Class
End Namespace

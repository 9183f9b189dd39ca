Option Strict Off
Option Explicit On
Imports System.Math
Imports System.String


Partial Friend Class cGeometry

    ''' <summary>
    ''' Status is late-bound under Option Strict Off, so it needs a Caption property at run time.
    ''' </summary>
    Private Sub ImportDXF(ByRef Status As Object, ByRef DXFGeo() As Geometry, ByRef DXFLayers() As CADLayer, ByRef FileDXF As String)

        'THIS FUNCTION WILL IMPORT THE BLOCKS AND THE ENTITIES FROM A DXF FILE
        Dim DXFHandle As Short
        Dim BlockCounter As Short
        Dim Version As String
        Dim DXFArray() As String

        Dim IsBlock As Boolean


        'Initialize Variables
        ReDim DXFGeo(0)
        DXFHandle = FreeFile()       'GET A HANDLE
        FileOpen(DXFHandle, FileDXF, OpenMode.Input) 'OPEN DXF FILE FOR READING
        Try

        'Now Look for Information
        FindCommand(DXFHandle, "$ACADVER") 'FIND THE VERSION DATA SECTION
        FindCommand(DXFHandle, "1")        'FIND THE VERSION
        Version = LineInput(DXFHandle) 'READ IT

        FindCommand(DXFHandle, "TABLES") 'Find the Tables Start
        Call GetSection(DXFHandle, "LAYER", "ENDSEC", "ENDSEC", DXFArray) 'Get Layers
        Call ParseDXFLayers(DXFArray, DXFLayers) 'Build the Layer Array


        'Now Build a memory map of BLOCKS that are in the file
        FindCommand(DXFHandle, "BLOCKS") 'Find the BLOCKS Section

        'The block array changes size every time a new block is imported
        BlockCounter = 1 'Set the Block Counter
        Do While IsBlock = False 'Add the blocks to the array
            ' Returns False once no BLOCK is left before ENDSEC, which ends the loop.
            If GetSection(DXFHandle, "BLOCK", "ENDBLK", "ENDSEC", DXFArray) = True Then 'Found a Block
                'Now Parse the Block
                ReDim Preserve DXFGeo(BlockCounter)
                ' If ParseDXF returns False the counter stays put, so the next block reuses and
                ' overwrites this same slot.
                If ParseDXF(DXFArray, DXFGeo(UBound(DXFGeo)), DXFLayers, Version, True) = True Then 'Parse the block for entities
                    BlockCounter = BlockCounter + 1 'The block was parsed, so update the counter
                End If
                Status.Caption = "Importing Block" & DXFGeo(UBound(DXFGeo)).Name 'Tell the user what is going on
            Else
                IsBlock = True  'This is the end of the blocks
            End If
        Loop 'Block Parsing
        IsBlock = False

        'Now Parse the Entities
        Call GetSection(DXFHandle, "ENTITIES", "ENDSEC", "ENDSEC", DXFArray)
        Finally
        FileClose(DXFHandle) 'We are done with file
        End Try
        Status.Caption = "Importing PV"
        ' Slot 0 was reserved by the ReDim at the start for the main entities; blocks fill slots 1
        ' and up.
        Call ParseDXF(DXFArray, DXFGeo(0), DXFLayers, Version, False) 'Parse the Entities
        'Done

    End Sub 'Import DXF

#Region "Line Drawing Methods"
    Private Function MoveInsert(ByRef MyInsert As CadInsert, ByRef dX As Single, ByRef dY As Single) As CadInsert

        'THIS FUNCTION WILL MOVE THE INSERT HANDLE
        Dim mInsert As CadInsert

        'GET THE INSERT
        mInsert = MyInsert

        'MODIFY IT
        mInsert.Base.X = MyInsert.Base.X + dX
        ' Only the base point moves, e.g. base (10, 5) with dX 2 and dY -1 gives (12, 4).
        mInsert.Base.Y = MyInsert.Base.Y + dY

        'RETURN THE NEW MODIFIED INSERT
        MoveInsert = mInsert
    End Function

#End Region


    Private Function ParseDXF(ByRef sArray() As String, ByRef bGeo As Geometry, ByRef MyLayers() As CADLayer, ByRef Version As String, ByRef isBlock As Boolean) As Boolean

        'This routine will take a DXF String array, and parse it out to a block structure
        Dim i As Integer
        Dim dCounter As Integer
        Dim DataSetCounter As Integer
        Dim DataArray() As DataSet

        'Validate The Block, and find the first piece of information
        If isBlock = True Then
            ' For a block, i starts at the line after the "2" marker. For the entity section i
            ' stays 0, so the name is the first line.
            i = SearchSection(sArray, i, "2") + 1 'The name is after the marker in the text file
        End If
        bGeo.Name = sArray(i)
        If isBlock = False Then System.Windows.Forms.Application.DoEvents()

        'Since the block/entities are a clump of text, we must walk that line looking for key words like LINE
        For i = i To UBound(sArray)
            If IsDXFCommand(sArray(i)) Then 'Found an Item that we want
                ReDim Preserve DataArray(dCounter) 'Save the Array
                DataArray(dCounter).Type = sArray(i) 'Save the Set
                Select Case DataArray(dCounter).Type
                    Case "INSERT", "DIMENSION"
                        ' For these types the data is read from the block name under group code
                        ' "2".
                        i = SearchSection(sArray, i, "2")
                    Case Else
                        i = FindStart(sArray, i, Version) 'Jump past the first line
                End Select
                If DataArray(dCounter).Type = "POLYLINE" Then
                    'Special Polyline Parse
                    Do Until (i + 1) > UBound(sArray) OrElse UCase(sArray(i)) = "ENDSEC" OrElse UCase(sArray(i)) = "SEQEND" OrElse UCase(sArray(i + 1)) = "ENDSEC" OrElse UCase(sArray(i + 1)) = "SEQEND"
                        ReDim Preserve DataArray(dCounter).Data(DataSetCounter)
                        DataArray(dCounter).Data(DataSetCounter).Key = sArray(i)
                        DataArray(dCounter).Data(DataSetCounter).Value = sArray(i + 1)
                        DataSetCounter = DataSetCounter + 1
                        i = i + 2 'Skip Two
                    Loop
                Else
                    ' A "0" group code starts the next entity, so the pairs for this one end
                    ' there. i is left on that "0", and Next i then moves to the entity name.
                    Do Until UCase(sArray(i)) = "0" Or (i + 1) > UBound(sArray)
                        ReDim Preserve DataArray(dCounter).Data(DataSetCounter)
                        DataArray(dCounter).Data(DataSetCounter).Key = sArray(i)
                        DataArray(dCounter).Data(DataSetCounter).Value = sArray(i + 1)
                        DataSetCounter = DataSetCounter + 1
                        i = i + 2 'Skip Two
                    Loop
                End If

                Call PrepareDXFEntity(DataArray(dCounter), bGeo, MyLayers) 'Examine the dataset, and adjust bgeoarrays
                dCounter = dCounter + 1 'Got Another Item to parse
                ' Each entity's Data array is filled from index 0.
                DataSetCounter = 0 'Reset the counter for the next entity
            End If 'Found an entity
        Next i

        'We have a block structure, return the value
        ParseDXF = True

    End Function
End Class

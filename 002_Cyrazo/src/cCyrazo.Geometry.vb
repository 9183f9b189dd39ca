' Implements the drawing control's geometry and data-exchange operations: item bounding boxes,
' layer get and set, packing and unpacking clipboard bytes, importing RTF and XML, exporting XML
' and bitmaps, zooming about the mouse, reading ellipse and text geometry, and dragging vertices.
' Most public methods first call SetIndex, then return early unless fStart and Enabled are set.
' Item data comes from GetProperties as 1-based arrays of types, property names and coordinates.
' GetBorder feeds Copy_Cyrazo, and GetTextGeometry feeds MoveNode. Shared oDimC flags such as
' CopyCYRAZO, UndoPause, fZoomInOut and fNotAddInStack are set before the work and reset after it.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Xml
Imports Cyrazo.avMath

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Guard flag for ZoomOut. It is True only while a ZoomOut call is running, so a nested call
    ''' returns at once instead of zooming twice.
    ''' </summary>
    Private ax As Boolean
    ''' <summary>
    ''' Guard flag for ZoomIn, used the same way as ax so a reentrant ZoomIn call exits without
    ''' doing anything.
    ''' </summary>
    Private ay As Boolean

    ''' <summary>
    ''' Returns the world-space bounding box of the given 1-based handles through the ByRef min/max
    ''' arguments. The first item seeds all six values from its first coordinate triple. Each item's
    ''' extreme points then widen them through FindMaxMinXYZ. The result is True only when
    ''' GetProperties succeeds and the loop finishes without a runtime error. An empty handle list
    ''' returns False and leaves the arguments untouched.
    ''' </summary>
    Public Function GetBorder(ByRef avMyHandles() As Integer, ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, _
        ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Dim avItemTypes() As CyrazoItemType
        Dim avProperties1() As Object
        Dim avProperties2() As Object
        Dim avCoordinates3() As Single
        Dim xVert() As Single
        Dim yVert() As Single
        Dim zVert() As Single

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        On Error GoTo ErrorHandler
        Dim lMyCount As Integer
        Dim lMyCount2 As Integer
        lMyCount = UboundLngX(avMyHandles)
        ' UboundLngX gives the highest used index, so zero means no handles were passed, because
        ' element 0 is not used.
        If lMyCount = 0 Then Exit Function

        Dim oMath As New avMath.cCyrazoMath
        ' GetProperties fills avItemTypes and avProperties2 in step with avMyHandles. Index lCount
        ' of each array describes the same item.
        If GetProperties(avMyHandles, avItemTypes, avProperties1, avProperties2) Then
            Dim lCount As Integer
            Dim lCount2 As Integer
            For lCount = 1 To lMyCount
                Select Case avItemTypes(lCount)
                    Case CyrazoItemType.Ellipse_i
                        avCoordinates3 = avProperties2(lCount)
                        ' Seeding happens only for the first handle, so a later item cannot reset
                        ' bounds already widened by earlier items.
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If
                        Call FindMaxMinXYZ(avCoordinates3(1), avCoordinates3(2), avCoordinates3(3), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                        Call FindMaxMinXYZ(avCoordinates3(4), avCoordinates3(5), avCoordinates3(6), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                    Case CyrazoItemType.Polyline_i
                        avCoordinates3 = avProperties2(lCount)
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If
                        lMyCount2 = UBound(avCoordinates3)
                        ' Each step reads two consecutive xyz triples. With an upper bound of 12,
                        ' lCount2 takes the values 1 and 7, which covers the triples starting at
                        ' 1, 4, 7 and 10.
                        For lCount2 = 1 To lMyCount2 Step 6
                            Call FindMaxMinXYZ(avCoordinates3(lCount2), avCoordinates3(lCount2 + 1), _
                                avCoordinates3(lCount2 + 2), xMax, xMin, yMax, yMin, zMax, zMin)
                            Call FindMaxMinXYZ(avCoordinates3(lCount2 + 3), avCoordinates3(lCount2 + 4), _
                                avCoordinates3(lCount2 + 5), xMax, xMin, yMax, yMin, zMax, zMin)
                        Next lCount2
                    Case CyrazoItemType.Shape_i
                        avCoordinates3 = avProperties2(lCount)
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If

                        ' The shape's stored coordinates are expanded into explicit vertex arrays.
                        ' If that expansion fails, the item adds nothing to the bounds beyond the
                        ' seed it may already have set.
                        If Not oMath.GetCyrazoShapeVertices( _
                            avCoordinates3, xVert, yVert, zVert, True) Then GoTo GetBorder_NextStep
                        lMyCount2 = UBound(xVert)
                        For lCount2 = 1 To lMyCount2
                            Call FindMaxMinXYZ(xVert(lCount2), yVert(lCount2), zVert(lCount2), _
                                xMax, xMin, yMax, yMin, zMax, zMin)
                        Next lCount2
' Jump target for a failed shape expansion. It sits at the end of the Shape_i case body, so
' control moves on to the next item.
GetBorder_NextStep:
                    Case CyrazoItemType.Line_i
                        avCoordinates3 = avProperties2(lCount)
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If
                        Call FindMaxMinXYZ(avCoordinates3(1), avCoordinates3(2), avCoordinates3(3), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                        Call FindMaxMinXYZ(avCoordinates3(4), avCoordinates3(5), avCoordinates3(6), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                    Case CyrazoItemType.Block_i, CyrazoItemType.Text_i
                        avCoordinates3 = avProperties2(lCount)
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If
                        Call FindMaxMinXYZ(avCoordinates3(1), avCoordinates3(2), avCoordinates3(3), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                        Call FindMaxMinXYZ(avCoordinates3(4), avCoordinates3(5), avCoordinates3(6), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                    Case CyrazoItemType.Point_i
                        avCoordinates3 = avProperties2(lCount)
                        If lCount = 1 Then
                            xMax = avCoordinates3(1)
                            xMin = avCoordinates3(1)
                            yMax = avCoordinates3(2)
                            yMin = avCoordinates3(2)
                            zMax = avCoordinates3(3)
                            zMin = avCoordinates3(3)
                        End If
                        Call FindMaxMinXYZ(avCoordinates3(1), avCoordinates3(2), avCoordinates3(3), _
                            xMax, xMin, yMax, yMin, zMax, zMin)
                    Case CyrazoItemType.Curve_i
                        avCoordinates3 = avProperties2(lCount)
                        Dim xCenter As Single
                        Dim yCenter As Single
                        Dim zCenter As Single
                        Dim xEnd As Single
                        Dim yEnd As Single
                        Dim zEnd As Single
                        ' Curves report two points from GetCurveBorder. When the curve is the
                        ' first item, the max values are seeded from the end point and the min
                        ' values from the center point. Both points are then passed through
                        ' FindMaxMinXYZ, so the seeding order does not matter. A curve whose
                        ' border cannot be computed is skipped, and in that case it does not seed
                        ' anything either.
                        If prgCurves.GetCurveBorder(avCoordinates3, xCenter, yCenter, zCenter, _
                            xEnd, yEnd, zEnd, avIndex) Then
                            If lCount = 1 Then
                                xMax = xEnd
                                xMin = xCenter
                                yMax = yEnd
                                yMin = yCenter
                                zMax = zEnd
                                zMin = zCenter
                            End If
                            Call FindMaxMinXYZ(xCenter, yCenter, zCenter, xMax, xMin, yMax, yMin, zMax, zMin)
                            Call FindMaxMinXYZ(xEnd, yEnd, zEnd, xMax, xMin, yMax, yMin, zMax, zMin)
                        End If
                End Select
            Next lCount
            ' Control falls through into ErrorHandler on success as well, so the math object is
            ' released on both paths.
            GetBorder = True
        End If
ErrorHandler:
        oMath = Nothing

    End Function

    ''' <summary>
    ''' Thin wrapper that returns whatever oPropC.GetLayers reports. When the control is not started
    ''' or is disabled, it returns 0.
    ''' </summary>
    Public Function GetLayers(ByRef sLayerNames() As String, ByRef iLayerStatus() As Short) As Short
        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        GetLayers = oPropC.GetLayers(sLayerNames, iLayerStatus)
    End Function


    ''' <summary>
    ''' Before the layer table changes, this ends magnify mode, discards cached zoom images and
    ''' cancels the current command. That way no interactive command keeps working against the old
    ''' visibility state.
    ''' </summary>
    Public Function SetLayers(ByRef sLayerNames() As String, ByRef iLayerStatus() As Short) As Boolean
        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If oDimC.MagnifyOn Then Call EndMagnify()
        Call EraseZoomFiles()
        oCyrazoC.Command = CyrazoCommand.Cancel_c

        Dim fResult As Boolean
        fResult = oPropC.SetLayers(sLayerNames, iLayerStatus)

        ' The redraw and the IsChanged flag happen only on success, so a rejected layer update
        ' leaves both the display and the modified flag alone.
        If fResult Then
            SetLayers = fResult
            oDimC.m_AttributesWereChanged = True
            Call ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    ''' <summary>
    ''' Serializes the given handles into one byte array for the clipboard. The base point is stored
    ''' relative to the selection's bounding-box minimum, so Paste_Cyrazo can position the items
    ''' relative to a new point. Returns an empty result if the bounding box cannot be computed or
    ''' the control is inactive.
    ''' </summary>
    Public Function Copy_Cyrazo(ByRef avMyHandles() As Integer, ByRef xBase As Single, ByRef yBase As Single) As Byte()
        On Error GoTo Copy_Cyrazo_Error

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        Dim avg() As Byte
        Dim avg1() As Byte
        Dim avg2() As Byte
        Dim l As Integer
        Dim lTagLen As Integer
        Dim lSize1 As Integer
        Dim lSize2 As Integer
        Dim sg As Single
        Dim xMin As Single
        Dim yMin As Single
        Dim zMin As Single
        Dim xMax As Single
        Dim yMax As Single
        Dim zMax As Single

        ' The tag "CYRAZO Clipboard Data Version 1.1" is 33 characters long, so the header uses
        ' bytes 0 to 32 for the tag, 33 to 48 for four 4-byte values, and the payload starts at
        ' index 49.
        lTagLen = Len("CYRAZO Clipboard Data Version 1.1")

        ' GetBorder also confirms that the handles resolve to items. If it fails, nothing is
        ' copied.
        If Not GetBorder(avMyHandles, xMin, yMin, zMin, xMax, yMax, zMax) Then Exit Function

        ' The avg holds the clipboard properties
        oDimC.CopyCYRAZO = 1
        ' With CopyCYRAZO set to 1, CopyItems is called with a zero offset. The two byte arrays
        ' read back from oDimC right after this call are what it produced in that mode.
        Call CopyItems(avMyHandles, 0, 0)


        ' Both arrays are later copied from index 0 to their upper bound, so the upper bounds
        ' stored in the header are one less than the byte counts.
        avg1 = oDimC.CopyCYRAZOClipboard
        avg2 = oDimC.CopyCYRAZOClipboardExtra
        lSize1 = UBound(avg1)
        lSize2 = UBound(avg2)

        ' the clipboard format is as follows
        ' The first bytes hold the tag string
        ' "CYRAZO Clipboard Data Version 1.1"
        '
        ' The next 4 bytes are the X offset of the base point in WCS
        ' The next 4 bytes are the Y offset of the base point in WCS
        ' lSize1 - 4 bytes upper bound of Cyrazo properties (InterProgram symbols)
        ' lSize2 - 4 bytes upper bound of Cyrazo properties (Intra Program symbols,
        ' used in blocks)

        ' The next are the avg1 Interprogram Property Array
        ' The last are the avg2 Intraprogram Property Array

        ReDim avg(0 To lSize1 + lSize2 + lTagLen + 17)

        Const sMagic As String = "CYRAZO Clipboard Data Version 1.1"
        StrConv(sMagic, modUpgradeFunctions.Vb6StrConv.vbUnicode)
        ' Worked size example: with lSize1 = 9 and lSize2 = 4, the buffer upper bound is 9 + 4 +
        ' 33 + 17 = 63. The first array occupies bytes 49 to 58 and the second occupies bytes 59
        ' to 63, filling the buffer exactly.
        For l = 1 To lTagLen
            avg(l - 1) = Asc(Mid$(sMagic, l, 1))
        Next l

        ' Stores the base point relative to xMin and yMin. For example, xMin = 10 and xBase = 15
        ' gives 5, which Paste_Cyrazo later subtracts from the paste point.
        sg = xBase - xMin
        CopyMemory4(VarPtr(avg, lTagLen), VarPtr(sg), 4)

        sg = yBase - yMin
        CopyMemory4(VarPtr(avg, lTagLen + 4), VarPtr(sg), 4)

        ' Size of first array
        CopyMemory4(VarPtr(avg, lTagLen + 8), VarPtr(lSize1), 4)
        ' Size of second array
        CopyMemory4(VarPtr(avg, lTagLen + 12), VarPtr(lSize2), 4)

        Dim lIndex As Integer

        ' lIndex runs continuously through both payload loops, so the second array starts right
        ' after the last byte of the first.
        lIndex = lTagLen + 16
        For l = 0 To lSize1
            avg(lIndex) = avg1(l)
            lIndex = lIndex + 1
        Next l

        For l = 0 To lSize2
            avg(lIndex) = avg2(l)
            lIndex = lIndex + 1
        Next l


        Copy_Cyrazo = VB6.CopyArray(avg)

        ' Resets the copy mode so later CopyItems calls behave normally again, then redraws.
        oDimC.CopyCYRAZO = 0
        Call ExecCommand(CyrazoCommand.Redraw_c)
        Exit Function

' Any runtime error resumes at the following statement, so the mode reset and redraw after it
' still execute.
Copy_Cyrazo_Error:
        Resume Next

    End Function

    ''' <summary>
    ''' Convenience overload for callers that do not need the new handles. It passes Nothing as the
    ''' handle receiver.
    ''' </summary>
    Public Function Paste_Cyrazo(ByRef x As Single, ByRef y As Single, _
        ByRef CyrazoClipboard() As Byte) As Boolean
        Return Paste_Cyrazo(x, y, CyrazoClipboard, Nothing)
    End Function

    ''' <summary>
    ''' Rebuilds items from a buffer made by Copy_Cyrazo and places them relative to (x, y). It
    ''' returns True only when new handles were created. In that case vRetHandles receives those
    ''' handles in ascending order at indices 1 to n, with index 0 left as 0.
    ''' </summary>
    Public Function Paste_Cyrazo(ByRef x As Single, ByRef y As Single, _
        ByRef CyrazoClipboard() As Byte, ByRef vRetHandles As Object) As Boolean
        On Error GoTo paste_Error

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        If oDimC.MagnifyOn Then Call EndMagnify()
        Call EraseZoomFiles()

        Dim l As Integer
        Dim lTagLen As Integer
        Dim g As Single
        Dim lSize1 As Integer
        Dim lSize2 As Integer

        lTagLen = Len("CYRAZO Clipboard Data Version 1.1")
        ' The buffer's upper bound must reach at least 48, which is the last byte of the lSize2
        ' field. Anything shorter cannot hold the full header.
        If UboundByteX(CyrazoClipboard) < lTagLen + 15 Then Exit Function

        Dim j1 As Integer
        Dim j As Integer
        Dim avOneHandle(0 To 1) As Integer
        Dim avString(0 To lTagLen - 1) As Byte
        Dim sg As String
        Dim avg() As Byte
        Dim avg2() As Byte
        Dim iIndex As Integer
        Dim sg1 As Single
        Dim sg2 As Single
        j = oHandleC.Handle
        avOneHandle(1) = 0
        ' The tag is compared byte by byte against the character codes. Any mismatch, such as data
        ' from another format, makes the method return False before anything is read or changed.
        For l = 1 To lTagLen
            sg = Mid$("CYRAZO Clipboard Data Version 1.1", l, 1)
            If Asc(sg) <> CyrazoClipboard(l - 1) Then Exit Function
        Next

        ' Get xref base point
        CopyMemory4(VarPtr(g), VarPtr(CyrazoClipboard, lTagLen), 4)
        ' The stored base offsets are kept in oDimC.CopyBx and CopyBy, and the paste displacement
        ' is computed from them below.
        oDimC.CopyBx = g
        CopyMemory4(VarPtr(g), VarPtr(CyrazoClipboard, lTagLen + 4), 4)
        oDimC.CopyBy = g

        ' Get size of first array
        CopyMemory4(VarPtr(lSize1), VarPtr(CyrazoClipboard, lTagLen + 8), 4)
        ' Get size of second array
        CopyMemory4(VarPtr(lSize2), VarPtr(CyrazoClipboard, lTagLen + 12), 4)

        ' The sizes come from the buffer itself, so they are checked before they are used. They
        ' must not be negative, and their sum plus 50 must not exceed the buffer's upper bound.
        ' The sum is done in Long so large values cannot overflow the Integer comparison.
        If lSize1 < 0 OrElse lSize2 < 0 OrElse _
            CLng(lSize1) + CLng(lSize2) + CLng(lTagLen) + 17 > CLng(UboundByteX(CyrazoClipboard)) Then Exit Function

        ' Get Array of properties
        ReDim avg(0 To lSize1)
        iIndex = 0
        ' Copies bytes 49 to 49 + lSize1, which is lSize1 + 1 bytes, matching the inclusive upper
        ' bound written by Copy_Cyrazo.
        For l = lTagLen + 16 To lSize1 + lTagLen + 16
            avg(iIndex) = CyrazoClipboard(l)
            iIndex = iIndex + 1
        Next l

        ReDim avg2(0 To lSize2)
        iIndex = 0
        ' The second array starts at 50 + lSize1, one past the end of the first, and runs through
        ' 50 + lSize1 + lSize2.
        For l = lSize1 + lTagLen + 17 To lSize1 + lTagLen + lSize2 + 17
            avg2(iIndex) = CyrazoClipboard(l)
            iIndex = iIndex + 1
        Next l

        ' Mode 2 makes CopyItems rebuild items from the two arrays stored in oDimC just below,
        ' instead of copying the handle list it is given.
        oDimC.CopyCYRAZO = 2
        oDimC.CopyCYRAZOClipboard = VB6.CopyArray(avg)
        oDimC.CopyCYRAZOClipboardExtra = VB6.CopyArray(avg2)
        ' Displacement example: if the copy stored an offset of 5 and the paste point is x = 100,
        ' items are shifted by 95 in x.
        sg1 = x - oDimC.CopyBx
        sg2 = y - oDimC.CopyBy

        If CopyItems(avOneHandle, sg1, sg2) Then
            j1 = oHandleC.Handle
            ' New handles are found by comparing oHandleC.Handle before and after the paste. If
            ' the value did not grow, nothing was created and the result stays False.
            If j1 > j Then
                paste_Cyrazo = True
                Dim avp() As Integer
                ReDim avp(0 To (j1 - j))
                iIndex = 0
                ' The loop fills the array from the top down, giving avp(i) = j + i. For example,
                ' j = 10 and j1 = 13 gives avp(1..3) = 11, 12, 13.
                For l = j1 - j To 1 Step -1
                    iIndex = iIndex + 1
                    avp(l) = j1 - iIndex + 1
                Next l
                vRetHandles = VB6.CopyArray(avp)
            End If
        End If

        ' Copy mode is cleared on every path that reaches here, including paths that resumed after
        ' an error.
        oDimC.CopyCYRAZO = 0
        Exit Function

paste_Error:
        Resume Next

    End Function

    ''' <summary>
    ''' Imports an RTF file at (x, y, z) using default properties and layer -1.
    ''' </summary>
    Public Function Add_RTF(ByRef sRTFFile As String, _
        ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        Return Add_RTF(sRTFFile, x, y, z, Nothing, -1, Nothing)
    End Function

    Public Function Add_RTF(ByRef sRTFFile As String, _
        ByRef x As Single, ByRef y As Single, ByRef z As Single, _
        ByRef vItemProperties As Object, ByRef iLayer As Short, _
        ByRef vRetHandles As Object) As Boolean
        On Error GoTo ErrorHandler
        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        If avIndex = 0 Then Exit Function

        If oDimC.MagnifyOn Then Call EndMagnify()
        ' The control must be started, enabled and have a valid index, and the file must exist,
        ' before zoom caches are erased and the importer is created.
        If Not IsFile(sRTFFile) Then Exit Function
        Call EraseZoomFiles()

        Dim importRtf As New cRTFImport
        importRtf.oCyrazo = Me
        importRtf.mIndex = avIndex
        Dim avMax As Integer
        ' LastHandle is recorded before the import. An import that reports success but adds no
        ' items is still treated as a failure.
        avMax = LastHandle

        If Not importRtf.ImportRTF(sRTFFile, x, y, z, iLayer, vItemProperties) OrElse avMax = LastHandle Then
            Exit Function
        End If

        Add_RTF = True
        Dim avMin As Integer
        ' Returns the new handles at indices 1 to n. For example, LastHandle going from 20 to 23
        ' gives avp(1..3) = 21, 22, 23.
        Dim avp(0 To LastHandle - avMax) As Integer
        For avMin = avMax + 1 To LastHandle
            avp(avMin - avMax) = avMin
        Next avMin
        vRetHandles = VB6.CopyArray(avp)
        Exit Function
' Any error, including one raised inside the importer, makes the method return False without
' returning handles.
ErrorHandler:
        Return False
    End Function

    ''' <summary>
    ''' Imports an XML drawing at (x, y, z) without returning the created handles.
    ''' </summary>
    Public Function Add_XML(ByRef sXMLFile As String, _
        ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        Return Add_XML(sXMLFile, x, y, z, Nothing)
    End Function

    Public Function Add_XML(ByRef sXMLFile As String, ByRef x As Single, ByRef y As Single, _
        ByRef z As Single, ByRef vRetHandles As Object) As Boolean
        On Error GoTo AddXML_Error
        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        If avIndex = 0 Then Exit Function

        If Not IsFile(sXMLFile) Then Exit Function

        If oDimC.MagnifyOn Then Call EndMagnify()
        Call EraseZoomFiles()

        Dim l As Integer
        Dim j As Integer
        Dim f As Boolean, fAuto As Boolean

        Dim ff As Boolean
        ' Undo recording and new-item events are paused during the import. The caller's UndoPause
        ' value is restored afterwards, and the new items are then pushed to undo in one step
        ' further down.
        ff = oDimC.UndoPause
        oDimC.UndoPause = True
        fPauseNewUserItemsEvent = True

        Dim importXml As New cXMLImport
        importXml.oCyrazo = Me
        importXml.mIndex = avIndex

        l = LastHandle
        ' This command runs before the import starts, so it applies to the items that existed
        ' before the import.
        Call ExecCommand(CyrazoCommand.Set_All_To_HatchLayer_c)

        ' AutoRedraw is turned off so the import does not redraw after each item. The previous
        ' setting is restored right after ImportXML returns.
        fAuto = oPropC.AutoRedraw
        oPropC.AutoRedraw = False
        ' The importer reads the document with "MainDrawing" as an argument and places its content
        ' at (x, y, z).
        f = importXml.ImportXML(sXMLFile, "MainDrawing", x, y, z)
        importXml = Nothing
        oPropC.AutoRedraw = fAuto
        oDimC.UndoPause = ff

        ' Success requires both a True result from the importer and at least one new handle. The
        ' handles are returned 1-based, just as Add_RTF returns them.
        If f Then
            If l <> LastHandle Then
                Add_XML = True
                Dim avp() As Integer
                ReDim avp(0 To LastHandle - l)
                For j = l + 1 To LastHandle
                    avp(j - l) = j
                Next j
                vRetHandles = VB6.CopyArray(avp)
                ' All newly added objects are registered with undo together, and a redraw is
                ' requested through the Command property.
                oModSxdC.PushToUndoLastObjects()
                Command = CyrazoCommand.Redraw_c
            End If
        End If
        Exit Function
AddXML_Error:
        Resume Next
    End Function

    ''' <summary>
    ''' Saves the control's current XMLDoc to the given path. It returns True when the file exists
    ''' afterwards, and False for an empty path.
    ''' </summary>
    Public Function PrintToXML(ByRef sXMLFile As String) As Boolean

        On Error GoTo ErrorHandler

        If sXMLFile = vbNullString Then Exit Function

        Call SetIndex()

        Dim oXmlDoc As System.Xml.XmlDocument
        oXmlDoc = Me.XMLDoc


        ' The existing file is deleted first, so the final IsFile check reflects only this save.
        ' If XMLDoc is Nothing, the old file is removed and the method returns False.
        Call DeleteFile(sXMLFile)
        If oXmlDoc IsNot Nothing Then
            oXmlDoc.Save(sXMLFile)
        End If

        oXmlDoc = Nothing

        PrintToXML = IsFile(sXMLFile)
        Exit Function

ErrorHandler:
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True when touch-screen mode is on and either something is selected or freehand line
    ''' mode is active. The zoom methods use this to refuse zooming during a touch drag.
    ''' </summary>
    Private Function CheckTouchDrag() As Boolean

        If fStart AndAlso (oPropC.TouchScreenOn And _
            (isSelected() Or (oModSxd(avIndex).FreehandLineOn <> 0))) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Widens the current view about its center by the zoom factor, keeping the point under the
    ''' mouse fixed if the mouse is over the control. If the widened view would extend past the
    ''' drawing extents, the method switches to the previous view instead.
    ''' </summary>
    Public Sub ZoomOut()

        Call SetIndex()
        If Not fStart Then Exit Sub
        If Not Enabled Then Exit Sub
        If avIndex = 0 Then Exit Sub

        ' Reentrancy guard: the flag is cleared at the end of the method, so only one ZoomOut runs
        ' at a time.
        If ax Then Exit Sub
        If oDimC.MagnifyOn Then Call EndMagnify()

        If CheckTouchDrag() Then Exit Sub

        oDimC.fZoomInOut = True
        ax = True

        Dim gx As Single
        Dim gy As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single

        Dim xCyrazo1 As Single
        Dim yCyrazo1 As Single
        Dim zCyrazo1 As Single
        Dim xCyrazo2 As Single
        Dim yCyrazo2 As Single
        Dim zCyrazo2 As Single
        Dim lx As Integer
        Dim ly As Integer
        Dim fMouse As Boolean
        Dim gz As Single
        Dim gr As Single
        fMouse = oCyrazoC.MouseIsOver()
        gz = oPropC.ZoomFactor


        ' fNotAddInStack stays True for the whole computation, including the temporary
        ' SetZoomBounds call, and is cleared afterwards.
        oDimC.fNotAddInStack = True
        If GetBoundsZoom(x1, y1, x2, y2) Then
            Call GetBoundsCyrazo(xCyrazo1, yCyrazo1, zCyrazo1, xCyrazo2, yCyrazo2, zCyrazo2)
            ' Zooming out happens only if none of the four current bounds equals the matching
            ' drawing extent. A view already at the full extents on any side is left unchanged.
            If x1 <> xCyrazo1 And y1 <> yCyrazo1 And x2 <> xCyrazo2 And y2 <> yCyrazo2 Then

                ' CurrentXY supplies the world point under the cursor, and GetMouseXY supplies its
                ' pixel position. If the world point is not available, the method zooms without
                ' anchoring to the mouse.
                If fMouse Then
                    If oCyrazoC.CurrentXY(gx, gy) Then
                        Call oCyrazoC.GetMouseXY(lx, ly)
                    Else
                        fMouse = False
                    End If
                End If

                Dim g As Single

                g = x2 - x1
                gr = y2 - y1

                ' Each side moves outward by the span divided by the zoom factor. For example, x1
                ' = 0, x2 = 100 and gz = 4 gives -25 to 125, so the width grows from 100 to 150.
                x1 = x1 - g / gz
                x2 = x2 + g / gz
                y1 = y1 - gr / gz
                y2 = y2 + gr / gz

                If fMouse Then
                    Dim xMouse As Single
                    Dim yMouse As Single
                    Dim xG As Single
                    Dim yG As Single
                    ' The new bounds are applied temporarily so LongToSingle can map the saved
                    ' mouse pixel into the new view. The whole window is then shifted by the
                    ' difference. For example, if gx = 50 and the pixel now maps to 60, xG = 10
                    ' and both x bounds move down by 10, which puts 50 back under the cursor.
                    oModSxdC.SetZoomBounds(x1, x2, y1, y2, False)
                    Call LongToSingle(lx, ly, xMouse, yMouse)
                    xG = xMouse - gx
                    yG = yMouse - gy
                    x1 = x1 - xG
                    x2 = x2 - xG
                    y1 = y1 - yG
                    y2 = y2 - yG

                End If


                ' If the new view exceeds the extents on any one side, the previous view is
                ' restored instead of applying the new bounds.
                If x1 < xCyrazo1 Or y1 < yCyrazo1 Or x2 > xCyrazo2 Or y2 > yCyrazo2 Then
                    Command = CyrazoCommand.Previous_c
                Else
                    Call SetBoundsZoom(x1, y1, x2, y2)
                End If
            End If
        End If
        oDimC.fNotAddInStack = False
        ' DoEvents has created reentrant conflict
        'it freezes the control with many calls to zoomout,
        ' zoomin methods
        oDimC.fZoomInOut = False
        ' Clearing ax last lets the next ZoomOut call proceed.
        ax = False

    End Sub

    ''' <summary>
    ''' Narrows the current view about its center by the zoom factor, with the same mouse anchoring
    ''' as ZoomOut, and guarded by ay.
    ''' </summary>
    Public Sub ZoomIn()
        Call SetIndex()
        If Not fStart Then Exit Sub
        If Not Enabled Then Exit Sub
        If avIndex = 0 Then Exit Sub

        If ay Then Exit Sub
        If oDimC.MagnifyOn Then Call EndMagnify()

        If CheckTouchDrag() Then Exit Sub

        ay = True
        oDimC.fZoomInOut = True

        Dim gx As Single
        Dim gy As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single

        Dim xCyrazo1 As Single
        Dim yCyrazo1 As Single
        Dim zCyrazo1 As Single
        Dim xCyrazo2 As Single
        Dim yCyrazo2 As Single
        Dim zCyrazo2 As Single
        Dim lx As Integer
        Dim ly As Integer
        Dim fMouse As Boolean
        Dim gz As Single
        Dim gr As Single

        fMouse = oCyrazoC.MouseIsOver()
        gz = oPropC.ZoomFactor

        oDimC.fNotAddInStack = True
        If GetBoundsZoom(x1, y1, x2, y2) Then
            Call GetBoundsCyrazo(xCyrazo1, yCyrazo1, zCyrazo1, xCyrazo2, yCyrazo2, zCyrazo2)

            If fMouse Then
                If oCyrazoC.CurrentXY(gx, gy) Then
                    Call oCyrazoC.GetMouseXY(lx, ly)
                Else
                    fMouse = False
                End If
            End If

            Dim g As Single

            g = x2 - x1
            gr = y2 - y1

            ' Each side moves inward by the span divided by the zoom factor. For example, x1 = 0,
            ' x2 = 100 and gz = 4 gives 25 to 75, so the width shrinks to 50.
            x1 = x1 + g / gz
            x2 = x2 - g / gz
            y1 = y1 + gr / gz
            y2 = y2 - gr / gz

            If fMouse Then
                Dim xMouse As Single
                Dim yMouse As Single
                Dim xG As Single
                Dim yG As Single
                oModSxdC.SetZoomBounds(x1, x2, y1, y2, False)
                Call LongToSingle(lx, ly, xMouse, yMouse)
                xG = xMouse - gx
                yG = yMouse - gy
                x1 = x1 - xG
                x2 = x2 - xG
                y1 = y1 - yG
                y2 = y2 - yG

            End If

            ' Here the previous view is used only when the new bounds lie outside the extents on
            ' all four sides at once. Otherwise the narrowed bounds are applied.
            If x1 < xCyrazo1 And y1 < yCyrazo1 And x2 > xCyrazo2 And y2 > yCyrazo2 Then
                Command = CyrazoCommand.Previous_c
            Else
                Call SetBoundsZoom(x1, y1, x2, y2)
            End If
        End If
        oDimC.fNotAddInStack = False

        ' DoEvents has created reentrant conflict
        'it freezes the control with many calls to zoomout,
        ' zoomin methods
        oDimC.fZoomInOut = False
        ay = False

    End Sub

    ''' <summary>
    ''' Returns the center, both radii and the rotation angle of an ellipse in world coordinates. It
    ''' returns False when the handle is not an ellipse or the control is inactive.
    ''' </summary>
    Public Function GetEllipseGeometry(ByRef avHandle As Integer, ByRef cx As Single, _
        ByRef cy As Single, ByRef aR As Single, ByRef bR As Single, _
        ByRef dAngle As Single) As Boolean

        Dim avHandles(0 To 1) As Integer
        Dim avItemTypes() As CyrazoItemType
        Dim avProperties1() As Object
        Dim avProperties2() As Object
        Dim oMath As avMath.cCyrazoMath
        Dim avCoordinates3() As Single

        Dim vMat4x4(3, 3) As Single
        Dim xPt2 As Single
        Dim yPt2 As Single
        Dim xPt3 As Single
        Dim yPt3 As Single

        On Error GoTo ErrorHandler

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        If avIndex = 0 Then Exit Function

        ' GetProperties takes a 1-based handle array, so the single handle goes into slot 1 and
        ' slot 0 is not used.
        avHandles(1) = avHandle
        oMath = New avMath.cCyrazoMath
        If GetProperties(avHandles, avItemTypes, avProperties1, avProperties2) Then
            If avItemTypes(1) = CyrazoItemType.Ellipse_i Then
                ' Not Arc Ellipse (WCS perpendicular to ECS)
                avCoordinates3 = avProperties2(1)
                ' Indices 7 and 8 hold the center and indices 10 and 11 hold the two radii before
                ' transformation. Elements 19 to 27 hold the 3x3 part of the transform matrix,
                ' which is loaded into rows and columns 1 to 3.
                cx = avCoordinates3(7)
                cy = avCoordinates3(8)
                aR = avCoordinates3(10)
                bR = avCoordinates3(11)
                ' Two helper points are placed at the end of each axis, so that after
                ' transformation the radii can be measured again as distances. This captures any
                ' scaling in the matrix.
                xPt2 = cx + aR
                yPt2 = cy
                xPt3 = cx
                yPt3 = cy + bR

                vMat4x4(1, 1) = avCoordinates3(19)
                vMat4x4(1, 2) = avCoordinates3(20)
                vMat4x4(1, 3) = avCoordinates3(21)
                vMat4x4(2, 1) = avCoordinates3(22)
                vMat4x4(2, 2) = avCoordinates3(23)
                vMat4x4(2, 3) = avCoordinates3(24)
                vMat4x4(3, 1) = avCoordinates3(25)
                vMat4x4(3, 2) = avCoordinates3(26)
                vMat4x4(3, 3) = avCoordinates3(27)

                Call oMath.Transform2xy(cx, cy, vMat4x4)
                Call oMath.Transform2xy(xPt2, yPt2, vMat4x4)
                Call oMath.Transform2xy(xPt3, yPt3, vMat4x4)

                ' aR and bR are overwritten with the transformed distances from the center to each
                ' helper point.
                Call oMath.Distance(cx, cy, xPt2, yPt2, aR)
                Call oMath.Distance(cx, cy, xPt3, yPt3, bR)

                dAngle = GetTxtTheta(vMat4x4, avIndex)
                GetEllipseGeometry = True
            End If
        End If

        oMath = Nothing
        Exit Function

ErrorHandler:
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the insertion point, height, angle and width of a text item, plus its line count.
    ''' Only text items return True.
    ''' </summary>
    Public Function GetTextGeometry(ByRef avHandle As Integer, ByRef x As Single, _
        ByRef y As Single, ByRef dWidth As Single, ByRef dHeight As Single, _
        ByRef dAngle As Single, ByRef lTextLines As Integer) As Boolean

        Dim avHandles(0 To 1) As Integer
        Dim avItemTypes() As CyrazoItemType
        Dim avProperties1() As Object
        Dim avProperties2() As Object
        Dim oMath As avMath.cCyrazoMath
        Dim avCoordinates3() As Single

        Dim vMat4x4(3, 3) As Single

        On Error GoTo ErrorHandler

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        If avIndex = 0 Then Exit Function

        Dim j As Single

        avHandles(1) = avHandle
        oMath = New avMath.cCyrazoMath
        If GetProperties(avHandles, avItemTypes, avProperties1, avProperties2) Then
            If avItemTypes(1) = CyrazoItemType.Text_i Then
                avCoordinates3 = avProperties2(1)
                ' For text, indices 7 and 8 are the insertion point, 9 is the height, 10 is the
                ' angle and 12 is the width.
                x = avCoordinates3(7)
                y = avCoordinates3(8)
                dHeight = avCoordinates3(9)
                dAngle = avCoordinates3(10)
                dWidth = avCoordinates3(12)
                GetTextGeometry = True
            End If
        End If

        Dim s As String
        s = Me.GetText(avHandle)

        ' The line count is the number of carriage returns plus one. For example, "A" & Chr(13) &
        ' "B" & Chr(13) & "C" has two returns, which gives 3 lines. This part runs even when the
        ' handle is not text.
        howmanyinstr(s, Chr(13), j)
        j = j + 1
        lTextLines = j
        Exit Function

ErrorHandler:
        Resume Next

    End Function

    ''' <summary>
    ''' Renders the control's client area into Pic_Temp and saves the image to sBmpFile. It returns
    ''' whether the file exists afterwards.
    ''' </summary>
    Public Function PrintScreenToBMP(ByRef sBmpFile As String) As Boolean

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        On Error GoTo ErrorHandler
        Call DeleteFile(sBmpFile)

        ' The temporary picture is given the control's size and background color before rendering,
        ' so the saved image covers exactly the client area.
        Pic_Temp.BackColor = Me.BackColor
        Pic_Temp.Left = 0
        Pic_Temp.Top = 0
        Pic_Temp.Width = Me.ClientRectangle.Width
        Pic_Temp.Height = Me.ClientRectangle.Height

        With oBmpScreenC
            .SaveToPicture(Pic_Temp)
            Pic_Temp.Image.Save(sBmpFile)
            ClearTempPic()
            PrintScreenToBMP = IsFile(sBmpFile)
            Exit Function
        End With
ErrorHandler:
            Resume Next

    End Function

    ' use this to move a node by dragging around
    Public Function MoveNode(ByRef xOld As Single, ByRef yOld As Single, _
        ByRef zOld As Single, ByRef xNew As Single, ByRef yNew As Single, _
        ByRef zNew As Single) As Boolean

        ' With a Breadth of 0, a node matches only when its coordinates equal the old point
        ' exactly.
        Return MoveNode(xOld, yOld, zOld, xNew, yNew, zNew, 0)

    End Function

    ''' <summary>
    ''' Moves every node found within Breadth of the old point to the new point, across all items.
    ''' Vertex-based items have only the matching vertices rewritten. Ellipses, text, blocks and
    ''' arcs are moved whole by the (x, y) displacement when their reference point matches. The
    ''' result is the return value of the last change applied, and False when nothing matched.
    ''' </summary>
    Public Function MoveNode(ByRef xOld As Single, ByRef yOld As Single, _
        ByRef zOld As Single, ByRef xNew As Single, ByRef yNew As Single, _
        ByRef zNew As Single, ByRef Breadth As Single) As Boolean

        Dim avMax As Integer
        Dim avHandles() As Integer
        Dim avOneHandle(0 To 1) As Integer

        ' set legal default Index
        Call SetIndex()

        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        Dim avItemTypes() As CyrazoItemType

        ' Every item in the drawing is examined, not only the selected ones.
        avMax = GetAllHandlesArr(avHandles)

        If avMax = 0 Then Exit Function

        Call EraseZoomFiles()
        Dim fRedraw As Boolean
        ' AutoRedraw is turned off while items are changed one by one, and the caller's setting is
        ' restored at the end.
        fRedraw = AutoRedraw
        AutoRedraw = False

        Dim l As Integer
        Dim j As Integer
        Dim k As Integer
        Dim avWasChanged As Integer
        Dim fWasChanged As Boolean


        Dim avg1 As Object()
        Dim avg2 As Object()

        If GetProperties(avHandles, avItemTypes, avg1, avg2) Then
            Dim avg0() As String
            Dim xProp1() As Single
            Dim yProp1() As Single
            Dim sRadius As Single
            Dim sHalfBase As Single
            Dim xBase As Single
            Dim yBase As Single
            For l = 1 To avMax
                ' select geometry for each object
                If avItemTypes(l) = CyrazoItemType.Polyline_i Or avItemTypes(l) = CyrazoItemType.Shape_i _
                    Or avItemTypes(l) = CyrazoItemType.Line_i Or avItemTypes(l) = CyrazoItemType.Point_i Then
                    ' get properties
                    xProp1 = avg2(l)
                    k = 0
                    fWasChanged = False

                    ' Coordinates are stored as consecutive xyz triples starting at index 1, and k
                    ' is the offset of the current triple. For example, a line with an upper bound
                    ' of 6 has two vertices, at 1 to 3 and 4 to 6.
                    For j = 1 To UBound(xProp1) / 3
                        ' find matching vertices
                        If Math.Abs(xProp1(k + 1) - xOld) <= Breadth _
                            And Math.Abs(xProp1(k + 2) - yOld) <= Breadth _
                            And Math.Abs(xProp1(k + 3) - zOld) <= Breadth Then
                            ' A vertex matches only if x, y and z are all within Breadth. Every
                            ' matching vertex of the item is replaced, not just the first one.
                            xProp1(k + 1) = xNew
                            xProp1(k + 2) = yNew
                            xProp1(k + 3) = zNew
                            fWasChanged = True

                        End If
                        k = k + 3
                    Next j
                    ' change property
                    If fWasChanged Then
                        ' The item's existing property names from avg1 are sent back together with
                        ' the edited coordinates, so only the geometry changes.
                        avg0 = avg1(l)
                        MoveNode = ChangeProperties(avHandles(l), avg0, xProp1)
                        ' ContinueUndo is set on the first change only, so all later changes in
                        ' this call are grouped with it. It is cleared again after the loop.
                        If avWasChanged = 0 Then
                            ContinueUndo = True
                            avWasChanged = 1
                        End If
                    End If
                ElseIf avItemTypes(l) = CyrazoItemType.Ellipse_i Then
                    yProp1 = avg2(l)
                    ' Check Center
                    sRadius = (yProp1(4) - yProp1(1)) / 2
                    ' The ellipse center is the middle of the corner points at 1–2 and 4–5. For
                    ' example, x from 10 to 30 gives a half-width of 10 and a center at 20.
                    sHalfBase = (yProp1(5) - yProp1(2)) / 2
                    xBase = yProp1(1) + sRadius
                    yBase = yProp1(2) + sHalfBase
                    If Math.Abs(xBase - xOld) <= Breadth _
                        And Math.Abs(yBase - yOld) <= Breadth _
                        And Math.Abs(yProp1(3) - zOld) <= Breadth Then
                        Dim xt As Single
                        Dim yt As Single
                        ' Only the x and y displacement is applied. z is compared but never
                        ' changed.
                        xt = xNew - xOld
                        yt = yNew - yOld
                        avOneHandle(1) = avHandles(l)
                        MoveNode = MoveItems(avOneHandle, xt, yt)
                        If avWasChanged = 0 Then
                            ContinueUndo = True
                            avWasChanged = 1
                        End If
                    End If
                ElseIf avItemTypes(l) = CyrazoItemType.Text_i Then
                    Dim xTxt As Single
                    Dim yTxt As Single
                    Dim dWidth As Single
                    Dim dHeight As Single
                    Dim dAngle As Single
                    Dim lTextLines As Integer
                    avOneHandle(1) = avHandles(l)
                    ' Text matches on its insertion point in x and y only, because z is not
                    ' compared.
                    If GetTextGeometry(avHandles(l), xTxt, yTxt, _
                        dWidth, dHeight, dAngle, lTextLines) Then
                        If Math.Abs(xOld - xTxt) <= Breadth _
                            And Math.Abs(yOld - yTxt) <= Breadth Then
                            Dim xt As Single
                            Dim yt As Single
                            xt = xNew - xOld
                            yt = yNew - yOld
                            avOneHandle(1) = avHandles(l)
                            MoveNode = MoveItems(avOneHandle, xt, yt)
                            If avWasChanged = 0 Then
                                ContinueUndo = True
                                avWasChanged = 1
                            End If
                        End If
                    End If
                ElseIf avItemTypes(l) = CyrazoItemType.Block_i Then
                    ' Blocks match on their insertion point, which is stored at indices 1 to 3.
                    yProp1 = avg2(l)
                    ' Check Center
                    If Math.Abs(yProp1(1) - xOld) <= Breadth _
                        And Math.Abs(yProp1(2) - yOld) <= Breadth _
                        And Math.Abs(yProp1(3) - zOld) <= Breadth Then
                        Dim xt As Single
                        Dim yt As Single
                        xt = xNew - xOld
                        yt = yNew - yOld
                        avOneHandle(1) = avHandles(l)
                        MoveNode = MoveItems(avOneHandle, xt, yt)
                        If avWasChanged = 0 Then
                            ContinueUndo = True
                            avWasChanged = 1
                        End If
                    End If
                ElseIf avItemTypes(l) = CyrazoItemType.Curve_i Then
                    ' get geometry
                    yProp1 = avg2(l)
                    Dim sCurveProps As String
                    ' Only curves that IsCurveArc recognizes take part. They match on the arc
                    ' center, using z from index 3 of the curve data.
                    sCurveProps = prgCurves.CreateCurveStr(yProp1)
                    Dim xCenter As Single
                    Dim yCenter As Single
                    Dim sStartAngle As Single
                    Dim sSweepAngle As Single
                    Dim sArcRadius As Single
                    Dim xNode1 As Single
                    Dim yNode1 As Single
                    Dim xNode2 As Single
                    Dim yNode2 As Single

                    If prgCurves.IsCurveArc(sCurveProps, xCenter, yCenter, _
                        sStartAngle, sSweepAngle, sArcRadius, _
                        xNode1, yNode1, xNode2, yNode2, avIndex) Then
                        ' Check Center
                        If Math.Abs(xCenter - xOld) <= Breadth _
                            And Math.Abs(yCenter - yOld) <= Breadth _
                            And Math.Abs(yProp1(3) - zOld) <= Breadth Then
                            Dim xt As Single
                            Dim yt As Single
                            xt = xNew - xOld
                            yt = yNew - yOld
                            avOneHandle(1) = avHandles(l)
                            MoveNode = MoveItems(avOneHandle, xt, yt)
                            If avWasChanged = 0 Then
                                ContinueUndo = True
                                avWasChanged = 1
                            End If
                        End If
                    End If
                End If
            Next l

        End If
        ' Ends the undo grouping started by the first change. When nothing changed, ContinueUndo
        ' is left untouched.
        If avWasChanged = 1 Then ContinueUndo = False

        AutoRedraw = fRedraw

    End Function

    ''' <summary>
    ''' Returns the current object-snap mode from oModSxdC, or the enum's default value when the
    ''' control is not started or is disabled.
    ''' </summary>
    Public Function GetOSnapStatus() As CyrazoOSnapType

        Call SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function

        Dim gg As CyrazoOSnapType
        gg = oModSxdC.GetOSnapStatus()
        If fStart Then GetOSnapStatus = gg

    End Function


End Class

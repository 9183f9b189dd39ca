' Adds drawing items to the control (points, lines, hatches, dimensions, blocks, external files,
' metafile and picture shapes) and sets the zoom rectangle. Each public adder calls SetIndex, then
' does nothing unless fStart and Enabled are set, and most also need a non-zero avIndex. It keeps
' vItemProperties only when it is a String array, passes colour, width, style and layer through
' CheckColorEtc, and calls the matching oCyrazoC method between BeforeAdd and AfterAdd. AfterAdd
' clears the new-handle list, refreshes nearby events, ends magnification and discards cached zoom
' files. The short overloads forward Nothing for properties and -1 for each attribute.
Option Strict Off
Option Explicit On

Imports Cyrazo.Gdi
Imports CyrazoGlobal.Constants
Imports XColor
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns False without storing anything when the control is not started, is disabled, or the
    ''' rectangle has zero width or height, for example 0,0 to 0,5. The four ByRef bounds are passed
    ''' to SwapSingle before they are stored, so any change it makes reaches both the stored zoom
    ''' bounds and the caller's variables. The caller is expected to redraw afterwards.
    ''' </summary>
    Public Function SetBoundsZoom(ByRef zxMin As Single, ByRef zyMin As Single, ByRef zxMax As Single, ByRef zyMax As Single) As Boolean

        SetIndex()

        If fStart Then
            If Enabled Then
                ' The check runs before any zoom file is erased, so a degenerate request leaves
                ' the zoom state and the zoom stack untouched.
                If zxMin = zxMax Or zyMin = zyMax Then Exit Function
                ' Cached zoom files are kept only when oDimC.fNotAddInStack is set; otherwise they
                ' are discarded before the new bounds replace them.
                If oDimC.fNotAddInStack = False Then EraseZoomFiles()
                LibMath.SwapSingle(zxMin, zyMin, zxMax, zyMax)
                oCyrazoC.xMinZoom = zxMin
                oCyrazoC.yMinZoom = zyMin
                oCyrazoC.xMaxZoom = zxMax
                oCyrazoC.yMaxZoom = zyMax
                ' thats for avmaxlim=max
                oModSxdC.SetNewZoomBounds(zxMin, zxMax, zyMin, zyMax)
                ' OK - this sets the zoom area & zooms to it
                ' you should probably redraw after calling this
                If fPauseScrollPositions = False Then
                    ' When fPauseScrollPositions is set, the scrollbars are not updated here, so
                    ' the caller must update them once the batch of changes is done.
                    SetScrollPositions()
                End If
                ' ZoomChange is raised before SetEvents so that the event code can see that the
                ' view changed.
                oDimC.ZoomChange = True
                SetEvents()
                SetBoundsZoom = True
            End If
        End If


    End Function

    ''' <summary>
    ''' Always paired with AfterAdd around an oCyrazoC add call. StopActionsOn stays True between
    ''' the two, so an add path that exits between them would leave it set.
    ''' </summary>
    Private Sub BeforeAdd()
        oDimC.StopActionsOn = True
    End Sub
    ''' <summary>
    ''' Guarded so that it can be called before oModSxdC exists.
    ''' </summary>
    Private Sub EraseZoomFiles()
        If Not oModSxdC Is Nothing Then
            oModSxdC.EraseAllZoomFiles()
        End If
    End Sub

    ''' <summary>
    ''' Undoes BeforeAdd and brings the view up to date after an item is added. Magnification is
    ''' ended and zoom files are erased because both depend on the drawing as it was before the add.
    ''' </summary>
    Private Sub AfterAdd()
        oHandleC.EraseNewHandles()
        SetEventsNear()
        oDimC.StopActionsOn = False
        If oDimC.MagnifyOn Then EndMagnify()

        EraseZoomFiles()
    End Sub

    ''' <summary>
    ''' Uses no item properties and -1 for colour, width, point style and layer, and lets
    ''' CheckColorEtc handle those values.
    ''' </summary>
    Public Function Add_Point(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single) As Integer
        Add_Point = Add_Point(x1, y1, z1, Nothing, -1S, -1S, -1S, -1S)
    End Function

    ''' <summary>
    ''' Returns 0 when the control is not started, is disabled or has avIndex 0. Otherwise it
    ''' returns the value from oCyrazoC.Add_Point.
    ''' </summary>
    Public Function Add_Point(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                              ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iPointStyle As Short, _
                              ByRef iLayer As Short) As Integer
        Dim iReturn As Integer
        Dim iDummy As Short

        SetIndex()

        Dim vVariantP() As String = Nothing

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not IsNothing(vItemProperties) Then
                        ' VariantType.Array plus VariantType.String identifies a String array. Any
                        ' other kind of value is ignored and the point is added with no properties
                        ' rather than failing.
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    ' For points, the point style goes in CheckColorEtc's fourth slot and iDummy
                    ' fills the line-style slot. The line adders do the opposite.
                    CheckColorEtc(iClr, iWidth, iDummy, iPointStyle, iLayer, avIndex)

                    iReturn = oCyrazoC.Add_Point(x1, y1, z1, iClr, iWidth, iPointStyle, iLayer, vVariantP)

                    AfterAdd()
                End If
            End If
        End If


        Return iReturn
    End Function

    ''' <summary>
    ''' Forwards with no item properties and -1 for colour, width, style and layer.
    ''' </summary>
    Public Function Add_LinearHatch(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, _
                                  ByRef Distance As Single, ByRef Angle As Single, ByRef fOutside As Boolean, ByRef fBorder As Boolean, _
                                  ByRef Mask As String) As Integer


        Add_LinearHatch = Add_LinearHatch(xV, yV, zV, Distance, Angle, fOutside, fBorder, Mask, Nothing, -1S, -1S, -1S, -1S)


    End Function

    ''' <summary>
    ''' Fills a polygon with parallel lines and adds them as one block of lines. It returns 0 when
    ''' the control is disabled, Distance is 0 or less, the mask is invalid, or no hatch lines are
    ''' produced. Unlike the other adders, it does not check avIndex.
    ''' </summary>
    Public Function Add_LinearHatch(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, _
                                   ByRef Distance As Single, ByRef Angle As Single, ByRef fOutside As Boolean, ByRef fBorder As Boolean, _
                                   ByRef Mask As String, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                   ByRef iLayer As Short) As Integer

        Dim fOutV, fBorderV As Short
        Dim xV2(), yV2(), zV2() As Single, xV3(), yV3(), zV3() As Single
        Dim vVariantP() As String = Nothing

        Dim i, iCount As Integer
        Dim iDummy As Short

        SetIndex()

        If fStart Then

            If Enabled = False Then Exit Function

            ' The mapping is inverted on purpose: fOutside True becomes 0 and False becomes 1.
            ' fBorder maps directly, True to 1 and False to 0.
            If fOutside Then
                fOutV = 0
            Else
                fOutV = 1
            End If

            If fBorder Then
                fBorderV = 1
            Else
                fBorderV = 0
            End If

            If Distance <= 0 Then Exit Function

            If Not IsNothing(vItemProperties) Then
                If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                    vVariantP = vItemProperties
                End If
            End If



            ' Comparing to Nothing treats an empty mask the same as no mask, so "" skips the
            ' check. Every character must be 0 or 1, so "1101" passes and "1201" makes the method
            ' return 0.
            If Mask <> Nothing Then
                For i = 1 To Len(Mask)
                    If Mid(Mask, i, 1) <> "0" And Mid(Mask, i, 1) <> "1" Then Exit Function
                Next i
            End If


            ' Only the x and y vertices go to GetHatchBlockLines. It fills xV2/yV2/zV2 and
            ' xV3/yV3/zV3 with the start and end points of each line and returns the number of
            ' lines.
            iCount = oMathC.GetHatchBlockLines(xV, yV, Distance, Angle, fOutV, fBorderV, Mask, _
                                           xV2, yV2, zV2, xV3, yV3, zV3)

            If iCount <= 0 Then Exit Function

            ' All hatch lines get the z value of the first vertex, zV(1), so the hatch is flat
            ' even when the outline varies in z. Arrays here are used from index 1, so index 0 is
            ' left as it is.
            For i = 1 To UBound(zV2)
                zV2(i) = zV(1)
                zV3(i) = zV(1)
            Next i

            BeforeAdd()

            CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

            ' The hatch is added through Add_BlockLines, and its return value becomes this
            ' method's result.
            Add_LinearHatch = oCyrazoC.Add_BlockLines(xV2, yV2, zV2, xV3, yV3, zV3, iClr, iWidth, iStyle, iLayer, vVariantP)

            AfterAdd()

        End If


    End Function


    ''' <summary>
    ''' Forwards with no item properties and -1 for colour, width, style and layer.
    ''' </summary>
    Public Function Add_ExternalLines(ByRef sName As String) As Integer
        Add_ExternalLines = Add_ExternalLines(sName, Nothing, -1S, -1S, -1S, -1S)
    End Function

    ''' <summary>
    ''' Follows the same guard, property and attribute steps as Add_Line, but the geometry comes
    ''' from the source named by sName inside oCyrazoC.Add_ExternalLines.
    ''' </summary>
    Public Function Add_ExternalLines(ByRef sName As String, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                 ByRef iLayer As Short) As Integer
        Dim iReturn As Integer


        Dim iDummy As Short

        Dim vVariantP() As String = Nothing

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    iReturn = oCyrazoC.Add_ExternalLines(sName, iClr, iWidth, iStyle, iLayer, vVariantP)

                    AfterAdd()
                End If
            End If
        End If


        Return iReturn
    End Function

    ''' <summary>
    ''' Forwards with no item properties and -1 for colour, width, style and layer.
    ''' </summary>
    Public Function Add_Line(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                             ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single) As Integer

        Add_Line = Add_Line(x1, y1, z1, x2, y2, z2, Nothing, -1S, -1S, -1S, -1S)

    End Function

    ''' <summary>
    ''' Returns 0 when the guards fail. Otherwise it returns the value from oCyrazoC.Add_Line.
    ''' </summary>
    Public Function Add_Line(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                               ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                               ByRef iLayer As Short) As Integer

        SetIndex()

        Dim vVariantP() As String = Nothing
        Dim iReturn As Integer
        Dim iDummy As Short

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    iReturn = oCyrazoC.Add_Line(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, vVariantP)

                    AfterAdd()
                End If
            End If
        End If

        Return iReturn

    End Function

    ''' <summary>
    ''' Takes parallel per-line arrays and returns the array from oCyrazoC.Add_Lines, or Nothing
    ''' when the guards fail. Attribute arrays and vItemProperties go straight through, with no
    ''' String-array filter and no CheckColorEtc.
    ''' </summary>
    Public Function Add_Lines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                              ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, _
                              ByRef vItemProperties() As Object, _
                              ByRef iClr() As Short, ByRef iWidth() As Short, ByRef iStyle() As Short, _
                              ByRef iLayer() As Short) As Integer()

        Dim iVar0() As Integer = Nothing

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then
                    BeforeAdd()

                    iVar0 = oCyrazoC.Add_Lines(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, vItemProperties)

                    AfterAdd()

                End If
            End If
        End If

        Return iVar0

    End Function


    ''' <summary>
    ''' Adds an item made only of properties, with no geometry or attributes. Anything other than a
    ''' String array returns 0 before BeforeAdd runs.
    ''' </summary>
    Public Function Add_Data(ByRef vItemProperties As Object) As Integer

        Dim iReturn As Integer

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If VarType(vItemProperties) <> (VariantType.Array + VariantType.String) Then Exit Function


                    Dim vVariantP() As String = vItemProperties

                    BeforeAdd()

                    iReturn = oCyrazoC.Add_Data(vVariantP)

                    AfterAdd()


                End If
            End If
        End If
        Return iReturn
    End Function

    ''' <summary>
    ''' Forwards with no item properties and -1 for colour, width, style and layer.
    ''' </summary>
    Public Function Add_Rectangle(ByRef x0 As Single, ByRef y0 As Single, ByRef nWidth As Single, ByRef nHeight As Single) As Integer
        Add_Rectangle = Add_Rectangle(x0, y0, nWidth, nHeight, Nothing, -1S, -1S, -1S, -1S)
    End Function

    ''' <summary>
    ''' Builds the box outline and hands it to Add_PolyLine instead of calling oCyrazoC directly.
    ''' For that reason it does not call BeforeAdd or AfterAdd itself. It returns 0 when the guards
    ''' fail or GetBoxVertices returns False.
    ''' </summary>
    Public Function Add_Rectangle(ByRef x0 As Single, ByRef y0 As Single, ByRef nWidth As Single, ByRef nHeight As Single, _
                                          ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                              ByRef iLayer As Short) As Integer

        Dim vVertX(), vVertY(), vVertZ() As Single
        Dim iReturn As Integer
        Dim iDummy As Short
        Dim vVariantP() As String = Nothing

        SetIndex()

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    ' Attributes are checked here, and the resulting values are what Add_PolyLine
                    ' receives.
                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    If oMathC.GetBoxVertices(x0, y0, nWidth, nHeight, vVertX, vVertY, vVertZ) = True Then _
                        iReturn = Add_PolyLine(vVertX, vVertY, vVertZ, vVariantP, iClr, iWidth, iStyle, iLayer)

                    Return iReturn
                End If

            End If

        End If


    End Function

    ''' <summary>
    ''' vDummy1 is never assigned, so it reaches the full overload as Nothing, just like vDummy2.
    ''' </summary>
    Public Function Add_Dim(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef xDir As Single, ByRef yDir As Single) As Boolean
        Dim vDummy1 As Object
        Dim vDummy2 As Object = Nothing
        Add_Dim = Add_Dim(x1, y1, x2, y2, OffsetD, xDir, yDir, vDummy1, vDummy2, -1S, -1S, -1S, -1S)
    End Function

    ''' <summary>
    ''' Adds a linear dimension between (x1,y1) and (x2,y2) using the given offset and direction. On
    ''' success, vRetHandles receives a copy of the handles of the parts that were created. On
    ''' failure, vRetHandles is left as the caller passed it and the method returns False.
    ''' </summary>
    Public Function Add_Dim(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef xDir As Single, ByRef yDir As Single, _
                            ByRef vItemProperties As Object, ByRef vRetHandles As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                              ByRef iLayer As Short) As Boolean

        Dim vVariantP() As String = Nothing
        Dim iHandle() As Integer
        Dim fReturn As Boolean
        Dim iDummy As Short

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then
                    ' Set before the add so that the dimension's parts do not each trigger the
                    ' NewUserItems event. Nothing in this method clears the flag again.
                    fPauseNewUserItemsEvent = True

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    fReturn = oCyrazoC.Add_Dim(x1, y1, x2, y2, OffsetD, xDir, yDir, vVariantP, iHandle, iClr, iWidth, iStyle, iLayer)

                    If fReturn Then
                        ' CopyArray gives the caller its own array instead of the iHandle array
                        ' that oCyrazoC filled.
                        vRetHandles = VB6.CopyArray(iHandle)
                    End If

                    AfterAdd()
                    Return fReturn

                End If
            End If


        End If

    End Function

    ''' <summary>
    ''' Forwards with no item properties, a throwaway handle holder, and -1 for colour, width, style
    ''' and layer.
    ''' </summary>
    Public Function Add_AngularDim(ByRef ax1 As Single, ByRef ay1 As Single, ByRef ax2 As Single, ByRef ay2 As Single, _
                                    ByRef bx1 As Single, ByRef by1 As Single, ByRef bx2 As Single, ByRef by2 As Single, _
                                    ByRef xDim As Single, ByRef yDim As Single) As Boolean


        Dim vDummy1 As Object = Nothing
        Dim vDummy2 As Object = Nothing
        Add_AngularDim = Add_AngularDim(ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, xDim, yDim, vDummy1, vDummy2, -1S, -1S, -1S, -1S)
    End Function

    ''' <summary>
    ''' Works like Add_Dim but for the angle between segment a and segment b, with the label placed
    ''' near (xDim, yDim).
    ''' </summary>
    Public Function Add_AngularDim(ByRef ax1 As Single, ByRef ay1 As Single, ByRef ax2 As Single, ByRef ay2 As Single, _
                                    ByRef bx1 As Single, ByRef by1 As Single, ByRef bx2 As Single, ByRef by2 As Single, _
                                    ByRef xDim As Single, ByRef yDim As Single, _
                            ByRef vItemProperties As Object, ByRef vRetHandles As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                              ByRef iLayer As Short) As Boolean
        ' seting ax1 in A1 family of funcs gives meaning that angular dim starts backwards


        Dim vVariantP() As String = Nothing
        Dim iHandle() As Integer
        Dim fReturn As Boolean
        Dim iDummy As Short

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then
                    ' Set for the same reason as in Add_Dim: the parts of a dimension are added
                    ' together, without one event for each part.
                    fPauseNewUserItemsEvent = True

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    fReturn = oCyrazoC.Add_AngularDim(ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, xDim, yDim, vVariantP, iHandle, iClr, iWidth, iStyle, iLayer)

                    If fReturn Then
                        ' vRetHandles is only overwritten when the add succeeds.
                        vRetHandles = VB6.CopyArray(iHandle)
                    End If

                    AfterAdd()

                    Return fReturn

                End If
            End If


        End If

    End Function


    ''' <summary>
    ''' Forwards with no item properties and -1 for colour, width, style and layer.
    ''' </summary>
    Public Function Add_BlockLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                  ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) As Integer

        Add_BlockLines = Add_BlockLines(x1, y1, z1, x2, y2, z2, Nothing, -1S, -1S, -1S, -1S)

    End Function

    ''' <summary>
    ''' Adds separate segments, each from (x1(i), y1(i), z1(i)) to (x2(i), y2(i), z2(i)), as one
    ''' block. The return value comes from oCyrazoC.Add_BlockLines, or is 0 when the guards fail.
    ''' </summary>
    Public Function Add_BlockLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                      ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, _
                                      ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        Dim iReturn As Integer
        Dim iDummy As Short
        Dim vVariantP() As String = Nothing

        SetIndex()

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    iReturn = oCyrazoC.Add_BlockLines(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, vVariantP)

                    AfterAdd()
                End If
            End If
        End If

        Return iReturn

    End Function

    ''' <summary>
    ''' Defaults to no properties, scale 1 and angle 0.
    ''' </summary>
    Public Function Add_Block(ByRef sBlockName As String, ByRef x1 As Single, ByRef y1 As Single, _
                          ByRef z1 As Single) As Integer

        Add_Block = Add_Block(sBlockName, x1, y1, z1, Nothing, 1, 0)

    End Function

    Public Function Add_Block(ByRef sBlockName As String, ByRef x1 As Single, ByRef y1 As Single, _
                          ByRef z1 As Single, ByRef vItemProperties As Object, ByRef sScale As Single, ByRef sAngle As Single) As Integer

        ' Never assigned, so Add_CyrazoBlock receives Nothing as the file argument.
        Dim sDummy As String
        Dim iReturn As Integer
        Dim vVariantP() As String = Nothing

        SetIndex()

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then
                    ' A scale of 0 or less is replaced by 1. Because sScale is ByRef, the caller's
                    ' variable also becomes 1.
                    If sScale <= 0 Then sScale = 1


                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    ' Add_CyrazoBlock takes either a file or a block name. Here the file
                    ' argument is left as Nothing and the name is used. Add_AVX does the opposite.
                    iReturn = oCyrazoC.Add_CyrazoBlock(sDummy, sBlockName, x1, y1, z1, vVariantP, sScale, sAngle)

                    AfterAdd()

                End If
            End If
        End If

        Return iReturn
    End Function
    ''' <summary>
    ''' Defaults to no properties, scale 1 and angle 0.
    ''' </summary>
    Public Function Add_AVX(ByRef sCyrazoFile As String, ByRef x1 As Single, ByRef y1 As Single, _
                            ByRef z1 As Single) As Integer

        Add_AVX = Add_AVX(sCyrazoFile, x1, y1, z1, Nothing, 1, 0)

    End Function

    Public Function Add_AVX(ByRef sCyrazoFile As String, ByRef x1 As Single, ByRef y1 As Single, _
                            ByRef z1 As Single, ByRef vItemProperties As Object, ByRef sScale As Single, ByRef sAngle As Single) As Integer

        ' Never assigned, so Add_CyrazoBlock receives Nothing as the block-name argument.
        Dim sDummy As String

        Dim iReturn As Integer
        Dim vVariantP() As String = Nothing

        SetIndex()


        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then
                    ' Same rule as Add_Block: a scale of 0 or less becomes 1, and the caller's
                    ' variable changes too.
                    If sScale <= 0 Then sScale = 1

                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    BeforeAdd()

                    ' The path is resolved in three steps: as given, then under the data
                    ' directory, then with ".AVX" appended if ".AVX" does not already appear
                    ' anywhere in the name (any case). sCyrazoFile is ByRef, so the caller sees
                    ' the resolved name.
                    If LibFileIO.IsFile(sCyrazoFile) = False Then
                        sCyrazoFile = AddDataDir(sCyrazoFile, avIndex)
                        If LibFileIO.IsFile(sCyrazoFile) = False Then
                            ' For example, "door" becomes "door.AVX" when neither form is a file.
                            ' "door.avx.bak" already contains ".AVX" once upper-cased, so nothing
                            ' is appended to it.
                            If InStr(UCase(sCyrazoFile), ".AVX") = 0 Then sCyrazoFile = sCyrazoFile & ".AVX"
                        End If
                    End If

                    ' A missing file or one that fails isCyrazoFile gives 0. BeforeAdd and
                    ' AfterAdd still run.
                    If LibFileIO.IsFile(sCyrazoFile) = True Then
                        If isCyrazoFile(sCyrazoFile) Then
                            iReturn = oCyrazoC.Add_CyrazoBlock(sCyrazoFile, sDummy, x1, y1, z1, vVariantP, sScale, sAngle)
                        End If
                    End If

                    AfterAdd()

                End If
            End If
        End If
        Return iReturn
    End Function

    ''' <summary>
    ''' Defaults to z-order 0, no properties, layer -1 and map mode 8.
    ''' </summary>
    Public Function Add_WMF(ByRef sWinMetaFiles() As String, ByVal xMin As Single, ByVal yMin As Single, _
                            ByVal xMax As Single, ByVal yMax As Single) As Integer

        Add_WMF = Add_WMF(sWinMetaFiles, xMin, yMin, xMax, yMax, 0, Nothing, -1S, 8)
    End Function

    ''' <summary>
    ''' Places one metafile, or an animation built from several, as a shape filling the rectangle
    ''' from (xMin, yMin) to (xMax, yMax). It returns 0 when the files fail LibFileIO.IsManyFiles or
    ''' when the temporary animation file cannot be made. Those exits happen before BeforeAdd, so
    ''' BeforeAdd and AfterAdd stay paired.
    ''' </summary>
    Public Function Add_WMF(ByRef sWinMetaFiles() As String, ByVal xMin As Single, ByVal yMin As Single, _
                            ByVal xMax As Single, ByVal yMax As Single, ByRef zOrder As Integer, ByRef vItemProperties As Object, _
                            ByRef iLayer As Short, ByRef nMapMode As Integer) As Integer

        Dim sTmpDir As String
        Dim fDeleteTemp As Boolean
        Dim sFileName As String

        Dim xV(), yV(), zV() As Single
        Dim mShape As CyrazoFill_t
        Dim sShapeData As String

        Dim xForm As Win.XFORM

        Dim iClr, iWidth, iStyle As Short
        Dim iDummy As Short

        Dim iType As CyrazoShapeType
        Dim vVariantP() As String = Nothing

        SetIndex()

        If fStart Then
            If Enabled Then
                If avIndex <> 0 Then

                    If Not LibFileIO.IsManyFiles(sWinMetaFiles) Then Exit Function

                    ' Indices 1 to 4 hold the rectangle corners and index 0 is not used. The z
                    ' values stay 0.
                    ReDim xV(4)
                    ReDim yV(4)
                    ReDim zV(4)

                    ' determine if vItemProperties contains text properties
                    If Not IsNothing(vItemProperties) Then
                        If VarType(vItemProperties) = (VariantType.Array + VariantType.String) Then
                            vVariantP = vItemProperties
                        End If
                    End If

                    ' With more than one file, the files are merged into a temporary .AAF under
                    ' the work directory's TMP folder. That file and folder are removed after the
                    ' shape has been added.
                    If LibGen.UboundStrX(sWinMetaFiles) > 1 Then

                        sTmpDir = oDimC.sWorkDir & "TMP\"
                        If LibFileIO.isDirectory(sTmpDir) = False Then
                            If LibFileIO.MakeDirectory(sTmpDir) = False Then GoTo myexit
                        End If


                        sFileName = sTmpDir & sCreateNameFromManyFiles(sWinMetaFiles) & ".AAF"

                        If CreateCyrazoAnimateFile(sWinMetaFiles, sFileName) = False Then
                            GoTo myexit
                        Else
                            fDeleteTemp = True
                        End If

                    Else

                        ' The file array is used from index 1, so a single metafile is at
                        ' sWinMetaFiles(1).
                        sFileName = sWinMetaFiles(1)

                    End If

                    ' This overload has no colour, width or style parameters, so -1 is used for
                    ' each before CheckColorEtc.
                    iClr = -1
                    iWidth = -1
                    iStyle = -1
                    CheckColorEtc(iClr, iWidth, iStyle, iDummy, iLayer, avIndex)

                    ' The bounds are ByVal here, so any change SwapSingle makes does not reach the
                    ' caller.
                    Call LibMath.SwapSingle(xMin, yMin, xMax, yMax)

                    ' eM11 = eM22 = 1 with all other entries 0 is the identity transform, so the
                    ' pattern data is built without scaling, rotation or offset.
                    With xForm
                        .eDx = 0
                        .eDy = 0
                        .eM11 = 1
                        .eM12 = 0
                        .eM21 = 0
                        .eM22 = 1
                    End With

                    ' The corners go top-left, top-right, bottom-right, bottom-left. For bounds
                    ' 0,0 to 10,5 that gives (0,5), (10,5), (10,0), (0,0).
                    xV(1) = xMin
                    yV(1) = yMax
                    xV(2) = xMax
                    yV(2) = yMax
                    xV(3) = xMax
                    yV(3) = yMin
                    xV(4) = xMin
                    yV(4) = yMin

                    sShapeData = SetShapePatternData(sFileName, xForm)

                    With mShape
                        .iType = CyrazoFillType.imgvWmf
                        .zOrder = zOrder
                        ' lHatchIndex carries the map mode for this fill type, which is 8 in the
                        ' short overload.
                        .lHatchIndex = nMapMode
                        .sPattern = sShapeData
                    End With

                    iType = CyrazoShapeType.avxShapeGpmTsr

                    BeforeAdd()

                    Add_WMF = AddThisShape(xV, yV, zV, mShape, vVariantP, iClr, iWidth, iStyle, iLayer, iType)

                    ' The temporary .AAF is deleted only after AddThisShape has returned.
                    If fDeleteTemp Then
                        LibFileIO.DeleteFile(sFileName)
                        LibFileIO.RemoveDirectory(sTmpDir)
                    End If

                    AfterAdd()
                End If
            End If
        End If
myexit:
    End Function

    ''' <summary>
    ''' Converts picture fills into files that oCyrazoC.Add_Shape can use, adds the shape, removes
    ''' its own temporary files and, by default, raises NewUserItems with the new item. It works on
    ''' the local copy mShape, so the adjusted sPattern is the one that goes to Add_Shape.
    ''' </summary>
    Private Function AddThisShape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, _
                                    ByRef mShape1 As CyrazoFill_t, ByRef sProperties() As String, _
                                    ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                    ByRef iLayer As Short, ByRef ShapeType As CyrazoShapeType, _
                                    Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        Dim FileArrayA() As String
        Dim i, iUbound As Integer
        Dim sFile, sTmpDir As String
        Dim fDeleteTemp As Boolean

        Dim sOutFile, sHatch, sFileHatch As String
        Dim iCount As Integer

        Dim mShape As CyrazoFill_t = mShape1

        Dim sFile1, sFile2 As String
        Dim lPattern As Integer


        ' this is needed in order to copy the original avmatchar every time from sxd

        If GetPatternOpacity(mShape.sPattern) <> 100 Then
            ' The cached zoom bitmap is dropped and locked for this control's screen so that it is
            ' rebuilt with the transparent fill taken into account.
            prgGlobals.oBmpScreen(avIndex).DeleteZoomBitmap()
            prgGlobals.oBmpScreen(avIndex).oZoomBitmap.LockBitmapDraw = True
            ' as long as there are transparent polys in the vp also text with IFILLTEXT = 1 should not be drawn to oBmpScreen
            prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasTransparentPolygons = True
        End If

        If mShape.iType = CyrazoFillType.imgvPNG Or mShape.iType = CyrazoFillType.imgvJPG Then

            sTmpDir = oDimC.sWorkDir & "TMP\"

            If LibFileIO.isDirectory(sTmpDir) = False Then
                If LibFileIO.MakeDirectory(sTmpDir) = False Then GoTo myexit
            End If


            ' For PNG and JPG fills, sPattern holds a comma-separated list of image files. An
            ' empty list jumps to myexit, which returns 0 with no shape added and no event raised.
            sHatch = ","

            sFileHatch = mShape.sPattern

            If Len(sFileHatch) = 0 Then GoTo myexit

            iCount = LibGen.GetToken(sFileHatch, FileArrayA, sHatch)


            If iCount > 1 Then
                ' should seperate files and create AAF
                For i = 1 To iCount
                    ' Trailing spaces are trimmed from each name before the existence check in
                    ' IsManyFiles. A missing file makes the method return 0.
                    FileArrayA(i) = RTrim(FileArrayA(i))
                Next i

                If LibFileIO.IsManyFiles(FileArrayA) Then
                    fDeleteTemp = True
                Else
                    GoTo myexit
                End If


                If mShape.iType = CyrazoFillType.imgvPNG Then

                    iUbound = LibGen.UboundStrX(FileArrayA)

                    Dim sTempArray1(iUbound) As String

                    For i = 1 To iUbound

                        ' Each PNG is converted into a temporary file named "~", then its trimmed
                        ' name with dots changed to underscores, then ".TMP". If the trimmed name
                        ' is "a.png", the file is TMP\~a_png.TMP.
                        sFile1 = LibFileIO.sTrimFileName(FileArrayA(i))
                        Call LibGen.AllagiCha(sFile1, ".", "_")
                        sTempArray1(i) = sTmpDir & "~" & sFile1 & ".TMP"

                        If IncludePictureFile(FileArrayA(i), sTempArray1(i), lPattern) = False Then GoTo myexit

                    Next i

                    sOutFile = sTmpDir & sCreateNameFromManyFiles(FileArrayA) & ".AAF"

                    ' The animation is built from the converted temporaries, which are deleted
                    ' once the .AAF exists. The shape then refers to the .AAF instead of the PNGs.
                    If CreateCyrazoAnimateFile(sTempArray1, sOutFile) = False Then GoTo myexit

                    For i = 1 To iUbound
                        LibFileIO.DeleteFile(sTempArray1(i))
                    Next i

                    mShape.sPattern = sOutFile

                ElseIf mShape.iType = CyrazoFillType.imgvJPG Then

                    ' JPG files go into the animation file unconverted.
                    sOutFile = sTmpDir & sCreateNameFromManyFiles(FileArrayA) & ".AAF"

                    If CreateCyrazoAnimateFile(FileArrayA, sOutFile) = False Then GoTo myexit

                    mShape.sPattern = sOutFile

                End If


            Else
                If mShape.iType = CyrazoFillType.imgvPNG Then
                    ' A single PNG is converted with pattern value 8 into one temporary file, and
                    ' the shape points at that file. A single JPG keeps its original path.
                    lPattern = 8
                    sFile = mShape.sPattern

                    sFile2 = LibFileIO.sTrimFileName(sFile)
                    Call LibGen.AllagiCha(sFile2, ".", "_")
                    sFile1 = sTmpDir & "~" & sFile2 & ".TMP"

                    If IncludePictureFile(sFile, sFile1, lPattern) = False Then GoTo myexit

                    mShape.sPattern = sFile1

                End If
            End If

        End If

        ' For shpvWmf fills, one extra vertex is appended to copies of the vertex arrays. Its x
        ' and y come from the first eight characters of sPattern, read as two Singles with cvs,
        ' and its z stays 0. The caller's arrays are left unchanged.
        If mShape.iType = CyrazoFillType.shpvWmf Then

            Dim sglXV(), sglYV(), sglZV() As Single
            Dim sData As String
            Dim iLast As Integer


            sglXV = VB6.CopyArray(xV)
            sglYV = VB6.CopyArray(yV)
            sglZV = VB6.CopyArray(zV)


            sData = mShape.sPattern
            iLast = LibGen.UboundSngX(sglXV) + 1



            ReDim Preserve sglXV(iLast)
            ReDim Preserve sglYV(iLast)
            ReDim Preserve sglZV(iLast)

            sglXV(iLast) = LibMath.cvs(Mid(sData, 1, 4))
            sglYV(iLast) = LibMath.cvs(Mid(sData, 5, 4))

            AddThisShape = oCyrazoC.Add_Shape(sglXV, sglYV, sglZV, mShape, sProperties, iClr, iWidth, iStyle, iLayer, ShapeType)

        Else

            AddThisShape = oCyrazoC.Add_Shape(xV, yV, zV, mShape, sProperties, iClr, iWidth, iStyle, iLayer, ShapeType)

        End If


        ' Cleanup follows the branches above. A single PNG leaves one temporary file, several PNGs
        ' or JPGs leave an .AAF, and a single JPG leaves nothing to delete.
        If mShape.iType = CyrazoFillType.imgvPNG Then
            If fDeleteTemp = False Then
                LibFileIO.DeleteFile(sFile1)
            Else
                LibFileIO.DeleteFile(sOutFile)
            End If
            LibFileIO.RemoveDirectory(sTmpDir)

        ElseIf mShape.iType = CyrazoFillType.imgvJPG Then
            If fDeleteTemp Then
                LibFileIO.DeleteFile(sOutFile)
                LibFileIO.RemoveDirectory(sTmpDir)
            End If

        End If

        ' The event array uses index 1, matching the 1-based arrays used elsewhere here. The event
        ' is raised with whatever Add_Shape returned, even 0.
        If fireNewItemsEvent Then
            Dim newItems(1) As Integer
            newItems(1) = AddThisShape
            Dim eventItem As New NewUserItemsEventArgs(newItems)
            RaiseEvent NewUserItems(Me, eventItem)
        End If

myexit:

    End Function

    ''' <summary>
    ''' Forwards to the full Add_Picture with the same defaults as Add_WMF: z-order 0, no
    ''' properties, layer -1 and map mode 8.
    ''' </summary>
    Public Function Add_Picture(ByRef sPictureFiles() As String, ByVal xMin As Single, ByVal yMin As Single, _
                                ByVal xMax As Single, ByVal yMax As Single) As Integer

        Add_Picture = Add_Picture(sPictureFiles, xMin, yMin, xMax, yMax, 0, Nothing, -1S, 8)
    End Function
End Class

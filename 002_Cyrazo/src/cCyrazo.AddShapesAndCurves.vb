' Adds drawing items to the control: polylines, arcs, regular polygons, rectangles, text,
' documents, five kinds of fitted curves, and a full set of automatic dimensions. Every method
' follows the same order. It calls SetIndex, then exits with a zero result if the control is not
' started, not enabled or has no index. It keeps the item properties only if they are a string
' array, passes the colour, width, style and layer through CheckColorEtc, and builds any vertices
' it needs with oMathC or prgSxd4. Finally it inserts the item between BeforeAdd and AfterAdd,
' through AddThisShape or oCyrazoC. Each short overload fills the optional arguments with Nothing
' and -1 and calls its full overload.
Option Strict Off
Option Explicit On
Imports Cyrazo.avMath
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns the handle from AddThisShape, or 0 when a guard or the vertex fitting stops it,
    ''' because an Integer function that exits early returns its default.
    ''' </summary>
    Public Function Add_ShapePolyLine(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef Fill_zOrder As Integer, ByRef PolylineType As CyrazoPolylineType) As Integer

        ' CheckColorEtc fills this value, but nothing in this method reads it afterwards.
        Dim singleErr As Short

        Dim myCyrazoFill As CyrazoFill_t
        Dim vItemProp() As String

        ' avIndex is tested only after SetIndex has run, so the guard checks the value for the
        ' current call.
        Call SetIndex()
        ' Every exit here comes before BeforeAdd, so no BeforeAdd call is left without its
        ' AfterAdd.
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        ' Only a string array passes the VarType test, which is the Array flag combined with
        ' String. Any other value, such as an Object array or a single string, is dropped without
        ' an error, and vItemProp stays Nothing.
        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        ' Only zOrder and lFlags are set, so the other fill fields keep their default values.
        myCyrazoFill.zOrder = Fill_zOrder
        ' The flags are cleared first, so after the next line they are exactly 2048 and not OR'd
        ' onto an earlier value.
        myCyrazoFill.lFlags = 0
        myCyrazoFill.lFlags = myCyrazoFill.lFlags Or 2048

        ' All of these arguments are ByRef, so CheckColorEtc can change the caller's own variables
        ' as well as the values used below.
        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Dim xVf() As Single
        Dim yVf() As Single
        Dim zVf() As Single

        If PolylineType <> CyrazoPolylineType.Straight Then
            ' Curved types are fitted by CulbeVertices, which fills the three output arrays and is
            ' not given zV. A False result returns 0 before anything is added.
            If prgSxd4.CulbeVertices(PolylineType, xV, yV, xVf, yVf, zVf, Me.avIndex) = False Then Exit Function

        Else

            ' "straight"
            xVf = VB6.CopyArray((xV))
            ' VB6.CopyArray gives AddThisShape its own arrays, so the caller's xV, yV and zV are
            ' not the ones that get stored.
            yVf = VB6.CopyArray((yV))
            zVf = VB6.CopyArray((zV))

        End If

        Dim avaxbox As CyrazoShapeType

        avaxbox = CyrazoShapeType.Polyline_s
        Call BeforeAdd()
        ' The fitted or copied arrays are the ones stored, and the shape type sent with them is
        ' Polyline_s.
        Add_ShapePolyLine = AddThisShape(xVf, yVf, zVf, myCyrazoFill, vItemProp, iClr, iWidth, iStyle, iLayer, avaxbox, True)
        Call AfterAdd()

    End Function
    ''' <summary>
    ''' Hands everything to oCyrazoC.Add_ShapeText, but in a different argument order: sHeight comes
    ''' before vItemProperties, and sAngle before iFontNumber. Keep this order in mind when changing
    ''' either signature. The result is that call's handle, or 0 from an early exit.
    ''' </summary>
    Public Function Add_ShapeText(ByRef sText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef vItemProperties As Object, ByRef sHeight As Single, ByRef iFontNumber As Short, ByRef sAngle As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, Optional ByVal zOrder As Integer = 0, Optional ByVal fBorder As Boolean = False) As Integer

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        Dim singleErr As Short
        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()

        ' The text, its font flags and the z-order go straight to oCyrazoC. This path has no
        ' item-property type check.
        Add_ShapeText = Me.oCyrazoC.Add_ShapeText(sText, x, y, z, sHeight, vItemProperties, sAngle, iFontNumber _
                                        , iClr, iWidth, iStyle, iLayer _
                                        , fBold, fItalic, fUnderline, fStrikeOut, lCharSet, zOrder, fBorder)
        ' AfterAdd runs right after the insert, with no exit path between it and BeforeAdd.
        Call AfterAdd()

    End Function
    ''' <summary>
    ''' Adds large text ready to PDS Document to drawing
    ''' </summary>
    ''' <param name="sDocumentText">the DOCUMENT TO USE</param>
    ''' <param name="x">x coordinates</param>
    ''' <param name="y">y coordinates</param>
    ''' <param name="z">z coordinates</param>
    ''' <param name="DocumentWidth">Document Width</param>
    ''' <param name="DocumentTextHeight">Textheight of text in inches</param>
    ''' <param name="Angle">angle</param>
    ''' <param name="vItemProperties">Userobject</param>
    ''' <param name="iFontNumber">FontNummer</param>
    ''' <param name="iClr">CyrazoColor</param>
    ''' <param name="iWidth">CyrazoWidth</param>
    ''' <param name="iStyle">linestyle (not used)</param>
    ''' <param name="iLayer">Layer</param>
    ''' <param name="zOrder">Z-Order</param>
    Public Function Add_ShapeDocument(ByVal sDocumentText As String, ByVal x As Single, ByVal y As Single, ByVal z As Single _
                                   , ByVal DocumentWidth As Single, ByVal DocumentTextHeight As Single _
                                   , ByVal Angle As Single _
                                   , ByVal vItemProperties As Object _
                                   , ByVal iFontNumber As Short _
                                   , ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short _
                                   , Optional ByVal zOrder As Integer = 0 _
                                   , Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        ' Stays 0 unless the insert runs; the early exits below also return 0.
        Dim retHandle As Integer = 0

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function
        ' This method does not call CheckColorEtc. Its parameters are ByVal, so the colour, width,
        ' style and layer reach oCyrazoC as given, and nothing is written back to the caller.
        Call BeforeAdd()
        retHandle = Me.oCyrazoC.Add_ShapeDocument(sDocumentText, x, y, z, DocumentWidth, DocumentTextHeight, Angle _
                                               , vItemProperties, iFontNumber, iClr, iWidth, iStyle, iLayer, zOrder)

        ' Declaring the array with bound 1 gives two slots. Slot 0 stays 0 and the new handle goes
        ' in slot 1, the 1-based layout that the event arguments receive.
        Dim iNewShapes(1) As Integer
        iNewShapes(1) = retHandle
        ' The NewUserItems event is raised before AfterAdd. When fireNewItemsEvent is False, no
        ' event is raised for this document.
        If fireNewItemsEvent = True Then
            Dim e As New NewUserItemsEventArgs(iNewShapes)
            RaiseEvent NewUserItems(Me, e)
        End If
        Call AfterAdd()
        Return retHandle
    End Function

    ''' <summary>
    ''' The Nothing values become zero or empty fill fields. The -1 for nVert asks for an automatic
    ''' vertex count, and the other -1 values go to CheckColorEtc as the colour, width, style and
    ''' layer.
    ''' </summary>
    Public Function Add_ShapeArc(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xc As Single, ByRef yc As Single) As Integer

        Return Add_ShapeArc(x1, y1, x2, y2, xc, yc, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, -1, -1, -1, -1, -1)

    End Function
    Public Function Add_ShapeArc(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xc As Single, ByRef yc As Single, _
                            ByRef vItemProperties As Object, _
                            ByRef Fill_iType As Byte, _
                            ByRef Fill_lHatchIndex As Integer, _
                            ByRef Fill_iInForeColor As Short, _
                            ByRef Fill_iInBackColor As Short, _
                            ByRef Fill_sPattern As String, _
                            ByRef Fill_zOrder As Integer, _
                            ByRef Fill_lFlags As Integer, _
                            ByRef nVert As Integer, _
                            ByRef iClr As Short, _
                            ByRef iWidth As Short, _
                            ByRef iStyle As Short, _
                            ByRef iLayer As Short) As Integer

        ' In VB.NET the As Single clause applies to all three names, so each one is a Single
        ' array.
        Dim xV(), yV(), zV() As Single
        Dim dR As Single

        Dim myCyrazoFill As CyrazoFill_t
        Dim vItemProp() As String

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        myCyrazoFill.iType = Fill_iType
        myCyrazoFill.lHatchIndex = Fill_lHatchIndex
        myCyrazoFill.iInForeColor = Fill_iInForeColor
        myCyrazoFill.iInBackColor = Fill_iInBackColor
        myCyrazoFill.sPattern = Fill_sPattern
        myCyrazoFill.zOrder = Fill_zOrder
        myCyrazoFill.lFlags = Fill_lFlags

        Dim singleErr As Short

        ' The fill is copied field by field from the arguments, with no check on its values.
        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        ' Compute radius of arc

        oMathC.Distance(x1, y1, xc, yc, dR)

        ' A zero radius returns 0 and adds nothing.
        If dR = 0 Then Exit Function
        ' if optional number of vertices are required
        If nVert = -1 Or nVert = 0 Then
            ' CircleSectors is the final count only when ArcSegmentsLength is 0. Otherwise the
            ' block below replaces it with a count based on length.
            nVert = oPropC.CircleSectors
            Dim arcInclination1, arcInclination2, angularLength, arcLength As Single
            If oPropC.ArcSegmentsLength <> 0 Then
                ' Both inclinations are measured from the centre, and the 360 arithmetic below
                ' treats them as degrees.
                Call oMathC.LineInclination(x1, y1, xc, yc, arcInclination1)
                Call oMathC.LineInclination(x2, y2, xc, yc, arcInclination2)

                ' Wraps the end angle so the sweep is counted forward from the start. Example: a
                ' start of 350 and an end of 10 becomes 350 to 370, a sweep of 20 degrees. Equal
                ' inclinations give a sweep of 0, not a full circle.
                If arcInclination2 < arcInclination1 Then
                    arcInclination2 = 360.0! + arcInclination2
                End If
                angularLength = arcInclination2 - arcInclination1
                If angularLength > 360.0! Then
                    angularLength = angularLength - 360.0!
                End If
                ' Arc length is 2π·r·sweep/360. Example: r = 10 and a sweep of 20 give about 3.49.
                ' With an ArcSegmentsLength of 0.5, Int(6.98) makes the count 6.
                arcLength = 6.28318531 * dR * (angularLength / 360.0!)
                nVert = Int(arcLength / oPropC.ArcSegmentsLength)

                ' The minimum is applied first and the maximum second. If MinCircleSectors is
                ' larger than MaxCircleSectors, the maximum wins, and a zero sweep always rises to
                ' at least the minimum.
                If nVert < oPropC.MinCircleSectors Then
                    nVert = oPropC.MinCircleSectors
                End If
                If nVert > oPropC.MaxCircleSectors Then
                    nVert = oPropC.MaxCircleSectors
                End If
            End If
        End If

        ' GetArcVertices fills xV, yV and zV from the two end points, the centre and the count. A
        ' False result returns 0 before BeforeAdd.
        If oMathC.GetArcVertices(x1, y1, x2, y2, xc, yc, nVert, xV, yV, zV, True) = False Then Exit Function

        Dim avaxbox As CyrazoShapeType

        avaxbox = CyrazoShapeType.Arc_s

        Call BeforeAdd()
        Add_ShapeArc = AddThisShape(xV, yV, zV, myCyrazoFill, vItemProp, iClr, iWidth, iStyle, iLayer, avaxbox, True)

        Call AfterAdd()

    End Function
    Public Function Add_ShapeRegularPolygon(ByRef xc As Single, ByRef yc As Single, ByRef R As Single, ByRef nVert As Integer) As Integer

        ' Same defaults as the arc overload. The vertex count has no automatic value here and must
        ' be given.
        Return Add_ShapeRegularPolygon(xc, yc, R, nVert, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, -1, -1, -1, -1)

    End Function
    Public Function Add_ShapeRegularPolygon(ByRef xc As Single, ByRef yc As Single, ByRef R As Single, ByRef nVert As Integer, _
                                                ByRef vItemProperties As Object, _
                                                ByRef Fill_iType As Byte, _
                                                ByRef Fill_lHatchIndex As Integer, _
                                                ByRef Fill_iInForeColor As Short, _
                                                ByRef Fill_iInBackColor As Short, _
                                                ByRef Fill_sPattern As String, _
                                                ByRef Fill_zOrder As Integer, _
                                                ByRef Fill_lFlags As Integer, _
                                                ByRef iClr As Short, _
                                                ByRef iWidth As Short, _
                                                ByRef iStyle As Short, _
                                                ByRef iLayer As Short) As Integer

        Dim xV(), yV(), zV() As Single

        Dim myCyrazoFill As CyrazoFill_t
        Dim vItemProp() As String
        Dim singleErr As Short
        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function
        ' A shape needs at least three vertices. Two or fewer return 0 before the fill or colour
        ' is touched.
        If nVert <= 2 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        myCyrazoFill.iType = Fill_iType
        myCyrazoFill.lHatchIndex = Fill_lHatchIndex
        myCyrazoFill.iInForeColor = Fill_iInForeColor
        myCyrazoFill.iInBackColor = Fill_iInBackColor
        myCyrazoFill.sPattern = Fill_sPattern
        myCyrazoFill.zOrder = Fill_zOrder
        myCyrazoFill.lFlags = Fill_lFlags

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        ' The polygon's vertices come from the centre, the radius R and nVert. A False result
        ' returns 0 and nothing is added.
        If oMathC.GetRegularPolygonVertices(xc, yc, R, nVert, xV, yV, zV) = False Then Exit Function

        Dim avaxbox As CyrazoShapeType

        avaxbox = CyrazoShapeType.RegularPolygon_s

        Call BeforeAdd()
        Add_ShapeRegularPolygon = AddThisShape(xV, yV, zV, myCyrazoFill, vItemProp, iClr, iWidth, iStyle, iLayer, avaxbox, True)
        Call AfterAdd()

    End Function
    Public Function Add_ShapeRectangle(ByRef x0 As Single, ByRef y0 As Single, ByRef nWidth As Single, ByRef nHeight As Single) As Integer

        ' Passes Nothing for the fill fields and -1 for the colour, width, style and layer, like
        ' the other short overloads.
        Return Add_ShapeRectangle(x0, y0, nWidth, nHeight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, -1, -1, -1, -1)

    End Function
    Public Function Add_ShapeRectangle(ByRef x0 As Single, ByRef y0 As Single, ByRef nWidth As Single, ByRef nHeight As Single, _
                                                ByRef vItemProperties As Object, _
                                                ByRef Fill_iType As Byte, _
                                                ByRef Fill_lHatchIndex As Integer, _
                                                ByRef Fill_iInForeColor As Short, _
                                                ByRef Fill_iInBackColor As Short, _
                                                ByRef Fill_sPattern As String, _
                                                ByRef Fill_zOrder As Integer, _
                                                ByRef Fill_lFlags As Integer, _
                                                ByRef iClr As Short, _
                                                ByRef iWidth As Short, _
                                                ByRef iStyle As Short, _
                                                ByRef iLayer As Short) As Integer

        Dim xV(), yV(), zV() As Single

        Dim myCyrazoFill As CyrazoFill_t
        Dim vItemProp() As String
        Dim singleErr As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        myCyrazoFill.iType = Fill_iType
        myCyrazoFill.lHatchIndex = Fill_lHatchIndex
        myCyrazoFill.iInForeColor = Fill_iInForeColor
        myCyrazoFill.iInBackColor = Fill_iInBackColor
        myCyrazoFill.sPattern = Fill_sPattern
        myCyrazoFill.zOrder = Fill_zOrder
        myCyrazoFill.lFlags = Fill_lFlags

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        ' The box corners come from (x0, y0) and the two sizes. A False result returns 0 before
        ' BeforeAdd.
        If oMathC.GetBoxVertices(x0, y0, nWidth, nHeight, xV, yV, zV) = False Then Exit Function

        ' Named iType here, but it plays the same role as avaxbox in the other shape methods.
        Dim iType As CyrazoShapeType

        iType = CyrazoShapeType.Rectangle_s

        Call BeforeAdd()
        Add_ShapeRectangle = AddThisShape(xV, yV, zV, myCyrazoFill, vItemProp, iClr, iWidth, iStyle, iLayer, iType, True)
        Call AfterAdd()

    End Function


    Public Function Add_PolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        ' The short overload for plain polylines. Unlike Add_ShapePolyLine, it has no fill and no
        ' curve type.
        Return Add_PolyLine(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    Public Function Add_PolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByRef iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim singleErr As Short
        Dim vItemProp() As String

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        ' The same guards as the shape methods, and each early exit returns 0.
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        ' All the checks and adjustments are done before BeforeAdd, so the call to oCyrazoC is the
        ' only step inside the bracket.
        Call BeforeAdd()
        ' Unlike the shape methods, the points go to oCyrazoC unchanged, with no fill and no
        ' copy.
        Add_PolyLine = oCyrazoC.Add_PolyLine(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp)
        Call AfterAdd()

    End Function

    Public Function Add_CSpline1(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        ' The five curve methods below share one shape: each calls oCyrazoC.Add_Curve with the raw
        ' arrays and differs only in the type code it passes.
        Return Add_CSpline1(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    Public Function Add_CSpline1(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByRef iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim vItemProp() As String
        ' This Dim makes both names Short, because the As clause covers both.
        Dim singleErr, iType As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()
        ' The type code 506 is the only thing that sets this curve apart from the other four
        ' Add_Curve callers.
        iType = 506
        Add_CSpline1 = Me.oCyrazoC.Add_Curve(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp, iType)
        Call AfterAdd()

    End Function
    Public Function Add_CSpline2(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        Return Add_CSpline2(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    Public Function Add_CSpline2(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByRef iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim vItemProp() As String
        Dim singleErr, iType As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()
        ' The type code here is 507. Every other step is the same as in Add_CSpline1.
        iType = 507
        Add_CSpline2 = oCyrazoC.Add_Curve(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp, iType)
        Call AfterAdd()

    End Function
    Public Function Add_OBSpline(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        Return Add_OBSpline(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    ''' <summary>
    ''' iClr is ByVal here, unlike in the sibling methods. Any change CheckColorEtc makes to the
    ''' colour stays inside this call and does not reach the caller.
    ''' </summary>
    Public Function Add_OBSpline(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByVal iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim vItemProp() As String
        Dim singleErr, iType As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()
        ' The type code here is 508.
        iType = 508
        Add_OBSpline = oCyrazoC.Add_Curve(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp, iType)
        Call AfterAdd()

    End Function
    Public Function Add_Bezier(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        Return Add_Bezier(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    Public Function Add_Bezier(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByRef iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim vItemProp() As String
        Dim singleErr, iType As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()
        ' The type code here is 509.
        iType = 509
        Add_Bezier = oCyrazoC.Add_Curve(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp, iType)
        Call AfterAdd()

    End Function
    Public Function Add_CBSpline(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) As Integer
        Return Add_CBSpline(x1, y1, z1, Nothing, -1, -1, -1, -1)
    End Function
    Public Function Add_CBSpline(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                        ByRef vItemProperties As Object, _
                                        ByRef iClr As Short, _
                                        ByRef iWidth As Short, _
                                        ByRef iStyle As Short, _
                                        ByRef iLayer As Short) As Integer

        Dim vItemProp() As String
        Dim singleErr, iType As Short

        Call SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If Me.avIndex = 0 Then Exit Function

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        Call BeforeAdd()
        ' The type code here is 510.
        iType = 510
        Add_CBSpline = Me.oCyrazoC.Add_Curve(x1, y1, z1, iClr, iWidth, iStyle, iLayer, vItemProp, iType)
        Call AfterAdd()

    End Function
    Public Function Add_AllDimensions(ByRef OffsetD As Single, ByRef sSmallestDim As Single) As Boolean
        ' Passes Nothing for the properties and for the handle output, and -1 for the colour,
        ' width, style and layer.
        Return Add_AllDimensions(OffsetD, sSmallestDim, Nothing, Nothing, -1, -1, -1, -1)
    End Function

    ''' <summary>
    ''' Adds a chain of horizontal dimensions below the drawing and a chain of vertical ones to its
    ''' right. Both are built from every node coordinate, with values closer than sSmallestDim
    ''' merged first. It returns True and fills vRetHandles only when the handle counter grew during
    ''' the call.
    ''' </summary>
    Public Function Add_AllDimensions(ByRef OffsetD As Single, ByRef sSmallestDim As Single, _
                                            ByRef vItemProperties As Object, _
                                            ByRef vRetHandles As Object, _
                                            ByRef iClr As Short, _
                                            ByRef iWidth As Short, _
                                            ByRef iStyle As Short, _
                                            ByRef iLayer As Short) As Boolean

        Dim singleXv(), singleYv() As Single
        Dim vItemProp() As String
        Dim iCount, iCount2, iCount3, ub As Integer
        Dim singleX, singleH As Single
        Dim lHandle2, nHandle, lHandles() As Integer

        Dim singleErr As Short
        Dim singleMinx, singleMiny, singleMaxx, singleMaxy, singleDistance, singleDist As Single

        Call SetIndex()
        If fStart = False Then Exit Function
        ' Unlike the other add methods, this one does not test avIndex.
        If Enabled = False Then Exit Function

        ' The flag is raised before any Add_Dim call, and this method leaves it raised when it
        ' returns.
        Me.fPauseNewUserItemsEvent = True

        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = (VariantType.Array Or VariantType.String) Then
                vItemProp = vItemProperties
            End If
        End If

        Call BeforeAdd()

        ' OffsetD is ByRef, so a zero or negative offset is changed to 1 in the caller's variable
        ' too.
        If OffsetD <= 0 Then OffsetD = 1

        Call CheckColorEtc(iClr, iWidth, iStyle, singleErr, iLayer, Me.avIndex)

        ' Save the current number of elements
        ' so will be able to know what new items were added

        nHandle = Me.oHandleC.Handle
        ' The bounds are recalculated just before they are read, so the four extreme values match
        ' the drawing as it is now. singleDist is reused later as the gap between coordinates.
        Call oModSxdC.CalcBoundsDrawing()
        Call oModSxdC.GetBoundsDrawing(singleMinx, singleMiny, singleMaxx, singleMaxy, singleDistance, singleDist)

        If OffsetD <= 0 Then OffsetD = 1
        ' Horizontal dimensions are measured along the lowest y, and vertical ones along the
        ' largest x.
        singleH = singleMiny
        singleX = singleMaxx

        ' If GetAllNodes returns False, no dimension is added. The handle counter then does not
        ' grow, and the method returns False.
        If oModSxdC.GetAllNodes(singleXv, singleYv) = True Then

            ' Let's do the X dims first
            ' X dims below MINY
            singleXv = VB6.CopyArray(singleXv)
' Merge pass. The array is scanned from index 1 for a neighbouring pair whose gap is below
' sSmallestDim, or for which Fnzero of gap minus sSmallestDim returns 1. A negative gap also
' counts as below the threshold.
Start1:
            ub = UBound(singleXv)

            If sSmallestDim <> 0 Then
                If ub > 1 Then
                    For iCount = 1 To ub - 1
                        singleDist = singleXv(iCount + 1) - singleXv(iCount)
                        If singleDist < sSmallestDim Or Fnzero(singleDist - sSmallestDim) = 1 Then

                            ' The swaps move element iCount+1 to the end one step at a time, and
                            ' the ReDim then drops it. Example: with values 0, 0.2, 5, 10 and a
                            ' threshold of 1, the 0.2 is moved behind the 10 and removed, leaving
                            ' 0, 5, 10.
                            For iCount2 = iCount + 1 To ub - 1

                                Dim [aS] = singleXv(iCount2)
                                Dim bs = singleXv(iCount2 + 1)
                                Swap([aS], bs)

                                singleXv(iCount2) = [aS]
                                singleXv(iCount2 + 1) = bs
                            Next iCount2

                            ReDim Preserve singleXv(ub - 1)
                            ' Each removal restarts the scan from the first pair, so the loop ends
                            ' only after a full pass finds no close pair. An sSmallestDim of 0
                            ' skips the merging completely.
                            GoTo Start1

                        End If
                    Next iCount

                End If
                ub = UBound(singleXv)
            End If

            ' iCount3 counts how many Add_Dim calls in the chain return True. Failed calls are
            ' skipped and not counted.
            iCount3 = 0
            If ub > 1 Then

                For iCount = 1 To ub - 1
                    ' Each pair of neighbouring x values gets one dimension at height singleH,
                    ' placed with OffsetD and the level singleMiny - 2·OffsetD.
                    If Me.oCyrazoC.Add_Dim(singleXv(iCount), singleH, singleXv(iCount + 1), singleH _
                                                         , OffsetD, singleMaxy - singleMiny / 2, singleMiny - 2 * OffsetD _
                                                         , vItemProp, lHandles, iClr, iWidth, iStyle, iLayer) = True Then
                        iCount3 = iCount3 + 1
                    End If
                Next iCount

                ' An overall dimension from the first value to the last is added unless exactly
                ' one chain dimension succeeded, and this includes the case where none did. It
                ' uses twice the offset and the level singleMiny - 4·OffsetD, further out than the
                ' chain.
                If iCount3 <> 1 Then
                    Me.oCyrazoC.Add_Dim(singleXv(1), singleH, singleXv(ub) _
                                                    , singleH, 2 * OffsetD, singleMaxy - singleMiny / 2, singleMiny - 4 * OffsetD _
                                                    , vItemProp, lHandles, iClr, iWidth, iStyle, iLayer)
                End If
            End If

            ' Now the Y dims to the right of MAXX
            singleXv = VB6.CopyArray(singleYv)
' The same merge pass as above, now run on a copy of the y values held in singleXv.
Start2:
            ub = UBound(singleXv)

            If sSmallestDim <> 0 Then
                If ub > 1 Then
                    For iCount = 1 To ub - 1
                        singleDist = singleXv(iCount + 1) - singleXv(iCount)
                        If singleDist < sSmallestDim Or Fnzero(singleDist - sSmallestDim) = 1 Then

                            For iCount2 = iCount + 1 To ub - 1

                                Dim [aS] = singleXv(iCount2)
                                Dim bs = singleXv(iCount2 + 1)
                                Swap([aS], bs)
                                singleXv(iCount2) = [aS]
                                singleXv(iCount2 + 1) = bs

                            Next iCount2

                            ReDim Preserve singleXv(ub - 1)
                            GoTo Start2

                        End If
                    Next iCount

                End If

                ' Refreshes the upper bound after merging, so the chain loop below uses the
                ' shortened array.
                ub = UBound(singleXv)
            End If

            iCount3 = 0
            If ub > 1 Then

                For iCount = 1 To ub - 1
                    ' Vertical dimensions all lie on the line x = singleX, the largest x, with one
                    ' for each pair of neighbouring y values.
                    If Me.oCyrazoC.Add_Dim(singleX, singleXv(iCount) _
                                                         , singleX, singleXv(iCount + 1) _
                                                         , OffsetD, singleMaxy + 2 * OffsetD, (singleMaxx - singleMiny) / 2 _
                                                         , vItemProp, lHandles, iClr, iWidth, iStyle, iLayer) = True Then
                        iCount3 = iCount3 + 1
                    End If
                Next iCount

                ' Follows the same rule as the horizontal overall dimension: it is added unless
                ' exactly one vertical dimension succeeded. It uses twice the offset and a level
                ' four offsets beyond singleMaxy.
                If iCount3 <> 1 Then
                    Me.oCyrazoC.Add_Dim(singleX, singleXv(1) _
                                                         , singleX, singleXv(ub) _
                                                         , OffsetD * 2, singleMaxy + 4 * OffsetD, (singleMaxx - singleMiny) / 2 _
                                                         , vItemProp, lHandles, iClr, iWidth, iStyle, iLayer)
                End If
            End If
        End If

        ' The handle counter after the work is compared with the one saved before it. The
        ' difference is taken as the number of items added during this call.
        lHandle2 = Me.oHandleC.Handle

        If lHandle2 > nHandle Then
            ' This replaces whatever lHandles held after the Add_Dim calls with a 1-based array of
            ' the new handles.
            ReDim lHandles(lHandle2 - nHandle)
            iCount3 = 0
            ' Fills the array from the top down so the handles come out in ascending order.
            ' Example: counters of 100 and 103 give lHandles(1..3) = 101, 102, 103.
            For iCount = lHandle2 - nHandle To 1 Step -1
                iCount3 = iCount3 + 1
                lHandles(iCount) = lHandle2 - iCount3 + 1
            Next iCount
            Add_AllDimensions = True

            ' The caller receives a copy of the handle array. When nothing was added, vRetHandles
            ' is left unchanged and the result stays False.
            vRetHandles = VB6.CopyArray(lHandles)

            ' The text is redrawn only when at least one new handle was created.
            Call oModSxdC.RedrawNewText()

        End If

        ' AfterAdd runs whether or not anything was added, which closes the BeforeAdd call made
        ' above.
        Call AfterAdd()
    End Function

End Class

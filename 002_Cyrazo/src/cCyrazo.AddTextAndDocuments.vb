' Adds arcs, circles, ellipses, single-line and multi-line text, text files and SVG files to the
' drawing, and reads or changes the width and font size of document items. Each add routine has
' the same steps: SetIndex selects this control's state, guards on fStart, Enabled and avIndex
' return 0 or False, CheckColorEtc settles colour, width, style and layer, and the item is then
' built by oCyrazoC between BeforeAdd and AfterAdd. The short overloads fill in defaults and call
' the full overloads. Document changes read the item with GetProperties, edit one value and write
' it back before a Redraw_c command. The file also holds the control's teardown and the horizontal
' scroll handler, which maps the scroll position onto the zoom window.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO

Imports Cyrazo.avMath
Imports Cyrazo.avGraph
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Passes Nothing for the item properties and -1 for colour, width, style and layer, leaving
    ''' what -1 means to CheckColorEtc.
    ''' </summary>
    Public Function Add_Arc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single) As Integer
        Dim vItemProperties As Object = Nothing
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Add_Arc = Add_Arc(x1, y1, z1, x2, y2, z2, xc, yc, zc, vItemProperties, iClr, iWidth, iStyle, iLayer)
    End Function
    ''' <summary>
    ''' Returns the handle from oCyrazoC.Add_Arc, or 0 when a guard exits first, because the
    ''' function result is never set on those paths.
    ''' </summary>
    Public Function Add_Arc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        ' Adds an Arc to Cyrazo, returns 0 if unsuccessful
        Dim itemtype As Short
        Dim avIsNotDimension As Integer
        Dim dimSettings(,) As Single
        Dim vDimProperties() As String
        Dim iPlotStyle As Short

        ' SetIndex has to run first, because avIndex and the other guard values belong to the
        ' instance it selects; avIndex 0 means no instance, so nothing is added.
        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        ' Only a String() is accepted as per-item properties, checked as VarType String plus the
        ' Array flag; anything else leaves vDimProperties as Nothing.
        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        ' The values are passed ByRef, so CheckColorEtc can rewrite the caller's colour, width,
        ' style and layer before they reach the item.
        Call CheckColorEtc(iClr, iWidth, iStyle, iPlotStyle, iLayer, avIndex)

        BeforeAdd()

        ' Arc and curve arc go through the same oCyrazoC.Add_Arc. Only itemtype tells them
        ' apart: 0 for an arc, 2 for a curve arc.
        itemtype = 0
        ' avIsNotDimension and dimSettings are passed as they were declared, with no value
        ' assigned here.
        Add_Arc = oCyrazoC.Add_Arc(x1, y1, z1, x2, y2, z2, xc, yc, zc, iClr, iWidth, iStyle, iLayer, vDimProperties, itemtype, avIsNotDimension, dimSettings)

        AfterAdd()
    End Function
    Public Function Add_CurveArc(ByRef xStart As Single, ByRef yStart As Single, ByRef zStart As Single, ByRef xEnd As Single, ByRef yEnd As Single, ByRef zEnd As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single) As Integer
        Dim vItemProperties As Object = Nothing
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Add_CurveArc = Add_CurveArc(xStart, yStart, zStart, xEnd, yEnd, zEnd, xc, yc, zc, vItemProperties, iClr, iWidth, iStyle, iLayer)
    End Function
    ''' <summary>
    ''' Same steps as Add_Arc; only itemtype differs, so both kinds of arc share the one builder.
    ''' </summary>
    Public Function Add_CurveArc(ByRef xStart As Single, ByRef yStart As Single, ByRef zStart As Single, ByRef xEnd As Single, ByRef yEnd As Single, ByRef zEnd As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        ' Adds a curve Arc to Cyrazo, returns 0 if unsuccessful
        Dim itemtype As Short
        Dim avIsNotDimension As Integer
        Dim dimSettings(,) As Single
        Dim vDimProperties() As String
        Dim iPlotStyle As Short

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, iPlotStyle, iLayer, avIndex)

        BeforeAdd()

        itemtype = 2 ' curve arc
        Add_CurveArc = oCyrazoC.Add_Arc(xStart, yStart, zStart, xEnd, yEnd, zEnd, xc, yc, zc, iClr, iWidth, iStyle, iLayer, vDimProperties, itemtype, avIsNotDimension, dimSettings)

        AfterAdd()
    End Function
    Public Function Add_Circle(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef R As Single) As Integer
        Dim vItemProperties As Object = Nothing
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Add_Circle = Add_Circle(xc1, yc1, zc1, R, vItemProperties, iClr, iWidth, iStyle, iLayer)
    End Function

    ''' <summary>
    ''' The style and plot-style slots of CheckColorEtc get iStyle and a local that starts at 0 and
    ''' is not used after the call.
    ''' </summary>
    Public Function Add_Circle(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef R As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        ' Adds a Circle to Cyrazo, returns handle if successful

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        Dim avIndexUserItemType As Short
        Dim vDimProperties() As String
        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, avIndexUserItemType, iLayer, avIndex)

        BeforeAdd()

        ' The circle builder takes no item type, so circles have no curve variant the way arcs do.
        Add_Circle = oCyrazoC.Add_Circle(xc1, yc1, zc1, R, iClr, iWidth, iStyle, iLayer, vDimProperties)

        AfterAdd()
    End Function
    Public Function Add_Ellipse(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef aR As Single, ByRef bR As Single) As Integer
        Dim vItemProperties As Object = Nothing
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Add_Ellipse = Add_Ellipse(xc1, yc1, zc1, aR, bR, vItemProperties, iClr, iWidth, iStyle, iLayer)
    End Function
    Public Function Add_Ellipse(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef aR As Single, ByRef bR As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        ' Adds an Ellipse to Cyrazo, returns handle if successful
        If aR = bR Then
            ' Equal radii make the ellipse a circle, so it is handed to Add_Circle, which runs its
            ' own guards; for example aR = bR = 5 gives a circle of radius 5 with the same colour,
            ' width, style and layer.
            Return Add_Circle(xc1, yc1, zc1, aR, vItemProperties, iClr, iWidth, iStyle, iLayer)
        End If
        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        Dim avIndexUserItemType As Short
        Dim vDimProperties() As String
        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        Call CheckColorEtc(iClr, iWidth, iStyle, avIndexUserItemType, iLayer, avIndex)

        BeforeAdd()

        Add_Ellipse = oCyrazoC.Add_Ellipse(xc1, yc1, zc1, aR, bR, iClr, iWidth, iStyle, iLayer, vDimProperties)

        AfterAdd()
    End Function
    ''' <summary>
    ''' Works only on Shape items whose fill is a document; for any other item it returns False and
    ''' changes nothing.
    ''' </summary>
    Public Function ChangeShapeDocumentFontSize(ByRef avHandleDocument As Integer, ByRef DocumentFontSize As Single) As Boolean

        Dim avHandle(1) As Integer

        ' changes the fontsize of a shape's shapedocument
        Dim bRet As Boolean

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' With Resume Next, a failing step is skipped and bRet keeps False unless ChangeShapeFill
        ' has already run.
        On Error Resume Next

        ' Zoom files are erased before the change so that no cached zoom image shows the old
        ' document.
        EraseZoomFiles()
        fPauseNewUserItemsEvent = True

        ' GetProperties takes an array of handles used from index 1, so the single handle goes
        ' into slot 1 and the results are read from slot 1 too.
        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then

            If avType(1) = CyrazoItemType.Shape_i Then

                Dim nPatternNumber As Byte
                Dim iClr As Integer
                Dim iAngle As Short, iAngle2 As Short
                Dim zBasePoint As Integer, zAlignPoint As Integer
                Dim sShapeData As String
                Dim stext As String
                Dim xText As Single, yText As Single
                Dim angText As Single

                Call GetShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                ' Only a fill whose pattern number equals WM_SETREDRAW is treated as a document
                ' fill here.
                If nPatternNumber = WM_SETREDRAW Then ' document
                    Call GetShapeDocumentData(sShapeData, stext, xText, yText, angText)
                    ' The new size takes the place of the value read back as xText, while yText
                    ' and angText are written back unchanged, so only that one entry of the
                    ' shape's document data changes.
                    sShapeData = CreateShapeDocumentData(stext, DocumentFontSize, yText, angText)
                    ' Pattern, colour, angles and points are passed back as read, so the document
                    ' data string is the only part of the fill that changes.
                    bRet = ChangeShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                    Call ExecCommand(CyrazoCommand.Redraw_c)
                End If

            End If
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Mirrors ChangeShapeDocumentFontSize, except that the width replaces the value read back as
    ''' yText.
    ''' </summary>
    Public Function ChangeShapeDocumentWidth(ByRef avHandleDocument As Integer, ByRef DocumentWidth As Single) As Boolean

        Dim avHandle(1) As Integer

        ' changes the width of a shape's shapedocument
        Dim bRet As Boolean

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        On Error Resume Next

        EraseZoomFiles()
        fPauseNewUserItemsEvent = True

        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then

            If avType(1) = CyrazoItemType.Shape_i Then

                Dim nPatternNumber As Byte
                Dim iClr As Integer
                Dim iAngle As Short, iAngle2 As Short
                Dim zBasePoint As Integer, zAlignPoint As Integer
                Dim sShapeData As String
                Dim stext As String
                Dim xText As Single, yText As Single
                Dim angText As Single

                Call GetShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                If nPatternNumber = WM_SETREDRAW Then ' document
                    Call GetShapeDocumentData(sShapeData, stext, xText, yText, angText)
                    sShapeData = CreateShapeDocumentData(stext, xText, DocumentWidth, angText)
                    bRet = ChangeShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                    Call ExecCommand(CyrazoCommand.Redraw_c)
                End If

            End If
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Returns 0 when the guards fail, the handle is not a Document item, or an error is skipped by
    ''' Resume Next.
    ''' </summary>
    Public Function GetDocumentFontSize(ByRef avHandleDocument As Integer) As Single

        Dim avHandle(1) As Integer

        ' gets the fontsize (points) of a shapedocument
        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        On Error Resume Next

        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then
            If avType(1) = CyrazoItemType.Document_i Then
                Dim DocProperties() As Single
                ' A Document's dimension properties come back as a Single array in which index 4
                ' holds the width and index 5 the font size in points.
                DocProperties = vDimProperties(1)
                GetDocumentFontSize = DocProperties(5)
            End If
        End If
    End Function
    ''' <summary>
    ''' Edits the Document's Single array in place and writes it back with the item's own basic
    ''' properties, so only index 5 changes.
    ''' </summary>
    Public Function ChangeDocumentFontSize(ByRef avHandleDocument As Integer, ByRef DocumentFontSize As Single) As Boolean

        Dim avHandle(1) As Integer

        ' changes the fontsize (points) of a shapedocument
        Dim bRet As Boolean

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        On Error Resume Next

        EraseZoomFiles()
        fPauseNewUserItemsEvent = True

        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then
            If avType(1) = CyrazoItemType.Document_i Then
                Dim DocProperties() As Single
                Dim vDocBasicProperties() As String
                vDocBasicProperties = vBasicProperties(1)
                DocProperties = vDimProperties(1)
                DocProperties(5) = DocumentFontSize
                bRet = ChangeProperties(avHandleDocument, vDocBasicProperties, DocProperties)
                Call ExecCommand(CyrazoCommand.Redraw_c)
            End If
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Reads index 4 of the Document's Single array and returns 0 on any failure.
    ''' </summary>
    Public Function GetDocumentWidth(ByRef avHandleDocument As Integer) As Single

        Dim avHandle(1) As Integer
        Dim DocProperties() As Single

        ' gets the width of a shapedocument
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        On Error Resume Next

        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then
            If avType(1) = CyrazoItemType.Document_i Then
                DocProperties = vDimProperties(1)
                GetDocumentWidth = DocProperties(4)
            End If
        End If
    End Function
    ''' <summary>
    ''' Accepts both kinds: a Document item has index 4 of its properties set, and a Shape with a
    ''' document fill has its document data rebuilt with the new width.
    ''' </summary>
    Public Function ChangeDocumentWidth(ByRef avHandleDocument As Integer, ByRef DocumentWidth As Single) As Boolean

        ' changes the width of a shapedocument
        Dim bRet As Boolean

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        On Error Resume Next

        EraseZoomFiles()
        fPauseNewUserItemsEvent = True

        Dim avHandle(1) As Integer
        avHandle(1) = avHandleDocument
        Dim avType() As CyrazoItemType
        Dim vBasicProperties(), vDimProperties() As Object
        If GetProperties(avHandle, avType, vBasicProperties, vDimProperties) = True Then

            If avType(1) = CyrazoItemType.Document_i Then
                Dim DocProperties() As Single
                Dim vDocBasicProperties() As String
                vDocBasicProperties = vBasicProperties(1)
                DocProperties = vDimProperties(1)
                DocProperties(4) = DocumentWidth

                bRet = ChangeProperties(avHandleDocument, vDocBasicProperties, DocProperties)
                Call ExecCommand(CyrazoCommand.Redraw_c)
            ElseIf avType(1) = CyrazoItemType.Shape_i Then

                Dim nPatternNumber As Byte
                Dim iClr As Integer
                Dim iAngle As Short, iAngle2 As Short
                Dim zBasePoint As Integer, zAlignPoint As Integer
                Dim sShapeData As String
                Dim stext As String
                Dim xText As Single, yText As Single
                Dim angText As Single

                Call GetShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                If nPatternNumber = WM_SETREDRAW Then ' document
                    Call GetShapeDocumentData(sShapeData, stext, xText, yText, angText)
                    ' Like ChangeShapeDocumentWidth, the width replaces the yText value while the
                    ' text, xText and angle are kept.
                    sShapeData = CreateShapeDocumentData(stext, xText, DocumentWidth, angText)
                    bRet = ChangeShapeFill(avHandleDocument, nPatternNumber, iClr, iAngle, iAngle2, sShapeData, zBasePoint, zAlignPoint)
                    Call ExecCommand(CyrazoCommand.Redraw_c)
                End If
            End If
        End If

        ' Returns False when the handle is neither a Document nor a Shape with a document fill.
        Return bRet
    End Function
    Public Function Add_Document(ByRef sDocumentText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef DocumentWidth As Single, ByRef DocumentTextHeight As Single) As Integer

        Dim iFontNumber As Short = 1, Angle As Single = 0
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Dim vItemProperties As Object = Nothing
        ' The defaults are font 1, angle 0, no item properties and -1 for colour, width, style and
        ' layer.
        Add_Document = Add_Document(sDocumentText, x, y, z, DocumentWidth, DocumentTextHeight, vItemProperties, iFontNumber, Angle, iClr, iWidth, iStyle, iLayer)
    End Function
    ''' <summary>
    ''' Validates the inputs, builds an identity or rotation matrix, adds the item, redraws if
    ''' AutoRedraw is set, and raises NewUserItems with the new handle.
    ''' </summary>
    Public Function Add_Document(ByVal sDocumentText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef DocumentWidth As Single, ByRef DocumentTextHeight As Single, ByRef vItemProperties As Object, ByRef iFontNumber As Short, ByRef Angle As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        ' Adds a Document (a multiline Text) to Cyrazo, returns handle if successful
        Dim fNoInsideClip As Boolean
        Dim avIndexUserItemType As Short
        Dim iPlotStyle As Short
        Dim sMatrix(,) As Single
        Dim tabdirection As Short
        Dim i As Short
        Dim vDimProperties() As String

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function
        ' A width of zero or less is rejected and the function returns 0, since the text block
        ' needs a positive width to lay out in.
        If DocumentWidth <= 0 Then Exit Function

        Dim avHandles(1) As Integer
        Dim vTransformMatrix(3, 3) As Single
        ' The requested style goes through CheckColorEtc's style slot as avIndexUserItemType and
        ' reaches the builder as the item type.
        avIndexUserItemType = iStyle

        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        ' Font numbers outside 1 to 255 fall back to font 1.
        If iFontNumber <= 0 Or iFontNumber > 255 Then iFontNumber = 1

        Call CheckColorEtc(iClr, iWidth, avIndexUserItemType, iPlotStyle, iLayer, avIndex)

        tabdirection = 0
        ' The matrix starts as the identity, so an unrotated document is placed with no transform
        ' at all.
        ReDim sMatrix(3, 3)
        Call MATidn(sMatrix)
        ' A nonzero Angle turns the matrix about the insertion point (x, y) and sets tabdirection
        ' to 1, which then disables inside clipping.
        If Angle <> 0 Then
            i = 0
            Call oMathC.Rot2dMat(Angle, x, y, i, sMatrix)
            tabdirection = 1
        End If
        ' DocumentTextHeight is ByRef, so a height of zero or less is also changed to 1 for the
        ' caller.
        If DocumentTextHeight <= 0 Then DocumentTextHeight = 1

        If tabdirection = 1 Then fNoInsideClip = True
        If iFontNumber = 0 Then iFontNumber = 1

        BeforeAdd()

        avHandles(1) = oCyrazoC.Add_Document(sDocumentText, x, y, z, fNoInsideClip, sMatrix, DocumentWidth, DocumentTextHeight, iFontNumber, iClr, iWidth, avIndexUserItemType, iLayer, vDimProperties)

        Add_Document = avHandles(1)

        ' The item is regenerated at once only when the AutoRedraw property is on; otherwise it
        ' waits for a later redraw.
        If oPropC.AutoRedraw Then Call Regen()

        AfterAdd()

        ' The event array follows the same convention as the other handle arrays: index 0 is
        ' unused and index 1 holds the handle, which is 0 if the add failed.
        Dim vCyrazo(1) As Integer

        vCyrazo(1) = Add_Document
        RaiseEvent NewUserItems(Me, New NewUserItemsEventArgs(vCyrazo))
    End Function
    Public Function Add_TextC(ByRef sText As String, ByRef xTextCenter As Single, ByRef yTextCenter As Single, ByRef zTextCenter As Single) As Integer

        Dim vItemProperties As Object = Nothing
        Dim TextScale As Single = 1
        Dim iFontNumber As Short = 1, Angle As Single = 0
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Dim fBold As Boolean = False
        Dim fItalic As Boolean = False
        Dim fUnderline As Boolean = False
        Dim fStrikeOut As Boolean = False
        Dim lCharSet As Integer = -1

        Add_TextC = Add_TextC(sText, xTextCenter, yTextCenter, zTextCenter, vItemProperties, TextScale, iFontNumber, Angle, iClr, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet)
    End Function
    ''' <summary>
    ''' Places text by its centre: it measures the text, takes the lower corner as the centre minus
    ''' half the size, turns that corner about the centre, and adds the text at the corner with the
    ''' same angle.
    ''' </summary>
    Public Function Add_TextC(ByRef sText As String, ByRef xTextCenter As Single, ByRef yTextCenter As Single, ByRef zTextCenter As Single, ByRef vItemProperties As Object, ByRef TextScale As Single, ByRef iFontNumber As Short, ByRef Angle As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer) As Integer

        Dim myavhandles(1) As Integer
        Dim sTextFont As String = ""

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        If iFontNumber = 0 Then iFontNumber = 1

        Dim xSize, ySize, lastangle, lastheight, x, y As Single
        Dim nIndex As Integer

        ' The font name for iFontNumber is looked up first, because GetTextCenter measures the
        ' text with that name, the scale and the style flags.
        oPropC.GetFontName(iFontNumber, sTextFont, nIndex)
        Call GetTextCenter(sText, sTextFont, TextScale, xSize, ySize, lastangle, lastheight, fBold, fItalic, fUnderline, fStrikeOut, avIndex)
        ' For a centre of (10, 20) and a measured size of 6 by 4, the corner becomes (7, 18)
        ' before rotation.
        x = xTextCenter - xSize / 2
        y = yTextCenter - ySize / 2

        ' The corner is turned about the center by Angle and the text added turned by Angle
        ' about it, so the rotation pivots on the center and the text keeps its handle.
        Dim mRot(3, 3) As Single
        Call oMathC.Rot2dMat(Angle, xTextCenter, yTextCenter, 0, mRot)
        Call oMathC.Transform2xy(x, y, mRot)
        ' Add_Text gets the same properties, scale, font and flags, so the only difference from a
        ' direct call is where the text is anchored.
        myavhandles(1) = Add_Text(sText, x, y, zTextCenter, vItemProperties, TextScale, iFontNumber, Angle, iClr, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet)

        Add_TextC = myavhandles(1)

        AfterAdd()

    End Function
    Public Function Add_Text(ByRef sText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single) As Integer

        Dim vItemProperties As Object = Nothing
        Dim sScale As Single = 1
        Dim iFontNumber As Short = 1, Angle As Single = 0
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Dim fBold As Boolean = False, fItalic As Boolean = False, fUnderline As Boolean = False, fStrikeOut As Boolean = False
        Dim lCharSet As Integer = -1

        Add_Text = Add_Text(sText, x, y, z, vItemProperties, sScale, iFontNumber, Angle, iClr, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet)
    End Function
    ''' <summary>
    ''' Normalises line breaks, builds a matrix for the angle and scale, applies the given font
    ''' flags for the length of the add, and then shifts centred or right-aligned text when a fixed
    ''' alignment width is set.
    ''' </summary>
    Public Function Add_Text(ByRef sText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef vItemProperties As Object, ByRef sScale As Single, ByRef iFontNumber As Short, ByRef Angle As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer) As Integer

        Dim avIndexUserItemType As Short
        Dim iPlotStyle As Short
        Dim xScale As Single
        Dim yScale As Single
        Dim sMatrix(,) As Single
        Dim newscale As Single
        Dim tabdirection As Short
        Dim i As Short
        Dim widthRet As Single, widthHeight As Single, heightRet As Single
        Dim retDirection As Integer
        Dim avTextAlign As Single
        Dim xOut As Single, yOut As Single
        Dim vDimProperties() As String

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        Dim avHandles(1) As Integer
        Dim outmat(3, 3) As Single
        ' iStyle keeps the caller's style for the alignment shift later on, because
        ' avIndexUserItemType may be reset to 0 below.
        avIndexUserItemType = iStyle

        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        If iFontNumber <= 0 Or iFontNumber > 255 Then iFontNumber = 1

        Dim sCrLf As String

        sCrLf = vbCrLf

        Dim sCrCr As String

        ' CR+LF pairs become a single CR; Unicode text gets a space in front of each CR.
        If IsUnicode(sText) Then
            sCrCr = LibMath.Chr(32) & LibMath.Chr(13)
            Call LibGen.Replacement(sText, sCrLf, sCrCr)
        Else
            sCrCr = LibMath.Chr(13)
            Call LibGen.Replacement(sText, sCrLf, sCrCr)
        End If


        Call CheckColorEtc(iClr, iWidth, avIndexUserItemType, iPlotStyle, iLayer, avIndex)

        tabdirection = 0
        ReDim sMatrix(3, 3)
        Call MATidn(sMatrix)
        If Angle <> 0 Then
            i = 0
            Call oMathC.Rot2dMat(Angle, x, y, i, sMatrix)
            tabdirection = 1
        End If
        ' A scale of zero or less is treated as 1.
        If sScale <= 0 Then sScale = 1
        newscale = sScale ' xscale and yscale
        xScale = newscale
        yScale = newscale
        ' When the scale is not 1 it is moved into the matrix and xScale and yScale are reset to
        ' 1, so it is applied once only.
        If sScale <> 1 Then
            ' With no rotation, the matrix is just a scale about (x, y).
            If tabdirection = 0 Then
                i = 0
                Call oMathC.Scale2dMat(xScale, yScale, x, y, i, sMatrix)
                tabdirection = 1
            Else
                ' With a rotation already present, both matrices are rebuilt from the identity: a
                ' scale about (x, y) in outmat and the rotation in sMatrix, then multiplied, with
                ' the product stored back in sMatrix.
                Call MATidn(sMatrix)
                Call MATidn(outmat)
                i = 0
                Call oMathC.Scale2dMat(xScale, yScale, x, y, i, outmat)

                Call oMathC.Rot2dMat(Angle, x, y, i, sMatrix)
                Call oMathC.MATmul(outmat, sMatrix, i)
                Call oMathC.MATputRes(sMatrix, i)
            End If
            tabdirection = 1
            xScale = 1
            yScale = 1
        End If

        ' A nonzero TextAlignWidth sets a fixed width inside which centred (16) or right (8) text
        ' is placed after the add.
        avTextAlign = oPropC.TextAlignWidth

        ' For style 16 or 8 the text is first added left-aligned (style 0) and moved later; any
        ' other style drops the alignment width.
        If oPropC.PltTextQuality <> -1 Then
            If avTextAlign <> 0 Then
                If avIndexUserItemType = 16 Then ' centered
                    avIndexUserItemType = 0
                ElseIf avIndexUserItemType = 8 Then
                    avIndexUserItemType = 0 ' right
                Else
                    avTextAlign = 0
                End If
            End If
        End If

        If iFontNumber = 0 Then iFontNumber = 1

        Dim bAvFontBold As Boolean, bAvFontItalic As Boolean, bAvFontUnderline As Boolean, bAvFontStrikethrough As Boolean
        Dim lAvCharSet As Integer

        ' The control's current font flags and charset are saved so that they can be put back once
        ' the item has been built with the caller's flags.
        bAvFontBold = oPropC.FontBold
        bAvFontItalic = oPropC.FontItalic
        bAvFontUnderline = oPropC.FontUnderline
        bAvFontStrikethrough = oPropC.FontStrikethrough
        lAvCharSet = oPropC.FontCharset

        oPropC.FontBold = fBold
        oPropC.FontItalic = fItalic
        oPropC.FontUnderline = fUnderline
        oPropC.FontStrikethrough = fStrikeOut
        oPropC.FontCharset = lCharSet

        BeforeAdd()
        ' The builder reads the font flags from oPropC, which is why they are set before this call
        ' and restored after it.
        avHandles(1) = oCyrazoC.Add_Text(sText, x, y, z, xScale, yScale, tabdirection, sMatrix, iFontNumber, iClr, iWidth, avIndexUserItemType, iLayer, vDimProperties)

        ' The shift applies only when the text's measured width is less than the alignment width
        ' and the returned direction is 1.
        If avTextAlign <> 0 And oPropC.PltTextQuality <> -1 Then
            If GetTextGeometry(avHandles(1), 0, 0, widthRet, widthHeight, heightRet, retDirection) Then
                If avTextAlign > widthRet And retDirection = 1 Then
                    If iStyle = 16 Then
                        ' Centred text moves half the spare width along Angle: with an alignment
                        ' width of 100 and a text width of 60 it moves 20 units, and heightRet and
                        ' widthHeight are reused here as the x and y offsets.
                        Call oMathC.PolarPoint(x, y, (avTextAlign - widthRet) / 2, Angle, xOut, yOut)
                        heightRet = xOut - x
                        widthHeight = yOut - y
                        Call MoveItems(avHandles, heightRet, widthHeight)
                    ElseIf iStyle = 8 Then
                        ' Right-aligned text moves the whole spare width, 40 units in the same
                        ' example, along Angle.
                        Call oMathC.PolarPoint(x, y, avTextAlign - widthRet, Angle, xOut, yOut)
                        widthHeight = xOut - x
                        heightRet = yOut - y
                        Call MoveItems(avHandles, widthHeight, heightRet)
                    End If
                End If
            End If
        End If

        Add_Text = avHandles(1)
        ' The saved flags are restored after the shift, so later text added through other routines
        ' keeps the control's own font settings.
        oPropC.FontBold = bAvFontBold
        oPropC.FontItalic = bAvFontItalic
        oPropC.FontUnderline = bAvFontUnderline
        oPropC.FontStrikethrough = bAvFontStrikethrough
        oPropC.FontCharset = lAvCharSet

        AfterAdd()
    End Function
    ''' <summary>
    ''' Reads a text file into one string with CR after each line and adds it as a single text item;
    ''' TStyle goes into Add_Text's font-number slot.
    ''' </summary>
    Public Function Add_TextFile(ByRef sTextFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sScale As Single, ByRef TStyle As Short, ByRef sAngle As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        Dim filein As Short
        Dim sMyText As String
        Dim sBuff As String
        Dim ChrLimit As Boolean
        Dim vDimProperties() As String

        On Error GoTo ErrHandler

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function
        If LibFileIO.IsFile(sTextFile) = False Then Exit Function

        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        ' FreeFile gives an unused file number, and the error handler closes it again when it is
        ' nonzero.
        filein = FreeFile()
        FileOpen(filein, sTextFile, OpenMode.Input)
        While Not EOF(filein) And ChrLimit = False
            sBuff = LineInput(filein)
            ' Empty or whitespace-only lines become one space, so each blank line still produces a
            ' line in the text.
            If Len(RTrim(sBuff)) = 0 Then sBuff = " "
            sMyText = sMyText & sBuff & LibMath.Chr(13)
            ' Reading stops once the text passes 30000 characters; the check follows the append,
            ' so the last line read is kept whole.
            If Len(sMyText) > 30000 Then ChrLimit = True
        End While
        LibFileIO.FileClose(filein)

        ' The properties are passed on as vDimProperties, which is either the string array taken
        ' above or Nothing, and no font flags or charset are set.
        Add_TextFile = Add_Text(sMyText, x, y, z, vDimProperties, sScale, TStyle, sAngle, iClr, iWidth, iStyle, iLayer, False, False, False, False, -1)
        Exit Function
ErrHandler:
        ' Any error, including one raised by Add_Text, closes the file if one was opened and
        ' returns 0.
        If filein Then LibFileIO.FileClose(filein)

        Add_TextFile = 0

        Exit Function

    End Function
    Public Function Add_SVG(ByRef sSVGFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        Dim vItemProperties As Object = Nothing
        Dim vRetHandles As Object = Nothing
        Add_SVG = Add_SVG(sSVGFile, x, y, z, vItemProperties, vRetHandles)
    End Function
    ''' <summary>
    ''' Returns True when oCyrazoC.Add_SVG succeeds, and through vRetHandles also returns a copy of
    ''' the handles it created.
    ''' </summary>
    Public Function Add_SVG(ByRef sSVGFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef vItemProperties As Object, ByRef vRetHandles As Object) As Boolean

        ' adds a svg file
        Dim hRet() As Integer
        Dim vDimProperties() As String

        SetIndex()
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        ' A path that is not an existing file returns False before any state is changed.
        If LibFileIO.IsFile(sSVGFile) = False Then Exit Function

        fPauseNewUserItemsEvent = True

        If Not IsNothing(vItemProperties) Then
            If VB.VarType(vItemProperties) = VariantType.String + VariantType.Array Then vDimProperties = vItemProperties
        End If

        BeforeAdd()

        Dim bRet As Boolean = oCyrazoC.Add_SVG(sSVGFile, x, y, z, vDimProperties, hRet)

        ' vRetHandles is set only on success; after a failure it keeps whatever the caller passed
        ' in.
        If bRet = True Then vRetHandles = VB6.CopyArray(hRet)
        Add_SVG = bRet

        AfterAdd()

    End Function
    ''' <summary>
    ''' Tears the control down in order: the open drawing and its temporary files, then timer,
    ''' magnifier, zoom files, the picture control, the device context and Graphics, and finally
    ''' this instance's entries in the shared arrays.
    ''' </summary>
    Private Sub UserControl_Terminate()

        ' With Resume Next, one failing step does not stop the later releases.
        On Error Resume Next

        SetIndex()

        ' Drawing cleanup runs only when a file name is set, meaning a drawing is loaded.
        If Len(oCyrazoC.filename) Then
            Call oCyrazoC.AbortPrinting()
            Call ExecCommand(CyrazoCommand.Exit_c)
            ' IsChanged is cleared before the temporary lock file is closed and its directory
            ' deleted.
            If oDimC.FileIsTemporary = True Then
                IsChanged = False
                Call oModCyrazoC.CloseTempLockFile()
                Call oModCyrazoC.KillTempFileDirectory()
            End If
        End If
        fSelectCursor = False

        fStart = False

        Timer1.Enabled = False

        If oDimC.MagnifyOn = True Then Call EndMagnify()

        Call EraseZoomFiles()

        ' The picture control is unloaded only for an index above 0.
        If PicControl(oDimC.PicControlIndex) IsNot Nothing Then If oDimC.PicControlIndex > 0 Then Call PicControl.Unload(oDimC.PicControlIndex)

        ' The device context the control kept (MyHdc) goes back before its Graphics.
        If m_hDCNet <> IntPtr.Zero Then oGraphNet.ReleaseHdc(m_hDCNet)
        oGraphNet.Dispose()

        ' The shared arrays let go of this instance's objects, so that they end with it, and so
        ' does the control, which can outlive its Dispose: the screen bitmap's finalizer gives
        ' back its memory DC and DIB section.
        TerminateObject(avIndex)
        oBmpScreenC = Nothing

    End Sub
    ''' <summary>
    ''' Moves the zoom window sideways so that the scroll position sets the window's left edge,
    ''' scaled to the full drawing width.
    ''' </summary>
    Private Sub HScroll_HScroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScroll.Scroll
        Dim widthRet As Single
        Dim zoomwidth As Single
        Dim BoundRight As Single
        Dim BoundTop As Single, BoundLeft As Single, BoundBottom As Single
        Dim BoundZMin As Single, BoundZMax As Single
        Dim Left As Single
        Dim Right As Single, Top As Single, bottom As Single

        ' Handler resumes at the next statement, so fNoScrollNow is still reset at the end even
        ' after an error.
        On Error GoTo Handler ' eg. scroll box has been double or triple clicked

        SetIndex()

        ' fNoScrollNow blocks re-entry while an earlier scroll is still applying its zoom.
        If fNoScrollNow = True Then Exit Sub

        If CheckTouchDrag() = True Then Exit Sub

        fNoScrollNow = True

        RefrVScroll = False
        RefrHScroll = True
        ' The drawing's bounds give the width across which the scroll range is spread, and the
        ' current zoom bounds give the window width, which is kept.
        Call oModSxdC.GetCyrazoBounds(BoundLeft, BoundRight, BoundTop, _
                          BoundBottom, BoundZMin, BoundZMax)
        widthRet = BoundRight - BoundLeft
        Call oModSxdC.GetZoomBounds(Left, Right, Top, bottom)
        zoomwidth = Right - Left

        ' The scroll value is read as a fraction of 65536: with bounds from 0 to 200, a value of
        ' 32768 puts Left at 100, and a zoom width of 50 puts Right at 150.
        Left = BoundLeft + widthRet * CSng(e.NewValue / 65536.0#)

        Right = Left + zoomwidth

        ' Each edge is clamped to the drawing's bounds; Top and bottom are the current zoom
        ' values, so only the horizontal edges move.
        If Left < BoundLeft Then Left = BoundLeft
        If Top < BoundTop Then Top = BoundTop
        If Right > BoundRight Then Right = BoundRight
        If bottom > BoundBottom Then bottom = BoundBottom

        ' fNotAddInStack is raised for the length of this one zoom change only.
        oDimC.fNotAddInStack = True
        ' The parentheses pass copies, so SetNewZoomBounds cannot write back into these locals.
        Call oModSxdC.SetNewZoomBounds((Left), (Right), (Top), (bottom))
        oDimC.fNotAddInStack = False

        ' NowHScroll stores the position just applied.
        NowHScroll = e.NewValue
        fNoScrollNow = False
        Exit Sub
Handler:
        ' The error goes unreported, so a failed zoom change leaves the previous view as it was.
        Resume Next

    End Sub
End Class

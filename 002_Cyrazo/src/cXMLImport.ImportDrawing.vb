' Imports one named drawing from an XML document into the control at prgGlobals.oCyrazo(mIndex),
' moving every item through a 2D placement matrix and adding a z offset. ImportXML loads the file,
' builds the placement as an identity with the x, y translation in row 3, and passes it with z to
' ImportDrawing. ImportDrawing walks the drawing's child elements and calls the matching Add_
' method for each one. Translation sits in row 3, so points are row vectors and Mul(a, b) applies
' a first, then b. A block whose Add_CyrazoBlock returns 0 is expanded by recursing into
' ImportDrawing with the block's matrix combined with the placement, down to depth 16. Pictures
' for picture fills are put into the BMP or WMF store before their shape is added, and item keys
' are set on the returned handle afterwards.
Option Strict Off
Option Explicit On

Partial Friend Class cXMLImport

    ''' <summary>
    ''' Adds the items of Drawing sDrawingName of an XML file written by PrintToXML, moved by x, y, z.
    ''' Blocks are inserted by name when the control knows them; otherwise the Drawing of that name
    ''' is added in their place, item by item. Pictures of picture-filled shapes come from the
    ''' file's Images. Returns True when the drawing was found.
    ''' </summary>
    Public Function ImportXML(ByVal sXMLFile As String, ByVal sDrawingName As String, ByVal x As Single, ByVal y As Single, ByVal z As Single) As Boolean
        Dim oDoc As New System.Xml.XmlDocument
        Dim mPlace(3, 3) As Single
        ' Any load or parse failure returns False without raising.
        Try
            oDoc.Load(sXMLFile)
        Catch
            Exit Function
        End Try
        If oDoc.DocumentElement Is Nothing Then Exit Function
        ' The placement starts as an identity holding only a translation. z is not part of the 2D
        ' matrix and travels separately as dz.
        LibMath.MATidn(mPlace)
        mPlace(3, 1) = x
        mPlace(3, 2) = y
        ImportXML = ImportDrawing(oDoc.DocumentElement, sDrawingName, mPlace, z, 0)
    End Function

    ''' <summary>
    ''' A missing attribute gives vbNullString, and callers test it with Len to tell an absent
    ''' attribute from a present one.
    ''' </summary>
    Private Shared Function Attr(ByRef oNode As System.Xml.XmlNode, ByVal sName As String) As String
        Dim a As System.Xml.XmlNode = oNode.Attributes.GetNamedItem(sName)
        If a Is Nothing Then Return vbNullString
        Return a.Value
    End Function

    Private Shared Function Num(ByRef oNode As System.Xml.XmlNode, ByVal sName As String) As Single
        Return CSng(ValFromXML(Attr(oNode, sName)))
    End Function

    ''' <summary>
    ''' Only indices 1 to 3 are multiplied, so row and column 0 of the result stay zero.
    ''' </summary>
    Private Shared Function Mul(ByVal a(,) As Single, ByVal b(,) As Single) As Single(,)
        Dim r(3, 3) As Single
        Dim i, j, k As Integer
        For i = 1 To 3
            For j = 1 To 3
                For k = 1 To 3
                    r(i, j) = r(i, j) + a(i, k) * b(k, j)
                Next
            Next
        Next
        Return r
    End Function

    ''' <summary>The a11..a33 attributes of the item's Transform, or the identity.</summary>
    Private Shared Function ReadTransform(ByRef oItem As System.Xml.XmlNode) As Single(,)
        Dim m(3, 3) As Single
        Dim oTrans As System.Xml.XmlNode = oItem.SelectSingleNode("Transform")
        Dim i, j As Integer
        LibMath.MATidn(m)
        If oTrans Is Nothing Then Return m
        For i = 1 To 3
            For j = 1 To 3
                ' Entries absent from Transform keep their identity values, so a Transform with
                ' only a31="5" and a32="2" is a pure move by (5, 2).
                If Len(Attr(oTrans, "a" & i & j)) <> 0 Then m(i, j) = Num(oTrans, "a" & i & j)
            Next
        Next
        Return m
    End Function

    ''' <summary>
    ''' The matrix an item placed at x, y with own matrix mItem needs once the whole item is moved
    ''' by mPlace and its insertion point is x, y moved by mPlace.
    ''' </summary>
    Private Shared Function PlacedMatrix(ByVal mItem(,) As Single, ByVal mPlace(,) As Single, ByVal x As Single, ByVal y As Single, ByVal xNew As Single, ByVal yNew As Single) As Single(,)
        Dim t(3, 3) As Single
        LibMath.MATidn(t)
        t(3, 1) = x - xNew
        t(3, 2) = y - yNew
        ' The result first shifts by (x - xNew, y - yNew), then applies the item's matrix, then
        ' the placement. Example: with a placement move of (10, 5), text at (2, 3) and no
        ' Transform, the new point is (12, 8) and the shift is (-10, -5). The product is then the
        ' identity, so HasTrans reports no transform for a plain move.
        Return Mul(Mul(t, mItem), mPlace)
    End Function

    Private Shared Function HasTrans(ByVal m(,) As Single) As Boolean
        ' Only the 2x2 part and the row-3 translation are compared. The third column is never
        ' looked at.
        HasTrans = Not (m(1, 1) = 1 And m(1, 2) = 0 And m(2, 1) = 0 And m(2, 2) = 1 And m(3, 1) = 0 And m(3, 2) = 0)
    End Function

    Private Shared Function ScaleOf(ByVal m(,) As Single) As Single
        ' This is the length of row 1, (m11, m12). For a rotation scaled by s it gives s; a
        ' quarter turn scaled by 2 has m11 = 0 and m12 = 2, giving 2. With unequal axis scales,
        ' only the first row counts.
        ScaleOf = CSng(System.Math.Sqrt(m(1, 1) * m(1, 1) + m(1, 2) * m(1, 2)))
    End Function

    Private Shared Function ReadProperties(ByRef oItem As System.Xml.XmlNode) As String()
        Dim oList As System.Xml.XmlNodeList = oItem.SelectNodes("Properties/Property")
        Dim s() As String = Nothing
        Dim i As Integer
        ' With no Property children the result is Nothing, not an empty array. Otherwise entries
        ' fill indices 1 to Count, and index 0 stays empty.
        If oList.Count = 0 Then Return s
        ReDim s(oList.Count)
        For i = 1 To oList.Count
            s(i) = StringFromXML(Attr(oList(i - 1), "Value"))
        Next
        Return s
    End Function

    ''' <summary>Puts the picture named by a picture-filled shape into the store the fill type reads.</summary>
    Private Sub StorePicture(ByRef oRoot As System.Xml.XmlElement, ByVal sName As String, ByVal iType As Integer)
        Dim sData As String = GetImageData(oRoot, sName, iType)
        ' When GetImageData yields no data, nothing is stored, and the shape still refers to the
        ' name.
        If Len(sData) = 0 Then Exit Sub
        ' Types 4 and 254 go to the BMP store, and the other types that reach here (5 and 255) go
        ' to the WMF store. An id already present is not replaced, so the first picture stored
        ' under a name wins.
        If iType = 4 Or iType = 254 Then
            If Not prgGlobals.oMemBMP(mIndex).ExistData(prgSxd4.sBMPId(sName)) Then prgGlobals.oMemBMP(mIndex).PushData(prgSxd4.sBMPId(sName), LibGen.BytesFromHexString(sData))
        Else
            If Not prgGlobals.oMemWMF(mIndex).ExistData(prgSxd4.sWMFId(sName)) Then prgGlobals.oMemWMF(mIndex).PushData(prgSxd4.sWMFId(sName), LibGen.BytesFromHexString(sData))
        End If
    End Sub

    Private Function ImportDrawing(ByRef oRoot As System.Xml.XmlElement, ByVal sName As String, ByVal mPlace(,) As Single, ByVal dz As Single, ByVal iDepth As Integer) As Boolean
        Dim oDrawing As System.Xml.XmlNode
        Dim oNav As cCyrazoNav = prgGlobals.oCyrazo(mIndex)
        Dim h As Integer
        Dim iClr, iWidth, iStyle, iLayer As Short
        Dim sProps() As String
        Dim x1, y1, z1, x2, y2, z2, xc, yc, zc As Single
        Dim xV(), yV(), zV() As Single
        Dim n, i As Integer
        Dim mItem(,) As Single
        Dim mIdn(3, 3) As Single
        Dim fill As CyrazoFill_t
        Dim sText As String
        Dim nScale As Single

        ' A block drawing that names itself again would never end.
        If iDepth > 16 Then Exit Function
        ' Single quotes are stripped so the name can sit inside the quoted XPath literal. A name
        ' containing one therefore looks up the name without it. A drawing that is not found
        ' returns False.
        oDrawing = oRoot.SelectSingleNode("Drawings/Drawing[@Name='" & Replace(sName, "'", "") & "']")
        If oDrawing Is Nothing Then Exit Function
        LibMath.MATidn(mIdn)

        For Each oItem As System.Xml.XmlNode In oDrawing.ChildNodes
            ' Whitespace, comments and other non-element children are skipped.
            If oItem.NodeType <> System.Xml.XmlNodeType.Element Then Continue For
            ' A missing attribute gives Val("") = 0, so unset colour, width, style and layer
            ' become 0.
            iClr = CShort(Val(Attr(oItem, "Color")))
            iWidth = CShort(Val(Attr(oItem, "Width")))
            iStyle = CShort(Val(Attr(oItem, "Style")))
            iLayer = CShort(Val(Attr(oItem, "Layer")))
            sProps = ReadProperties(oItem)
            ' h is reset for each item, so the key step below only sees a handle made in this
            ' pass. Element names not listed here leave it at 0 and add nothing.
            h = 0
            Select Case oItem.Name
                Case "Line"
                    x1 = Num(oItem, "x1") : y1 = Num(oItem, "y1") : z1 = Num(oItem, "z1") + dz
                    x2 = Num(oItem, "x2") : y2 = Num(oItem, "y2") : z2 = Num(oItem, "z2") + dz
                    ' Only x and y go through the placement. z just gets dz added.
                    LibMath.Transform2xy(x1, y1, mPlace)
                    LibMath.Transform2xy(x2, y2, mPlace)
                    h = oNav.Add_Line(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, sProps)
                Case "Arc"
                    x1 = Num(oItem, "xStart") : y1 = Num(oItem, "yStart") : z1 = Num(oItem, "zStart") + dz
                    x2 = Num(oItem, "xEnd") : y2 = Num(oItem, "yEnd") : z2 = Num(oItem, "zEnd") + dz
                    xc = Num(oItem, "xc") : yc = Num(oItem, "yc") : zc = Num(oItem, "zc") + dz
                    LibMath.Transform2xy(x1, y1, mPlace)
                    LibMath.Transform2xy(x2, y2, mPlace)
                    LibMath.Transform2xy(xc, yc, mPlace)
                    h = oNav.Add_Arc(x1, y1, z1, x2, y2, z2, xc, yc, zc, iClr, iWidth, iStyle, iLayer, sProps, 2, 0, mIdn)
                Case "Point"
                    x1 = Num(oItem, "x") : y1 = Num(oItem, "y") : z1 = Num(oItem, "z") + dz
                    LibMath.Transform2xy(x1, y1, mPlace)
                    h = oNav.Add_Point(x1, y1, z1, iClr, iWidth, iStyle, iLayer, sProps)
                Case "Data"
                    h = oNav.Add_Data(sProps)
                Case "Ellipse"
                    x1 = Num(oItem, "x") : y1 = Num(oItem, "y") : z1 = Num(oItem, "z") + dz
                    LibMath.Transform2xy(x1, y1, mPlace)
                    ' The radii are scaled by the placement's scale. Only the centre is moved.
                    nScale = ScaleOf(mPlace)
                    x2 = Num(oItem, "aR") * nScale
                    y2 = Num(oItem, "bR") * nScale
                    h = oNav.Add_Ellipse(x1, y1, z1, x2, y2, iClr, iWidth, iStyle, iLayer, sProps)
                Case "PolyLine"
                    Dim oLines As System.Xml.XmlNodeList = oItem.SelectNodes("Lines/Line")
                    n = oLines.Count
                    If n > 0 Then
                        ' Vertex 1 is the first segment's start, and vertices 2 to n+1 are each
                        ' segment's end, with index 0 unused. Three segments give four vertices.
                        ' Start points after the first are not read.
                        ReDim xV(n + 1), yV(n + 1), zV(n + 1)
                        xV(1) = Num(oLines(0), "x1") : yV(1) = Num(oLines(0), "y1") : zV(1) = Num(oLines(0), "z1") + dz
                        LibMath.Transform2xy(xV(1), yV(1), mPlace)
                        For i = 1 To n
                            xV(i + 1) = Num(oLines(i - 1), "x2") : yV(i + 1) = Num(oLines(i - 1), "y2") : zV(i + 1) = Num(oLines(i - 1), "z2") + dz
                            LibMath.Transform2xy(xV(i + 1), yV(i + 1), mPlace)
                        Next
                        h = oNav.Add_PolyLine(xV, yV, zV, iClr, iWidth, iStyle, iLayer, sProps)
                    End If
                Case "Shape"
                    Dim oVertices As System.Xml.XmlNodeList = oItem.SelectNodes("Vertices/Vertex")
                    n = oVertices.Count
                    If n > 0 Then
                        ReDim xV(n), yV(n), zV(n)
                        For i = 1 To n
                            xV(i) = Num(oVertices(i - 1), "x") : yV(i) = Num(oVertices(i - 1), "y") : zV(i) = Num(oVertices(i - 1), "z") + dz
                            LibMath.Transform2xy(xV(i), yV(i), mPlace)
                        Next
                        fill = New CyrazoFill_t
                        fill.iType = CByte(Val(Attr(oItem, "FillType")))
                        fill.lHatchIndex = CInt(Val(Attr(oItem, "FillHatchIndex")))
                        fill.iInForeColor = CShort(Val(Attr(oItem, "FillForeColor")))
                        fill.iInBackColor = CShort(Val(Attr(oItem, "FillBackColor")))
                        fill.lFlags = CInt(Val(Attr(oItem, "FillFlags")))
                        fill.sPattern = Attr(oItem, "FillPattern")
                        ' Hatch types carry their pattern as hex text, which is decoded here. For
                        ' picture types the pattern names a picture, which is stored first. Any
                        ' other type keeps the raw attribute.
                        Select Case fill.iType
                            Case 1, 2, 3, 6, 7, 8, 10, 11
                                fill.sPattern = LibGen.StringFromHexString(fill.sPattern)
                            Case 4, 5, 254, 255
                                StorePicture(oRoot, fill.sPattern, fill.iType)
                        End Select
                        h = oNav.Add_Shape(xV, yV, zV, fill, sProps, iClr, iWidth, iStyle, iLayer, CType(CInt(Val(Attr(oItem, "ShapeType"))), CyrazoShapeType))
                    End If
                Case "Text"
                    x1 = Num(oItem, "x") : y1 = Num(oItem, "y") : z1 = Num(oItem, "z") + dz
                    x2 = x1 : y2 = y1
                    LibMath.Transform2xy(x2, y2, mPlace)
                    ' The insertion point moves with the placement, while the matrix comes from
                    ' PlacedMatrix. The flag passed is 1 only when that matrix differs from the
                    ' identity.
                    mItem = PlacedMatrix(ReadTransform(oItem), mPlace, x1, y1, x2, y2)
                    sText = StringFromXML(Attr(oItem, "Text"))
                    h = oNav.Add_Text(sText, x2, y2, z1, 1, 1, CShort(If(HasTrans(mItem), 1, 0)), mItem, CShort(Val(Attr(oItem, "FontNumber"))), iClr, iWidth, iStyle, iLayer, sProps)
                Case "Document"
                    x1 = Num(oItem, "x") : y1 = Num(oItem, "y") : z1 = Num(oItem, "z") + dz
                    x2 = x1 : y2 = y1
                    LibMath.Transform2xy(x2, y2, mPlace)
                    mItem = PlacedMatrix(ReadTransform(oItem), mPlace, x1, y1, x2, y2)
                    sText = StringFromXML(Attr(oItem, "Text"))
                    h = oNav.Add_Document(sText, x2, y2, z1, HasTrans(mItem), mItem, Num(oItem, "PageWidth"), Num(oItem, "FontSize"), CShort(Val(Attr(oItem, "FontNumber"))), iClr, iWidth, iStyle, iLayer, sProps)
                Case "Block"
                    x1 = Num(oItem, "x") : y1 = Num(oItem, "y") : z1 = Num(oItem, "z") + dz
                    x2 = x1 : y2 = y1
                    LibMath.Transform2xy(x2, y2, mPlace)
                    ' The block's own matrix places its drawing; without a move of its own it sits
                    ' at the insertion point.
                    mItem = ReadTransform(oItem)
                    ' A Transform with a31 and a32 both 0 gets the insertion point here, even if
                    ' it rotates or scales.
                    If mItem(3, 1) = 0 And mItem(3, 2) = 0 Then
                        mItem(3, 1) = x1
                        mItem(3, 2) = y1
                    End If
                    ' Example: a block at (4, 0) with no Transform, under a placement move of (10,
                    ' 0), gets a move of (14, 0). A line from (1, 0) in the block's drawing then
                    ' lands at (15, 0).
                    mItem = Mul(mItem, mPlace)
                    nScale = ScaleOf(mItem)
                    ' Scale and angle come from the combined matrix. z1 already includes dz and
                    ' becomes the nested drawing's dz. The nested import's result is ignored and h
                    ' stays 0, so no key is set for it.
                    h = oNav.Add_CyrazoBlock(vbNullString, Attr(oItem, "BlockName"), x2, y2, z1, sProps, nScale, m_Math.GetTransformationAngle(mItem))
                    ' A block the control does not know is added as its drawing, item by item.
                    If h = 0 Then ImportDrawing(oRoot, Attr(oItem, "BlockName"), mItem, z1, iDepth + 1)
            End Select
            ' A key is set only when a handle was made and the Key attribute is not empty.
            If h <> 0 AndAlso Len(Attr(oItem, "Key")) <> 0 Then prgGlobals.oHandle(mIndex).oKeys.SetHandleKey(h, StringFromXML(Attr(oItem, "Key")))
        Next
        ' The result is True once the drawing was found, whatever any single Add_ returned.
        ImportDrawing = True
    End Function

End Class

' Writes drawing entities into the open DXF output, one group code line followed by one value
' line, covering raster images, points, closed polylines, boxes, filled solids, lines, circles and
' text. Most public writers do nothing when dxffl is 0. Each entity is written in a fixed order:
' the "  0" code and type name, then the optional DXF 2000 header from DxfPutEntity2000 or
' DxfPutVertex2000, then DxfPutLayerColor, then the geometry. Coordinates go through the DXfxyz
' helpers and DxfNb, which format them with sDxfNumber. The counter lDXFHandle is shared by every
' handle written, and m_DxfImageDef collects IMAGEDEF text for all images, which is written out
' elsewhere.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class cModCyrazo

	''' <summary>
	''' Writes an IMAGE entity and appends the matching IMAGEDEF object to m_DxfImageDef. Nothing is
	''' written when no file is open, when either size argument is 0, or when the image name is
	''' empty. The size written comes from the image file's pixel dimensions, not from pWidth and
	''' pHeight.
	''' </summary>
	Private Sub AddDXFImage(ByRef X As Single, ByRef Y As Single, ByRef pWidth As Single, ByRef pHeight As Single, ByRef sImageFile As String)
        Dim pxx As Integer
        Dim pxy As Integer

        Dim sImagePath As String

        If dxffl = 0 Then Exit Sub
        If pWidth = 0 Or pHeight = 0 Then Exit Sub
        If sImageFile = vbNullString Then Exit Sub

        ' The file is measured at a path built from m_DxfFile, but the IMAGEDEF records only the
        ' bare sImageFile name.
        sImagePath = prgSxd4.sTrimFPath(m_DxfFile) & sImageFile

        ' If the file is missing, GetPictureSizePixels returns before assigning, so pxx and pxy
        ' stay 0.
        GetPictureSizePixels(sImagePath, pxx, pxy)

        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "IMAGE")
        ' This first new handle belongs to the IMAGE entity. The second one, taken before code
        ' 340, is the IMAGEDEF handle, which is reused unchanged in the IMAGEDEF text below.
        ' Nothing may increment lDXFHandle between those two uses.
        lDXFHandle = lDXFHandle + 1
        PrintLine(dxffl, "  5")
        PrintLine(dxffl, Hex(lDXFHandle))
        PrintLine(dxffl, "330")
        PrintLine(dxffl, "1F")
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDbEntity")
        PrintLine(dxffl, "  8")
        PrintLine(dxffl, "0")
        PrintLine(dxffl, " 92")
        PrintLine(dxffl, "      140")
        PrintLine(dxffl, "310")
        PrintLine(dxffl, vbNullString)
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDbRasterImage")
        PrintLine(dxffl, " 90")
        PrintLine(dxffl, "        0")
        PrintLine(dxffl, " 10")
        PrintLine(dxffl, sDxfNumber(X))
        PrintLine(dxffl, " 20")
        PrintLine(dxffl, sDxfNumber(Y))
        PrintLine(dxffl, " 30")
        PrintLine(dxffl, "0.0")
        PrintLine(dxffl, " 11")
        ' The U vector length is 100 divided by the pixels per print unit, where 567 is about the
        ' number of twips in a centimetre. For example, with PrintUnit_MM = 1 and 15 twips per
        ' pixel, 567/15 = 37.8, so 100/37.8 gives about 2.6455. The V vector under code 22 is
        ' computed the same way from the vertical twips per pixel.
        PrintLine(dxffl, sDxfNumber((100 / ((oProp(avIndex).PrintUnit_MM * 567) / (VB6.TwipsPerPixelX())))))
        PrintLine(dxffl, " 21")
        PrintLine(dxffl, "0.0")
        PrintLine(dxffl, " 31")
        PrintLine(dxffl, "0.0")
        PrintLine(dxffl, " 12")
        PrintLine(dxffl, "0.0")
        PrintLine(dxffl, " 22")
        PrintLine(dxffl, sDxfNumber((100 / ((oProp(avIndex).PrintUnit_MM * 567) / (VB6.TwipsPerPixelY())))))
        PrintLine(dxffl, " 32")
        PrintLine(dxffl, "0.0")
        ' Codes 13 and 23 give the image size in pixels.
        PrintLine(dxffl, " 13")
        PrintLine(dxffl, sDxfNumber((pxx)))
        PrintLine(dxffl, " 23")
        PrintLine(dxffl, sDxfNumber((pxy)))
        PrintLine(dxffl, "340")
        lDXFHandle = lDXFHandle + 1
        PrintLine(dxffl, Hex(lDXFHandle))
        ' The fixed values that follow are display flags 7, clipping off, brightness 50, contrast
        ' 50, fade 0, then a rectangular clip boundary (type 1) with 2 vertices.
        PrintLine(dxffl, " 70")
        PrintLine(dxffl, "     7")
        PrintLine(dxffl, "280")
        PrintLine(dxffl, "     0")
        PrintLine(dxffl, "281")
        PrintLine(dxffl, "    50")
        PrintLine(dxffl, "282")
        PrintLine(dxffl, "    50")
        PrintLine(dxffl, "283")
        PrintLine(dxffl, "     0")
        PrintLine(dxffl, "360")
        PrintLine(dxffl, "200")
        PrintLine(dxffl, " 71")
        PrintLine(dxffl, "     1")
        PrintLine(dxffl, " 91")
        PrintLine(dxffl, "        2")
        ' The clip corners lie half a pixel outside the pixel centres. For a 640 by 480 image they
        ' run from (-0.5,-0.5) to (639.5,479.5).
        PrintLine(dxffl, " 14")
        PrintLine(dxffl, "-0.5")
        PrintLine(dxffl, " 24")
        PrintLine(dxffl, "-0.5")
        PrintLine(dxffl, " 14")
        PrintLine(dxffl, sDxfNumber((pxx - 0.5)))
        PrintLine(dxffl, " 24")
        PrintLine(dxffl, sDxfNumber((pxy - 0.5)))

        ' The IMAGEDEF is buffered rather than printed, because it belongs in a different part of
        ' the file from the entity. Its codes 10/20 repeat the pixel size.
        m_DxfImageDef = m_DxfImageDef & "  0" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "IMAGEDEF" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "  5" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & Hex(lDXFHandle) & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "102" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "{ACAD_REACTORS" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "330" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "210" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "330" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "213" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "330" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "215" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "102" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "}" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "330" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "1FC" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "100" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "AcDbRasterImageDef" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & " 90" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "        0" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "  1" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & sImageFile & vbNewLine
        m_DxfImageDef = m_DxfImageDef & " 10" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & sDxfNumber((pxx)) & vbNewLine
        m_DxfImageDef = m_DxfImageDef & " 20" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & sDxfNumber((pxy)) & vbNewLine
        m_DxfImageDef = m_DxfImageDef & " 11" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "0.0078125" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & " 21" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "0.0078125" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "280" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "     1" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "281" & vbNewLine
        m_DxfImageDef = m_DxfImageDef & "     0" & vbNewLine
    End Sub

    ''' <summary>
    ''' Stores the pixel size of a picture file into sWidth and sHeight and returns True once
    ''' measuring finishes. The function tries AVISize first. Otherwise it loads the file into an
    ''' auto-sized picture box, converting .ICO files through Icon.ToBitmap. If the picture box ends
    ''' up holding an image, that image's size is the one returned.
    ''' </summary>
    Private Function GetPictureSizePixels(ByRef sPictureFile As String, ByRef sWidth As Single, ByRef sHeight As Single) As Boolean
        Dim sWidthPix As Integer
        Dim sHeightPix As Integer
        On Error GoTo L0
        ' The function returns False here and leaves both outputs untouched when the path is not a
        ' file.
        If Not IsFile((sPictureFile)) Then Exit Function

        Dim FrmImgX As New FrmImageX
        If AVISize(sPictureFile, sWidthPix, sHeightPix) Then
            FrmImgX.Picture1.Width = sWidthPix
            FrmImgX.Picture1.Height = sHeightPix
            sWidth = sWidthPix
            sHeight = sHeightPix
        Else
            FrmImgX.Picture1.SizeMode = PictureBoxSizeMode.AutoSize
            If System.IO.Path.GetExtension(sPictureFile).ToUpper = ".ICO" Then
                Dim icFrm As New System.Drawing.Icon(sPictureFile)
                FrmImgX.Picture1.Image = icFrm.ToBitmap
                icFrm.Dispose()
            Else
                FrmImgX.Picture1.Load(sPictureFile)
            End If

        End If
        Dim imgG As Drawing.Graphics = FrmImgX.Picture1.CreateGraphics
        If FrmImgX.Picture1.Image IsNot Nothing Then
            sWidth = FrmImgX.Picture1.Image.Width
            sHeight = FrmImgX.Picture1.Image.Height
        End If
        imgG.Dispose()
        GetPictureSizePixels = True
' Both the success path and the error path reach this label, so the form and any loaded image are
' disposed either way. On success the printed error description is empty.
L0:
        Console.WriteLine(Err.Description)
        If FrmImgX.Picture1.Image IsNot Nothing Then FrmImgX.Picture1.Image.Dispose()
        FrmImgX.Dispose()

    End Function

	''' <summary>
	''' Writes one group code and its numeric value. Str adds a leading space for positive numbers,
	''' so nb = 10 gives "  10". This routine does not check dxffl itself.
	''' </summary>
	Public Sub DxfNb(ByRef nb As Short, ByRef X As Single)
		Dim sTempX As String
		PrintLine(dxffl, " " & Str(nb))
		sTempX = sDxfNumber(X)
		PrintLine(dxffl, sTempX)
	End Sub

	''' <summary>
	''' A POINT is the entity header plus one 10/20/30 coordinate.
	''' </summary>
	Public Sub DxfPOINT(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
        If dxffl = 0 Then Exit Sub
		PrintLine(dxffl, "  0")
		PrintLine(dxffl, "POINT")
		DxfPutEntity2000("AcDbPoint")
		DxfPutLayerColor()
		DXfxyz1(X, Y, z)
	End Sub
	''' <summary>
	''' Writes the primary point's X and Y under codes 10 and 20. DXfxyz1 adds Z under code 30.
	''' </summary>
	Public Sub DXfxy1(ByRef X As Single, ByRef Y As Single)
		Dim nb As Short
        If dxffl = 0 Then Exit Sub
		nb = 10
		DxfNb(nb, X)
		nb = 20
		DxfNb(nb, Y)
	End Sub
	Public Sub DXfxyz1(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
        If dxffl = 0 Then Exit Sub
		DXfxy1(X, Y)
		nb = 30
		DxfNb(nb, z)
	End Sub
	''' <summary>
	''' DXfxyz2, DXfxyz3 and DXfxyz4 write the second, third and fourth points under codes 11-13,
	''' 21-23 and 31-33. Entities that take several corners call them in that order.
	''' </summary>
	Public Sub DXfxyz2(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
        If dxffl = 0 Then Exit Sub
		nb = 11
		DxfNb(nb, X)
		nb = 21
		DxfNb(nb, Y)
		nb = 31
		DxfNb(nb, z)
	End Sub
	Public Sub DXfxyz3(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
        If dxffl = 0 Then Exit Sub
		nb = 12
		DxfNb(nb, X)
		nb = 22
		DxfNb(nb, Y)
		nb = 32
		DxfNb(nb, z)
	End Sub
	Public Sub DXfxyz4(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
        If dxffl = 0 Then Exit Sub
		nb = 13
		DxfNb(nb, X)
		nb = 23
		DxfNb(nb, Y)
		nb = 33
		DxfNb(nb, z)
	End Sub

    Public Sub DxfPolygon(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single)
        Dim maxI As Integer
        Dim i As Integer
        Dim StyleName As String

        maxI = UboundSngX(xV)
        If dxffl = 0 Or maxI = 0 Then Exit Sub
        StyleName = oModSxd2(avIndex).sLineStyleName(DxfStyle)

        If oProp(avIndex).OnlyLinesACADExportOn = False Then
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "POLYLINE")
            DxfPutEntity2000("AcDb3dPolyline")
            DxfPutLayerColor()
            PrintLine(dxffl, " 70")
            PrintLine(dxffl, "    1")
            PrintLine(dxffl, " 66")
            PrintLine(dxffl, "    1")
            If maxI >= 1 Then
                ' The polyline's own point carries only the elevation, taken from the first
                ' vertex.
                DXfxyz1(0, 0, zV(1))
            End If
            For i = 1 To maxI
                PrintLine(dxffl, "  0")
                PrintLine(dxffl, "VERTEX")
                DxfPutVertex2000()
                PutDXFLayerStyleColor(Layer, StyleName)
                DXfxyz1(xV(i), yV(i), zV(i))
            Next i
            ' SEQEND ends the vertex list. Its header has no subclass marker.
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "SEQEND")
            DxfPutEntity2000(vbNullString)
            DxfPutLayerColor()
        Else
            For i = 1 To maxI
                If i = maxI Then
                    DXFLine(xV(i), yV(i), zV(i), xV(1), yV(1), zV(1))
                Else
                    DXFLine(xV(i), yV(i), zV(i), xV(i + 1), yV(i + 1), zV(i + 1))
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Writes a four-corner outline visiting (x1,y1), (x1,y2), (x2,y2), (x2,y1). Z follows Y, so z1
    ''' pairs with y1 and z2 with y2. Both output modes use the same corner order.
    ''' </summary>
    Public Sub DxfBox(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        If dxffl = 0 Then Exit Sub
        Dim StyleName As String
        StyleName = oModSxd2(avIndex).sLineStyleName(DxfStyle)
        If oProp(avIndex).OnlyLinesACADExportOn = True Then
            DXFLine(x1, y1, z1, x1, y2, z2)
            DXFLine(x1, y2, z2, x2, y2, z2)
            DXFLine(x2, y2, z2, x2, y1, z1)
            DXFLine(x2, y1, z1, x1, y1, z1)
        Else

            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "POLYLINE")
            DxfPutEntity2000("AcDb3dPolyline")
            DxfPutLayerColor()
            PrintLine(dxffl, " 70")
            PrintLine(dxffl, "    1")
            PrintLine(dxffl, " 66")
            PrintLine(dxffl, "    1")
            DXfxyz1(0, 0, z1)
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "VERTEX")
            DxfPutVertex2000()
            PutDXFLayerStyleColor(Layer, StyleName)
            DXfxyz1(x1, y1, z1)
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "VERTEX")
            DxfPutVertex2000()
            PutDXFLayerStyleColor(Layer, StyleName)
            DXfxyz1(x1, y2, z2)
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "VERTEX")
            DxfPutVertex2000()
            PutDXFLayerStyleColor(Layer, StyleName)
            DXfxyz1(x2, y2, z2)
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "VERTEX")
            DxfPutVertex2000()
            PutDXFLayerStyleColor(Layer, StyleName)
            DXfxyz1(x2, y1, z1)
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "SEQEND")
            DxfPutEntity2000(vbNullString)
            DxfPutLayerColor()
        End If
    End Sub

	''' <summary>
	''' A SOLID fills its corners in the order 1, 2, 4, 3. Giving (x1,y1), (x1,y2), (x2,y1), (x2,y2)
	''' therefore fills a rectangle instead of a crossed shape.
	''' </summary>
	Public Sub DxfSolidBox(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        If dxffl = 0 Then Exit Sub
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "SOLID")
        DxfPutEntity2000("AcDbTrace")
        DxfPutLayerColor()
        DXfxyz1(x1, y1, z1)
        DXfxyz2(x1, y2, z2)
        DXfxyz3(x2, y1, z1)
        DXfxyz4(x2, y2, z2)
    End Sub
	''' <summary>
	''' The quadrilateral is split into triangles 1-2-3 and 3-4-1 along the 1-3 diagonal. Each
	''' triangle checks dxffl on its own.
	''' </summary>
	Public Sub DxfSolidRectangle(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single, ByRef x4 As Single, ByRef y4 As Single, ByRef z4 As Single)
		DxfSolidTriangle(x1, y1, z1, x2, y2, z2, x3, y3, z3)
		DxfSolidTriangle(x3, y3, z3, x4, y4, z4, x1, y1, z1)
	End Sub
	Public Sub DxfSolidTriangle(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef z3 As Single)
        If dxffl = 0 Then Exit Sub
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "SOLID")
        DxfPutEntity2000("AcDbTrace")
        DxfPutLayerColor()
        DXfxyz1(x1, y1, z1)
        DXfxyz2(x2, y2, z2)
        DXfxyz3(x3, y3, z3)
        ' Repeating the third corner as the fourth makes the SOLID a triangle.
        DXfxyz4(x3, y3, z3)
    End Sub

	Public Sub DXFLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        If dxffl = 0 Then Exit Sub
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "LINE")
        DxfPutEntity2000("AcDbLine")
        DxfPutLayerColor()
        ' The linetype scale under code 48 is written only when it differs from 1.
        If oProp(avIndex).LineStyleScale <> 1 Then
            PrintLine(dxffl, "  48")
            PrintLine(dxffl, sDxfNumber(oProp(avIndex).LineStyleScale))
        End If
		DXfxyz1(x1, y1, z1)
		DXfxyz2(x2, y2, z2)
	End Sub

    ''' <summary>
    ''' Writes the centre under codes 10/20/30 and the radius under code 40.
    ''' </summary>
    Public Sub dxfCIRCLE(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef r As Single)
        Dim nb As Short
        If dxffl = 0 Then Exit Sub
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "CIRCLE")
        DxfPutEntity2000("AcDbCircle")
        DxfPutLayerColor()
        DXfxyz1(X, Y, z)
        nb = 40
        DxfNb(nb, r)
    End Sub

    ''' <summary>
    ''' Writes the insertion point, height (40), text (1), rotation (50), width factor 1 (41) and
    ''' style (7). An empty style becomes "STANDARD", and because style is ByRef the caller's
    ''' variable changes too.
    ''' </summary>
    Public Sub DxfTEXT(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef ITEXT As String)
        Dim nb As Short
        If dxffl = 0 Then Exit Sub
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "TEXT")
        DxfPutEntity2000("AcDbText")
        DxfPutLayerColor()
        DXfxyz1(X, Y, z)
        nb = 40
        DxfNb(nb, h)
        PrintLine(dxffl, "  1")
        PrintLine(dxffl, ITEXT)
        nb = 50
        DxfNb(nb, theta)
        PrintLine(dxffl, "  41")
        PrintLine(dxffl, "1")
        PrintLine(dxffl, "  7")
        If VB.Len(style) = 0 Then
            style = "STANDARD"
        End If
        PrintLine(dxffl, style)
        ' In DXF 2000 output the TEXT entity repeats its AcDbText subclass marker after these
        ' groups.
        If IsDXF2000 = True Then
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbText")
        End If
    End Sub

    ''' <summary>
    ''' Writes only when IsDXF2000 is set, without checking dxffl. Each call takes the next handle,
    ''' written in hex (12 gives "C"), followed by a fixed owner value and the AcDbEntity marker.
    ''' The entity's own subclass marker is added only when a name is given.
    ''' </summary>
    Private Sub DxfPutEntity2000(ByVal sEntityClassName As String)
        If IsDXF2000 = False Then Exit Sub

        lDXFHandle = lDXFHandle + 1
        PrintLine(dxffl, "  5")
        PrintLine(dxffl, Hex(lDXFHandle))
        PrintLine(dxffl, "330")
        PrintLine(dxffl, "75")
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDbEntity")


        If sEntityClassName <> vbNullString Then
            PrintLine(dxffl, "100")
            PrintLine(dxffl, sEntityClassName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the same DXF 2000 header as DxfPutEntity2000, followed by the vertex and 3D polyline
    ''' vertex subclass markers that every VERTEX in DxfPolygon and DxfBox needs.
    ''' </summary>
    Private Sub DxfPutVertex2000()
        If IsDXF2000 = False Then Exit Sub
        lDXFHandle = lDXFHandle + 1
        PrintLine(dxffl, "  5")
        PrintLine(dxffl, Hex(lDXFHandle))
        PrintLine(dxffl, "330")
        PrintLine(dxffl, "75")
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDbEntity")
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDbVertex")
        PrintLine(dxffl, "100")
        PrintLine(dxffl, "AcDb3dPolylineVertex")
    End Sub

End Class

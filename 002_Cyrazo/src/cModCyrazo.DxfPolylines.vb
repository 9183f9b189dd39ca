' Writes drawing geometry as DXF group-code text to the open file number held in dxffl. It handles
' single arcs, buffered polyline segments and filled closed shapes. Several pieces of state are
' shared: Layer, the segment buffer PolyDataXYZ with its count CurPolyLine, and avIndex, which
' picks the per-document helper objects oMath, oProp, oModSxd2, oMemBMP and oMemWMF. Each entity
' writer first sets Layer, colour and style, writes entity records only when isBlock is 0, and
' then resets the caller's cclr to DrawClr. SetDxfPolyLine must run after the buffer has been
' filled; it clears the buffer once it has written it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports LibMath
Partial Friend Class cModCyrazo
	

    ''' <summary>
    ''' Returns True whenever a DXF file is open, even if isBlock is nonzero and no ARC record is
    ''' written. In that case only Layer, colour and style change, and cclr is still reset.
    ''' </summary>
    Public Function NearDXFArc(ByRef DrawLay As Short, ByRef isBlock As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef cclr As Short, ByRef DrawClr As Short, ByRef iStyle As Short) As Boolean
		Dim RadArc As Single
		Dim AngleStart As Single
		Dim AngleEnd As Single
		
		If dxffl Then
			' The radius comes only from the first point's plane distance to the centre, and z is
			' ignored. The second point adds only its angle, so if it lies at another distance the
			' arc still uses the first point's radius.
			oMath(avIndex).Distance(x1, y1, xc, yc, RadArc)
            ' Both angles are measured from the endpoint to the centre, in whatever unit
            ' LineInclination returns. They feed codes 50 and 51 unchanged.
            oMath(avIndex).LineInclination(x1, y1, xc, yc, AngleStart)
            oMath(avIndex).LineInclination(x2, y2, xc, yc, AngleEnd)

            Layer = oProp(avIndex).GetLayerName(DrawLay)
            SetDxfColor(cclr)
            SetDxfStyle(iStyle)
			If isBlock = 0 Then
				PrintLine(dxffl, "  0")
                PrintLine(dxffl, "ARC")

                DxfPutEntity2000("AcDbCircle")
                DxfPutLayerColor()

                DXfxyz1(xc, yc, zc)
                ' Under the DXF ARC layout, code 40 holds the radius, 50 the start angle and 51
                ' the end angle.
                DxfNb(40, RadArc)
                DxfNb(50, AngleStart)
                DxfNb(51, AngleEnd)

            End If
            ' Hands the caller back its drawing colour, so a colour applied for this entity does
            ' not carry over to the next one.
            cclr = DrawClr
			NearDXFArc = True
		End If
		
	End Function
    ''' <summary>
    ''' Rewrites the caller's flag values in place; values other than those tested leave every
    ''' argument unchanged.
    ''' </summary>
    Public Sub NearEndPLine(ByRef endpointon As Short, ByRef intersecon As Short, ByRef energty As Short, ByRef OnlyCircleOn As Short)
        ' This test runs before the reassignments below, so an endpointon value of 6 or 7 set here
        ' never sets intersecon in the same call.
        If endpointon = 5 Then intersecon = 1

        If energty = 64 Then
            OnlyCircleOn = 1
            endpointon = 6
        End If

        If energty = 66 Then
            OnlyCircleOn = 1
            endpointon = 7
        End If

	End Sub

	''' <summary>
	''' Erases one character on the command line and moves the cursor column inpcomx back. At the
	''' last column, cmndlinew + cmndlx0 - 1, the cell under the cursor may still hold a character.
	''' </summary>
	Public Sub NearBackSpace(ByRef inpcomx As Short, ByRef inpcomy As Short, ByRef ena1 As Short, ByRef cmndlinew As Short, ByRef cmndlx0 As Short)
        Dim herr, ohh As String
        herr = Chr(32)
        ' With cmndlx0 = 10 and cmndlinew = 20 the last column is 29. If the cell there already
        ' shows a space, the cursor steps back to 28 and that cell is blanked; otherwise cell 29
        ' is blanked and the cursor stays put.
        If inpcomx = cmndlinew + cmndlx0 - 1 Then
            ohh = herr
            ' ohh is preset to a space before scrgetb is asked to fill it, so the comparison below
            ' sees a space unless a character is read back.
            scrgetb(ohh, inpcomx, inpcomy, ena1)
            If ohh = herr Then inpcomx = inpcomx - 1
            scrdspb(herr, inpcomx, inpcomy, mauro)
        Else
            inpcomx = inpcomx - 1
            scrdspb(herr, inpcomx, inpcomy, mauro)
        End If
        herr = Nothing
		ohh = Nothing
	End Sub

	''' <summary>
	''' Each buffer column i holds one segment: rows 1 to 3 are its start x, y, z and rows 4 to 6
	''' its end x, y, z. Segments that join end to start are written as one 3D POLYLINE; otherwise
	''' each one goes out as a separate line.
	''' </summary>
	Public Sub SetDxfPolyLine(ByRef isBlock As Short, ByRef DrawPax As Short, ByRef DrawLay As Short, ByRef cclr As Short, ByRef DrawClr As Short)

        Dim xLF As Single
        Dim i, m As Short
        Dim yLF As Single


        ' Trims or creates the buffer to exactly CurPolyLine columns before any indexing. An empty
        ' buffer leaves here, before finPoly, so in that case cclr is not reset.
        ReDim Preserve PolyDataXYZ(6, CurPolyLine)
        If CurPolyLine = 0 Then Exit Sub
        Layer = oProp(avIndex).GetLayerName(DrawLay)

        SetDxfColor(cclr)
        SetDxfStyle(CurPolyLineStyle)

        ' When IsContPolyline reports True, the buffer is written in its stored order as one
        ' chain, with no reordering.
        Dim isContino As Boolean = IsContPolyline()

        Dim sNameType As String
        Dim PolyDataXyzProv(,) As Single
        Dim contador As Integer
        Dim marca() As Boolean
        Dim createnewpoly As Boolean


        If isBlock = 0 Then

            Dim xtis1, xtis2 As Single

            Dim xmet, ymet, z1, zc As Single

doContino:
            ' This label is entered a second time after the chaining pass below has rebuilt the
            ' buffer into end-to-start order.
            If isContino Then

                sNameType = oModSxd2(avIndex).sLineStyleName(CurPolyLineStyle)

                ' In line-only export mode the chain becomes separate lines joining successive
                ' segment starts. For A-B, B-C, C-D that gives A-B and B-C, and the last segment
                ' is written from its own start to its own end, C-D.
                If oProp(avIndex).OnlyLinesACADExportOn Then

                    If CurPolyLine = 1 Then
                        DXFLine(PolyDataXYZ(1, 1), _
                                PolyDataXYZ(2, 1), _
                                PolyDataXYZ(3, 1), _
                                PolyDataXYZ(4, 1), _
                                PolyDataXYZ(5, 1), _
                                PolyDataXYZ(6, 1))

                    Else

                        For i = 1 To CurPolyLine - 1
                            DXFLine(PolyDataXYZ(1, i), _
                                    PolyDataXYZ(2, i), _
                                    PolyDataXYZ(3, i), _
                                    PolyDataXYZ(1, i + 1), _
                                    PolyDataXYZ(2, i + 1), _
                                    PolyDataXYZ(3, i + 1))
                        Next i
                        DXFLine(PolyDataXYZ(1, CurPolyLine), _
                                    PolyDataXYZ(2, CurPolyLine), _
                                    PolyDataXYZ(3, CurPolyLine), _
                                    PolyDataXYZ(4, CurPolyLine), _
                                    PolyDataXYZ(5, CurPolyLine), _
                                    PolyDataXYZ(6, CurPolyLine))
                    End If
                Else

                    PrintLine(dxffl, "  0")
                    PrintLine(dxffl, "POLYLINE")
                    ' The POLYLINE header carries code 66 = 1, which in DXF means VERTEX records
                    ' follow. Its location is 0,0 with the first segment's start z as elevation.
                    DxfPutEntity2000("AcDb3dPolyline")
                    PutDXFLayerStyleColor(Layer, sNameType)

                    PrintLine(dxffl, "  66")
                    PrintLine(dxffl, "    1")

                    If CurPolyLine >= 1 Then DXfxyz1(0, 0, PolyDataXYZ(3, 1))

                    ' Writes one VERTEX per segment start, plus one for the last segment's end. N
                    ' segments give N+1 vertices, so A-B, B-C, C-D gives A, B, C, D.
                    For i = 1 To CurPolyLine
                        PrintLine(dxffl, "  0")
                        PrintLine(dxffl, "VERTEX")

                        DxfPutVertex2000()
                        PutDXFLayerStyleColor(Layer, sNameType)

                        xtis2 = PolyDataXYZ(1, i)
                        xtis1 = PolyDataXYZ(2, i)
                        z1 = PolyDataXYZ(3, i)


                        DXfxyz1(xtis2, xtis1, z1)

                        If i = CurPolyLine Then
                            PrintLine(dxffl, "  0")
                            PrintLine(dxffl, "VERTEX")

                            DxfPutVertex2000()
                            PutDXFLayerStyleColor(Layer, sNameType)
                            xtis2 = PolyDataXYZ(4, i)
                            xtis1 = PolyDataXYZ(5, i)
                            z1 = PolyDataXYZ(6, i)


                            DXfxyz1(xtis2, xtis1, z1)
                        End If

                    Next i

                    ' SEQEND closes the vertex list. Colour and style are then applied again for
                    ' whatever the caller writes next.
                    PrintLine(dxffl, "  0")
                    PrintLine(dxffl, "SEQEND")

                    DxfPutEntity2000("")
                    SetDxfColor(cclr)
                    SetDxfStyle(CurPolyLineStyle)
                End If
                ' Goes straight to the cleanup, which empties the buffer.
                GoTo finPoly
            End If



            ' Chaining needs at least two segments; a single segment is written by the per-segment
            ' path.
            If CurPolyLine <= 1 Then GoTo skipPolyTest
            createnewpoly = True
            ' PolyDataXyzProv receives the segments in chain order, and contador counts how many
            ' have been placed. marca flags segments already placed, so none is used twice.
            ReDim PolyDataXyzProv(6, CurPolyLine)
            PolyDataXyzProv = PolyDataXYZ.Clone
            ReDim marca(CurPolyLine)
            i = 1
30:         If marca(i) = False Then
                xmet = PolyDataXYZ(1, i)
                ymet = PolyDataXYZ(2, i)
                z1 = PolyDataXYZ(3, i)
                xLF = PolyDataXYZ(4, i)
                yLF = PolyDataXYZ(5, i)
                zc = PolyDataXYZ(6, i)
                For m = 1 To CurPolyLine
                    If (marca(m) = False) And (i <> m) Then

                        'verifico si el final de esta polyline es  el inicio de
                        '          la polyline m
                        '         En caso de si, dejar como inicio de la nueva polyline
                        '          a los datos del inicio de la polyline m
                        '          Pero consevar el final de la polyline en anlisis

                        If xLF = PolyDataXYZ(4, m) And yLF = PolyDataXYZ(5, m) And zc = PolyDataXYZ(6, m) Then

                            ' If segment m ends where segment i ends, m is reversed in place in
                            ' the buffer so that its start now meets i's end. Later tests see the
                            ' reversed segment.
                            Swap(PolyDataXYZ(1, m), PolyDataXYZ(4, m))
                            Swap(PolyDataXYZ(2, m), PolyDataXYZ(5, m))
                            Swap(PolyDataXYZ(3, m), PolyDataXYZ(6, m))
                        End If


                        ' Endpoints must match exactly as Single values; coordinates that differ
                        ' by rounding do not link. On a match, i is stored at slot contador and
                        ' the walk continues from m.
                        If (xLF = PolyDataXYZ(1, m)) And (yLF = PolyDataXYZ(2, m)) And (zc = PolyDataXYZ(3, m)) Then
                            contador = contador + 1
                            PolyDataXyzProv(1, contador) = xmet
                            PolyDataXyzProv(2, contador) = ymet
                            PolyDataXyzProv(3, contador) = z1
                            PolyDataXyzProv(4, contador) = xLF
                            PolyDataXyzProv(5, contador) = yLF
                            PolyDataXyzProv(6, contador) = zc
                            marca(i) = True
                            i = m
                            GoTo 30
                        End If

                    End If

                Next m

                ' No successor was found. If every other segment is already placed, i is the last
                ' one and is stored only if one of its ends meets the first stored start. An open
                ' chain such as A-B, B-C stops at N-1 and falls through to separate lines.
                If contador = CurPolyLine - 1 Then    'cierra el circulo
                    ' If i's start touches the chain's first start, i is flipped so that its end
                    ' is the end tested against that point below.
                    If (xmet = PolyDataXyzProv(1, 1)) And (ymet = PolyDataXyzProv(2, 1)) And (z1 = PolyDataXyzProv(3, 1)) Then
                        Swap(xmet, xLF)
                        Swap(ymet, yLF)
                        Swap(z1, zc)
                    End If

                    If (xLF = PolyDataXyzProv(1, 1)) And (yLF = PolyDataXyzProv(2, 1)) And (zc = PolyDataXyzProv(3, 1)) Then
                        contador = contador + 1
                        PolyDataXyzProv(1, contador) = xmet
                        PolyDataXyzProv(2, contador) = ymet
                        PolyDataXyzProv(3, contador) = z1
                        PolyDataXyzProv(4, contador) = xLF
                        PolyDataXyzProv(5, contador) = yLF
                        PolyDataXyzProv(6, contador) = zc
                        marca(i) = True

                    End If

                End If
                createnewpoly = False

            End If

            If createnewpoly And (contador < CurPolyLine) Then GoTo 30
            ' Reordering is used only when every segment was placed. In that case the reordered
            ' copy replaces the buffer and is written through the continuous path.
            If contador <> CurPolyLine Then GoTo skipPolyTest
            isContino = True
            PolyDataXYZ = PolyDataXyzProv
            GoTo doContino
skipPolyTest:


            ' Fallback: each buffered segment goes out on its own through NearDXFline, in stored
            ' order, including any reversals made by the chaining pass.
            For i = 1 To CurPolyLine

                xmet = PolyDataXYZ(1, i)
                ymet = PolyDataXYZ(2, i)
                z1 = PolyDataXYZ(3, i)
                xLF = PolyDataXYZ(4, i)
                yLF = PolyDataXYZ(5, i)
                zc = PolyDataXYZ(6, i)

                NearDXFline(DrawLay, isBlock, xmet, ymet, z1, xLF, yLF, zc, cclr, DrawClr, CurPolyLineStyle)
            Next i
        End If
' Reached from both paths, and directly when isBlock is nonzero, in which case the buffered
' segments are discarded unwritten. The next polyline always starts from an empty buffer.
finPoly:
        CurPolyLine = 0

        PolyDataXYZ = Nothing

        PolyDataXyzProv = Nothing

        cclr = DrawClr

    End Sub

	Public Function DxfShapePolyline(ByVal iShapeCnt As Short, ByRef DrawLay As Short, ByRef isBlock As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef cclr As Short, ByRef DrawClr As Short, ByRef iLineStyle As Short, ByRef ShapeT As CyrazoFill_t) As Boolean

		Dim m As Integer
		Dim i As Integer
		Dim xLF As Single
		Dim yLF As Single
		Dim sName, sNameType, sPattern As String
        Dim j As Integer
        Dim lInd As Integer
        Dim dAngle(), dXOrigin(), dYOrigin(), dDistance(), dDistance1() As Single
        Dim aDashes() As Object
        Dim iCnt As Integer
        Dim dScale, dAngle1 As Single
        Dim xstring As String
        Dim x4(3), y4(3) As Single

        Dim uvSoliddet() As Short

        Dim Polyz As Boolean
        Dim test As Short
		Dim DXFName As String
        Dim xVert(), yVert(), zVert() As Single
        Dim xcentc, ycentc, zc As Single

        ' Resume Next makes any runtime error skip the failing statement and carry on. A bad index
        ' or a failing helper therefore drops part of the output instead of stopping the export.
        On Error GoTo errHandler


		Dim xhat, yhat As Single

		Dim dXform As Win.XFORM
		Dim xByte() As Byte

		If dxffl = 0 Then Exit Function

		' Needs an open file and at least three vertices on input.
		If iShapeCnt <= 2 Then Exit Function


        ' The count returned by ExtractSameVertices replaces iShapeCnt, and the filtered points
        ' land in xVert, yVert and zVert.
        iShapeCnt = ExtractSameVertices(xV, yV, zV, xVert, yVert, zVert, ShapeT, True, avIndex)

        ' Polyz becomes True only when a centre can be computed and lies inside the outline. Only
        ' then are shapes with more than three vertices filled, as a fan of triangles around that
        ' centre.
        If oMath(avIndex).VerticesCenter(xVert, yVert, xcentc, ycentc) Then
            If oMath(avIndex).PointInVertices(xcentc, ycentc, xVert, yVert) Then Polyz = True
        End If

        ' The last extracted vertex is dropped. A shape left with two or fewer vertices is not
        ' written at all.
        iShapeCnt = iShapeCnt - 1
        If iShapeCnt <= 2 Then Exit Function
        ReDim Preserve xVert(iShapeCnt), yVert(iShapeCnt), zVert(iShapeCnt)
        ' uvSoliddet(i) records whether the triangle between edge i and the centre was written: 1
        ' if written, 0 if rejected.
        ReDim uvSoliddet(iShapeCnt)

        Layer = oProp(avIndex).GetLayerName(DrawLay)

        SetDxfColor(cclr)
        SetDxfStyle(iLineStyle)
        sNameType = oModSxd2(avIndex).sLineStyleName(iLineStyle)

        If isBlock = 0 Then

            ' Type 0 fills directly. Other types go to Label1, which jumps back here only for a
            ' hatch pattern named SOLID.
            If ShapeT.iType <> 0 Then GoTo Label1
dofinsolid:
            SetDxfColor(ShapeT.iInForeColor)
            If iShapeCnt = 3 Then
                DxfSolidTriangle(xVert(1), yVert(1), zVert(1), xVert(2), yVert(2), zVert(2), xVert(3), yVert(3), zVert(3))
            Else
                ' When the centre is not inside the outline, a shape with more than three vertices
                ' gets no fill, only the outline below.
                If Polyz Then
                    ' zc starts at 0 and averages the vertex heights. With z values 0, 0, 3, 3 it
                    ' becomes 1.5, and that height is used for the centre in every triangle.
                    For i = 1 To iShapeCnt
                        zc = zc + zVert(i) / iShapeCnt
                    Next i
                    ' For edge i to i+1, both sides running from its endpoints to the centre are
                    ' tested against every outline edge, with j wrapping the last edge to vertex
                    ' 1. A result of 3 from InterSectLinesX rejects that triangle.
                    For i = 1 To iShapeCnt - 1
                        x4(1) = xVert(i) : y4(1) = yVert(i)
                        x4(2) = xVert(i + 1) : y4(2) = yVert(i + 1)
                        x4(3) = xcentc : y4(3) = ycentc
                        uvSoliddet(i) = 1

                        For m = 1 To iShapeCnt
                            j = m + 1
                            If m = iShapeCnt Then j = 1
                            test = 0

                            oMath(avIndex).InterSectLinesX(xVert(m), yVert(m), xVert(j), yVert(j), x4(1), y4(1), x4(3), y4(3), xhat, yhat, test)
                            If test = 3 Then
                                uvSoliddet(i) = 0
                                Exit For
                            End If
                            test = 0

                            oMath(avIndex).InterSectLinesX(xVert(m), yVert(m), xVert(j), yVert(j), x4(2), y4(2), x4(3), y4(3), xhat, yhat, test)
                            If test = 3 Then
                                uvSoliddet(i) = 0
                                Exit For
                            End If
                        Next m

                        If uvSoliddet(i) = 1 Then DxfSolidTriangle(xVert(i), yVert(i), zVert(i), xVert(i + 1), yVert(i + 1), zVert(i + 1), xcentc, ycentc, zc)


                    Next i
                    ' The closing edge from the last vertex back to vertex 1 gets the same test,
                    ' unless those two points coincide.
                    If Not oMath(avIndex).IsSamePoint(xVert(iShapeCnt), yVert(iShapeCnt), xVert(1), yVert(1)) Then
                        x4(1) = xVert(iShapeCnt) : y4(1) = yVert(iShapeCnt)
                        x4(2) = xVert(1) : y4(2) = yVert(1)
                        x4(3) = xcentc : y4(3) = ycentc
                        uvSoliddet(iShapeCnt) = 1

                        For m = 1 To iShapeCnt
                            j = m + 1
                            If m = iShapeCnt Then j = 1
                            test = 0

                            oMath(avIndex).InterSectLinesX(xVert(m), yVert(m), xVert(j), yVert(j), x4(1), y4(1), x4(3), y4(3), xhat, yhat, test)
                            If test = 3 Then
                                uvSoliddet(iShapeCnt) = 0
                                Exit For
                            End If
                            test = 0

                            oMath(avIndex).InterSectLinesX(xVert(m), yVert(m), xVert(j), yVert(j), x4(2), y4(2), x4(3), y4(3), xhat, yhat, test)
                            If test = 3 Then
                                uvSoliddet(iShapeCnt) = 0
                                Exit For
                            End If
                        Next m

                        If uvSoliddet(iShapeCnt) = 1 Then DxfSolidTriangle(xVert(iShapeCnt), yVert(iShapeCnt), zVert(iShapeCnt), xVert(1), yVert(1), zVert(1), xcentc, ycentc, zc)

                    End If

                    ' Second pass over rejected edges. When edge i and edge i+1 were both
                    ' rejected, they are covered by triangle i, i+2, i+1 and triangle i, i+2,
                    ' centre. Marking i+1 as done keeps it from being paired again.
                    For i = 1 To iShapeCnt
                        If uvSoliddet(i) = 0 Then

                            If i = iShapeCnt Then
                                If uvSoliddet(1) = 0 Then
                                    DxfSolidTriangle(xVert(i), yVert(i), zVert(i), xVert(2), yVert(2), zVert(2), xVert(1), yVert(1), zVert(1))
                                    DxfSolidTriangle(xVert(i), yVert(i), zVert(i), xVert(2), yVert(2), zVert(2), xcentc, ycentc, zc)
                                    uvSoliddet(1) = 1
                                End If
                            Else
                                If uvSoliddet(i + 1) = 0 Then
                                    j = i + 2
                                    ' The index wraps past the end. With five vertices and i = 4,
                                    ' j becomes 6 - 5 = 1.
                                    If j > iShapeCnt Then j = j - iShapeCnt
                                    DxfSolidTriangle(xVert(i), yVert(i), zVert(i), xVert(j), yVert(j), zVert(j), xVert(i + 1), yVert(i + 1), zVert(i + 1))
                                    DxfSolidTriangle(xVert(i), yVert(i), zVert(i), xVert(j), yVert(j), zVert(j), xcentc, ycentc, zc)
                                    uvSoliddet(i + 1) = 1
                                End If
                            End If
                        End If

                    Next i

                End If

            End If
            ' Every fill path then draws the outline at Label2.
            GoTo Label2

Label1:
            ' A hatch pattern is filled only when its name reads SOLID, compared in upper case.
            ' Any other pattern, or a failed lookup, gets the outline alone.
            If ShapeT.iType = 6 Then
                sPattern = ShapeT.sPattern
                If GetAcadPatData(sPattern, sName, xstring, dScale, dAngle1, iCnt, dAngle, dXOrigin, dYOrigin, dDistance, dDistance1, aDashes) Then
                    If UCase(sName) = "SOLID" Then GoTo dofinsolid
                End If
                GoTo Label2
            End If

            ' Types 255 and 5 read image bytes from the WMF store, and types 254 and 4 read them
            ' from the BMP store. For 255 and 254 the resolved name falls back to sPattern when it
            ' is empty or not stored. A successful CreateDXFJPGLink ends the function without
            ' writing the outline or resetting cclr.
            If ShapeT.iType = 255 Or ShapeT.iType = 254 Or ShapeT.iType = 4 Or ShapeT.iType = 5 Then
                If ShapeT.iType = 255 Then
                    GetShapePatternData(ShapeT.sPattern, DXFName, dXform)
                    If DXFName = "" Then DXFName = ShapeT.sPattern
                    If Not oMemWMF(avIndex).ExistData(sWMFId(DXFName), lInd) Then DXFName = ShapeT.sPattern
                    If oMemWMF(avIndex).PopData(sWMFId(DXFName), xByte) Then
                        If CreateDXFJPGLink(DXFName, xVert, yVert, ShapeT, xByte) Then Exit Function
                    End If
                    GoTo Label2
                End If

                If ShapeT.iType = 254 Then
                    GetShapePatternData(ShapeT.sPattern, DXFName, dXform)
                    If DXFName = "" Then DXFName = ShapeT.sPattern
                    If Not oMemBMP(avIndex).ExistData(sBMPId(DXFName), lInd) Then DXFName = ShapeT.sPattern
                    If oMemBMP(avIndex).PopData(sBMPId(DXFName), xByte) Then
                        If CreateDXFJPGLink(DXFName, xVert, yVert, ShapeT, xByte) Then Exit Function
                    End If
                    GoTo Label2
                End If

                If ShapeT.iType = 4 Then
                    If oMemBMP(avIndex).PopData(sBMPId(ShapeT.sPattern), xByte) Then
                        If CreateDXFJPGLink(ShapeT.sPattern, xVert, yVert, ShapeT, xByte) Then Exit Function
                    End If
                    GoTo Label2
                End If

                If ShapeT.iType = 5 Then
                    If oMemWMF(avIndex).PopData(sWMFId(ShapeT.sPattern), xByte) Then
                        If CreateDXFJPGLink(ShapeT.sPattern, xVert, yVert, ShapeT, xByte) Then Exit Function
                    End If
                End If
            End If

Label2:

            ' The outline uses the caller's colour again, since the fill may have applied
            ' ShapeT.iInForeColor.
            SetDxfColor(cclr)
            If oProp(avIndex).OnlyLinesACADExportOn Then
                ' In line-only export mode the outline becomes N lines, with the last one joining
                ' vertex N back to vertex 1.
                For i = 1 To iShapeCnt
                    If i = iShapeCnt Then
                        DXFLine(xVert(i), _
                                yVert(i), _
                                zVert(i), _
                                xVert(1), _
                                yVert(1), _
                                zVert(1))
                    Else
                        DXFLine(xVert(i), _
                                yVert(i), _
                                zVert(i), _
                                xVert(i + 1), _
                                yVert(i + 1), _
                                zVert(i + 1))
                    End If
                Next i
            Else

                PrintLine(dxffl, "  0")
                PrintLine(dxffl, "POLYLINE")
                DxfPutEntity2000("AcDb3dPolyline")
                PutDXFLayerStyleColor(Layer, sNameType)

                PrintLine(dxffl, " 66")
                PrintLine(dxffl, "    1")

                If iShapeCnt >= 1 Then DXfxyz1(0, 0, zVert(1))

                ' Writes N vertices, then vertex 1 again, so the 3D polyline closes on itself.
                ' With four vertices the order is 1, 2, 3, 4, 1.
                For i = 1 To iShapeCnt
                    yLF = yVert(i)
                    xLF = xVert(i)
                    zc = zVert(i)

                    PrintLine(dxffl, "  0")
                    PrintLine(dxffl, "VERTEX")
                    DxfPutVertex2000()
                    PutDXFLayerStyleColor(Layer, sNameType)

                    DXfxyz1(xLF, yLF, zc)

                    If i = iShapeCnt Then
                        yLF = yVert(1)
                        xLF = xVert(1)
                        zc = zVert(1)

                        PrintLine(dxffl, "  0")
                        PrintLine(dxffl, "VERTEX")

                        DxfPutVertex2000()
                        PutDXFLayerStyleColor(Layer, sNameType)

                        DXfxyz1(xLF, yLF, zc)
                    End If
                Next i

                PrintLine(dxffl, "  0")
                PrintLine(dxffl, "SEQEND")
                DxfPutEntity2000("")
                SetDxfColor(cclr)
                SetDxfStyle(iLineStyle)
            End If
        End If

        ' The fill and outline paths both end here, handing the caller back its drawing colour.
        cclr = DrawClr

        Exit Function

' Resumes at the statement after the one that failed.
errHandler:
        Resume Next
    End Function
End Class

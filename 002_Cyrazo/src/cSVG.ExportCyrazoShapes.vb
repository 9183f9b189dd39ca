' Writes drawing shapes into an SVG document. AddCyrazoShape picks an output by the shape's fill
' type first and then by its vertex count, producing an image, text, point, line, polygon or
' polyline element. CreateJPGLink turns embedded picture bytes into an image reference: it reuses
' a jpg, png or gif that already sits beside the SVG file, or else converts the bytes to a JPG in
' an "_svg_images" folder. PushPolyLineVertices and AddCyrazoPolyline share PolyDataXYZ,
' CurPolyLine and fContinuePolyline, so segments must be pushed with counts 1, 2, 3… before
' AddCyrazoPolyline writes them and resets that state. The Begin and End methods write opening and
' closing <a> and <g> tags to m_Fr and widen or narrow the m_Tab indent, so each Begin call needs
' a matching End call.
Imports System.IO
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cSVG
#Region "SVG File decl"

   Public Function AddCyrazoShape(ByRef sId As String, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeT As CyrazoFill_T, _
                              ByRef MyClr As Integer, _
                              ByRef iDrawWidth As Short, _
                              ByRef iLineStyle As Short, _
                              ByRef myIndex As Integer) As Boolean

      Dim i As Integer, l As Integer
      Dim UpperLeftX As Single, UpperLeftY As Single, LowerRightX As Single, LowerRightY As Single, tLen As Single
      Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
      Dim sTxt As String, sFont As String, sChars As String
      Dim lSize As Integer, lWeight As Integer, iAngle As Single, rHeightByWidth As Single
      Dim bBold As Boolean, bItalic As Boolean, bUnderline As Boolean, bStrikeThru As Boolean
      Dim EndAngleX As Single, EndAngleY As Single
      Dim fHollow As Boolean, bNoFill As Boolean
      Dim bStreamCap As Boolean, bNoStroke As Boolean
      Dim myFrColor As Integer, myStroke As Short, fColor As Integer
      Dim bFrColorTrans As Boolean, iExpand As Single
      Dim byteArray() As Byte
      Dim oXForm As Win.XFORM
      Dim LineFeed As Single
      Dim sPattern As String

      ' Line spacing falls back to 0.3 when the stored height is not positive; it is used only by
      ' the z-order shift of text shapes.
      LineFeed = prgGlobals.oProp(avIndex).TextInitHeight
      If LineFeed <= 0 Then LineFeed = 0.3

      myStroke = iDrawWidth
      ' The booleans filled here decide, further down, whether a shape becomes a filled polygon or
      ' an open polyline.
      prgSxd4.DescriptFlags(ShapeT.lFlags, bNoStroke, bNoFill, bFrColorTrans, fHollow, bStreamCap)
      myFrColor = MyClr
      ' Vertices are 1-based and i is the last index, so nothing is written when i is 0 or less.
      ' The type tests come before the vertex-count tests, so a type 255 shape with two vertices
      ' still becomes an image, not a line.
      i = LibGen.UboundSngX(ShapeX)
      If i > 0 Then
         myFrColor = MyClr
         ' The pattern is first resolved through GetShapePatternData. The raw ShapeT.sPattern is
         ' used instead when that result is empty or has no entry in the WMF store. None of the
         ' image branches assign the function result.
         If ShapeT.iType = 255 Then     'WMF
            Call prgSxd4.GetShapePatternData(ShapeT.sPattern, sPattern, oXForm)
            If sPattern = vbNullString Then sPattern = ShapeT.sPattern
            If prgGlobals.oMemWMF(avIndex).ExistData(prgSxd4.sWMFId(sPattern), l) = False Then sPattern = ShapeT.sPattern
            If prgGlobals.oMemWMF(avIndex).PopData(prgSxd4.sWMFId(sPattern), byteArray) Then
               Call CreateJPGLink(sId, sPattern, ShapeX, ShapeY, ShapeT, byteArray)
            End If
         ElseIf ShapeT.iType = 254 Then     'BMP
            Call prgSxd4.GetShapePatternData(ShapeT.sPattern, sPattern, oXForm)
            If sPattern = vbNullString Then sPattern = ShapeT.sPattern
            If prgGlobals.oMemBMP(avIndex).ExistData(prgSxd4.sBMPId(sPattern), l) = False Then sPattern = ShapeT.sPattern
            If prgGlobals.oMemBMP(avIndex).PopData(prgSxd4.sBMPId(sPattern), byteArray) Then
               Call CreateJPGLink(sId, sPattern, ShapeX, ShapeY, ShapeT, byteArray)
            End If
         ElseIf ShapeT.iType = 4 Then    'BMP
            If prgGlobals.oMemBMP(avIndex).PopData(prgSxd4.sBMPId(ShapeT.sPattern), byteArray) Then
               Call CreateJPGLink(sId, ShapeT.sPattern, ShapeX, ShapeY, ShapeT, byteArray)
            End If
         ElseIf ShapeT.iType = 5 Then     'WMF
            If prgGlobals.oMemWMF(avIndex).PopData(prgSxd4.sWMFId(ShapeT.sPattern), byteArray) Then
               Call CreateJPGLink(sId, ShapeT.sPattern, ShapeX, ShapeY, ShapeT, byteArray)
            End If
         ElseIf ShapeT.iType = 10 Then
            'SVG gradients
            sPattern = ShapeT.sPattern
            ' fColor has not been assigned on this path, so AddPolygon receives 0 as the fill
            ' color here.
            Dim fOpacity As Single
            fOpacity = prgSxd4.GetPatternOpacity(sPattern)
            AddCyrazoShape = AddPolygon(sId, sPattern, ShapeX, ShapeY, fColor, myFrColor, myStroke, iLineStyle, fOpacity)
         ElseIf ShapeT.iType = 11 Then
            'skip
         ElseIf ShapeT.iType = 8 Then
            'Center Text shapes
            sTxt = ShapeT.sPattern
            ' Type 11 shapes produce no output. For type 8 text shapes the pattern string holds
            ' the font and text data. Nothing is drawn when no font name comes back, and at least
            ' four vertices are needed.
            Call prgGlobals.oModSxd2(myIndex).GetPatternStringTextData(sTxt, sFont, sChars, lSize, lWeight, bItalic, bUnderline, bStrikeThru, rHeightByWidth, iExpand)
            If Len(sFont) Then
               ' Angles are measured from vertex 1 towards vertices 4, 3 and 2. Only the angle
               ' towards vertex 4 becomes the text rotation, and it is brought below 360 by one
               ' subtraction.
               prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(4), ShapeY(4), ShapeX(1), ShapeY(1), EndAngleY)
               prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(3), ShapeY(3), ShapeX(1), ShapeY(1), EndAngleX)
               prgGlobals.oModSxd1(myIndex).FindRealAngle(ShapeX(2), ShapeY(2), ShapeX(1), ShapeY(1), iAngle)

               If EndAngleY >= 360 Then EndAngleY = EndAngleY - 360

               UpperLeftX = ShapeX(1) : UpperLeftY = ShapeY(1)
               LowerRightX = ShapeX(2) : LowerRightY = ShapeY(2)

               ' tLen is the length of the edge from vertex 1 to vertex 2; for (0,0) and (3,4) it
               ' is 5. With z-ordering on and LineFeed 0.3, the anchor then moves up by (1 - 0.3)
               ' * 5 = 3.5.
               tLen = CSng(Sqrt(Pow(LowerRightX - UpperLeftX, 2) + Pow(LowerRightY - UpperLeftY, 2)))

               'Adjust for easy z-ordering (one-by-one) move UpperLeftY up by 1-LineFeed*tLen
               If prgGlobals.oProp(avIndex).ShapeZorderOn Then UpperLeftY = UpperLeftY - (1 - LineFeed) * tLen
               ' Only a weight of exactly 800 counts as bold; 700, for example, leaves bBold
               ' False.
               If lWeight = 800 Then bBold = True

               AddCyrazoShape = AddText(sId, sFont, sChars, UpperLeftX, UpperLeftY, rHeightByWidth, bBold, bItalic, bUnderline, bStrikeThru, EndAngleY, myFrColor, 0)

               ' Flags are decoded again with fixed False arguments so that only fHollow matters
               ' here. A non-hollow text box also gets its outline drawn after the text.
               prgSxd4.DescriptFlags(ShapeT.lFlags, False, False, False, fHollow, False)
               If Not fHollow Then AddCyrazoShape = AddPolyLine(sId, ShapeX, ShapeY, myFrColor, myStroke, iLineStyle)

            End If
         ElseIf i = 1 Then
            X1 = ShapeX(1) : Y1 = ShapeY(1)
            AddCyrazoShape = AddPoint(sId, X1, Y1, myFrColor, myStroke)
         ElseIf i = 2 Then
            X1 = ShapeX(1) : Y1 = ShapeY(1)
            X2 = ShapeX(2) : Y2 = ShapeY(2)
            AddCyrazoShape = AddLine(sId, X1, Y1, X2, Y2, myFrColor, myStroke, iLineStyle)
         ElseIf ShapeT.iType = 2 Then    'SVG fill pattern or gradient
            'VERY IMPORTANT: Gradient must be filled shape to use SVG format
            fColor = -1
            ' Type 2 writes a polygon with fill color -1 and an empty pattern. It is only reached
            ' with three or more vertices, because the one- and two-vertex tests come first.
            Dim fOpacity As Single
            fOpacity = prgSxd4.GetPatternOpacity(ShapeT.sPattern)
            sPattern = vbNullString
            AddCyrazoShape = AddPolygon(sId, sPattern, ShapeX, ShapeY, fColor, myFrColor, myStroke, iLineStyle, fOpacity)
         ElseIf Not bStreamCap And Not bFrColorTrans Then 'Shape part default filling
            ' A hatched shape (hatch index above 0) is filled with its inner back color; otherwise
            ' it uses its inner fore color. The palette is looked up with myIndex, not avIndex.
            If ShapeT.lHatchIndex > 0 Then
               fColor = prgGlobals.oProp(myIndex).GetPalColorHdc(ShapeT.iInBackColor)
            Else
               fColor = prgGlobals.oProp(myIndex).GetPalColorHdc(ShapeT.iInForeColor)
            End If
            Dim fOpacity As Single
            fOpacity = prgSxd4.GetPatternOpacity(ShapeT.sPattern)
            sPattern = vbNullString
            AddCyrazoShape = AddPolygon(sId, sPattern, ShapeX, ShapeY, fColor, myFrColor, myStroke, iLineStyle, fOpacity)
         Else
            ' Shapes with the stream-cap or transparent-frame flag are written as an open polyline
            ' without fill.
            fColor = -1
            Dim fOpacity As Single
            fOpacity = prgSxd4.GetPatternOpacity(ShapeT.sPattern)
            sPattern = vbNullString
            AddCyrazoShape = AddPolyLine(sId, ShapeX, ShapeY, myFrColor, myStroke, iLineStyle)
         End If
      End If

   End Function

   Private Function CreateJPGLink(ByRef sId As String, ByRef sIdFile As String, ByRef ShapeX() As Single, _
      ByRef ShapeY() As Single, ByRef ShapeT As CyrazoFill_T, ByRef vData() As Byte) As Boolean
      Dim sWMF As String, sJPG As String, imgX As cImageX
      Dim UpperLeftX As Single, UpperLeftY As Single, LowerRightX As Single, lowerRightY As Single
      Dim MaxWidth As Single, MaxHeight As Single, iWidth As Integer, iHeight As Integer, rAspect As Single
      Dim sHdrDir As String, sBaseName As String

      ' The handler resumes at the statement after any failing one, so the image reference is
      ' still written even when conversion fails.
      On Error GoTo DrawShapeX_Error
      ' The bounding box of the vertices gives both the placement and the size of the image
      ' element.
      Call prgGlobals.oMath(avIndex).VerticesBorder(ShapeX, ShapeY, UpperLeftX, UpperLeftY, LowerRightX, lowerRightY)
      MaxWidth = LowerRightX - UpperLeftX
      iWidth = prgSxd4.CtrlUnitsX(MaxWidth, avIndex)

      MaxHeight = lowerRightY - UpperLeftY
      iHeight = prgSxd4.CtrlUnitsY(MaxHeight, avIndex)

      ' Oversized images are capped at 300 pixels on the longer side, keeping the aspect ratio.
      ' For example, 600×200 gives rAspect 3, so the size becomes 300×100.
      If iWidth > 300 Or iHeight > 300 Then
         'avGRAPHIC_MAXPIX = 300 pix.
         rAspect = Abs(LowerRightX - UpperLeftX) / Abs(lowerRightY - UpperLeftY)
         If rAspect = 0 Then rAspect = 1
         If iWidth > iHeight Then
            iWidth = 300
            iHeight = iWidth / rAspect
         Else
            iHeight = 300
            iWidth = iHeight * rAspect
         End If
      End If

      ' The first character of sIdFile is dropped here, so an id of n characters looks for files
      ' named with its last n-1 characters.
      sBaseName = prgSxd4.sTrimFPath(m_SvgFile) & Mid$(sIdFile, 2, Len(sIdFile) - 1)
      sJPG = sBaseName & ".jpg"
      ' An existing jpg, then png, then gif beside the SVG file is used as is. The first one found
      ' wins and the function returns False. The href is just the file name, relative to the SVG.
      If IsFile(sJPG) Then
         Call AddImage(sId, UpperLeftX, UpperLeftY, LowerRightX - UpperLeftX, lowerRightY - UpperLeftY, _
            Mid$(sIdFile, 2, Len(sIdFile) - 1) & ".jpg")
         Exit Function
      End If

      sJPG = sBaseName & ".png"
      If IsFile(sJPG) Then
         Call AddImage(sId, UpperLeftX, UpperLeftY, LowerRightX - UpperLeftX, lowerRightY - UpperLeftY, _
            Mid$(sIdFile, 2, Len(sIdFile) - 1) & ".png")
         Exit Function
      End If

      sJPG = sBaseName & ".gif"
      If IsFile(sJPG) Then
         Call AddImage(sId, UpperLeftX, UpperLeftY, LowerRightX - UpperLeftX, lowerRightY - UpperLeftY, _
            Mid$(sIdFile, 2, Len(sIdFile) - 1) & ".gif")
         Exit Function
      End If

      ' With no ready-made picture, the bytes go to a temporary file in the work folder. That file
      ' is converted to a JPG named after the full sIdFile, and is deleted afterwards.
      sWMF = LibGen.GetTempFile("~gv", prgGlobals.oDim(avIndex).sWorkDir)
      Call LibMemory.PrintAllFileBytes(sWMF, vData)

      imgX = New cImageX
      sBaseName = sTrimFileName(m_SvgFile)
      sHdrDir = LibFileIO.sTrimExt3(m_SvgFile) & "_svg_images\"
      Call MakeDirectory(sHdrDir)
      sJPG = sHdrDir & sIdFile & ".jpg"
      ' Any earlier JPG of the same name is removed before WMF2JPG writes, so a stale file is not
      ' linked.
      Call DeleteFile(sJPG)
      CreateJPGLink = imgX.WMF2JPG(sWMF, sJPG, avIndex)
      Call DeleteFile(sWMF)
      imgX = Nothing

      ' The folder part is cut from sJPG, so the href becomes the SVG base name plus
      ' "_svg_images\" plus the file name, relative to the SVG file.
      If Not (InStr(sJPG, "\") = 0) Then sJPG = Mid$(sJPG, Len(prgSxd4.sTrimFPath(sJPG)) + 1)
      Call AddImage(sId, UpperLeftX, UpperLeftY, LowerRightX - UpperLeftX, lowerRightY - UpperLeftY, _
         sBaseName & "_svg_images\" & sJPG)

      Exit Function
DrawShapeX_Error:
      Resume Next
   End Function


   ''' <summary>
   ''' Collects line segments for AddCyrazoPolyline. Passing iPolyCnt = 1 starts a new set and
   ''' clears the previous one.
   ''' </summary>
   Public Sub PushPolyLineVertices(ByRef iPolyCnt As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)


      ' iPolyCnt is the 1-based column of the segment. Rows 1-2 hold its start and rows 3-4 its
      ' end.
      If iPolyCnt = 1 Then
         fContinuePolyline = True
         CurPolyLine = 0
         ReDim PolyDataXYZ(4, 500)
      End If

      ' Each call with a count above 500 adds another 500 columns, so a count of up to 1000 always
      ' has room.
      If iPolyCnt > 500 Then ReDim Preserve PolyDataXYZ(4, UBound(PolyDataXYZ, 2) + 500)

      ' The set stays continuous only while each segment starts exactly, by float equality, where
      ' the previous one ended.
      If iPolyCnt > 1 And fContinuePolyline Then
         If x1 <> PolyDataXYZ(3, iPolyCnt - 1) Or y1 <> PolyDataXYZ(4, iPolyCnt - 1) Then fContinuePolyline = False
      End If

      PolyDataXYZ(1, iPolyCnt) = x1
      PolyDataXYZ(2, iPolyCnt) = y1

      PolyDataXYZ(3, iPolyCnt) = x2
      PolyDataXYZ(4, iPolyCnt) = y2

      ' CurPolyLine records the highest column written, which AddCyrazoPolyline treats as the
      ' segment count.
      CurPolyLine = iPolyCnt
   End Sub
   Public Function AddCyrazoPolyline(ByRef sId As String, ByRef RGBStroke As Integer, ByRef iStrokeWidth As Short, ByRef iLineStyle As Short) As Boolean
      Dim i As Short, j As Short
      Dim SegOk As Boolean
      Dim xOk() As Boolean
      Dim iGoodPoly As Integer
      Dim x1 As Single, y1 As Single
      Dim x2 As Single, y2 As Single
      Dim aPolyline() As Single, bPolyline() As Single
      Dim PolyDataXYZOK(,) As Single

      ' The buffer is trimmed to CurPolyLine columns. With no segments the function returns False
      ' and leaves fContinuePolyline unchanged.
      ReDim Preserve PolyDataXYZ(4, CurPolyLine)

      If CurPolyLine = 0 Then Exit Function

TryContinuesPolyline:
      If fContinuePolyline Then
         ' n chained segments give n+1 points: each segment's start, plus the end of the last one.
         ' For example, (0,0)-(1,0) and (1,0)-(1,1) become (0,0),(1,0),(1,1).
         ReDim aPolyline(CurPolyLine + 1), bPolyline(CurPolyLine + 1)
         For i = 1 To CurPolyLine
            aPolyline(i) = PolyDataXYZ(1, i)
            bPolyline(i) = PolyDataXYZ(2, i)
            If i = CurPolyLine Then aPolyline(i + 1) = PolyDataXYZ(3, i) : bPolyline(i + 1) = PolyDataXYZ(4, i)
         Next
         AddCyrazoPolyline = AddPolyLine(sId, aPolyline, bPolyline, RGBStroke, iStrokeWidth, iLineStyle)
      Else
         ' Otherwise the segments are reordered. Starting from segment i, each step finds an
         ' unused segment whose start equals the current end. If its end matches instead, its
         ' endpoints are swapped in PolyDataXYZ itself. The matched segment is then followed via
         ' GoTo NextPoint.
         If CurPolyLine > 1 Then
            SegOk = True
            ReDim PolyDataXYZOK(4, CurPolyLine)
            PolyDataXYZOK = VB6.CopyArray(PolyDataXYZ)
            ReDim xOk(CurPolyLine)
            i = 1
            Do While SegOk And iGoodPoly < CurPolyLine
NextPoint:
               If xOk(i) <> True Then
                  'Line starts
                  x1 = PolyDataXYZ(1, i) : y1 = PolyDataXYZ(2, i)
                  x2 = PolyDataXYZ(3, i) : y2 = PolyDataXYZ(4, i)
                  For j = 1 To CurPolyLine
                     If (xOk(j) <> True) And (i <> j) Then
                        If x2 = PolyDataXYZ(3, j) And y2 = PolyDataXYZ(4, j) Then
                           Call LibMath.Swap(PolyDataXYZ(1, j), PolyDataXYZ(3, j))
                           Call LibMath.Swap(PolyDataXYZ(2, j), PolyDataXYZ(4, j))
                        End If
                        If x2 = PolyDataXYZ(1, j) And y2 = PolyDataXYZ(2, j) Then
                           iGoodPoly = iGoodPoly + 1
                           PolyDataXYZOK(1, iGoodPoly) = x1 : PolyDataXYZOK(2, iGoodPoly) = y1
                           PolyDataXYZOK(3, iGoodPoly) = x2 : PolyDataXYZOK(4, iGoodPoly) = y2
                           xOk(i) = True
                           i = j
                           GoTo NextPoint
                        End If
                     End If
                  Next j
                  ' When all but one segment are chained, the last one is accepted only if it
                  ' joins the first start, reversing it if needed. SegOk then ends the search
                  ' after this single pass.
                  If iGoodPoly = CurPolyLine - 1 Then
                     'last check
                     If x1 = PolyDataXYZOK(1, 1) And y1 = PolyDataXYZOK(2, 1) Then
                        Call LibMath.Swap(x1, x2)
                        Call LibMath.Swap(y1, y2)
                     End If
                     If x2 = PolyDataXYZOK(1, 1) And y2 = PolyDataXYZOK(2, 1) Then
                        iGoodPoly = iGoodPoly + 1
                        PolyDataXYZOK(1, iGoodPoly) = x1 : PolyDataXYZOK(2, iGoodPoly) = y1
                        PolyDataXYZOK(3, iGoodPoly) = x2 : PolyDataXYZOK(4, iGoodPoly) = y2
                        xOk(i) = True
                     End If
                  End If
                  SegOk = False
               End If
            Loop

            ' A full chain replaces the buffer with the reordered copy and retries the continuous
            ' path, which now succeeds.
            If iGoodPoly = CurPolyLine Then
               fContinuePolyline = True
               PolyDataXYZ = VB6.CopyArray(PolyDataXYZOK)
               GoTo TryContinuesPolyline
            End If
         End If

         ' If the segments can't be chained, each one is written as a separate line, and the
         ' result comes from the last AddLine.
         For i = 1 To CurPolyLine
            x1 = PolyDataXYZ(1, i) : y1 = PolyDataXYZ(2, i)
            x2 = PolyDataXYZ(3, i) : y2 = PolyDataXYZ(4, i)
            AddCyrazoPolyline = AddLine(sId, x1, y1, x2, y2, RGBStroke, iStrokeWidth, iLineStyle)
         Next

      End If
      ' The shared state is cleared, so the next set must start again with iPolyCnt = 1.
      fContinuePolyline = False
      CurPolyLine = 0
      Erase PolyDataXYZ, PolyDataXYZOK
   End Function

#End Region

#Region "SVG Output"
   ''' <summary>
   ''' With no open file (m_Fr = 0), nothing is written and the result is False. The link strings
   ''' are joined with single spaces as attributes of the &lt;a&gt; tag.
   ''' </summary>
   Public Function BeginLink(ByVal slinks() As String) As Boolean
      Dim sLink As String, s As String
      If m_Fr = 0 Then Exit Function
      For Each sLink In slinks
         s = s & sLink & " "
      Next
      s = RTrim(s)
      PrintLine(m_Fr, m_Tab & "<a " & s & " xmlns:xlink=" & frIn("http://www.w3.org/1999/xlink") & ">")
      m_Tab = m_Tab & C_Tab
      BeginLink = True
   End Function
   Public Function EndLink() As Boolean
      If m_Fr = 0 Then Exit Function

      ' The indent shrinks only while it is longer than one C_Tab, so it never drops below one
      ' level.
      If Len(m_Tab) - Len(C_Tab) > 0 Then m_Tab = Mid$(m_Tab, 1, Len(m_Tab) - Len(C_Tab))
      PrintLine(m_Fr, m_Tab & "</a>")
      EndLink = True
   End Function
   ''' <summary>
   ''' SVG matrix(a,b,c,d,e,f) takes a, b, c and d from the 2×2 part of mat3x3. Only the translation
   ''' from row 3 goes through SVGx/SVGy; the other transform methods write their values
   ''' unconverted. Str always uses a period as decimal separator, and Trim$ removes its leading
   ''' space.
   ''' </summary>
   Public Function BeginTransformMatrix(ByRef mat3x3(,) As Single) As Boolean
      If m_Fr = 0 Then Exit Function
      PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("matrix(" & Trim$(Str(mat3x3(1, 1))) & _
      "," & Trim$(Str(mat3x3(2, 1))) & "," & Trim$(Str(mat3x3(1, 2))) & _
      "," & Trim$(Str(mat3x3(2, 2))) & _
      "," & Trim$(Str(SVGx(mat3x3(3, 1)))) & "," & Trim$(Str(SVGy(mat3x3(3, 2), False))) & ")") & ">")

      m_Tab = m_Tab & C_Tab
      BeginTransformMatrix = True
   End Function
   Public Function BeginTransformTranslate(ByRef dX As Single, Optional ByRef dY As Single = 0) As Boolean
      If m_Fr = 0 Then Exit Function
      PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("translate(" & Trim$(Str(dX)) & _
      "," & Trim$(Str(dY)) & ")") & ">")
      m_Tab = m_Tab & C_Tab
      BeginTransformTranslate = True
   End Function
   Public Function BeginTransformScale(ByRef ScaleX As Single, Optional ByRef ScaleY As Single = 0) As Boolean
      If m_Fr = 0 Then Exit Function
      ' The arguments are ByRef, so the defaults are written back to the caller. A zero ScaleX
      ' becomes 1, and an omitted ScaleY copies ScaleX, so BeginTransformScale(2) writes
      ' scale(2,2).
      If ScaleX = 0 Then ScaleX = 1
      If ScaleY = 0 Then ScaleY = ScaleX
      PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("scale(" & Trim$(Str(ScaleX)) & _
      "," & Trim$(Str(ScaleY)) & ")") & ">")
      m_Tab = m_Tab & C_Tab
      BeginTransformScale = True
   End Function
   Public Function BeginTransformRotate(ByRef sAngle As Single, Optional ByRef RotX As Object = Nothing, Optional ByRef RotY As Object = Nothing) As Boolean
      If m_Fr = 0 Then Exit Function
      ' A rotation centre is written only when RotX or RotY is supplied. Otherwise rotation is
      ' about the origin.
      If IsNothing(RotX) And IsNothing(RotY) Then
         PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("rotate(" & Trim$(Str(sAngle)) & ")") & ">")
      Else
         PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("rotate(" & Trim$(Str(sAngle)) & _
         "," & Trim$(Str(RotX)) & "," & Trim$(Str(RotY)) & ")") & ">")
      End If
      m_Tab = m_Tab & C_Tab
      BeginTransformRotate = True
   End Function
   Public Function BeginTransformSkewX(ByRef sAngle As Single) As Boolean
      If m_Fr = 0 Then Exit Function
      PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("skewX(" & Trim$(Str(sAngle)) & ")") & ">")
      m_Tab = m_Tab & C_Tab
      BeginTransformSkewX = True
   End Function
   Public Function BeginTransformSkewY(ByRef sAngle As Single) As Boolean
      If m_Fr = 0 Then Exit Function
      PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("skewY(" & Trim$(Str(sAngle)) & ")") & ">")
      m_Tab = m_Tab & C_Tab
      BeginTransformSkewY = True
   End Function
   ''' <summary>
   ''' EndTransform closes the &lt;g&gt; opened by any BeginTransform method, using the same indent
   ''' rule as EndLink.
   ''' </summary>
   Public Function EndTransform() As Boolean
      If m_Fr = 0 Then Exit Function
      If Len(m_Tab) - Len(C_Tab) > 0 Then m_Tab = Mid$(m_Tab, 1, Len(m_Tab) - Len(C_Tab))
      PrintLine(m_Fr, m_Tab & "</g>")
      EndTransform = True
   End Function

   ''' <summary>
   ''' A stroke width of 0 means the default width; other values multiply it, so 3 with a default of
   ''' 0.5 gives 1.5. This overload writes the fill text verbatim, and the attribute starts on a new
   ''' indented line.
   ''' </summary>
   Private Function ShapeStyle(ByRef RGBFill As String, ByRef RGBStroke As Integer, ByRef iStrokeWidth As Short) As String
      Dim vWidth As Single
      If iStrokeWidth = 0 Then
         vWidth = m_DefStrokeWidth
      Else
         vWidth = iStrokeWidth * m_DefStrokeWidth
      End If
      ShapeStyle = vbCrLf & m_Tab & " style=" & frIn("fill:" & RGBFill & "; stroke:" & sSVGColor(RGBStroke) & "; stroke-width:" & Trim$(Str(vWidth)))
   End Function
   ''' <summary>
   ''' The same as above, except that the fill is an integer color converted by sSVGColor.
   ''' </summary>
   Private Function ShapeStyle(ByRef RGBFill As Integer, ByRef RGBStroke As Integer, ByRef iStrokeWidth As Short) As String
      Dim vWidth As Single
      If iStrokeWidth = 0 Then
         vWidth = m_DefStrokeWidth
      Else
         vWidth = iStrokeWidth * m_DefStrokeWidth
      End If
      ShapeStyle = vbCrLf & m_Tab & " style=" & frIn("fill:" & sSVGColor(RGBFill) & "; stroke:" & sSVGColor(RGBStroke) & "; stroke-width:" & Trim$(Str(vWidth)))
   End Function
#End Region

End Class

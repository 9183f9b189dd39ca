' Writes SVG elements for cSVG to the open file number m_Fr: polylines, closed polygons with an
' optional hatch-pattern fill, single text elements, multi-span text, images and batches of lines.
' Nearly every writer returns False without writing when m_Fr is 0; AddExternalLines leaves that
' check to AddLine. Coordinates pass through SVGx/SVGy, and numbers are formatted with
' Trim(Str(...)). Hatch patterns are recorded once in sDefsIds and sDefs, and polygons then refer
' to them as url(#id). Span text goes into the shared m_sTextSpan buffer. It must be built in
' order: BeginTextSpan, then AddTextSpan calls, then EndTextSpan with the same angle.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class cSVG
#Region "Variables"

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Arrays are read from index 1 up to the bound from LibGen.UboundSngX, and ys must be at least
    ''' as long as xs. Points are written as "x,y " with a line break after every fourth point,
    ''' except after the last. The continuation indent is 18 spaces here and 17 in AddPolygon, one
    ''' less, like "&lt;polygon" against "&lt;polyline". Str always writes a period as the decimal
    ''' separator and puts a leading space before positive values, which Trim removes. RTrim drops
    ''' the space left after the last point.
    ''' </summary>
    Public Function AddPolyLine(ByRef sId As String, ByRef x1m() As Single, ByRef y1m() As Single, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, Optional ByRef iLineStyle As Short = 0) As Boolean
        Dim u As Integer, i As Integer
        Dim sBuffer As String
        Dim sTempX As Short

        u = LibGen.UboundSngX(x1m)

        If m_Fr = 0 Or u = 0 Then Exit Function

        For i = 1 To u
            sTempX = sTempX + 1
            sBuffer = sBuffer & Trim(Str(SVGx(x1m(i)))) & "," & Trim(Str(SVGy(y1m(i)))) & " "
            If sTempX = 4 Then
                sTempX = 0
                If i <> u Then sBuffer = sBuffer & vbCrLf & m_Tab & Space(18)
            End If
        Next i

        PrintLine(m_Fr, m_Tab & "<polyline" & MyID(sId) & " points=" & frIn(RTrim(sBuffer)) & ShapeStyle(RGBFill:=-1, RGBStroke:=RGBStroke, iStrokeWidth:=iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " />")

        AddPolyLine = True

    End Function

    ''' <summary>
    ''' Recognises a fill only when "url(#" starts the string, in any letter case. The id keeps its
    ''' original case. For example, "url(#Hatch1)" gives I=1 and N=12, and Mid(s, 6, 6) returns
    ''' "Hatch1", which is then looked up. Any other form returns 0.
    ''' </summary>
    Private Function GetFillPatternId(ByVal sString As String) As Integer
        Dim I As Integer
        I = InStr(sString.ToLower, "url(#")
        If I = 1 Then
            Dim N As Integer
            N = InStr(I + 1, sString.ToLower, ")")
            If N <> 0 Then
                Dim PatId As String
                PatId = Mid(sString, I + Len("url(#"), N - (I + Len("url(#")))
                GetFillPatternId = PatternExist(PatId)
                Exit Function
            End If
        End If
        GetFillPatternId = 0
    End Function

    ''' <summary>
    ''' Linear search from index 1, so slot 0 is never matched and 0 can mean "not found". sDefsIds
    ''' must already be dimensioned, because UBound is taken directly. The first match wins.
    ''' </summary>
    Private Function PatternExist(ByVal PatId As String) As Integer
        Dim I As Integer
        Const Default_NotExist As Integer = 0
        PatternExist = Default_NotExist
        For I = 1 To UBound(sDefsIds)
            If PatId = sDefsIds(I) Then
                PatternExist = I
                Exit Function
            End If
        Next I
    End Function

    ''' <summary>
    ''' The caller's arrays are ByRef, so they are copied before a closing point may be added; the
    ''' caller's arrays are never resized.
    ''' </summary>
    Public Function AddPolygon(ByRef sId As String, sSVGPattern As String, ByRef xV() As Single, ByRef yV() As Single, Optional ByRef RGBFill As Integer = 0, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, Optional ByRef iLineStyle As Short = 0, Optional ByVal OpacityPercentage As Single = 100.0) As Boolean
        Dim sBuffer As String
        Dim uX As Integer
        Dim i As Integer
        Dim sTempX As Short

        Dim X() As Single
        Dim Y() As Single
        X = CType(VB6.CopyArray(xV), Single())
        Y = CType(VB6.CopyArray(yV), Single())

        uX = LibGen.UboundSngX(X)

        ' Closes the ring when the last point differs from the first in x or y by adding a copy of
        ' point 1. For example, (0,0),(1,0),(0,1) has Y(3)=1, which differs from Y(1)=0, so uX
        ' becomes 4 with (0,0) at the end. The uX > 0 test keeps empty input from being indexed.
        If uX > 0 AndAlso (X(uX) <> X(1) Or Y(uX) <> Y(1)) Then
            uX = uX + 1
            ReDim Preserve X(uX)
            ReDim Preserve Y(uX)
            X(uX) = X(1)
            Y(uX) = Y(1)
        End If

        If m_Fr = 0 Or uX = 0 Then Exit Function

        For i = 1 To uX
            sTempX = sTempX + 1
            sBuffer = sBuffer & Trim(Str(SVGx(X(i)))) & "," & Trim(Str(SVGy(Y(i)))) & " "
            If sTempX = 4 Then
                sTempX = 0
                If i <> uX Then sBuffer = sBuffer & vbCrLf & m_Tab & Space(17)
            End If
        Next i

        Dim sSVGOpacity As String, sOpacity As String
        ' The attribute stays empty at 100%, which leaves only a spare space before "/>". For 50,
        ' Str(0.5) gives " .5", Trim makes ".5", and the leading "0" is added to give "0.5".
        If OpacityPercentage <> 100.0 Then
            sOpacity = Trim(Str(OpacityPercentage / 100.0))
            If Left(sOpacity, 1) = "." Then
                sOpacity = "0" & sOpacity
            End If
            sSVGOpacity = "fill-opacity=" & frIn(sOpacity)
        End If

        Dim sPatId As String
        Dim iPatRGBFill As Single
        Dim dPatAngle, dPatStep, dPatScaleFactor As Single
        Dim sPatDashes As String

        ' Comparing with Nothing treats both a null and an empty string as "no pattern".
        If sSVGPattern <> Nothing Then

            ' Only the parsed id is used here. A string that fails to parse falls back to the
            ' plain RGBFill branch.
            If ReadSVGPatternHatchString(sSVGPattern, _
                                         sPatId, _
                                         dPatAngle, _
                                         dPatStep, _
                                         dPatScaleFactor, _
                                         iPatRGBFill, _
                                         sPatDashes) Then

                ' The id is used as written for lookup and storage, since SVG ids are case-sensitive.

                Dim PatIdExist As Integer
                PatIdExist = PatternExist(sPatId)
                ' A pattern's full definition text is appended to sDefs only the first time its id
                ' appears. Later polygons reuse it through url(#id), so each definition is stored
                ' once.
                If PatIdExist = 0 Then   'not already defined
                    Dim NewDim As Integer
                    NewDim = UBound(sDefsIds) + 1
                    ReDim Preserve sDefsIds(NewDim)
                    sDefsIds(NewDim) = sPatId
                    sDefs = sDefs & sSVGPattern & vbCrLf
                End If

                PrintLine(m_Fr, m_Tab & "<polygon" & MyID(sId) & " points=" & frIn(RTrim(sBuffer)) & ShapeStyle(RGBFill:="url(#" & sPatId & ")", RGBStroke:=RGBStroke, iStrokeWidth:=iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " " & sSVGOpacity & " />")

            Else
                PrintLine(m_Fr, m_Tab & "<polygon" & MyID(sId) & " points=" & frIn(RTrim(sBuffer)) & ShapeStyle(RGBFill:=RGBFill, RGBStroke:=RGBStroke, iStrokeWidth:=iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " " & sSVGOpacity & " />")

            End If

        Else
            PrintLine(m_Fr, m_Tab & "<polygon" & MyID(sId) & " points=" & frIn(RTrim(sBuffer)) & ShapeStyle(RGBFill:=RGBFill, RGBStroke:=RGBStroke, iStrokeWidth:=iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " " & sSVGOpacity & " />")
        End If

        AddPolygon = True

    End Function

    ''' <summary>
    ''' sText is ByVal, so the RTrim here does not reach the caller. Leading spaces are kept, and
    ''' xml:space="preserve" keeps them in the output. Text that is empty after trimming writes
    ''' nothing and returns False. The font size is scaled to 90%, so 10 becomes 9.
    ''' </summary>
    Public Function AddText(ByRef sId As String, sText As String, sFontFamily As String, ByRef xm As Single, ByRef ym As Single, ByRef FontSizem As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, Optional ByRef Angle As Single = 0.0, Optional ByRef RGBFill As Integer = 0, Optional ByRef iStrokeWidth As Short = 0) As Boolean
        Dim xx, yy As Single
        Dim sBuffer As String

        If m_Fr = 0 Then Exit Function

        sText = RTrim(sText)
        If sText = Nothing Then Exit Function

        ' For rotated text, a translate group moves the origin to the anchor and a rotate group
        ' inside it turns the text. The text sits at 0,0, so it turns about its own anchor. The
        ' angle sign is flipped when OriginTopLeft is False. The two EndTransform calls match
        ' these two Begin calls.
        If Angle <> 0.0 Then
            xx = SVGx(xm)
            yy = SVGy(ym)

            Call BeginTransformTranslate(xx, yy)

            If OriginTopLeft Then
                Call BeginTransformRotate(Angle)
            Else
                Call BeginTransformRotate(-Angle)
            End If

            sBuffer = sBuffer & m_Tab _
                            & "<text" & MyID(sId) & " xml:space=" & frIn("preserve") _
                            & " x=" & frIn(Trim(Str(0)) & m_Unit) _
                            & " y=" & frIn(Trim(Str(0)) & m_Unit) _
                            & FontStyle(RGBFill, sFontFamily, FontSizem * 0.9F, fBold, fItalic, fUnderline, fStrikethrough) & ">" _
                            & sUnicodeText(sText) & "</text>"

            PrintLine(m_Fr, sBuffer)

            Call EndTransform()
            Call EndTransform()

        Else
            sBuffer = sBuffer & m_Tab _
                            & "<text" & MyID(sId) & " xml:space=" & frIn("preserve") _
                            & " x=" & frIn(Trim(Str(SVGx(xm))) & m_Unit) _
                            & " y=" & frIn(Trim(Str(SVGy(ym))) & m_Unit) _
                            & FontStyle(RGBFill, sFontFamily, FontSizem * 0.9F, fBold, fItalic, fUnderline, fStrikethrough) & ">" _
                            & sUnicodeText(sText) & "</text>"

            PrintLine(m_Fr, sBuffer)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Resets the span buffer and records the first span position. Nothing reaches the file until
    ''' EndTextSpan. Font attributes are not set on &lt;text&gt;; each tspan carries its own through
    ''' FontStyle. A nonzero Angle opens two groups inside the buffer, which EndTextSpan closes only
    ''' when it receives a nonzero angle too.
    ''' </summary>
    Public Function BeginTextSpan(ByRef sId As String, sFontFamily As String, ByRef xm As Single, ByRef ym As Single, ByRef FontSizem As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, Optional ByRef Angle As Single = 0.0, Optional ByRef RGBFill As Integer = 0, Optional ByRef iStrokeWidth As Short = 0) As Boolean

        If m_Fr = 0 Then Exit Function

        m_sTextSpan = Nothing

        If Angle <> 0.0 Then
            Dim xx, yy As Single

            xx = SVGx(xm)
            yy = SVGy(ym)

            BeginTransformTranslateTextSpan(xx, yy)

            If OriginTopLeft Then
                m_FirstTSpanX = SVGx(xm)
                m_FirstTSpanY = SVGy(ym)

                BeginTransformRotateTextSpan(Angle)
            Else
                m_FirstTSpanX = SVGx(xm)
                m_FirstTSpanY = SVGy(ym)

                BeginTransformRotateTextSpan(-Angle)
            End If

            m_sTextSpan = m_sTextSpan & m_Tab _
                        & "<text" & MyID(sId) & " xml:space=" & frIn("preserve") _
                        & " x=" & frIn(Trim(Str(0)) & m_Unit) _
                        & " y=" & frIn(Trim(Str(0)) & m_Unit) _
                        & ">" & vbCrLf
        Else
            m_FirstTSpanX = SVGx(xm)
            m_FirstTSpanY = SVGy(ym)

            m_sTextSpan = m_sTextSpan & m_Tab _
                        & "<text" & MyID(sId) & " xml:space=" & frIn("preserve") _
                        & " x=" & frIn(Trim(Str(m_FirstTSpanX)) & m_Unit) _
                        & " y=" & frIn(Trim(Str(m_FirstTSpanY)) & m_Unit) _
                        & ">" & vbCrLf
        End If

        BeginTextSpan = True
    End Function
    ''' <summary>
    ''' The &lt;g&gt; line is written at C_Tab. m_Tab is then left at six spaces, so the lines that
    ''' follow are indented one level deeper. For example, dx=3.5 and dy=2 give translate(3.5,2).
    ''' The text is appended to m_sTextSpan, not printed.
    ''' </summary>
    Public Function BeginTransformTranslateTextSpan(ByRef dx As Single, Optional ByRef dy As Single = 0.0) As Boolean
        If m_Fr = 0 Then Exit Function

        m_Tab = C_Tab
        m_sTextSpan = m_sTextSpan _
                    & m_Tab & "<g transform=" & frIn("translate(" & Trim(Str(dx)) & "," & Trim(Str(dy)) & ")") & ">" & vbCrLf
        m_Tab = "      "

        BeginTransformTranslateTextSpan = True

    End Function

    Public Function BeginTransformRotateTextSpan(ByRef sAngle As Single, Optional ByRef RotX As Object = Nothing, Optional ByRef RotY As Object = Nothing) As Boolean

        If m_Fr = 0 Then Exit Function

        m_Tab = C_Tab
        ' The single-argument rotate(angle) form is used only when both centre arguments are
        ' omitted; otherwise both are written as the rotation centre.
        If IsNothing(RotX) And IsNothing(RotY) Then
            m_sTextSpan = m_sTextSpan _
                         & m_Tab & "<g transform=" & frIn("rotate(" & Trim(Str(sAngle)) & ")") & ">" & vbCrLf
        Else
            m_sTextSpan = m_sTextSpan _
                        & m_Tab & "<g transform=" & frIn("rotate(" & Trim(Str(sAngle)) & "," & Trim(Str(RotX)) & "," & Trim(Str(RotY)) & ")") & ">" & vbCrLf
        End If

        m_Tab = "      "

        BeginTransformRotateTextSpan = True

    End Function


    ''' <summary>
    ''' Unlike AddText, the text is not trimmed, and only an empty string is skipped. Subscript
    ''' takes precedence when both baseline flags are set. When shiftViewBoxHeight is set, the y
    ''' value comes from SVGy with its second argument True.
    ''' </summary>
    Public Function AddTextSpan(ByRef sId As String, sText As String, sFontFamily As String, ByRef xm As Single, ByRef ym As Single, ByRef FontSizem As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef bSuperscript As Boolean, ByRef bSubscript As Boolean, ByRef RGBFill As Integer, Optional ByVal shiftViewBoxHeight As Boolean = False) As Boolean

        If m_Fr = 0 Then Exit Function
        If sText = Nothing Then Exit Function
        Dim shiftBaseLine As String = Nothing
        If bSubscript Then
            shiftBaseLine = " baseline-shift=" & frIn("sub")
        ElseIf bSuperscript Then
            shiftBaseLine = " baseline-shift=" & frIn("super")
        End If

        If shiftViewBoxHeight Then
            m_sTextSpan = m_sTextSpan & m_Tab _
                            & "<tspan" & MyID(sId) & " x=" & frIn(Trim(Str(SVGx(xm))) & m_Unit) _
                            & " y=" & frIn(Trim(Str(SVGy(ym, True))) & m_Unit) _
                            & shiftBaseLine _
                            & FontStyle(RGBFill, sFontFamily, FontSizem * 0.9F, fBold, fItalic, fUnderline, fStrikethrough) & ">" _
                            & sUnicodeText(sText) & "</tspan>" & vbCrLf
        Else
            m_sTextSpan = m_sTextSpan & m_Tab _
                        & "<tspan" & MyID(sId) & " x=" & frIn(Trim(Str(SVGx(xm))) & m_Unit) _
                        & " y=" & frIn(Trim(Str(SVGy(ym))) & m_Unit) _
                        & shiftBaseLine _
                        & FontStyle(RGBFill, sFontFamily, FontSizem * 0.9F, fBold, fItalic, fUnderline, fStrikethrough) & ">" _
                        & sUnicodeText(sText) & "</tspan>" & vbCrLf
        End If

        AddTextSpan = True
    End Function
    ''' <summary>
    ''' The buffered &lt;text&gt; and its closing tag are printed before the two EndTransform calls,
    ''' so the groups close outside the text element. Whether the groups are closed depends only on
    ''' TextAngle, so pass the angle given to BeginTextSpan. The first-span coordinates are reset to
    ''' 0 for the next block.
    ''' </summary>
    Public Function EndTextSpan(ByRef TextAngle As Single) As Boolean
        If m_Fr = 0 Then Exit Function

        If m_sTextSpan <> Nothing Then
            PrintLine(m_Fr, m_sTextSpan & m_Tab & "</text>")
            m_sTextSpan = Nothing
        End If

        If TextAngle <> 0.0 Then
            Call EndTransform()
            Call EndTransform()
        End If

        m_FirstTSpanX = 0
        m_FirstTSpanY = 0

        EndTextSpan = True

    End Function

    ''' <summary>
    ''' x is converted from xCm, while y is converted from yCm + HeightCm; for example, yCm=2 and
    ''' HeightCm=3 give SVGy(5). Width and height are written unconverted with m_Unit appended. The
    ''' xlink namespace is declared on the element itself, so xlink:href is bound without relying on
    ''' the root element.
    ''' </summary>
    Public Function AddImage(ByRef sId As String, ByRef xCm As Single, ByRef yCm As Single, ByRef WidthCm As Single, ByRef HeightCm As Single, ByRef sImageFile As String) As Boolean

        If m_Fr = 0 Then Exit Function

        PrintLine(m_Fr, m_Tab _
                        & "<image" & MyID(sId) & " x=" & frIn(Trim(Str(SVGx(xCm))) & m_Unit) _
                        & " y=" & frIn(Trim(Str(SVGy(yCm + HeightCm))) & m_Unit) _
                        & " width=" & frIn(Trim(Str(WidthCm)) & m_Unit) _
                        & " height=" & frIn(Trim(Str(HeightCm)) & m_Unit) _
                        & " xlink:href=" & frIn(sImageFile) _
                        & " xmlns:xlink=" & frIn("http://www.w3.org/1999/xlink") _
                        & "/>")

        AddImage = True

    End Function


    ''' <summary>
    ''' Draws one segment per index, 1 to the bound of ux1, through AddLine. The other three arrays
    ''' must be at least as long. Every segment gets the same sId and style. Returns False only when
    ''' there are no segments.
    ''' </summary>
    Public Function AddExternalLines(ByRef sId As String, ByRef ux1() As Single, ByRef uy1() As Single, ByRef ux2() As Single, ByRef uy2() As Single, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, Optional ByRef iLineStyle As Short = 0) As Boolean

        Dim i As Integer, ubnd As Integer
        Dim x1, y1, x2, y2 As Single

        ubnd = LibGen.UboundSngX(ux1)
        If ubnd = 0 Then Exit Function

        For i = 1 To ubnd
            x1 = ux1(i)
            y1 = uy1(i)
            x2 = ux2(i)
            y2 = uy2(i)
            AddLine(sId, x1, y1, x2, y2, RGBStroke, iStrokeWidth, iLineStyle)
        Next i

        AddExternalLines = True

    End Function
#End Region


    ''' <summary>
    ''' Returns False at once if the WMF file is missing or the BMP name is empty. Otherwise the
    ''' picture box is sized to 100 pixels per unit (mWidth=5 gives 500). The metafile is drawn into
    ''' a Bitmap of that size, which scales it, and the result is saved as BMP.
    ''' </summary>
    Private Function WMF2BMP(ByRef WMFFilename As String, ByRef BMPFilename As String, ByRef mWidth As Integer, ByRef mHeight As Integer) As Boolean
        Dim frmx As FrmImageX

        If IsFile(WMFFilename) = False Or Len(BMPFilename) = 0 Then Exit Function

        frmx = New FrmImageX
        Try
            With frmx
                .Picture1.SizeMode = PictureBoxSizeMode.Normal
                .Picture1.Width = mWidth * 100
                .Picture1.Height = mHeight * 100
                .Picture1.Image = Drawing.Image.FromFile(WMFFilename)
            End With

            ' Any old BMP is deleted first, so the IsFile check that follows reports only this
            ' save.
            DeleteFile(BMPFilename)

            Using bmp As New Drawing.Bitmap(frmx.Picture1.Image, frmx.Picture1.Size)
                bmp.Save(BMPFilename, Drawing.Imaging.ImageFormat.Bmp)
            End Using

            WMF2BMP = IsFile(BMPFilename)
        Finally
            If frmx.Picture1.Image IsNot Nothing Then frmx.Picture1.Image.Dispose()

            frmx.Dispose()
        End Try

    End Function

End Class

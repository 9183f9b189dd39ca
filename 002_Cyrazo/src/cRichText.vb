Option Strict Off
Option Explicit On

''' <summary>
''' A document item: rich text laid out in a box PageWidth wide whose top-left corner is Text_X,
''' Text_Y (drawing units, y up), moved by v_mat3x3 when bHasTrans. The text carries tags: &lt;b&gt;
''' &lt;i&gt; &lt;u&gt; &lt;st&gt; and their closing forms, &lt;cN&gt; palette colour, &lt;fN&gt;
''' font number, &lt;sX&gt; size factor, &lt;xN&gt; position from the left edge, &lt;dxN&gt; and
''' &lt;dyN&gt; moves right and down, &lt;super&gt; &lt;sub&gt; &lt;baseline&gt;, and &lt;l&gt; or
''' Chr(13) for a new line; "&lt;&lt;" and "&gt;&gt;" stand for the characters themselves. Each
''' DrawTheText pass lays the text out with a character height of FontSize times the control's
''' TextInitHeight, wrapping words at PageWidth, and then as the flags ask draws it (screen, SVG or
''' DXF), measures it (Height always, xMin to yMax with bCalcBorder), tests it against the selection
''' window (bSelect gives isSelected) and collects its plain text (bGetClearText gives ClearText).
''' </summary>
Friend Class cRichText

    Public avIndex As Integer
    Public TheText As String
    Public Text_X As Single
    Public Text_Y As Single
    Public Text_Z As Single
    Public Text_Layer As Short
    Public TextHandle As Integer
    ''' <summary>Font number of the text outside any &lt;f&gt; tag.</summary>
    Public TextStyleIndex As Short
    Public v_mat3x3(,) As Single
    Public bHasTrans As Boolean
    Public bDraw As Boolean
    Public bCalcBorder As Boolean
    Public bCalcPictures As Boolean
    Public bGetImagesIds As Boolean
    Public sBlockPic As String
    Public bPushDocument As Boolean
    Public bGetClearText As Boolean
    Public ClearText As String
    Public bSelect As Boolean
    Public selx1m As Single
    Public sely1m As Single
    Public selx2m As Single
    Public sely2m As Single
    ''' <summary>Non-zero while the document goes to a DXF file as TEXT entities.</summary>
    Public DxfOutOn As Short
    Public xMin As Single
    Public yMin As Single
    Public xMax As Single
    Public yMax As Single
    ''' <summary>Height of the laid-out text, from the top edge down.</summary>
    Public Height As Single

    Private m_isSelected As Boolean
    Public ReadOnly Property isSelected() As Boolean
        Get
            isSelected = m_isSelected
        End Get
    End Property

    ''' <summary>One run of text in one style, placed from the box's top-left corner.</summary>
    Private Structure Piece
        Dim sText As String
        Dim x As Single
        Dim yShift As Single
        Dim Base As Single
        Dim H As Single
        Dim W As Single
        Dim fBold As Boolean
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrike As Boolean
        Dim fSuper As Boolean
        Dim fSub As Boolean
        Dim iColor As Short
        Dim iFont As Short
    End Structure

    Private m_Pieces As System.Collections.Generic.List(Of Piece)
    Private m_LineStart As Integer
    Private m_LineTop As Single
    Private m_LineMaxH As Single
    Private m_BaseH As Single

    Private Shared m_Measure As System.Drawing.Graphics
    Private Shared m_Format As System.Drawing.StringFormat

    ''' <summary>Width of sText in drawing units at character height H.</summary>
    Private Shared Function TextWidth(ByVal sText As String, ByVal sFontName As String, ByVal fBold As Boolean, ByVal fItalic As Boolean, ByVal H As Single) As Single
        Dim oStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        If Len(sText) = 0 Then Exit Function
        If fBold Then oStyle = oStyle Or System.Drawing.FontStyle.Bold
        If fItalic Then oStyle = oStyle Or System.Drawing.FontStyle.Italic
        Try
            If m_Measure Is Nothing Then
                m_Measure = System.Drawing.Graphics.FromImage(New System.Drawing.Bitmap(1, 1))
                m_Format = CType(System.Drawing.StringFormat.GenericTypographic.Clone(), System.Drawing.StringFormat)
                m_Format.FormatFlags = m_Format.FormatFlags Or System.Drawing.StringFormatFlags.MeasureTrailingSpaces
            End If
            Using oFont As New System.Drawing.Font(sFontName, 100, oStyle, System.Drawing.GraphicsUnit.Pixel)
                Return m_Measure.MeasureString(sText, oFont, System.Drawing.PointF.Empty, m_Format).Width / 100 * H
            End Using
        Catch
            ' No font engine: an average glyph is taken as 0.6 of the height wide.
            Return Len(sText) * 0.6! * H
        End Try
    End Function

    Private Function FontName(ByVal iFont As Short) As String
        Dim sFontName As String = Nothing
        Dim lFontSet As Integer
        prgGlobals.oProp(avIndex).GetFontName(iFont, sFontName, lFontSet)
        If Len(sFontName) = 0 Then sFontName = "Arial"
        FontName = sFontName
    End Function

    ''' <summary>Closes the current line: its baseline sits 0.8 of its tallest height below its top.</summary>
    Private Sub EndLine()
        Dim i As Integer
        Dim p As Piece
        If m_LineMaxH = 0 Then m_LineMaxH = m_BaseH
        For i = m_LineStart To m_Pieces.Count - 1
            p = m_Pieces(i)
            p.Base = m_LineTop + 0.8! * m_LineMaxH + p.yShift
            m_Pieces(i) = p
        Next
        m_LineTop = m_LineTop + 1.2! * m_LineMaxH
        m_LineStart = m_Pieces.Count
        m_LineMaxH = 0
    End Sub

    ''' <summary>Adds sText in style p at x, wrapping whole words at PageWidth.</summary>
    Private Sub AddRun(ByVal sText As String, ByVal p As Piece, ByRef x As Single, ByVal PageWidth As Single, ByVal sFontName As String)
        Dim sWord As String
        Dim i As Integer
        Dim j As Integer
        Dim nWord As Single
        Dim q As Piece
        i = 1
        Do While i <= Len(sText)
            ' A word and the spaces after it.
            j = i
            Do While j <= Len(sText) AndAlso Mid(sText, j, 1) <> " "
                j = j + 1
            Loop
            Do While j <= Len(sText) AndAlso Mid(sText, j, 1) = " "
                j = j + 1
            Loop
            sWord = Mid(sText, i, j - i)
            i = j
            nWord = TextWidth(RTrim(sWord), sFontName, p.fBold, p.fItalic, p.H)
            If PageWidth > 0 And x > 0 And x + nWord > PageWidth And m_Pieces.Count > m_LineStart Then
                EndLine()
                x = 0
            End If
            nWord = TextWidth(sWord, sFontName, p.fBold, p.fItalic, p.H)
            If p.H > m_LineMaxH Then m_LineMaxH = p.H
            If m_Pieces.Count > m_LineStart Then
                q = m_Pieces(m_Pieces.Count - 1)
                If q.x + q.W = x And q.yShift = p.yShift And q.H = p.H And q.fBold = p.fBold And q.fItalic = p.fItalic And q.fUnderline = p.fUnderline And q.fStrike = p.fStrike And q.fSuper = p.fSuper And q.fSub = p.fSub And q.iColor = p.iColor And q.iFont = p.iFont Then
                    q.sText = q.sText & sWord
                    q.W = q.W + nWord
                    m_Pieces(m_Pieces.Count - 1) = q
                    x = x + nWord
                    Continue Do
                End If
            End If
            q = p
            q.sText = sWord
            q.x = x
            q.W = nWord
            m_Pieces.Add(q)
            x = x + nWord
        Loop
    End Sub

    Private Shared Function TagValue(ByVal sTag As String, ByVal iFrom As Integer) As Single
        TagValue = CSng(Val(Mid(sTag, iFrom)))
    End Function

    ''' <summary>Breaks TheText into placed pieces and sets Height; collects ClearText when asked.</summary>
    Private Sub Layout(ByVal FontSize As Single, ByVal PageWidth As Single)
        Dim p As Piece
        Dim sRun As String = ""
        Dim sTag As String
        Dim sChr As String
        Dim i As Integer
        Dim j As Integer
        Dim x As Single
        Dim nScale As Single = 1
        Dim sClear As New System.Text.StringBuilder
        Dim nBottom As Single
        Dim sFontName As String

        m_Pieces = New System.Collections.Generic.List(Of Piece)
        m_LineStart = 0
        m_LineTop = 0
        m_LineMaxH = 0
        m_BaseH = FontSize * prgGlobals.oProp(avIndex).TextInitHeight
        p.iFont = TextStyleIndex
        p.iColor = prgGlobals.oDim(avIndex).CurrentColor
        p.H = m_BaseH
        sFontName = FontName(p.iFont)

        i = 1
        Do While i <= Len(TheText)
            sChr = Mid(TheText, i, 1)
            If (sChr = "<" Or sChr = ">") AndAlso Mid(TheText, i + 1, 1) = sChr Then
                sRun = sRun & sChr
                i = i + 2
                Continue Do
            End If
            If sChr = "<" Then
                j = InStr(i + 1, TheText, ">")
                If j = 0 Then j = Len(TheText) + 1
                sTag = LCase(Mid(TheText, i + 1, j - i - 1))
                i = j + 1
                ' Text so far keeps the style it was written in.
                AddRun(sRun, p, x, PageWidth, sFontName)
                sClear.Append(sRun)
                sRun = ""
                Select Case sTag
                    Case "b" : p.fBold = True
                    Case "/b" : p.fBold = False
                    Case "i" : p.fItalic = True
                    Case "/i" : p.fItalic = False
                    Case "u" : p.fUnderline = True
                    Case "/u" : p.fUnderline = False
                    Case "st" : p.fStrike = True
                    Case "/st" : p.fStrike = False
                    Case "super" : p.fSuper = True : p.fSub = False
                    Case "sub" : p.fSub = True : p.fSuper = False
                    Case "baseline" : p.fSuper = False : p.fSub = False
                    Case "l"
                        EndLine()
                        x = 0
                        sClear.Append(vbCrLf)
                    Case Else
                        If sTag Like "c#*" Then
                            p.iColor = CShort(TagValue(sTag, 2))
                        ElseIf sTag Like "f#*" Then
                            p.iFont = CShort(TagValue(sTag, 2))
                            sFontName = FontName(p.iFont)
                        ElseIf sTag Like "s#*" Then
                            nScale = TagValue(sTag, 2)
                            If nScale <= 0 Then nScale = 1
                        ElseIf sTag Like "dx*" Then
                            x = x + TagValue(sTag, 3)
                        ElseIf sTag Like "dy*" Then
                            p.yShift = p.yShift + TagValue(sTag, 3)
                        ElseIf sTag Like "x*" Then
                            x = TagValue(sTag, 2)
                        End If
                End Select
                p.H = m_BaseH * nScale
                If p.fSuper Or p.fSub Then p.H = p.H * 0.7!
                Continue Do
            End If
            If sChr = vbCr Or sChr = vbLf Then
                AddRun(sRun, p, x, PageWidth, sFontName)
                sClear.Append(sRun).Append(vbCrLf)
                sRun = ""
                EndLine()
                x = 0
                ' A CR LF pair is one line break.
                If sChr = vbCr And Mid(TheText, i + 1, 1) = vbLf Then i = i + 1
            Else
                sRun = sRun & sChr
            End If
            i = i + 1
        Loop
        AddRun(sRun, p, x, PageWidth, sFontName)
        sClear.Append(sRun)
        EndLine()

        Height = m_LineTop
        For i = 0 To m_Pieces.Count - 1
            p = m_Pieces(i)
            If p.fSuper Then p.Base = p.Base - 0.45! * m_BaseH
            If p.fSub Then p.Base = p.Base + 0.15! * m_BaseH
            m_Pieces(i) = p
            nBottom = p.Base + 0.25! * p.H
            If nBottom > Height Then Height = nBottom
        Next
        If bGetClearText Then ClearText = ClearText & sClear.ToString()
    End Sub

    ''' <summary>A point of the box, from its top-left corner, in drawing units (transformed when bHasTrans).</summary>
    Private Sub BoxPoint(ByVal dx As Single, ByVal dDown As Single, ByRef x As Single, ByRef y As Single)
        x = Text_X + dx
        y = Text_Y - dDown
        If bHasTrans And Not v_mat3x3 Is Nothing Then LibMath.Transform2xy(x, y, v_mat3x3)
    End Sub

    ''' <summary>Bounds of the piece's box after the transform.</summary>
    Private Sub PieceBox(ByRef p As Piece, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
        Dim xs(3), ys(3) As Single
        Dim k As Integer
        BoxPoint(p.x, p.Base - 0.8! * p.H, xs(0), ys(0))
        BoxPoint(p.x + p.W, p.Base - 0.8! * p.H, xs(1), ys(1))
        BoxPoint(p.x + p.W, p.Base + 0.25! * p.H, xs(2), ys(2))
        BoxPoint(p.x, p.Base + 0.25! * p.H, xs(3), ys(3))
        x1 = xs(0) : x2 = xs(0) : y1 = ys(0) : y2 = ys(0)
        For k = 1 To 3
            If xs(k) < x1 Then x1 = xs(k)
            If xs(k) > x2 Then x2 = xs(k)
            If ys(k) < y1 Then y1 = ys(k)
            If ys(k) > y2 Then y2 = ys(k)
        Next
    End Sub

    Private Sub CalcBorder()
        Dim nRight As Single
        Dim xs(3), ys(3) As Single
        Dim k As Integer
        For Each p As Piece In m_Pieces
            If p.x + p.W > nRight Then nRight = p.x + p.W
        Next
        BoxPoint(0, 0, xs(0), ys(0))
        BoxPoint(nRight, 0, xs(1), ys(1))
        BoxPoint(nRight, Height, xs(2), ys(2))
        BoxPoint(0, Height, xs(3), ys(3))
        xMin = xs(0) : xMax = xs(0) : yMin = ys(0) : yMax = ys(0)
        For k = 1 To 3
            If xs(k) < xMin Then xMin = xs(k)
            If xs(k) > xMax Then xMax = xs(k)
            If ys(k) < yMin Then yMin = ys(k)
            If ys(k) > yMax Then yMax = ys(k)
        Next
    End Sub

    Private Function HitsSelection() As Boolean
        Dim x1, y1, x2, y2 As Single
        Dim sx1 As Single = System.Math.Min(selx1m, selx2m)
        Dim sx2 As Single = System.Math.Max(selx1m, selx2m)
        Dim sy1 As Single = System.Math.Min(sely1m, sely2m)
        Dim sy2 As Single = System.Math.Max(sely1m, sely2m)
        For Each p As Piece In m_Pieces
            If Len(Trim(p.sText)) <> 0 Then
                PieceBox(p, x1, y1, x2, y2)
                If x1 <= sx2 And x2 >= sx1 And y1 <= sy2 And y2 >= sy1 Then Return True
            End If
        Next
    End Function

    ''' <summary>Placement of a piece for vector text: its baseline start, then the document's transform.</summary>
    Private Function PieceMatrix(ByRef p As Piece) As Single(,)
        Dim m(3, 3) As Single
        Dim r(3, 3) As Single
        Dim i, j, k As Integer
        m(1, 1) = 1 : m(2, 2) = 1 : m(3, 3) = 1
        m(3, 1) = Text_X + p.x
        m(3, 2) = Text_Y - p.Base
        If Not (bHasTrans And Not v_mat3x3 Is Nothing) Then Return m
        For i = 1 To 3
            For j = 1 To 3
                For k = 1 To 3
                    r(i, j) = r(i, j) + m(i, k) * v_mat3x3(k, j)
                Next
            Next
        Next
        Return r
    End Function

    Private Sub DrawPieces(ByVal sKey As String)
        Dim sFontName As String
        Dim lFontSet As Integer
        Dim x, y As Single
        Dim nAngle As Single
        Dim nH As Single
        Dim fSVG As Boolean = prgGlobals.oDim(avIndex).WriteToSVG
        Dim sBaseFont As String = FontName(TextStyleIndex)
        Dim nBaseH As Single = m_BaseH
        If bHasTrans And Not v_mat3x3 Is Nothing Then nAngle = prgGlobals.oMath(avIndex).GetTransformationAngle(v_mat3x3)
        If fSVG Then
            BoxPoint(0, 0, x, y)
            prgGlobals.oCyrazo(avIndex).oSVG.BeginTextSpan(sKey, sBaseFont, x, y, nBaseH, False, False, False, False, 0, prgGlobals.oProp(avIndex).GetPalColorHdc(prgGlobals.oDim(avIndex).CurrentColor), 0)
        End If
        For Each p As Piece In m_Pieces
            If Len(Trim(p.sText)) <> 0 Then
                prgGlobals.oProp(avIndex).GetFontName(p.iFont, sFontName, lFontSet)
                BoxPoint(p.x, p.Base, x, y)
                nH = p.H
                If fSVG Then
                    prgGlobals.oCyrazo(avIndex).oSVG.AddTextSpan(sKey, p.sText, sFontName, x, y, nH, p.fBold, p.fItalic, p.fUnderline, p.fStrike, p.fSuper, p.fSub, prgGlobals.oProp(avIndex).GetPalColorHdc(p.iColor))
                ElseIf DxfOutOn <> 0 Then
                    nH = 0.6! * p.H
                    prgGlobals.oModCyrazo(avIndex).DxfTEXT(x, y, Text_Z, nH, nAngle, "FONT" & p.iFont, p.sText)
                Else
                    nH = 0.6! * p.H
                    prgGlobals.oCyrazo(avIndex).mVectorText(p.sText, sFontName, nH, PieceMatrix(p), p.fBold, p.fItalic, p.fUnderline, p.fStrike, lFontSet, p.iColor, False, 0, 0)
                End If
            End If
        Next
        If fSVG Then prgGlobals.oCyrazo(avIndex).oSVG.EndTextSpan(0)
    End Sub

    ''' <summary>
    ''' Lays the text out at FontSize (a factor of TextInitHeight) within PageWidth (0 or less: no
    ''' wrapping) and does what the flags ask. sKey names the item in an SVG export.
    ''' </summary>
    Public Sub DrawTheText(ByVal FontSize As Single, ByVal PageWidth As Single, Optional ByVal sKey As String = Nothing)
        If avIndex = 0 Then avIndex = prgGlobals.o_index
        If avIndex = 0 Or Len(TheText) = 0 Then
            Height = 0
            Exit Sub
        End If
        Layout(FontSize, PageWidth)
        If bCalcBorder Then CalcBorder()
        If bSelect Then m_isSelected = HitsSelection()
        If bDraw Then DrawPieces(sKey)
    End Sub
End Class

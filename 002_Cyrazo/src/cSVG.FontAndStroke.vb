' Converts SVG text and stroke settings into output values: a text style attribute string, and a
' stroke width scaled from viewBox units through centimetres to screen pixels.
#Region "Imports"

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


#End Region

Partial Friend Class cSVG

#Region "Private Variables"

#End Region

#Region "Private Functions"

	Private Function FontStyle(ByRef RGBFill As Integer, ByRef sFontFamily As String, ByRef FontSizeS As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean) As String

		' The empty-family and zero-size defaults are written back to the caller through ByRef;
		' underline wins over strikethrough.
		If Len(sFontFamily) = 0 Then sFontFamily = C_FontFamily
		If FontSizeS = 0 Then FontSizeS = 1
		Return vbCrLf & m_Tab & " style=" & frIn("font-family:" & sFontFamily & "; font-size:" & Trim(Str(FontSizeS)) & "px; font-weight:" & IIf(fBold, "bold", "normal") & "; font-style:" & IIf(fItalic, "italic", "normal") & "; text-decoration:" & IIf(fUnderline, "underline", IIf(fStrikethrough, "line-through", "normal")) & "; fill:" & sSVGColor(RGBFill))

	End Function

	Public Function lStrokeWidthByName(ByRef mStrokeWidth As String) As Single

		' A zero viewBox dimension skips the calculation, so the function returns 0.
		If Not (m_ViewBoxWidth = 0 Or m_ViewBoxHeight = 0) Then
			Dim k As Single, z As Single, STroke As Single
			k = (m_WidthCM / m_ViewBoxWidth)
			z = (m_HeightCM / m_ViewBoxHeight)
			' 567 twips per centimetre; e.g. k=0.3, z=0.4, value 2, 15 twips/pixel gives
			' 0.5*2*567/15=37.8.
			STroke = System.Math.Sqrt((k ^ 2) + (z ^ 2)) * SVGValX(mStrokeWidth) * 567 / VB6.Support.TwipsPerPixelX()
			' Continuing the example, 37.8 halves and truncates to 18; results below 1 become 1.
			STroke = Int(STroke / 2)
			If STroke <= 0 Then STroke = 1
			lStrokeWidthByName = STroke * m_DefStrokeWidth
		End If

	End Function

#End Region

End Class

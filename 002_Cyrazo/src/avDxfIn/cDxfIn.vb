Imports Microsoft.VisualBasic.Compatibility

Namespace avDxfIn
	<System.Runtime.InteropServices.ProgId("cDxfIn_NET.cDxfIn")> _
	Public Class cDxfIn

		''Constructor
		Public Sub New()
			MyBase.New()
			prgGlobals.oProp.InitProperties()
			Dim fNoText, fNoBlock, fNoDimension As Boolean
			' Unset Booleans are False, so by default text, blocks and dimensions are all
			' imported.
			prgSxd3.SetInMethods(fNoText, fNoBlock, fNoDimension)
		End Sub

		Public Sub SetProperties(ByRef lLanguage As Integer, ByRef fWinFonts As Boolean, ByRef sFonts() As String, ByRef lFontsSet() As Integer, ByRef Palette0() As Integer)
			prgGlobals.oProp.Language = lLanguage
			prgGlobals.oProp.WinFontsEnabled = fWinFonts
			' Element 0 of both arrays sets the default font and charset, so each array needs at
			' least one element.
			prgGlobals.oProp.FontName = sFonts(0)
			prgGlobals.oProp.FontCharset = lFontsSet(0)
			prgGlobals.oProp.SetFonts(sFonts, lFontsSet)
			prgGlobals.oProp.SetPalette(Palette0)
		End Sub

		Public Sub SetMethods(Optional ByRef fNoText As Boolean = False, Optional ByRef fNoBlock As Boolean = False, Optional ByRef fNoDimension As Boolean = False)
			prgSxd3.SetInMethods(fNoText, fNoBlock, fNoDimension)
		End Sub

		''Dxf Input Method
		''    filname     Input filname as a String (an empty String initializes default values)
		''    Properties  if true Properties consessions are initialized with
		''                Properties array values given as input below
		''    Properties  Pass a String array(0 to 34) here if using Properties = True
		Public Function DxfIn(ByRef sFile As String, ByRef fProperties As Boolean, ByRef sProp() As String) As Object
			' A blank or all-space file name skips the import and the function returns Nothing.
			If Trim(sFile) <> vbNullString Then
				If fProperties Then
					prgGlobals.Properties_On = True
					prgGlobals.sProperties = VB6.CopyArray(sProp)
				Else
					ReDim prgGlobals.sProperties(0)
				End If
				prgDxfin.o_index = 1
				DxfIn = prgDxfin.StartDxfIn(Trim(sFile))
			End If
		End Function
	End Class
End Namespace

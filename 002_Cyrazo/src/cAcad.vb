Option Strict Off
Option Explicit On

Friend Class cAcad
	
	
	Private avIndex As Integer
	
	''' <summary>
	''' Reads the whole file and treats it as text DXF only when it contains "ENTITIES" (any case)
	''' and at least one CR or LF, and does not start with "AC"; otherwise it returns False.
	''' </summary>
	Private Function IsDXFFile(ByRef sFile As String) As Boolean
		
		If LibFileIO.IsFile(sFile) Then
			Dim sData As String
			Dim iFF As Short
			' The buffer is sized to the file length so that FileGet reads the entire content in
			' one call.
			sData = Space(FileLen(sFile))
			iFF = FreeFile
			FileOpen(iFF, sFile, OpenMode.Binary)
			FileGet(iFF, sData)
			Call LibFileIO.FileClose(iFF)
			
			sData = UCase(sData)
			
			If InStr(sData, "ENTITIES") <> 0 And (InStr(sData, Chr(13)) <> 0 Or InStr(sData, Chr(10)) <> 0) Then
				If Mid(sData, 1, 2) <> "AC" Then
					IsDXFFile = True
				End If
			End If
		End If
		
	End Function
	
	Public Function ImportACADFile(ByRef sACADFile As String, ByRef pInsX As Single, ByRef pInsY As Single, ByRef pInsZ As Single, ByRef sLayerNames As String, ByRef sDxfProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean, ByRef myIndex As Integer) As Boolean
		'PURPOSE----------Import a DXF file to current Model Space
		'INPUTS -- sACADFile, pInsX, pInsY, pInsZ
		
		If LibFileIO.IsFile(sACADFile) = True AndAlso IsDXFFile(sACADFile) = True Then
			Dim ImportBlock As New cACADIn
			' Every argument is passed unchanged, and the result of cACADIn becomes this method's
			' result.
			ImportACADFile = ImportBlock.ImportDXFFile(sACADFile, pInsX, pInsY, pInsZ, sLayerNames, sDxfProperties, fNoText, fNoBlock, fNoDimension, myIndex)
		End If
		
	End Function
End Class

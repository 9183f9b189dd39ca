Option Strict Off
Option Explicit On
''' <summary>
''' Files that import Cyrazo also see its module LibFileIO, whose FileClose closes the number in
''' Cyrazo's own table of open files. The program's files are closed in its own table here.
''' </summary>
Module modFileClose
	Public Sub FileClose(ByVal ParamArray FileNumbers() As Integer)
		Microsoft.VisualBasic.FileSystem.FileClose(FileNumbers)
	End Sub
End Module

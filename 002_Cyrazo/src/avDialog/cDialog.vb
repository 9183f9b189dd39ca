' Passes a trimmed file name to prgBox.StartDialog and returns its result; a blank name returns
' False.
Imports System.Runtime.InteropServices

Namespace avDialog
<ProgId("cDialog_NET.cDialog")> Public Class cDialog
	
	Public Function Dialog(ByRef sFile As String) As Boolean
		
		If Trim(sFile) <> Nothing Then
			Return prgBox.StartDialog(Trim(sFile))
		End If
		
	End Function
End Class
End Namespace

' Holds a Cyrazo object reference, an index and a math helper that the constructor creates, and
' reads image data out of an XML tree.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Cyrazo.avMath
Friend Class cXMLImport
	Public oCyrazo As Object
	Public mIndex As Integer
	Dim m_Math As cCyrazoMath
	
	Private Function GetImageData(ByRef root As XmlElement, ByRef sName As String, ByRef lType As Integer) As String
		
		On Error GoTo L0
        ' Looks for an Images/Image child that matches both name and type, and returns its Data
        ' attribute. With no match the function returns Nothing.
        If Not root.SelectSingleNode("Images/Image[@Name='" & sName & "' and @Type='" & lType & "']") Is Nothing Then
            GetImageData = root.SelectSingleNode("Images/Image[@Name='" & sName & "' and @Type='" & lType & "']").Attributes.GetNamedItem("Data").Value
        End If
        Exit Function

L0:
        Resume Next

	End Function
	
	
	Private Sub Class_Initialize_Renamed()
        m_Math = New cCyrazoMath
	End Sub
	
	Public Sub New()
		MyBase.New()
		Call Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		
	End Sub
End Class

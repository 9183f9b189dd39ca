' Offers a COM entry point that passes a non-blank file path to StartVertex and returns its
' result.
Namespace avVertex
<System.Runtime.InteropServices.ProgId("cVertex_NET.cVertex")> Public Class cVertex
    Public Function DoVertex(ByRef sFile As String) As Boolean

        If Trim(sFile) = vbNullString Then Exit Function

        DoVertex = StartVertex(sFile)

        Exit Function

    End Function
End Class
End Namespace

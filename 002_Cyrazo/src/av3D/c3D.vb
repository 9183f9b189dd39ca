' COM entry point: rejects a blank file name and passes the trimmed name to Start3D.
Option Strict Off
Option Explicit On

Namespace av3D

<System.Runtime.InteropServices.ProgId("c3D_NET.c3D")> Public Class c3D

    Public Function get3D(ByRef sFile As String) As Boolean
        If Trim(sFile) = vbNullString Then Exit Function
        get3D = prg3D.Start3D(Trim(sFile))
    End Function

End Class

End Namespace

Option Strict Off
Option Explicit On

''' <summary>
''' MD5 digest of a string, returned as 32 lower-case hex digits. The string is hashed in the
''' system ANSI code page, one byte per character.
''' </summary>
Friend Class clsMD5

    Public Function CalculateMD5(ByVal sText As String) As String
        Dim bHash() As Byte
        Dim sb As New System.Text.StringBuilder(32)
        Dim i As Integer
        Using oMD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            bHash = oMD5.ComputeHash(System.Text.Encoding.Default.GetBytes(sText))
        End Using
        For i = 0 To UBound(bHash)
            sb.Append(bHash(i).ToString("x2"))
        Next i
        CalculateMD5 = sb.ToString()
    End Function
End Class

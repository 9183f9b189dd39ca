' Exposes two file conversions through a COM ProgId. Each returns False without converting when
' its input path is blank or the APL file does not exist.
Imports System.Runtime.InteropServices

Namespace avDxfApl
<ProgId("cDxfApl_NET.cDxfApl")> Public Class cDxfApl


    Public Function ConvertDxfToApl(ByRef sFile As String) As Boolean
        If Trim(sFile) <> "" Then
            ConvertDxfToApl = StartDxfToApl(Trim(sFile))
        End If
    End Function


    Public Function ConvertAplToWMF(ByRef sAplFile As String, ByRef sWMFFile As String, ByRef UnitCm As Single) As Boolean
        Dim previousMbfFormat As Boolean
        If IsFile(sAplFile) Then
            ' The shared MBF_Format flag is off only during the conversion and is restored in
            ' Finally, even on an exception.
            previousMbfFormat = modUpgradeFunctions.MBF_Format
            modUpgradeFunctions.MBF_Format = False
            Try
                ConvertAplToWMF = fConvertAplToWMF(sAplFile, sWMFFile, UnitCm)
            Finally
                modUpgradeFunctions.MBF_Format = previousMbfFormat
            End Try
        End If
    End Function

End Class
End Namespace

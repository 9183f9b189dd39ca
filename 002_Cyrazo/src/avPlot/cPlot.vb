' Gives COM clients a plotting call that passes a trimmed, non-blank file name to StartPlot.
Imports System.Runtime.InteropServices

Namespace avPlot
    <ProgId("cPlot_NET.cPlot")> _
    Public Class cPlot

        Function Plot(ByRef sFile As String) As Boolean
            ' A blank or whitespace-only name skips StartPlot, so Plot returns its default value,
            ' False.
            If Trim(sFile) <> "" Then
                Plot = StartPlot(Trim(sFile))
            End If
        End Function

    End Class
End Namespace

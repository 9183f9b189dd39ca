' Exposes a COM-visible entry point that trims the given path and hands it to prgedit.StartEdit,
' returning its result.
Imports System.Runtime.InteropServices

Namespace avEdit

    <ProgId("cEdit_NET.cEdit")> _
    Public Class cEdit


        '//-----------------------------------------------------
        '// Only exposed method.
        '//-----------------------------------------------------
        Public Function Edit(ByRef sFile As String) As Boolean

            ' A blank path returns False, the Boolean default, without calling StartEdit.
            If Trim(sFile) = vbNullString Then Exit Function

            Return prgedit.StartEdit(Trim(sFile))

        End Function


    End Class 'cEdit
End Namespace

' Declares a private structure that groups one text record's values: a font name and a text, each
' beside an integer, coordinate pairs, size, escapement, weight, style flags, character set and
' two short values.
Partial Friend Class cModSxd2
#Region " Variables Internas - Constantes "

    ''' <summary>
    ''' Dim fields in a Structure are Public, so any code in cModSxd2 can set them directly.
    ''' </summary>
    Private Structure avTextRec
        Dim lFontLen As Integer
        Dim sFontName As String
        Dim lStrLen As Integer
        Dim sText As String
        Dim xx1 As Single
        Dim yy1 As Single
        Dim xx2 As Single
        Dim yy2 As Single
        Dim xIns As Single
        Dim yIns As Single
        Dim TxtHeight As Single
        Dim TxtWidth As Single
        Dim TxtEscapement As Single
        Dim lTxtWeight As Integer
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrikeOut As Boolean
        Dim lCharSet As Integer
        Dim iClr As Short
        Dim iAlign As Short
    End Structure


#End Region

End Class

''' <summary>
''' Form type with no members or behaviour of its own.
''' </summary>
Friend Class FrmImageX
    Inherits System.Windows.Forms.Form
End Class

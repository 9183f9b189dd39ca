''' <summary>
''' Declares the FrmImageX class, whose body here adds no members or behaviour.
''' </summary>
Friend Class FrmImageX

End Class

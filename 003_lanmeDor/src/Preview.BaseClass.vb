Imports System.Security.Permissions
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Compatibility
Imports ESCPOSEmulator.ESCPOS
Imports CYRAZO_Software.CyrazoBasic
Imports System.Convert
Imports System.Math

Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl


#Region " General Events "

    'Property Changed
#End Region

End Class

Option Strict Off
Option Explicit On
Namespace WMI
    ''' <summary>
    ''' One of the machine's printers, as the framework lists them. It names no driver or port, so
    ''' those stay empty.
    ''' </summary>
    Public Class Printer
        Public PrinterName As String
        Public DriverName As String = ""
        Public PortName As String = ""

        Public Shared Function List() As Printer()
            Dim oList As New List(Of Printer)
            For Each sName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                oList.Add(New Printer With {.PrinterName = sName})
            Next
            Return oList.ToArray()
        End Function
    End Class
End Namespace

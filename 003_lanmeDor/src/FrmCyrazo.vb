' Relays each page-printing progress event from CCyrazo1 to the shared modGen.oGlEvents, passing
' the current and maximum page numbers.
Imports System.Windows
Friend Class FrmCyrazo

    Private Sub cCyrazo1_PrintingPage(ByVal eventSender As Object, ByVal eventArgs As Cyrazo.cCyrazo.PrintingPageEventArgs) Handles CCyrazo1.PrintingPage
        modGen.oGlEvents.RaiseEventPrintingPage(eventArgs.lNowPage, eventArgs.lMaxPage)
    End Sub
End Class

Option Strict Off
Option Explicit On
''' <summary>
''' What the Preview, FrmCyrazo and cPDF share. The file, temp and image helpers are Cyrazo's
''' (LibFileIO, LibGen, LibMath, cImageX); only what Cyrazo has no copy of stands here.
''' </summary>
Module modGen
    ' FrmCyrazo raises the print progress through it, and the Preview listens.
    Public oGlEvents As cEvents

    ' The page settings the Preview hands to Cyrazo, under Cyrazo's own names; the margin is the
    ' one 001 sets as apPaperMargin.
    Public Const AVP_PAGE_WIDTH As Cyrazo.CyrazoProp = Cyrazo.CyrazoProp.PrintPaperX_MM_p
    Public Const AVP_PAGE_HEIGHT As Cyrazo.CyrazoProp = Cyrazo.CyrazoProp.PrintPaperY_MM_p
    Public Const AVP_PAGE_MARGIN As Cyrazo.CyrazoProp = Cyrazo.CyrazoProp.PrintPaperMarginXY_MM_p

    ''' <summary>
    ''' The default printer's name, with the driver and port that oPrinters lists for it. Nothing
    ''' is changed when the default printer is not in the list.
    ''' </summary>
    Public Sub GetDefaultPrinter(ByRef oPrinters() As WMI.Printer, ByRef sName As String, ByRef sDriver As String, ByRef sPort As String)
        Dim sDefault As String = New System.Drawing.Printing.PrinterSettings().PrinterName
        For Each oPrinter As WMI.Printer In oPrinters
            If UCase(oPrinter.PrinterName) = UCase(sDefault) Then
                sName = oPrinter.PrinterName
                sDriver = oPrinter.DriverName
                sPort = oPrinter.PortName
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Windows keeps the default printer as "name,driver,port" in the device entry of the
    ''' profile's windows section.
    ''' </summary>
    Public Sub SetDefaultPrinter(ByRef sName As String, ByRef sDriver As String, ByRef sPort As String)
        LibApi.WriteProfileString("windows", "device", sName & "," & sDriver & "," & sPort)
    End Sub
End Module

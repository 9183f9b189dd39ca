' RaiseEventPrintingPage hands the current and maximum page numbers by reference to every
' PrintingPage handler.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("cEvents_NET.cEvents")> Public Class cEvents
	Public Event PrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer)
	
	Friend Sub RaiseEventPrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer)
		RaiseEvent PrintingPage(lNowPage, lMaxPage)
	End Sub
End Class

' Fetches the text of a web page by navigating the hosted browser and pumping window messages
' until the shared fComplete flag is set. Either DocumentCompleted or a Timer1 tick sets the flag.
' GetLastVersion then returns the page body's text and closes the form.
Option Strict Off
Option Explicit On
Friend Class FrmUpdates
    Inherits System.Windows.Forms.Form

    Dim fComplete As Boolean

	
	Public Function GetLastVersion(ByRef sURL As String) As String
		
		' Reset before navigating so a flag left by an earlier load or tick cannot end the wait at
		' once.
		fComplete = False
        WebBrowser1.Navigate(New System.Uri(sURL))
		
		While Not (fComplete)
			System.Windows.Forms.Application.DoEvents()
		End While
		
        ' Gives an empty string when no document was loaded, for example when the timer ended the
        ' wait first.
        If WebBrowser1.Document Is Nothing OrElse WebBrowser1.Document.DomDocument Is Nothing Then
            GetLastVersion = ""
        Else
            GetLastVersion = WebBrowser1.Document.DomDocument.Body.outerText
        End If

		Me.Close()
		
	End Function
	
	Private Sub FrmUpdates_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Whenever the timer ticks, it ends the wait in GetLastVersion at this 7000 ms interval,
        ' even if no page completes.
        Timer1.Interval = 7000
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		fComplete = True
	End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        Dim s As String

        s = eventArgs.Url.ToString

        fComplete = True
    End Sub

End Class

Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class frmAbout
   Inherits System.Windows.Forms.Form
	
   Public DaysLeft As Integer
   Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
      ChangeControlsFont(Me)
      ' An empty translation counts as missing, so the designer caption is kept.
      Dim sCaption As String = g_oTranslator.GetText("ABOUT")
      If sCaption <> "" Then Me.Text = sCaption
      lblCopyright.Text = GetCopyright()
      Dim sVersion As String = g_oTranslator.GetText("VERSION")
      If sVersion = "" Then sVersion = "Version"
      ' Only major, minor and build are shown, so version 2.1.350 with no translation reads
      ' "Version 2.1.350".
      lblVersion.Text = sVersion & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
		
      If g_SerialNumber <> "" Then
         ' The line break puts the number on a second line, which is why the label gets double
         ' height below.
         Lab_SerialNumber.Text = "Serial number:" & vbCrLf & g_SerialNumber
      End If
		
      ' From here any failing layout statement is skipped and the ones after it still run.
      On Error Resume Next
      ' At 96 DPI, 15 twips make one pixel, so 360 twips become 24 pixels.
      Lab_DaysLeft.Top = VB6.TwipsToPixelsY(360)
      Lab_DaysLeft.Left = VB6.TwipsToPixelsX(120)
      Lab_DaysLeft.Width = VB6.TwipsToPixelsX(4335)
      Lab_DaysLeft.Height = VB6.TwipsToPixelsY(255)
      Lab_SerialNumber.Left = VB6.TwipsToPixelsX(120)
      Lab_SerialNumber.Width = VB6.TwipsToPixelsX(3630)
      If g_SerialNumber = "" Then
         Lab_SerialNumber.Height = VB6.TwipsToPixelsY(255)
      Else
         Lab_SerialNumber.Height = VB6.TwipsToPixelsY(510)
      End If
      lblCopyright.Top = VB6.TwipsToPixelsY(120)
      lblCopyright.Left = VB6.TwipsToPixelsX(3450)
      lblCopyright.Width = VB6.TwipsToPixelsX(3840)
      lblCopyright.Height = VB6.TwipsToPixelsY(600)
      lblVersion.Top = VB6.TwipsToPixelsY(4080)
      lblVersion.Left = VB6.TwipsToPixelsX(4080)
		
      cmdOK.Width = VB6.TwipsToPixelsX(495)
      cmdOK.Height = VB6.TwipsToPixelsY(375)
      cmdOK.Location = New System.Drawing.Point(VB6.TwipsToPixelsX(6720), VB6.TwipsToPixelsY(4680))
   End Sub

   Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
      Me.Close()
   End Sub

   Private Sub frmAbout_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
      Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

      ' Zeroing the code makes the lines below mark Escape as handled.
      If KeyAscii = System.Windows.Forms.Keys.Escape Then
         KeyAscii = 0
         Me.Close()
      End If

      eventArgs.KeyChar = Chr(KeyAscii)
      If KeyAscii = 0 Then
         eventArgs.Handled = True
      End If
    End Sub

    Private Sub Lab_SerialNumber_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Lab_SerialNumber.Click
        ' The guard leaves the clipboard untouched when there is no serial.
        If g_SerialNumber <> "" Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(g_SerialNumber)
        End If
    End Sub
End Class

' Lets the user enter, activate or deactivate a product serial number. On load, each caption is
' translated through g_oTranslator using the control's Tag, and the current g_SerialNumber is
' shown. A successful activation turns g_DemoMode off, updates g_SerialNumber and stores the
' number in the machine-wide registry. Deactivation turns demo mode back on. The buy and
' deactivate buttons share one spot, and the demo flag picks which one shows.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32.Registry
Partial Friend Class FrmEnterKey
	Inherits System.Windows.Forms.Form

	Private Sub FrmEnterKey_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim stext As String
		ChangeControlsFont(Me)
		Me.KeyPreview = True
		' A blank translation keeps the designer caption.
		stext = g_oTranslator.GetText(Me.Tag)
		If Len(stext) <> 0 Then Me.Text = stext

		stext = g_oTranslator.GetText(CMD_OK.Tag)
		If Len(stext) <> 0 Then CMD_OK.Text = stext
		stext = g_oTranslator.GetText(CMD_Cancel.Tag)
		If Len(stext) <> 0 Then CMD_Cancel.Text = stext
		stext = g_oTranslator.GetText(CMD_BUY.Tag)
		If Len(stext) <> 0 Then CMD_BUY.Text = stext
		stext = g_oTranslator.GetText(LAB_REGISTER.Tag)
		If Len(stext) <> 0 Then LAB_REGISTER.Text = stext
		stext = g_oTranslator.GetText(Button1.Tag)
		If Len(stext) <> 0 Then Button1.Text = stext

		' Only one of the buy and deactivate buttons is visible. Outside demo mode, the deactivate
		' button takes the buy button's place.
		If g_DemoMode = True Then
			Button1.Visible = False
		Else
			Button1.Left = CMD_BUY.Left
			Button1.Top = CMD_BUY.Top
			CMD_BUY.Visible = False
		End If

		TXT_SN.Text = g_SerialNumber

	End Sub

	Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
		Me.Close()
	End Sub

	Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click

		Dim stext As String
		' Errors are ignored, so a failed registry write still lets the form close.
		On Error Resume Next
		stext = Trim(TXT_SN.Text)

		' Blank input does nothing. An invalid number only clears the box and keeps the form open.
		' A valid number closes the form whether or not activation succeeded.
		If stext <> "" Then
			If IsValidSN(stext, False) = False Then
				TXT_SN.Text = ""
			Else
				If IntegerToBoolean(ActivateSN(stext)) Then
					g_DemoMode = False
					g_SerialNumber = stext
					Dim Key As Microsoft.Win32.RegistryKey
					' The key under HKEY_LOCAL_MACHINE is opened for writing, and created if it
					' does not exist.
					Key = LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2", True)

					If Key Is Nothing Then
						Key = LocalMachine.CreateSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2")
					End If

					Key.SetValue("SerialNumber", stext)
				End If
				Me.Close()
			End If
		End If
	End Sub

	Private Sub FrmEnterKey_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' KeyPreview lets the form see Esc (27) first. It closes the form, and the key is marked
		' as handled.
		If KeyAscii = 27 Then
			KeyAscii = 0
			Me.Close()
		End If
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub


	Private Sub CMD_BUY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_BUY.Click
		Dim sText As String
		sText = g_oTranslator.GetText("CYRAZO_WEB_SITE")
		' Falls back to a default site when there is no translated address.
		If sText = "" Then sText = "http://www.vendor.example/"
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		OpenWeb(sText, Me.Handle.ToInt32)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

		' The form closes only when deactivation reports success.
		If IntegerToBoolean(DeActivateSN()) Then
			g_DemoMode = True
			Me.Close()
		End If

	End Sub
End Class

Imports Microsoft.VisualBasic.Compatibility

Friend Class frmSplash
	
	
	Private Sub frmSplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		'Ajustar el tamaño del textoe n los controles según el orden regional
        ChangeControlsFont(Me)
		
		'Comprueba que el separador decimal sea punto
        Cyrazo.prgSxd4.RegionalSettingsTest()
		
		'Activa el evento keypress
		Me.KeyPreview = True
		
		'Indica que se ha cargado la pantalla inicial
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		lblVersion.Text = g_oTranslator.GetText("VERSION")
		' An empty translation falls back to "Version"; for version 3.2.15 the label reads
		' "Version 3.2.15", with the revision never shown.
		If lblVersion.Text = "" Then lblVersion.Text = "Version"
		
		'Muestra la versión
		lblVersion.Text = lblVersion.Text & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
		
		'Muestra el copyright
		lblCopyright.Text = GetCopyright
		
		' From here on any error in the layout code is skipped and the next statement runs; errors
		' above this line still propagate.
		On Error Resume Next
		'muestra la imagen de presentación
		Picture1.Left = 0 : Picture1.Top = 0
		'muestra la imagen
		Picture1.Width = 500 : Picture1.Height = 350
		
		' Width and Height are the outer size, border included, so the client area ends up a
		' little smaller than 500 x 350.
		Me.Width = Picture1.Width : Me.Height = Picture1.Height
		
		lblVersion.Top = 272 : lblVersion.Left = 272 : lblCopyright.Top = 8 : lblCopyright.Left = 230 : lblCopyright.Width = 256 : lblCopyright.Height = 40
		Lab_TrialMessage.Top = 8 : Lab_TrialMessage.Left = 8
		Lab_DaysLeft.Top = 22 : Lab_DaysLeft.Left = 8 : Lab_DaysLeft.Width = 289 : Lab_DaysLeft.Height = 17
		
	End Sub
	
	Private Sub frmSplash_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' Puts back the cursor that Load set to wait.
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub

	Private Sub frmSplash_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case 27 'ESC
				KeyAscii = 0
				Me.Close()
		End Select
		' Only Escape is turned into zero and marked handled; every other key passes through
		' unchanged.
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then eventArgs.Handled = True
	End Sub
End Class

' Modal-style input form built from two control arrays, TXT_dialog text fields and CMD_dialog
' buttons. Pressing a button or a key closes the form and leaves the outcome in public fields that
' the caller reads afterwards. fOk marks acceptance, fPgUp and fPgDn mark paging requests, and
' rText holds the entered values. Enter and the Up and Down arrows move focus between controls by
' sending Tab or Shift+Tab. Escape closes without accepting.
Option Strict Off
Option Explicit On
Namespace avDialog
Friend Class frmDialog
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set only on OK, or on Enter when there is a single text field; every other close leaves it
	''' False.
	''' </summary>
	Public fOk As Boolean
	''' <summary>
	''' Late-bound so it can be re-dimensioned on each accept; values sit at indexes 1 to the text
	''' array's UBound, and index 0 stays empty.
	''' </summary>
	Public rText As Object
	Public fPgDn As Boolean
	Public fPgUp As Boolean
	
	''' <summary>
	''' The outcome is chosen by the button's caption, not its index, so renaming a caption changes
	''' its behaviour.
	''' </summary>
	Private Sub CMD_dialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_dialog.Click
		Dim Index As Short = CMD_dialog.GetIndex(eventSender)
		
		Dim strText As String
		
		strText = UCase(Trim(CMD_dialog(Index).Text))
		
		' All three flags are cleared first, so at most one outcome is reported per close.
		fPgUp = False
		fPgDn = False
		fOk = False
		
		Select Case strText
			Case "OK", "ΟΚ"
				'pares pou epistrefei times sto arxiko form
				Dim sDialog As Short
				' UBound of the control array; for example, 3 gives rText(0..3) with slots 1 to 3
				' filled from fields 1 to 3.
				sDialog = TXT_dialog.UBound
				If sDialog >= 0 Then
					ReDim rText(TXT_dialog.UBound)
					For Index2 As Short = 1 To sDialog
						rText(Index2) = RTrim(TXT_dialog(Index2).Text)
					Next Index2
					
				Else
					' With no text fields the caller still gets an array, holding only an empty
					' slot 0.
					ReDim rText(0)
				End If
				fOk = True
				Me.Close()
			Case "CANCEL", "ESC"
				fOk = False
				Me.Close()
			Case "PGDN"
				fPgDn = True
				fOk = False
				Me.Close()
			Case "PGUP"
				fPgUp = True
				fOk = False
				Me.Close()
		End Select
		
	End Sub
	
	''' <summary>
	''' Enter either accepts at once or advances focus; Escape cancels.
	''' </summary>
	Private Sub TXT_dialog_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TXT_dialog.KeyPress
		Dim Index As Short = TXT_dialog.GetIndex(eventSender)
		
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii = System.Windows.Forms.Keys.Return Then
			KeyAscii = 0
			'pare pou einai to place, an vale enter kai einai mono ena tote kleise
			If TXT_dialog.UBound = 1 Then
				
				' This shortcut only applies when field 1 is the sole field, so it fills slot 1
				' just like the OK button.
				ReDim rText(1)
				rText(1) = RTrim(TXT_dialog(1).Text)
				fOk = True
				Me.Close()
				
			Else
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
			
		ElseIf KeyAscii = System.Windows.Forms.Keys.Escape Then 
			KeyAscii = 0
			fOk = False
			Me.Close()
		End If
		' Writing back Chr(0) and setting Handled stops the consumed Enter or Escape from reaching
		' the text box.
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub TXT_dialog_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles TXT_dialog.KeyUp
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier flags sit above the low 16 bits of KeyData, so a result of 0 means no Shift,
		' Ctrl or Alt; for example, Shift+Up gives 1 and is ignored.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = TXT_dialog.GetIndex(eventSender)
		' Focus moves in KeyDown; here the arrow is only kept from the control.
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then
				KeyCode = 0
				eventArgs.Handled = True
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 
				KeyCode = 0
				eventArgs.Handled = True
			End If
		End If
	End Sub
	
	''' <summary>
	''' Up moves focus to the previous control and Down to the next, by sending keystrokes to the
	''' form.
	''' </summary>
	Private Sub TXT_dialog_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles TXT_dialog.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = TXT_dialog.GetIndex(eventSender)
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("+{TAB}")
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
		End If
	End Sub
	
	''' <summary>
	''' Buttons only react to Escape here; Enter and Space activate them through the normal Click
	''' path.
	''' </summary>
	Private Sub CMD_dialog_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CMD_dialog.KeyPress
		Dim Index As Short = CMD_dialog.GetIndex(eventSender)
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii = System.Windows.Forms.Keys.Escape Then
			KeyAscii = 0
			fOk = False
			Me.Close()
		End If
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub CMD_dialog_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles CMD_dialog.KeyUp
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = CMD_dialog.GetIndex(eventSender)
		' Focus moves in KeyDown; here the arrow is only kept from the control.
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then
				KeyCode = 0
				eventArgs.Handled = True
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 
				KeyCode = 0
				eventArgs.Handled = True
			End If
		End If
	End Sub
	
	''' <summary>
	''' Same arrow-key navigation as the text fields, so the arrows cycle through buttons and fields
	''' alike.
	''' </summary>
	Private Sub CMD_dialog_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles CMD_dialog.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = CMD_dialog.GetIndex(eventSender)
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("+{TAB}")
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
		End If
	End Sub
End Class
End Namespace

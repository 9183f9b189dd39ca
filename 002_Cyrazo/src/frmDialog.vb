' Collects text from an array of input boxes and closes on a button or key, leaving the outcome in
' public fields: fOk for accept, fPgDn or fPgUp for the paging buttons, and rText for the entered
' strings. Button clicks are routed by caption. Keyboard handlers turn Return, Escape and the
' arrow keys into accept, cancel or focus moves through SendKeys. Every closing path sets these
' fields before Close, so they hold the result once the form has closed.
Option Strict Off
Option Explicit On
Friend Class frmDialog
	Inherits System.Windows.Forms.Form
	
	Public fOk As Boolean 'method returns true if OK pressed (false cancel)
    ''' <summary>
    ''' Array sized to the highest text box index; slot 0 is never filled, so entries start at 1.
    ''' </summary>
    Public rText As Object

    ''' <summary>
    ''' Only one of these, or fOk, is True after a button click; the click handler clears all three
    ''' first.
    ''' </summary>
    Public fPgDn, fPgUp As Boolean

    Private Sub CMD_dialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_dialog.Click
        Dim Index As Short = CMD_dialog.GetIndex(eventSender)

        Dim sButton As String
        Dim i As Short

        ' Captions are trimmed and upper-cased, so " ok " matches; the second OK case spells the
        ' word in Greek letters.
        sButton = UCase(Trim(CMD_dialog(Index).Text))
        fPgUp = False
        fPgDn = False
        fOk = False
        Select Case sButton
            Case "OK", "ΟΚ"
                ' With boxes 1 to 3, UBound is 3, rText gets slots 0 to 3 and the loop fills 1 to
                ' 3.
                i = TXT_dialog.UBound()
                If i >= 0 Then
                    ReDim rText(TXT_dialog.UBound())
                    Dim j As Short
                    For j = 1 To i Step 1
                        rText(j) = RTrim(TXT_dialog(j).Text).ToString
                    Next j
                Else
                    ' With no text boxes, fOk is still set and rText holds a single empty slot.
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
	
	Private Sub TXT_dialog_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TXT_dialog.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Dim Index As Short = TXT_dialog.GetIndex(eventSender)
		
		If KeyAscii = System.Windows.Forms.Keys.Return Then 'RETURN
			KeyAscii = 0
			' Return accepts at once only when the highest box index is 1; otherwise it moves on
			' like Tab.
			If TXT_dialog.UBound() = 1 Then
				ReDim rText(1)
				rText(1) = RTrim(TXT_dialog(1).Text)
				fOk = True
				Me.Close()
			Else
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
		ElseIf KeyAscii = System.Windows.Forms.Keys.Escape Then 'ESC
			KeyAscii = 0
			fOk = False
			Me.Close()
		End If
		' A zeroed key becomes Chr(0) and is marked handled, so Return and Escape are not typed
		' into the box.
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub TXT_dialog_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles TXT_dialog.KeyUp
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
        Dim Index As Short = TXT_dialog.GetIndex(eventSender)

		' Focus moves in KeyDown; here the arrow is only kept from the control.
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then 'Up
				KeyCode = 0
				eventArgs.Handled = True
            ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 'Down
				KeyCode = 0
				eventArgs.Handled = True
			End If
		End If
	End Sub
	
	Private Sub TXT_dialog_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles TXT_dialog.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier bits sit above the low 16 key-code bits, so a zero quotient means no Shift,
		' Ctrl or Alt was held.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = TXT_dialog.GetIndex(eventSender)

		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then 'Up
				KeyCode = 0
				' Shift+Tab moves focus to the previous control, Tab to the next.
				System.Windows.Forms.SendKeys.Send("+{TAB}")
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 'Down
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
		End If
	End Sub
	
	Private Sub CMD_dialog_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CMD_dialog.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Dim Index As Short = CMD_dialog.GetIndex(eventSender)

		' Escape on a button cancels just as it does in a text box.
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
			If KeyCode = System.Windows.Forms.Keys.Up Then 'Up
				KeyCode = 0
				eventArgs.Handled = True
            ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 'Down
				KeyCode = 0
				eventArgs.Handled = True
			End If
		End If
	End Sub
	
	Private Sub CMD_dialog_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles CMD_dialog.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim Index As Short = CMD_dialog.GetIndex(eventSender)

		' Same arrow-key focus moves as in the text boxes, so Up and Down walk across boxes and
		' buttons alike.
		If Shift = 0 Then
			If KeyCode = System.Windows.Forms.Keys.Up Then 'Up
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("+{TAB}")
			ElseIf KeyCode = System.Windows.Forms.Keys.Down Then 'Down
				KeyCode = 0
				System.Windows.Forms.SendKeys.Send("{TAB}")
			End If
		End If
	End Sub
End Class

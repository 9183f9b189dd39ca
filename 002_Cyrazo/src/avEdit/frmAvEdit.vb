' Modal text dialog whose public fields carry the outcome back to StartEdit after ShowDialog
' returns.
Imports VB = Microsoft.VisualBasic

Namespace avEdit
Friend Class frmAvEdit
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' fOk is True only after OK, and sText is set only then, so a cancelled dialog leaves sText as
    ''' it was.
    ''' </summary>
    Public fOk As Boolean
    Public sText As String

    Private Sub CMD_CANCEL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_CANCEL.Click
        fOk = False
        Me.Close()
    End Sub

    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        sText = Me.TXT_edit.Text
        fOk = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape closes the dialog as a cancel; the key is then written back unchanged and marked
    ''' handled only when it is character 0.
    ''' </summary>
    Private Sub frmAvEdit_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                fOk = False
                Me.Close()
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
End Class
End Namespace

' Asks for two integer counts, X and Y, and shows the values already in m_Cx and m_Cy. Both counts
' are returned through those same fields. m_fOk is set to True only when OK accepts two counts
' that fit in Integer, and Cancel sets it to False. Captions come from the translator, using each
' control's Tag as the key.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class FrmArray
    Inherits System.Windows.Forms.Form
	Public m_fOk As Boolean
    Public m_Cx As Integer
    Public m_Cy As Integer

    Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
        m_fOk = False
        Me.Close()
    End Sub

    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        ' Val reads only the leading number and gives 0 for text that is not numeric. Math.Round
        ' rounds halves to even, so "2.5" becomes 2 and "3.5" becomes 4.
        Dim dX As Double = System.Math.Round(Val(TXT_CounterX.Text))
        Dim dY As Double = System.Math.Round(Val(TXT_CounterY.Text))
        ' A count outside the Integer range keeps the dialog open.
        If dX > Integer.MaxValue Or dX < Integer.MinValue Or dY > Integer.MaxValue Or dY < Integer.MinValue Then Exit Sub
        ' The range check above keeps these conversions from overflowing.
        m_Cx = dX
        m_Cy = dY
        m_fOk = True
        Me.Close()
    End Sub

    Private Sub FrmArray_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sText As String
        Dim buffer As String
        ChangeControlsFont(Me)

        ' KeyPreview lets the form's KeyPress handler see Escape even while a text box has focus.
        KeyPreview = True
        'trans:
        sText = g_oTranslator.GetText(Tag)
        buffer = sText
        If Len(buffer) Then Text = buffer

        'OK command button
        sText = g_oTranslator.GetText(CStr(CMD_OK.Tag))
        buffer = sText
        ' The buttons fall back to English captions, while the labels keep their designer text
        ' when no translation is found.
        If Len(buffer) = 0 Then buffer = "OK"
        CMD_OK.Text = buffer
        'Cancel command button
        sText = g_oTranslator.GetText(CStr(CMD_Cancel.Tag))
        buffer = sText
        If Len(buffer) = 0 Then buffer = "Cancel"
        CMD_Cancel.Text = buffer

        sText = g_oTranslator.GetText(CStr(Lab_CounterX.Tag))
        buffer = sText
        If Len(buffer) Then Lab_CounterX.Text = buffer

        sText = g_oTranslator.GetText(CStr(Lab_CounterY.Tag))
        buffer = sText
        If Len(buffer) Then Lab_CounterY.Text = buffer

        ' Filling the boxes from m_Cx and m_Cy shows any counts that were set before the form
        ' loaded.
        TXT_CounterX.Text = VB6.Format(m_Cx)
        TXT_CounterY.Text = VB6.Format(m_Cy)
        On Error Resume Next
    End Sub

    Private Sub FrmArray_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Escape Then
            KeyAscii = 0
            Me.Close()
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub
End Class

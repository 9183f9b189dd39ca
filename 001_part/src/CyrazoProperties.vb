' A user control that shows a translated message and keeps its width matched to a host panel:
' Initialize sets the system font on the child controls, stores the panel and swaps in translated
' label text, after which the panel's Resize events and this control's visibility changes copy the
' panel's client width onto the control.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Friend Class CyrazoProperties
    Inherits System.Windows.Forms.UserControl

    Private WithEvents m_oPic As Panel

    Public Sub Initialize(ByRef oPic As Panel)
        Call pChangeControlsFont()
        Dim sMsg As String

        Me.m_oPic = oPic

        ' The label's Tag is the lookup key; an empty translation keeps the designer text, because
        ' Len returns 0 and the If treats 0 as False.
        sMsg = g_oTranslator.GetText(CStr(Me.lblMessage.Tag))
        If Len(sMsg) Then Me.lblMessage.Text = sMsg
    End Sub

    Private Sub lblMessage_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblMessage.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        ' Hovering the message resets the host panel's cursor.
        If Not m_oPic Is Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize

        On Error Resume Next
        ' If m_oPic is Nothing, the null-reference error is skipped and Width stays unchanged.
        Me.Width = Me.m_oPic.ClientRectangle.Width

    End Sub

    Private Sub UserControl_Terminate()

        Me.m_oPic = Nothing

    End Sub

    Private Sub pChangeControlsFont()

        'Change the Controls Font to be consistent with those used by the system
        On Error Resume Next


        Dim objControl As Control


        ' With On Error Resume Next, a control that rejects a font change is passed over and the
        ' loop goes on to the rest.
        For Each objControl In Me.Controls

            objControl.Font = VB6.FontChangeName(objControl.Font, modFunctions.GetFontName)
            objControl.Font = VB6.FontChangeGdiCharSet(objControl.Font, modFunctions.GetFontCharset)

        Next objControl

    End Sub

    Private Sub CyrazoProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Makes the width match the panel again whenever the control is shown or hidden.
        Call m_oPic_Resize(sender, e)
    End Sub
End Class

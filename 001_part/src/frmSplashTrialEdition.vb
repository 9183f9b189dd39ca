Option Strict Off
Option Explicit On

Friend Class frmSplashTrialEdition
    Inherits System.Windows.Forms.Form

    Private Sub frmSplashTrialEdition_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ChangeControlsFont(Me)

        Me.KeyPreview = True

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim sVer As String
        ' An empty result from the translator means no translation, so the English word is used
        ' instead.
        sVer = g_oTranslator.GetText("VERSION")
        If sVer = "" Then
            sVer = "Version"
        End If

        lblVersion.Text = sVer & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        lblCopyright.Text = GetCopyright()

        ' From here on a failing layout assignment is skipped, so the remaining positions are
        ' still applied.
        On Error Resume Next
        Picture1.Left = 0
        Picture1.Top = 0
        Picture1.Width = 500
        Picture1.Height = 350

        ' The form takes the picture's size, so the image fills the whole window.
        Me.Width = Picture1.Width
        Me.Height = Picture1.Height

        lblVersion.Top = 272
        lblVersion.Left = 272
        lblCopyright.Top = 8
        lblCopyright.Left = 230
        lblCopyright.Width = 256
        lblCopyright.Height = 40

        Lab_TrialMessage.Top = 8
        Lab_TrialMessage.Left = 8

        Lab_DaysLeft.Top = 22
        Lab_DaysLeft.Left = 8
        Lab_DaysLeft.Width = 289
        Lab_DaysLeft.Height = 17
    End Sub

    Private Sub frmSplashTrialEdition_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Undoes the wait cursor set in Load.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub frmSplashTrialEdition_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii

            Case System.Windows.Forms.Keys.Escape
                ' Escape has key code 27, which matches the Keys.Escape value. Zeroing it marks
                ' the key as handled, so it is not passed on.
                KeyAscii = 0
                Me.Close()
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

End Class

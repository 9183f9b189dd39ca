Option Strict Off
Option Explicit On

Friend Class frmAboutTrialEdition
	Inherits System.Windows.Forms.Form
	Public DaysLeft As Integer

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Public Sub frmAboutTrialEdition_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim buffer As String
        Dim textbuffer As String
        ChangeControlsFont(Me)

        buffer = g_oTranslator.GetText("ABOUT")
        ' An empty translation leaves the designer caption in place.
        If buffer <> "" Then Me.Text = buffer

        lblCopyright.Text = GetCopyright

        textbuffer = g_oTranslator.GetText("VERSION")
        If textbuffer = "" Then textbuffer = "Version"
        lblVersion.Text = textbuffer & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        ' The serial number is shown only when it is set, is not "DEMO", and neither g_ErgoApps
        ' nor g_CNCApps is true.
        If g_SerialNumber <> "" And g_SerialNumber <> "DEMO" And Not (g_ErgoApps Or g_CNCApps) Then

            Lab_SerialNumber.Text = "Serial number:" & vbCrLf & g_SerialNumber

        End If
        ' From here on, a failing size or position assignment is skipped and the next line still
        ' runs.
        On Error Resume Next

        Width = 501
        Height = 371

        Lab_DaysLeft.Top = 22
        Lab_DaysLeft.Left = 8
        Lab_DaysLeft.Width = 289
        Lab_DaysLeft.Height = 17

        Lab_SerialNumber.Left = 8
        Lab_SerialNumber.Width = 242
        ' A serial number uses two label lines because its text contains a line break.
        If g_SerialNumber = "" Then
            Lab_SerialNumber.Height = 17
        Else
            Lab_SerialNumber.Height = 34
        End If

        lblCopyright.Top = 8
        lblCopyright.Left = 230
        lblCopyright.Width = 256
        lblCopyright.Height = 40

        lblVersion.Top = 272
        lblVersion.Left = 272

        cmdOK.Width = 33
        cmdOK.Height = 25
        cmdOK.Location = New System.Drawing.Point(448, 312)
    End Sub

    Private Sub frmAboutTrialEdition_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' 27 is the ASCII code for Escape; zeroing it marks the key as handled.
        If KeyAscii = 27 Then
            KeyAscii = 0
            Me.Close()
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

    Private Sub Lab_SerialNumber_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Lab_SerialNumber.Click
        ' With no serial number, the clipboard is left unchanged.
        If g_SerialNumber <> "" Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(g_SerialNumber)
        End If
    End Sub

End Class

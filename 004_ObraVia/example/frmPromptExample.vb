' An example of ObraVia's Prompt control: the form hands its typed keys to the prompt, and each
' line that the prompt returns is printed back into its history and shown in the form's title.
Public Class frmPromptExample
    Inherits System.Windows.Forms.Form

    Friend WithEvents Prompt1 As ObraVia.Prompt

    Public Sub New()
        MyBase.New()
        Prompt1 = New ObraVia.Prompt()
        Prompt1.Dock = DockStyle.Fill
        Controls.Add(Prompt1)
        ' The prompt takes no keys by itself: the form sees them first and hands them on.
        KeyPreview = True
        ClientSize = New Size(480, 240)
        Text = "ObraVia Prompt example"
    End Sub

    Private Sub frmPromptExample_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As KeyPressEventArgs) Handles MyBase.KeyPress
        Prompt1.KeyPressPrompt(eventArgs)
    End Sub

    Private Sub Prompt1_ReturnLine(ByVal Sender As Object, ByVal e As ObraVia.Prompt.ReturnLineEventArgs) Handles Prompt1.ReturnLine
        Prompt1.PrintLine("You typed: " & e.sCmd)
        Text = "Last line: " & e.sCmd
    End Sub
End Class

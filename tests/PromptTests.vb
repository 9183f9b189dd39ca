Public Class PromptTests
    Private Shared Sub Type(ByVal p As ObraVia.Prompt, ByVal s As String)
        For Each c As Char In s
            p.KeyPressPrompt(New KeyPressEventArgs(c))
        Next
    End Sub

    <Fact>
    Public Sub EnterRaisesReturnLineAndKeepsLastCommand()
        Using p As New ObraVia.Prompt()
            Dim got As String = Nothing
            AddHandler p.ReturnLine, Sub(s, e) got = e.sCmd
            Type(p, "LINEX")
            Type(p, ChrW(8))
            Assert.Equal("LINE", p.Command)
            Type(p, ChrW(13))
            Assert.Equal("LINE", got)
            Assert.Equal("LINE", p.LastCommand)
            Assert.Equal("", p.Command & "")
        End Using
    End Sub
End Class

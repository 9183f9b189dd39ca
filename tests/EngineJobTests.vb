' The first engine jobs from the program's start (modMain.Main): commands typed at the main
' window's command line, SAVE and NEW from the menu, OPEN typed in the new window; the dialogs
' they bring up are answered as a user would.
' The program keeps its state in globals and in the one set of open forms: tests that start it
' (here and StartTests) run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Class EngineJobTests
    Private Class Run
        Public Main As MDIFormMain
        Public Steps As New List(Of Func(Of Boolean))
        Public TextToType As String
        Public FileToGive As String
        Public Failure As Exception
        Private m_Step As Integer, m_Busy As Boolean, m_Timer As Timer

        Public Sub Type(ByVal s As String)
            For Each c As Char In s & vbCr
                Main.Prompt1.KeyPressPrompt(New Prompt.KeyPressEventArgs(AscW(c)))
            Next
        End Sub

        Public Sub Menu(ByVal sTag As String)
            For Each top As ToolStripMenuItem In Main.MenuStrip1.Items
                For Each it As ToolStripItem In top.DropDownItems
                    If CStr(it.Tag) = sTag Then it.PerformClick() : Exit Sub
                Next
            Next
            Throw New Exception("no menu item " & sTag)
        End Sub

        Public Function Drawing() As Cyrazo.cCyrazo
            Return CType(Main.ActiveMdiChild, frmCyrazo).cCyrazo1
        End Function

        ' Answers a modal dialog: the file dialogs get FileToGive, the text dialog TextToType,
        ' a message box No (nothing to save at the end), any other (the demo nag) is closed.
        Private Sub Answer(ByVal f As Form)
            Dim all As New List(Of Control)
            Dim pending As New Queue(Of Control)(f.Controls.Cast(Of Control))
            While pending.Count > 0
                Dim c As Control = pending.Dequeue()
                all.Add(c)
                For Each k As Control In c.Controls : pending.Enqueue(k) : Next
            End While
            Dim button As Func(Of String, Button) = Function(t) all.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = t)
            If TypeOf f Is FrmText Then
                CType(f, FrmText).Text_Renamed.Text = TextToType
                CType(f, FrmText).CMD_OK.PerformClick()
            ElseIf button("Open") IsNot Nothing OrElse button("Save") IsNot Nothing Then
                all.OfType(Of ComboBox).First(Function(b) b.DropDownStyle = ComboBoxStyle.DropDown).Text = FileToGive
                If button("Open") IsNot Nothing Then button("Open").PerformClick() Else button("Save").PerformClick()
            ElseIf button("No") IsNot Nothing Then
                button("No").PerformClick()
            Else
                f.Close()
            End If
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.Visible AndAlso f.Modal AndAlso Not TypeOf f Is MDIFormMain Then Answer(f) : Exit Sub
                Next
                If Main Is Nothing Then
                    Main = Application.OpenForms.OfType(Of MDIFormMain).FirstOrDefault(Function(m) m.Visible AndAlso m.MdiChildren.Length > 0)
                    Exit Sub
                End If
                If m_Busy OrElse m_Step >= Steps.Count Then Exit Sub
                m_Busy = True
                Main.BeginInvoke(New MethodInvoker(AddressOf RunStep))
            Catch ex As Exception
                Failure = ex
            End Try
        End Sub

        ' A step runs outside the timer's tick, so that the ticks answer the dialogs it opens.
        Private Sub RunStep()
            Try
                If Steps(m_Step)() Then m_Step += 1
                If m_Step = Steps.Count Then Main.Close()
            Catch ex As Exception
                Failure = ex
                m_Step = Steps.Count + 1
                Main.Close()
            End Try
            m_Busy = False
        End Sub

        ' Starts the program for a new user and runs the steps on its UI thread.
        Public Sub Start()
            Dim home As String = IO.Path.Combine(IO.Path.GetTempPath(), "EngineJobTests-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(home)
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
            Dim t As New Threading.Thread(Sub()
                                              m_Timer = New Timer With {.Interval = 300}
                                              AddHandler m_Timer.Tick, AddressOf Tick
                                              m_Timer.Start()
                                              Try
                                                  modMain.Main()
                                              Catch ex As Exception
                                                  Failure = ex
                                              End Try
                                          End Sub)
            t.IsBackground = True
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
            Assert.True(t.Join(400000), "the program did not end")
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
            IO.Directory.Delete(home, True)
            If Failure IsNot Nothing Then Throw New Exception("on the UI thread", Failure)
            Assert.Equal(Steps.Count, m_Step)
        End Sub
    End Class

    ' A step that waits until cond holds, failing with msg after about ticks ticks.
    Private Shared Function Until(ByVal cond As Func(Of Boolean), ByVal msg As String, Optional ByVal ticks As Integer = 400) As Func(Of Boolean)
        Return Function()
                   If cond() Then Return True
                   ticks -= 1
                   Assert.True(ticks > 0, msg)
                   Return False
               End Function
    End Function

    ' The line from 0,0 to 100,50, the circle about 50,25 of radius 20 and the text "Cyrazo" at
    ' 10,20 are the drawing's items, with their handles.
    Private Shared Sub CheckItems(ByVal c As Cyrazo.cCyrazo)
        Dim it = Items(c)
        Assert.Equal({Cyrazo.CyrazoItemType.Line_i, Cyrazo.CyrazoItemType.Text_i, Cyrazo.CyrazoItemType.Ellipse_i}, it.Select(Function(x) x.Item1).ToArray())
        Assert.All(it, Sub(x) Assert.True(x.Item3 > 0))
        Dim p() As Single = it(0).Item2
        Assert.Equal({0.0F, 0.0F, 100.0F, 50.0F}, {p(1), p(2), p(4), p(5)})
        Dim x1, y1, w, h, a As Single, n As Integer
        Assert.True(c.GetTextGeometry(it(1).Item3, x1, y1, w, h, a, n))
        Assert.Equal("Cyrazo", c.GetText(it(1).Item3))
        Assert.Equal({10.0F, 20.0F}, {x1, y1})
        Assert.True(c.GetEllipseGeometry(it(2).Item3, x1, y1, w, h, a))
        Assert.Equal({50.0F, 25.0F, 20.0F, 20.0F}, {x1, y1, w, h})
    End Sub

    <Fact>
    Public Sub TypedLineTextAndACircleAreSavedAndOpenedInANewWindow()
        Dim r As New Run With {.TextToType = "Cyrazo"}
        Dim count As Func(Of Integer) = Function() Items(r.Drawing()).Count
        r.FileToGive = IO.Path.Combine(IO.Path.GetTempPath(), "EngineJob" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".AVX")
        r.Steps.Add(Function()
                        ' The pointer rests on the drawing, as when the user types there.
                        Cursor.Position = r.Drawing().PointToScreen(New Drawing.Point(r.Drawing().Width \ 2, r.Drawing().Height \ 2))
                        r.Type("LINE")
                        r.Type("0,0")
                        Return True
                    End Function)
        r.Steps.Add(Function()
                        r.Type("100,50")
                        Return True
                    End Function)
        r.Steps.Add(Until(Function() count() = 1, "the typed LINE drew no line"))
        r.Steps.Add(Function()
                        r.Type("TEXT")
                        r.Type("10,20")
                        Return True
                    End Function)
        r.Steps.Add(Until(Function() count() = 2, "the typed TEXT wrote no text"))
        r.Steps.Add(Function()
                        Assert.True(r.Drawing().Add_Circle(50, 25, 0, 20) > 0)
                        CheckItems(r.Drawing())
                        r.Menu("SAVE")
                        Return True
                    End Function)
        r.Steps.Add(Until(Function() IO.File.Exists(r.FileToGive), "SAVE wrote no file"))
        r.Steps.Add(Function()
                        r.Menu("NEW")
                        Return True
                    End Function)
        r.Steps.Add(Function()
                        Assert.Equal(2, r.Main.MdiChildren.Length)
                        Assert.Equal(0, count())
                        r.Type("OPEN")
                        Return True
                    End Function)
        r.Steps.Add(Until(Function() count() = 3, "OPEN brought nothing back"))
        r.Steps.Add(Function()
                        CheckItems(r.Drawing())
                        Return True
                    End Function)
        r.Start()
        IO.File.Delete(r.FileToGive)
    End Sub
End Class

' The first engine jobs from the program's start (modMain.Main): commands typed at the main
' window's command line, SAVE and NEW from the menu, OPEN typed in the new window; the dialogs
' they bring up are answered as a user would.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Class EngineJobTests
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
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "EngineJob" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".AVX")
        Dim answer As Func(Of Form, Boolean) = Function(f)
                                                    If TypeOf f Is FrmText Then
                                                        CType(f, FrmText).Text_Renamed.Text = "Cyrazo"
                                                        CType(f, FrmText).CMD_OK.PerformClick()
                                                        Return True
                                                    End If
                                                    Return GiveFile(f, sFile)
                                                End Function
        RunApp(Sub(main, child)
                   Dim count As Func(Of Integer) = Function() Items(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1).Count
                   ' The pointer rests on the drawing, as when the user types there.
                   Cursor.Position = child.cCyrazo1.PointToScreen(New Drawing.Point(child.cCyrazo1.Width \ 2, child.cCyrazo1.Height \ 2))
                   TypeLine(main, "LINE")
                   TypeLine(main, "0,0")
                   TypeLine(main, "100,50")
                   Assert.True(Pump(20000, Function() count() = 1), "the typed LINE drew no line")
                   TypeLine(main, "TEXT")
                   TypeLine(main, "10,20")
                   Assert.True(Pump(20000, Function() count() = 2), "the typed TEXT wrote no text")
                   Assert.True(child.cCyrazo1.Add_Circle(50, 25, 0, 20) > 0)
                   CheckItems(child.cCyrazo1)
                   ClickMenu(main, "SAVE")
                   Assert.True(Pump(20000, Function() IO.File.Exists(sFile)), "SAVE wrote no file")
                   ClickMenu(main, "NEW")
                   Assert.Equal(2, main.MdiChildren.Length)
                   Assert.Equal(0, count())
                   TypeLine(main, "OPEN")
                   Assert.True(Pump(20000, Function() count() = 3), "OPEN brought nothing back")
                   CheckItems(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1)
               End Sub, answer)
        IO.File.Delete(sFile)
    End Sub
End Class

' The property panels from the program's start: a value typed into a panel's field and Enter
' change the item shown, and the panel goes on showing the item the drawing wrote again, so the
' next value typed changes it too; read back from the saved drawing.
<Collection("Engine globals")>
Public Class PropertyPanelTests
    ' Types s into the panel's field and presses Enter there, as the window hands the field the key.
    Private Shared Sub TypeInto(ByVal t As TextBox, ByVal s As String)
        t.Text = s
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {Message.Create(t.Handle, &H100, New IntPtr(13), IntPtr.Zero)})
        Pump(500)
    End Sub

    ' The data of the one item of the drawing saved and opened in a new window.
    Private Shared Function SavedItem(ByVal main As MDIFormMain) As Single()
        Return Items(ChangeCommandTests.SavedAndOpened(main, ChangeCommandTests.TempAvx())).Single().Item2
    End Function

    <Fact>
    Public Sub TextAngleTypedInThePanelTurnsTheText()
        Dim shown As String = Nothing
        Dim p() As Single = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Answer = Function(f)
                                If TypeOf f IsNot FrmText Then Return False
                                CType(f, FrmText).Text_Renamed.Text = "HelloB2"
                                CType(f, FrmText).CMD_OK.PerformClick()
                                Return True
                            End Function
                   TypeLine(main, "TEXT")
                   TypeLine(main, "10,20")
                   c.SelectItems({0, Items(c).Last().Item3})
                   Dim panel As TextProperties = main.TextProperties1
                   Pump(10000, Function() panel.Visible AndAlso panel.txtText.Text = "HelloB2")
                   TypeInto(panel.txtAngle, "30")
                   shown = panel.txtAngle.Text
                   TypeInto(panel.txtX, "40")
                   p = SavedItem(main)
               End Sub)
        Assert.Equal("30", shown)
        ' Its point and its angle, which GetProperties measures on the text's matrix.
        Assert.Equal({40.0F, 20.0F, 30.0F}, {p(7), p(8), p(10)}.Select(Function(v) CSng(Math.Round(v, 3))))
    End Sub

    <Fact>
    Public Sub PointZTypedInThePanelSetsThePoint()
        Dim p() As Single = Nothing
        RunApp(Sub(main, child)
                   child.cCyrazo1.SelectItems({0, child.cCyrazo1.Add_Point(30, 40, 0)})
                   Dim panel As PointProperties = main.PointProperties1
                   Pump(10000, Function() panel.Visible)
                   TypeInto(panel.txtZ, "5")
                   TypeInto(panel.txtX, "35")
                   p = SavedItem(main)
               End Sub)
        Assert.Equal({35.0F, 40.0F, 5.0F}, {p(1), p(2), p(3)})
    End Sub
End Class

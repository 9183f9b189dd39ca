' The item panels from the program's start: a value typed into the arc, ellipse or polyline
' panel and Enter pressed, as the user does, changes the item in the saved drawing; a second
' value typed into the panel still showing it changes the item written again.
<Collection("Engine globals")>
Public Class PropertyPanelTests
    ' Types s into the panel's box and presses Enter there.
    Private Shared Sub Enter(ByVal t As TextBox, ByVal s As String)
        t.Text = s
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {Message.Create(t.Handle, &H100, New IntPtr(13), IntPtr.Zero)})
        Pump(300)
    End Sub

    ' The saved drawing's one item's data: the box of its points (polylines), or its ellipse.
    Private Shared Function SavedItem(ByVal main As MDIFormMain) As String
        Dim c As Cyrazo.cCyrazo = ChangeCommandTests.SavedAndOpened(main, ChangeCommandTests.TempAvx())
        Dim it = Items(c).Single()
        Dim cx, cy, a, b, an As Single
        If c.GetEllipseGeometry(it.Item3, cx, cy, a, b, an) Then Return String.Format("{0:0.###} {1:0.###} {2:0.###} {3:0.###}", cx, cy, a, b)
        Dim p() As Single = it.Item2
        Dim x = p.Where(Function(v, i) i Mod 3 = 1), y = p.Where(Function(v, i) i Mod 3 = 2)
        Return String.Format("{0:0.###}-{1:0.###} {2:0.###}-{3:0.###}", x.Min(), x.Max(), y.Min(), y.Max())
    End Function

    <Fact>
    Public Sub ArcCentreAndEndAngleTypedInItsPanelChangeTheArc()
        Dim saved As String = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim sLayers() As String = Nothing, iStatus() As Short = Nothing
                   c.GetLayers(sLayers, iStatus)
                   ' The quarter arc of radius 10 about 20,20 from 30,20 to 20,30, shown in the arc panel
                   ' (the program shows an arc, a polyline, in the polyline panel).
                   main.ArcProperties1.SetHandle(c.Add_Arc(30, 20, 0, 20, 30, 0, 20, 20, 0))
                   main.ArcProperties1.SetProps(c, 30, 20, 0, 20, 30, 0, 20, 20, 0, 1, 0, 0, 0, sLayers, 0, 0, "")
                   Enter(main.ArcProperties1.txtXc, "25")
                   Enter(main.ArcProperties1.txtEndAngle, "180")
                   saved = SavedItem(main)
               End Sub)
        Assert.Equal("15-35 20-30", saved)
    End Sub

    <Fact>
    Public Sub EllipseAAndBTypedInItsPanelChangeTheEllipse()
        Dim saved As String = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h As Integer = c.Add_Ellipse(50, 50, 0, 10, 5)
                   c.SetHandleKey(h, "E1")
                   c.SelectItems({0, h})
                   Pump(10000, Function() main.EllipseProperties1.Visible AndAlso main.EllipseProperties1.txta.Text = "10")
                   Enter(main.EllipseProperties1.txta, "20")
                   Enter(main.EllipseProperties1.txtb, "8")
                   saved = c.GetHandleKey(Items(c).Single().Item3) & " " & SavedItem(main)
               End Sub)
        Assert.Equal("E1 50 50 20 8", saved)
    End Sub

    <Fact>
    Public Sub PolylineVertexTypedInItsPanelMovesTheVertex()
        Dim saved As String = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   c.SelectItems({0, c.Add_PolyLine({0, 0, 10, 20}, {0, 0, 0, 10}, {0, 0, 0, 0})})
                   Pump(10000, Function() main.PolylineProperties1.Visible AndAlso main.PolylineProperties1.txtX1.Text = "0")
                   Enter(main.PolylineProperties1.txtY1, "-5")
                   saved = SavedItem(main)
               End Sub)
        Assert.Equal("0-20 -5-10", saved)
    End Sub
End Class

' The item panels from the program's start: a value typed into the arc, ellipse or polyline
' panel and Enter pressed, as the user does, changes the item in the saved drawing; a second
' value typed into the panel still showing it changes the item written again.
<Collection("Engine globals")>
Public Class PropertyPanelTests
    ' Runs body in the program's first drawing, then saves it and opens it again (the drawing
    ' holds one item): the item's key before the save, and the saved item's data, the box of its
    ' points (polylines) or its ellipse.
    Private Shared Function Saved(ByVal body As Action(Of MDIFormMain, Cyrazo.cCyrazo)) As String
        Dim s As String = Nothing
        RunApp(Sub(main, child)
                   body(main, child.cCyrazo1)
                   s = child.cCyrazo1.GetHandleKey(Items(child.cCyrazo1).Single().Item3)
                   Dim c As Cyrazo.cCyrazo = ChangeCommandTests.SavedAndOpened(main, ChangeCommandTests.TempAvx())
                   Dim it = Items(c).Single()
                   Dim cx, cy, a, b, an As Single
                   Dim p() As Single = it.Item2
                   Dim x = p.Where(Function(v, i) i Mod 3 = 1), y = p.Where(Function(v, i) i Mod 3 = 2)
                   If c.GetEllipseGeometry(it.Item3, cx, cy, a, b, an) Then
                       s = Trim(String.Format("{0} {1:0.###} {2:0.###} {3:0.###} {4:0.###}", s, cx, cy, a, b))
                   Else
                       s = Trim(String.Format("{0} {1:0.###}-{2:0.###} {3:0.###}-{4:0.###}", s, x.Min(), x.Max(), y.Min(), y.Max()))
                   End If
               End Sub)
        Return s
    End Function

    ' Selects item h, waits until its panel shows sShown in box t.
    Private Shared Sub Shown(ByVal c As Cyrazo.cCyrazo, ByVal h As Integer, ByVal t As TextBox, ByVal sShown As String)
        c.SelectItems({0, h})
        Pump(10000, Function() t.Visible AndAlso t.Text = sShown)
    End Sub

    ' Types s into the panel's box and presses Enter there.
    Private Shared Sub Enter(ByVal t As TextBox, ByVal s As String)
        t.Text = s
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {Message.Create(t.Handle, &H100, New IntPtr(13), IntPtr.Zero)})
        Pump(300)
    End Sub

    <Fact>
    Public Sub ArcCentreAndEndAngleTypedInItsPanelChangeTheArc()
        Assert.Equal("15-35 20-30", Saved(Sub(main, c)
                                               Dim sLayers() As String = Nothing, iStatus() As Short = Nothing
                                               c.GetLayers(sLayers, iStatus)
                                               ' The quarter arc of radius 10 about 20,20 from 30,20 to 20,30 in the arc
                                               ' panel (the program shows an arc, a polyline, in the polyline panel).
                                               main.ArcProperties1.SetHandle(c.Add_Arc(30, 20, 0, 20, 30, 0, 20, 20, 0))
                                               main.ArcProperties1.SetProps(c, 30, 20, 0, 20, 30, 0, 20, 20, 0, 1, 0, 0, 0, sLayers, 0, 0, "")
                                               Enter(main.ArcProperties1.txtXc, "25")
                                               Enter(main.ArcProperties1.txtEndAngle, "180")
                                           End Sub))
    End Sub

    <Fact>
    Public Sub EllipseAAndBTypedInItsPanelChangeTheEllipseAndItKeepsItsKey()
        Assert.Equal("E1 50 50 20 8", Saved(Sub(main, c)
                                                 Dim h As Integer = c.Add_Ellipse(50, 50, 0, 10, 5)
                                                 c.SetHandleKey(h, "E1")
                                                 Shown(c, h, main.EllipseProperties1.txta, "10")
                                                 Enter(main.EllipseProperties1.txta, "20")
                                                 Enter(main.EllipseProperties1.txtb, "8")
                                             End Sub))
    End Sub

    <Fact>
    Public Sub PolylineVertexTypedInItsPanelMovesTheVertex()
        Assert.Equal("0-20 -5-10", Saved(Sub(main, c)
                                              Shown(c, c.Add_PolyLine({0, 0, 10, 20}, {0, 0, 0, 10}, {0, 0, 0, 0}), main.PolylineProperties1.txtX1, "0")
                                              Enter(main.PolylineProperties1.txtY1, "-5")
                                          End Sub))
    End Sub
End Class

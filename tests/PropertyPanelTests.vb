' The property panels from the program's start: a value typed into a panel's field and Enter
' change the item shown, and the panel goes on showing the item the drawing wrote again, so the
' next value typed changes it too; read back from the saved drawing.
<Collection("Engine globals")>
Public Class PropertyPanelTests
    ' Types s into the panel's field and presses Enter there, as the window hands the field the key.
    Friend Shared Sub TypeInto(ByVal t As TextBox, ByVal s As String)
        t.Text = s
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {Message.Create(t.Handle, &H100, New IntPtr(13), IntPtr.Zero)})
        Pump(500)
    End Sub

    ' The data of the one item of the drawing saved and opened in a new window.
    Private Shared Function SavedItem(ByVal main As MDIFormMain) As Single()
        Return Items(ChangeCommandTests.SavedAndOpened(main, ChangeCommandTests.TempAvx())).Single().Item2
    End Function

    ' Runs body in the program's first drawing, then saves it and opens it again (the drawing
    ' holds one item): the item's key before the save, and the saved item's data, the box of its
    ' points (polylines) or its ellipse (centre, a, b, angle).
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
                       s = Trim(String.Format("{0} {1:0.###} {2:0.###} {3:0.###} {4:0.###} {5:0.###}", s, cx, cy, a, b, an))
                   Else
                       s = Trim(String.Format("{0} {1:0.###}-{2:0.###} {3:0.###}-{4:0.###}", s, x.Min(), x.Max(), y.Min(), y.Max()))
                   End If
               End Sub)
        Return s
    End Function

    ' Selects item h, waits until its panel shows sShown in box t.
    Friend Shared Sub Shown(ByVal c As Cyrazo.cCyrazo, ByVal h As Integer, ByVal t As TextBox, ByVal sShown As String)
        c.SelectItems({0, h})
        Pump(10000, Function() t.Visible AndAlso t.Text = sShown)
    End Sub

    ' The quarter arc of radius 10 about 20,20 from 30,20 to 20,30 in the arc panel, set by hand
    ' (the program shows an arc, a polyline, in the polyline panel).
    Private Shared Sub ArcInItsPanel(ByVal main As MDIFormMain, ByVal c As Cyrazo.cCyrazo)
        Dim sLayers() As String = Nothing, iStatus() As Short = Nothing
        c.GetLayers(sLayers, iStatus)
        main.ArcProperties1.SetHandle(c.Add_Arc(30, 20, 0, 20, 30, 0, 20, 20, 0))
        main.ArcProperties1.SetProps(c, 30, 20, 0, 20, 30, 0, 20, 20, 0, 1, 0, 0, 0, sLayers, 0, 0, "")
    End Sub

    ' Every item of the drawing, its type and data.
    Private Shared Function Drawn(ByVal c As Cyrazo.cCyrazo) As String
        Return String.Join("; ", Items(c).Select(Function(it) it.Item1.ToString() & " " & String.Join(" ", CType(it.Item2, Single()).Select(Function(v) Math.Round(v, 3)))))
    End Function

    <Fact>
    Public Sub OneUndoTakesBackAnEditInAnyPanelAndOneRedoMakesItAgain()
        Dim seen As New List(Of String)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   ' Item h selected (the arc panel is set by hand), s typed into box t of its panel,
                   ' then Draw > Cancel, Undo and Redo: whether the undo gave back the drawing before
                   ' the edit, and the redo the drawing after it.
                   Dim edit = Sub(h As Integer, t As TextBox, s As String)
                                  If h <> 0 Then c.SelectItems({0, h}) : Pump(10000, Function() t.Visible)
                                  Dim before As String = Drawn(c)
                                  TypeInto(t, s)
                                  Dim after As String = Drawn(c)
                                  ClickMenu(main, "1") : ClickMenu(main, "24")
                                  Dim undone As String = Drawn(c)
                                  ClickMenu(main, "25")
                                  seen.Add(String.Join(" ", t.Parent.Parent.Name, t.Name, before <> after, undone = before, Drawn(c) = after))
                              End Sub
                   edit(c.Add_Text("Hello", 10, 20, 0), main.TextProperties1.txtAngle, "30")
                   edit(c.Add_Ellipse(50, 50, 0, 10, 5), main.EllipseProperties1.txta, "12")
                   edit(c.Add_Line(0, 0, 0, 20, 10, 0), main.LineProperties1.txtX2, "30")
                   edit(c.Add_Point(30, 40, 0), main.PointProperties1.txtZ, "5")
                   edit(c.Add_PolyLine({0, 0, 10, 20}, {0, 0, 0, 10}, {0, 0, 0, 0}), main.PolylineProperties1.txtX1, "5")
                   edit(c.CreateBlock({0, c.Add_Line(0, 0, 0, 20, 10, 0)}, "BLKU", 0, 0), main.BlockProperties1.txtX, "35")
                   ArcInItsPanel(main, c)
                   edit(0, main.ArcProperties1.txtXc, "25")
               End Sub)
        IO.File.Delete(g_BlocksDir.Replace("\"c, "/"c) & "BLKU.BLK")
        Assert.Equal("TextProperties txtAngle True True True, EllipseProperties txta True True True, LineProperties txtX2 True True True, " &
                     "PointProperties txtZ True True True, PolylineProperties txtX1 True True True, BlockProperties txtX True True True, " &
                     "ArcProperties txtXc True True True", String.Join(", ", seen))
    End Sub

    <Fact>
    Public Sub TextKeyAngleAndZTypedInThePanelTurnAndRaiseTheTextWithItsKey()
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
                   TypeInto(panel.txtKey, "T1")
                   TypeInto(panel.txtAngle, "30")
                   TypeInto(panel.txtZ, "5")
                   TypeInto(panel.txtX, "40")
                   shown = String.Join(" ", panel.txtAngle.Text, panel.txtZ.Text, panel.txtKey.Text, c.GetHandleKey(Items(c).Single().Item3))
                   p = SavedItem(main)
               End Sub)
        Assert.Equal("30 5 T1 T1", shown)
        ' Its point and its angle, which GetProperties measures on the text's matrix, and its Z at 15.
        Assert.Equal({40.0F, 20.0F, 30.0F, 5.0F}, {p(7), p(8), p(10), p(15)}.Select(Function(v) CSng(Math.Round(v, 3))))
    End Sub

    ' A layer chosen in the text panel's list puts the text on it.
    <Fact>
    Public Sub LayerChosenInTheTextPanelPutsTheTextOnIt()
        Dim layer() As Short = Nothing
        Dim n As Integer
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h As Integer = c.Add_Text("Hello", 10, 20, 0)
                   Dim panel As TextProperties = main.TextProperties1
                   c.SelectItems({0, h})
                   Pump(10000, Function() panel.Visible AndAlso panel.LayersCombo.Items.Count > 1)
                   n = panel.LayersCombo.Items.Count
                   panel.LayersCombo.SelectedIndex = n - 1
                   Pump(500)
                   c.GetAttributes({0, Items(c).Single().Item3}, Nothing, Nothing, Nothing, Nothing, layer, Nothing, Nothing)
               End Sub)
        Assert.True(n > 1, "layers listed: " & n)
        Assert.Equal(CShort(n - 1), layer(1))
    End Sub

    ' A drawing whose font list has an empty middle slot (2): the last font chosen in the text
    ' panel gives the text that font's slot number, not its place in the list.
    <Fact>
    Public Sub LastFontChosenInTheTextPanelAfterAnEmptySlotGivesTheTextThatSlot()
        Dim n, k As Integer
        Dim iFont As Short
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim sFonts() As String = Nothing, lSets() As Integer = Nothing
                   c.SetFontName(2, "")
                   k = c.GetFonts(sFonts, lSets)
                   Dim h As Integer = c.Add_Text("Hello", 10, 20, 0)
                   Dim panel As TextProperties = main.TextProperties1
                   c.SelectItems({0, h})
                   Pump(10000, Function() panel.Visible AndAlso panel.FontsCombo.Items.Count > 1)
                   n = panel.FontsCombo.Items.Count
                   panel.FontsCombo.SelectedIndex = n - 1
                   Pump(500)
                   iFont = c.GetTextFontNumber(Items(c).Single().Item3)
               End Sub)
        Assert.Equal(k - 1, n)
        Assert.Equal(CShort(k), iFont)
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

    <Fact>
    Public Sub ArcCentreAndEndAngleTypedInItsPanelChangeTheArc()
        Assert.Equal("15-35 20-30", Saved(Sub(main, c)
                                               ArcInItsPanel(main, c)
                                               TypeInto(main.ArcProperties1.txtXc, "25")
                                               TypeInto(main.ArcProperties1.txtEndAngle, "180")
                                           End Sub))
    End Sub

    <Fact>
    Public Sub EllipseAngleAAndBTypedInItsPanelChangeTheEllipseAndItKeepsItsKey()
        Assert.Equal("E1 50 50 20 8 30", Saved(Sub(main, c)
                                                 Dim h As Integer = c.Add_Ellipse(50, 50, 0, 10, 5)
                                                 c.SetHandleKey(h, "E1")
                                                 Shown(c, h, main.EllipseProperties1.txta, "10")
                                                 TypeInto(main.EllipseProperties1.txtAngle, "30")
                                                 TypeInto(main.EllipseProperties1.txta, "20")
                                                 TypeInto(main.EllipseProperties1.txtb, "8")
                                             End Sub))
    End Sub

    <Fact>
    Public Sub LineEndTypedInItsPanelMovesTheLineAndItKeepsItsKey()
        Assert.Equal("L1 0-30 0-40", Saved(Sub(main, c)
                                                Dim h As Integer = c.Add_Line(0, 0, 0, 20, 10, 0)
                                                c.SetHandleKey(h, "L1")
                                                Shown(c, h, main.LineProperties1.txtX2, "20")
                                                TypeInto(main.LineProperties1.txtX2, "30")
                                                TypeInto(main.LineProperties1.txtY2, "40")
                                            End Sub))
    End Sub

    ' The line panel's elevation box shows the line's elevation, and its up arrow, clicked three
    ' times, raises the line in tenths, which the box shows.
    <Fact>
    Public Sub LineElevationUpArrowStepsTheLineUpInTenths()
        Dim boxes As New List(Of String)
        Dim elevation() As Single = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Shown(c, c.Add_Line(0, 0, 0, 20, 10, 0), main.LineProperties1.txtX2, "20")
                   Dim box As DomainUpDown = main.LineProperties1.UDElevation.UpDown1
                   boxes.Add(box.Text)
                   For i As Integer = 1 To 3
                       box.UpButton()
                       Pump(500)
                   Next
                   boxes.Add(box.Text)
                   Dim t() As Cyrazo.CyrazoItemType = Nothing, n() As Short = Nothing, w() As Short = Nothing, st() As Short = Nothing, l() As Short = Nothing, ht() As Single = Nothing
                   c.GetAttributes({0, Items(c).Single().Item3}, t, n, w, st, l, elevation, ht)
               End Sub)
        Assert.Equal({"0", CStr(0.3)}, boxes.ToArray())
        Assert.Equal(0.3F, elevation(1), 3)
    End Sub

    <Fact>
    Public Sub PolylineVertexTypedInItsPanelMovesTheVertex()
        Assert.Equal("5-20 -5-10", Saved(Sub(main, c)
                                              Shown(c, c.Add_PolyLine({0, 0, 10, 20}, {0, 0, 0, 10}, {0, 0, 0, 0}), main.PolylineProperties1.txtX1, "0")
                                              TypeInto(main.PolylineProperties1.txtY1, "-5")
                                              TypeInto(main.PolylineProperties1.txtX1, "5")
                                          End Sub))
    End Sub

    ' The first vertex of a closed polyline picked with its panel's Pick Point button moves there,
    ' and the polyline stays closed: its last vertex, the same point, moves with it.
    <Fact>
    Public Sub ClosedPolylineFirstVertexPickedFromItsPanelMovesItsLastToo()
        Assert.Equal("5-10 -5-10", Saved(Sub(main, c)
                                              Dim panel As PolylineProperties = main.PolylineProperties1
                                              Shown(c, c.Add_PolyLine({0, 0, 10, 10, 0}, {0, 0, 0, 10, 0}, {0, 0, 0, 0, 0}), panel.txtX1, "0")
                                              panel.cmdPickPoint.PerformClick()
                                              TypeLine(main, "5,-5")
                                          End Sub))
    End Sub

    <Fact>
    Public Sub BlockZAndXTypedInItsPanelMoveTheBlockAndItKeepsItsKey()
        Dim p() As Single = Nothing, sKey As String = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h As Integer = c.CreateBlock({0, c.Add_Line(0, 0, 0, 20, 10, 0)}, "BLKP", 0, 0)
                   c.SetHandleKey(h, "B1")
                   Shown(c, h, main.BlockProperties1.txtKey, "B1")
                   TypeInto(main.BlockProperties1.txtZ, "5")
                   TypeInto(main.BlockProperties1.txtX, "35")
                   sKey = c.GetHandleKey(Items(c).Single().Item3)
                   p = SavedItem(main)
               End Sub)
        IO.File.Delete(g_BlocksDir.Replace("\"c, "/"c) & "BLKP.BLK")
        Assert.Equal("B1", sKey)
        Assert.Equal({35.0F, 0.0F, 5.0F, 55.0F}, {p(1), p(2), p(3), p(4)})
    End Sub
End Class

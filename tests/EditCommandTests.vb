' The engine's editing commands typed at the main window's command line as a user gives them:
' a command, then its points (typed as the line command takes them), on the selection.
<Collection("Engine globals")>
Public Class EditCommandTests
    ' The line's ends, x1 y1 x2 y2, of the drawing's items that are lines.
    Private Shared Function Lines(ByVal child As frmCyrazo) As List(Of Single())
        Return Items(child.cCyrazo1).Where(Function(x) x.Item1 = Cyrazo.CyrazoItemType.Line_i).Select(Function(x)
                                                                                                         Dim p() As Single = x.Item2
                                                                                                         Return New Single() {p(1), p(2), p(4), p(5)}
                                                                                                     End Function).ToList()
    End Function

    ' Draws the line from a to b and leaves line mode for select mode.
    Private Shared Sub DrawLine(ByVal main As MDIFormMain, ByVal a As String, ByVal b As String)
        TypeLine(main, "SELECTADD")
        TypeLine(main, a)
        TypeLine(main, b)
        TypeLine(main, "SELECTSUB")
    End Sub

    ' Selects the item with handle h alone.
    Private Shared Sub SelectOnly(ByVal child As frmCyrazo, ByVal h As Integer)
        child.cCyrazo1.SelectItems(New Integer() {0, h})
    End Sub

    Private Shared Sub AssertLine(ByVal expected() As Single, ByVal actual() As Single)
        For i As Integer = 0 To 3
            Assert.Equal(expected(i), actual(i), 3)
        Next
    End Sub

    <Fact>
    Public Sub MoveCopyRotateScaleAndMirrorTakeTheirPointsFromTheCommandLine()
        Dim seen As New List(Of List(Of Single()))
        RunApp(Sub(main, child)
                   DrawLine(main, "1,0", "3,0")
                   For Each cmd As String() In {New String() {"COPY", "0,0", "0,10"}, New String() {"MOVE", "0,0", "5,5"},
                                                New String() {"ROTATE", "0,0", "#90"}, New String() {"SCALE", "0,0", "2"},
                                                New String() {"MIRROR", "0,0", "0,10"}}
                       SelectOnly(child, Items(child.cCyrazo1).Last().Item3)
                       For Each sLine As String In cmd
                           TypeLine(main, sLine)
                       Next
                       seen.Add(Lines(child))
                   Next
               End Sub)
        ' The copy keeps the original and adds one moved by the points' difference; the move
        ' takes the copy by its difference, then a quarter turn about 0,0 (the second point at 90
        ' degrees), twice the size from 0,0 (the second point 2 away), and over the Y axis.
        Assert.All(seen, Sub(l) Assert.Equal(2, l.Count))
        Assert.All(seen, Sub(l) AssertLine({1, 0, 3, 0}, l(0)))
        AssertLine({1, 10, 3, 10}, seen(0)(1))
        AssertLine({6, 15, 8, 15}, seen(1)(1))
        AssertLine({-15, 6, -15, 8}, seen(2)(1))
        AssertLine({-30, 12, -30, 16}, seen(3)(1))
        AssertLine({30, 12, 30, 16}, seen(4)(1))
    End Sub
    <Fact>
    Public Sub DimAddsADimensionAndEraseTakesOnlyTheSelectedLine()
        Dim before, dimmed, erased As List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer))
        RunApp(Sub(main, child)
                   DrawLine(main, "1,0", "3,0")
                   DrawLine(main, "2,15", "25,15")
                   before = Items(child.cCyrazo1)
                   ' The two ends, then the side of the dimension line.
                   For Each sLine As String In {"DIM", "0,0", "10,0", "5,5"}
                       TypeLine(main, sLine)
                   Next
                   dimmed = Items(child.cCyrazo1)
                   ' Erase with nothing selected takes nothing, nor the dimension back.
                   TypeLine(main, "ERASE")
                   Assert.Equal(dimmed.Select(Function(x) x.Item3), Items(child.cCyrazo1).Select(Function(x) x.Item3))
                   SelectOnly(child, before(0).Item3)
                   TypeLine(main, "ERASE")
                   erased = Items(child.cCyrazo1)
               End Sub)
        Assert.Equal(2, before.Count)
        ' The dimension's lines and its text came after the two lines.
        Assert.Contains(dimmed.Skip(2), Function(x) x.Item1 = Cyrazo.CyrazoItemType.Text_i)
        Assert.Contains(dimmed.Skip(2), Function(x) x.Item1 = Cyrazo.CyrazoItemType.Line_i)
        Assert.Equal(dimmed.Skip(1).Select(Function(x) x.Item3), erased.Select(Function(x) x.Item3))
    End Sub

    <Fact>
    Public Sub UndoTakesBackTheLastLineAndRedoBringsItAgain()
        Dim seen As New List(Of List(Of Single()))
        RunApp(Sub(main, child)
                   DrawLine(main, "1,0", "3,0")
                   DrawLine(main, "2,15", "25,15")
                   For Each sLine As String In {"UNDO", "REDO"}
                       TypeLine(main, sLine)
                       seen.Add(Lines(child))
                   Next
               End Sub)
        AssertLine({1, 0, 3, 0}, seen(0).Single())
        Assert.Equal(2, seen(1).Count)
        AssertLine({2, 15, 25, 15}, seen(1)(1))
    End Sub

    <Fact>
    Public Sub OneUndoTakesBackAWholeMoveAndRedoMovesAgain()
        Dim seen As New List(Of List(Of Single()))
        RunApp(Sub(main, child)
                   DrawLine(main, "1,0", "3,0")
                   SelectOnly(child, Items(child.cCyrazo1).Last().Item3)
                   For Each sLine As String In {"MOVE", "0,0", "5,0"}
                       TypeLine(main, sLine)
                   Next
                   ' Draw > Undo and Draw > Redo.
                   For Each sCommand As String In {"24", "25"}
                       ClickMenu(main, sCommand)
                       seen.Add(Lines(child))
                   Next
               End Sub)
        AssertLine({1, 0, 3, 0}, seen(0).Single())
        AssertLine({6, 0, 8, 0}, seen(1).Single())
    End Sub

    <Fact>
    Public Sub TypedMoveAndRotateMoveAndTurnABlock()
        Dim p() As Single = Nothing
        RunApp(Sub(main, child)
                   SelectOnly(child, child.cCyrazo1.CreateBlock({0, child.cCyrazo1.Add_Line(0, 0, 0, 20, 10, 0)}, "BLKM", 0, 0))
                   For Each sLine As String In {"MOVE", "0,0", "5,5", "ROTATE", "0,0", "#90"}
                       If sLine = "ROTATE" Then SelectOnly(child, Items(child.cCyrazo1).Single().Item3)
                       TypeLine(main, sLine)
                   Next
                   p = Items(ChangeCommandTests.SavedAndOpened(main, ChangeCommandTests.TempAvx())).Single().Item2
               End Sub)
        IO.File.Delete(g_BlocksDir.Replace("\"c, "/"c) & "BLKM.BLK")
        ' The block's box, 5,5 to 25,15 after the move, a quarter turn about 0,0.
        Assert.Equal({-15.0F, 5.0F, -5.0F, 25.0F}, {p(1), p(2), p(4), p(5)})
    End Sub

    <Fact>
    Public Sub TypedRotateTurnsAnEllipseAndMoveCopyScaleAndMirrorTakeATurnedOne()
        Dim seen As New List(Of String)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   ' Each ellipse's centre, a, b and angle, as its panel shows them.
                   Dim geometry = Function() String.Join(" | ", Items(c).Select(Function(x)
                                                                                   Dim cx, cy, a, b, an As Single
                                                                                   c.GetEllipseGeometry(x.Item3, cx, cy, a, b, an)
                                                                                   Return String.Format("{0:0.###} {1:0.###} {2:0.###} {3:0.###} {4:0.###}", cx, cy, a, b, an)
                                                                               End Function))
                   c.Add_Ellipse(0, 0, 0, 12, 8)
                   For Each cmd As String() In {New String() {"ROTATE", "0,0", "#90"}, New String() {"MOVE", "0,0", "5,0"},
                                                New String() {"COPY", "0,0", "0,10"}, New String() {"SCALE", "0,0", "2"},
                                                New String() {"MIRROR", "0,0", "0,10"}}
                       SelectOnly(child, Items(c).Last().Item3)
                       For Each sLine As String In cmd
                           TypeLine(main, sLine)
                       Next
                       seen.Add(geometry())
                       If cmd(0) = "ROTATE" Then
                           ' Its panel's Angle shows the turn; 30 typed there turns it to 30.
                           PropertyPanelTests.Shown(c, Items(c).Last().Item3, main.EllipseProperties1.txtAngle, "90")
                           seen.Add(main.EllipseProperties1.txtAngle.Text)
                           PropertyPanelTests.TypeInto(main.EllipseProperties1.txtAngle, "30")
                       End If
                   Next
               End Sub)
        ' A quarter turn about 0,0; the 12 x 8 ellipse turned 30 moved by 5,0, copied by 0,10,
        ' the copy twice the size from 0,0, then over the Y axis (its first axis at 150 degrees).
        Assert.Equal({"0 0 12 8 90", "90", "5 0 12 8 30", "5 0 12 8 30 | 5 10 12 8 30",
                      "5 0 12 8 30 | 10 20 24 16 30", "5 0 12 8 30 | -10 20 24 16 150"}, seen.ToArray())
    End Sub

    ' Clicks the drawing at the drawing point x, y as a user does: the pointer there, the left
    ' button down and up, the click; with a press point (px, py) the pointer goes there first and
    ' drags to x, y. The pixels come from the engine's own mapping of pixels to units.
    Private Shared Sub ClickAt(ByVal c As Cyrazo.cCyrazo, ByVal x As Single, ByVal y As Single, Optional ByVal px As Single = Single.NaN, Optional ByVal py As Single = Single.NaN)
        Dim m As Cyrazo.cModSxd = GetType(Cyrazo.cCyrazo).GetField("oModSxdC", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(c)
        Dim x0, y0, x1, y1, v As Single
        m.SxdMouseXY(0S, 0S, x0, y0, v)
        m.SxdMouseXY(100S, 100S, x1, y1, v)
        Dim pixel As Func(Of Single, Single, Drawing.Point) = Function(ux, uy) New Drawing.Point(CInt((ux - x0) / (x1 - x0) * 100), CInt((uy - y0) / (y1 - y0) * 100))
        Dim p As Drawing.Point = pixel(x, y)
        Dim press As Drawing.Point = If(Single.IsNaN(px), p, pixel(px, py))
        Cursor.Position = c.PointToScreen(press)
        Pump(200)
        For Each sName As String In {"OnMouseDown", "OnMouseUp", "OnClick"}
            Dim at As Drawing.Point = If(sName = "OnMouseDown", press, p)
            Cursor.Position = c.PointToScreen(at)
            Pump(100)
            GetType(Control).GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0)})
            Pump(300)
        Next
    End Sub

    <Fact>
    Public Sub TwoLinesClickedWithSelectContinuousOnAlignLeftMiddleAndADragWindowPicksBoth()
        Dim l As List(Of Single()) = Nothing
        Dim nSel, nWin As Integer
        RunApp(Sub(main, child)
                   DrawLine(main, "0,0", "20,10")
                   DrawLine(main, "2,15", "25,15")
                   child.cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.SelectContinuousOn_p, True)
                   ClickAt(child.cCyrazo1, 10, 5)
                   ClickAt(child.cCyrazo1, 12, 15)
                   Dim h() As Integer = Nothing
                   nSel = child.cCyrazo1.GetSelectedHandlesArr(h)
                   ClickMenu(main, "LEFT_MIDDLE")
                   l = Lines(child)
                   ' A drag window over both lines picks both.
                   child.cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.SelectContinuousOn_p, False)
                   ClickAt(child.cCyrazo1, 1, 1)
                   ClickAt(child.cCyrazo1, 15, 16, 1, 9)
                   nWin = child.cCyrazo1.GetSelectedHandlesArr(h)
               End Sub)
        ' The second click added its line; the first line moved to the last one's left X and
        ' middle Y.
        Assert.Equal(2, nSel)
        AssertLine({2, 15, 25, 15}, l(0))
        AssertLine({2, 10, 22, 20}, l(1))
        Assert.Equal(2, nWin)
    End Sub

    <Fact>
    Public Sub PasteOfATruncatedClipboardKeepsTheSelectedLine()
        Dim n As Integer
        RunApp(Sub(main, child)
                   DrawLine(main, "1,0", "3,0")
                   SelectOnly(child, Items(child.cCyrazo1).Last().Item3)
                   ' The clipboard file holds its tag but not the header after it: nothing pastes.
                   Dim sFile As String = GetTempDir().Replace("\"c, "/"c) & "~CyrazoClipboard.tmp"
                   IO.File.WriteAllText(sFile, "CYRAZO Clipboard Data Version 1.1")
                   ClickMenu(main, "PASTE_CYRAZO")
                   IO.File.Delete(sFile)
                   n = Lines(child).Count
               End Sub)
        Assert.Equal(1, n)
    End Sub
End Class

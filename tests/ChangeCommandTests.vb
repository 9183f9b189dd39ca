' The engine's clipboard and change commands from the program's start: Cut, Copy and Paste
' Cyrazo, the changes of 3D elevation and height, text, text height and font (also from the text
' panel and Match Properties), fill, line style, and a block made with Block and inserted again.
<Collection("Engine globals")>
Public Class ChangeCommandTests
    ' Draws a line from 0,0 to 20,10 as typed at the command line, once the repaints still pending
    ' are reported (Settle); its handle.
    Private Shared Function TypedLine(ByVal main As MDIFormMain, ByVal c As Cyrazo.cCyrazo) As Integer
        Settle(c)
        TypeLine(main, "LINE")
        TypeLine(main, "0,0")
        TypeLine(main, "20,10")
        ' Esc alone, as a user ends the line (an Enter after it would call "20,10" back into the line).
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main.Prompt1, {Message.Create(main.Prompt1.Handle, &H102, New IntPtr(27), IntPtr.Zero)})
        Dim it = Items(c)
        Return it(it.Count - 1).Item3
    End Function

    <Fact>
    Public Sub CopiedLineIsPastedIntoASecondDrawingAndCutRemovesIt()
        Dim counts As New List(Of Integer)
        Dim pasted() As Single = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   c.SelectItems({0, TypedLine(main, c)})
                   ClickMenu(main, "COPY_CYRAZO")
                   counts.Add(Items(c).Count)
                   ClickMenu(main, "NEW")
                   Dim second As frmCyrazo = main.ActiveMdiChild
                   ClickMenu(main, "PASTE_CYRAZO")
                   Dim it = Items(second.cCyrazo1)
                   counts.Add(it.Count)
                   If it.Count = 1 Then pasted = it(0).Item2
                   child.Activate() : Pump(300)
                   c.SelectItems({0, Items(c)(0).Item3})
                   ClickMenu(main, "CUT_CYRAZO")
                   counts.Add(Items(c).Count)
               End Sub)
        Assert.Equal({1, 1, 0}, counts.ToArray())
        Assert.Equal({0.0F, 0.0F, 20.0F, 10.0F}, {pasted(1), pasted(2), pasted(4), pasted(5)})
    End Sub

    ' The folders the build makes beside the program for the style previews, in the user's copy
    ' of Opt, for the Set dialog that draws them; then waits until the sample drawing draws them.
    Private Shared Sub PreviewFolders(ByVal c As Cyrazo.cCyrazo)
        For Each sDir As String In {"LineStyles", "PointStyles"}
            IO.Directory.CreateDirectory(g_sOptDir.Replace("\"c, "/"c) & "Images/" & sDir)
        Next
        Pump(10000, Function() PrepareLineStyles(c))
    End Sub

    ' Dialogs seen on an earlier tick: the Set dialog makes itself visible at the end of its Load,
    ' and is answered once ShowDialog runs it.
    Private Shared ReadOnly Seen As New HashSet(Of Form)

    Private Shared Function Ready(ByVal f As Form) As Boolean
        Return Not Seen.Add(f)
    End Function

    ' The Set dialog of a change command answered with sValue in its one visible field (Nothing:
    ' the value it shows) or as the font's number; the value it showed first goes to shown.
    Private Shared Function SetAnswer(ByVal sValue As String, ByVal shown As List(Of String)) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim fs As FrmSet = TryCast(f, FrmSet)
                   If fs Is Nothing Then Return False
                   If Not Ready(f) Then Return True
                   For Each t As TextBox In {fs.TXT_3dElevation, fs.TXT_3dHeight, fs.TXT_fontheight}
                       If t.Visible Then shown.Add(t.Text) : t.Text = If(sValue, t.Text)
                   Next
                   If fs.CMB_Font.Visible Then shown.Add(fs.CMB_Font.Text) : fs.CMB_Font.SelectedIndex = CInt(sValue) - 1
                   fs.CMD_OK.PerformClick()
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub ElevationAndHeightOfTheSelectedLineChange()
        Dim elev(), height() As Single
        Dim shown As New List(Of String)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h() As Integer = {0, TypedLine(main, c)}
                   PreviewFolders(c)
                   c.SelectItems(h)
                   Answer = SetAnswer("12.5", shown)
                   ClickMenu(main, "CHANGE_3DELEVATION")
                   Answer = SetAnswer("7", shown)
                   ClickMenu(main, "CHANGE_3DHEIGHT")
                   c.GetAttributes(h, Nothing, Nothing, Nothing, Nothing, Nothing, elev, height)
               End Sub)
        Assert.Equal(2, shown.Count)
        Assert.Equal({12.5F, 7.0F}, {elev(1), height(1)})
    End Sub

    ' The drawing saved as sFile with SAVE and opened again in a new window with OPEN, as a user
    ' does; the opened drawing's control.
    Friend Shared Function SavedAndOpened(ByVal main As MDIFormMain, ByVal sFile As String) As Cyrazo.cCyrazo
        Answer = Function(f) GiveFile(f, sFile)
        ClickMenu(main, "SAVE")
        Pump(20000, Function() IO.File.Exists(sFile))
        ClickMenu(main, "NEW")
        TypeLine(main, "OPEN")
        Dim c As Cyrazo.cCyrazo = CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1
        Pump(20000, Function() Items(c).Count > 0)
        IO.File.Delete(sFile)
        Return c
    End Function

    ' The text's content, font, place, size (its height over the initial text height) and angle.
    Private Shared Function TextNow(ByVal c As Cyrazo.cCyrazo, ByVal h As Integer) As String
        Dim x, y, w, ht, a As Single, n As Integer
        c.GetTextGeometry(h, x, y, w, ht, a, n)
        Return String.Format("{0} font {1} at {2:0.###},{3:0.###} size {4:0.###} angle {5:0.###}", c.GetText(h), c.GetTextFontNumber(h), x, y, ht / c.GetCyrazoProperty(Cyrazo.CyrazoProp.TextInitHeight_p), a)
    End Function

    ' A new drawing file's name in the temporary folder.
    Friend Shared Function TempAvx() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "Text" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".AVX")
    End Function

    <Fact>
    Public Sub TextContentHeightAndFontChangeAndTheRestStays()
        Dim sType As String = "HelloB2", sValue As String = Nothing
        Dim shown As New List(Of String)
        Dim texts As New List(Of String)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim last As Func(Of Integer) = Function() Items(c).Last().Item3
                   Answer = Function(f)
                                If TypeOf f Is FrmText Then
                                    CType(f, FrmText).Text_Renamed.Text = sType
                                    CType(f, FrmText).CMD_OK.PerformClick()
                                    Return True
                                End If
                                Return SetAnswer(sValue, shown)(f)
                            End Function
                   PreviewFolders(c)
                   ClickMenu(main, "TEXT")
                   TypeLine(main, "10,20")
                   texts.Add(TextNow(c, last()))
                   sType = "ByeB2"
                   ' The last Nothing is OK on the height shown, which keeps it.
                   For Each job As String() In {({"CHANGE_TEXT", Nothing}), ({"CHANGE_TEXTHEIGHT", "2"}), ({"CHANGE_TEXTHEIGHT", Nothing}), ({"CHANGE_FONT", "3"})}
                       c.SelectItems({0, last()})
                       sValue = job(1)
                       ClickMenu(main, job(0))
                       texts.Add(TextNow(c, last()))
                   Next
                   Dim opened As Cyrazo.cCyrazo = SavedAndOpened(main, TempAvx())
                   texts.AddRange(Items(opened).Select(Function(x) TextNow(opened, x.Item3)))
               End Sub)
        Assert.Equal({"HelloB2 font 1 at 10,20 size 1 angle 0", "ByeB2 font 1 at 10,20 size 1 angle 0",
                      "ByeB2 font 1 at 10,20 size 2 angle 0", "ByeB2 font 1 at 10,20 size 2 angle 0",
                      "ByeB2 font 3 at 10,20 size 2 angle 0", "ByeB2 font 3 at 10,20 size 2 angle 0"}, texts.ToArray())
        ' The Set dialog showed the size the text had, as it takes it, and the font.
        Assert.Equal({"1", "2", "1"}, shown.Select(Function(v) Trim(Split(v, "(")(0))).ToArray())
    End Sub

    ' Adds a text of font 2, size 2, turned by 30 degrees at 10,20, and notes how it stands.
    Private Shared Function TurnedText(ByVal c As Cyrazo.cCyrazo, ByVal texts As List(Of String)) As Integer
        Dim h As Integer = c.Add_Text("Hello", 10, 20, 0, Nothing, 2, 2, 30, -1, -1, -1, -1, False, False, False, False, -1)
        texts.Add(TextNow(c, h))
        Return h
    End Function

    <Fact>
    Public Sub TextPanelChangesTheTextAndTheRestStays()
        Dim texts As New List(Of String)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   c.SelectItems({0, TurnedText(c, texts)})
                   Dim panel As TextProperties = main.TextProperties1
                   Pump(10000, Function() panel.txtText.Text = "Hello")
                   texts.Add(panel.txtFontScale.Text & " " & panel.txtAngle.Text)
                   panel.txtText.Text = "World"
                   panel.cmdApply.PerformClick()
                   Pump(300)
                   texts.Add(TextNow(c, Items(c).Last().Item3))
                   Dim opened As Cyrazo.cCyrazo = SavedAndOpened(main, TempAvx())
                   texts.AddRange(Items(opened).Select(Function(x) TextNow(opened, x.Item3)))
               End Sub)
        Assert.Equal({"Hello font 2 at 10,20 size 2 angle 30", "2 30", "World font 2 at 10,20 size 2 angle 30", "World font 2 at 10,20 size 2 angle 30"}, texts.ToArray())
    End Sub

    <Fact>
    Public Sub MatchPropertiesGivesATextTheReferenceFontAndSizeOnly()
        Dim texts As New List(Of String)
        Dim widths As New List(Of Integer)
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h As Integer = TurnedText(c, texts)
                   Dim hRef As Integer = c.Add_Text("Ref", 50, 50, 0, Nothing, 3, 1, 0, -1, -1, -1, -1, False, False, False, False, -1)
                   ' The reference is picked last.
                   c.SelectItems({0, h, hRef})
                   widths.Add(child.Width)
                   ClickMenu(main, "MATCH_PROPERTIES")
                   widths.Add(child.Width)
                   Dim opened As Cyrazo.cCyrazo = SavedAndOpened(main, TempAvx())
                   texts.AddRange(Items(opened).Select(Function(x) TextNow(opened, x.Item3)))
               End Sub)
        Assert.Equal({"Hello font 2 at 10,20 size 2 angle 30", "Ref font 1 at 50,50 size 3 angle 0", "Hello font 1 at 10,20 size 3 angle 30"}, texts.ToArray())
        Assert.Equal(widths(0), widths(1))
    End Sub

    <Fact>
    Public Sub DashedLineStyleChosenInSetIsKeptByANewLine()
        Dim rows As Integer
        Dim style() As Short
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Answer = Function(f)
                                Dim fs As FrmSet = TryCast(f, FrmSet)
                                If fs Is Nothing Then Return False
                                If Not Ready(f) Then Return True
                                rows = fs.LineStylesCombo.Items.Count
                                If rows > 2 Then fs.LineStylesCombo.SelectedIndex = 2
                                fs.CMD_OK.PerformClick()
                                Return True
                            End Function
                   PreviewFolders(c)
                   ClickMenu(main, "SET")
                   c.GetAttributes({0, TypedLine(main, c)}, Nothing, Nothing, Nothing, style, Nothing, Nothing, Nothing)
               End Sub)
        Assert.True(rows > 2, "line styles listed: " & rows)
        Assert.Equal(2S, style(1))
    End Sub

    <Fact>
    Public Sub ChangeFillLeavesOneShapeWithTheNewFill()
        Dim kinds() As Cyrazo.CyrazoItemType = Nothing
        Dim fill As Byte = 255
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim h() As Integer = {0, c.Add_ShapeRectangle(0, 0, 20, 10)}
                   Pump(5000, Function() c.SelectItems(h) AndAlso c.GetSelectedHandlesArr(Nothing) = 1)
                   Answer = Function(f)
                                Dim fs As frmShapeFill = TryCast(f, frmShapeFill)
                                If fs Is Nothing Then Return False
                                If Not Ready(f) Then Return True
                                fs.CMB_FillType.SelectedIndex = 5
                                fs.cmdOK.PerformClick()
                                Return True
                            End Function
                   ClickMenu(main, "CHANGE_FILL")
                   Pump(300)
                   Dim it = Items(c)
                   kinds = it.Select(Function(x) x.Item1).ToArray()
                   If it.Count = 1 Then c.GetShapeFill(it(0).Item3, fill, 0, 0, 0, Nothing, 0, 0)
               End Sub)
        Assert.Equal({Cyrazo.CyrazoItemType.Shape_i}, kinds)
        Assert.Equal(2, fill)
    End Sub

    <Fact>
    Public Sub ChangeShapeKeepsAShapeWithNoFill()
        Dim kinds() As Cyrazo.CyrazoItemType = Nothing
        Dim fill As Byte = 255
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   ' Fill type 2 is what the fill dialog's No fill gives.
                   Dim h() As Integer = {0, c.Add_ShapeRectangle(0, 0, 20, 10, Nothing, 2, 0, 0, 0, "", 0, 0, -1, -1, -1, -1)}
                   Pump(5000, Function() c.SelectItems(h) AndAlso c.GetSelectedHandlesArr(Nothing) = 1)
                   ' The dialog's list of shapes, in the user's copy of Opt: a triangle.
                   IO.File.WriteAllText(g_sOptDir.Replace("\"c, "/"c) & "CyrazoShapes.ash", "CYRAZO-SHAPES" & vbCrLf & "1" & vbCrLf & "Triangle,s,0|0,10|0,10|10,0|0,e" & vbCrLf)
                   Answer = Function(f)
                                Dim fs As FrmChangeShape = TryCast(f, FrmChangeShape)
                                If fs Is Nothing Then Return False
                                If Not Ready(f) Then Return True
                                fs.cmdOK.PerformClick()
                                Return True
                            End Function
                   ClickMenu(main, "CHANGE_SHAPE")
                   Pump(300)
                   Dim it = Items(c)
                   kinds = it.Select(Function(x) x.Item1).ToArray()
                   If it.Count = 1 Then c.GetShapeFill(it(0).Item3, fill, 0, 0, 0, Nothing, 0, 0)
               End Sub)
        Assert.Equal({Cyrazo.CyrazoItemType.Shape_i}, kinds)
        Assert.Equal(2, fill)
    End Sub

    <Fact>
    Public Sub BlockMadeWithBlockIsListedAndInsertedAtThePickedPoint()
        Dim listed As New List(Of String)
        Dim it As List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer)) = Nothing
        Dim x1, y1, z1, x2, y2, z2 As Single
        Dim sBlock As String = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   sBlock = g_BlocksDir.Replace("\"c, "/"c) & "DOOR.BLK"
                   IO.File.Delete(sBlock)
                   c.SelectItems({0, TypedLine(main, c)})
                   Answer = Function(f)
                                If f.GetType().Name = "frmDialog" Then
                                    ' The engine's name box: its one text field, then OK.
                                    f.Controls.OfType(Of TextBox).First(Function(t) t.Visible).Text = "door"
                                    f.Controls.OfType(Of Button).First(Function(b) Trim(b.Text) = "OK").PerformClick()
                                    Return True
                                End If
                                Dim fb As FrmInsertBlock = TryCast(f, FrmInsertBlock)
                                If fb Is Nothing Then Return False
                                If Not Ready(f) Then Return True
                                listed.AddRange(fb.CMB_Blocks.Items.Cast(Of String))
                                fb.CMB_Blocks.SelectedItem = "DOOR"
                                fb.cmdOK.PerformClick()
                                Return True
                            End Function
                   ClickMenu(main, CStr(CInt(Cyrazo.CyrazoCommand.Block_c)))
                   Pump(300)
                   ClickMenu(main, "INSERT_BLOCK")
                   TypeLine(main, "45,35")
                   it = Items(c)
                   c.GetBorder({0, it.Last().Item3}, x1, y1, z1, x2, y2, z2)
               End Sub)
        IO.File.Delete(sBlock)
        Assert.Contains("DOOR", listed)
        Assert.Equal(2, it.Count)
        ' The line from 0,0 to 20,10 about the base point 0,0, placed at 45,35.
        Assert.Equal({45.0F, 35.0F, 65.0F, 45.0F}, {x1, y1, x2, y2})
    End Sub

    ' Insert Block's folder button: a block file picked in another folder makes that folder the
    ' dialog's, its blocks listed; the one chosen is inserted at the picked point.
    <Fact>
    Public Sub InsertBlockListsTheFolderOfAFilePickedWithItsFolderButton()
        Dim listed As New List(Of String)
        Dim it As List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer)) = Nothing
        Dim x1, y1, z1, x2, y2, z2 As Single
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "Blocks-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Try
            RunApp(Sub(main, child)
                       Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                       c.CreateBlock({0, c.Add_Line(0, 0, 0, 20, 10, 0)}, "WINDOW", 0, 0)
                       IO.File.Move(g_BlocksDir.Replace("\"c, "/"c) & "WINDOW.BLK", IO.Path.Combine(dir, "WINDOW.BLK"))
                       Dim asked As Boolean
                       Answer = Function(f)
                                    If GiveFile(f, IO.Path.Combine(dir, "WINDOW.BLK")) Then Return True
                                    Dim fb As FrmInsertBlock = TryCast(f, FrmInsertBlock)
                                    If fb Is Nothing Then Return False
                                    If Not Ready(f) OrElse asked Then Return True
                                    asked = True
                                    fb.BeginInvoke(New MethodInvoker(Sub()
                                                                         fb.CMD_GetDIR.PerformClick()
                                                                         listed.AddRange(fb.CMB_Blocks.Items.Cast(Of String))
                                                                         fb.CMB_Blocks.SelectedItem = "WINDOW"
                                                                         fb.cmdOK.PerformClick()
                                                                     End Sub))
                                    Return True
                                End Function
                       ClickMenu(main, "INSERT_BLOCK")
                       TypeLine(main, "45,35")
                       it = Items(c)
                       c.GetBorder({0, it.Last().Item3}, x1, y1, z1, x2, y2, z2)
                   End Sub)
        Finally
            IO.Directory.Delete(dir, True)
        End Try
        Assert.Equal({"WINDOW"}, listed.ToArray())
        Assert.Equal(2, it.Count)
        Assert.Equal({45.0F, 35.0F, 65.0F, 45.0F}, {x1, y1, x2, y2})
    End Sub

    <Fact>
    Public Sub PointStyleAndLayerOfTheSelectedItemsChange()
        Dim layers As Integer
        Dim style(), layer() As Short
        Dim h() As Integer = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   PreviewFolders(c)
                   h = {0, TypedLine(main, c), c.Add_Point(5, 5, 0)}
                   Answer = Function(f)
                                Dim fs As FrmSet = TryCast(f, FrmSet)
                                If fs Is Nothing Then Return False
                                If Not Ready(f) Then Return True
                                If fs.PointStylesCombo.Visible Then fs.PointStylesCombo.SelectedIndex = 3
                                layers = fs.CMB_Layers.Items.Count
                                If fs.CMB_Layers.Visible Then fs.CMB_Layers.SelectedIndex = layers - 1
                                fs.CMD_OK.PerformClick()
                                Return True
                            End Function
                   c.SelectItems({0, h(2)})
                   ClickMenu(main, "CHANGE_PTYPE")
                   c.SelectItems({0, h(1)})
                   ClickMenu(main, "CHANGE_LAYER")
                   c.GetAttributes(h, Nothing, Nothing, Nothing, style, layer, Nothing, Nothing)
               End Sub)
        Assert.True(layers > 1, "layers listed: " & layers)
        Assert.Equal(3S, style(2))
        Assert.Equal({CShort(layers - 1), 0S}, {layer(1), layer(2)})
    End Sub

    ' Change Layer: the layer chosen in the Set dialog stays chosen after its Layers button has
    ' opened the layers dialog and it has closed, and OK puts the line on it.
    <Fact>
    Public Sub LayerChosenForTheLineStaysChosenAfterTheLayersDialogOfItsSetDialog()
        Dim layers As Integer
        Dim layer() As Short
        Dim h() As Integer = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   PreviewFolders(c)
                   h = {0, TypedLine(main, c)}
                   Dim asked As Boolean
                   Answer = Function(f)
                                Dim fs As FrmSet = TryCast(f, FrmSet)
                                If fs Is Nothing Then Return False
                                If Not Ready(f) OrElse asked Then Return True
                                asked = True
                                layers = fs.CMB_Layers.Items.Count
                                fs.CMB_Layers.SelectedIndex = layers - 1
                                fs.BeginInvoke(New MethodInvoker(Sub()
                                                                     fs.CMD_Layers.PerformClick()
                                                                     fs.CMD_OK.PerformClick()
                                                                 End Sub))
                                Return True
                            End Function
                   c.SelectItems(h)
                   ClickMenu(main, "CHANGE_LAYER")
                   c.GetAttributes(h, Nothing, Nothing, Nothing, Nothing, layer, Nothing, Nothing)
               End Sub)
        Assert.True(layers > 1, "layers listed: " & layers)
        Assert.Contains("frmLayers+drawing", Closed)
        Assert.Equal(CShort(layers - 1), layer(1))
    End Sub
End Class

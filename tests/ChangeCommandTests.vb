' The engine's clipboard and change commands from the program's start: Cut, Copy and Paste
' Cyrazo, the changes of 3D elevation and height, text and text height, fill, line style, and a
' block made with Block and inserted again.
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

    ' The Set dialog of a change command answered with sValue in its one visible field; the
    ' value it showed first goes to shown.
    Private Shared Function SetAnswer(ByVal sValue As String, ByVal shown As List(Of String)) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim fs As FrmSet = TryCast(f, FrmSet)
                   If fs Is Nothing Then Return False
                   If Not Ready(f) Then Return True
                   For Each t As TextBox In {fs.TXT_3dElevation, fs.TXT_3dHeight, fs.TXT_fontheight}
                       If t.Visible Then shown.Add(t.Text) : t.Text = sValue
                   Next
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

    <Fact>
    Public Sub TextContentAndHeightChangeAndItsAngleStays()
        Dim sType As String = "HelloB2"
        Dim shown As New List(Of String)
        Dim texts As New List(Of String)
        Dim geo As New List(Of Single())
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   Dim last As Func(Of Integer) = Function() Items(c).Last().Item3
                   Dim x, y, w, ht, a As Single, n As Integer
                   Dim measure As Action = Sub()
                                               c.GetTextGeometry(last(), x, y, w, ht, a, n)
                                               geo.Add({x, y, ht, a})
                                               texts.Add(c.GetText(last()))
                                           End Sub
                   Answer = Function(f)
                                If TypeOf f Is FrmText Then
                                    CType(f, FrmText).Text_Renamed.Text = sType
                                    CType(f, FrmText).CMD_OK.PerformClick()
                                    Return True
                                End If
                                Return SetAnswer("2", shown)(f)
                            End Function
                   PreviewFolders(c)
                   ClickMenu(main, "TEXT")
                   TypeLine(main, "10,20")
                   measure()
                   c.SelectItems({0, last()})
                   sType = "ByeB2"
                   ClickMenu(main, "CHANGE_TEXT")
                   measure()
                   c.SelectItems({0, last()})
                   ClickMenu(main, "CHANGE_TEXTHEIGHT")
                   measure()
                   texts.Add(CStr(Items(c).Count))
               End Sub)
        Assert.Equal({"HelloB2", "ByeB2", "ByeB2", "1"}, texts.ToArray())
        ' The Set dialog showed the height the text had, and the text took the new one.
        Assert.Single(shown)
        Assert.Equal(geo(0)(2) / 1.6666135F, CSng(Val(shown(0))), 2)
        Assert.True(geo(0)(2) > 0)
        Assert.Equal(geo(0), geo(1))
        Assert.Equal(2 * geo(0)(2), geo(2)(2), 3)
        Assert.Equal({10.0F, 20.0F, 0.0F}, {geo(2)(0), geo(2)(1), geo(2)(3)})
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
End Class

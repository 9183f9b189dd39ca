' The Tools, Draw and Help dialogs from the menus of the program's start: Program Options, Font
' List, Add-Ons Manager, Select Library and Enter Key.
<Collection("Engine globals")>
Public Class ToolsDialogTests
    ''' <summary>
    ''' Unlike the start tests' folder, this one changes no environment variable. Each caller
    ''' deletes the folder itself when it is done.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "ToolsDialogTests-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub ProgramOptionsKeepChangedValuesAfterOkAndANewStart()
        Dim saveDir As String = NewFolder()
        Dim reopened As Boolean
        ' reopened decides which branch the form handler takes: false while the first dialog is
        ' edited and applied, true for the second opening, which only reads the values back.
        Dim timerMinutes, timerPeriod As Integer, sIni As String = Nothing
        Dim kept As New List(Of String)
        RunApp(Sub(main, child)
                   ClickMenu(main, "PROGRAM_OPTIONS")
                   timerMinutes = child.m_TimerMinutes
                   ' Timer1_Tick counts its ticks up to m_TimerMinutes.
                   timerPeriod = child.Timer1.Interval * child.m_TimerMinutes
                   sIni = IO.File.ReadAllText(g_sCyrazoOptionsFile)
                   ' What a new start reads: the user's settings (MDIFormMain_Load), then the
                   ' options XML when the dialog loads.
                   ReadOptionsData()
                   ' The flag is set before the second ClickMenu, so the handler reads the values
                   ' instead of editing them again.
                   reopened = True
                   ClickMenu(main, "PROGRAM_OPTIONS")
               End Sub,
               Function(f)
                   Dim o As FrmGeneralOptions = TryCast(f, FrmGeneralOptions)
                   If o Is Nothing Then Return False
                   If Not reopened Then
                       o.UDMinutes.Value = 7
                       o.TXT_XMLBackupDir.Text = saveDir
                       o.txtArrowSize.Text = "0.5"
                       o.chkMirrorStay.CheckState = CheckState.Unchecked
                       ' ValidateChildren runs each box's Validating handler, so typed text is
                       ' taken in before Apply reads the settings.
                       o.ValidateChildren()
                       o.CMD_APPLY.PerformClick()
                   Else
                       kept.AddRange({CStr(o.UDMinutes.Value), o.TXT_XMLBackupDir.Text, o.txtArrowSize.Text, CStr(o.chkMirrorStay.Checked)})
                       o.Close()
                   End If
                   Return True
               End Function)
        Assert.Equal({"7", NormalizePath(saveDir), ".5", "False"}, kept.ToArray())
        Assert.Contains("SaveTime=7", sIni)
        ' The open drawing saves at the new interval: 7 minutes.
        Assert.Equal(7, timerMinutes)
        ' With m_TimerMinutes at 7, Interval must be 60000 ms for each tick to be one minute:
        ' 60000 * 7 = 420000 ms.
        Assert.Equal(7 * 60000, timerPeriod)
        IO.Directory.Delete(saveDir, True)
    End Sub

    ' With the touch screen on, File > New leaves the options file as Program Options saved it.
    <Fact>
    Public Sub NewDrawingWithTouchScreenOnKeepsTheSavedOptions()
        Dim sSaved As String = Nothing, sAfterNew As String = Nothing
        RunApp(Sub(main, child)
                   ClickMenu(main, "PROGRAM_OPTIONS")
                   ' The XML options file is read right after Apply, so New has not yet had a
                   ' chance to write it.
                   sSaved = IO.File.ReadAllText(g_sCyrazoXMLOptions)
                   ClickMenu(main, "NEW")
                   sAfterNew = IO.File.ReadAllText(g_sCyrazoXMLOptions)
               End Sub,
               Function(f)
                   Dim o As FrmGeneralOptions = TryCast(f, FrmGeneralOptions)
                   If o Is Nothing Then Return False
                   o.chkTouchScreenOn.CheckState = CheckState.Checked
                   o.txtArrowSize.Text = "0.5"
                   o.ValidateChildren()
                   o.CMD_APPLY.PerformClick()
                   Return True
               End Function)
        ' The properties, after the header with the time of writing.
        Assert.Equal(sSaved.Substring(sSaved.IndexOf("<Properties>")), sAfterNew.Substring(sAfterNew.IndexOf("<Properties>")))
    End Sub

    ' A whole number too large for its box (a Short) is put back as text that is not a number is,
    ' and the setting keeps its value.
    <Fact>
    Public Sub ProgramOptionsPutBackANumberTooLargeForItsBox()
        ' Short matches the type of g_SelectCursorSize, so before and after compare directly.
        Dim before, after As Short
        Dim shown As New List(Of String)
        RunApp(Sub(main, child) ClickMenu(main, "PROGRAM_OPTIONS"),
               Function(f)
                   Dim o As FrmGeneralOptions = TryCast(f, FrmGeneralOptions)
                   If o Is Nothing Then Return False
                   Try
                       before = g_SelectCursorSize
                       ' 40000 is greater than Short.MaxValue (32767), so it cannot be stored in
                       ' the setting.
                       o.txtSelectCursorSize.Text = "40000"
                       o.txtDecimals.Text = "40000"
                       o.ValidateChildren()
                       shown.AddRange({o.txtSelectCursorSize.Text, o.txtDecimals.Text})
                       after = g_SelectCursorSize
                   Finally
                       ' Emptied, as text that is not a number, so the window closes whatever the check did.
                       o.txtSelectCursorSize.Text = "" : o.txtDecimals.Text = ""
                       o.Close()
                   End Try
                   Return True
               End Function)
        Assert.DoesNotContain("40000", shown)
        Assert.Equal(before, after)
    End Sub

    ' Draw > Hatch offers the hatch angle set in Program Options, and its OK hatches at that angle.
    <Fact>
    Public Sub HatchOffersTheAngleOfTheOptionsAndHatchesAtIt()
        Dim shown As String = Nothing
        Dim angle As Single
        RunApp(Sub(main, child)
                   ClickMenu(main, "PROGRAM_OPTIONS")
                   ClickMenu(main, "HATCH")
                   angle = child.cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.HatchAngle)
               End Sub,
               Function(f)
                   Dim o As FrmGeneralOptions = TryCast(f, FrmGeneralOptions)
                   ' One handler serves both dialogs in the order they open: Program Options
                   ' first, then Hatch.
                   If o IsNot Nothing Then
                       o.txtHatchAngle.Text = "45"
                       o.ValidateChildren()
                       o.CMD_APPLY.PerformClick()
                       Return True
                   End If
                   Dim h As FrmHatch = TryCast(f, FrmHatch)
                   If h Is Nothing Then Return False
                   ' Trim stops any spaces around the combo's text from affecting the comparison
                   ' with "45".
                   shown = Trim(h.Combo_Angle.Text)
                   h.CMD_OK.PerformClick()
                   Return True
               End Function)
        Assert.Equal("45", shown)
        Assert.Equal(45.0F, angle)
    End Sub

    <Fact>
    Public Sub ProgramOptionsPenTabShowsThePenWhenItIsChosen()
        Dim shown(), pen() As Integer
        RunApp(Sub(main, child) ClickMenu(main, "PROGRAM_OPTIONS"),
               Function(f)
                   Dim o As FrmGeneralOptions = TryCast(f, FrmGeneralOptions)
                   If o Is Nothing Then Return False
                   ' The Pen tab chosen from the keyboard or by code, not by a click on its tab.
                   o.TabControl1.SelectedTab = o.TabPage3
                   ' Width and font are compared one higher than the combo index, since they must
                   ' equal PenWidth and PenFontNumber: for example, PenWidth 1 is shown at index
                   ' 0. Layer, line style and point style indexes are compared as they are.
                   shown = {o.CMB_Layers.SelectedIndex, o.LineStylesCombo.SelectedIndex, o.PointStylesCombo.SelectedIndex, o.CMB_Width.SelectedIndex + 1, o.CMB_Font.SelectedIndex + 1}
                   pen = {o.cCyrazo1.PenLayer, o.cCyrazo1.PenLineStyle, o.cCyrazo1.PenPointStyle, o.cCyrazo1.PenWidth, o.cCyrazo1.PenFontNumber}
                   o.Close()
                   Return True
               End Function)
        Assert.Equal(pen, shown)
    End Sub

    <Fact>
    Public Sub FindByObjectTypeSelectsOnlyItemsOfThatType()
        Dim hPoint As Integer, selected() As Integer = Nothing
        Dim finds As Integer
        RunApp(Sub(main, child)
                   child.cCyrazo1.Add_Line(0, 0, 0, 10, 10, 0)
                   hPoint = child.cCyrazo1.Add_Point(5, 5, 0)
                   ClickMenu(main, "FIND")
                   ' The selection is read after ClickMenu returns, so it reflects what the Find
                   ' dialog did.
                   child.cCyrazo1.GetSelectedHandlesArr(selected)
               End Sub,
               Function(f)
                   Dim o As FRMFind = TryCast(f, FRMFind)
                   If o Is Nothing Then Return False
                   finds += 1
                   ' Object = Point; a Find that selects nothing leaves the dialog open.
                   If finds = 1 Then o.CMB_Objects.SelectedIndex = 1 : o.CMD_Find.PerformClick() Else o.Close()
                   Return True
               End Function)
        Assert.Equal(1, finds)
        ' Skip(1) drops slot 0 of the filled array. The handles follow from index 1, the same
        ' layout as the {0, handle} arrays passed to SelectItems and GetBorder in these tests.
        Assert.Equal({hPoint}, selected.Skip(1).ToArray())
    End Sub

    <Fact>
    Public Sub FindInAndModeWithoutObjectTypeSelectsTheItemsOfTheLayer()
        Dim hLine, hPoint As Integer, selected() As Integer = Nothing
        Dim finds As Integer
        RunApp(Sub(main, child)
                   hLine = child.cCyrazo1.Add_Line(0, 0, 0, 10, 10, 0)
                   hPoint = child.cCyrazo1.Add_Point(5, 5, 0)
                   ClickMenu(main, "FIND")
                   child.cCyrazo1.GetSelectedHandlesArr(selected)
               End Sub,
               Function(f)
                   Dim o As FRMFind = TryCast(f, FRMFind)
                   If o Is Nothing Then Return False
                   finds += 1
                   ' Operator AND, Layer = the layer both items were drawn on; a Find that selects
                   ' nothing leaves the dialog open.
                   If finds = 1 Then
                       o.CMB_OP.SelectedIndex = 1
                       ' The layer combo's index is taken to be the layer number itself, so the
                       ' pen's layer selects the layer both items were drawn on.
                       o.CMB_Layers.SelectedIndex = o.m_Cyrazo.PenLayer
                       o.CMD_Find.PerformClick()
                   Else
                       o.Close()
                   End If
                   Return True
               End Function)
        Assert.Equal(1, finds)
        ' The handles are sorted, so the order in which the engine selected the two items does not
        ' matter.
        Assert.Equal({Math.Min(hLine, hPoint), Math.Max(hLine, hPoint)}, selected.Skip(1).OrderBy(Function(h) h).ToArray())
    End Sub

    <Fact>
    Public Sub FontListChecksTheFontsOfTheDrawingsList()
        ' An installed family that the list of families names once.
        Dim family As String = Drawing.FontFamily.Families.GroupBy(Function(ff) ff.Name).First(Function(g) g.Count() = 1 AndAlso Not g.Key.StartsWith("@")).Key
        Dim checkedFonts As New List(Of String)
        Dim selected As String = Nothing
        Dim fontFile As String = IO.Path.Combine(NewFolder(), "Fonts.fn")
        ' A list holds at least 8 fonts: one installed here, seven that are not.
        IO.File.WriteAllText(fontFile, "CYRAZO-FONTS" & vbCrLf & "0100" & vbCrLf & "8" & vbCrLf & family & vbCrLf & "0" & vbCrLf &
                             String.Concat(Enumerable.Range(2, 7).Select(Function(i) "NoSuchFont" & i & vbCrLf & "0" & vbCrLf)))
        RunApp(Sub(main, child)
                   g_Cyrazo.LoadFonts(fontFile)
                   ClickMenu(main, "FONT_LIST")
               End Sub,
               Function(f)
                   Dim o As FrmCreateFontList = TryCast(f, FrmCreateFontList)
                   If o Is Nothing Then Return False
                   ' The list is cleared first, so only the last time the dialog is handed over
                   ' counts.
                   checkedFonts.Clear() : checkedFonts.AddRange(o.List1.CheckedItems.Cast(Of Object).Select(Function(i) CStr(i)))
                   selected = o.TXT_Selected.Text
                   o.Close()
                   Return True
               End Function)
        Assert.Equal({family}, checkedFonts.ToArray())
        ' "1" matches the single installed font that ends up checked.
        Assert.Equal("1", selected)
        IO.Directory.Delete(IO.Path.GetDirectoryName(fontFile), True)
    End Sub

    <Fact>
    Public Sub AddOnsManagerShowsTheEmptyListOfAddOns()
        Dim boxes As New List(Of String)
        Dim caption As String = Nothing
        RunApp(Sub(main, child)
                   For Each top As ToolStripMenuItem In main.MenuStrip1.Items
                       For Each item As ToolStripItem In top.DropDownItems
                           ' The menu item is found by its Tag, so the expected box title follows
                           ' the menu's current caption text.
                           If CStr(item.Tag) = "ADD-ONS_MANAGER" Then caption = item.Text
                       Next
                   Next
                   ClickMenu(main, "ADD-ONS_MANAGER")
               End Sub,
               Function(f)
                   boxes.Add(f.Text)
                   ' Every form's title is recorded and False is returned for each, so the handler
                   ' takes charge of none of them.
                   Return False
               End Function)
        Assert.Equal({caption}, boxes.ToArray())
        Assert.Equal({"MessageBoxForm"}, Closed.ToArray())
    End Sub

    <Fact>
    Public Sub SelectLibraryListsTheFolderAndHandsOnThePickedFileForItsPoint()
        Dim listed As New List(Of String)
        Dim picked As String = Nothing, pickedExists As Boolean, dwgKept As Boolean
        Dim asked As New List(Of String)
        Dim before, after As Integer
        Dim x1, y1, z1, x2, y2, z2 As Single
        Dim typedTo As Control = Nothing
        RunApp(Sub(main, child)
                   ' A library folder of the user's with one drawing in the program's XML.
                   Dim sLib As String = g_sOptDir.Replace("\", "/") & "Libraries/Parts"
                   IO.Directory.CreateDirectory(sLib)
                   ' And a drawing the preview cannot import.
                   IO.File.WriteAllText(sLib & "/other.dwg", "AC1015")
                   TypeLine(main, "LINE")
                   TypeLine(main, "0,0")
                   TypeLine(main, "10,5")
                   ' Esc alone ends the line (an Enter would call "10,5" back into the line).
                   GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main.Prompt1, {Message.Create(main.Prompt1.Handle, &H102, New IntPtr(27), IntPtr.Zero)})
                   child.cCyrazo1.PrintToXML(sLib & "/part.xml")
                   AddHandler child.cCyrazo1.SelectedPoints, Sub(sender, e) asked.Add(e.SelectId)
                   before = Items(child.cCyrazo1).Count
                   ClickMenu(main, "SELECT_LIBRARY")
                   ' ActiveControl is read after the dialog's OK, before the point is typed.
                   typedTo = child.ActiveControl
                   TypeLine(main, "50,50")
                   Dim it = Items(child.cCyrazo1)
                   after = it.Count
                   child.cCyrazo1.GetBorder({0, it.Last().Item3}, x1, y1, z1, x2, y2, z2)
               End Sub,
               Function(f)
                   Dim o As frmLibraries = TryCast(f, frmLibraries)
                   If o Is Nothing Then Return False
                   ' Nodes(0) is the root of the tree, and First throws if it has no child named
                   ' Parts.
                   Dim folder As TreeNode = o.tvwDirs.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Parts")
                   folder.Expand()
                   listed.Clear()
                   For Each n As TreeNode In folder.Nodes
                       listed.Add(n.Text)
                   Next
                   o.tvwDirs.SelectedNode = folder.Nodes(0)
                   dwgKept = IO.File.Exists(g_sOptDir.Replace("\", "/") & "Libraries/Parts/other.dwg")
                   o.tvwDirs.SelectedNode = folder.Nodes(1)
                   o.cmdOK.PerformClick()
                   ' File is read after OK, which is when the dialog has handed on the file it
                   ' made.
                   picked = o.File
                   pickedExists = IO.File.Exists(picked)
                   Return True
               End Function)
        Assert.Equal({"other.dwg", "part.xml"}, listed.ToArray())
        ' Looking at a file the preview cannot import leaves it on the disk.
        Assert.True(dwgKept)
        ' The preview keeps the library's XML as the drawing it made of it, the file handed on.
        Assert.EndsWith("part.AVX", picked)
        Assert.True(pickedExists)
        Assert.Equal({"Import Library"}, asked.ToArray())
        ' Keys typed for the point go to the canvas, which hands them to the command line.
        Assert.IsType(Of Cyrazo.cCyrazo)(typedTo)
        ' The picked drawing's line arrives in the drawing.
        Assert.True(after > before, "no item arrived")
        Assert.Equal({50.0F, 50.0F, 60.0F, 55.0F}, {x1, y1, x2, y2})
    End Sub

    <Fact>
    Public Sub EnterKeyRefusesAMadeUpKeyAndTheProgramStaysInDemoMode()
        Dim afterOk As String = Nothing
        Dim stayedOpen As Boolean
        RunApp(Sub(main, child) ClickMenu(main, "ENTER_KEY"),
               Function(f)
                   Dim o As FrmEnterKey = TryCast(f, FrmEnterKey)
                   If o Is Nothing Then Return False
                   o.TXT_SN.Text = "ABCD-1234-EFGH-5678"
                   o.CMD_OK.PerformClick()
                   afterOk = o.TXT_SN.Text
                   stayedOpen = o.Visible
                   o.Close()
                   Return True
               End Function)
        Assert.Equal("", afterOk)
        Assert.True(stayedOpen)
        Assert.True(g_DemoMode)
        ' The refused key must not have been stored as the serial number.
        Assert.NotEqual("ABCD-1234-EFGH-5678", g_SerialNumber)
    End Sub

    <Fact>
    Public Sub CheckForUpdatesEndsWithNoBoxWhenNoPageComes()
        RunApp(Sub(main, child) ClickMenu(main, "CHECK_FOR_UPDATES"))
        ' Closed must stay empty, so no dialog was handed over during the check.
        Assert.Empty(Closed)
    End Sub

    <Fact>
    Public Sub TakePhotoPlacesThePictureBoxAndSaysNoCameraWasFound()
        Dim boxes As New List(Of String)
        Dim before, after As Integer
        RunApp(Sub(main, child)
                   before = Items(child.cCyrazo1).Count
                   TypeLine(main, "TAKE_PHOTO")
                   TypeLine(main, "0,0")
                   TypeLine(main, "20,10")
                   after = Items(child.cCyrazo1).Count
               End Sub,
               Function(f)
                   ' msgbox_text is a private field, so it is read through reflection. Forms that
                   ' lack it are skipped, so only message boxes add their text.
                   Dim fi As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                   If fi IsNot Nothing Then boxes.Add(CStr(fi.GetValue(f)))
                   Return False
               End Function)
        ' Exactly one item, the picture box, is added between the two points typed.
        Assert.Equal(before + 1, after)
        Assert.Contains("Could not detect webcam device.", boxes)
    End Sub
End Class

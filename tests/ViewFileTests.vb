' The view and file jobs from the program's start: the rulers follow Zoom In after EXTENDS; Save As
' binds the drawing to the new file (title, Recent Files), so that File > Save writes there with its
' description, and keeps its view, selection and undo, while a file saved as is loaded when opened
' later; a file given on the command line is opened; File > Send Mail sends the saved drawing;
' a run leaves no file in the current folder.
<Collection("Engine globals")>
Public Class ViewFileTests
    ' The top ruler's range and the drawing's view (GetBoundsZoom: x min, y min, x max, y max).
    Private Shared Function Ruler(ByVal child As frmCyrazo) As Single()
        Dim r(4) As Single
        child.CMibeMex1.GetRulerDimensions(r(0), r(1), r(2), r(3), r(4))
        Return r
    End Function
    Private Shared Function View(ByVal child As frmCyrazo) As Single()
        Dim v(3) As Single
        child.cCyrazo1.GetBoundsZoom(v(0), v(1), v(2), v(3))
        Return v
    End Function

    ' The file dialog (Mono's own form) gets sFile typed as its name and its Open or Save button.
    Private Shared Function GiveFile(ByVal f As Form, ByVal sFile As String) As Boolean
        Dim b As Button = If(FindButton(f, "Save"), FindButton(f, "Open"))
        If b Is Nothing Then Return False
        Dim all As New Queue(Of Control)(f.Controls.Cast(Of Control))
        While all.Count > 0
            Dim c As Control = all.Dequeue()
            If TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then c.Text = sFile
            For Each k As Control In c.Controls : all.Enqueue(k) : Next
        End While
        b.PerformClick()
        Return True
    End Function

    <Fact>
    Public Sub ZoomInRulersSaveAsSaveDescriptionAndAFileGivenAtTheStart()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ViewFile-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim sTyped As String = IO.Path.Combine(dir, "t5.avx"), sFile As String = IO.Path.Combine(dir, "t5.AVX")
        Dim here As String = Environment.CurrentDirectory
        Dim before() As String = IO.Directory.GetFileSystemEntries(here)
        Dim extRuler(), inRuler(), extView(), inView() As Single
        Dim recent() As String = Nothing, saveDialogs As Integer
        Try
            RunApp(Sub(main, child)
                       Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                       c.Add_Line(0, 0, 0, 10, 10, 0)
                       c.Add_Line(20, 0, 0, 40, 20, 0)
                       TypeLine(main, "EXTENDS")
                       extRuler = Ruler(child) : extView = View(child)
                       ClickMenu(main, "ZOOM_IN")
                       Pump(3000, Function() Not Ruler(child).SequenceEqual(extRuler))
                       inRuler = Ruler(child) : inView = View(child)
                       ClickMenu(main, "SAVE_AS")
                       Pump(5000, Function() IO.File.Exists(sFile))
                       ClickMenu(main, "FILE_PROPERTIES")
                       c.Add_Line(0, 20, 0, 40, 0, 0)
                       ClickMenu(main, "SAVE")
                       saveDialogs = Closed.Count
                       recent = CType(g_RecentFiles.Clone(), String())
                   End Sub,
                   Function(f)
                       If TypeOf f Is FRMProperties Then
                           CType(f, FRMProperties).TXT_Description.Text = "Plan of the yard"
                           CType(f, FRMProperties).CMD_OK.PerformClick()
                           Return True
                       End If
                       If Not GiveFile(f, sTyped) Then Return False
                       Closed.Add("file dialog")
                       Return True
                   End Function)
            ' The first EXTENDS shows the whole drawing, 0,0 to 40,20.
            Assert.True(extView(0) <= 0 AndAlso extView(1) <= 0 AndAlso extView(2) >= 40 AndAlso extView(3) >= 20, "EXTENDS showed " & String.Join(", ", extView))
            ' The rulers took the view of EXTENDS, then the narrower one of Zoom In.
            Assert.NotEqual(0.0F, extRuler(2) - extRuler(0))
            Assert.Equal(New Single() {extView(0), extView(1), extView(2), extView(3)}, extRuler.Take(4).ToArray())
            Assert.Equal(New Single() {inView(0), inView(1), inView(2), inView(3)}, inRuler.Take(4).ToArray())
            Assert.True(inView(2) - inView(0) < extView(2) - extView(0) AndAlso inView(3) - inView(1) < extView(3) - extView(1), "Zoom In did not narrow the view")
            ' Save As asked once; Save wrote the drawing there under the name the engine gives it.
            Assert.Equal(1, saveDialogs)
            Assert.Contains(sFile, recent)
            Assert.DoesNotContain(sTyped, recent)

            Dim labels As New List(Of String), count As Integer
            RunApp(Sub(main, child)
                       count = Items(child.cCyrazo1).Count
                       labels.Add(g_FileLabel)
                   End Sub, args:=sFile)
            Assert.Equal(3, count)
            Assert.Equal("Plan of the yard", Trim(labels(0)))
            Assert.Equal(before.OrderBy(Function(s) s), IO.Directory.GetFileSystemEntries(here).OrderBy(Function(s) s))
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsKeepsViewSelectionAndUndoAndASecondSaveAsBindsTheSecondName()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ViewFile-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim sFirst As String = IO.Path.Combine(dir, "s1.AVX"), sSecond As String = IO.Path.Combine(dir, "s2.AVX")
        Dim names As New Queue(Of String)({sFirst, sSecond})
        Dim before(), after() As Single
        Dim undone, selected As Integer, sTitle As String = Nothing, recent() As String = Nothing
        Try
            RunApp(Sub(main, child)
                       Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                       For Each sLine As String In {"SELECTADD", "1,0", "3,0", "SELECTSUB", "SELECTADD", "2,15", "25,15", "SELECTSUB"}
                           TypeLine(main, sLine)
                       Next
                       before = View(child)
                       ClickMenu(main, "SAVE_AS")
                       ' Draw > Undo takes back the second line.
                       ClickMenu(main, "24")
                       undone = Items(c).Count
                       c.SelectItems(New Integer() {0, Items(c)(0).Item3})
                       ClickMenu(main, "SAVE_AS")
                       Dim h() As Integer = Nothing
                       selected = c.GetSelectedHandlesArr(h)
                       after = View(child) : sTitle = child.Text
                       c.Add_Line(0, 20, 0, 40, 0, 0)
                       ClickMenu(main, "SAVE")
                       recent = CType(g_RecentFiles.Clone(), String())
                   End Sub,
                   Function(f) names.Count > 0 AndAlso FindButton(f, "Save") IsNot Nothing AndAlso GiveFile(f, names.Dequeue()))
            Assert.Equal(1, undone)
            Assert.Equal(1, selected)
            Assert.Equal(before, after)
            Assert.Equal(sSecond, sTitle)
            Assert.Equal({sSecond, sFirst}, recent.Skip(1).Take(2))
            Assert.Empty(Closed)
            ' Save asked for no name, and wrote the kept line and the new one into the second file.
            Dim saved As List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer)) = Nothing
            RunApp(Sub(main, child) saved = Items(child.cCyrazo1), args:=sSecond)
            Assert.Equal(2, saved.Count)
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' After Save As b and a1, File > Open b then a1 in that window loads a1; a host's SaveAs,
    ' StartCyrazo(), StartCyrazo of that file loads it, as its name does after SaveAs and
    ' DeleteAllItems (the library viewer's conversion).
    <Fact>
    Public Sub OpenAfterSaveAsLoadsTheFileSavedAsBefore()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ViewFile-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim sB As String = IO.Path.Combine(dir, "b.AVX"), sA1 As String = IO.Path.Combine(dir, "a1.AVX")
        Dim names As New Queue(Of String)({sB, sA1, sB, sA1})
        Dim opened, started, viewed As Integer
        Try
            RunApp(Sub(main, child)
                       Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                       c.Add_Line(0, 0, 0, 30, 40, 0)
                       ClickMenu(main, "SAVE_AS")
                       c.Add_Line(5, 5, 0, 6, 6, 0)
                       ClickMenu(main, "SAVE_AS")
                       ' File > Open b, then a1.
                       ClickMenu(main, "OPEN") : ClickMenu(main, "OPEN")
                       opened = Items(c).Count
                       c.SaveAs(IO.Path.Combine(dir, "all.AVX")) : c.StartCyrazo() : c.StartCyrazo(IO.Path.Combine(dir, "all.AVX"))
                       started = Items(c).Count
                       c.SaveAs(IO.Path.Combine(dir, "lib.AVX")) : c.DeleteAllItems() : c.filename = IO.Path.Combine(dir, "lib.AVX")
                       viewed = Items(c).Count
                   End Sub,
                   Function(f) names.Count > 0 AndAlso GiveFile(f, names.Peek()) AndAlso names.Dequeue() <> "")
            Assert.Equal({2, 2, 2}, {opened, started, viewed})
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' File > Send Mail of a drawing saved as m1 goes through the mail program's automation object
    ' (stubs/Outlook): the box titled Email says OK, and the one message shown holds the window's
    ' caption as subject and the drawing's .AVX as attachment; with no recipient it is not sent,
    ' the user addresses and sends it in the mail program's window.
    <Fact>
    Public Sub SendMailOfASavedDrawingShowsItsCaptionAndFile()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ViewFile-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim sFile As String = IO.Path.Combine(dir, "m1.AVX"), sShown As String = IO.Path.Combine(IO.Path.GetTempPath(), "Displayed")
        Dim sOutbox As String = IO.Path.Combine(IO.Path.GetTempPath(), "Outbox")
        Dim shown() As String = If(IO.Directory.Exists(sShown), IO.Directory.GetFiles(sShown), {})
        Dim sent() As String = If(IO.Directory.Exists(sOutbox), IO.Directory.GetFiles(sOutbox), {})
        Dim sTitle As String = Nothing, boxes As New List(Of String)
        Try
            RunApp(Sub(main, child)
                       TypedLine(main)
                       ClickMenu(main, "SAVE_AS")
                       sTitle = child.Text
                       boxes.Clear()
                       ClickMenu(main, "SEND_MAIL")
                   End Sub,
                   Function(f)
                       If GiveFile(f, IO.Path.Combine(dir, "m1")) Then Return True
                       boxes.Add(f.Text) : Return False
                   End Function)
            Assert.Equal({"Email"}, boxes)
            Assert.Empty(If(IO.Directory.Exists(sOutbox), IO.Directory.GetFiles(sOutbox), {}).Except(sent))
            Dim mails() As String = IO.Directory.GetFiles(sShown).Except(shown).ToArray()
            Assert.Single(mails)
            Dim lines() As String = IO.File.ReadAllLines(mails(0))
            Assert.Equal(sFile, sTitle)
            Assert.Contains("Subject: " & sTitle, lines)
            ' The engine names its file in the Windows form, with backslashes.
            Assert.Equal({"Attachment: " & sFile}, lines.Where(Function(l) l.StartsWith("Attachment: ")).Select(Function(l) l.Replace("\", "/")))
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class

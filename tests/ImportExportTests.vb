' Import and export of the formats the File dialogs offer, from the program's start: File > Import
' and File > Export, the file dialog answered with a file made for the purpose.
<Collection("Engine globals")>
Public Class ImportExportTests
    Private Shared ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ImportExportTests")

    ' Answers the open or save dialog with sFile.
    Private Shared Function GiveFile(ByVal sFile As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim ok As Button = If(FindButton(f, "Open"), FindButton(f, "Save"))
                   If ok Is Nothing Then Return False
                   Dim box As ComboBox = FindBox(f)
                   box.Text = sFile
                   ok.PerformClick()
                   Return True
               End Function
    End Function

    Private Shared Function FindBox(ByVal c As Control) As ComboBox
        For Each k As Control In c.Controls
            If TypeOf k Is ComboBox AndAlso CType(k, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then Return k
            Dim b As ComboBox = FindBox(k)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ' File > Import (or Export) of sFile in the active drawing.
    Private Shared Sub Menu(ByVal main As MDIFormMain, ByVal sCommand As String, ByVal sFile As String)
        Answer = GiveFile(sFile)
        ClickMenu(main, sCommand)
        Answer = Nothing
    End Sub

    ' A polyline shapefile (.shp and its .shx index) of one record: (0,0) (10,0) (10,5); with
    ' fNullFirst, a null shape is record 1 and the polyline record 2.
    Private Shared Sub WriteShp(ByVal sBase As String, Optional ByVal fNullFirst As Boolean = False)
        Dim pts(,) As Double = {{0, 0}, {10, 0}, {10, 5}}
        Dim rec As New IO.MemoryStream, w As New IO.BinaryWriter(rec)
        w.Write(3) : w.Write(0.0) : w.Write(0.0) : w.Write(10.0) : w.Write(5.0) : w.Write(1) : w.Write(3) : w.Write(0)
        For i As Integer = 0 To 2 : w.Write(pts(i, 0)) : w.Write(pts(i, 1)) : Next
        Dim content() As Byte = rec.ToArray()
        Dim be As Func(Of Integer, Byte()) = Function(v) BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(v))
        Dim nNull As Integer = If(fNullFirst, 12, 0)
        For Each sExt As String In {".shp", ".shx"}
            Using o As New IO.BinaryWriter(IO.File.Create(sBase & sExt))
                Dim nLen As Integer = If(sExt = ".shp", 100 + nNull + 8 + content.Length, 108 + If(fNullFirst, 8, 0))
                o.Write(be(9994)) : o.Write(New Byte(19) {}) : o.Write(be(nLen \ 2)) : o.Write(1000) : o.Write(3)
                o.Write(0.0) : o.Write(0.0) : o.Write(10.0) : o.Write(5.0) : o.Write(New Byte(31) {})
                If sExt = ".shp" Then
                    If fNullFirst Then o.Write(be(1)) : o.Write(be(2)) : o.Write(0)
                    o.Write(be(1 + nNull \ 12)) : o.Write(be(content.Length \ 2)) : o.Write(content)
                Else
                    If fNullFirst Then o.Write(be(50)) : o.Write(be(2))
                    o.Write(be(50 + nNull \ 2)) : o.Write(be(content.Length \ 2))
                End If
            End Using
        Next
    End Sub

    ' A placeable Windows metafile of a line and a rectangle.
    Private Shared Sub WriteWmf(ByVal sFile As String)
        Dim recs()() As Short = {New Short() {&H214, 0, 0}, New Short() {&H213, 50, 100}, New Short() {&H41B, 10, 20, 80, 90}, New Short() {3}}
        Using o As New IO.BinaryWriter(IO.File.Create(sFile))
            o.Write(&H9AC6CDD7UI) : o.Write(0S) : o.Write(0S) : o.Write(0S) : o.Write(200S) : o.Write(200S) : o.Write(1440S) : o.Write(0) : o.Write(21169S)
            Dim nWords As Integer = 9
            For Each r In recs : nWords += 2 + r.Length : Next
            o.Write(1S) : o.Write(9S) : o.Write(&H300S) : o.Write(nWords) : o.Write(0S) : o.Write(5) : o.Write(0S)
            For Each r In recs
                o.Write(2 + r.Length) : o.Write(r(0))
                For i As Integer = r.Length - 1 To 1 Step -1 : o.Write(r(i)) : Next
            Next
        End Using
    End Sub

    ' A 6 x 4 PCX, run-length coded: one plane with its 256-colour palette at the end, or three
    ' (24-bit), each row one run of a plane's value.
    Friend Shared Sub WritePcx(ByVal sFile As String, ByVal nPlanes As Integer)
        Using o As New IO.BinaryWriter(IO.File.Create(sFile))
            o.Write(New Byte() {10, 5, 1, 8}) : o.Write(0S) : o.Write(0S) : o.Write(5S) : o.Write(3S) : o.Write(72S) : o.Write(72S)
            o.Write(New Byte(48) {}) : o.Write(CByte(nPlanes)) : o.Write(6S) : o.Write(1S) : o.Write(New Byte(57) {})
            For i As Integer = 1 To 4 * nPlanes : o.Write(New Byte() {&HC6, CByte(i * 20)}) : Next
            If nPlanes = 1 Then o.Write(CByte(12)) : o.Write(Enumerable.Range(0, 768).Select(Function(k) CByte(k Mod 256)).ToArray())
        End Using
    End Sub

    ' Writes the input files, the SHP and WMF by their formats' own layouts.
    Private Shared Sub WriteInputs()
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        Dim n As String = vbCrLf
        IO.File.WriteAllText(IO.Path.Combine(Dir, "in.DXF"), Join({"0", "SECTION", "2", "ENTITIES", "0", "LINE", "8", "0", "10", "0", "20", "0", "11", "20", "21", "10",
                                                                 "0", "CIRCLE", "8", "0", "10", "5", "20", "5", "40", "3", "0", "ENDSEC", "0", "EOF", ""}, n))
        IO.File.WriteAllText(IO.Path.Combine(Dir, "in.SVG"), "<?xml version=""1.0""?><svg xmlns=""http://www.w3.org/2000/svg"" width=""100"" height=""100"">" &
                             "<line x1=""0"" y1=""0"" x2=""50"" y2=""20"" stroke=""black""/><rect x=""10"" y=""10"" width=""20"" height=""10"" stroke=""black""/></svg>")
        IO.File.WriteAllText(IO.Path.Combine(Dir, "in.PLT"), "IN;SP1;PU0,0;PD4000,0,4000,2000;PU;")
        IO.File.WriteAllText(IO.Path.Combine(Dir, "in.TXT"), "Hello" & n & "World" & n)
        Using b As New System.Drawing.Bitmap(40, 30)
            b.Save(IO.Path.Combine(Dir, "in.BMP"), System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
        WriteShp(IO.Path.Combine(Dir, "in"))
        WriteWmf(IO.Path.Combine(Dir, "in.WMF"))
        WritePcx(IO.Path.Combine(Dir, "in.PCX"), 1)
        IO.File.WriteAllBytes(IO.Path.Combine(Dir, "in.AVI"), Text.Encoding.ASCII.GetBytes("RIFF" & ChrW(4) & ChrW(0) & ChrW(0) & ChrW(0) & "AVI "))
    End Sub

    ' File > Import of each format in the new drawing adds its items; the XML that File > Export
    ' wrote of them brings them all into another drawing, the AVX that File > Save As wrote comes
    ' in as one block.
    <Fact>
    Public Sub ImportOfEachFormatAddsItsItems()
        WriteInputs()
        Dim added As New Dictionary(Of String, Integer)
        RunApp(Sub(main, child)
                   For Each sFile As String In {"in.DXF", "in.SVG", "in.shp", "in.PLT", "in.TXT", "in.BMP", "in.WMF", "in.AVI"}
                       Dim n0 As Integer = Items(child.cCyrazo1).Count
                       Menu(main, "IMPORT", IO.Path.Combine(Dir, sFile))
                       added(sFile) = Items(child.cCyrazo1).Count - n0
                   Next
                   added("all") = Items(child.cCyrazo1).Count
                   Menu(main, "EXPORT", IO.Path.Combine(Dir, "all.XML"))
                   Menu(main, "SAVE_AS", IO.Path.Combine(Dir, "all.AVX"))
                   ClickMenu(main, "NEW")
                   Menu(main, "IMPORT", IO.Path.Combine(Dir, "all.XML"))
                   added("all.XML") = Items(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1).Count
                   Menu(main, "IMPORT", IO.Path.Combine(Dir, "all.AVX"))
                   added("all.AVX") = Items(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1).Count - added("all.XML")
               End Sub)
        ' A line and a circle, a line and a rectangle, one polyline, the plot's two strokes, one text,
        ' the picture, the metafile, the video (the PCX pictures: LifetimeTests).
        Assert.Equal("in.DXF 2 in.SVG 2 in.shp 1 in.PLT 2 in.TXT 1 in.BMP 1 in.WMF 1 in.AVI 1", String.Join(" ", From k In added.Keys Where k.StartsWith("in.") Select k & " " & added(k)))
        Assert.Equal(added("all"), added("all.XML"))
        Assert.Equal(1, added("all.AVX"))
    End Sub

    ' File > Import of a shapefile whose first record is a null shape adds the polyline after it.
    <Fact>
    Public Sub ImportOfAShapefileWithANullRecordAddsTheOtherRecord()
        WriteInputs()
        WriteShp(IO.Path.Combine(Dir, "null"), True)
        Dim n As Integer = -1
        RunApp(Sub(main, child)
                   Menu(main, "IMPORT", IO.Path.Combine(Dir, "null.shp"))
                   n = Items(child.cCyrazo1).Count
               End Sub)
        Assert.Equal(1, n)
    End Sub

    ' File > Import of a DXF whose MTEXT runs leftward (direction -1,0) adds the text turned 180
    ' degrees.
    <Fact>
    Public Sub ImportOfALeftwardDXFTextTurnsIt180Degrees()
        WriteInputs()
        IO.File.WriteAllText(IO.Path.Combine(Dir, "left.DXF"), Join({"0", "SECTION", "2", "ENTITIES", "0", "MTEXT", "8", "0", "10", "5", "20", "5", "40", "2.5",
                                                                   "1", "Left", "11", "-1", "21", "0", "0", "ENDSEC", "0", "EOF", ""}, vbCrLf))
        Dim a As Single = -1
        RunApp(Sub(main, child)
                   Menu(main, "IMPORT", IO.Path.Combine(Dir, "left.DXF"))
                   Dim x, y, w, h As Single, n As Integer
                   Assert.True(child.cCyrazo1.GetTextGeometry(Items(child.cCyrazo1).Single().Item3, x, y, w, h, a, n))
               End Sub)
        Assert.Equal(180, a, 1)
    End Sub

    ' The keywords typed at the command line that export or import one format open the file dialog
    ' of that format: PLT_OUT writes the plot, DXF_IN adds the DXF's items.
    <Fact>
    Public Sub TypedPltOutAndDxfInGoThroughTheirFileDialogs()
        WriteInputs()
        Dim sPLT As String = IO.Path.Combine(Dir, "typed.PLT")
        IO.File.Delete(sPLT)
        Dim added As Integer = -1
        RunApp(Sub(main, child)
                   child.cCyrazo1.Add_Line(0, 0, 0, 20, 10, 0)
                   Answer = GiveFile(sPLT)
                   TypeLine(main, "PLT_OUT")
                   Dim n0 As Integer = Items(child.cCyrazo1).Count
                   Answer = GiveFile(IO.Path.Combine(Dir, "in.DXF"))
                   TypeLine(main, "DXF_IN")
                   Answer = Nothing
                   added = Items(child.cCyrazo1).Count - n0
               End Sub)
        Assert.True(IO.File.Exists(sPLT))
        Assert.Equal(2, added)
    End Sub

    ' File > Import of a video, a PCX picture or a text, each in a new drawing, reports the item it
    ' added: the view is zoomed in to it.
    <Fact>
    Public Sub ImportOfAVideoPictureOrTextZoomsToIt()
        WriteInputs()
        Dim seen As New List(Of String)
        RunApp(Sub(main, child)
                   For Each sFile As String In {"in.AVI", "in.PCX", "in.TXT"}
                       ClickMenu(main, "NEW")
                       Dim c As Cyrazo.cCyrazo = CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1
                       Dim v(3), w(3) As Single
                       c.GetBoundsZoom(v(0), v(1), v(2), v(3))
                       Menu(main, "IMPORT", IO.Path.Combine(Dir, sFile))
                       c.GetBoundsZoom(w(0), w(1), w(2), w(3))
                       seen.Add(sFile & " " & Items(c).Count & " " & (w(2) - w(0) < (v(2) - v(0)) / 2))
                   Next
               End Sub)
        Assert.Equal({"in.AVI 1 True", "in.PCX 1 True", "in.TXT 1 True"}, seen.ToArray())
    End Sub

    ' File > Export of a line to each format the dialog offers: XML, the plot and the PIC hold its
    ' coordinates, the metafile, the pictures (at the export size), the PDF and the RTF are
    ' written; DXF and SVG are refused in demo mode. The plot, imported into a new drawing, is a
    ' line of the same size.
    <Fact>
    Public Sub ExportOfALineWritesEachFormat()
        WriteInputs()
        Dim notes As New List(Of String)
        RunApp(Sub(main, child)
                   TypedLine(main)
                   For Each sExt As String In {"XML", "PLT", "PIC", "WMF", "BMP", "JPG", "PNG", "GIF", "TIF", "PDF", "RTF", "DXF", "SVG"}
                       Closed.Clear()
                       Menu(main, "EXPORT", IO.Path.Combine(Dir, "out." & sExt))
                       If Closed.Count > 0 Then notes.Add(sExt & " " & Closed(0))
                   Next
                   notes.Add("items " & Items(child.cCyrazo1).Count)
                   ClickMenu(main, "NEW")
                   Menu(main, "IMPORT", IO.Path.Combine(Dir, "out.PLT"))
                   Dim p() As Single = Items(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1).Single().Item2
                   notes.Add("plot " & (p(4) - p(1)) & "x" & (p(5) - p(2)))
               End Sub)
        Dim xml As New Xml.XmlDocument()
        xml.Load(IO.Path.Combine(Dir, "out.XML"))
        Assert.Contains("20", xml.InnerXml)
        ' The plot draws the line from its start to its end in the plotter's units (0.025 mm, a
        ' millimetre a drawing unit), on a page of the drawing's size, and the drawing keeps it.
        Assert.Contains("IP 0, 0, 800, 400;SP1;PA0,0;PD;PA800,400;", IO.File.ReadAllText(IO.Path.Combine(Dir, "out.PLT")).Replace(vbCrLf, ""))
        ' The PIC after its header: the line as one segment (a start at the margin, an end twice as
        ' far right as up), then the end byte.
        Assert.Equal("A0-00-4C-00-4C-A2-0C-33-06-40-60", BitConverter.ToString(IO.File.ReadAllBytes(IO.Path.Combine(Dir, "out.PIC")), 18))
        Assert.Equal(&H9AC6CDD7UI, BitConverter.ToUInt32(IO.File.ReadAllBytes(IO.Path.Combine(Dir, "out.WMF")), 0))
        For Each sExt As String In {"BMP", "JPG", "PNG", "GIF", "TIF"}
            Using img As System.Drawing.Image = System.Drawing.Image.FromFile(IO.Path.Combine(Dir, "out." & sExt))
                Assert.Equal(sExt & " 641x321", sExt & " " & img.Width & "x" & img.Height)
            End Using
        Next
        Assert.Equal("BM", IO.File.ReadAllText(IO.Path.Combine(Dir, "out.BMP")).Substring(0, 2))
        Assert.StartsWith("%PDF", IO.File.ReadAllText(IO.Path.Combine(Dir, "out.PDF")))
        Assert.Contains("{\pict\wmetafile8", IO.File.ReadAllText(IO.Path.Combine(Dir, "out.RTF")))
        Assert.False(IO.File.Exists(IO.Path.Combine(Dir, "out.DXF")))
        Assert.False(IO.File.Exists(IO.Path.Combine(Dir, "out.SVG")))
        Assert.Equal({"DXF", "SVG", "items", "plot"}, notes.Select(Function(sNote) sNote.Split(" "c)(0)).ToArray())
        Assert.Equal({"items 1", "plot 20x10"}, notes.Skip(2).ToArray())
    End Sub

    ' File > Print Preview of a long line: page setup to landscape changes the page, the scale box
    ' changes the page count, Next and Prev move between the pages, PDF... writes the PDF, Print is
    ' refused in demo mode.
    <Fact>
    Public Sub PrintPreviewSetupScaleMovesAndWritesPDF()
        WriteInputs()
        Dim sPDF As String = IO.Path.Combine(Dir, "preview.PDF")
        Dim seen As New List(Of String)
        Dim started As Boolean, done As Boolean
        Dim answer As Func(Of Form, Boolean) =
            Function(f)
                If TypeOf f Is frmPrintPreview Then
                    If started Then Return Not done
                    started = True
                    f.BeginInvoke(New MethodInvoker(
                        Sub()
                            Dim pv As frmPrintPreview = f
                            Dim note As Action(Of String) = Sub(s) seen.Add(s & " " & pv.Preview1.CurrentPage & "/" & pv.Preview1.MaxPage & If(pv.Preview1.Orientation = lanmeDor.Preview.OrientationConstants.vbLandscape, " landscape", ""))
                            note("open")
                            pv.cmdPrintSetup.PerformClick() : Pump(1000)
                            note("setup")
                            pv.TXT_unitMM.Text = "2" : pv.ValidateChildren() : Pump(1000)
                            note("scale")
                            pv.cmdPrintNext.PerformClick() : note("next")
                            pv.cmdPrintPrev.PerformClick() : note("prev")
                            pv.cmdPDF.PerformClick() : Pump(500)
                            Closed.Clear()
                            pv.cmdPrintPrint.PerformClick() : Pump(500)
                            seen.Add("print " & String.Join(",", Closed))
                            done = True
                            pv.Close()
                        End Sub))
                    Return True
                End If
                Dim landscape As RadioButton = AllControls(f).OfType(Of RadioButton).FirstOrDefault(Function(r) Replace(r.Text, "&", "") = "Landscape")
                If landscape IsNot Nothing Then
                    landscape.Checked = True
                    FindButton(f, "OK").PerformClick()
                    Return True
                End If
                Return GiveFile(sPDF)(f)
            End Function
        RunApp(Sub(main, child)
                   TypedLine(main, "200,100")
                   ClickMenu(main, "PRINT_PREVIEW")
               End Sub, answer)
        ' At 2 mm a unit the 400 x 200 mm line takes four landscape pages inside the printer's 1 inch
        ' margins.
        Assert.Equal({"open 1/1", "setup 1/1 landscape", "scale 1/4 landscape", "next 2/4 landscape", "prev 1/4 landscape", "print MessageBoxForm"}, seen.ToArray())
        Assert.StartsWith("%PDF", IO.File.ReadAllText(sPDF))
    End Sub

    Private Shared Function AllControls(ByVal c As Control) As List(Of Control)
        Dim r As New List(Of Control)
        For Each k As Control In c.Controls
            r.Add(k) : r.AddRange(AllControls(k))
        Next
        Return r
    End Function
End Class

' The control's own Add calls and CreateBlock, as a program that hosts cCyrazo makes them: a form
' with the control, StartCyrazo, the calls, SaveAs.
<Collection("Engine globals")>
Public Class ControlImportTests
    Private Shared ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ControlImportTests") & "/"

    ' A started control on a shown form, with its data and library folder in Dir.
    Private Shared Function NewCyrazo(ByVal f As Form) As Cyrazo.cCyrazo
        Dim c As New Cyrazo.cCyrazo() With {.Size = New System.Drawing.Size(400, 300)}
        f.Controls.Add(c)
        f.Show()
        Assert.True(c.StartCyrazo())
        c.DirsSet("", Dir, Dir, "")
        Return c
    End Function

    ' Add_PLT of a plot that ends right after its last command returns True and the handles of
    ' its two strokes, and of a PD of ten thousand pairs, one stroke each; Add_SVG scales x and y
    ' alike, also in a file whose DOCTYPE declares entities; a saved drawing comes back by Add_AVX
    ' as one block, but not under a name longer than a block name's 8 characters: that call adds
    ' nothing and returns 0.
    <Fact>
    Public Sub AddPLTSVGAndAVXReturnWhatTheyAdded()
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(Dir & "a.PLT", "PU0,0;PD4000,0,4000,2000;PU;")
        IO.File.WriteAllText(Dir & "long.PLT", "PU0,0;PD" & String.Concat(Enumerable.Range(1, 9999).Select(Function(k) k Mod 2 * 10 & "," & k Mod 3 * 10 & ",")) & "0,0;")
        IO.File.WriteAllText(Dir & "a.SVG", "<svg width=""100"" height=""100""><line x1=""0"" y1=""0"" x2=""50"" y2=""20""/></svg>")
        IO.File.WriteAllText(Dir & "d.SVG", "<?xml version=""1.0""?>" & vbLf & "<!DOCTYPE svg PUBLIC ""-//W3C//DTD SVG 1.1//EN"" ""http://www.w3.org/Graphics/SVG/1.1/DTD/svg11.dtd"" [" & vbLf &
                             "<!ENTITY ns_svg ""http://www.w3.org/2000/svg"">" & vbLf & "]>" & vbLf &
                             "<svg xmlns=""&ns_svg;"" width=""100"" height=""100""><line x1=""0"" y1=""0"" x2=""50"" y2=""20""/></svg>")
        Dim vHandles As Object = Nothing, svgHandles() As Integer = Nothing
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.True(c.Add_PLT(Dir & "a.PLT", 0, 0, 0, 1, 0, Nothing, -1, vHandles))
            Assert.Equal(Items(c).Select(Function(x) x.Item3).ToArray(), CType(vHandles, Integer()).Skip(1).ToArray())
            Assert.True(c.Add_SVG(Dir & "a.SVG", 100, 200, 0, Nothing, svgHandles))
            Dim p() As Single = Items(c).Last().Item2
            Assert.Equal({100.0F, 200.0F, 101.4F, 199.44F}, {p(1), p(2), p(4), p(5)})
            Assert.True(c.Add_SVG(Dir & "d.SVG", 100, 200, 0, Nothing, svgHandles))
            p = Items(c).Last().Item2
            Assert.Equal({100.0F, 200.0F, 101.4F, 199.44F}, {p(1), p(2), p(4), p(5)})
            Assert.True(c.SaveAs(Dir & "PART.AVX") AndAlso c.SaveAs(Dir & "PARTLONGNAME.AVX"))
        End Using
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.NotEqual(0, c.Add_AVX(Dir & "PART.AVX", 0, 0, 0))
            Assert.Equal(0, c.Add_AVX(Dir & "PARTLONGNAME.AVX", 0, 0, 0))
            Assert.Equal({Cyrazo.CyrazoItemType.Block_i}, Items(c).Select(Function(x) x.Item1).ToArray())
        End Using
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.True(c.Add_PLT(Dir & "long.PLT", 0, 0, 0, 1, 0, Nothing, -1, vHandles))
            Assert.Equal(10000, Items(c).Count)
        End Using
    End Sub

    ' Add_SVG at z 5 places a polyline and a polygon at z 5, as it does a line.
    <Fact>
    Public Sub AddSVGPlacesPolylinesAndPolygonsAtTheGivenZ()
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(Dir & "z.SVG", "<svg width=""100"" height=""100""><line x1=""0"" y1=""0"" x2=""50"" y2=""20""/>" &
                             "<polyline points=""0,0 10,0 10,10""/><polygon points=""0,0 10,0 10,10"" fill=""red""/></svg>")
        Dim svgHandles() As Integer = Nothing
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.True(c.Add_SVG(Dir & "z.SVG", 0, 0, 5, Nothing, svgHandles))
            Dim it = Items(c)
            Assert.Equal(3, it.Count)
            For Each x In it
                Dim p() As Single = x.Item2
                For k = 3 To UBound(p) Step 3
                    Assert.Equal(5.0F, p(k))
                Next
            Next
        End Using
    End Sub

    ' Add_RTF places the text of a file whose lines end in line feeds only, and of one whose
    ' picture group is cut off at the end; a file without \pard places nothing. Each leaves the
    ' text scale as it was.
    <Fact>
    Public Sub AddRTFOfLineFeedOrCutFilePlacesTextAndKeepsTheTextScale()
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(Dir & "lf.RTF", "{\rtf1\ansi{\fonttbl{\f0\fswiss Arial;}}" & vbLf & "\pard Hello\par" & vbLf & "}")
        IO.File.WriteAllText(Dir & "cut.RTF", "{\rtf1\ansi{\fonttbl{\f0\fswiss Arial;}}\pard Hello\par{\pict\wmetafile8 0102")
        IO.File.WriteAllText(Dir & "nopard.RTF", "{\rtf1\ansi Hello\par}")
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            c.SetCyrazoProperty(Cyrazo.CyrazoProp.TextScale_p, 2.0F)
            For Each sFile In {"lf", "cut", "nopard"}
                Assert.Equal(sFile <> "nopard", c.Add_RTF(Dir & sFile & ".RTF", 0, 0, 0))
                Assert.Equal(2.0F, CSng(c.GetCyrazoProperty(Cyrazo.CyrazoProp.TextScale_p)))
            Next
            Assert.Equal({Cyrazo.CyrazoItemType.Text_i, Cyrazo.CyrazoItemType.Text_i}, Items(c).Select(Function(x) x.Item1).ToArray())
        End Using
    End Sub

    ' Add_BlockLines of a single segment adds the line from its first end to its second.
    <Fact>
    Public Sub AddBlockLinesOfOneSegmentAddsThatLine()
        Dim p() As Single = Nothing
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.NotEqual(0, c.Add_BlockLines({0, 10}, {0, 20}, {0, 0}, {0, 110}, {0, 70}, {0, 0}))
            p = Items(c).Single().Item2
        End Using
        Assert.Equal({10.0F, 20.0F, 110.0F, 70.0F}, {p(1), p(2), p(4), p(5)})
    End Sub

    ' CreateBlock of two lines writes NAME.BLK in the library folder and returns the handle of the
    ' block left in their place, which has their bounds.
    <Fact>
    Public Sub CreateBlockReturnsTheBlockWithTheLinesBounds()
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        Dim b(5) As Single
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Dim h As Integer = c.CreateBlock({0, c.Add_Line(0, 0, 0, 100, 50, 0), c.Add_Line(0, 50, 0, 100, 0, 0)}, "BLK1", 400, 0)
            Dim it = Items(c)
            Assert.Equal({Cyrazo.CyrazoItemType.Block_i}, it.Select(Function(x) x.Item1).ToArray())
            Assert.Equal(it(0).Item3, h)
            c.GetBorder({0, h}, b(0), b(1), b(2), b(3), b(4), b(5))
        End Using
        Assert.True(IO.File.Exists(Dir & "BLK1.BLK"))
        Assert.Equal({0.0F, 0.0F, 100.0F, 50.0F}, {b(0), b(1), b(3), b(4)})
    End Sub

    ' PrintToSVG of an ellipse writes the file and leaves the automatic object snap as it was.
    <Fact>
    Public Sub PrintToSVGOfAnEllipseKeepsTheAutomaticObjectSnap()
        IO.Directory.CreateDirectory(Dir)
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.True(c.SetCyrazoProperty(Cyrazo.CyrazoProp.AutoOSnap_p, 1))
            Assert.NotEqual(0, c.Add_Ellipse(5, 8, 0, 8, 4))
            Assert.True(c.PrintToSVG(Dir & "ellipse.SVG", 10, 5))
            Assert.Equal(1, CInt(c.GetCyrazoProperty(Cyrazo.CyrazoProp.AutoOSnap_p)))
        End Using
    End Sub

    ' PrintToSVG of a shape text with shape z-ordering on writes it lifted from its own y (20).
    <Fact>
    Public Sub PrintToSVGOfAShapeTextLiftsItWithShapeZorderOn()
        IO.Directory.CreateDirectory(Dir)
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = NewCyrazo(f)
            Assert.True(c.SetCyrazoProperty(Cyrazo.CyrazoProp.ShapeZorderOn_p, True))
            Assert.NotEqual(0, c.Add_ShapeText("Hi", 10, 20, 0, Nothing, 5, 1, 0, 0, 0, 0, 0, False, False, False, False, 0))
            Assert.True(c.PrintToSVG(Dir & "text.SVG", 10, 5))
            Dim y As String = Text.RegularExpressions.Regex.Match(IO.File.ReadAllText(Dir & "text.SVG"), "<text[^>]* y=""([^""]*)""[^>]*>Hi<").Groups(1).Value
            Assert.NotEqual("", y)
            Assert.True(Val(y) < -20, y)
        End Using
    End Sub
End Class

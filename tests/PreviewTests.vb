<Collection("Engine globals")>
Public Class PreviewTests
    ' A 1000 x 1000 drawing (two crossing lines) on a shown form, next to a Preview.
    Private Shared Function NewPreview(ByVal f As Form, ByRef c As Cyrazo.cCyrazo) As lanmeDor.Preview
        c = New Cyrazo.cCyrazo()
        c.Size = New System.Drawing.Size(400, 300)
        Dim p As New lanmeDor.Preview()
        p.Size = New System.Drawing.Size(400, 333)
        f.Controls.Add(c)
        f.Controls.Add(p)
        f.Show()
        Assert.True(c.StartCyrazo())
        c.Add_Line(0, 0, 0, 1000, 1000, 0)
        c.Add_Line(0, 1000, 0, 1000, 0, 0)
        ' At 1 mm per drawing unit the drawing spans several sheets.
        p.UnitMM = 1
        p.Setup(c)
        Return p
    End Function

    <Fact>
    Public Sub SetupBuildsPagesAndCountPagesCountsThem()
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = Nothing
            Dim p As lanmeDor.Preview = NewPreview(f, c)
            Assert.True(p.MaxPage > 1)
            Assert.Equal(CInt(p.MaxPage), p.CountPages(p.UnitMM))
            ' Each page has its picture, and PreviewPage walks them.
            p.PreviewPage = p.MaxPage
            Assert.Equal(p.MaxPage, p.CurrentPage)
            p.Terminate()
        End Using
    End Sub

    ' A left click on the page shows it at 100%: as large on screen as the paper, A4 being 8.27
    ' x 11.69 inches.
    <Fact>
    Public Sub LeftClickShowsThePageAtPaperSize()
        Using f As New Form()
            Dim p As New lanmeDor.Preview()
            p.Size = New System.Drawing.Size(400, 333)
            f.Controls.Add(p)
            f.Show()
            p.PaperSize = lanmeDor.Preview.PaperSizeConstants.vbPRPSA4
            Dim pic As Control = p.Controls.Find("picPage", True)(0)
            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pic, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)})
            Dim oPaper As System.Drawing.Printing.PaperSize = New System.Drawing.Printing.PrinterSettings().DefaultPageSettings.PaperSize
            Dim dpi As Single
            Using g As System.Drawing.Graphics = f.CreateGraphics()
                dpi = g.DpiX
            End Using
            Assert.InRange(pic.Width, oPaper.Width / 100 * dpi - 2, oPaper.Width / 100 * dpi + 2)
            Assert.InRange(pic.Height, oPaper.Height / 100 * dpi - 2, oPaper.Height / 100 * dpi + 2)
            p.Terminate()
        End Using
    End Sub

    <Fact>
    Public Sub PrintToPDFWritesHeaderPagesAndPageSize()
        Using f As New Form()
            Dim c As Cyrazo.cCyrazo = Nothing
            Dim p As lanmeDor.Preview = NewPreview(f, c)
            Dim sPDF As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "prevrul-" & Guid.NewGuid().ToString("N") & ".pdf")
            Try
                Assert.True(p.PrintToPDF(sPDF))
                Dim s As String = System.Text.Encoding.GetEncoding(28591).GetString(System.IO.File.ReadAllBytes(sPDF))
                Assert.StartsWith("%PDF-1.2" & vbCrLf, s)

                ' One page object per preview page, and the page tree counts them.
                Dim nPages As Integer = (s.Length - s.Replace("/Type /Page" & vbCrLf, "").Length) \ ("/Type /Page" & vbCrLf).Length
                Assert.Equal(CInt(p.MaxPage), nPages)
                Assert.Contains("/Count " & p.MaxPage & vbCrLf, s)

                ' The page is the paper, from hundredths of an inch to points: A4 gives 595 x 842.
                Dim oPaper As System.Drawing.Printing.PaperSize = New System.Drawing.Printing.PrinterSettings().DefaultPageSettings.PaperSize
                Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, "/MediaBox \[ 0 0 (\d+) (\d+) \]")
                Assert.True(m.Success)
                Assert.InRange(CDbl(m.Groups(1).Value), 0.72 * oPaper.Width - 1, 0.72 * oPaper.Width + 1)
                Assert.InRange(CDbl(m.Groups(2).Value), 0.72 * oPaper.Height - 1, 0.72 * oPaper.Height + 1)

                ' The cross-reference offsets are byte offsets: startxref points at "xref".
                Dim lXref As Integer = CInt(System.Text.RegularExpressions.Regex.Match(s, "startxref\r\n(\d+)").Groups(1).Value)
                Assert.Equal("xref", s.Substring(lXref, 4))
            Finally
                System.IO.File.Delete(sPDF)
                p.Terminate()
            End Try
        End Using
    End Sub

    ' A file that cPDF writes, filled by the case, read back.
    Private Shared Function PdfOf(ByVal fill As Action(Of Object)) As String
        Dim o As Object = Activator.CreateInstance(GetType(lanmeDor.Preview).Assembly.GetType("lanmeDor.cPDF"), True)
        Dim sPDF As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "cpdf-" & Guid.NewGuid().ToString("N") & ".pdf")
        Try
            Assert.True(o.OpenPDF(sPDF, CShort(2)))
            fill(o)
            Assert.True(o.ClosePDF())
            Return System.Text.Encoding.GetEncoding(28591).GetString(System.IO.File.ReadAllBytes(sPDF))
        Finally
            System.IO.File.Delete(sPDF)
        End Try
    End Function

    ' Each page's content starts from black and width 1, so a red, 3 wide line and red text on
    ' both pages set colour and width on each.
    <Fact>
    Public Sub PdfSetsColourAndWidthOnEachPage()
        Dim s As String = PdfOf(Sub(o)
                                    o.LinePDF(0, 0, 100, 100, 3, &HFF) : o.TextPDF("a", 10, 10, 0, 0, &HFF)
                                    o.NextPagePDF()
                                    o.LinePDF(0, 0, 100, 100, 3, &HFF) : o.TextPDF("a", 10, 10, 0, 0, &HFF)
                                End Sub)
        For Each sOp As String In {"3 w", "1 0 0 RG", "1 0 0 rg"}
            Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(s, sOp & vbCrLf).Count)
        Next
    End Sub

    ' At 90 degrees the text matrix is cos 0, sin 1.
    <Fact>
    Public Sub PdfTextTurnsByItsAngle()
        Assert.Contains("0 1 -1 0 100 200 Tm" & vbCrLf, PdfOf(Sub(o) o.TextPDF("a", 100, 200, 0, 90)))
    End Sub

    ' A string literal's backslash and parentheses are escaped, as PDF requires.
    <Fact>
    Public Sub PdfTextEscapesItsString()
        Assert.Contains("(a\\b \(c) Tj" & vbCrLf, PdfOf(Sub(o) o.TextPDF("a\b (c", 10, 10)))
    End Sub
End Class

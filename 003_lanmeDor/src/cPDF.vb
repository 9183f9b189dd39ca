' Builds a PDF file line by line, appending to disk as it goes. Opening the document does several
' things. It sets the page size and font, deletes any old file, and writes the header and the
' info, font, encoding and resource objects. When picture sizes are given it also writes optional
' JPEG image objects, then opens the first page's content stream. Drawing calls add operators to
' the open stream, and a page break closes it and opens another. Closing writes the reserved
' catalog and page-tree objects, the cross-reference table and the trailer. Every line passes
' through WritePDF, whose running Position supplies the byte offset stored in location for each
' object.
Imports Microsoft.VisualBasic.Compatibility

Friend Class cPDF
    ''' <summary>
    ''' Last stroke width and colours written to the open content stream, compared by the setters so
    ''' that repeated values emit nothing; StartPage resets them for each new stream.
    ''' </summary>
    Dim lCurrentWidth As Integer
    Dim lCurrentStrokeColor As Integer
    Dim lCurrentFillColor As Integer

    Dim Position, pageNo, lineNo, pageHeight, pageWidth As Integer
    ''' <summary>
    ''' location maps an object number to its byte offset for the xref table; pageObj maps a page
    ''' number to its page object number, so both cap objects and pages at 5000.
    ''' </summary>
    Dim location(5000), pageObj(5000) As Integer
    Dim lines, obj, Tpages As Integer
    Dim encoding, resources As Integer
    Dim oPages As Object
    Dim author, creator, keywords, subject, Title As String
    Dim BaseFont As String
    Dim pointSize, vertSpace As Decimal
    Dim rotate As Short
    ''' <summary>
    ''' Object numbers of the Info dictionary and the catalog, both referenced from the trailer.
    ''' </summary>
    Dim info, root As Integer
    Dim npagex As Double
    Dim npagey As Integer
    Dim filetxt As String
    Dim filepdf As String
    Dim linelen As Integer
    Dim cache As String
    Dim cmdline As String
    ''' <summary>
    ''' Offset just after the open content stream's "stream" line; zero means no stream is open,
    ''' which EndPage checks.
    ''' </summary>
    Dim beginstream As Integer
    Dim bOpen As Boolean
    Private m_MaxPages As Short
    Private m_picWidth As Integer
    Private m_picHeight As Integer
    ''' <summary>
    ''' Object number of the resource dictionary; image i is written right after it, so it gets
    ''' object PicObj + i.
    ''' </summary>
    Private PicObj As Integer

    ''' <summary>
    ''' Page sizes are in inches and become points (times 72). Returns False for an empty path or
    ''' when WriteHead fails. bOpen is set first because WritePDF ignores every call while it is
    ''' False.
    ''' </summary>
    Public Function OpenPDF(ByRef sPDFFile As String, ByRef MaxPages As Short, Optional ByRef TextAuthor As String = Nothing, Optional ByRef TextCreator As String = Nothing, Optional ByRef TextKeywords As String = Nothing, Optional ByRef TextSubject As String = Nothing, Optional ByRef TextTitle As String = Nothing, Optional ByRef FontName As String = "Arial", Optional ByRef FontSize As Integer = 10, Optional ByRef Rotation As Short = 0, Optional ByRef pWidth As Single = 8.5, Optional ByRef pHeight As Single = 11, Optional ByRef picWidth As Integer = 0, Optional ByRef picHeight As Integer = 0) As Boolean
        If sPDFFile = vbNullString Then Exit Function
        bOpen = True
        Initialize(FontName, FontSize, Rotation, pWidth, pHeight)
        author = TextAuthor
        creator = TextCreator
        keywords = TextKeywords
        subject = TextSubject
        Title = TextTitle
        filepdf = sPDFFile
        m_MaxPages = MaxPages
        m_picWidth = picWidth
        m_picHeight = picHeight
        ' Any old file is removed because WritePDF only appends.
        LibFileIO.Deletefile(filepdf)
        WriteStart()
        If WriteHead() = False Then GoTo ErrorOut
        beginstream = StartPage()
        OpenPDF = True
        Exit Function
ErrorOut:
    End Function

    Public Function ClosePDF() As Boolean
        If Not bOpen Then Exit Function
        EndPage(beginstream)
        EndPDF()
        ClosePDF = True
        bOpen = False
    End Function

    ''' <summary>
    ''' LongToBytes splits the packed colour into bytes, and each is scaled to PDF's 0..1 range, so
    ''' 255 gives 1 and 0 gives 0; RG sets the stroke colour.
    ''' </summary>
    Private Function SetStrokeColor(ByRef lRGBColor As Integer) As Boolean
        If Not bOpen Then Exit Function
        ' The colour last written on the page is cached, so the operator is skipped when the colour
        ' has not changed.
        If lCurrentStrokeColor = lRGBColor Then Exit Function
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        Dim Temp As Byte
        LibMath.LongToBytes(lRGBColor, R, G, B, Temp)
        Dim sOut As String
        sOut = Trim(Str(R / 255)) & " " & Trim(Str(G / 255)) & " " & Trim(Str(B / 255)) & " RG"
        WritePDF(sOut)
        lCurrentStrokeColor = lRGBColor
        SetStrokeColor = True
    End Function

    ''' <summary>
    ''' Same conversion as SetStrokeColor, but lowercase rg sets the fill colour, which TextPDF uses
    ''' for glyphs.
    ''' </summary>
    Private Function SetFillColor(ByRef lRGBColor As Integer) As Boolean
        If Not bOpen Then Exit Function
        If lCurrentFillColor = lRGBColor Then Exit Function
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        Dim Temp As Byte
        LibMath.LongToBytes(lRGBColor, R, G, B, Temp)
        Dim sOut As String
        sOut = Trim(Str(R / 255)) & " " & Trim(Str(G / 255)) & " " & Trim(Str(B / 255)) & " rg"
        WritePDF(sOut)
        lCurrentFillColor = lRGBColor
        SetFillColor = True
    End Function

    Private Function SetStrokeWidth(ByRef lWidth As Integer) As Boolean
        If Not bOpen Then Exit Function
        If lCurrentWidth = lWidth Then Exit Function
        Dim sOut As String
        sOut = VB6.Format(lWidth) & " w"
        WritePDF(sOut)
        lCurrentWidth = lWidth
    End Function

    ''' <summary>
    ''' Coordinates are in points from the page's lower-left corner. m moves, l adds the segment and
    ''' S strokes it. The default width 1 and colour 0 match the reset state, so a default line
    ''' emits no w or RG.
    ''' </summary>
    Public Function LinePDF(ByRef X1 As Integer, ByRef Y1 As Integer, ByRef X2 As Integer, ByRef Y2 As Integer, Optional ByRef lWidth As Integer = 1, Optional ByRef lRGBColor As Integer = 0) As Boolean
        If Not bOpen Then Exit Function
        SetStrokeWidth(lWidth)
        SetStrokeColor(lRGBColor)

        WritePDF(Trim(Str(X1)) & " " & Trim(Str(Y1)) & " m")
        WritePDF(Trim(Str(X2)) & " " & Trim(Str(Y2)) & " l")
        WritePDF("S")
        LinePDF = True
    End Function

    ''' <summary>
    ''' A text height of 0 falls back to the font size given to OpenPDF. The text uses font /F1 from
    ''' the shared resource dictionary.
    ''' </summary>
    Public Function TextPDF(ByRef sText As String, ByRef x As Integer, ByRef y As Integer, Optional ByRef lTextHeight As Integer = 0, Optional ByRef Angle As Single = 0, Optional ByRef lRGBColor As Integer = 0) As Boolean
        Dim nAxis As Short
        If Not bOpen Then Exit Function
        If lTextHeight = 0 Then lTextHeight = pointSize
        SetFillColor(lRGBColor)

        WritePDF("BT")
        WritePDF("/F1 " & Trim(Str(lTextHeight)) & " Tf")

        If Angle = 0 Or Angle = 360 Then
            WritePDF(Trim(Str(x)) & " " & Trim(Str(y)) & " Td")
        Else
            ' For other angles a matrix is set to identity and rotated by Angle. Its entries
            ' (1,1), (1,2), (2,1) and (2,2), followed by x and y, become the Tm text matrix.
            Dim oMat As New Cyrazo.avMath.cCyrazoMath
            Dim fMat(3, 3) As Single
            oMat.MATidn(fMat)
            oMat.Rot2dMat(Angle, 0, 0, nAxis, fMat)
            oMat = Nothing

            ' Rounded to 4 places, so that 90 degrees gives 0, not 1.615377E-15, a form that PDF
            ' numbers lack.
            WritePDF(Trim(Str(Math.Round(fMat(1, 1), 4))) & " " & Trim(Str(Math.Round(fMat(1, 2), 4))) & " " & Trim(Str(Math.Round(fMat(2, 1), 4))) & " " & Trim(Str(Math.Round(fMat(2, 2), 4))) & " " & Trim(Str(x)) & " " & Trim(Str(y)) & " Tm")
        End If

        ' Backslashes and parentheses are escaped, as a PDF string literal requires.
        WritePDF("(" & Replace(Replace(Replace(sText, "\", "\\"), "(", "\("), ")", "\)") & ") Tj")
        WritePDF("ET")
        TextPDF = True
    End Function

    ''' <summary>
    ''' Closes the current stream, writing its length object, then writes a new page object and
    ''' opens its stream.
    ''' </summary>
    Public Function NextPagePDF() As Boolean
        If Not bOpen Then Exit Function
        EndPage(beginstream)
        beginstream = StartPage()
        NextPagePDF = True
    End Function

    ''' <summary>
    ''' Draws each embedded image /Img1 to /ImgN full-page. Images exist only when OpenPDF got
    ''' nonzero picture sizes. An image fills the unit square, so cm scales it to pageWidth by
    ''' pageHeight. q and Q keep that scaling from reaching the next drawing. No page break follows
    ''' the last image, since ClosePDF closes that page.
    ''' </summary>
    Public Sub WritePreview()
        Dim k As Short

        If Not bOpen Then Exit Sub

        For k = 1 To m_MaxPages
            WritePDF("q")
            'draw the image.
            WritePDF(VB6.Format(pageWidth) & " 0 0 " & VB6.Format(pageHeight) & " 0 0 cm")
            WritePDF("/Img" & VB6.Format(k) & " Do")
            WritePDF("Q")
            If Not k = m_MaxPages Then
                NextPagePDF()
            End If
        Next
    End Sub

    ''' <summary>
    ''' For an 8.5 by 11 inch page at size 10: pageHeight 792, pageWidth 612, vertSpace 12, lines
    ''' (792-72)/12 = 60. For Arial, linelen is 2*612/10 = 122.4, stored as 122.
    ''' </summary>
    Private Sub Initialize(ByRef FontName As String, ByRef FontSize As Integer, ByRef Rotation As Short, ByRef pWidth As Single, ByRef pHeight As Single)
        If FontSize <= 0 Then FontSize = 10

        pageHeight = 72 * pHeight
        pageWidth = 72 * pWidth

        BaseFont = FontName
        pointSize = FontSize
        vertSpace = FontSize * 1.2
        rotate = Rotation
        lines = (pageHeight - 72) / vertSpace
        Select Case LCase(FontName)
            Case "courier"
                linelen = 1.5 * pageWidth / pointSize
            Case "arial"
                linelen = 2 * pageWidth / pointSize
            Case Else
                linelen = 2.2 * pageWidth / pointSize
        End Select
        ' Object numbering restarts so the first object written is 1, and Position starts at 0 for
        ' the new file.
        obj = 0
        npagex = pageWidth / 2
        npagey = 25
        pageNo = 0
        Position = 0
        cache = vbNullString
    End Sub

    ''' <summary>
    ''' Returns True only when the call flushed the cache to disk. Only EndPDF passes flush, so up
    ''' to 32000 characters stay in memory until the document is closed.
    ''' </summary>
    Private Function WritePDF(ByRef stre As String, Optional ByRef flush As Boolean = False) As Boolean
        Dim lR As Short
        On Error Resume Next
        ' buffer up lots of data and write it all in one go much faster
        If Not bOpen Then Exit Function
        ' Position counts characters, and the cross-reference table stores it as a byte offset, so
        ' each character is written as exactly one byte (Latin-1).
        Position = Position + Len(stre) + Len(vbCrLf)
        cache = cache & stre & vbCrLf
        If Len(cache) > 32000 Or flush Then
            System.IO.File.AppendAllText(filepdf, cache, System.Text.Encoding.GetEncoding(28591))
            cache = vbNullString
            WritePDF = True
        End If
    End Function

    Private Function WriteStart() As Boolean
        If Not bOpen Then Exit Function
        WritePDF("%PDF-1.2")
        WritePDF("%βγΟΣ")
        WriteStart = True
    End Function

    ''' <summary>
    ''' Object layout: 1 Info, 2 catalog and 3 page tree (both reserved, written in EndPDF), 4 font,
    ''' 5 encoding, 6 resources, then images 7 onward. Returns False on an error or a missing image
    ''' file.
    ''' </summary>
    Private Function WriteHead() As Boolean
        Dim i As Short
        Dim s_PicFilename As String
        Dim hFile As Short
        Dim sBuffer As String
        Dim s_now As String
        On Error GoTo ErrorOut
        If Not bOpen Then Exit Function
        obj = obj + 1
        location(obj) = Position
        ' PDF date form D:YYYYMMDDHHmmSS; in VB6 formats NN means minutes.
        s_now = "D:" & VB6.Format(Now, "YYYYMMDDHHNNSS")
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        WritePDF("/Author (" & author & ")")
        WritePDF("/CreationDate (" & s_now & ")")
        WritePDF("/Creator (" & creator & ")")
        WritePDF("/Producer (" & My.Application.Info.AssemblyName & ".ocx v." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & ")")
        WritePDF("/Title (" & Title & ")")
        WritePDF("/Subject (" & subject & ")")
        WritePDF("/Keywords (" & keywords & ")")
        WritePDF(">>")
        WritePDF("endobj")

        info = obj

        obj = obj + 1
        root = obj
        obj = obj + 1
        Tpages = obj
        ' Encoding and resources get their numbers ahead of time so the font can refer to the
        ' encoding before it is written. This holds because they are the next two objects written.
        encoding = obj + 2
        resources = obj + 3

        obj = obj + 1
        location(obj) = Position
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        WritePDF("/Type /Font")
        WritePDF("/Subtype /Type1")
        WritePDF("/Name /F1")
        WritePDF("/Encoding " & encoding & " 0 R")
        WritePDF("/BaseFont /" & BaseFont)
        WritePDF(">>")
        WritePDF("endobj")

        obj = obj + 1
        location(obj) = Position
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        WritePDF("/Type /Encoding")
        WritePDF("/BaseEncoding /WinAnsiEncoding")
        WritePDF(">>")
        WritePDF("endobj")

        obj = obj + 1
        location(obj) = Position
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        ' obj - 2 is the font object written just above.
        WritePDF("  /Font << /F1 " & obj - 2 & " 0 R >>")
        WritePDF("  /ProcSet [ /PDF /Text ]")

        PicObj = obj

        If (m_picWidth <> 0) And (m_picHeight <> 0) Then
            WritePDF("  /ProcSet [/PDF /ImageB]")
            WritePDF("  /XObject <<")

            For i = 1 To m_MaxPages

                WritePDF("  /Img" & VB6.Format(i) & " " & PicObj + i & " 0 R")
            Next

            WritePDF("  >>")
        End If

        WritePDF(">>")
        WritePDF("endobj")

        '
        ' Now create the image parts
        '
        If (m_picWidth <> 0) And (m_picHeight <> 0) Then
            For i = 1 To m_MaxPages
                ' Each page image must already exist as ~gvTemp-i.jpg in the temp folder. If one
                ' is missing the function returns False, so OpenPDF fails.
                s_PicFilename = (LibGen.GetTempDir() & "~gvTemp-" & VB6.Format(i) & ".jpg")
                If LibFileIO.IsFile(s_PicFilename) = False Then Exit Function
                obj = obj + 1
                location(obj) = Position
                WritePDF(obj & " 0 obj")
                WritePDF("<<")
                WritePDF("/Type /XObject")
                WritePDF("/Subtype /Image")
                WritePDF("/Name /Img" & VB6.Format(i))
                WritePDF("/Width " & VB6.Format(m_picWidth))
                WritePDF("/Height " & VB6.Format(m_picHeight))
                ' The JPEG is embedded unchanged under DCTDecode, so /Length is simply the file's
                ' byte count.
                WritePDF("/Length " & VB6.Format(FileLen(s_PicFilename)))
                WritePDF("/BitsPerComponent 8")
                WritePDF("/ColorSpace /DeviceRGB")
                WritePDF("/Filter /DCTDecode")
                WritePDF(">>")
                WritePDF("stream")

                ' Decoding the bytes as Latin-1 maps each byte to one character. WritePDF then
                ' writes the same bytes back, and Position still counts bytes.
                sBuffer = System.Text.Encoding.GetEncoding(28591).GetString(System.IO.File.ReadAllBytes(s_PicFilename))
                WritePDF(sBuffer)
                WritePDF("endstream")
                WritePDF("endobj")
                ' The temp image is removed once embedded.
                LibFileIO.Deletefile(s_PicFilename)
            Next
        End If
        WriteHead = True
        Exit Function
ErrorOut:
        MsgBox(Err.Description)
    End Function

    ''' <summary>
    ''' Writes a page object and opens its content stream. The stream's /Length is an indirect
    ''' reference to the next object, which EndPage writes once the length is known. With no images
    ''' the first page is object 7, its stream 8 and its length 9.
    ''' </summary>
    Private Function StartPage() As Integer
        On Error GoTo ErrorOut
        obj = obj + 1
        location(obj) = Position
        pageNo = pageNo + 1
        pageObj(pageNo) = obj

        Dim lReturn As Integer
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        WritePDF("/Type /Page")
        WritePDF("/Parent " & Tpages & " 0 R")
        WritePDF("/Resources " & resources & " 0 R")
        ' obj + 1 is the content stream object written right after this page.
        WritePDF("/Contents " & obj + 1 & " 0 R")
        WritePDF("/Rotate " & rotate)
        WritePDF(">>")
        WritePDF("endobj")
        obj = obj + 1
        location(obj) = Position
        WritePDF(obj & " 0 obj")
        WritePDF("<<")
        WritePDF("/Length " & obj + 1 & " 0 R")
        WritePDF(">>")
        WritePDF("stream")
        ' Each content stream starts from PDF's initial state, black with width 1, so the cached
        ' values are reset to it.
        lCurrentWidth = 1
        lCurrentStrokeColor = 0
        lCurrentFillColor = 0
        ' Returned value marks where the stream data begins; NextPagePDF and OpenPDF keep it in
        ' beginstream.
        lReturn = Position
        StartPage = lReturn
        Exit Function
ErrorOut:
        MsgBox(Err.Description)
    End Function

    ''' <summary>
    ''' lenloc is taken before "endstream", so the length covers everything after the "stream" line,
    ''' including the last line's CRLF. streamstart is cleared through ByRef, so a second call does
    ''' nothing.
    ''' </summary>
    Private Function EndPage(ByRef streamstart As Integer) As Boolean
        If streamstart = 0 Then Exit Function
        On Error GoTo ErrorOut
        Dim lenloc As Integer
        lenloc = Position
        WritePDF("endstream")
        WritePDF("endobj")
        obj = obj + 1
        location(obj) = Position
        WritePDF(obj & " 0 obj")
        WritePDF(lenloc - streamstart)
        WritePDF("endobj")
        lineNo = 0
        streamstart = 0
        EndPage = True
        Exit Function
ErrorOut:
        MsgBox(Err.Description)
    End Function

    ''' <summary>
    ''' The catalog and page tree are written last under their reserved numbers, now that the page
    ''' count and page objects are known; their offsets are recorded only here.
    ''' </summary>
    Private Sub EndPDF()
        Dim i As Short, xref As Integer
        Dim s_Kids As String
        On Error GoTo ErrorOut
        location(root) = Position
        WritePDF(root & " 0 obj")
        WritePDF("<<")
        WritePDF("/Type /Catalog")
        WritePDF("/Pages " & Tpages & " 0 R")
        WritePDF(">>")
        WritePDF("endobj")
        location(Tpages) = Position
        WritePDF(Tpages & " 0 obj")
        WritePDF("<<")
        WritePDF("/Type /Pages")
        WritePDF("/Count " & pageNo)
        ' All pages share this MediaBox, taken from the sizes given to Initialize.
        WritePDF("/MediaBox [ 0 0 " & pageWidth & " " & pageHeight & " ]")

        s_Kids = "/Kids [ "

        For i = 1 To pageNo
            s_Kids = s_Kids & pageObj(i) & " 0 R "
        Next
        s_Kids = s_Kids & "]"
        WritePDF(s_Kids)
        WritePDF(">>")
        WritePDF("endobj")
        xref = Position
        WritePDF("xref")
        ' Entry 0 is the free-list head with generation 65535. Each in-use entry is a 10-digit
        ' offset plus " 00000 n" and CRLF, 20 bytes in all.
        WritePDF("0 " & obj + 1)
        WritePDF("0000000000 65535 f")
        For i = 1 To obj
            WritePDF(VB6.Format(location(i), "0000000000") & " 00000 n")
        Next
        WritePDF("trailer")
        WritePDF("<<")
        WritePDF("/Size " & obj + 1)
        WritePDF("/Root " & root & " 0 R")
        WritePDF("/Info " & info & " 0 R")
        WritePDF(">>")
        WritePDF("startxref")
        WritePDF(VB6.Format(xref))
        ' The final flush writes whatever remains in the cache to disk.
        WritePDF("%%EOF", True)
        Exit Sub
ErrorOut:
        MsgBox(Err.Description)
    End Sub

End Class

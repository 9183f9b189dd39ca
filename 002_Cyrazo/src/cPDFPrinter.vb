' Builds a PDF from JPEG files in one forward pass over a FileStream: PDFBeginDoc creates the file
' and opens a page, PDFImage embeds pictures into the open page, PDFEndPage writes that page out,
' and PDFEndDoc writes the shared objects and closes the file. Calls must follow that order, and
' the public methods return False without writing when no document or page is open. Every object
' writer shares m_Offsets: slot n holds the stream position where object n began, and the slot
' count becomes the cross-reference size. Objects 1 and 2 are reserved from the start and written
' at the end, so pages can name their parent before it exists.
Option Strict Off
Option Explicit On

''' <summary>
''' Writes a PDF file page by page, each page showing JPEG pictures (PrintToPDF puts one rendered
''' page on each). The file is written as bytes while the pages come: every object is recorded at
''' its byte offset for the cross-reference table, and each JPEG goes in unchanged (DCTDecode).
''' Positions and sizes are in points from the top-left corner of the page.
''' </summary>
Friend Class cPDFPrinter

    Public Enum PDFFormatPgStr
        FORMAT_A4
        FORMAT_A3
        FORMAT_A5
        FORMAT_LETTER
        FORMAT_LEGAL
    End Enum

    Public Enum PDFOrientationStr
        ORIENT_PORTRAIT
        ORIENT_PAYSAGE
    End Enum

    Public Enum PDFUnitStr
        UNIT_PT
    End Enum

    Public Enum PDFZoomMd
        ZOOM_FULLWIDTH
    End Enum

    Public Enum PDFLayoutMd
        LAYOUT_DEFAULT
    End Enum

    ''' <summary>Viewer preference flags; PrintToPDF passes 21 (toolbar and window controls hidden, window centred).</summary>
    <System.Flags()> Public Enum PDFViewerCst
        VIEW_HIDETOOLBAR = 1
        VIEW_HIDEMENUBAR = 2
        VIEW_HIDEWINDOWUI = 4
        VIEW_FITWINDOW = 8
        VIEW_CENTERWINDOW = 16
        VIEW_DISPLAYDOCTITLE = 32
    End Enum

    ''' <summary>No message boxes: failures only make the methods return False.</summary>
    Public bNoMsg As Boolean
    Public PDFFileName As String
    ''' <summary>Ask before an existing file is replaced.</summary>
    Public PDFConfirm As Boolean
    Public PDFSetViewerPreferences As PDFViewerCst
    Public PDFFormatPage As PDFFormatPgStr
    Public PDFOrientation As PDFOrientationStr
    Public PDFSetUnit As PDFUnitStr
    Public PDFSetZoomMode As PDFZoomMd
    Public PDFSetLayoutMode As PDFLayoutMd
    Public PDFUseOutlines As Boolean
    Public PDFUseThumbs As Boolean

    ''' <summary>
    ''' Stays Nothing until PDFBeginDoc succeeds and is reset to Nothing by PDFEndDoc, so it doubles
    ''' as the "document open" flag.
    ''' </summary>
    Private m_Out As System.IO.FileStream
    ''' <summary>
    ''' Index is the object number; slot 0 is never filled and becomes the free head entry of the
    ''' cross-reference table.
    ''' </summary>
    Private m_Offsets As System.Collections.Generic.List(Of Long)
    Private m_Pages As System.Collections.Generic.List(Of Integer)
    Private m_PageImages As System.Collections.Generic.List(Of Integer)
    ''' <summary>
    ''' Drawing operators collected for the open page; they are written as one stream only when the
    ''' page ends, after its images.
    ''' </summary>
    Private m_Content As System.Text.StringBuilder
    Private m_PageOpen As Boolean
    ''' <summary>
    ''' Page size in points, fixed once by PageSize in PDFBeginDoc and used both for the MediaBox
    ''' and for flipping y in PDFImage.
    ''' </summary>
    Private m_Width As Single
    Private m_Height As Single

    ' Objects 1 (page tree) and 2 (catalog) are written last; their numbers are known from the start.
    Private Const OBJ_PAGES As Integer = 1
    Private Const OBJ_CATALOG As Integer = 2

    Private Shared ReadOnly Invariant As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Rounds to two decimals and drops trailing zeros with invariant digits, so 3 gives "3" and
    ''' 2.5 gives "2.5", never a decimal comma.
    ''' </summary>
    Private Function Num(ByVal v As Single) As String
        Return System.Math.Round(v, 2).ToString("0.##", Invariant)
    End Function

    Private Sub Fail(ByVal sMessage As String)
        If Not bNoMsg Then MsgBox(sMessage, MsgBoxStyle.Exclamation)
    End Sub

    Private Sub PutBytes(ByVal b() As Byte)
        m_Out.Write(b, 0, b.Length)
    End Sub

    Private Sub Put(ByVal s As String)
        ' Each line ends in a bare LF and is pure ASCII, so its byte count is predictable for the
        ' recorded offsets.
        PutBytes(System.Text.Encoding.ASCII.GetBytes(s & vbLf))
    End Sub

    ''' <summary>Starts object n at the current byte offset.</summary>
    Private Sub BeginObj(ByVal n As Integer)
        ' Pads with zeros so object n can be recorded even when lower numbers are not yet written,
        ' as happens for the reserved objects 1 and 2.
        Do While m_Offsets.Count <= n
            m_Offsets.Add(0)
        Loop
        m_Offsets(n) = m_Out.Position
        Put(n & " 0 obj")
    End Sub

    Private Function NewObj() As Integer
        ' Never hands out 1 or 2: on the first call the list is empty, so this returns 3 and
        ' BeginObj pads slots 0 to 2; later calls get the current count, for example 4 after
        ' object 3.
        NewObj = System.Math.Max(m_Offsets.Count, OBJ_CATALOG + 1)
        BeginObj(NewObj)
    End Function

    Private Sub PageSize()
        Select Case PDFFormatPage
            ' Sizes are in points at 72 per inch; Case Else makes A4 the default.
            Case PDFFormatPgStr.FORMAT_A3 : m_Width = 841.89! : m_Height = 1190.55!
            Case PDFFormatPgStr.FORMAT_A5 : m_Width = 419.53! : m_Height = 595.28!
            Case PDFFormatPgStr.FORMAT_LETTER : m_Width = 612 : m_Height = 792
            Case PDFFormatPgStr.FORMAT_LEGAL : m_Width = 612 : m_Height = 1008
            Case Else : m_Width = 595.28! : m_Height = 841.89!
        End Select
        ' Landscape only swaps the two sides, so A4 becomes 841.89 wide by 595.28 high.
        If PDFOrientation = PDFOrientationStr.ORIENT_PAYSAGE Then
            Dim t As Single = m_Width
            m_Width = m_Height
            m_Height = t
        End If
    End Sub

    ''' <summary>Creates the file and opens the first page.</summary>
    Public Function PDFBeginDoc() As Boolean
        ' An empty name or a declined replacement returns False; the replace prompt is shown
        ' whether or not bNoMsg is set.
        If Len(PDFFileName) = 0 Then Exit Function
        If PDFConfirm AndAlso LibFileIO.IsFile(PDFFileName) Then
            If MsgBox(PDFFileName & " exists. Replace it?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Function
        End If
        Try
            m_Out = New System.IO.FileStream(PDFFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Catch ex As System.Exception
            Fail(ex.Message)
            Exit Function
        End Try
        ' The offset and page lists are created anew here, so a cPDFPrinter can write another
        ' document after PDFEndDoc.
        PageSize()
        m_Offsets = New System.Collections.Generic.List(Of Long)
        m_Pages = New System.Collections.Generic.List(Of Integer)
        Put("%PDF-1.4")
        PutBytes(New Byte() {&H25, &HE2, &HE3, &HCF, &HD3, &HA})
        ' The result is that of PDFNewPage, which is True once the stream exists.
        PDFBeginDoc = PDFNewPage()
    End Function

    ''' <summary>Ends the open page, if any, and opens the next one.</summary>
    Public Function PDFNewPage() As Boolean
        If m_Out Is Nothing Then Exit Function
        If m_PageOpen Then PDFEndPage()
        m_Content = New System.Text.StringBuilder
        ' Only images placed on this page are listed in its resource dictionary.
        m_PageImages = New System.Collections.Generic.List(Of Integer)
        m_PageOpen = True
        PDFNewPage = True
    End Function

    ''' <summary>Reads width, height and colour components from a JPEG's frame header.</summary>
    Private Shared Function JpegInfo(ByVal b() As Byte, ByRef lWidth As Integer, ByRef lHeight As Integer, ByRef iComponents As Integer) As Boolean
        Dim i As Integer = 2
        Dim m As Integer
        ' A JPEG must begin with the start-of-image marker; scanning starts right after it at
        ' offset 2.
        If b.Length < 4 OrElse b(0) <> &HFF OrElse b(1) <> &HD8 Then Exit Function
        ' Stopping while i + 9 is still inside the array keeps every frame-header read below in
        ' bounds.
        Do While i + 9 < b.Length
            If b(i) <> &HFF Then Exit Function
            m = b(i + 1)
            ' A run of fill bytes is skipped one byte at a time until the real marker code
            ' appears.
            If m = &HFF Then
                i = i + 1
            ElseIf m >= &HC0 And m <= &HCF And m <> &HC4 And m <> &HC8 And m <> &HCC Then
                ' The frame header reads marker, two length bytes and one precision byte, then
                ' big-endian height, width and component count.
                lHeight = b(i + 5) * 256 + b(i + 6)
                lWidth = b(i + 7) * 256 + b(i + 8)
                iComponents = b(i + 9)
                Return lWidth > 0 And lHeight > 0
            ElseIf m = &HD8 Or (m >= &HD0 And m <= &HD7) Then
                i = i + 2
            Else
                ' The big-endian length counts its own two bytes, so a segment at i = 2 with
                ' length 16 moves the scan to 20.
                i = i + 2 + b(i + 2) * 256 + b(i + 3)
            End If
        Loop
    End Function

    ''' <summary>Places the JPEG file sFile with its top-left corner at x, y, sized w by h.</summary>
    Public Function PDFImage(ByVal sFile As String, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single) As Boolean
        Dim b() As Byte
        Dim lWidth, lHeight, iComponents As Integer
        Dim sSpace As String
        Dim n As Integer
        If Not m_PageOpen Then Exit Function
        If Not LibFileIO.IsFile(sFile) Then Fail(sFile & " not found.") : Exit Function
        b = System.IO.File.ReadAllBytes(sFile)
        If Not JpegInfo(b, lWidth, lHeight, iComponents) Then Fail(sFile & " is no JPEG picture.") : Exit Function
        Select Case iComponents
            Case 1 : sSpace = "/DeviceGray"
            ' Four-component JPEGs are inverted per channel by this Decode array.
            Case 4 : sSpace = "/DeviceCMYK /Decode [1 0 1 0 1 0 1 0]"
            Case Else : sSpace = "/DeviceRGB"
        End Select
        n = NewObj()
        ' Length is the whole file size because the JPEG bytes are embedded unchanged for
        ' DCTDecode; the same file placed twice is stored twice.
        Put("<< /Type /XObject /Subtype /Image /Width " & lWidth & " /Height " & lHeight & " /ColorSpace " & sSpace & " /BitsPerComponent 8 /Filter /DCTDecode /Length " & b.Length & " >>")
        Put("stream")
        PutBytes(b)
        ' Ends the image data with an LF so endstream begins on its own line.
        Put("")
        Put("endstream")
        Put("endobj")
        m_PageImages.Add(n)
        ' The matrix scales the unit-square image to w by h and moves it to x and the bottom edge;
        ' PDF y grows upward, so on A4 portrait y = 10, h = 100 gives 841.89 - 10 - 100 = 731.89.
        ' The object number makes each /Im name unique.
        m_Content.Append("q " & Num(w) & " 0 0 " & Num(h) & " " & Num(x) & " " & Num(m_Height - y - h) & " cm /Im" & n & " Do Q" & vbLf)
        PDFImage = True
    End Function

    ''' <summary>Writes the open page: its content stream and the page object.</summary>
    Public Function PDFEndPage() As Boolean
        Dim b() As Byte
        Dim nContent As Integer
        Dim nPage As Integer
        Dim sImages As New System.Text.StringBuilder
        If Not m_PageOpen Then Exit Function
        ' Every appended operator already ends in LF, so the stream needs no separator; a page
        ' without images gets an empty stream.
        b = System.Text.Encoding.ASCII.GetBytes(m_Content.ToString())
        nContent = NewObj()
        Put("<< /Length " & b.Length & " >>")
        Put("stream")
        PutBytes(b)
        Put("endstream")
        Put("endobj")
        For Each n As Integer In m_PageImages
            sImages.Append(" /Im" & n & " " & n & " 0 R")
        Next
        ' The page object is written after its content and images, so all its references point
        ' backward except /Parent, which points to reserved object 1.
        nPage = NewObj()
        Put("<< /Type /Page /Parent " & OBJ_PAGES & " 0 R /Resources << /ProcSet [/PDF /ImageC /ImageB] /XObject <<" & sImages.ToString() & " >> >> /Contents " & nContent & " 0 R >>")
        Put("endobj")
        m_Pages.Add(nPage)
        m_PageOpen = False
        PDFEndPage = True
    End Function

    ''' <summary>Ends the open page and writes page tree, catalog, info, cross-reference table and trailer.</summary>
    Public Function PDFEndDoc() As Boolean
        Dim sKids As New System.Text.StringBuilder
        Dim sCatalog As String
        Dim nInfo As Integer
        Dim lXref As Long
        Dim i As Integer
        If m_Out Is Nothing Then Exit Function
        If m_PageOpen Then PDFEndPage()
        For Each n As Integer In m_Pages
            sKids.Append(n & " 0 R ")
        Next
        BeginObj(OBJ_PAGES)
        ' The MediaBox sits on the page tree and every page inherits it, so all pages share the
        ' one size from PageSize.
        Put("<< /Type /Pages /Kids [" & sKids.ToString() & "] /Count " & m_Pages.Count & " /MediaBox [0 0 " & Num(m_Width) & " " & Num(m_Height) & "] >>")
        Put("endobj")
        sCatalog = "<< /Type /Catalog /Pages " & OBJ_PAGES & " 0 R"
        ' Thumbnails take precedence when both page modes are requested.
        If PDFUseThumbs Then
            sCatalog = sCatalog & " /PageMode /UseThumbs"
        ElseIf PDFUseOutlines Then
            sCatalog = sCatalog & " /PageMode /UseOutlines"
        End If
        ' ZOOM_FULLWIDTH is the enum's zero value and therefore the field's default, so unless the
        ' field is changed the first page opens fitted to the window width.
        If PDFSetZoomMode = PDFZoomMd.ZOOM_FULLWIDTH And m_Pages.Count > 0 Then
            sCatalog = sCatalog & " /OpenAction [" & m_Pages(0) & " 0 R /FitH null]"
        End If
        If PDFSetViewerPreferences <> 0 Then
            sCatalog = sCatalog & " /ViewerPreferences <<"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_HIDETOOLBAR) <> 0 Then sCatalog = sCatalog & " /HideToolbar true"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_HIDEMENUBAR) <> 0 Then sCatalog = sCatalog & " /HideMenubar true"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_HIDEWINDOWUI) <> 0 Then sCatalog = sCatalog & " /HideWindowUI true"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_FITWINDOW) <> 0 Then sCatalog = sCatalog & " /FitWindow true"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_CENTERWINDOW) <> 0 Then sCatalog = sCatalog & " /CenterWindow true"
            If (PDFSetViewerPreferences And PDFViewerCst.VIEW_DISPLAYDOCTITLE) <> 0 Then sCatalog = sCatalog & " /DisplayDocTitle true"
            sCatalog = sCatalog & " >>"
        End If
        BeginObj(OBJ_CATALOG)
        Put(sCatalog & " >>")
        Put("endobj")
        nInfo = NewObj()
        ' The date is formatted with the invariant culture so the D: string holds only ASCII
        ' digits.
        Put("<< /Producer (" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ") /CreationDate (D:" & Now.ToString("yyyyMMddHHmmss", Invariant) & ") >>")
        Put("endobj")
        ' Recorded before writing xref so startxref can give the table's byte position.
        lXref = m_Out.Position
        Put("xref")
        ' One subsection starting at object 0 and covering every recorded slot; /Size below uses
        ' the same count.
        Put("0 " & m_Offsets.Count)
        ' Each entry is exactly 20 bytes: ten digits, space, five digits, space, type, space, LF.
        Put("0000000000 65535 f ")
        For i = 1 To m_Offsets.Count - 1
            Put(m_Offsets(i).ToString("0000000000", Invariant) & " 00000 n ")
        Next
        Put("trailer")
        Put("<< /Size " & m_Offsets.Count & " /Root " & OBJ_CATALOG & " 0 R /Info " & nInfo & " 0 R >>")
        Put("startxref")
        Put(lXref.ToString(Invariant))
        Put("%%EOF")
        m_Out.Close()
        m_Out = Nothing
        PDFEndDoc = True
    End Function

    ''' <summary>
    ''' Closes a stream left open when PDFEndDoc was never reached; the file then has no
    ''' cross-reference table or trailer.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If Not m_Out Is Nothing Then m_Out.Close()
        MyBase.Finalize()
    End Sub
End Class

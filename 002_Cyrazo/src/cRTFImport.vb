' Imports an RTF file into the drawing held in oCyrazo as text items and table border lines, or,
' when bGetDocumentText is True, gathers its paragraphs into DocumentText. ImportRTF loads the
' file, strips line breaks and {\* groups, and reads fonts, colors, paper size, margins and tab
' width from the whole text. It merges the fonts and colors into the drawing, then walks the body
' from the first \pard byte by byte. AddChr buffers each text byte with its style; paragraph,
' cell, row, cell-edge and page controls flush the buffer through WritePar, which splits it at
' code-13 markers and passes each piece to WriteText, which wraps words by GDI-measured width and
' places each line with PlaceLine. NextPar and NextPage move the cursor, and all layout state
' lives in ImportRTF's locals, passed ByRef down this chain so each helper moves the caller's
' cursor directly.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cRTFImport


    ''' <summary>
    ''' The LOGFONT face name holds LF_FACESIZE bytes, and mTextDxDy fills exactly that many
    ''' lfFacename fields, numbered 0 to 31.
    ''' </summary>
    Private Const LF_FACESIZE As Short = 32
    ''' <summary>
    ''' Font creation settings used when mTextDxDy builds the LOGFONT for measuring; the zero values
    ''' leave output precision, quality and pitch to GDI's defaults.
    ''' </summary>
    Private Const OUT_DEFAULT_PRECIS As Short = 0
    Private Const DEFAULT_QUALITY As Short = 0
    Private Const DEFAULT_PITCH As Short = 0
    Private Const FF_DONTCARE As Short = 0
    ''' <summary>
    ''' Sent to GDI in place of a charset of -1, which the drawing's font list uses for an unset
    ''' charset.
    ''' </summary>
    Private Const DEFAULT_CHARSET As Short = 1

    ''' <summary>
    ''' These are the ANSI entry points, so the face name and the measured text are passed as
    ''' single-byte strings, matching the bytes that mTextDxDy builds with vbFromUnicode.
    ''' </summary>
    Private Declare Function CreateFontIndirect Lib "gdi32" Alias "CreateFontIndirectA" (ByRef lpLogFont As LibApi.LOGFONT) As Integer
    Private Declare Function GetTextExtentPoint32 Lib "gdi32" Alias "GetTextExtentPoint32A" (ByVal hDC As Integer, ByVal lpsz As String, ByVal cbString As Integer, ByRef lpSize As Win.Size) As Integer


    ''' <summary>
    ''' One buffered body character, plus a copy of the style in force when it was read. WritePar
    ''' later joins these into lines and draws each line with the style of its last non-blank
    ''' character.
    ''' </summary>
    Private Structure RtfChr
        Dim AsciiChr As Byte
        Dim RtfStyleChr As RtfStyle
    End Structure
    ''' <summary>
    ''' Formatting snapshot: the RTF font number, the height in pixels (used for measuring), the
    ''' height in drawing units (used for placing lines), the paragraph alignment and the bold flag.
    ''' </summary>
    Private Structure RtfStyle
        Dim CurFontNumber As Short
        Dim CurPixH As Integer
        Dim CurTextH As Single
        Dim CurAlign As CyrazoAlignConstants

        Dim fBold As Boolean
    End Structure

    ''' <summary>
    ''' Late-bound target drawing, so every call on it is resolved at run time; ImportRTF does
    ''' nothing when it is Nothing.
    ''' </summary>
    Public oCyrazo As Object
    Public mIndex As Integer
    ''' <summary>
    ''' Receives one line per paragraph, joined with CRLF, while bGetDocumentText is set; it is only
    ''' appended to here and never cleared.
    ''' </summary>
    Public DocumentText As String
    ''' <summary>
    ''' When True, WriteText appends text to DocumentText instead of adding text items, \row draws
    ''' no borders, and \b marks the following characters bold.
    ''' </summary>
    Public bGetDocumentText As Boolean

    ''' <summary>
    ''' Returns True only when the file is RTF and its body contains \pard. xIns and yIns give the
    ''' top-left corner of the first page, and later pages stack below it by the page height; zIns,
    ''' iLayer and vItemProperties are passed through to every text item.
    ''' </summary>
    Public Function ImportRTF(ByRef sRTFFile As String, _
            Optional ByRef xIns As Single = 0, _
            Optional ByRef yIns As Single = 0, _
            Optional ByRef zIns As Single = 0, _
            Optional ByRef iLayer As Short = -1, _
            Optional ByRef vItemProperties As Object = Nothing) As Boolean

        Dim sRTFcode As String
        Dim bRtfCode() As Byte
        Dim iFile As Short
        Dim i As Integer
        Dim i1 As Integer
        Dim j As Integer
        Dim lCnt As Integer
        Dim lCountChr As Integer
        Dim MyRtfChr() As RtfChr
        Dim MyRtfStyle As RtfStyle
        Dim bChr As Byte
        Dim sCodeRTF As String
        Dim sText As String
        Dim sText1 As String
        Dim sOldText1 As String
        Dim sKena As String
        Dim sLeftKena As String
        Dim sArr1() As String
        Dim lMax As Integer
        Dim th As Single
        Dim fBold As Boolean
        Dim fOldBold As Boolean
        Dim fItalic As Boolean
        Dim fUnderline As Boolean
        Dim fStrikeOut As Boolean
        Dim sFontName As String
        Dim lMaxFonts As Integer
        Dim lFontIndexes() As Integer
        Dim sFontNames() As String
        Dim lFontSets() As Integer
        Dim lCyrazoFont() As Short
        Dim sFonts() As String
        Dim lFontsSet() As Integer
        Dim iFont As Short
        Dim lFontSet As Integer
        Dim lCharSet As Integer
        Dim lLang As Integer
        Dim lDefFont As Integer
        Dim lDefPixH As Integer
        Dim CurFontNumber As Short
        Dim CurPixH As Integer
        Dim CurTextH As Single
        Dim CurAlign As CyrazoAlignConstants
        Dim lRTFColors() As Integer
        Dim nColors As Integer
        Dim lPalette() As Integer
        Dim nPalette As Integer
        Dim iNearest As Short
        'Page
        Dim lPageHeight As Integer
        Dim lPageWidth As Integer
        Dim xPgMin As Single
        Dim yPgMin As Single
        Dim xPgMax As Single
        Dim yPgMax As Single
        Dim lMarginLeft As Integer
        Dim lMarginRight As Integer
        Dim lMarginTop As Integer
        Dim lMarginBottom As Integer
        Dim ipdeftab As Integer
        Dim sngDefTab As Single
        Dim xInsPg As Single
        Dim lCurrentPage As Integer
        Dim CurX As Single
        Dim CurY As Single
        Dim oldCurX As Single
        Dim LastY As Single
        Dim xD As Single
        Dim yD As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim Sx As Single
        Dim ParSpace As Single
        Dim lParLines As Single
        Dim sngTextScale As Single
        'Table
        Dim fNewTable As Boolean
        Dim fInTable As Boolean
        Dim lCol As Integer
        Dim lCurCol As Integer
        Dim CurCellX() As Single
        Dim alX1 As Single
        Dim alDx As Single
        Dim alX2 As Single
        Dim yRow As Single
        Dim lTopRowY As Single
        Dim lRowsCnt As Integer
        Dim fTop As Boolean
        Dim fBottom As Boolean
        Dim fbLeft As Boolean
        Dim fbRight As Boolean
        Dim lGrpCount As Integer
        Dim lPard As Integer
        Dim fOldAutoRedraw As Boolean
        Dim fOldUndo As Boolean

        ' Reads the whole file as one string of its byte length; nothing happens when the drawing
        ' is unset or the path is not a file.
        If Not oCyrazo Is Nothing AndAlso LibFileIO.IsFile(sRTFFile) Then
            iFile = FreeFile()
            FileOpen(iFile, sRTFFile, OpenMode.Binary)
            sRTFcode = Space(CInt(FileLen(sRTFFile)))
            FileGet(iFile, sRTFcode)
            LibFileIO.FileClose(iFile)
            ' An empty file ends the import here and returns False.
            If Len(sRTFcode) <> 0 Then
                ' Line breaks carry no content in RTF. Removing them keeps them out of the text
                ' buffer, because the body loop adds every byte that is neither a brace nor part
                ' of a control word as a character.
                LibGen.Replacement(sRTFcode, vbCrLf, vbNullString)
                LibGen.Replacement(sRTFcode, LibMath.Chr(13), vbNullString)
                LibGen.Replacement(sRTFcode, LibMath.Chr(10), vbNullString)
                ' Ignorable {\* groups are removed before any other parsing, so their contents
                ' never reach the font, color or body scans.
                ReplacementUnknown(sRTFcode)
                ' Single-byte copy for the body loop. bRtfCode is zero-based while string
                ' positions are one-based, so the byte at position i is bRtfCode(i - 1).
                bRtfCode = modUpgradeFunctions.StrConv(sRTFcode, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                ' Text that does not start with the RTF signature is ignored, and the drawing is
                ' left unchanged.
                If IsRtfCode(sRTFcode) Then
                    ' Font table entries are matched against the drawing's font list, which
                    ' GetRTFFonts may extend; lCyrazoFont maps each RTF entry to a drawing font
                    ' index.
                    lMaxFonts = GetRTFFonts(sRTFcode, lFontIndexes, sFontNames, lFontSets, lCyrazoFont)
                    oCyrazo.GetFonts(sFonts, lFontsSet)
                    nColors = GetRTFColors(sRTFcode, lRTFColors)
                    nPalette = oCyrazo.GetPalette(lPalette)
                    ' An RTF color whose nearest palette entry is not an exact match is appended
                    ' while the palette is below 255 entries. For example, with nPalette 20, a new
                    ' color becomes entry 21.
                    For lCnt = 1 To nColors
                        iNearest = oCyrazo.NearestPaletteIndexColor(lRTFColors(lCnt))
                        If lPalette(iNearest) <> lRTFColors(lCnt) AndAlso nPalette < 255 Then
                            nPalette = nPalette + 1
                            ReDim Preserve lPalette(nPalette)
                            lPalette(nPalette) = lRTFColors(lCnt)
                        End If
                    Next
                    ' The merged palette is written back even when no color was added.
                    oCyrazo.SetPalette(lPalette)
                    lDefFont = GetDefaultFontNumber(sRTFcode)
                    ' \fs counts half-points, and multiplying by 0.75 gives a pixel height; for
                    ' example, \fs24 gives 18. A missing \fs comes back as 0 and is replaced by
                    ' 12.
                    lDefPixH = CInt(GetDefaultFontSize(sRTFcode) * 0.75!)
                    If lDefPixH = 0 Then
                        lDefPixH = 12
                    End If
                    ' GetValue returns 0 for missing page and margin values, and each such 0 is
                    ' replaced by a default in twips; 1440 twips is one inch.
                    lPageHeight = GetPageHeight(sRTFcode)
                    lPageWidth = GetPageWidth(sRTFcode)
                    lMarginLeft = GetMarginLeft(sRTFcode)
                    If lMarginLeft = 0 Then
                        lMarginLeft = 1440
                    End If
                    lMarginRight = GetMarginRight(sRTFcode)
                    If lMarginRight = 0 Then
                        lMarginRight = 1440
                    End If
                    lMarginTop = GetMarginTop(sRTFcode)
                    If lMarginTop = 0 Then
                        lMarginTop = 1440
                    End If
                    lMarginBottom = GetMarginBottom(sRTFcode)
                    If lMarginBottom = 0 Then
                        lMarginBottom = 1440
                    End If
                    ' The default tab is 720 twips when \deftab is absent. Each \tab moves the
                    ' cursor by this one width rather than to the next stop.
                    ipdeftab = GetdefTab(sRTFcode)
                    If ipdeftab = 0 Then
                        ipdeftab = 720
                    End If
                    GetMaxPages(sRTFcode)
                    ' Without a font table, a single entry is built from the drawing's current
                    ' font. Its RTF number and drawing index stay 0, and setting lDefFont to 0
                    ' lets the body's font number find it in GetCyrazoFont.
                    If lMaxFonts = 0 Then
                        lMaxFonts = 1
                        ReDim lFontIndexes(lMaxFonts)
                        ReDim sFontNames(lMaxFonts)
                        ReDim lFontSets(lMaxFonts)
                        ReDim lCyrazoFont(lMaxFonts)
                        sFontNames(1) = oCyrazo.FontName
                        lFontSets(1) = oCyrazo.FontCharset
                        lDefFont = 0
                    End If
                    ' Fallback page size in twips when either \paperh or \paperw is missing; both
                    ' dimensions are replaced together.
                    If lPageHeight = 0 Or lPageWidth = 0 Then
                        lPageHeight = 16838
                        lPageWidth = 11906
                    End If
                    ' The drawing's text scale is set to 1 for the import and restored afterwards
                    ' on both the \pard path and the path without \pard.
                    sngTextScale = oCyrazo.GetCyrazoProperty(CyrazoProp.TextScale_p)
                    oCyrazo.SetCyrazoProperty(CyrazoProp.TextScale_p, 1.0!)
                    lRowsCnt = 0
                    yRow = 0
                    lParLines = 1
                    ' Gap in drawing units added below each line's text height.
                    ParSpace = 0.1!
                    fBold = False
                    ' Body text starts at a fixed 14 pixels, and \pard, \page and each new table
                    ' row return to it. At 15 twips per pixel this gives CurTextH =
                    ' TwipsToSingle(210).
                    lDefPixH = 14
                    CurTextH = TwipsToSingle(CInt(lDefPixH * VB6.TwipsPerPixelY()))
                    ' Tab width in drawing units; for example, 720 twips give 12.7 when
                    ' PrintUnit_MM_p is 10.
                    sngDefTab = TwipsToSingle(ipdeftab)
                    CurPixH = lDefPixH
                    CurAlign = CyrazoAlignConstants.Left_a
                    ' The body starts in the \deff font, and \fN changes it.
                    CurFontNumber = CShort(lDefFont)
                    ' The body is taken to start at the first \pard, so everything before it is
                    ' skipped; without \pard nothing is drawn.
                    lPard = modUpgradeFunctions.InStr(sRTFcode, "\pard")
                    If lPard <> 0 Then
                        ' Redraw is suspended and undo recording is forced on while items are
                        ' added; both are restored after the loop.
                        fOldAutoRedraw = oCyrazo.AutoRedraw
                        oCyrazo.AutoRedraw = False
                        fOldUndo = oCyrazo.UndoRecorderOn
                        oCyrazo.UndoRecorderOn = True
                        ' CurCellX(0) stays 0, so column j of a row spans CurCellX(j - 1) to
                        ' CurCellX(j), measured from the left margin.
                        ReDim CurCellX(0)
                        ' Sets up page 1: CurX and CurY move to the top-left margin corner, and
                        ' xInsPg records the left margin as the start of each line.
                        NextPage(lCurrentPage, CurX, CurY, xIns, yIns, lPageHeight, lPageWidth, xPgMin, yPgMin, xPgMax, yPgMax, lMarginLeft, lMarginRight, lMarginTop, lMarginBottom, xInsPg)
                        i = lPard
                        lCountChr = 0
                        ' Braces are stepped over, a backslash starts a control word, and every
                        ' other byte is buffered as text with the current style. Braces do not
                        ' save or restore formatting, so a setting made inside a group stays in
                        ' force after the group closes.
                        Do While i <= Len(sRTFcode)
                            If bRtfCode(i - 1) = 123 Then
                                i = i + 1
                            ElseIf bRtfCode(i - 1) = 125 Then
                                i = i + 1
                            ElseIf bRtfCode(i - 1) = 92 Then
                                ' A control word ends at the next backslash, space, slash, brace,
                                ' comma, period or colon. sCodeRTF holds the word with its leading
                                ' backslash but without the terminator, for example \fs24.
                                For i1 = i + 1 To Len(sRTFcode)
                                    If bRtfCode(i1 - 1) = 92 Or bRtfCode(i1 - 1) = 32 Or bRtfCode(i1 - 1) = 47 Or bRtfCode(i1 - 1) = 125 Or bRtfCode(i1 - 1) = 123 Or bRtfCode(i1 - 1) = 44 Or bRtfCode(i1 - 1) = 46 Or bRtfCode(i1 - 1) = 58 Then
                                        sCodeRTF = Mid(sRTFcode, i, i1 - i)
                                        ' A hex escape such as \'4a is read up to the next
                                        ' terminator, including any letters that follow it.
                                        ' GetLetter gives 4 * 16 + 10 = 74, and the code is then
                                        ' cut back to four characters so scanning resumes right
                                        ' after the two hex digits.
                                        If bRtfCode(i) = 39 Then
                                            bChr = GetLetter(sCodeRTF)
                                            AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                            sCodeRTF = Left(sCodeRTF, 4)
                                        ElseIf bRtfCode(i) = 102 Then
                                            If Left(sCodeRTF, 3) = "\fs" Then
                                                CurPixH = CInt(GetValue(sCodeRTF, "\fs") * 0.75!)
                                                CurTextH = TwipsToSingle(CInt(CurPixH * VB6.TwipsPerPixelY()))
                                            ElseIf Left(sCodeRTF, 7) <> "\faauto" AndAlso Left(sCodeRTF, 2) = "\f" Then
                                                CurFontNumber = CShort(GetValue(sCodeRTF, "\f"))
                                            End If
                                        ElseIf Left(sCodeRTF, 6) = "\cellx" Then
                                            WritePar(lCountChr, fNewTable, MyRtfChr, j, oldCurX, fbLeft, fbRight, sKena, th, MyRtfStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, Sx, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY, fTop, fBottom, bChr, CurFontNumber, fBold, CurPixH, CurAlign, fOldBold)
                                            If Not fNewTable Then
                                                ReDim Preserve CurCellX(0)
                                                lCol = 0
                                            End If
                                            fNewTable = True
                                            lCol = lCol + 1
                                            ReDim Preserve CurCellX(lCol)
                                            ' Edges are absolute positions, not widths. For
                                            ' example, \cellx2000\cellx5000 gives cells from 0 to
                                            ' 2000 and from 2000 to 5000 twips from the left
                                            ' margin.
                                            CurCellX(lCol) = TwipsToSingle(CInt(GetValue(sCodeRTF, "\cellx")))
                                            If lCol = 1 Then
                                                lCurCol = 0
                                                ' yRow lies one line below CurY, and every \cell of
                                                ' the row starts its first line there.
                                                yRow = CurY - 1 * (CurTextH + ParSpace)
                                                lTopRowY = CurY
                                                LastY = CurY
                                                CurAlign = CyrazoAlignConstants.Left_a
                                                CurTextH = TwipsToSingle(CInt(lDefPixH * VB6.TwipsPerPixelY()))
                                                CurPixH = lDefPixH
                                                fInTable = True
                                                fTop = False
                                                fBottom = False
                                                fbLeft = False
                                                fbRight = False
                                            End If
                                        ElseIf Left(sCodeRTF, 5) = "\lang" Then
                                            lLang = CInt(GetValue(sCodeRTF, "\lang"))
                                        Else
                                            Select Case sCodeRTF
                                                Case "\\"
                                                    bChr = CByte(LibMath.Asc("\"))
                                                    AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                                Case "\/"
                                                    bChr = CByte(LibMath.Asc("/"))
                                                    AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                                Case "\{"
                                                    bChr = CByte(LibMath.Asc("{"))
                                                    AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                                Case "\}"
                                                    bChr = CByte(LibMath.Asc("}"))
                                                    AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                                ' A picture group is skipped whole by counting
                                                ' braces from the one already open until it closes.
                                                ' The loop then resumes on that closing brace, which
                                                ' the brace branch steps over.
                                                Case "\pict"
                                                    lGrpCount = 1
                                                    Do While i < Len(sRTFcode)
                                                        i = i + 1
                                                        If bRtfCode(i - 1) = 125 Then
                                                            lGrpCount = lGrpCount - 1
                                                            If lGrpCount = 0 Then GoTo NextChar
                                                        ElseIf bRtfCode(i - 1) = 123 Then
                                                            lGrpCount = lGrpCount + 1
                                                        End If
                                                    Loop
                                                ' A page break flushes the text, moves to the top
                                                ' margin of the next page, and drops any open table
                                                ' and row state.
                                                Case "\page"
                                                    WritePar(lCountChr, fNewTable, MyRtfChr, j, oldCurX, fbLeft, fbRight, sKena, th, MyRtfStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, Sx, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY, fTop, fBottom, bChr, CurFontNumber, fBold, CurPixH, CurAlign, fOldBold)
                                                    NextPage(lCurrentPage, CurX, CurY, xIns, yIns, lPageHeight, lPageWidth, xPgMin, yPgMin, xPgMax, yPgMax, lMarginLeft, lMarginRight, lMarginTop, lMarginBottom, xInsPg)
                                                    fNewTable = False
                                                    lCurCol = 0
                                                    lRowsCnt = 0
                                                    lCol = 0
                                                    CurTextH = TwipsToSingle(CInt(lDefPixH * VB6.TwipsPerPixelY()))
                                                    CurPixH = lDefPixH
                                                ' Ends a paragraph. Outside a table the text is
                                                ' drawn and the cursor moves down by the lines it
                                                ' used. Inside a cell, WritePar only adds a
                                                ' line-break marker and NextPar does nothing,
                                                ' because both check fNewTable.
                                                Case "\par"
                                                    WritePar(lCountChr, fNewTable, MyRtfChr, j, oldCurX, fbLeft, fbRight, sKena, th, MyRtfStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, Sx, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY, fTop, fBottom, bChr, CurFontNumber, fBold, CurPixH, CurAlign, fOldBold)
                                                    NextPar(fNewTable, CurX, CurY, lParLines, CurTextH, ParSpace, LastY, xInsPg, lCurCol, CurCellX)
                                                ' \pard resets alignment and height to the defaults
                                                ' but leaves bold and the font as they are.
                                                Case "\pard"
                                                    CurAlign = CyrazoAlignConstants.Left_a
                                                    CurTextH = TwipsToSingle(CInt(lDefPixH * VB6.TwipsPerPixelY()))
                                                    CurPixH = lDefPixH
                                                Case "\plain"
                                                    fBold = False
                                                ' Only the cursor moves; text still in the buffer is
                                                ' drawn from the new CurX when it is flushed.
                                                Case "\tab"
                                                    CurX = CurX + sngDefTab
                                                Case "\b0"
                                                    fBold = False
                                                ' Bold is recorded only while collecting document
                                                ' text, so when drawing, fBold stays False.
                                                Case "\b"
                                                    If bGetDocumentText Then
                                                        fBold = True
                                                    End If
                                                Case "\qc"
                                                    CurAlign = CyrazoAlignConstants.Center_a
                                                Case "\qr"
                                                    CurAlign = CyrazoAlignConstants.Right_a
                                                ' Ends a cell: the cursor returns to the row's first
                                                ' line at this cell's left edge. fNewTable is
                                                ' cleared just for the flush, so the buffered text
                                                ' and its line-break markers are drawn inside the
                                                ' cell, and then the next column becomes current.
                                                Case "\cell"
                                                    CurY = yRow
                                                    ' If there are more \cell words than \cellx edges,
                                                    ' the cursor keeps its x.
                                                    If UBound(CurCellX, 1) >= lCurCol Then
                                                        CurX = xInsPg + CurCellX(lCurCol)
                                                    End If
                                                    fNewTable = False
                                                    WritePar(lCountChr, fNewTable, MyRtfChr, j, oldCurX, fbLeft, fbRight, sKena, th, MyRtfStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, Sx, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY, fTop, fBottom, bChr, CurFontNumber, fBold, CurPixH, CurAlign, fOldBold)
                                                    fNewTable = True
                                                    lCurCol = lCurCol + 1
                                                ' Ends a row that has at least one cell. The last
                                                ' text is flushed, the row's borders are drawn from
                                                ' lTopRowY down to the lowest line LastY, and the
                                                ' cursor moves to the row's bottom at the left
                                                ' margin.
                                                Case "\row"
                                                    If lCurCol > 0 Then
                                                        fNewTable = False
                                                        WritePar(lCountChr, fNewTable, MyRtfChr, j, oldCurX, fbLeft, fbRight, sKena, th, MyRtfStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, Sx, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY, fTop, fBottom, bChr, CurFontNumber, fBold, CurPixH, CurAlign, fOldBold)
                                                        ' The border flags are single switches for the whole
                                                        ' row, so a \clbrdrt on any cell draws a top edge on
                                                        ' every column.
                                                        For j = 1 To lCol
                                                            If Not bGetDocumentText Then
                                                                If fTop Then
                                                                    oCyrazo.Add_Line(xInsPg + CurCellX(j - 1), lTopRowY, 0, xInsPg + CurCellX(j), lTopRowY, 0)
                                                                End If
                                                                If fBottom Then
                                                                    oCyrazo.Add_Line(xInsPg + CurCellX(j - 1), LastY, 0, xInsPg + CurCellX(j), LastY, 0)
                                                                End If
                                                                If fbLeft Then
                                                                    oCyrazo.Add_Line(xInsPg + CurCellX(j - 1), lTopRowY, 0, xInsPg + CurCellX(j - 1), LastY, 0)
                                                                End If
                                                                If fbRight Then
                                                                    oCyrazo.Add_Line(xInsPg + CurCellX(j), lTopRowY, 0, xInsPg + CurCellX(j), LastY, 0)
                                                                End If
                                                            End If
                                                        Next
                                                        ' The next row's top border starts where this row's
                                                        ' lowest line ended.
                                                        lTopRowY = LastY
                                                        lCurCol = 0
                                                        lRowsCnt = lRowsCnt + 1
                                                        fInTable = False
                                                        CurX = xInsPg
                                                        lParLines = 1
                                                        CurY = LastY
                                                    Else
                                                        fNewTable = False
                                                        fInTable = False
                                                    End If
                                                ' Border flags stay set until the first \cellx of
                                                ' the next row clears them.
                                                Case "\clbrdrt"
                                                    fTop = True
                                                Case "\clbrdrb"
                                                    fBottom = True
                                                Case "\clbrdrl"
                                                    fbLeft = True
                                                Case "\clbrdrr"
                                                    fbRight = True
                                            End Select
                                        End If
                                        ' Moves i to the last character of the control word, so
                                        ' the advance below lands on its terminator, which is
                                        ' processed on the next pass; a space that ends a control
                                        ' word is therefore buffered as text. When no terminator
                                        ' follows, only the backslash is skipped.
                                        i = i + Len(sCodeRTF) - 1
                                        Exit For
                                    End If
                                Next
                                i = i + 1
                            Else
                                bChr = bRtfCode(i - 1)
                                AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
                                i = i + 1
                            End If
NextChar:
                        Loop
                        ' Restores redraw, recomputes the drawing limits to include the added
                        ' items, then restores the text scale and undo recording.
                        oCyrazo.AutoRedraw = fOldAutoRedraw
                        oCyrazo.Command = CyrazoCommand.AutoLimits_c
                        ImportRTF = True
                        oCyrazo.SetCyrazoProperty(CyrazoProp.TextScale_p, sngTextScale)
                        oCyrazo.UndoRecorderOn = fOldUndo
                    Else
                        ' Without \pard only the text scale is restored; the font and palette
                        ' changes made above remain.
                        oCyrazo.SetCyrazoProperty(CyrazoProp.TextScale_p, sngTextScale)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Flushes the character buffer. Outside a cell (fNewTable False), the buffer is split at
    ''' code-13 markers, each piece is written at the saved CurX, and the buffer is emptied. Inside
    ''' a cell or row definition, only a code-13 marker is appended, so the text waits for \cell or
    ''' \row. An empty buffer does nothing.
    ''' </summary>
    Private Sub WritePar(ByRef lCountChr As Integer, ByRef fNewTable As Boolean, ByRef MyRtfChr() As RtfChr, ByRef J As Integer, ByRef oldCurX As Single, ByRef fbLeft As Boolean, ByRef fbRight As Boolean, ByRef sKeno As String, ByRef th As Single, ByRef myStyle As RtfStyle, ByRef lFontIndexes() As Integer, ByRef lCyrazoFont() As Short, ByRef lMaxFonts As Integer, ByRef iFont As Short, ByRef sFontNames() As String, ByRef sFontName As String, ByRef lFontSets() As Integer, ByRef lFontSet As Integer, ByRef lLang As Integer, ByRef lFontsSet() As Integer, ByRef sFonts() As String, ByRef lCharSet As Integer, ByRef sText As String, ByRef xD As Single, ByRef yD As Single, ByRef sLeftKena As String, ByRef sArr1() As String, ByRef lMax As Integer, ByRef lCnt As Integer, ByRef sText1 As String, ByRef lParLines As Single, ByRef sOldText1 As String, ByRef fInTable As Boolean, ByRef sX As Single, ByRef xInsPg As Single, ByRef lCurCol As Integer, ByRef lCol As Integer, ByRef alX1 As Single, ByRef alDx As Single, ByRef alX2 As Single, ByRef CurCellX() As Single, ByRef xPgMin As Single, ByRef xPgMax As Single, ByRef CurX As Single, ByRef CurY As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef zIns As Single, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef CurTextH As Single, ByRef ParSpace As Single, ByRef LastY As Single, ByRef fbTop As Boolean, ByRef fbBottom As Boolean, ByRef bChr As Byte, ByRef CurFontNumber As Short, ByRef fBold As Boolean, ByRef CurPixH As Integer, ByRef CurAlign As CyrazoAlignConstants, ByRef fOldBold As Boolean)
        If lCountChr > 0 Then
            If Not fNewTable Then
                sText = vbNullString
                ' A piece starts with the first character's style, and each non-blank character
                ' then replaces it, so the style of the last non-blank character is used for the
                ' whole piece.
                myStyle = MyRtfChr(1).RtfStyleChr
                fOldBold = False
                For J = 1 To lCountChr
                    ' A code-13 marker ends a line. The text so far is written, with one extra
                    ' line down when top or bottom borders are on, and an empty line only moves
                    ' down one line. CurX is then restored so the next line starts at the same x.
                    If LibMath.Chr(MyRtfChr(J).AsciiChr) = LibMath.Chr(13) Then
                        oldCurX = CurX
                        If Len(sText) <> 0 Then
                            WriteText(fbLeft, fbRight, sKeno, th, myStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, sX, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY)
                            If fbTop Or fbBottom Then
                                lParLines = 1
                                NextPar(fNewTable, CurX, CurY, lParLines, CurTextH, ParSpace, LastY, xInsPg, lCurCol, CurCellX)
                            End If
                        Else
                            lParLines = 1
                            NextPar(fNewTable, CurX, CurY, lParLines, CurTextH, ParSpace, LastY, xInsPg, lCurCol, CurCellX)
                        End If
                        sText = vbNullString
                        CurX = oldCurX
                    ElseIf LibMath.Chr(MyRtfChr(J).AsciiChr) <> LibMath.Chr(32) Then
                        myStyle = MyRtfChr(J).RtfStyleChr
                        sText = sText & LibMath.Chr(MyRtfChr(J).AsciiChr)
                    ElseIf bGetDocumentText Then
                        If Not fOldBold And MyRtfChr(J).RtfStyleChr.fBold Then
                            sText = sText & "<b>"
                        ElseIf fOldBold And Not MyRtfChr(J).RtfStyleChr.fBold Then
                            sText = sText & "</b>"
                        End If
                        sText = sText & ReplacePar(LibMath.Chr(MyRtfChr(J).AsciiChr))
                        fOldBold = MyRtfChr(J).RtfStyleChr.fBold
                    Else
                        sText = sText & LibMath.Chr(MyRtfChr(J).AsciiChr)
                    End If
                Next
                If Len(sText) <> 0 Then
                    WriteText(fbLeft, fbRight, sKeno, th, myStyle, lFontIndexes, lCyrazoFont, lMaxFonts, iFont, sFontNames, sFontName, lFontSets, lFontSet, lLang, lFontsSet, sFonts, lCharSet, sText, xD, yD, sLeftKena, sArr1, lMax, lCnt, sText1, lParLines, sOldText1, fInTable, sX, xInsPg, lCurCol, lCol, alX1, alDx, alX2, CurCellX, xPgMin, xPgMax, CurX, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut, CurTextH, ParSpace, LastY)
                End If
                ' Clears the count only; the array keeps its size until AddChr resizes it to the
                ' new count.
                lCountChr = 0
            Else
                ' Inside a cell, the end of a paragraph becomes a code-13 marker that carries the
                ' current style.
                sText = vbNullString
                bChr = 13
                AddChr(lCountChr, MyRtfChr, bChr, CurFontNumber, fBold, CurTextH, CurPixH, CurAlign)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the cursor to the start of the next paragraph, unless a table row is being collected
    ''' (fNewTable True). CurY drops by lParLines lines; for example, 3 lines of height 4 with
    ''' ParSpace 0.1 drop it by 12.3. LastY follows the lowest point, CurX returns to the left
    ''' margin or the current cell's left edge, and the line count resets to 1.
    ''' </summary>
    Private Sub NextPar(ByRef fNewTable As Boolean, ByRef CurX As Single, ByRef CurY As Single, ByRef lParLines As Single, ByRef CurTextH As Single, ByRef ParSpace As Single, ByRef LastY As Single, ByRef xInsPg As Single, ByRef lCurCol As Integer, ByRef CurCellX() As Single)
        If Not fNewTable Then
            CurY = CurY - lParLines * (CurTextH + ParSpace)
            If LastY > CurY Then
                LastY = CurY
            End If
            CurX = xInsPg
            If lCurCol > 0 And UBound(CurCellX, 1) >= lCurCol Then
                CurX = CurX + CurCellX(lCurCol)
            End If
            lParLines = 1
        End If
    End Sub

    ''' <summary>
    ''' Places one paragraph of text in the drawing, wrapped at word breaks to the width of the
    ''' current table cell or page and aligned in it; each line is one text item, th high and
    ''' ParSpace apart. lParLines returns the lines used. Outside a table the next NextPar moves
    ''' below them; inside one, CurY moves here and LastY keeps the lowest line. When collecting
    ''' document text, the paragraph is appended to DocumentText instead.
    ''' </summary>
    Private Sub WriteText(ByRef fbLeft As Boolean, ByRef fbRight As Boolean, ByRef sKeno As String, ByRef th As Single, ByRef myStyle As RtfStyle, ByRef lFontIndexes() As Integer, ByRef lCyrazoFont() As Short, ByRef lMaxFonts As Integer, ByRef iFont As Short, ByRef sFontNames() As String, ByRef sFontName As String, ByRef lFontSets() As Integer, ByRef lFontSet As Integer, ByRef lLang As Integer, ByRef lFontsSet() As Integer, ByRef sFonts() As String, ByRef lCharSet As Integer, ByRef sText As String, ByRef xD As Single, ByRef yD As Single, ByRef sLeftKena As String, ByRef sArr1() As String, ByRef lMax As Integer, ByRef lCnt As Integer, ByRef sText1 As String, ByRef lParLines As Single, ByRef sOldText1 As String, ByRef fInTable As Boolean, ByRef sX As Single, ByRef xInsPg As Single, ByRef lCurCol As Integer, ByRef lCol As Integer, ByRef alX1 As Single, ByRef alDx As Single, ByRef alX2 As Single, ByRef CurCellX() As Single, ByRef xPgMin As Single, ByRef xPgMax As Single, ByRef CurX As Single, ByRef CurY As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef zIns As Single, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef CurTextH As Single, ByRef ParSpace As Single, ByRef LastY As Single)
        Dim sInitHeight As Single
        Dim sScale As Single
        ' In document-text mode the method stops here: nothing is measured or drawn, and the
        ' cursor does not move.
        If bGetDocumentText Then
            If Len(DocumentText) <> 0 Then DocumentText = DocumentText & vbCrLf
            DocumentText = DocumentText & sText
            Exit Sub
        End If
        ' Gets the drawing font, face name and charset for the style's RTF font. If the font is
        ' not in the table, font 1 is used and the name and charset from the previous lookup
        ' remain for measuring.
        iFont = GetCyrazoFont(myStyle.CurFontNumber, lFontIndexes, lCyrazoFont, lMaxFonts, sFontNames, sFontName, lFontSets, lFontSet)
        lCharSet = lFontSet
        th = myStyle.CurTextH
        ' The line runs from the current x to the right margin, or across the current cell.
        alX1 = CurX
        alX2 = xPgMax
        ' Inside a table, the line ends at the next column's edge; in the last column, as outside
        ' a table, it runs to the right margin.
        If fInTable And lCurCol < lCol And UBound(CurCellX, 1) > lCurCol Then
            alX2 = xInsPg + CurCellX(lCurCol + 1)
        End If
        alDx = alX2 - alX1
        ' Text items are sized as a scale of the initial text height, as in the SVG import.
        sInitHeight = oCyrazo.GetCyrazoProperty(CyrazoProp.TextInitHeight_p)
        If sInitHeight <= 0 Then sInitHeight = 0.3!
        ' For example, th 0.6 with an initial height of 0.3 gives a scale of 2. A property of 0 or
        ' less counts as 0.3.
        sScale = th / sInitHeight
        sKeno = " "
        ' Leading blanks stay on the first line as indentation.
        sLeftKena = Left(sText, Len(sText) - Len(LTrim(sText)))
        ' Words are the blank-separated tokens of the text after its indentation, and sKeno is the
        ' separator used to join them again.
        lMax = LibGen.GetToken(LTrim(sText), sArr1, sKeno)
        ' lParLines counts the lines placed so far, and PlaceLine uses it to put each new line one
        ' step lower.
        lParLines = 0
        sText1 = sLeftKena
        For lCnt = 1 To lMax
            sOldText1 = sText1
            ' While the line holds only indentation, the word is joined without an extra blank.
            If Len(Trim(sText1)) = 0 Then
                sText1 = sText1 & sArr1(lCnt)
            Else
                sText1 = sText1 & sKeno & sArr1(lCnt)
            End If
            ' A word that does not fit starts a new line, unless it is the first of its line.
            If Len(Trim(sOldText1)) <> 0 AndAlso GetTextDxDy(sText1, sFontName, myStyle.CurPixH, xD, yD, 0, myStyle.fBold, fItalic, fUnderline, fStrikeOut, lCharSet) AndAlso xD > alDx Then
                PlaceLine(sOldText1, myStyle, iFont, sFontName, lCharSet, xD, yD, sX, alX1, alDx, th, sScale, lParLines, ParSpace, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut)
                ' The word that overflowed opens the next line, without the indentation.
                sText1 = sArr1(lCnt)
            End If
        Next
        ' The final partial line is placed unless it is blank.
        If Len(Trim(sText1)) <> 0 Then
            PlaceLine(sText1, myStyle, iFont, sFontName, lCharSet, xD, yD, sX, alX1, alDx, th, sScale, lParLines, ParSpace, CurY, x1, y1, zIns, vItemProperties, iLayer, fItalic, fUnderline, fStrikeOut)
        End If
        ' An all-blank paragraph still counts as one line, so the following NextPar leaves an
        ' empty line.
        If lParLines = 0 Then lParLines = 1
        If fInTable Then
            CurY = CurY - lParLines * (th + ParSpace)
            If LastY > CurY Then LastY = CurY
            ' Reset so that a later NextPar within the same cell moves by one line only.
            lParLines = 1
        End If
    End Sub

    ''' <summary>
    ''' Adds line lParLines + 1 of a paragraph below CurY, aligned as myStyle says in the width alDx
    ''' from alX1, and counts it.
    ''' </summary>
    Private Sub PlaceLine(ByRef sLine As String, ByRef myStyle As RtfStyle, ByRef iFont As Short, ByRef sFontName As String, ByRef lCharSet As Integer, ByRef xD As Single, ByRef yD As Single, ByRef sX As Single, ByRef alX1 As Single, ByRef alDx As Single, ByRef th As Single, ByRef sScale As Single, ByRef lParLines As Single, ByRef ParSpace As Single, ByRef CurY As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef zIns As Single, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean)
        Dim iColor As Short = -1
        ' Unmeasured text (no font on this device) is placed as if it were as wide as the space.
        sX = alDx
        If GetTextDxDy(sLine, sFontName, myStyle.CurPixH, xD, yD, 0, myStyle.fBold, fItalic, fUnderline, fStrikeOut, lCharSet) Then sX = xD
        x1 = alX1
        ' Center alignment puts half the spare width on each side; for example, alDx 100 and sX 40
        ' give x1 = alX1 + 30. Right alignment gives alX1 + 60, and any other alignment starts at
        ' alX1.
        If myStyle.CurAlign = CyrazoAlignConstants.Center_a Then
            x1 = alX1 + (alDx - sX) / 2
        ElseIf myStyle.CurAlign = CyrazoAlignConstants.Right_a Then
            x1 = alX1 + alDx - sX
        End If
        ' For the first line (lParLines 0), y1 is one text height below CurY, and it moves th +
        ' ParSpace lower for each line already placed. With th 4 and ParSpace 0.1, the second line
        ' gets CurY - 8.1.
        y1 = CurY - th - lParLines * (th + ParSpace)
        ' The item is sized by sScale rather than by th, and it takes the style's bold flag and
        ' the import's italic, underline and strike-out flags.
        oCyrazo.Add_Text(sLine, x1, y1, zIns, vItemProperties, sScale, iFont, 0, iColor, iColor, iColor, iLayer, myStyle.fBold, fItalic, fUnderline, fStrikeOut, lCharSet)
        lParLines = lParLines + 1
    End Sub

    ''' <summary>
    ''' Appends one character at index lCountChr + 1, so index 0 is never filled, and copies the
    ''' current style fields into it. The buffer is the only record of the formatting at each
    ''' character when WritePar later draws it.
    ''' </summary>
    Private Sub AddChr(ByRef lCountChr As Integer, ByRef MyRtfChr() As RtfChr, ByRef bChr As Byte, ByRef CurFontNumber As Short, ByRef fBold As Boolean, ByRef CurTextH As Single, ByRef CurPixH As Integer, ByRef CurAlign As CyrazoAlignConstants)
        lCountChr = lCountChr + 1
        ReDim Preserve MyRtfChr(lCountChr)
        MyRtfChr(lCountChr).AsciiChr = bChr
        MyRtfChr(lCountChr).RtfStyleChr.CurFontNumber = CurFontNumber
        MyRtfChr(lCountChr).RtfStyleChr.fBold = fBold
        MyRtfChr(lCountChr).RtfStyleChr.CurTextH = CurTextH
        MyRtfChr(lCountChr).RtfStyleChr.CurPixH = CurPixH
        MyRtfChr(lCountChr).RtfStyleChr.CurAlign = CurAlign
    End Sub

    ''' <summary>
    ''' Advances to the next page and puts the cursor at its top-left margin corner. Pages stack
    ''' downward from yIns by whole page heights, so page 3 starts two page heights below yIns.
    ''' xPgMin to xPgMax and yPgMin to yPgMax bound the area inside the margins, and xInsPg becomes
    ''' the x that line starts return to.
    ''' </summary>
    Private Sub NextPage(ByRef lCurrentPage As Integer, ByRef CurX As Single, ByRef CurY As Single, ByRef xIns As Single, ByRef yIns As Single, ByRef lPageHeight As Integer, ByRef lPageWidth As Integer, ByRef xPgMin As Single, ByRef yPgMin As Single, ByRef xPgMax As Single, ByRef yPgMax As Single, ByRef lMarginLeft As Integer, ByRef lMarginRight As Integer, ByRef lMarginTop As Integer, ByRef lMarginBottom As Integer, ByRef xInsPg As Single)
        lCurrentPage = lCurrentPage + 1
        CurX = xIns
        CurY = yIns - (lCurrentPage - 1) * TwipsToSingle(lPageHeight)
        xPgMin = CurX + TwipsToSingle(lMarginLeft)
        xPgMax = CurX + TwipsToSingle(lPageWidth) - TwipsToSingle(lMarginRight)
        yPgMin = CurY - TwipsToSingle(lPageHeight) + TwipsToSingle(lMarginBottom)
        yPgMax = CurY - TwipsToSingle(lMarginTop)
        CurX = CurX + TwipsToSingle(lMarginLeft)
        CurY = CurY - TwipsToSingle(lMarginTop)
        xInsPg = CurX
    End Sub

    ''' <summary>
    ''' Doubles every &lt; and &gt;; for example, "a&lt;b" becomes "a&lt;&lt;b". The string is
    ''' passed ByVal, so the caller's copy is unchanged.
    ''' </summary>
    Private Function ReplacePar(ByVal sString As String) As String
        LibGen.Replacement(sString, "<", "<<")
        LibGen.Replacement(sString, ">", ">>")
        ReplacePar = sString
    End Function

    ''' <summary>
    ''' Turns a \'hh escape into its byte from the hex digits at characters 3 and 4; for example,
    ''' \'4a gives 4 * 16 + 10 = 74. A one-character code gives that character's code, and anything
    ''' else returns 0.
    ''' </summary>
    Private Function GetLetter(ByRef sCode As String) As Byte
        Dim iHigh As Short
        Dim iLow As Short
        If modUpgradeFunctions.InStr(sCode, "\'") <> 0 Then
            iHigh = CShort(Val("&H" & Mid(sCode, 3, 1)))
            iLow = CShort(Val("&H" & Mid(sCode, 4, 1)))
            GetLetter = CByte(iHigh * 16 + iLow)
        ElseIf Len(sCode) = 1 Then
            GetLetter = CByte(LibMath.Asc(sCode))
        End If
    End Function

    ''' <summary>
    ''' Searches the RTF font table in order for the font number lRtfFont. A match returns the
    ''' drawing font index and sets the face name and charset. With no match it returns 1 and leaves
    ''' sCyrazoFontName and lFontSet as they were.
    ''' </summary>
    Private Function GetCyrazoFont(ByRef lRtfFont As Short, ByRef lFontIndexes() As Integer, ByRef lCyrazoFont() As Short, ByRef lMaxFonts As Integer, ByRef sFontNames() As String, ByRef sCyrazoFontName As String, ByRef lFontSets() As Integer, ByRef lFontSet As Integer) As Short
        Dim i As Integer
        For i = 1 To lMaxFonts
            If lFontIndexes(i) = lRtfFont Then
                GetCyrazoFont = lCyrazoFont(i)
                sCyrazoFontName = sFontNames(i)
                lFontSet = lFontSets(i)
                Exit Function
            End If
        Next
        GetCyrazoFont = 1
    End Function

    ''' <summary>
    ''' Converts twips to drawing units: twips / 1440 gives inches, which are multiplied by 254 /
    ''' PrintUnit_MM_p. With that property at 10, 1440 twips give 25.4 and 720 twips give 12.7.
    ''' </summary>
    Private Function TwipsToSingle(ByRef lTwips As Integer) As Single
        TwipsToSingle = lTwips / 1440 * (254 / oCyrazo.GetCyrazoProperty(CyrazoProp.PrintUnit_MM_p))
    End Function

    ''' <summary>
    ''' Accepts only text that begins exactly with {\rtf1\ at its first character, so leading blanks
    ''' or another version number fail.
    ''' </summary>
    Private Function IsRtfCode(ByRef sRTFcode As String) As Boolean
        If modUpgradeFunctions.InStr(sRTFcode, "{\rtf1\") = 1 Then
            IsRtfCode = True
        End If
    End Function

    ''' <summary>
    ''' Finds sFrace from pStart and reads the text after it up to the nearest {, \ or }, or to the
    ''' end. When that text fails fNumeric, the search resumes one character further on. For
    ''' example, searching "\f" in "\fs24\f2 " rejects "s24" and returns 2. The result is Val's
    ''' Double in an Object, or Nothing when no number is found, which CInt turns into 0.
    ''' </summary>
    Private Function GetValue(ByVal sRTFcode As String, ByRef sFrace As String, Optional ByRef pStart As Integer = 1) As Object
        Dim lStart As Integer
        Dim lPos As Integer
        Dim lEnd As Integer
        Dim lBack As Integer
        Dim lClose As Integer
        Dim sNum As String
        lStart = pStart
        Do
            lPos = modUpgradeFunctions.InStr(lStart, sRTFcode, sFrace)
            If lPos = 0 Then Exit Do
            lPos = lPos + Len(sFrace)
            If lPos > Len(sRTFcode) Then Exit Do
            lEnd = modUpgradeFunctions.InStr(lPos, sRTFcode, "{")
            lBack = modUpgradeFunctions.InStr(lPos, sRTFcode, "\")
            lClose = modUpgradeFunctions.InStr(lPos, sRTFcode, "}")
            If lEnd = 0 Then
                lEnd = Len(sRTFcode) + 1
            End If
            If lBack = 0 Then
                lBack = Len(sRTFcode) + 1
            End If
            If lClose = 0 Then
                lClose = Len(sRTFcode) + 1
            End If
            If lBack < lEnd And lBack < lClose Then
                lEnd = lBack
            ElseIf lClose < lEnd And lClose < lBack Then
                lEnd = lClose
            End If
            sNum = Mid(sRTFcode, lPos, lEnd - lPos)
            If fNumeric(sNum) Then
                GetValue = Val(Mid(sRTFcode, lPos, lEnd - lPos))
                Exit Do
            End If
            lStart = lPos + 1
        Loop
    End Function

    ''' <summary>
    ''' A string counts as numeric when Val's value formats back to the trimmed string. For example,
    ''' "24" and " -360 " pass, while "024" and "24 Hello" fail because their formatted value is
    ''' "24".
    ''' </summary>
    Private Function fNumeric(ByRef sString As String) As Boolean
        If VB6.Format(Val(sString)) = Trim(sString) Then
            fNumeric = True
        End If
    End Function

    ''' <summary>
    ''' Takes the first \fs anywhere in the text, header included, or 0 when there is none.
    ''' </summary>
    Private Function GetDefaultFontSize(ByRef sRTFcode As String) As Integer
        GetDefaultFontSize = CInt(GetValue(sRTFcode, "\fs"))
    End Function

    ''' <summary>
    ''' Takes the \deff number, or 0 when absent, which also matches a font numbered 0.
    ''' </summary>
    Private Function GetDefaultFontNumber(ByRef sRTFcode As String) As Integer
        GetDefaultFontNumber = CInt(GetValue(sRTFcode, "\deff"))
    End Function

    ''' <summary>
    ''' Paper height in twips from \paperh, or 0 when absent.
    ''' </summary>
    Private Function GetPageHeight(ByRef sRTFcode As String) As Integer
        GetPageHeight = CInt(GetValue(sRTFcode, "\paperh"))
    End Function

    ''' <summary>
    ''' Paper width in twips from \paperw, or 0 when absent.
    ''' </summary>
    Private Function GetPageWidth(ByRef sRTFcode As String) As Integer
        GetPageWidth = CInt(GetValue(sRTFcode, "\paperw"))
    End Function

    ''' <summary>
    ''' Left margin in twips from \margl, or 0 when absent; the right, top and bottom margins below
    ''' work the same way.
    ''' </summary>
    Private Function GetMarginLeft(ByRef sRTFcode As String) As Integer
        GetMarginLeft = CInt(GetValue(sRTFcode, "\margl"))
    End Function

    Private Function GetMarginRight(ByRef sRTFcode As String) As Integer
        GetMarginRight = CInt(GetValue(sRTFcode, "\margr"))
    End Function

    Private Function GetMarginTop(ByRef sRTFcode As String) As Integer
        GetMarginTop = CInt(GetValue(sRTFcode, "\margt"))
    End Function

    Private Function GetMarginBottom(ByRef sRTFcode As String) As Integer
        GetMarginBottom = CInt(GetValue(sRTFcode, "\margb"))
    End Function

    Private Function GetdefTab(ByRef sRTFcode As String) As Integer
        GetdefTab = CInt(GetValue(sRTFcode, "\deftab"))
    End Function

    ''' <summary>
    ''' Counts \page occurrences plus one, so two page breaks give 3; each search restarts just past
    ''' the previous match.
    ''' </summary>
    Private Function GetMaxPages(ByRef sRTFcode As String) As Integer
        Dim lPages As Integer
        Dim sPage As String
        Dim lPos As Integer
        Dim lStart As Integer
        lPages = 1
        sPage = "\page"
        lPos = 1
        lStart = 1
        Do While lPos <> 0
            lPos = modUpgradeFunctions.InStr(lStart, sRTFcode, sPage)
            If lPos <> 0 Then
                lStart = lPos + Len(sPage)
                lPages = lPages + 1
            End If
        Loop
        GetMaxPages = lPages
    End Function

    ''' <summary>
    ''' Reads the color table into lRTFColors(1..count) and returns the count, or 0 when there is no
    ''' table. The entry before the first semicolon is skipped because the search text ends with
    ''' that semicolon. Each remaining entry must split into exactly three backslash parts, and
    ''' other entries are skipped.
    ''' </summary>
    Private Function GetRTFColors(ByRef sRTFcode As String, ByRef lRTFColors() As Integer) As Integer
        Dim iRed As Short
        Dim iGreen As Short
        Dim iBlue As Short
        Dim lColor As Integer
        Dim sFind As String
        Dim sTable As String
        Dim lStart As Integer
        Dim lEnd As Integer
        Dim sColors() As String
        Dim sParts() As String
        Dim k As Integer
        Dim lCount As Integer
        sFind = "{\colortbl;"
        lStart = modUpgradeFunctions.InStr(sRTFcode, sFind)
        If lStart <> 0 Then
            lStart = lStart + Len(sFind) - 1
            sFind = ";}"
            lEnd = modUpgradeFunctions.InStr(lStart, sRTFcode, sFind)
            If lEnd <> 0 Then
                sTable = Mid(sRTFcode, lStart + 1, lEnd - lStart - 1)
                ' For example, {\colortbl;\red255\green0\blue0;} gives the table text
                ' \red255\green0\blue0. Dropping its leading backslash leaves red255\green0\blue0,
                ' whose three parts give RGB(255, 0, 0).
                For k = 1 To LibGen.GetToken(sTable, sColors, ";")
                    sColors(k) = Mid(sColors(k), 2, Len(sColors(k)) - 1)
                    If LibGen.GetToken(sColors(k), sParts, "\") = 3 Then
                        iRed = CShort(GetValue(sParts(1), "red"))
                        iGreen = CShort(GetValue(sParts(2), "green"))
                        iBlue = CShort(GetValue(sParts(3), "blue"))
                        lColor = RGB(iRed, iGreen, iBlue)
                        lCount = lCount + 1
                        ReDim Preserve lRTFColors(lCount)
                        lRTFColors(lCount) = lColor
                    End If
                Next
                GetRTFColors = lCount
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the RTF font table. lFontIndexes holds each entry's RTF number, sFontNames and
    ''' lFontSets hold its face and charset, and lCyrazoFont holds its index in the drawing's font
    ''' list. Faces not already in that list are appended and written back with SetFonts, so the
    ''' drawing's fonts can grow. Returns the 1-based entry count, or 0 when there is no font table.
    ''' </summary>
    Private Function GetRTFFonts(ByRef sRTFcode As String, ByRef lFontIndexes() As Integer, ByRef sFontNames() As String, ByRef lFontSets() As Integer, ByRef lCyrazoFont() As Short) As Integer
        Dim sFind As String
        Dim sTable As String
        Dim lStart As Integer
        Dim lEnd As Integer
        Dim sFontDefs() As String
        Dim sParts() As String
        Dim iDef As Integer
        Dim lPartCnt As Integer
        Dim iPart As Integer
        Dim lIndex As Integer
        Dim lBlank As Integer
        Dim sName As String
        Dim lCharSet As Integer
        Dim lCount As Integer
        Dim sFonts() As String
        Dim lCharSets() As Integer
        Dim iFonts As Short
        Dim iAv As Short
        ' The arrays have room for 247 entries while reading and are cut to the real count once
        ' the table is parsed.
        ReDim lFontIndexes(247)
        ReDim sFontNames(247)
        ReDim lFontSets(247)
        ReDim lCyrazoFont(247)
        If Len(sRTFcode) <> 0 Then
            iFonts = oCyrazo.GetFonts(sFonts, lCharSets)
            ' Blank slots in the drawing's list (charset -1 with an empty name) take the drawing's
            ' current font for matching, and SetFonts writes them back that way.
            For iAv = 1 To iFonts
                If lCharSets(iAv) = -1 And Trim(sFonts(iAv)) = vbNullString Then
                    lCharSets(iAv) = oCyrazo.FontCharset
                    sFonts(iAv) = oCyrazo.FontName
                End If
            Next
            ' The table runs from the first {\fonttbl{ to the first ;}} after it. It is split on
            ' {\f, and the loop skips the first piece.
            sFind = "{\fonttbl{"
            lStart = modUpgradeFunctions.InStr(sRTFcode, sFind)
            If lStart <> 0 Then
                lStart = lStart + Len(sFind) - 1
                sFind = ";}}"
                lEnd = modUpgradeFunctions.InStr(lStart, sRTFcode, sFind)
                If lEnd <> 0 Then
                    lEnd = lEnd + 2
                    sTable = Mid(sRTFcode, lStart, lEnd - lStart)
                    For iDef = 2 To LibGen.GetToken(sTable, sFontDefs, "{\f")
                        LibGen.Replacement(sFontDefs(iDef), ";}", vbNullString)
                        sFontDefs(iDef) = Trim(sFontDefs(iDef))
                        If sFontDefs(iDef) <> vbNullString Then
                            lPartCnt = LibGen.GetToken(sFontDefs(iDef), sParts, "\")
                            lIndex = -1
                            lCharSet = 0
                            sName = vbNullString
                            ' Within an entry, the second backslash piece gives the font number
                            ' from its second character on, the last piece gives the face name,
                            ' and any piece containing fcharset gives the charset.
                            For iPart = 2 To lPartCnt
                                If iPart = 2 Then
                                    lIndex = CInt(Val(Mid(sParts(iPart), 2, Len(sParts(iPart)) - 1)))
                                ElseIf iPart = lPartCnt Then
                                    ' A blank is forced after a pitch word so the face name can be
                                    ' taken after the first blank; for example, "fprq2 MyFace"
                                    ' yields MyFace after trimming. When the piece has no blank,
                                    ' the whole piece is the name.
                                    LibGen.Replacement(sParts(iPart), "fprq0", "fprq0 ")
                                    LibGen.Replacement(sParts(iPart), "fprq1", "fprq1 ")
                                    LibGen.Replacement(sParts(iPart), "fprq2", "fprq2 ")
                                    lBlank = modUpgradeFunctions.InStr(sParts(iPart), " ")
                                    If lBlank = 0 Then
                                        lBlank = 1
                                    End If
                                    sName = Mid(sParts(iPart), lBlank, Len(sParts(iPart)) - lBlank + 1)
                                ElseIf modUpgradeFunctions.InStr(sParts(iPart), "fcharset") <> 0 Then
                                    LibGen.Replacement(sParts(iPart), "fcharset", vbNullString)
                                    lCharSet = CInt(Val(sParts(iPart)))
                                End If
                            Next
                            ' Entries without a number or a name are dropped, and entries past 247
                            ' are counted but not stored.
                            If Not (lIndex = -1) And sName <> vbNullString Then
                                lCount = lCount + 1
                                If lCount <= 247 Then
                                    lFontIndexes(lCount) = lIndex
                                    sFontNames(lCount) = Trim(sName)
                                    lFontSets(lCount) = lCharSet
                                    lCyrazoFont(lCount) = -1
                                    For iAv = 1 To iFonts
                                        ' A match needs both the same charset and the same name.
                                        If lFontSets(lCount) = lCharSets(iAv) And sFontNames(lCount) = sFonts(iAv) Then
                                            lCyrazoFont(lCount) = iAv
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                    ReDim Preserve lFontIndexes(lCount)
                    ReDim Preserve sFontNames(lCount)
                    ReDim Preserve lFontSets(lCount)
                    ReDim Preserve lCyrazoFont(lCount)
                    ' Unmatched entries are appended to the drawing's list while it holds at most
                    ' 247 fonts; beyond that they fall back to drawing font 1.
                    For iAv = 1 To CShort(lCount)
                        If lCyrazoFont(iAv) = -1 Then
                            iFonts = iFonts + 1
                            If iFonts <= 247 Then
                                ReDim Preserve sFonts(iFonts)
                                ReDim Preserve lCharSets(iFonts)
                                sFonts(iFonts) = sFontNames(iAv)
                                lCharSets(iFonts) = lFontSets(iAv)
                                lCyrazoFont(iAv) = iFonts
                            Else
                                lCyrazoFont(iAv) = 1
                            End If
                        End If
                    Next
                    oCyrazo.SetFonts(sFonts, lCharSets)
                    GetRTFFonts = lCount
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Measures sText in drawing units through GDI. The pixel height is multiplied by 10 before the
    ''' font is created and the result is divided by 10, so 14 pixels are measured with a 140-pixel
    ''' font. The width follows the drawing's width-to-height factor, and the weight is 800 for bold
    ''' and 600 otherwise. Returns False and leaves xD and yD unchanged when measuring fails.
    ''' </summary>
    Private Function GetTextDxDy(ByRef sText As String, ByRef sFontName As String, ByVal TxtHeight As Integer, ByRef xD As Single, ByRef yD As Single, Optional ByRef TxtEscapement As Integer = 0, Optional ByRef fBold As Boolean = False, Optional ByRef fItalic As Boolean = False, Optional ByRef fUnderline As Boolean = False, Optional ByRef fStrikeOut As Boolean = False, Optional ByRef lCharSet As Integer = 0) As Boolean
        Dim hDC As Integer
        Dim dX As Integer
        Dim dY As Integer
        Dim TxtWeight As Integer
        Dim TxtWidth As Integer
        TxtHeight = TxtHeight * 10
        TxtWidth = CInt(oCyrazo.GetCyrazoProperty(CyrazoProp.TextWidthToHeightFactor_p) * TxtHeight)
        If fBold Then
            TxtWeight = 800
        Else
            TxtWeight = 600
        End If
        hDC = CInt(oCyrazo.hDC)
        If mTextDxDy(hDC, sText, sFontName, TxtHeight, TxtWidth, TxtEscapement, TxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, dX, dY) Then
            ' Pixels become twips through the screen's twips per pixel and then drawing units
            ' through TwipsToSingle.
            xD = TwipsToSingle(CInt(dX * VB6.TwipsPerPixelX())) / 10
            yD = TwipsToSingle(CInt(dY * VB6.TwipsPerPixelY())) / 10
            GetTextDxDy = True
        End If
    End Function

    ''' <summary>
    ''' Creates a GDI font from the parameters, selects it into hDC and measures sText in pixels
    ''' into dX and dY. It then reselects the old font and deletes the new one. Returns False when
    ''' the name or text is empty, the font cannot be created, GetTextExtentPoint32 does not return
    ''' 1, or an error is raised.
    ''' </summary>
    Private Function mTextDxDy(ByRef hDC As Integer, ByRef sText As String, ByRef sFontName As String, ByRef TxtHeight As Integer, ByRef TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef dX As Integer, ByRef dY As Integer) As Boolean
        Dim tLogFont As LibApi.LOGFONT
        Dim tSize As Win.Size
        Dim hOldFont As Integer
        Dim bFace() As Byte
        Dim i As Integer
        Dim hFont As Integer
        On Error GoTo ErrHandler
        dX = 0
        dY = 0
        If Len(sFontName) = 0 OrElse Len(sText) = 0 Then
            Exit Function
        End If
        tLogFont.lfHeight = TxtHeight
        tLogFont.lfWidth = TxtWidth
        tLogFont.lfEscapement = TxtEscapement
        tLogFont.lfWeight = TxtWeight
        If fItalic Then
            tLogFont.lfItalic = 1
        End If
        If fUnderline Then
            tLogFont.lfUnderline = 1
        End If
        If fStrikeOut Then
            tLogFont.lfStrikeOut = 1
        End If
        tLogFont.lfOutPrecision = OUT_DEFAULT_PRECIS
        tLogFont.lfClipPrecision = 0
        tLogFont.lfQuality = DEFAULT_QUALITY
        tLogFont.lfPitchAndFamily = DEFAULT_PITCH Or FF_DONTCARE
        ' A charset of -1 means unset and is sent to GDI as DEFAULT_CHARSET.
        If lCharSet = -1 Then
            tLogFont.lfCharSet = DEFAULT_CHARSET
        Else
            tLogFont.lfCharSet = CByte(lCharSet)
        End If
        ' The face name is written as single-byte characters followed by a zero byte into the 32
        ' face fields; bytes beyond the 32nd are not copied.
        bFace = modUpgradeFunctions.StrConv(sFontName & LibMath.Chr(0), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
        For i = 0 To UBound(bFace, 1)
            Select Case i
                Case 0
                    tLogFont.lfFacename0 = bFace(i)
                Case 1
                    tLogFont.lfFacename1 = bFace(i)
                Case 2
                    tLogFont.lfFacename2 = bFace(i)
                Case 3
                    tLogFont.lfFacename3 = bFace(i)
                Case 4
                    tLogFont.lfFacename4 = bFace(i)
                Case 5
                    tLogFont.lfFacename5 = bFace(i)
                Case 6
                    tLogFont.lfFacename6 = bFace(i)
                Case 7
                    tLogFont.lfFacename7 = bFace(i)
                Case 8
                    tLogFont.lfFacename8 = bFace(i)
                Case 9
                    tLogFont.lfFacename9 = bFace(i)
                Case 10
                    tLogFont.lfFacename10 = bFace(i)
                Case 11
                    tLogFont.lfFacename11 = bFace(i)
                Case 12
                    tLogFont.lfFacename12 = bFace(i)
                Case 13
                    tLogFont.lfFacename13 = bFace(i)
                Case 14
                    tLogFont.lfFacename14 = bFace(i)
                Case 15
                    tLogFont.lfFacename15 = bFace(i)
                Case 16
                    tLogFont.lfFacename16 = bFace(i)
                Case 17
                    tLogFont.lfFacename17 = bFace(i)
                Case 18
                    tLogFont.lfFacename18 = bFace(i)
                Case 19
                    tLogFont.lfFacename19 = bFace(i)
                Case 20
                    tLogFont.lfFacename20 = bFace(i)
                Case 21
                    tLogFont.lfFacename21 = bFace(i)
                Case 22
                    tLogFont.lfFacename22 = bFace(i)
                Case 23
                    tLogFont.lfFacename23 = bFace(i)
                Case 24
                    tLogFont.lfFacename24 = bFace(i)
                Case 25
                    tLogFont.lfFacename25 = bFace(i)
                Case 26
                    tLogFont.lfFacename26 = bFace(i)
                Case 27
                    tLogFont.lfFacename27 = bFace(i)
                Case 28
                    tLogFont.lfFacename28 = bFace(i)
                Case 29
                    tLogFont.lfFacename29 = bFace(i)
                Case 30
                    tLogFont.lfFacename30 = bFace(i)
                Case 31
                    tLogFont.lfFacename31 = bFace(i)
            End Select
        Next
        hFont = CreateFontIndirect(tLogFont)
        If hFont = 0 Then
            Exit Function
        End If
        ' The previous font is kept so it can be selected again before the new font is deleted,
        ' because GDI must not delete a font that is still selected into a device context.
        hOldFont = CInt(LibApi.SelectObject(CType(hDC, IntPtr), CType(hFont, IntPtr)))
        If GetTextExtentPoint32(hDC, sText, Len(sText), tSize) = 1 Then
            mTextDxDy = True
            dX = tSize.cx
            dY = tSize.cy
        End If
        LibApi.SelectObject(CType(hDC, IntPtr), CType(hOldFont, IntPtr))
        LibApi.DeleteObject(CType(hFont, IntPtr))
        Exit Function
ErrHandler:
        If hFont <> 0 Then
            LibApi.DeleteObject(CType(hFont, IntPtr))
        End If
    End Function

    ''' <summary>
    ''' Removes every {\* group together with its nested groups. Starting from the first occurrence,
    ''' the end is extended to each following } until howmanyinstr reports equal counts of { and }
    ''' in the span. For example, in {\*\x{y}z} the first candidate ends after {y} and is
    ''' unbalanced, and the next ends at the final }, which balances. If no balancing } exists, the
    ''' method stops and leaves the rest unchanged.
    ''' </summary>
    Private Sub ReplacementUnknown(ByRef sRTFcode As String)
        Dim sngOpen As Single
        Dim sngClose As Single
        Dim sStart As String
        Dim sEnd As String
        Dim lStart As Integer
        Dim lFrom As Integer
        Dim lEnd As Integer
        Dim sGroup As String
        sStart = "{\*"
        sEnd = "}"
        Do
            lStart = modUpgradeFunctions.InStr(sRTFcode, sStart)
            If lStart = 0 Then Exit Do
            lFrom = lStart + 1
            Do
                lEnd = modUpgradeFunctions.InStr(lFrom, sRTFcode, sEnd)
                If lEnd = 0 Then Exit Sub
                sGroup = Mid(sRTFcode, lStart, lEnd - lStart + 1)
                LibGen.howmanyinstr(sGroup, "{", sngOpen)
                LibGen.howmanyinstr(sGroup, "}", sngClose)
                If sngOpen = sngClose Then Exit Do
                lFrom = lEnd + 1
            Loop
            ' The group text is replaced with nothing and the search restarts from the beginning,
            ' so the loop ends once no {\* remains.
            LibGen.Replacement(sRTFcode, sGroup, vbNullString)
        Loop
    End Sub

End Class

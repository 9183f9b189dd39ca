Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Partial Friend Class cModSxd2

    Private Structure avFastRec
        Dim FastId As Short
        Dim FastLen As Integer
        Dim FastCount As Integer
        Dim FastMemType As Integer 'Cyrazo 4.04
        Dim FastMemHandle As Integer
    End Structure

    Public Function GetCyrazoText(sText As String, ByRef TStyle As Short) As CyrazoText_t
        Dim t As CyrazoText_t
        Dim sFont As String
        Dim fItalic As Boolean, fUnderline As Boolean, fStrikeOut As Boolean, fBold As Boolean
        Dim lCharSet As Integer, nNumber As Single, sCaptionText As String
        Dim lTextStream As Integer

        If Len(sText) = 0 Then Exit Function
        If Not prgGlobals.oModCyrazo.Item(avIndex).GiveMeTextAsciiFile(sText, sCaptionText, TStyle, sFont, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, lTextStream, 0) Then
            ' And does not short-circuit, so CurrentApiTextParam always runs and fills the font
            ' fields whatever the language.
            If CurrentApiTextParam(TStyle, sFont, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, avIndex) And prgGlobals.oProp.Item(avIndex).Language = 30 Then Call wingreek(sText)
        End If
        ' A nonzero lTextStream is the position where hex-coded text starts. Only the part from
        ' there on is decoded, and a position past the end returns an empty result.
        If lTextStream Then
            If Len(sText) - lTextStream + 1 > 0 Then
                sText = TextFromUnicodeHex(Right(sText, Len(sText) - lTextStream + 1))
            Else
                Exit Function
            End If
        End If
        ' Lines are counted before the trailing CR is removed; text without any CR counts as one
        ' line.
        HowManyInStr(sText, Chr(13), nNumber)
        If nNumber = 0 Then nNumber = 1
        If Len(sText) Then If Right(sText, 1) = Chr(13) Then sText = Mid(sText, 1, Len(sText) - 1)
        With t
            ' Assigned before the CRs are replaced, so Text_t keeps its inner line breaks.
            .Text_t = sText
            .fBold_t = fBold
            .fItalic_t = fItalic
            .fUnderline_t = fUnderline
            .fStrikeOut_t = fStrikeOut
            .lCharSet_t = lCharSet
            .FontNumber_t = TStyle
            .lTextLines = nNumber
            Replacement(sText, Chr(13), vbNullString)
            .lTextChars = Len(sText)
        End With
        GetCyrazoText = t
    End Function

    Sub DxfStyles(ByRef dxffl As Short)

        Dim i As Integer
        Dim L As Integer
        Dim z As Single
        Dim SpecLine As String
        Dim Ptr As Short
        Dim Ke As String
        Dim Font As String
        Dim nIndex As Short
        Dim nFonts As Short
        Dim FontArray() As String


        ' set the styles from available styles
        ' if style  0 exist then dxfstyle name (if exist)
        ' else this is the case of original ltypes
        ' that is move from first available one to
        ' the assigned one. This is the case
        If dxffl = 0 Then Exit Sub
        If maxStyle = 0 Then
            Call GetLtype()
            ' With no line types, no LTYPE table is written at all.
            If maxStyle = 0 Then Exit Sub
        End If

        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "TABLE")
        PrintLine(dxffl, "  2")
        PrintLine(dxffl, "LTYPE")

        ' The table handle is fixed at 5, and every record's 330 group points back to it.
        If IsDXF2000 Then
            PrintLine(dxffl, "  5")      'handle follows
            PrintLine(dxffl, "5")  'handle
            PrintLine(dxffl, "330")      'handle follows
            PrintLine(dxffl, "0")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTable")
        End If
        PrintLine(dxffl, " 70")
        ' Maximum number of entries in the table.
        PrintLine(dxffl, "    25")   ' highest

        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "LTYPE")
        If IsDXF2000 Then
            ' Handles continue the shared lDXFHandle counter. The style loop advances it even when
            ' no handle is written.
            lDXFHandle = lDXFHandle + 1
            PrintLine(dxffl, "  5")      'handle follows
            PrintLine(dxffl, Hex(lDXFHandle))      'handle
            PrintLine(dxffl, "330")      'handle follows
            PrintLine(dxffl, "5")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTableRecord")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbLinetypeTableRecord")
            PrintLine(dxffl, "  2")
            PrintLine(dxffl, "ByBlock")
            PrintLine(dxffl, " 70")      'flags (bit coded values):
            '     1 = This is an externally dependent linetype
            '     2 = This is an externally dependent linetype for which an xref has been resolved successfully.
            '    16 = Table entry is referenced.
            '    32 = This entry is external (read-only).
            '    64 = This entry is resolved external reference, or dependent of an external reference (read-only).
            PrintLine(dxffl, "    0")
            PrintLine(dxffl, "  3")
            PrintLine(dxffl, vbNullString)
            PrintLine(dxffl, " 72")
            ' 65 is the character code of 'A', the only alignment the format allows.
            PrintLine(dxffl, "    65")
            PrintLine(dxffl, " 73")   'dash length items
            PrintLine(dxffl, "    0")   'dash length items
            PrintLine(dxffl, " 40")
            PrintLine(dxffl, " 0.0")
            ' with the next group code to add for complex line style
            ' and legacy style of stg file
            ' (Currently only to write Runtime References
            ' assigned to dummy line styles.
            ' Texts are not allowed for the time being

            lDXFHandle = lDXFHandle + 1
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "LTYPE")
            PrintLine(dxffl, "  5")      'handle follows
            PrintLine(dxffl, Hex(lDXFHandle))      'handle
            PrintLine(dxffl, "330")      'handle follows
            PrintLine(dxffl, "5")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTableRecord")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbLinetypeTableRecord")
            PrintLine(dxffl, "  2")
            PrintLine(dxffl, "ByLayer")
            PrintLine(dxffl, " 70")      'flags (bit coded values):
            '     1 = This is an externally dependent linetype
            '     2 = This is an externally dependent linetype for which an xref has been resolved successfully.
            '    16 = Table entry is referenced.
            '    32 = This entry is external (read-only).
            '    64 = This entry is resolved external reference, or dependent of an external reference (read-only).
            PrintLine(dxffl, "    0")
            PrintLine(dxffl, "  3")
            PrintLine(dxffl, vbNullString)
            PrintLine(dxffl, " 72")
            PrintLine(dxffl, "    65")
            PrintLine(dxffl, " 73")   'dash length items
            PrintLine(dxffl, "    0")   'dash length items
            PrintLine(dxffl, " 40")
            PrintLine(dxffl, " 0.0")

            ' with the next group code to add for complex line style
            ' and legacy style of stg file
            ' (Currently only to write Runtime References
            ' assigned to dummy line styles.
            ' Texts are not allowed for the time being

            lDXFHandle = lDXFHandle + 1
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "LTYPE")

            PrintLine(dxffl, "  5")      'handle follows
            PrintLine(dxffl, Hex(lDXFHandle))      'handle
            PrintLine(dxffl, "330")      'handle follows
            PrintLine(dxffl, "5")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTableRecord")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbLinetypeTableRecord")
        End If


        ' In DXF2000 mode this name completes the third LTYPE record opened above, after ByBlock
        ' and ByLayer. Otherwise it completes the record opened at the table start, so CONTINUOUS
        ' is always written, in either mode.
        PrintLine(dxffl, "  2")
        PrintLine(dxffl, "CONTINUOUS")
        PrintLine(dxffl, " 70")      'flags (bit coded values):
        '     1 = This is an externally dependent linetype
        '     2 = This is an externally dependent linetype for which an xref has been resolved successfully.
        '    16 = Table entry is referenced.
        '    32 = This entry is external (read-only).
        '    64 = This entry is resolved external reference, or dependent of an external reference (read-only).
        PrintLine(dxffl, "    0")
        PrintLine(dxffl, "  3")
        PrintLine(dxffl, "Solid line")
        PrintLine(dxffl, " 72")
        PrintLine(dxffl, "    65")
        PrintLine(dxffl, " 73")   'dash length items
        PrintLine(dxffl, "    0")   'dash length items
        PrintLine(dxffl, " 40")
        PrintLine(dxffl, " 0.0")

        ' with the next group code to add for complex line style
        ' and legacy style of stg file
        ' (Currently only to write Runtime References
        ' assigned to dummy line styles.
        ' Texts are not allowed for the time being

        For i = 1 To maxStyle
            lDXFHandle = lDXFHandle + 1
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "LTYPE")
            If IsDXF2000 Then
                PrintLine(dxffl, "  5")      'handle follows
                PrintLine(dxffl, Hex(lDXFHandle))      'handle
                PrintLine(dxffl, "330")      'handle follows
                PrintLine(dxffl, "5")
                PrintLine(dxffl, "100")
                PrintLine(dxffl, "AcDbSymbolTableRecord")
                PrintLine(dxffl, "100")
                PrintLine(dxffl, "AcDbLinetypeTableRecord")
            End If
            PrintLine(dxffl, "  2")
            PrintLine(dxffl, LtypeName(i))
            PrintLine(dxffl, "  70")      'flags (bit coded values):
            '     1 = This is an externally dependent linetype
            '     2 = This is an externally dependent linetype for which an xref has been resolved successfully.
            '    16 = Table entry is referenced.
            '    32 = This entry is external (read-only).
            '    64 = This entry is resolved external reference, or dependent of an external reference (read-only).
            PrintLine(dxffl, "     0")
            PrintLine(dxffl, "  3")
            If oProp.Item(avIndex).IsComplexLineStyle(CShort(i)) Then
                PrintLine(dxffl, LtypeName(i) & " ------------")
            Else
                PrintLine(dxffl, vbNullString)
            End If
            PrintLine(dxffl, "  72")
            PrintLine(dxffl, "     65")
            PrintLine(dxffl, "  73")   'dash length items
            ' Element count of this style; exactly this many 49 groups must follow.
            PrintLine(dxffl, "     " & VB6.Format(lType(i)))   'dash length items
            z = 0
            For L = 1 To lType(i)
                ' Total pattern length is the sum of absolute element lengths times the scale.
                ' Elements 0.5 and -0.25 with scale 2 give 1.0 + 0.5 = 1.5.
                z = z + Math.Abs(LtypNum(i, L) * LtypeScl)
            Next
            PrintLine(dxffl, "  40")
            PrintLine(dxffl, sDxfNumber(z))
            If oProp.Item(avIndex).IsComplexLineStyle(CShort(i)) Then
                SpecLine = oProp.Item(avIndex).GetLineStyle(i)
                SpecLine = Replace(SpecLine, LtypeName(i) & ",", Nothing)
                For L = 1 To lType(i)
                    ' there is not more a segment width for eliminating the ptr = InStr(SpecLine, "[')
                    ' now the shape will define the segment width
                    Ptr = InStr(1, SpecLine, ",")
                    ' Drops the text through the next comma, so SpecLine then begins with whatever
                    ' follows this element's dash length. A leading '[' there marks an embedded
                    ' text or shape.
                    If Ptr > 0 Then SpecLine = Mid(SpecLine, Ptr + 1) ' the new valid string
                    PrintLine(dxffl, "  49")   'dash length items
                    ' Signed length; a negative value is a gap.
                    PrintLine(dxffl, sDxfNumber(LtypNum(i, L) * LtypeScl))   'dash length items
                    ' 0 means a plain dash, 2 a text element, 4 a shape element.
                    PrintLine(dxffl, "  74")   'shape flag: 349.e
                    'string can be e.g L1,-1.0[testostroma'1.2,r=0.0,s=1.0,x=0.0,y=0.0]
                    '                 L1,-1.0[testostroma|1.2,r=0.0,s=1.0,x=0.0,y=0.0]
                    ' for the shape referred to a file before the runtime reference we assume a 
                    ' relative address (actually the shapes data ara always in a scale factor sense
                    ' so different textfiles will have different scales but it does not matter)
                    If Left(SpecLine, 1) <> "[" Then
                        PrintLine(dxffl, "     0")   'shape flag: 349.e

                    Else
                        If Mid(SpecLine, 2, 1) = "'" Then
                            PrintLine(dxffl, "     2") ' the text _shx file
                            PrintLine(dxffl, "  75")
                            PrintLine(dxffl, "     0")
                            PrintLine(dxffl, " 340")  '340 [start, end] (hard pointer) ID/handle of LTYPE in tables section
                            PrintLine(dxffl, "1")
                        Else
                            PrintLine(dxffl, "     4") ' the ttf font 
                            PrintLine(dxffl, "  75")
                            nIndex = InStr(1, SpecLine, "]")
                            ' The font name is the first '|' field inside the bracket.
                            Font = Trim(Split(Mid(SpecLine, 2, nIndex - 2), "|")(0))
                            ' Font numbers are counted only within this call and shared by all
                            ' styles in it. A new name gets the next number from 1; a name AScan
                            ' finds reuses the number it returns.
                            Ptr = AScan(FontArray, Font, Nothing, True)
                            If Ptr = -1 Then
                                nFonts = nFonts + 1
                                If nFonts = 1 Then
                                    ReDim FontArray(1)
                                Else
                                    ReDim Preserve FontArray(nFonts)
                                End If
                                FontArray(nFonts) = Font
                                PrintLine(dxffl, "     " & VB6.Format(nFonts))
                            Else
                                PrintLine(dxffl, "     " & VB6.Format(Ptr))
                            End If
                            PrintLine(dxffl, " 340")  '340 [start, end] (hard pointer) ID/handle of LTYPE in tables section
                            PrintLine(dxffl, Hex(lDXFComplexStyleHandle))
                        End If
                        nIndex = InStr(1, SpecLine, "]")
                        ' The bracket content without the brackets. A missing ']' makes the length
                        ' negative and Mid throws.
                        Ke = Mid(SpecLine, 2, nIndex - 2)
                        PrintLine(dxffl, "  46")
                        ' Missing fields fall back to scale 1.0, rotation 0 and offsets 0.
                        If GetShapeValue(Ke, "S=", z) Then
                            PrintLine(dxffl, sDxfNumber(z))
                        Else
                            PrintLine(dxffl, "1.0")
                        End If
                        PrintLine(dxffl, "  50")
                        If GetShapeValue(Ke, "R=", z) Then       ' rotation
                            PrintLine(dxffl, sDxfNumber(z))
                        Else
                            PrintLine(dxffl, "0.0")
                        End If
                        PrintLine(dxffl, "  44")
                        If GetShapeValue(Ke, "X=", z) Then            ' displacement
                            PrintLine(dxffl, sDxfNumber(z))
                        Else
                            PrintLine(dxffl, "0.0")
                        End If
                        PrintLine(dxffl, "  45")
                        If GetShapeValue(Ke, "Y=", z) Then
                            PrintLine(dxffl, sDxfNumber(z))
                        Else
                            PrintLine(dxffl, "0.0")
                        End If
                        If Mid(SpecLine, 2, 1) = "'" Then

                            ' Only text elements carry a 9 group, even when it is empty.
                            PrintLine(dxffl, "  9")   ' text string
                            If GetShapeText(Ke, Font) Then ' might be a text line in the runtime ref
                                PrintLine(dxffl, Font)   ' text string
                            Else
                                PrintLine(dxffl, vbNullString)   ' text string
                            End If
                        End If
                        Ptr = InStr(1, SpecLine, ",")
                        ' Drops the text through the next comma so the next pass starts at the
                        ' next dash length. The bracket must hold no comma, or the next pass
                        ' starts inside it.
                        If Ptr > 0 Then SpecLine = Mid(SpecLine, Ptr + 1) ' the new valid string
                    End If
                Next
            Else
                For L = 1 To lType(i)
                    PrintLine(dxffl, "  49")   'dash length items
                    PrintLine(dxffl, sDxfNumber(LtypNum(i, L) * LtypeScl))    'dash length items
                    If IsDXF2000 Then
                        PrintLine(dxffl, "  74")   'shape flag: 349.e
                        PrintLine(dxffl, "     0")   'shape flag: 349.e
                    End If
                Next
            End If
        Next

        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "ENDTAB")

    End Sub

    ''' <summary>
    ''' Case-insensitive prefix match on the '|' fields; the first match wins. On no match it
    ''' returns False and leaves Value unchanged. Val turns a non-numeric remainder into 0.
    ''' </summary>
    Private Function GetShapeValue(ByRef sShapeStr As String, ByRef sFindWhat As String, ByRef Value As Single) As Boolean
        Dim sPiece() As String
        Dim j As Short
        sPiece = Split(sShapeStr, "|")
        For j = 0 To UBound(sPiece)
            If Left(UCase(sPiece(j)), Len(sFindWhat)) = UCase(sFindWhat) Then
                Value = Val(Mid(sPiece(j), Len(sFindWhat) + 1))
                GetShapeValue = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' First tries the text between the first two quote signs, taken only if it holds a '|'.
    ''' Otherwise it takes the first '|' field starting with a quote and drops its first and last
    ''' character.
    ''' </summary>
    Private Function GetShapeText(ByRef sShapeStr As String, ByRef sText As String) As Boolean
        Dim sPiece() As String
        Dim j As Short
        sPiece = Split(sShapeStr, "'")
        If UBound(sPiece) > 1 Then
            If InStr(1, sPiece(1), "|") > 0 Then
                sText = sPiece(1)
                GetShapeText = True
                Exit Function
            End If
        End If
        sPiece = Split(sShapeStr, "|")
        For j = 0 To UBound(sPiece)
            If Left(sPiece(j), 1) = "'" Then
                sText = Mid(sPiece(j), 2, Len(sPiece(j)) - 2)  ' delete the ' signs
                GetShapeText = True
                Exit Function
            End If
        Next
    End Function

    Function sLineStyleName(ByRef iStyle As Short) As String
        ' Style 0, or no line types loaded, returns an empty name. Numbers above maxStyle map to
        ' CONTINUOUS.
        If iStyle = 0 Then Exit Function
        If maxStyle = 0 Then
            Call GetLtype()
            If maxStyle = 0 Then Exit Function
        End If
        If iStyle <= maxStyle Then
            sLineStyleName = LtypeName(iStyle)
        Else
            sLineStyleName = "CONTINUOUS"
        End If
    End Function


    Function CreateCircleStr(ByRef fx As Single, ByRef fy As Single, ByRef fz As Single, ByRef r As Single, ByRef nber As Single) As String
        Dim Nt As Single
        Dim i As Short
        Dim Thnew As Single, th8 As Single, z1 As Single, X As Single, Y As Single
        Dim ix As Single, iY As Single

        Nt = oProp.Item(avIndex).CircleSectors
        If Nt = 0 Then Nt = 72  ' the default vb value

        If oProp.Item(avIndex).ArcSegmentsLength Then
            ' The sector count comes from roughly the circumference over the wanted segment
            ' length, then is clamped. With r = 10 and length 5: Int(62.83 / 5) = 12.
            Nt = Int(CSng(6.28318531 * r) / oProp.Item(avIndex).ArcSegmentsLength)
            If Nt < oProp.Item(avIndex).MinCircleSectors Then Nt = oProp.Item(avIndex).MinCircleSectors
            If Nt > oProp.Item(avIndex).MaxCircleSectors Then Nt = oProp.Item(avIndex).MaxCircleSectors
        End If

        ' nber is ByRef, so a caller passing 0 gets back the count used.
        If nber = 0 Then nber = Nt
        ' Degrees per segment, e.g. 72 sectors give 5.
        th8 = 360 / nber
        z1 = fz
        Thnew = 0
        PolarPoint(fx, fy, r, Thnew, ix, iY)
        ' Each segment starts where the last one ended, and the final point at 360 degrees closes
        ' the outline. All points lie at height fz.
        For i = 1 To CShort(nber)
            Thnew = Thnew + th8
            PolarPoint(fx, fy, r, Thnew, X, Y)
            CreateCircleStr = CreateCircleStr & FnMks6(ix, iY, z1, X, Y, z1)
            ix = X
            iY = Y
        Next

    End Function

    ''' <summary>
    ''' Packs a text block into a 1-based array that SetDocumentProperties reads back; index 0 is
    ''' unused. Slots 1-3 hold the position, 4 the page width, 5 the font size, 6-14 the matrix row
    ''' by row, and 15 the style.
    ''' </summary>
    Sub GetDocumentProperties(ByRef xyzAns() As Single, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef xyzp() As Single, ByRef BLKT2(,) As Single, ByRef TStyle As Short)
        ReDim xyzAns(15)
        xyzAns(1) = xyzp(1)
        xyzAns(2) = xyzp(2)
        xyzAns(3) = xyzp(3)
        xyzAns(4) = DocumentBoxPageWidth
        xyzAns(5) = DocumentFontSize
        xyzAns(6) = BLKT2(1, 1)
        xyzAns(7) = BLKT2(1, 2)
        xyzAns(8) = BLKT2(1, 3)
        xyzAns(9) = BLKT2(2, 1)
        xyzAns(10) = BLKT2(2, 2)
        xyzAns(11) = BLKT2(2, 3)
        xyzAns(12) = BLKT2(3, 1)
        xyzAns(13) = BLKT2(3, 2)
        xyzAns(14) = BLKT2(3, 3)
        xyzAns(15) = TStyle
    End Sub
    Sub SetDocumentProperties(ByRef xyzAns() As Single, ByRef oDocument As cRichText, ByRef xyz1() As Single, ByRef DocumentBoxPageWidth As Single, ByRef DocumentFontSize As Single, ByRef xyzp() As Single, ByRef BLKT2(,) As Single, ByRef TStyle As Short)

        Dim iTrans As Short


        xyzp(1) = xyzAns(1)
        xyzp(2) = xyzAns(2)
        xyzp(3) = xyzAns(3)
        oDocument.Text_X = xyzp(1)
        oDocument.Text_Y = xyzp(2)
        oDocument.Text_Z = xyzp(3)
        DocumentBoxPageWidth = xyzAns(4)
        DocumentFontSize = xyzAns(5)
        ' Replaces the caller's array.
        ReDim BLKT2(3, 3)
        BLKT2(1, 1) = xyzAns(6)
        BLKT2(1, 2) = xyzAns(7)
        BLKT2(1, 3) = xyzAns(8)
        BLKT2(2, 1) = xyzAns(9)
        BLKT2(2, 2) = xyzAns(10)
        BLKT2(2, 3) = xyzAns(11)
        BLKT2(3, 1) = xyzAns(12)
        BLKT2(3, 2) = xyzAns(13)
        BLKT2(3, 3) = xyzAns(14)
        ' A style outside 1 to 255, including 0, falls back to 1.
        If xyzAns(15) > 0 And xyzAns(15) <= 255 Then
            TStyle = CShort(xyzAns(15))
        Else
            TStyle = 1
        End If
        MakeTransformationString(BLKT2, iTrans)
        ' Only a result of exactly 1 counts as having a transformation.
        oDocument.bHasTrans = (iTrans = 1)
        ' The document gets its own copy, so later changes to BLKT2 do not reach it.
        oDocument.v_mat3x3 = VB6.CopyArray(BLKT2)
        oDocument.TextStyleIndex = TStyle


        ' Runs last so the border is built from the restored position, width, font size, matrix
        ' and style.
        Call GetDocumentNewBorder(xyz1, DocumentFontSize, DocumentBoxPageWidth, oDocument, avIndex)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Initialize_Renamed()
        ' The index is captured once, when the object is built.
        avIndex = o_index
        oFastMem = New cMemStream
        oFastMem.NumericIndex = 2
    End Sub
    Private Sub Class_Terminate_Renamed()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

End Class

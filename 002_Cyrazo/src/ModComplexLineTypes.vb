' Turns complex line-type definitions into lists of line segments for drawing, and moves their
' embedded shape code bytes to and from a binary shape file. WriteSHXFile gathers the bracketed
' shape entries of every complex style of oProp(avIndex) into an indexed file, and ReadSHXFile
' reads that same layout back to return one shape's name and bytes. DrawComplexLineTypes lays one
' line out along +x from its start point, emitting dashes, dots and gaps from the style text and
' inserting text vectors (GetTextVectors) or shape vectors (GetSHXLines). It then centres the
' pattern and has ApplyFinalLineStyle rotate and scale it. DrawComplexLineTypes sets the module
' field oMath1 on entry and clears it on exit, so ApplyFinalLineStyle, GetSHXLines and
' DiagonalVectorLength only work while it runs; the segment arrays are filled from index 1.
Option Strict Off
Option Explicit On

Imports Cyrazo.avMath
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module ModComplexLineTypes
    ''' <summary>
    ''' Queue state for shape codes 5 and 6 in GetSHXLines; reset to FIFOEmpty at the start of each
    ''' call.
    ''' </summary>
    Private lState As enmFIFOState
    ''' <summary>
    ''' Math helper of the current view, taken from oMath(avIndex) by DrawComplexLineTypes and set
    ''' to Nothing when it returns; the private helpers below call it, so they need that call to be
    ''' under way.
    ''' </summary>
    Private oMath1 As cCyrazoMath
    ''' <summary>
    ''' Returns True only when at least one shape was found and the file exists after writing. An
    ''' empty path returns False without touching disk, while any other path has its old file
    ''' deleted even when no shape is found.
    ''' </summary>
    Public Function WriteSHXFile(ByRef sSHXFile As String, ByRef avIndex As Integer) As Boolean
        Dim b As Short
        Dim cAcadHeader As String
        Dim c As Byte
        Dim I As Byte
        Dim nShapes As Byte
        Dim lShape As Integer
        Dim j As Integer
        Dim lStyle As Integer

        Dim cParts() As String
        Dim cLins() As String

        Dim k As Integer
        Dim aL() As Byte

        Dim aComplex() As Object
        Dim aLineTypes() As String
        Dim aShapeNames() As String
        Dim sParts() As String
        Dim cShapeName As String
        Dim bShped As Boolean

        If Len(sSHXFile) = 0 Then
            Exit Function
        End If

        ' GetLineStyles fills aLineTypes and its result is used as the last index, so style 0 is
        ' included.
        For lStyle = 0 To oProp(avIndex).GetLineStyles(aLineTypes)
            If oProp(avIndex).IsComplexLineStyle(CShort(lStyle)) = True Then
                cParts = Split(aLineTypes(lStyle), ",")
                For k = 0 To UBound(cParts)
                    ' Only bracketed parts whose second character is not a quote are shapes;
                    ' quoted parts are text and get no shape record. Example: '[BOX|1 2 0]' is
                    ' taken, "['ABC']" is not.
                    If Left$(cParts(k), 1) = "[" And Mid$(cParts(k), 2, 1) <> "'" Then
                        bShped = False
                        ' Splitting '[BOX|1 2 0]' on the bar gives '[BOX' and '1 2 0]'; the name
                        ' is taken after the bracket, trimmed and upper-cased.
                        cLins = Split(Trim$(cParts(k)), "|")
                        cShapeName = Trim$(UCase$(Mid$(cLins(0), 2)))
                        ' AScan runs only once a name exists, since aShapeNames is not dimensioned
                        ' before the first shape. A positive result means the name is already
                        ' stored, so each shape name is written once even when several styles use
                        ' it.
                        If nShapes > 0 Then
                            If AScan(aShapeNames, cShapeName) > 0 Then
                                bShped = True
                            End If
                        End If

                        If bShped = False Then
                            nShapes = nShapes + 1
                            ' Both lists are 1-based: the first shape creates slots 0 and 1 and
                            ' each later one grows them by one, keeping aShapeNames(n) paired with
                            ' aComplex(n).
                            If nShapes = 1 Then
                                ReDim aShapeNames(1)
                                ReDim aComplex(1)
                            Else
                                ReDim Preserve aShapeNames(nShapes)
                                ReDim Preserve aComplex(nShapes)
                            End If
                            aShapeNames(nShapes) = Trim$(UCase$(Mid$(cLins(0), 2)))
                            ' Split with no delimiter breaks on spaces; Val reads each token's
                            ' leading number, so the trailing bracket in '0]' still gives 0, and
                            ' each value is stored as a Byte.
                            sParts = Split(Trim$(cLins(1)))
                            ReDim aL(UBound(sParts))
                            For lShape = 0 To UBound(sParts)
                                aL(lShape) = Val(sParts(lShape))
                            Next
                            ' aComplex holds Objects, so each slot keeps a Byte array that the
                            ' writing loops below read back as aL.
                            aComplex(nShapes) = VB6.CopyArray(aL)
                        End If
                    End If
                Next
            End If
        Next

        ' The old file goes first, so a run with no shapes leaves no stale file behind; the
        ' function then returns False.
        DeleteFile(sSHXFile)
        If nShapes = 0 Then Exit Function


        b = FreeFile()
        FileOpen(b, sSHXFile, OpenMode.Binary)

        ' Header: the text, CR, LF and Ctrl-Z, then the bytes 1, 0, the shape count, 0 and the
        ' count again. ReadSHXFile skips the seven bytes after the text and takes the next one as
        ' the count, so both sides depend on this exact order.
        cAcadHeader = "AutoCAD-86 shapes 1.0"
        FilePut(b, cAcadHeader, , False)
        FilePut(b, Chr$(13), , False)
        FilePut(b, Chr$(10), , False)
        FilePut(b, Chr$(26), , False)
        FilePut(b, Chr$(1), , False)
        FilePut(b, Chr$(0), , False)
        FilePut(b, Chr$(nShapes), , False)
        c = 0
        FilePut(b, c)
        c = nShapes
        FilePut(b, c)
        ' Index entries are four bytes: 0, the shape number 1..n, 0, and the record length, which
        ' counts the code bytes plus the name and its NUL. Example: name 'BOX' with 3 code bytes
        ' gives 3 + 4 = 7. The count and the lengths are single bytes, so each has to stay within
        ' 0..255.
        For I = 1 To nShapes
            c = 0
            FilePut(b, c)
            j = j + 1
            c = j
            FilePut(b, c)
            c = 0
            FilePut(b, c)
            aL = aComplex(I)
            c = UBound(aL) + 1 + Len(aShapeNames(I) + Chr$(0))
            FilePut(b, c)
        Next I
        ' A zero byte separates the index from the records; ReadSHXFile reads and drops it.
        c = 0
        FilePut(b, c)
        ' Records follow in index order, each the NUL-terminated name then its code bytes, so
        ' ReadSHXFile can split a record at the first NUL.
        For I = 1 To nShapes
            FilePut(b, aShapeNames(I) + Chr$(0), , False)
            aL = aComplex(I)
            For j = 0 To UBound(aL)
                c = aL(j)
                FilePut(b, c)
            Next
        Next
        ' The file ends with the letters EOF, which ReadSHXFile reads into a three-character
        ' buffer.
        FilePut(b, "EOF", , False)
        FileClose(b)


        ' Success is judged only by the file existing after it is closed.
        WriteSHXFile = IsFile(sSHXFile)

    End Function

    ''' <summary>
    ''' Looks up one shape record and returns its upper-cased name, putting the bytes after the NUL
    ''' into bArray from index 1. bArray(0) and the last slot stay 0, and that trailing 0 is the end
    ''' code GetSHXLines stops on. A non-zero LineTypeCode matches the shape number; a non-empty
    ''' LineTypeName matches a case-insensitive prefix of the record; the first match wins. A
    ''' missing file or an unknown header returns with no name.
    ''' </summary>
    Public Function ReadSHXFile(ByRef sSHXFile As String, ByRef LineTypeCode As Integer, ByRef LineTypeName As String, ByRef bArray() As Byte) As String
        ' Any read error closes the file and returns whatever name was already set.
        On Error GoTo pErr
        Dim H As Byte
        Dim b As Short
        Dim cHeader As String
        Dim j As Integer
        Dim c As Integer
        Dim cAddress() As Integer
        Dim cNumData() As String
        Dim i As Integer
        Dim [cChar] As String
        Dim ADDR_OK As String

        Dim foundAt As Integer
        Dim g As Integer
        Dim lEnd As Integer
        Dim aL(3) As Byte

        If Not IsFile(sSHXFile) Then
            Exit Function
        End If


        ' Buffer for the closing 'EOF' marker; a fixed-length string read takes as many bytes as
        ' the string holds.
        [cChar] = Space$(3)
        b = FreeFile()
        FileOpen(b, sSHXFile, OpenMode.Binary)


        ' Reading into a string of the header's length takes exactly its 21 characters; both the
        ' 1.0 and the 1.1 header texts are accepted.
        cHeader = Space$(Len("AutoCAD-86 shapes 1.0"))
        FileGet(b, cHeader, , False)
        If cHeader <> "AutoCAD-86 shapes 1.0" And cHeader <> "AutoCAD-86 shapes 1.1" Then
            FileClose(b)
            Exit Function
        End If

        ' Skips CR and LF, then four bytes into aL, then one more; H ends holding the last header
        ' byte, the shape count.
        FileGet(b, H)
        FileGet(b, H)
        FileGet(b, aL, , False)
        FileGet(b, H)
        FileGet(b, H)

        '***************************************
        'Determine start and length of each shape
        j = H
        ' Both arrays are indexed by shape from 1; a count of 0 leaves both loops empty.
        ReDim cNumData(j)
        ReDim cAddress(j)
        For c = 1 To j
            FileGet(b, H)
            FileGet(b, H)
            ' Only the second and fourth index bytes matter: the shape number, and the record
            ' length, which sizes a blank string so the later read takes exactly that record.
            cAddress(c) = H
            FileGet(b, H)
            FileGet(b, H)
            cNumData(c) = Space$(H)
        Next


        ' Drops the zero byte between the index and the records.
        FileGet(b, H)
        For c = 1 To j
            FileGet(b, cNumData(c), , False)
            foundAt = InStr(cNumData(c), Chr$(0))

            ' With no NUL, foundAt becomes 1, so the returned name is empty and the bytes start at
            ' the second character.
            If foundAt <= 0 Then foundAt = 1

            ' Either test can match, and a zero code or an empty name switches its test off.
            ' Example: LineTypeName 'BO' matches a record beginning 'BOX'.
            If (LineTypeCode <> 0 And cAddress(c) = LineTypeCode) Or _
             (LineTypeName <> vbNullString And UCase$(LineTypeName) = UCase$(Left$(cNumData(c), Len(LineTypeName)))) Then
                ReadSHXFile = UCase$(Trim$(Mid$(cNumData(c), 1, foundAt - 1)))
                ' Example: name 'BOX' plus 3 bytes gives length 7 with the NUL at 4, so lEnd = 4,
                ' bArray spans 0..4, the loop fills 1..3 and bArray(4) stays 0.
                lEnd = Len(cNumData(c)) - foundAt + 1
                ReDim bArray(lEnd)
                ' g counts up from 0 and is bumped before each store, so the first code byte lands
                ' in bArray(1).
                For i = foundAt + 1 To Len(cNumData(c))
                    ADDR_OK = Hex(Asc(Mid$(cNumData(c), i, 1)))
                    g = g + 1
                    bArray(g) = Asc(Mid$(cNumData(c), i, 1))
                    If Len(ADDR_OK) < 3 Then
                        ADDR_OK = New String("0", 3 - Len(ADDR_OK)) & ADDR_OK
                    End If
                Next
                ' Stops at the first match; later records are left unread.
                Exit For
            End If
        Next
        FileGet(b, [cChar], , False)
        FileClose(b)
Exit_pErr:
        If UBound(bArray) >= 0 Then
            ReadSHXFile = ReadSHXFile
        End If
        Exit Function

' Error path: closes the handle and rejoins the normal exit.
pErr:
        FileClose(b)
        GoTo Exit_pErr
    End Function

    ''' <summary>
    ''' Builds the segments of one line drawn in a complex style and returns how many there are,
    ''' with endpoints in xS/yS and xE/yE from index 1. The pattern is laid out on a horizontal copy
    ''' of the line whose length is distance / lineTypeScale, then ApplyFinalLineStyle rotates it by
    ''' dFT1 and scales it by lineTypeScale about the start point. Returns 0 when the view has
    ''' complex line types turned off; a lineTypeScale at or below 0 is set to 1 in the caller's
    ''' variable, as it is passed ByRef.
    ''' </summary>
    Public Function DrawComplexLineTypes(ByVal xStart As Single, ByVal yStart As Single, ByVal xEnd As Single, ByVal yEnd As Single, ByRef lineTypeScale As Single, ByRef style As String, ByRef xS() As Single, ByRef yS() As Single, ByRef zS() As Single, ByRef xE() As Single, ByRef yE() As Single, ByRef ze() As Single, ByRef avIndex As Integer) As Integer
        Dim xe1 As Single
        Dim ye1 As Single

        Dim lineLength As Single

        Dim MAX_RESULTS As Integer
        Dim vectorCounter As Integer
        Dim vectorCounter1 As Integer
        Dim vectorCounter2 As Integer

        Dim dXStart As Single
        Dim dYStart As Single
        Dim dXEnd As Single
        Dim dYEnd As Single


        Dim styleParts() As String
        Dim iPos As Integer
        Dim dX As Single
        Dim dY As Single
        Dim dRotate As Single
        Dim dAngle As Single
        Dim dScale As Single

        Dim cInsertDataParts() As String
        Dim bArrayLength As Integer

        Dim x1() As Single, y1() As Single, z1() As Single
        Dim x2() As Single, y2() As Single, z2() As Single
        Dim cLineVertices As Boolean
        Dim dFT1 As Single

        Dim dXMin As Single
        Dim dYMin As Single
        Dim dXMax As Single
        Dim dYMax As Single

        Dim dTempX As Single
        Dim dTW1 As Single
        Dim sText As String
        Dim sTextStyle As String

        Dim bBold As Boolean
        Dim bItalic As Boolean
        Dim bUnderline As Boolean
        Dim bStrikeout As Boolean

        Dim b As Short
        Dim nTextVectors As Short
        Dim dSmall As Single
        Dim dSp As Single
        Dim aL() As Byte
        Dim j As Integer
        Dim k As Integer

        If oProp(avIndex).ComplexLineTypesSupport = False Then
            DrawComplexLineTypes = 0
            Exit Function
        End If

        ' Sets the shared oMath1 used by every helper below until it is cleared at the end.
        oMath1 = oMath(avIndex)

        If lineTypeScale <= 0 Then
            lineTypeScale = 1
        End If

        MAX_RESULTS = 10000
        oMath1.Distance(xStart, yStart, xEnd, yEnd, lineLength)
        ' Works in pattern units. Example: a 20-unit line at scale 2 is laid out over 10 units and
        ' scaled back up to 20 at the end.
        lineLength = lineLength / lineTypeScale

        ' xe1 is the far end of the horizontal working line; every emitted x is checked against
        ' it.
        xe1 = xStart + lineLength
        ye1 = yStart

        ' dFT1, the inclination between the two ends, is the rotation ApplyFinalLineStyle applies
        ' and is also subtracted from A= values.
        oMath1.LineInclination(xEnd, yEnd, xStart, yStart, dFT1)
        cLineVertices = False

        ' Element 0 of the comma list is skipped by the loop below, which starts at 1; with no
        ' comma there is no pattern and the single plain segment below is returned.
        styleParts = Split(style, ",")
        bArrayLength = UBound(styleParts)

        vectorCounter = 0
        ' The outputs start with room for 10000 entries and grow by 10000 whenever a new index
        ' passes the limit; they are trimmed to the real count after the loop.
        ReDim xS(MAX_RESULTS)
        ReDim yS(MAX_RESULTS)
        ReDim xE(MAX_RESULTS)
        ReDim yE(MAX_RESULTS)

        Dim dMatrix(3, 3) As Single

        If bArrayLength > 0 Then

            dXStart = xStart
            dYStart = yStart
            ' dTW1 and dTempX hold the x and y where the last shape or text was placed, so the
            ' distance the pattern has advanced since then can be measured.
            dTW1 = dXStart
            dTempX = dYStart
            ' Each pass walks the whole pattern once. The loop ends when an element would pass
            ' xe1, or when the distance moved between inserted items has used up lineLength; only
            ' shape and text elements reduce lineLength, so a pattern of dashes alone ends by
            ' reaching xe1.
            Do
                For vectorCounter1 = 1 To CShort(UBound(styleParts))
                    If Len(styleParts(vectorCounter1)) > 0 Then

                        iPos = InStr(styleParts(vectorCounter1), "[")
                        If iPos = 0 Then
                            ' A plain element is a number: positive draws a dash of that length, 0
                            ' a zero-length dot, negative a gap of its absolute size. Example:
                            ' '0.5,-0.25,0' gives a dash from x to x+0.5, a gap to x+0.75, and a
                            ' dot there.
                            dScale = Val(styleParts(vectorCounter1))

                            ' A dot is stored as a vector whose start and end are the same point.
                            If dScale = 0 Then
                                dXEnd = dXStart + dScale
                                dYEnd = dYStart
                                If dXEnd > xe1 Then Exit Do
                                vectorCounter = vectorCounter + 1
                                If vectorCounter > MAX_RESULTS Then
                                    MAX_RESULTS = MAX_RESULTS + 10000
                                    ReDim Preserve xS(MAX_RESULTS)
                                    ReDim Preserve yS(MAX_RESULTS)
                                    ReDim Preserve xE(MAX_RESULTS)
                                    ReDim Preserve yE(MAX_RESULTS)
                                End If

                                xS(vectorCounter) = dXEnd
                                yS(vectorCounter) = dYEnd
                                xE(vectorCounter) = dXEnd
                                yE(vectorCounter) = dYEnd
                                ' vectorCounter2 keeps the count after the last complete element;
                                ' a shape that overruns xe1 is rolled back to it.
                                vectorCounter2 = vectorCounter
                            End If

                            If dScale > 0 Then
                                dXEnd = dXStart + dScale
                                dYEnd = dYStart
                                ' Stops before storing a dash that would end past xe1, so no dash
                                ' is clipped; the rest of the line is filled after the loop.
                                If dXStart > xe1 Or dXEnd > xe1 Then Exit Do

                                vectorCounter = vectorCounter + 1
                                If vectorCounter > MAX_RESULTS Then
                                    MAX_RESULTS = MAX_RESULTS + 10000
                                    ReDim Preserve xS(MAX_RESULTS)
                                    ReDim Preserve yS(MAX_RESULTS)
                                    ReDim Preserve xE(MAX_RESULTS)
                                    ReDim Preserve yE(MAX_RESULTS)
                                End If

                                xS(vectorCounter) = dXStart
                                yS(vectorCounter) = dYEnd
                                xE(vectorCounter) = dXEnd
                                yE(vectorCounter) = dYEnd
                                vectorCounter2 = vectorCounter

                            End If

                            If dScale < 0 Then
                                dXEnd = dXStart + Math.Abs(dScale)
                                dYEnd = dYStart
                                If dXEnd > xe1 Then Exit Do
                            End If

                            ' Dashes and gaps advance the cursor; dots leave it in place.
                            dXStart = dXEnd
                            dYStart = dYEnd
                        Else
                            ' A bracket marks a text or shape element, handled below without
                            ' moving the cursor.
                            If iPos > 0 Then
                                cLineVertices = True
                            End If
                        End If

                        If cLineVertices = True Then

                            'first, get text vectors (if any)...
                            sText = vbNullString
                            ' Each key defaults to 0 when it is absent from the element.
                            dX = 0
                            dY = 0
                            dScale = 0
                            dAngle = 0
                            dRotate = 0

                            'TEXT
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "'")
                            ' Text runs from after the first quote to the quote before a bar, or
                            ' else to the quote before the closing bracket. Example: "['ABC'|x=1]"
                            ' gives ABC.
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "'|") > 0 Then
                                    sText = Mid$(styleParts(vectorCounter1), iPos + 1, InStr(Mid$(styleParts(vectorCounter1), iPos + 1), "'|") - 1)
                                Else
                                    sText = Mid$(styleParts(vectorCounter1), iPos + 1, InStr(Mid$(styleParts(vectorCounter1), iPos + 1), "']") - 1)
                                End If
                            End If

                            'X
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "X=")
                            ' Each key's value ends at the next bar if one follows, else at the
                            ' closing bracket. Example: in '[BOX| 1 2 0|x=0.5|y=-1]' X= reads
                            ' '0.5' and Y= reads '-1'.
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") > 0 Then
                                    dX = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") - 1))
                                Else
                                    dX = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "]") - 1))
                                End If
                            End If

                            'Y
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "Y=")
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") > 0 Then
                                    dY = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") - 1))
                                Else
                                    dY = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "]") - 1))
                                End If
                            End If

                            'ROTATION
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "R=")
                            ' R= gives a rotation applied to the inserted item about its insertion
                            ' point.
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") > 0 Then
                                    dAngle = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") - 1))
                                Else
                                    dAngle = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "]") - 1))
                                End If
                            End If

                            'ALIGNMENT
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "A=")
                            ' A= is stored minus dFT1, the same angle ApplyFinalLineStyle later
                            ' applies to the whole pattern.
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") > 0 Then
                                    dRotate = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") - 1)) - dFT1
                                Else
                                    dRotate = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "]") - 1)) - dFT1
                                End If
                            End If


                            'SCALE
                            iPos = InStr(UCase$(styleParts(vectorCounter1)), "S=")
                            ' dScale now holds the S= factor, replacing the dash length it held in
                            ' the numeric branch.
                            If iPos > 0 Then
                                If InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") > 0 Then
                                    dScale = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "|") - 1))
                                Else
                                    dScale = Val(Mid$(styleParts(vectorCounter1), iPos + 2, InStr(Mid$(styleParts(vectorCounter1), iPos + 2), "]") - 1))
                                End If
                            End If


                            If sText <> vbNullString Then
                                ' The font name carries over from earlier text elements, as
                                ' sTextStyle is not cleared per element; SYMB selects Wingdings,
                                ' and STANDARD wins when both appear.
                                If InStr(UCase$(styleParts(vectorCounter1)), "SYMB") > 0 Then
                                    sTextStyle = "Wingdings"
                                End If

                                iPos = InStr(UCase$(styleParts(vectorCounter1)), "STANDARD")
                                If iPos > 0 Then
                                    sTextStyle = "STANDARD"
                                End If
                                ' A fixed text scale of 4 with bold and italic off; GetTextVectors
                                ' turns it into a font height.
                                dSmall = 4
                                bBold = False
                                bItalic = False
                                vectorCounter2 = vectorCounter
                                nTextVectors = GetTextVectors(sText, sTextStyle, dSmall, bBold, bItalic, bUnderline, bStrikeout, x1, y1, x2, y2, avIndex)
                                ' Text vectors get a Move2dMat transform to the cursor position,
                                ' while shape vectors below are built at the cursor already.
                                oMath1.Move2dMat(dXStart, dYStart, b, dMatrix)
                                oMath1.TransformVertices(dMatrix, x1, y1)
                                oMath1.TransformVertices(dMatrix, x2, y2)
                            Else

                                ' The code bytes are the text after the first bar with brackets
                                ' removed, split on spaces. Element 0 is skipped, which drops the
                                ' empty token left when a space follows the bar: ' 1 2 0' gives
                                ' '', '1', '2', '0'. Negative values are stored by their absolute
                                ' size.
                                cInsertDataParts = Split(Replace$(Split(styleParts(vectorCounter1), "|")(1), "]", vbNullString), " ")
                                ReDim Preserve aL(UBound(cInsertDataParts))

                                For k = 1 To UBound(cInsertDataParts)
                                    aL(k) = Math.Abs(CDbl(cInsertDataParts(k)))
                                Next

                                vectorCounter2 = vectorCounter
                                ' GetSHXLines reads from index 1 and starts drawing at the cursor;
                                ' its return value is not used, and the loop below reads
                                ' UBound(x1) instead.
                                GetSHXLines(aL, dXStart, dYStart, x1, y1, z1, x2, y2, z2)

                            End If

                            ' Transforms run in a fixed order about the insertion point: R=
                            ' rotation, A= rotation, S= scale, then the X=/Y= offset.
                            If dAngle <> 0 Then
                                oMath1.Rot2dMat(dAngle, dXStart, dYStart, b, dMatrix)
                                oMath1.TransformVertices(dMatrix, x1, y1)
                                oMath1.TransformVertices(dMatrix, x2, y2)
                            End If

                            If dRotate <> 0 Then
                                oMath1.Rot2dMat(dRotate, dXStart, dYStart, b, dMatrix)
                                oMath1.TransformVertices(dMatrix, x1, y1)
                                oMath1.TransformVertices(dMatrix, x2, y2)
                            End If

                            If dScale <> 0 Then
                                oMath1.Scale2dMat(dScale, dScale, dXStart, dYStart, b, dMatrix)
                                oMath1.TransformVertices(dMatrix, x1, y1)
                                oMath1.TransformVertices(dMatrix, x2, y2)
                            End If

                            If dX <> 0 Or dY <> 0 Then
                                oMath1.Move2dMat(dX, dY, b, dMatrix)
                                oMath1.TransformVertices(dMatrix, x1, y1)
                                oMath1.TransformVertices(dMatrix, x2, y2)
                            End If

                            ' An inserted item is kept only if every one of its vectors ends at or
                            ' before xe1; one vertex past it rolls the count back to
                            ' vectorCounter2 and ends the layout, so an item is never cut in half.
                            For j = 1 To UBound(x1)
                                If x1(j) <= xe1 And x2(j) <= xe1 Then
                                    vectorCounter = vectorCounter + 1
                                    If vectorCounter > MAX_RESULTS Then
                                        MAX_RESULTS = MAX_RESULTS + 10000
                                        ReDim Preserve xS(MAX_RESULTS)
                                        ReDim Preserve yS(MAX_RESULTS)
                                        ReDim Preserve xE(MAX_RESULTS)
                                        ReDim Preserve yE(MAX_RESULTS)
                                    End If
                                    xS(vectorCounter) = x1(j)
                                    yS(vectorCounter) = y1(j)
                                    xE(vectorCounter) = x2(j)
                                    yE(vectorCounter) = y2(j)
                                Else
                                    vectorCounter = vectorCounter2
                                    Exit Do
                                End If
                            Next

                            vectorCounter2 = vectorCounter
                            ' The distance from the previous insertion point to this one is
                            ' subtracted from lineLength, and this point becomes the new
                            ' reference.
                            oMath1.Distance(dTW1, dTempX, dXStart, dYStart, dSp)
                            dXEnd = dXStart
                            lineLength = lineLength - dSp
                            cLineVertices = False
                            dTW1 = dXStart
                            dTempX = dYStart
                        End If
                    End If
                Next
            Loop Until lineLength <= 0
        End If

        ' With no pattern vectors, one segment from xStart to xe1 along the working line is
        ' returned as the only result, and ApplyFinalLineStyle is not applied to it.
        If vectorCounter = 0 Then
            vectorCounter = 1
            ReDim xS(vectorCounter)
            ReDim yS(vectorCounter)
            ReDim zS(vectorCounter)
            ReDim xE(vectorCounter)
            ReDim yE(vectorCounter)
            ReDim ze(vectorCounter)

            xS(vectorCounter) = xStart
            yS(vectorCounter) = yStart
            xE(vectorCounter) = xe1
            yE(vectorCounter) = ye1
        Else
            ' Trims each array to the final count; zS and ze are only sized here.
            ReDim Preserve xS(vectorCounter)
            ReDim Preserve yS(vectorCounter)
            ReDim Preserve zS(vectorCounter)
            ReDim Preserve xE(vectorCounter)
            ReDim Preserve yE(vectorCounter)
            ReDim Preserve ze(vectorCounter)

            ' lineLength was reduced inside the loop, so it is recomputed for centring.
            oMath1.Distance(xStart, yStart, xEnd, yEnd, lineLength)
            lineLength = lineLength / lineTypeScale

            FindMinMax(xS, yS, xe, ye, dXMin, dYMin, dXMax, dYMax)
            ' dSp is the unused length past the pattern's rightmost x. Example: a line of 10 from
            ' x 0 with the pattern ending at 7 gives 3; half of it, 1.5, shifts the pattern to
            ' 1.5..8.5, and the filler segments 0..1.5 and 8.5..10 close the ends.
            dSp = lineLength - (dXMax - xStart)
            ' Runs only when space is left over and the pattern's largest x is above xStart.
            If dSp > 0 And dSp < lineLength Then
                dSp = dSp / 2
                If dSp <> 0 Then
                    oMath1.Move2dMat(dSp, 0, b, dMatrix)
                    oMath1.TransformVertices(dMatrix, xS, yS)
                    oMath1.TransformVertices(dMatrix, xE, ye)
                End If

                ' Adds a zero-length vector at the far end, then a lead segment from the start and
                ' a tail segment up to the far end.
                vectorCounter = vectorCounter + 1
                ReDim Preserve xS(vectorCounter)
                ReDim Preserve yS(vectorCounter)
                ReDim Preserve zS(vectorCounter)
                ReDim Preserve xE(vectorCounter)
                ReDim Preserve yE(vectorCounter)
                ReDim Preserve ze(vectorCounter)
                xS(vectorCounter) = xe1
                yS(vectorCounter) = ye1

                xE(vectorCounter) = xe1
                yE(vectorCounter) = ye1

                vectorCounter = vectorCounter + 1
                ReDim Preserve xS(vectorCounter)
                ReDim Preserve yS(vectorCounter)
                ReDim Preserve zS(vectorCounter)
                ReDim Preserve xE(vectorCounter)
                ReDim Preserve yE(vectorCounter)
                ReDim Preserve ze(vectorCounter)
                xS(vectorCounter) = xStart
                yS(vectorCounter) = yStart

                xE(vectorCounter) = xStart + dSp
                yE(vectorCounter) = yStart

                vectorCounter = vectorCounter + 1
                ReDim Preserve xS(vectorCounter)
                ReDim Preserve yS(vectorCounter)
                ReDim Preserve zS(vectorCounter)
                ReDim Preserve xE(vectorCounter)
                ReDim Preserve yE(vectorCounter)
                ReDim Preserve ze(vectorCounter)
                xS(vectorCounter) = xe1 - dSp
                yS(vectorCounter) = ye1
                xE(vectorCounter) = xe1
                yE(vectorCounter) = ye1
            Else
                ' With no room to centre, only the zero-length vector at the far end is added.
                vectorCounter = vectorCounter + 1
                ReDim Preserve xS(vectorCounter)
                ReDim Preserve yS(vectorCounter)
                ReDim Preserve zS(vectorCounter)
                ReDim Preserve xE(vectorCounter)
                ReDim Preserve yE(vectorCounter)
                ReDim Preserve ze(vectorCounter)
                xS(vectorCounter) = xe1
                yS(vectorCounter) = ye1
                xE(vectorCounter) = xe1
                yE(vectorCounter) = ye1
            End If

            'APPLY FINAL LINESTYLE...
            ApplyFinalLineStyle(xS, yS, xE, yE, xStart, yStart, dFT1, lineTypeScale)
        End If


        DrawComplexLineTypes = vectorCounter
        ' Clears the shared helper, so the private routines only work during a call of this
        ' function.
        oMath1 = Nothing
    End Function

    ''' <summary>
    ''' Rotates every vector in place about the start point by Angle and then, unless the scale is 1
    ''' or 0, scales them about the same point; both steps keep the start point fixed.
    ''' </summary>
    Private Sub ApplyFinalLineStyle(ByRef xS() As Single, ByRef yS() As Single, ByRef xE() As Single, ByRef yE() As Single, ByRef xStart As Single, ByRef yStart As Single, ByRef Angle As Single, ByRef sScale As Single)
        Dim dMatrix(3, 3) As Single
        Dim dIgnore As Short

        oMath1.Rot2dMat(Angle, xStart, yStart, dIgnore, dMatrix)
        oMath1.TransformVertices(dMatrix, xS, yS)
        oMath1.TransformVertices(dMatrix, xE, yE)
        If sScale <> 1 And sScale <> 0 Then
            oMath1.Scale2dMat(sScale, sScale, xStart, yStart, dIgnore, dMatrix)
            oMath1.TransformVertices(dMatrix, xS, yS)
            oMath1.TransformVertices(dMatrix, xE, yE)
        End If
    End Sub

    ''' <summary>
    ''' Returns the bounding box of both endpoints of each vector from index 1; arrays with upper
    ''' bound 0 give an all-zero box. x2 and y2 must be at least as long as x1, and the caller uses
    ''' only xMax.
    ''' </summary>
    Private Sub FindMinMax(ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single)
        Dim vectorCounter As Integer
        xMin = 0
        yMin = 0
        xMax = 0
        yMax = 0
        If UBound(x1) = 0 Or UBound(x2) = 0 Then Exit Sub

        xMin = x1(1)
        yMin = y1(1)
        xMax = x1(1)
        yMax = y1(1)

        For vectorCounter = 1 To UBound(x1)
            If x1(vectorCounter) < xMin Then xMin = x1(vectorCounter)
            If x2(vectorCounter) < xMin Then xMin = x2(vectorCounter)
            If x1(vectorCounter) > xMax Then xMax = x1(vectorCounter)
            If x2(vectorCounter) > xMax Then xMax = x2(vectorCounter)
            If y1(vectorCounter) < yMin Then yMin = y1(vectorCounter)
            If y2(vectorCounter) < yMin Then yMin = y2(vectorCounter)
            If y1(vectorCounter) > yMax Then yMax = y1(vectorCounter)
            If y2(vectorCounter) > yMax Then yMax = y2(vectorCounter)
        Next
    End Sub

    ''' <summary>
    ''' Turns the text scale into a height of TextScale times the view's TextInitHeight times 0.6
    ''' and passes the drawing to GetTextVectorsAPI, returning its count. Example: scale 4 and
    ''' initial height 2.5 give 6. Empty text or a non-positive scale or height returns 0 and leaves
    ''' the arrays untouched.
    ''' </summary>
    Private Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef avIndex As Integer) As Integer
        If Len(sText) = 0 Or TextScale <= 0 Then Exit Function

        Dim e As Single
        Dim s As Single
        e = oProp(avIndex).TextInitHeight
        s = TextScale * e * 0.6
        If s <= 0 Then Exit Function
        GetTextVectors = GetTextVectorsAPI(sText, sFontName, s, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)
    End Function

    'SHX FORMAT READING...

    Private Function GetSHXLines(ByRef bArray() As Byte, ByRef x0 As Single, ByRef y0 As Single, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) As Integer
        ' Interprets shape code bytes from bArray(1) on as a pen moving from (x0, y0), storing
        ' each segment in x1/y1 to x2/y2 from index 1, and returns the number stored. Bytes 0 to
        ' 15 are commands, some taking the following bytes as operands; any larger byte is a
        ' one-byte vector. Arcs come from oMath1.GetArcVertices with up to 24 vectors each, and
        ' scaler starts at 1 and keeps its value for the whole call.
        Dim j As Integer
        Dim I As Integer
        Dim maxI As Integer
        Dim pc As Integer
        Dim k As Integer
        Dim h As Byte
        Dim scaler As Single
        Dim penDown As Boolean
        Dim h1 As String
        Dim hND As String
        Dim hLen As String
        Dim ad As String
        Dim dC As Single
        Dim dAngle As Single
        Dim xe1 As Single
        Dim ye1 As Single
        Dim dBufferX As Single
        Dim dBufferY As Single
        Dim start As Short
        Dim arcMaxVectors As Integer
        Dim dxs As Single
        Dim dys As Single
        Dim dxe As Single
        Dim dye As Single
        Dim c() As Single
        Dim i1() As Single
        Dim fee() As Single
        Dim xMF As Single
        Dim yMF As Single
        Dim rad1 As Single
        Dim octant1 As Short
        Dim noOctants1 As Short
        Dim clockwise1 As Boolean
        Dim bulge1 As Single
        Dim dLength As Single
        Dim DI As Single
        Dim dr As Single
        Dim xc1 As Single
        Dim yc1 As Single
        Dim dAngleStart As Single

        ' bArray(0) is never read; an upper bound of 0 means there are no codes and returns 0.
        maxI = UBound(bArray)
        arcMaxVectors = 24

        ' The arrays start at the input's size and are resized to the stored count as vectors are
        ' added.
        ReDim x1(maxI)
        ReDim y1(maxI)
        ReDim z1(maxI)
        ReDim x2(maxI)
        ReDim y2(maxI)
        ReDim z2(maxI)

        ' A four-slot ring queue of offsets in slots 1..4: FIFO_bottom is where the next push goes
        ' and FIFO_items where the next pop comes from. Equal indices after a push mean full,
        ' after a pop empty. Example: one push moves bottom to 2 (partial); one pop moves items to
        ' 2, empty again; four pushes wrap bottom back to 1, full.
        Dim FIFO_X(4) As Single
        Dim FIFO_Y(4) As Single

        dBufferX = x0
        dBufferY = y0

        Dim FIFO_top As Short
        Dim FIFO_bottom As Short
        Dim FIFO_items As Short


        FIFO_top = 4
        FIFO_bottom = 1
        FIFO_items = 1


        lState = enmFIFOState.FIFOEmpty
        If maxI = 0 Then Exit Function

        k = 0
        ' The pen starts down, so vectors before any code 2 are drawn.
        penDown = True
        scaler = 1
        For I = 1 To maxI
            h = bArray(I)
            ' Commands are tested on the raw unsigned byte.
            If h <= 15 Then
                Select Case h
                    Case 0
                        GoTo exit_
                        'END OF FILE...
                    Case 1
                        'PEN DOWN...
                        penDown = True
                    Case 2
                        'PEN UP...
                        penDown = False
                    ' Scale divisor: the next byte divides scaler, and a zero byte is ignored.
                    ' Example: scaler 1 and byte 2 give 0.5.
                    Case 3
                        I = I + 1
                        h = GetSignNumber(bArray(I))
                        If h > 0 Then scaler = scaler * (1 / h)
                    ' Scale multiplier: the next byte multiplies scaler, so codes 3 and 4 with the
                    ' same byte cancel out.
                    Case 4
                        I = I + 1
                        h = GetSignNumber(bArray(I))
                        scaler = scaler * h
                    ' Push: the next two signed bytes are queued as an x, y offset; a full queue
                    ' ignores the push.
                    Case 5
                        If lState <> enmFIFOState.FIFOFull Then
                            I = I + 1
                            FIFO_X(FIFO_bottom) = GetSignNumber(bArray(I))
                            I = I + 1
                            FIFO_Y(FIFO_bottom) = GetSignNumber(bArray(I))
                            FIFO_bottom = FIFO_bottom + 1
                            If FIFO_bottom > FIFO_top Then FIFO_bottom = 1
                            If FIFO_bottom = FIFO_items Then
                                lState = enmFIFOState.FIFOFull
                            Else
                                lState = enmFIFOState.FIFOPartial
                            End If
                        End If
                    ' Pop: the oldest queued offset is added to the current position without
                    ' drawing; an empty queue ignores the pop.
                    Case 6
                        If lState <> enmFIFOState.FIFOEmpty Then
                            dBufferX = dBufferX + FIFO_X(FIFO_items)
                            dBufferY = dBufferY + FIFO_Y(FIFO_items)
                            FIFO_items = FIFO_items + 1
                            If FIFO_items > FIFO_top Then FIFO_items = 1
                            If FIFO_bottom = FIFO_items Then
                                lState = enmFIFOState.FIFOEmpty
                            Else
                                lState = enmFIFOState.FIFOPartial
                            End If

                        End If
                    ' One operand byte is skipped and nothing is drawn.
                    Case 7
                        I = I + 1
                    ' One signed x, y displacement, scaled; a segment is stored only while the pen
                    ' is down, but the position always moves.
                    Case 8
                        I = I + 1
                        xe1 = (dBufferX + GetSignNumber(bArray(I)) * scaler)
                        I = I + 1
                        ye1 = (dBufferY + GetSignNumber(bArray(I)) * scaler)
                        If penDown = True Then
                            k = k + 1
                            ReDim Preserve x1(k)
                            ReDim Preserve y1(k)
                            ReDim Preserve z1(k)
                            ReDim Preserve x2(k)
                            ReDim Preserve y2(k)
                            ReDim Preserve z2(k)
                            x1(k) = dBufferX
                            y1(k) = dBufferY
                            x2(k) = xe1
                            y2(k) = ye1
                        End If
                        dBufferX = xe1
                        dBufferY = ye1
                    ' Repeats displacement pairs until the next pair is 0, 0, then steps over that
                    ' terminator; at least one pair is always read.
                    Case 9
                        Do
                            I = I + 1
                            xe1 = dBufferX + (GetSignNumber(bArray(I)) * scaler)
                            I = I + 1
                            ye1 = dBufferY + (GetSignNumber(bArray(I)) * scaler)
                            If penDown = True Then
                                k = k + 1
                                ReDim Preserve x1(k)
                                ReDim Preserve y1(k)
                                ReDim Preserve z1(k)
                                ReDim Preserve x2(k)
                                ReDim Preserve y2(k)
                                ReDim Preserve z2(k)
                                x1(k) = dBufferX
                                y1(k) = dBufferY
                                x2(k) = xe1
                                y2(k) = ye1
                            End If
                            dBufferX = xe1
                            dBufferY = ye1
                            'POINTER RESIDES AT XX BYTE (I) READY TO CHECK FOR [0,0]...
                        Loop Until (GetSignNumber(bArray(I + 1)) = 0 And GetSignNumber(bArray(I + 2)) = 0)
                        I = I + 2

                    ' Octant arc: a signed radius byte, then a byte whose bit 7 marks clockwise
                    ' and whose hex digits give the start octant and the octant count. Example:
                    ' 0x23 gives start 2, count 3, counter-clockwise; for bytes above 127 the
                    ' first digit still holds bit 7, so start is 8 higher and the angles gain 360
                    ' degrees.
                    Case 10
                        I = I + 1
                        dC = GetSignNumber(bArray(I)) * scaler
                        I = I + 1
                        h1 = Hex(bArray(I))
                        clockwise1 = (bArray(I) > 127)
                        If Len(h1) < 3 Then h1 = New String("0", 3 - Len(h1)) & h1
                        start = Val("&H" & Mid$(h1, 2, 1))
                        noOctants1 = Val("&H" & Mid$(h1, 3, 1))

                        ' The centre lies dC from the current point at the start angle plus 180,
                        ' so the current point sits on the circle at start*45 degrees; the end
                        ' point is the centre plus dC at the end octant.
                        oMath1.PolarPoint(dBufferX, dBufferY, dC, (start * 45) + 180, xe1, ye1)
                        ' Clockwise arcs end at start minus count octants, wrapped into 0..7 when
                        ' negative, and pass the end point before the start point to
                        ' GetArcVertices.
                        If clockwise1 = True Then
                            octant1 = start - noOctants1
                            If octant1 < 0 Then octant1 = 8 + octant1
                            oMath1.PolarPoint(xe1, ye1, dC, octant1 * 45, dxs, dys)
                            oMath1.GetArcVertices(dxs, dys, dBufferX, dBufferY, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'clockwise
                        Else
                            oMath1.PolarPoint(xe1, ye1, dC, (start + noOctants1) * 45, dxs, dys)
                            oMath1.GetArcVertices(dBufferX, dBufferY, dxs, dys, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'counter clockwise
                        End If
                        ' The pen ends at the arc's end point.
                        dBufferX = dxs
                        dBufferY = dys

                        ' Arcs are stored whatever the pen state: the vertices are walked from the
                        ' last index down to 1, each giving a segment to the next lower vertex,
                        ' with the final one a zero-length segment at c(1), so UBound(c) segments
                        ' are added.
                        ReDim Preserve x1(k + UBound(c))
                        ReDim Preserve y1(k + UBound(c))
                        ReDim Preserve z1(k + UBound(c))
                        ReDim Preserve x2(k + UBound(c))
                        ReDim Preserve y2(k + UBound(c))
                        ReDim Preserve z2(k + UBound(c))

                        pc = UBound(c) + 1
                        j = 0
                        Do
                            pc = pc - 1
                            j = j + 1
                            x1(k + j) = c(pc)
                            y1(k + j) = i1(pc)
                            If pc = 1 Then
                                x2(k + j) = c(1)
                                y2(k + j) = i1(1)
                            Else
                                x2(k + j) = c(pc - 1)
                                y2(k + j) = i1(pc - 1)
                            End If
                        Loop Until pc = 1
                        k = k + UBound(c)

                    ' Fractional arc: five operand bytes, two unsigned offset bytes, a high and a
                    ' low radius byte combined as low + high*256 (high 1 and low 44 give 300) and
                    ' then scaled, and an octant byte; here the count is the byte's low digit
                    ' minus the start octant.
                    Case 11
                        I = I + 1
                        xMF = (CSng(bArray(I)))
                        I = I + 1
                        yMF = (CSng(bArray(I)))
                        I = I + 1
                        rad1 = (bArray(I))
                        I = I + 1
                        dC = (bArray(I))
                        If rad1 > 0 Then dC = dC + (rad1 * 256)
                        dC = dC * scaler
                        I = I + 1
                        h1 = Hex(bArray(I))
                        clockwise1 = (bArray(I) > 127)
                        If Len(h1) < 3 Then h1 = New String("0", 3 - Len(h1)) & h1
                        start = Val("&H" & Mid$(h1, 2, 1))
                        noOctants1 = CShort(Val("&H" & Mid$(h1, 3, 1))) - start
                        oMath1.PolarPoint(dBufferX, dBufferY, dC, (start * 45) + 180, xe1, ye1)
                        If clockwise1 = True Then
                            octant1 = start - noOctants1
                            If octant1 < 0 Then octant1 = 8 + octant1
                            oMath1.PolarPoint(xe1, ye1, dC, octant1 * 45, dxs, dys)
                            oMath1.GetArcVertices(dxs, dys, dBufferX, dBufferY, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'clockwise
                        Else
                            oMath1.PolarPoint(xe1, ye1, dC, (start + noOctants1) * 45, dxs, dys)
                            oMath1.GetArcVertices(dBufferX, dBufferY, dxs, dys, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'counter clockwise
                        End If
                        dBufferX = dxs
                        dBufferY = dys

                        ReDim Preserve x1(k + UBound(c))
                        ReDim Preserve y1(k + UBound(c))
                        ReDim Preserve z1(k + UBound(c))
                        ReDim Preserve x2(k + UBound(c))
                        ReDim Preserve y2(k + UBound(c))
                        ReDim Preserve z2(k + UBound(c))

                        pc = UBound(c) + 1
                        j = 0
                        Do
                            pc = pc - 1
                            j = j + 1
                            x1(k + j) = c(pc)
                            y1(k + j) = i1(pc)
                            If pc = 1 Then
                                x2(k + j) = c(1)
                                y2(k + j) = i1(1)
                            Else
                                x2(k + j) = c(pc - 1)
                                y2(k + j) = i1(pc - 1)
                            End If
                        Loop Until pc = 1
                        k = k + UBound(c)
                    ' Bulge arc: signed dx, dy to the end point and a signed bulge. DI = chord *
                    ' bulge / 254 is the arc's height and dr1 the radius from chord and height;
                    ' the centre lies dr1 - DI from the chord midpoint. Example: chord 10 and
                    ' bulge 127 give height 5, radius (25 + 25) / 2 / 5 = 5, and a centre at the
                    ' midpoint, a half circle.
                    Case 12
                        '	Draw fractional arc ...
                        I = I + 1
                        dxs = (GetSignNumber(bArray(I)) * scaler)
                        I = I + 1
                        dys = (GetSignNumber(bArray(I)) * scaler)
                        I = I + 1
                        bulge1 = (GetSignNumber(bArray(I)))
                        dxe = dBufferX + dxs
                        dye = dBufferY + dys
                        oMath1.Distance(dBufferX, dBufferY, dxe, dye, dLength)
                        DI = (dLength * bulge1) / 254
                        oMath1.LineCenter(dBufferX, dBufferY, dxe, dye, xc1, yc1)
                        oMath1.LineInclination(xc1, yc1, dBufferX, dBufferY, dAngleStart)
                        Dim dr1 As Single
                        ' A zero bulge gives radius 0, so the centre point is the chord midpoint.
                        If DI <> 0 Then dr1 = ((((dLength / 2) ^ 2 + (DI) ^ 2) / 2) / DI) Else dr1 = 0
                        oMath1.PolarPoint(xc1, yc1, dr1 - DI, (dAngleStart - 90), xe1, ye1)
                        oMath1.GetArcVertices(dBufferX, dBufferY, dxe, dye, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'clockwise
                        dBufferX = dxe
                        dBufferY = dye
                        ReDim Preserve x1(k + UBound(c))
                        ReDim Preserve y1(k + UBound(c))
                        ReDim Preserve z1(k + UBound(c))
                        ReDim Preserve x2(k + UBound(c))
                        ReDim Preserve y2(k + UBound(c))
                        ReDim Preserve z2(k + UBound(c))

                        pc = UBound(c) + 1
                        j = 0
                        Do
                            pc = pc - 1
                            j = j + 1
                            x1(k + j) = c(pc)
                            y1(k + j) = i1(pc)
                            If pc = 1 Then
                                x2(k + j) = c(1)
                                y2(k + j) = i1(1)
                            Else
                                x2(k + j) = c(pc - 1)
                                y2(k + j) = i1(pc - 1)
                            End If
                        Loop Until pc = 1
                        k = k + UBound(c)
                    ' Bulge sequence: reads triples until the next pair is 0, 0, summing their
                    ' displacements and keeping only the last bulge, then draws one arc across the
                    ' summed span and steps over the terminator.
                    Case 13
                        I = I + 1
                        dxs = (GetSignNumber(bArray(I)) * scaler)
                        I = I + 1
                        dys = (GetSignNumber(bArray(I)) * scaler)
                        I = I + 1
                        bulge1 = (GetSignNumber(bArray(I)))
                        Do Until (GetSignNumber(bArray(I + 1)) = 0 And GetSignNumber(bArray(I + 2)) = 0)
                            I = I + 1
                            dxs = dxs + (GetSignNumber(bArray(I)) * scaler)
                            I = I + 1
                            dys = dys + (GetSignNumber(bArray(I)) * scaler)
                            I = I + 1
                            bulge1 = (GetSignNumber(bArray(I)))
                        Loop
                        I = I + 2
                        dxe = dBufferX + dxs
                        dye = dBufferY + dys
                        oMath1.Distance(dBufferX, dBufferY, dxe, dye, dLength)
                        DI = (dLength * bulge1) / 254
                        oMath1.LineCenter(dBufferX, dBufferY, dxe, dye, xc1, yc1)
                        oMath1.LineInclination(xc1, yc1, dBufferX, dBufferY, dAngleStart)
                        If DI <> 0 Then dr = ((((dLength / 2) ^ 2 + (DI) ^ 2) / 2) / DI) Else dr = 0
                        oMath1.PolarPoint(xc1, yc1, dr - DI, (dAngleStart - 90), xe1, ye1)
                        oMath1.GetArcVertices(dBufferX, dBufferY, dxe, dye, xe1, ye1, arcMaxVectors, c, i1, fee, 0) 'clockwise
                        dBufferX = dxe
                        dBufferY = dye
                        ReDim Preserve x1(k + UBound(c))
                        ReDim Preserve y1(k + UBound(c))
                        ReDim Preserve z1(k + UBound(c))
                        ReDim Preserve x2(k + UBound(c))
                        ReDim Preserve y2(k + UBound(c))
                        ReDim Preserve z2(k + UBound(c))
                        pc = UBound(c) + 1
                        j = 0
                        Do
                            pc = pc - 1
                            j = j + 1
                            x1(k + j) = c(pc)
                            y1(k + j) = i1(pc)
                            If pc = 1 Then
                                x2(k + j) = c(1)
                                y2(k + j) = i1(1)
                            Else
                                x2(k + j) = c(pc - 1)
                                y2(k + j) = i1(pc - 1)
                            End If
                        Loop Until pc = 1
                        k = k + UBound(c)
                    ' Returns 0 at once; vectors stored so far stay in the arrays.
                    Case 14
                        GetSHXLines = 0
                        Exit Function
                End Select
            Else
                'VECTOR...
                h1 = Hex(bArray(I))
                If Len(h1) < 3 Then h1 = New String("0", 3 - Len(h1)) & h1
                hND = Mid$(h1, 1, 1)
                hLen = Mid$(h1, 2, 1)
                ad = Mid$(h1, 3, 1)
                ' A byte is at most FF, so the first digit is always 0 and this test always
                ' passes.
                If Val("&H" & hND) = 0 Then
                    dC = CSng(Val("&H" & hLen))
                    ' Converts the direction digit to an angle and, for diagonal directions,
                    ' lengthens the vector before scaling.
                    DiagonalVectorLength(ad, dC, dAngle)
                    dC = dC * scaler
                    oMath1.PolarPoint(dBufferX, dBufferY, dC, dAngle, xe1, ye1)
                    If penDown = True Then
                        k = k + 1
                        ReDim Preserve x1(k)
                        ReDim Preserve y1(k)
                        ReDim Preserve z1(k)
                        ReDim Preserve x2(k)
                        ReDim Preserve y2(k)
                        ReDim Preserve z2(k)
                        x1(k) = dBufferX
                        y1(k) = dBufferY
                        x2(k) = xe1
                        y2(k) = ye1
                    End If

                    dBufferX = xe1
                    dBufferY = ye1
                End If
            End If
        Next

' Reached on code 0 or at the end of the bytes; returns the number of stored segments.
exit_:
        GetSHXLines = k
    End Function

    ''' <summary>
    ''' Maps a direction digit 0..F to one of 16 angles around the circle. Axis directions 0, 4, 8
    ''' and 12 keep the length; 2, 6, 10 and 14 divide it by oMath1.FnCos(45); every odd direction
    ''' divides it by oMath1.FnCos(26.57).
    ''' </summary>
    Private Sub DiagonalVectorLength(ByVal sDirCode As String, ByRef dLength As Single, ByRef dAngle As Single)
        Dim a As Double
        a = Val("&H" & sDirCode)
        If a = 0 Then
            dAngle = 0
            Exit Sub
        End If

        If a = 1 Then
            dAngle = 26.57
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If


        If a = 2 Then
            dAngle = 45
            dLength = dLength / oMath1.FnCos(45)
            Exit Sub
        End If

        If a = 3 Then
            dAngle = 63.43
            ' Direction 3 divides by FnCos(26.57) as direction 1 does, although its angle is
            ' 63.43.
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If

        If a = 4 Then
            dAngle = 90
            Exit Sub
        End If

        If a = 5 Then
            dAngle = 116.57
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If

        If a = 6 Then
            dAngle = 135
            dLength = dLength / oMath1.FnCos(45)
            Exit Sub
        End If

        If a = 7 Then
            dAngle = 153.43
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If

        If a = 8 Then
            dAngle = 180
            Exit Sub
        End If

        If a = 9 Then
            dAngle = 206.57
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If


        If a = 10 Then
            dAngle = 225
            dLength = dLength / oMath1.FnCos(45)
            Exit Sub
        End If

        If a = 11 Then
            dAngle = 243.43
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If

        If a = 12 Then
            dAngle = 270
            Exit Sub
        End If

        If a = 13 Then
            dAngle = 296.57
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If


        If a = 14 Then
            dAngle = 315
            dLength = dLength / oMath1.FnCos(45)
            Exit Sub
        End If

        If a = 15 Then
            dAngle = 333.43
            dLength = dLength / oMath1.FnCos(26.57)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Reads a byte as a two's-complement signed value: 0..127 stay as they are and 128..255 lose
    ''' 256, so 200 gives -56 and 255 gives -1.
    ''' </summary>
    Private Function GetSignNumber(ByRef B As Byte) As Single
        If B > 127 Then
            GetSignNumber = B - 256
        Else
            GetSignNumber = B
        End If
    End Function

    ''' <summary>
    ''' Exposes the queue state that GetSHXLines left in lState.
    ''' </summary>
    Private ReadOnly Property State() As enmFIFOState
        Get
            State = lState
        End Get
    End Property

#Region "TYPE DEFS..."
    ''' <summary>
    ''' Ring-queue states for shape codes 5 and 6: a push is ignored when full, a pop when empty.
    ''' </summary>
    Private Enum enmFIFOState
        FIFOEmpty = 0
        FIFOPartial = 1
        FIFOFull = 2
    End Enum


#End Region
End Module

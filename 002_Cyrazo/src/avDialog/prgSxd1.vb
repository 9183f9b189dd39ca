' Builds and runs a modal form from an array of text lines. Each line containing = or : becomes a
' label with an editable text box, and other non-empty lines become plain labels. A row of OK,
' PgUp, PgDn and Esc buttons can be appended. A line may embed a ³-delimited marker giving a name,
' a numeric type and a min/max range; the marker is cut out before layout, and the type and range
' are used to check entries when OK is pressed. Positions are worked out in character cells, then
' converted to twips and pixels from the size of the first text box. On return, bded holds the
' entered field values and ans reports the outcome, except that bded gets its original lines back
' when a value is refused.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace avDialog
Module prgSxd1

    ''' <summary>
    ''' bded is read from index 1 upward. On exit ans is 1 for OK with every field accepted, 3 for
    ''' PgDn, 2 for PgUp, and 0 otherwise, including a refused value or nothing to show.
    ''' </summary>
    Sub InputSxdBox(ByRef tx1 As Short, ByRef tx2 As Short, ByRef ty1 As Short, ByRef ty2 As Short, ByRef bded() As String, ByRef ans As Short, ByRef viewcl As Short)
        Dim numButtons As Short
        Dim numLabels As Short
        Dim numTexts As Short
        Dim maxBottom As Integer
        Dim maxRight As Integer
        Dim labelRight As Integer
        Dim rangeIndex As Single
        Dim labelText As String
        Dim isNumber As Short
        Dim charWidth As Integer
        Dim charHeight As Integer
        Dim ctlNo As Short
        Dim widthFactor As Single
        Dim heightFactor As Single
        Dim pgDnPressed As Boolean
        Dim pgUpPressed As Boolean
        Dim textStart() As Single
        Dim textRow() As Single
        Dim textLen() As Single
        Dim lineType() As Single
        Dim minValue() As Single
        Dim maxValue() As Single
        Dim fieldCount As Single
        Dim markerStart As Single
        Dim pos As Single
        Dim nextPos As Single
        Dim btn As Single
        Dim btnOffset As Single
        Dim sepPos As Single
        Dim btnCount As Short
        Dim lastLine As Short
        Dim boxWidth As Short
        Dim hasButtons As Short
        Dim lineNo As Short
        Dim maxLen As Short
        Dim leftSkip As Short
        Dim rightEdge As Short
        Dim leftPos As Short
        Dim rowNo As Short
        Dim fieldText As String
        Dim caption As String
        Dim isValid As Short
        Dim intValue As Integer
        Dim numValue As Double
        Dim savedLines() As String
        Dim hasUnderscore() As Short
        Dim fieldLine() As Short
        Dim btnX(,) As Short
        Dim btnY(,) As Short
        Dim btnText() As String
        Dim lineName() As String
        Dim numType() As Short
        Dim hasRange() As Short

        ' New controls are loaded from index 1 upward; TXT_dialog(0) is only measured, to get the
        ' character cell size.
        Dim FormDiag As frmDialog = New frmDialog

        boxWidth = CShort(tx2 - tx1 + 1) 'width of box

        ' With more than one line, one slot is added past the last string for the button row, and
        ' hasButtons = 1 keeps that slot out of the loops that read bded text; a single line never
        ' gets a button row.
        lastLine = CShort(UBound(bded)) 'index of last string

        hasButtons = 0

        ReDim savedLines(lastLine)

        ' savedLines keeps the array as returned by CopyArray, before any line is stripped or
        ' overwritten; every refused value puts it back into bded.
        savedLines = CopyArray(bded)
        If lastLine > 1 Then
            lastLine += 1
            hasButtons = 1
        End If

        ReDim hasUnderscore(lastLine)
        ReDim lineType(lastLine)
        ReDim fieldLine(lastLine)
        ReDim textStart(lastLine)
        ReDim textRow(lastLine)
        ReDim textLen(lastLine)

        ' PgDnUpOk = 1 puts PgUp and PgDn between OK and Esc.
        If PgDnUpOk = 1 Then
            btnCount = 4
        Else
            btnCount = 2
        End If


        'labels
        ReDim btnX(btnCount, 2)
        ReDim btnY(btnCount, 2)
        ReDim btnText(btnCount)


        ReDim lineName(lastLine)
        ReDim numType(lastLine)

        ReDim minValue(lastLine)
        ReDim maxValue(lastLine)
        ReDim hasRange(lastLine)

        ' The extra row's lineType becomes -ans, and the layout loop draws buttons only where
        ' lineType is -1, so buttons appear only when ans was 1 on entry.
        If hasButtons = 1 Then lineType(lastLine) = -ans


        'Position box
        maxLen = 0

        ' The widest raw line, with markers still included, plus a 4-character margin sets the
        ' used width, capped at the box width.
        For lineNo = 1 To lastLine - hasButtons
            If Len(bded(lineNo)) > maxLen Then
                maxLen = CShort(Len(bded(lineNo)))
            End If
        Next lineNo

        maxLen += 4

        If maxLen > boxWidth Then
            maxLen = boxWidth
        End If

        ' Example: tx1 = 1, tx2 = 80 and a longest line of 30 give maxLen 34, leftSkip Int(46 / 2)
        ' = 23 and rightEdge 1 + 23 + 34 - 1 = 57.
        leftSkip = CShort(Int((boxWidth - maxLen) / 2)) 'left corner

        rightEdge = CShort(tx1 + leftSkip + maxLen - 1)

        fieldCount = 0

        fieldText = Nothing

        For lineNo = 1 To lastLine - hasButtons

            ' A marker has the form ³name³type³min³max³. Each part is read only if the delimiter
            ' before it was found, so a partial marker leaves the later values at 0.
            pos = modUpgradeFunctions.InStr(bded(lineNo), "³")

            If pos <> 0 Then
                markerStart = pos

                nextPos = modUpgradeFunctions.InStr(pos + 1, bded(lineNo), "³")

                If nextPos <> 0 Then
                    lineName(lineNo) = Mid$(bded(lineNo), pos + 1, nextPos - pos - 1)
                    pos = nextPos

                    nextPos = modUpgradeFunctions.InStr(pos + 1, bded(lineNo), "³")
                    If nextPos <> 0 Then
                        numType(lineNo) = CShort(Val(Mid$(bded(lineNo), pos + 1, nextPos - pos - 1)))
                        pos = nextPos

                        nextPos = modUpgradeFunctions.InStr(pos + 1, bded(lineNo), "³")
                        If nextPos <> 0 Then
                            minValue(lineNo) = CSng(Val(Mid$(bded(lineNo), pos + 1, nextPos - pos - 1)))
                            pos = nextPos

                            nextPos = modUpgradeFunctions.InStr(pos + 1, bded(lineNo), "³")
                            If nextPos <> 0 Then
                                maxValue(lineNo) = CSng(Val(Mid$(bded(lineNo), pos + 1, nextPos - pos - 1)))

                                ' A numType 1 field with range 0..0 is widened to ±9999999, the
                                ' same absolute limit checked on OK; numType 0 fields keep a 0..0
                                ' range.
                                If numType(lineNo) = 1 And minValue(lineNo) = 0 And _
                                   maxValue(lineNo) = 0 Then
                                    minValue(lineNo) = -9999999
                                    maxValue(lineNo) = +9999999
                                End If

                                hasRange(lineNo) = 1
                            End If
                        End If
                    End If
                End If
                ' If any delimiter search failed, everything from the first ³ to the end of the
                ' line is removed; otherwise the cut ends at the fifth ³. Example: "Count=
                ' 5³N³0³1³10³" gives name N, numType 0, range 1 to 10, and the line becomes
                ' "Count= 5".
                If nextPos = 0 Then nextPos = Len(bded(lineNo))
                bded(lineNo) = Mid$(bded(lineNo), 1, markerStart - 1) & Microsoft.VisualBasic.Right(bded(lineNo), Len(bded(lineNo)) - nextPos)
            End If

            If Len(bded(lineNo)) > maxLen Then
                maxLen = CShort(Len(bded(lineNo)))
            End If

        Next lineNo

        ' Character cell size in twips: the first text box's width, and 1.2 times its height.
        widthFactor = 1

        heightFactor = 1.2

        charWidth = CInt(widthFactor * PixelsToTwipsX(FormDiag.TXT_dialog(0).Width))  'width of char in twips
        charHeight = CInt(heightFactor * PixelsToTwipsY(FormDiag.TXT_dialog(0).Height))  'height of char in twips

        'output buttons
        leftPos = 1
        ' rowNo equals the line index, so each line keeps its own row even when empty; leftPos
        ' stays 1, so every label starts in the first column.
        For lineNo = 1 To lastLine
            rowNo = lineNo
            If lineType(lineNo) = -1 Then
                btnText(1) = " OK "

                If btnCount = 4 Then
                    btnText(2) = " PgUp "
                    btnText(3) = " PgDn "
                    btnText(4) = " Esc "
                Else
                    btnText(2) = " Esc "
                End If


                ' Buttons are laid out in character columns, each starting two columns after the
                ' previous caption. With four buttons: OK at 1..4, PgUp at 7..12, PgDn at 15..20,
                ' Esc at 23..27. Left is (start + 2) character widths and Top is one row lower
                ' than a text line with the same index.
                btnOffset = 0
                For btn = 1 To btnCount
                    btnX(btn, 1) = btnOffset + leftPos
                    btnY(btn, 1) = rowNo + 1

                    btnX(btn, 2) = btnX(btn, 1) + Len(btnText(btn)) - 1
                    btnY(btn, 2) = rowNo + 1

                    btnOffset = btnOffset + Len(btnText(btn)) + 2

                    numButtons += 1

                    FormDiag.CMD_dialog.Load(numButtons)

                    caption = btnText(btn)

                    wingreek(caption)

                    FormDiag.CMD_dialog(numButtons).Text = caption

                    FormDiag.CMD_dialog(numButtons).Width = _
                                             TwipsToPixelsX(Len(caption) * charWidth)

                    FormDiag.CMD_dialog(numButtons).Left = _
                                             TwipsToPixelsX((btnX(btn, 1) + 1) * charWidth + charWidth)

                    FormDiag.CMD_dialog(numButtons).Top = _
                                             TwipsToPixelsY(rowNo * charHeight)
                Next btn
                ' Buttons add to fieldCount, so a form with only a button row is still shown.
                ' Because the button row is the last line, every text field has already taken its
                ' fieldCount slot, keeping fieldLine indices equal to text box indices.
                fieldCount = fieldCount + btnCount

            ElseIf bded(lineNo) <> "" Then
                ' An underscore after the first character cuts the line there, so nothing after it
                ' reaches the label or the field.
                pos = modUpgradeFunctions.InStr(bded(lineNo), "_")

                If pos > 1 Then
                    hasUnderscore(lineNo) = 1
                    bded(lineNo) = Mid$(bded(lineNo), 1, pos - 1)
                End If


                sepPos = 0
                pos = modUpgradeFunctions.InStr(bded(lineNo), "=")
                If pos <> 0 Then
                    lineType(lineNo) = 1
                    sepPos = pos
                End If

                ' ':' is checked after '=', so a line containing both becomes type 2 with the
                ' colon as separator.
                pos = modUpgradeFunctions.InStr(bded(lineNo), ":")
                If pos <> 0 Then
                    lineType(lineNo) = 2
                    sepPos = pos
                End If

                labelText = bded(lineNo)
                ' Example with leftPos 1 and rightEdge 57: "Count= 5" has sepPos 6, so the field
                ' starts at column 8 and is 47 wide. Its initial text is Mid(line, 8, 47) = "5"
                ' and the label is "Count=  ". One character after the separator is always
                ' skipped.
                If sepPos <> 0 Then
                    fieldCount += 1
                    textStart(lineNo) = leftPos + sepPos + 1
                    textRow(lineNo) = rowNo
                    textLen(lineNo) = rightEdge - textStart(lineNo) - 2
                    fieldLine(fieldCount) = lineNo
                    fieldText = Mid$(bded(lineNo), sepPos + 2, textLen(lineNo))

                    labelText = RTrim$(Mid$(bded(lineNo), 1, sepPos - 1)) & Mid$(bded(lineNo), sepPos, 1) & "  "
                End If

                numLabels += 1

                FormDiag.LAB_dialog.Load(numLabels)

                caption = labelText

                wingreek(caption)

                FormDiag.LAB_dialog(numLabels).Text = caption

                ' Labels sit 0.1 row lower than the text box of the same line. labelRight keeps
                ' the right edge, in twips, of the widest label so far.
                FormDiag.LAB_dialog(numLabels).Left = _
                                        TwipsToPixelsX((leftPos - 1) * charWidth)

                FormDiag.LAB_dialog(numLabels).Top = _
                                         TwipsToPixelsY((rowNo - 0.9) * charHeight)

                If labelRight < PixelsToTwipsX(FormDiag.LAB_dialog(numLabels).Left) + _
                    PixelsToTwipsX(FormDiag.LAB_dialog(numLabels).Width) Then

                    labelRight = PixelsToTwipsX(FormDiag.LAB_dialog(numLabels).Left) + _
                        PixelsToTwipsX(FormDiag.LAB_dialog(numLabels).Width)
                End If


                'load and position text boxes
                If sepPos <> 0 Then
                    numTexts += 1

                    FormDiag.TXT_dialog.Load(numTexts)

                    caption = fieldText

                    wingreek(caption)

                    FormDiag.TXT_dialog(numTexts).Text = caption

                    ' This Left is provisional: once every line is placed, all text boxes move to
                    ' the final labelRight, so the fields line up past the widest label.
                    FormDiag.TXT_dialog(numTexts).Left = TwipsToPixelsX(labelRight)

                    FormDiag.TXT_dialog(numTexts).Width = _
                              TwipsToPixelsX(charWidth * textLen(lineNo))

                    FormDiag.TXT_dialog(numTexts).Top = _
                              TwipsToPixelsY((rowNo - 1) * charHeight)
                End If


                ' From here bded(lineNo) holds only the field's initial text, or Nothing for a
                ' line without a separator; the prompts survive only in savedLines.
                bded(lineNo) = fieldText
                fieldText = Nothing

            End If

        Next lineNo

        ' With no field and no button, the form is never shown.
        If fieldCount = 0 Then

            ans = 0

        Else

            For ctlNo = 1 To numLabels
                FormDiag.LAB_dialog(ctlNo).Visible = True
            Next ctlNo

            For ctlNo = 1 To numTexts

                FormDiag.TXT_dialog(ctlNo).Left = TwipsToPixelsX(labelRight)

                If maxRight < PixelsToTwipsX(FormDiag.TXT_dialog(ctlNo).Left) + _
                    PixelsToTwipsX(FormDiag.TXT_dialog(ctlNo).Width) Then

                    maxRight = PixelsToTwipsX(FormDiag.TXT_dialog(ctlNo).Left) + _
                        PixelsToTwipsX(FormDiag.TXT_dialog(ctlNo).Width)
                End If

                If maxBottom < PixelsToTwipsY(FormDiag.TXT_dialog(ctlNo).Top) + _
                    PixelsToTwipsY(FormDiag.TXT_dialog(ctlNo).Height) Then

                    maxBottom = PixelsToTwipsY(FormDiag.TXT_dialog(ctlNo).Top) + _
                        PixelsToTwipsY(FormDiag.TXT_dialog(ctlNo).Height)
                End If

                FormDiag.TXT_dialog(ctlNo).Visible = True

            Next ctlNo


            'output buttons

            If numButtons > 1 AndAlso maxRight > PixelsToTwipsX(FormDiag.CMD_dialog(numButtons).Left) + _
                           PixelsToTwipsX(FormDiag.CMD_dialog(numButtons).Width) Then

                ' When the text boxes reach further right than the last button (Esc), that button
                ' moves so that its right edge ends one character width short of the widest text
                ' box.
                FormDiag.CMD_dialog(numButtons).Left = TwipsToPixelsX(maxRight - PixelsToTwipsX(FormDiag.CMD_dialog(numButtons).Width) - charWidth)

            End If


            ' Buttons can still widen or deepen the form, for example when there are no text
            ' boxes.
            For ctlNo = 1 To numButtons

                If maxRight < PixelsToTwipsX(FormDiag.CMD_dialog(ctlNo).Left) + _
                       PixelsToTwipsX(FormDiag.CMD_dialog(ctlNo).Width) Then

                    maxRight = PixelsToTwipsX(FormDiag.CMD_dialog(ctlNo).Left) + _
                           PixelsToTwipsX(FormDiag.CMD_dialog(ctlNo).Width)
                End If

                If maxBottom < PixelsToTwipsY(FormDiag.CMD_dialog(ctlNo).Top) + _
                            PixelsToTwipsY(FormDiag.CMD_dialog(ctlNo).Height) Then

                    maxBottom = PixelsToTwipsY(FormDiag.CMD_dialog(ctlNo).Top) + _
                            PixelsToTwipsY(FormDiag.CMD_dialog(ctlNo).Height)
                End If

                FormDiag.CMD_dialog(ctlNo).Visible = True

            Next ctlNo


            ' The form gets one character width of margin on the right, and 1.5 rows plus 8 twips
            ' below the lowest control. It is centred on the primary screen per axis only where it
            ' fits; otherwise the default position is kept.
            FormDiag.Width = TwipsToPixelsX(maxRight + charWidth)

            FormDiag.Height = TwipsToPixelsY(maxBottom + 1.5 * charHeight + 8)

            Dim formTop As Integer
            Dim formLeft As Integer

            formTop = CInt((PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) - PixelsToTwipsY(FormDiag.Height)) / 2)
            formLeft = CInt((PixelsToTwipsX(Screen.PrimaryScreen.Bounds.Width) - PixelsToTwipsX(FormDiag.Width)) / 2)

            If formLeft > 0 Then
                FormDiag.Left = TwipsToPixelsX(formLeft)
            End If
            If formTop > 0 Then
                FormDiag.Top = TwipsToPixelsY(formTop)
            End If

            FormDiag.ShowDialog()

            Dim okPressed As Boolean

            ' The flags are read after ShowDialog returns. OK is tested first, then PgDn, then
            ' PgUp.
            okPressed = FormDiag.fOk
            pgDnPressed = FormDiag.fPgDn
            pgUpPressed = FormDiag.fPgUp

            If okPressed Then
                ans = 1

                ' Fields are checked in text box order, and each accepted value is written back to
                ' its line. The first refused value calls hxos, sets ans to 0, restores the
                ' original lines into bded and stops, which discards values already written.
                For ctlNo = 1 To numTexts

                    fieldText = FormDiag.rText(ctlNo)
                    rangeIndex = fieldLine(ctlNo)

                    ' For '=' fields, D, E, d or e are refused because Val reads them as
                    ' exponents, for example "1E5" as 100000.
                    If lineType(rangeIndex) = 1 And _
                       (modUpgradeFunctions.InStr(fieldText, "D") <> 0 Or modUpgradeFunctions.InStr(fieldText, "E") <> 0 Or _
                        modUpgradeFunctions.InStr(fieldText, "d") <> 0 Or modUpgradeFunctions.InStr(fieldText, "e") <> 0) Then

                        hxos()

                        ans = 0

                        bded = CopyArray(savedLines)

                        Exit For
                    End If

                    ' numType 0, also the value for a line without a marker, needs a whole number
                    ' within ±32000 and within min..max. Example: with range 1..10, "12.5" fails
                    ' the whole-number test and "40" fails the range.
                    If numType(rangeIndex) = 0 Then

                        CheckIfStrIsNumber(fieldText, isNumber, "+-")

                        If isNumber = 1 Then

                            numValue = Val(fieldText)

                            isValid = 1

                            If Int(numValue) <> numValue Or numValue > 32000 Or numValue < -32000 Then
                                isValid = 0
                            Else

                                intValue = CShort(Int(numValue))
                                If intValue < minValue(rangeIndex) Or intValue > maxValue(rangeIndex) Then

                                    isValid = 0

                                End If

                            End If

                        Else
                            isValid = 0
                        End If


                        If isValid = 0 Then

                            hxos()

                            ans = 0
                            bded = CopyArray(savedLines)

                            Exit For
                        End If


                    ElseIf numType(rangeIndex) = 1 Then


                        ' numType 1 allows fractions. Values beyond ±9999999 are refused, then
                        ' CInt rounds half to even before the range test, so 10.5 passes a 1..10
                        ' range while 10.6 does not; the typed text is stored, not the rounded
                        ' value.
                        numValue = Val(fieldText)

                        isValid = 1

                        CheckIfStrIsNumber(fieldText, isNumber, "+-")

                        If isNumber = 1 Then

                            If numValue > 9999999 Or numValue < -9999999 Then

                                isValid = 0

                            Else

                                intValue = CInt(numValue)
                                If intValue < minValue(rangeIndex) Or intValue > maxValue(rangeIndex) Then

                                    isValid = 0

                                End If

                            End If

                        Else
                            isValid = 0
                        End If


                        If isValid = 0 Then

                            hxos()


                            ans = 0
                            bded = CopyArray(savedLines)

                            Exit For
                        End If

                    End If


                    ' Any other numType value reaches this line unchecked.
                    bded(fieldLine(ctlNo)) = fieldText

                Next ctlNo


            ElseIf pgDnPressed Then
                ' In the PgDn and PgUp branches, bded keeps the initial field texts, not the
                ' original lines.
                ans = 3
            ElseIf pgUpPressed Then
                ans = 2

            Else
                ans = 0
            End If
        End If

        ' The work arrays are released and the form disposed; bded and ans are the only results.
        hasUnderscore = Nothing
        lineType = Nothing
        textStart = Nothing
        textRow = Nothing
        textLen = Nothing
        fieldLine = Nothing
        btnX = Nothing
        btnY = Nothing
        lineName = Nothing
        numType = Nothing
        minValue = Nothing
        maxValue = Nothing
        btnText = Nothing
        hasRange = Nothing

        FormDiag.Dispose()
        FormDiag = Nothing

    End Sub


End Module
End Namespace

' Reads line-style and hatch-pattern text files and turns their entries into strings for the rest
' of the program. The two line-style readers build a 1-based string array and hand it to
' oProp(mIndex).SetLineStyles. CreateACADPatternHatchString packs one named hatch pattern into a
' length-prefixed string of 4-character numeric fields, and GetAcadPatData unpacks that same
' layout, so the two must change together. Each reader opens its file on a FreeFile handle and
' closes it before returning. TransLongXY runs an integer point through oMath(mIndex).
Imports Microsoft.VisualBasic.Compatibility

Partial Module prgSxd4
    ''' <summary>
    ''' Returns the result of SetLineStyles, or False when the file is missing, the header or count
    ''' is bad, or any read fails; the array is 1-based and element 0 stays empty.
    ''' </summary>
    Public Function SetCYRAZOLineStyles(ByRef sStyleFile As String, ByRef mIndex As Integer) As Boolean
        Dim IO As Short
        Dim Data, Name As String
        Dim HowMany As Integer
        Dim i As Short
        Dim LineByLineStyles() As String
        On Error GoTo Errout
        If Not IsFile(sStyleFile) Then
            GoTo Errout
        End If
        IO = FreeFile()
        FileOpen(IO, sStyleFile, OpenMode.Input)
        Data = LineInput(IO) 'Format "Cyrazo-LineStyles
        ' The first line must read CYRAZO-LINESTYLES, ignoring case and surrounding spaces. The
        ' second line is skipped, and the third gives the count.
        If UCase(Trim(Data)) <> "CYRAZO-LINESTYLES" Then GoTo Errout
        Data = LineInput(IO)
        Data = LineInput(IO)
        ' Val of a non-numeric line gives 0, which is rejected below; a count of 300 is cut to
        ' 255.
        HowMany = Val(Data)
        If HowMany <= 0 Then GoTo Errout
        If HowMany > 255 Then HowMany = 255
        ReDim LineByLineStyles(HowMany)
        For i = 1 To HowMany
            ' If the file holds fewer lines than the count, LineInput raises an error and the
            ' function returns False without setting styles.
            Data = LineInput(IO)
            LineByLineStyles(i) = Data
        Next i
        SetCYRAZOLineStyles = oProp(mIndex).SetLineStyles(LineByLineStyles)
        FileClose(IO)
        Exit Function
Errout:
        ' IO is 0 until FreeFile assigns a handle, so this closes the file only when it was
        ' opened.
        If IO Then FileClose(IO)
    End Function

    ''' <summary>
    ''' Each "*" line sets the current style name, and each following "A" line becomes one
    ''' "Name,definition" entry. Complex lines with bracketed elements have their inner tokens
    ''' joined with "|" instead of ",". At most 255 entries are kept, matching the size of
    ''' sLineStyles. Returns False when the file is missing or no entry was built.
    ''' </summary>
    Public Function SetACADLineStyles(ByRef sStyleFile As String, ByRef mIndex As Integer) As Boolean
        Dim Data, Name As String
        Dim dSum As Integer
        If Not IsFile(sStyleFile) Then Exit Function
        ' From here a runtime error skips to the next statement instead of leaving the function.
        On Error Resume Next
        Dim dcount, IO As Short
        Dim HowMany, i As Short
        Dim sData, sDat(), sComma, ShxFile, ShxName, sFullShxFile As String
        Dim DatVals() As Single
        Dim iters, smallest, bIndex As Short
        Dim TheCount As Integer
        Dim sLineStyles(255), s2 As String
        Dim bComplex As Boolean
        Dim extype() As Byte
        Dim bytevar As Short
        Dim ex As Short, iTmp As String
        Dim FoundOne As Boolean
        Dim Numofbytes As Short
        sComma = ","
        IO = FreeFile()
        FileOpen(IO, sStyleFile, OpenMode.Input)
        Do While Not EOF(IO)
            Data = LineInput(IO)
            Data = Trim(Data)
            If Left(Data, 1) = "*" Then
                dcount = GetToken(Data, sDat, sComma)
                If dcount > 0 Then
                    Name = sDat(1)
                    ' The name is the first comma token without its leading "*".
                    Name = Mid(Name, 2)
                End If
            ElseIf Left(Data, 1) = "A" And Len(Name) <> 0 Then
                If InStr(Data, "[") = 0 And InStr(Data, "]") = 0 Then
                    If InStr(1, Data, "shx", CompareMethod.Text) = 0 Then
                        TheCount = TheCount + 1
                        ' Mid keeps the comma that follows "A", so "*DASHED" with "A,.5,-.25"
                        ' gives "DASHED,.5,-.25", the same "Name," form that the complex branch
                        ' builds.
                        sLineStyles(TheCount) = Name & (Trim(Mid(Data, 2, Len(Data) - 1)))
                        If TheCount = 255 Then Exit Do
                        GoTo Continues
                    Else
                        ' A line that mentions shx but has no brackets is skipped.
                        GoTo Continues
                    End If
                End If
                ' The count is raised before building, so the new entry starts empty and is filled
                ' by concatenation below.
                TheCount = TheCount + 1
                ' Shape files are looked up in the folder that sTrimFPath derives from the style
                ' file's path.
                ShxFile = sTrimFPath(sStyleFile)
                HowMany = GetToken(Data, sDat, sComma)
                If HowMany > 0 Then
                    ' Token 1 is the "A" itself, so parsing starts at token 2.
                    For i = 2 To HowMany
                        sDat(i) = Trim(sDat(i))
                        If Left(sDat(i), 1) = "[" Then
                            bComplex = True
                            If Mid(sDat(i), 2, 1) <> Chr(34) Then
                                ' A bracket not followed by a quote is a shape reference: the
                                ' shape name follows "[", and the next token names the file, with
                                ' any closing "]" removed.
                                ShxName = Mid(sDat(i), 2)
                                If InStr(1, sDat(i + 1), "]") > 0 Then
                                    sFullShxFile = Left(sDat(i + 1), Len(sDat(i + 1)) - 1)
                                Else
                                    sFullShxFile = sDat(i + 1)
                                End If
                                If IsFile(ShxFile & sFullShxFile) Then
                                    ReadSHXFile(ShxFile & sFullShxFile, 0, ShxName, extype)
                                    s2 = vbNullString
                                    ' The shape bytes from 1 to one below the upper bound are
                                    ' written as space-separated decimal numbers in place of the
                                    ' file token, and the "]" is kept when it was there.
                                    Numofbytes = UBound(extype, 1)
                                    For bytevar = 1 To Numofbytes - 1
                                        s2 = s2 & " " & extype(bytevar)
                                    Next bytevar
                                    If InStr(1, sDat(i + 1), "]") > 0 Then
                                        sDat(i + 1) = s2 & "]"
                                    Else
                                        sDat(i + 1) = s2
                                    End If
                                    sLineStyles(TheCount) = sLineStyles(TheCount) & sDat(i) & "|"
                                    ' Moves on to the file token, which now holds the byte list,
                                    ' so the shared code below appends it.
                                    i = i + 1
                                Else
                                    bComplex = False
                                    ' When the shape file is missing, the whole bracketed group is
                                    ' skipped up to its "]" token; with no "]" the line is cut
                                    ' short at Bailout.
                                    Do While InStr(1, sDat(i), "]") = 0
                                        If i > HowMany Then GoTo Bailout
                                        i = i + 1
                                    Loop
                                    i = i + 1
                                End If
                            Else
                                ' A quoted text element keeps its text, but with its double quotes
                                ' changed to single quotes.
                                sDat(i) = Replace(sDat(i), Chr(34), "'")
                            End If
                        End If
                        ' The closing token turns complex mode off before it is appended, so it
                        ' gets a trailing "," and the elements after the bracket are
                        ' comma-separated again.
                        If Right(sDat(i), 1) = "]" Then bComplex = False
                        ' These replacements put a 0 before each bare decimal point. For tokens A,
                        ' .5, ["T", S=.1] the entry becomes "Name,0.5,['T'|S=0.1]".
                        If InStr(1, sDat(i), "=.") > 0 Then
                            sDat(i) = Replace(sDat(i), "=.", "=0.")
                        End If
                        If InStr(1, sDat(i), "=-.") > 0 Then
                            sDat(i) = Replace(sDat(i), "=-.", "=-0.")
                        End If
                        If Left(sDat(i), 1) = "." Then
                            sDat(i) = "0" & sDat(i)
                        End If
                        If InStr(1, sDat(i), "-.") > 0 Then
                            sDat(i) = Replace(sDat(i), "-.", "-0.")
                        End If

                        If bComplex = True Then
                            sLineStyles(TheCount) = sLineStyles(TheCount) & sDat(i) & "|"
                        Else
                            sLineStyles(TheCount) = sLineStyles(TheCount) & sDat(i) & ","
                        End If

                    Next i
Bailout:
                    ' Removes the separator left after the last token and then puts the style name
                    ' in front.
                    If Right(sLineStyles(TheCount), 1) = "," Then sLineStyles(TheCount) = Left(sLineStyles(TheCount), Len(sLineStyles(TheCount)) - 1)
                    sLineStyles(TheCount) = Name & "," & sLineStyles(TheCount)
                End If
                If TheCount = 255 Then Exit Do
            End If
Continues:
        Loop
        ' ReDim Preserve trims the unused slots before the array is handed on.
        If TheCount Then
            ReDim Preserve sLineStyles(TheCount)
            SetACADLineStyles = oProp(mIndex).SetLineStyles(sLineStyles)
        End If
        FileClose(IO)
Exit_Sub:
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the plain definition of the named style ("Name" followed by the text after "A"),
    ''' matched without regard to case. It returns an empty string when the style is absent or its
    ''' first plain "A" line mentions shx. Bracketed lines are passed over, and each new "*" header
    ''' resets the match.
    ''' </summary>
    Public Function sACADLineStyleString(ByRef sStyleFile As String, ByRef sStyleName As String) As String
        Dim IO As Short
        Dim Data, Name As String
        Dim sDat() As String
        Dim ShxFile, sComma As String
        Dim bFound As Boolean
        If Not IsFile(sStyleFile) Then GoTo Exit_Sub
        sComma = ","
        IO = FreeFile()
        FileOpen(IO, sStyleFile, OpenMode.Input)
        Do While Not EOF(IO)
            Data = LineInput(IO)
            Data = Trim(Data)
            If Left(Data, 1) = "*" Then
                If GetToken(Data, sDat, sComma) > 0 Then
                    Name = sDat(1)
                    Name = Mid(Name, 2)
                    bFound = (UCase(sStyleName) = UCase(Name))
                End If
            ElseIf Left(Data, 1) = "A" And bFound And Len(Name) <> 0 And InStr(Data, "[") = 0 And InStr(Data, "]") = 0 Then
                If InStr(1, Data, "shx", CompareMethod.Text) <> 0 Then
                    Exit Do
                Else
                    sACADLineStyleString = Name & (Trim(Mid(Data, 2, Len(Data) - 1)))
                    Exit Do
                End If
            End If
        Loop
        FileClose(IO)
Exit_Sub:
    End Function
    ''' <summary>
    ''' Returns the packed hatch string for one named pattern, or an empty string when the file,
    ''' name or pattern lines are missing. Because sScale is ByRef, a value of zero or less is also
    ''' set to 1 in the caller's variable.
    ''' </summary>
    Public Function CreateACADPatternHatchString(ByRef sPatFile As String, ByVal sPatternName As String, ByRef RotAngle As Single, ByRef sScale As Single) As String
        If sScale <= 0 Then sScale = 1
        sPatternName = Trim(sPatternName)
        If Not IsFile(sPatFile) Then GoTo Exit_Sub
        ' A name of just "*" or nothing cannot match anything; a leading "*" is removed so the
        ' name compares with header names stored without it.
        If (Len(sPatternName) = 0) Or (sPatternName = "*") Then GoTo Exit_Sub
        If Mid(sPatternName, 1, 1) = "*" Then
            sPatternName = Mid(sPatternName, 2, Len(sPatternName) - 1)
        End If
        Dim IO As Short
        Dim Data, sComma, PatternName, PatternDescription, DataBlock As String
        Dim LinesInPattern, m_ObjIdx, TotalPatternLen As Integer
        Dim dIndex As Short
        Dim dcount, tDiv, mCount As Integer
        Dim AngleInPrimitive() As Single
        Dim xInPrimitive() As Single, yInPrimitive() As Single
        Dim dxInPrimitive() As Single, dyInPrimitive() As Single
        Dim DashInPrimitive() As Object
        Dim sDash() As String
        Dim fDash() As Single
        Dim iReturnTo As Short
        Dim LineStart, k, j As Integer
        Dim sData, tDat(), tPattern, tDescrip As String
        Dim strValue() As Single
        Dim ib As Short
        sComma = ","
        IO = FreeFile()
        FileOpen(IO, sPatFile, OpenMode.Input)
        ' Blank lines and ";" lines are skipped. A "*" line closes the previous pattern and starts
        ' a new one, and other lines add pattern lines to the current pattern. ib counts the
        ' headers seen, so lines before the first header are ignored.
        Do While Not EOF(IO)
            Data = LineInput(IO)
            sData = Trim(Data)
            Data = RTrim(Data)
            If Len(Data) = 0 Then GoTo SkipLoop
            If (Mid(sData, 1, 1) = ";") Then GoTo SkipLoop
            If (Mid(sData, 1, 1) = "*") Then
                'A new pattern is starting
                If (ib <> 0) Then
                    'If the pattern we just read matches the one we want, then...
                    If UCase(tPattern) = UCase(sPatternName) Then
                        'a matching pattern without lines gives no hatch string
                        If LinesInPattern <= 0 Then GoTo bailout
                        'the pattern we just read had lines, so build the hatch string
                        iReturnTo = 1
                        GoTo Make_HatchStr
                    End If
                End If
                'Read the data into temporary arrays
                '   If it turns out that this is the pattern we want,
                '   we will copy the temp values into our real arrays
                '   with the correct size
                ib = ib + 1
                LinesInPattern = 0
                LineStart = 0
                ReDim AngleInPrimitive(LinesInPattern)
                ReDim xInPrimitive(LinesInPattern)
                ReDim yInPrimitive(LinesInPattern)
                ReDim dxInPrimitive(LinesInPattern)
                ReDim dyInPrimitive(LinesInPattern)
                ReDim DashInPrimitive(LinesInPattern)
                tPattern = vbNullString
                tDescrip = vbNullString
                ReDim tDat(0)
                ' A trailing comma is dropped so it does not produce an empty last token.
                If Right(Data, 1) = sComma Then Data = Mid(Data, 1, Len(Data) - 1)
                dcount = GetToken(Data, tDat, sComma)
                If dcount > 0 Then
                    tPattern = Trim$(tDat(1))
                    If Mid(tPattern, 1, 1) = "*" Then
                        tPattern = Mid(tPattern, 2, Len(tPattern) - 1)
                    End If
                End If
                If (dcount > 1) Then
                    ' The description is everything after the first comma of the trimmed line, so
                    ' it keeps any commas of its own; "*BRICK,Brick wall, red" gives "Brick wall,
                    ' red".
                    dIndex = InStr(sData, sComma)
                    If dIndex <> 0 And Len(sData) > dIndex Then tDescrip = Trim$(Mid$(sData, dIndex + 1, Len(sData) - dIndex))
                End If
            ElseIf (ib <> 0) Then
                ReDim tDat(0)
                If Right(Data, 1) = sComma Then Data = Mid(Data, 1, Len(Data) - 1)
                dcount = GetToken(Data, tDat, sComma)
                ' Lines with fewer than five values are ignored. The first five values are the
                ' angle, the x and y origin, and the dx and dy offsets, and any further values are
                ' dash lengths.
                If dcount >= 5 Then
                    LinesInPattern = LinesInPattern + 1
                    ReDim Preserve AngleInPrimitive(LinesInPattern)
                    ReDim Preserve xInPrimitive(LinesInPattern)
                    ReDim Preserve yInPrimitive(LinesInPattern)
                    ReDim Preserve dxInPrimitive(LinesInPattern)
                    ReDim Preserve dyInPrimitive(LinesInPattern)
                    ReDim Preserve DashInPrimitive(LinesInPattern)
                    ReDim strValue(5)
                    For k = 1 To 5
                        strValue(k) = CSng(Val(tDat(k)))
                    Next k
                    AngleInPrimitive(LinesInPattern) = strValue(1)
                    xInPrimitive(LinesInPattern) = strValue(2)
                    yInPrimitive(LinesInPattern) = strValue(3)
                    dxInPrimitive(LinesInPattern) = strValue(4)
                    dyInPrimitive(LinesInPattern) = strValue(5)
                    If dcount >= 5 Then
                        ' The dash array is 1-based with dcount-5 entries, so a line with exactly
                        ' five values stores an empty dash list with an upper bound of 0.
                        ReDim fDash(dcount - 5)
                        For k = 6 To dcount
                            fDash(k - 5) = CSng(Val(tDat(k)))
                        Next k
                        LineStart = LineStart + ((dcount - 5) * 4)
                    Else
                        ReDim fDash(0)
                    End If
                    ' Each pattern line gets its own copy of the dash array, because fDash is
                    ' reused for the next line.
                    DashInPrimitive(LinesInPattern) = VB6.CopyArray(fDash)
                End If
            End If
SkipLoop:
        Loop
        ' Handles a matching pattern that is the last one in the file, where no further header
        ' triggers the build.
        If (ib <> 0) Then
            If UCase(tPattern) = UCase(sPatternName) Then
                If LinesInPattern > 0 Then
                    iReturnTo = 2
                    GoTo Make_HatchStr
                End If
            End If
        End If
bailout:
        FileClose(IO)
        CreateACADPatternHatchString = DataBlock
        Exit Function
' Layout: name length, name, description length, description, rotation, scale and line count. For
' each line come five values, its dash count and then its dashes. GetAcadPatData reads every
' number as 4 characters in this order.
Make_HatchStr:
        DataBlock = LibMath.Mkl(Len(tPattern))
        DataBlock = DataBlock & tPattern
        DataBlock = DataBlock & LibMath.Mkl(Len(tDescrip))
        DataBlock = DataBlock & tDescrip
        DataBlock = DataBlock & LibMath.Mks(RotAngle)
        DataBlock = DataBlock & LibMath.Mks(sScale)
        DataBlock = DataBlock & LibMath.Mkl(LinesInPattern)
        For m_ObjIdx = 1 To LinesInPattern
            DataBlock = DataBlock & LibMath.FnMks5(AngleInPrimitive(m_ObjIdx), xInPrimitive(m_ObjIdx), yInPrimitive(m_ObjIdx), dxInPrimitive(m_ObjIdx), dyInPrimitive(m_ObjIdx))
            ' The upper bound of the 1-based dash array is the dash count, so a line with no
            ' dashes writes a count of 0 and no values.
            tDiv = UBound(DashInPrimitive(m_ObjIdx))
            ReDim fDash(tDiv)
            fDash = DashInPrimitive(m_ObjIdx)
            DataBlock = DataBlock & LibMath.Mkl(tDiv)
            If tDiv Then
                For mCount = 1 To tDiv
                    DataBlock = DataBlock & LibMath.Mks(fDash(mCount))
                Next mCount
            End If
        Next m_ObjIdx
        ' iReturnTo stands in for a return address; both calls go back to bailout, which closes
        ' the file and returns DataBlock.
        If iReturnTo = 1 OrElse iReturnTo = 2 Then GoTo bailout
        MsgBox("Make_HatchStr_Ret error at CreateACADPatternHatchString")
Exit_Sub:
    End Function
    ''' <summary>
    ''' Returns True after unpacking every line, and False for an empty string, a zero line count or
    ''' any read error. The output arguments may still hold values that were set before the failure.
    ''' </summary>
    Public Function GetAcadPatData(ByRef sHatchString As String, ByRef sPatName As String, ByRef sPatDescription As String, ByRef RotAngle As Single, ByRef sScale As Single, ByRef lineCount As Integer, ByRef vAngle() As Single, ByRef vOrgX() As Single, ByRef vOrgY() As Single, ByRef vDx() As Single, ByRef vDy() As Single, ByRef vSteps() As Object) As Boolean
        Dim stmpDash As Object
        Dim StrLen As Integer
        Dim sPtr As Integer
        Dim i, j As Integer
        Dim lLen As Integer
        On Error GoTo Errout
        If Len(sHatchString) = 0 Then Exit Function
        sPtr = 1
        lLen = 4
        ' sPtr is a 1-based character position. For the name "BRICK", characters 1 to 4 hold the
        ' length 5, the name fills 5 to 9, and the description length starts at 10.
        StrLen = LibMath.cvl(Mid$(sHatchString, sPtr, lLen))
        sPtr = sPtr + lLen
        sPatName = Mid$(sHatchString, sPtr, StrLen)
        sPtr = sPtr + StrLen
        lLen = 4
        StrLen = LibMath.cvl(Mid$(sHatchString, sPtr, lLen))
        sPtr = sPtr + lLen
        sPatDescription = Mid$(sHatchString, sPtr, StrLen)
        sPtr = sPtr + StrLen
        lLen = 4
        RotAngle = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
        sPtr = sPtr + lLen
        lLen = 4
        sScale = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
        sPtr = sPtr + lLen
        lLen = 4
        lineCount = LibMath.cvl(Mid$(sHatchString, sPtr, lLen))
        ' The header fields are already filled when this returns False for a pattern with no
        ' lines.
        If lineCount = 0 Then Exit Function
        ReDim vAngle(lineCount)
        ReDim vOrgX(lineCount)
        ReDim vOrgY(lineCount)
        ReDim vDx(lineCount)
        ReDim vDy(lineCount)
        ReDim vSteps(lineCount)
        ' sPtr is moved past the line count only here, after the zero check.
        sPtr = sPtr + 4
        For i = 1 To lineCount
            lLen = 4
            vAngle(i) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            lLen = 4
            vOrgX(i) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            lLen = 4
            vOrgY(i) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            lLen = 4
            vDx(i) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            lLen = 4
            vDy(i) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            lLen = 4
            StrLen = LibMath.cvl(Mid$(sHatchString, sPtr, lLen))
            sPtr = sPtr + lLen
            ' Dash values go into a 1-based array; index 0 is unused and a count of 0 leaves it
            ' empty.
            ReDim stmpDash(StrLen)
            lLen = 4
            For j = 1 To StrLen
                stmpDash(j) = LibMath.cvs(Mid$(sHatchString, sPtr, lLen))
                sPtr = sPtr + lLen
            Next j
            vSteps(i) = stmpDash
        Next i
        GetAcadPatData = True
        Exit Function
Errout:
    End Function
    ''' <summary>
    ''' Converts the integer point to Single, transforms it with mat2d through oMath(mIndex), and
    ''' writes it back with CInt. CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Sub TransLongXY(ByRef X As Integer, ByRef Y As Integer, ByRef mat2d(,) As Single, ByRef mIndex As Integer)
        Dim tx, ty As Single
        tx = X
        ty = Y
        oMath(mIndex).Transform2xy(tx, ty, mat2d)
        X = CInt(tx)
        Y = CInt(ty)
    End Sub
End Module

Partial Module prgSxd4
    Public Sub PlayAcadPat(ByRef hDC As Integer, ByRef sPatName As String, ByRef sPatDescription As String, ByRef lineCount As Integer, ByRef vAngle() As Single, ByRef vOrgX() As Single, ByRef vOrgY() As Single, ByRef vDx() As Single, ByRef vDy() As Single, ByRef vSteps() As Object, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sAngle As Single, ByRef MagnCoef As Single, ByRef fIsScale As Boolean, ByRef vMat2d(,) As Single, ByRef cColor As Integer, ByRef LeftMarg As Integer, ByRef TopMarg As Integer, ByRef mIndex As Integer)
        'Draws the acad pat to the page.

        Dim AbsStep, nStep, Lin As Integer
        Dim dLoc() As Object
        Dim AbsDx, AbsDy As Integer
        Dim xClCent, yClCent, xLnCent, yLnCent As Single
        Dim vClDx1, vClDx2, vClDy1, vClDy2 As Single
        Dim xLMin, xLMax, yLMin, yLMax As Integer
        Dim xClOrg, yClOrg, xNClOrg As Single
        Dim xGlCent, yGlCent, x2, y2 As Single
        Dim Mat(,) As Single, iRetCode As Short
        Dim LngX1, LngY1, LngX2, LngY2 As Integer
        Dim vP1(4), vP2(4) As Single
        Dim vDim, vDimDeg, vDimPt, vDimPtMin, DimCycle As Single

        xClCent = (xMin + xMax) / 2
        yClCent = (yMin + yMax) / 2
        ' Corner coordinates sit at indices 1 to 4, matching the 1-based arrays used throughout.
        vP1(1) = xMin : vP1(2) = xMax : vP1(3) = xMax : vP1(4) = xMin
        vP2(1) = yMin : vP2(2) = yMin : vP2(3) = yMax : vP2(4) = yMax

        'Gira il riscontro rispetto al corrispondente punto nel piano CLASSIC
        If sAngle <> 0 Then
            ' Rotating the origins and angles writes back into the caller's arrays, so a second
            ' call with the same arrays rotates them again.
            ReDim Mat(3, 3)
            Cyrazo.LibMath.Rot2dMat(sAngle, 0, 0, iRetCode, Mat)
            For Lin = 1 To lineCount
                vAngle(Lin) = vAngle(Lin) + sAngle
                Cyrazo.LibMath.Transform2xy(vOrgX(Lin), vOrgY(Lin), Mat)
            Next
        End If

        ' A negative MagnCoef asks for automatic magnification. Its absolute value sets how many
        ' of the largest dash cycles must fit into the smallest box extent. For example, an extent
        ' of 100, a largest cycle of 5 and MagnCoef -4 give 100 / (4 * 5) = 5.
        If MagnCoef < 0 Then
            vDim = 0
            'Cerca la dimensione massima
            For Lin = 1 To lineCount
                'Estrae i passi dell'istruzione che controlla la linea
                'AbsStep = Dati del tratto
                AbsStep = UBound(vSteps(Lin))
                ReDim dLoc(AbsStep)
                dLoc = vSteps(Lin)

                ' A nonzero UBound means dash values sit at indices 1..AbsStep. A zero UBound
                ' means a continuous line, and then only the row spacing counts.
                If AbsStep Then
                    'Se c'è dash
                    vDimDeg = 0
                    For nStep = 1 To AbsStep
                        'Dimensione in gradi del ciclo (dash+gap)
                        vDimDeg = vDimDeg + Math.Abs(dLoc(nStep))
                    Next
                    'Dimensione in gradi massima del disegno
                    vDim = IIf(vDimDeg > vDim, vDimDeg, vDim)
                Else
                    'Se c'è solo punto cerco la distanza massima
                    vDim = IIf(vDim < vDy(Lin), vDy(Lin), vDim)
                End If
            Next

            'Cerca la distanza
            vDimPtMin = Single.MaxValue
            xLnCent = xClCent
            yLnCent = yClCent
            For Lin = 1 To lineCount
                'Trova i limiti del sistema di coordinate locale
                Cyrazo.prgNew2.FindLocalCoorSystemBounds(xLnCent, yLnCent, vAngle(Lin), vP1, vP2, vClDx1, vClDx2, vClDy1, vClDy2)
                vDimPt = Cyrazo.prgNew2.dist_pt2pt(vClDx1, 0, vClDx2, 0)
                vDimPtMin = IIf(vDimPt < vDimPtMin, vDimPt, vDimPtMin)
                vDimPt = Cyrazo.prgNew2.dist_pt2pt(0, vClDy1, 0, vClDy2)
                vDimPtMin = IIf(vDimPt < vDimPtMin, vDimPt, vDimPtMin)
            Next
            MagnCoef = vDimPtMin / (Math.Abs(MagnCoef) * vDim) 'Calcola magnificazione massima da applicare
        End If


        'Ciclo principale: disegna le linee
        For Lin = 1 To lineCount
            'Trova i limiti del sistema di coordinate locale
            xLnCent = xClCent + (vOrgX(Lin) * MagnCoef)
            yLnCent = yClCent + (vOrgY(Lin) * MagnCoef)
            Cyrazo.prgNew2.FindLocalCoorSystemBounds(xLnCent, yLnCent, vAngle(Lin), vP1, vP2, vClDx1, vClDx2, vClDy1, vClDy2)

            'Estrae i passi dell'istruzione che controlla la linea
            'AbsStep = Dati del tratto
            AbsStep = UBound(vSteps(Lin))
            ReDim dLoc(AbsStep)
            dLoc = vSteps(Lin)

            If AbsStep <> 0 Then
                'Se c'è dash, calcola la lunghezza del ciclo 'punto-gap'
                DimCycle = 0
                For nStep = 1 To AbsStep
                    ' Length of one dash-gap cycle at the current magnification. For example,
                    ' steps 0.5 and -0.25 with MagnCoef 2 give 1.5.
                    DimCycle = DimCycle + Math.Abs(dLoc(nStep) * MagnCoef)
                Next

                'Calcola y massima e minima del disegno e del primo e sec. punto
                yLMin = Int(-(vClDy1 / (vDy(Lin) * MagnCoef) + Math.Sign(vDy(Lin)) * 0.5))
                yLMax = Int(vClDy2 / (vDy(Lin) * MagnCoef) + (Math.Sign(vDy(Lin)) * 0.5))
                ' The Step sign lets the loop run downward when a negative vDy makes yLMax smaller
                ' than yLMin.
                For AbsDy = yLMin To yLMax Step Math.Sign(yLMax - yLMin)
                    'Valuta quante volte va disegnato il ciclo fisso (punto-gap) e cerca xMin e xMax
                    'a partire dalla x=0 locale locale
                    xLMin = Int(-(vClDx1 / DimCycle) - 0.5)
                    xLMax = Int((vClDx2 / DimCycle) + 0.5)
                    ' xNClOrg is this row's stagger, AbsDy * vDx, rounded to a whole number of
                    ' cycles. Subtracting it at the next step keeps each row's start within about
                    ' half a cycle of local x=0, so xLMin..xLMax still covers the box. For
                    ' example, a cycle of 2 and a stagger of 0.7 at row 5 give 3.5; Math.Round
                    ' gives 2, so 4 is removed and the row starts at -0.5.
                    xNClOrg = Math.Round(AbsDy * vDx(Lin) * MagnCoef / DimCycle)
                    xNClOrg = xNClOrg * DimCycle
                    For AbsDx = xLMin To xLMax Step Math.Sign(xLMax - xLMin)
                        'Riposiziona l'origine locale all'inizio della serie di cicli
                        xClOrg = ((AbsDx * DimCycle) + (AbsDy * vDx(Lin) * MagnCoef)) - xNClOrg
                        yClOrg = AbsDy * vDy(Lin) * MagnCoef

                        'Trova il punto 1 e 2 della prima linea da tracciare
                        'Viene trovato l'origine della linea e spostato di nstep*dLoc
                        'da esso deriva gli estremi dal punto di vista trig
                        Cyrazo.prgNew2.Local2Global(xLnCent, yLnCent, xClOrg, yClOrg, vAngle(Lin), xGlCent, yGlCent)
                        For nStep = 1 To AbsStep
                            'Se è negativo lascia il punto 2 uguale al punto 1
                            Cyrazo.prgNew2.Local2Global(xGlCent, yGlCent, Math.Abs(dLoc(nStep) * MagnCoef), 0, vAngle(Lin), x2, y2)
                            ' A negative step is a gap: the pen still advances to x2 but nothing
                            ' is drawn. A zero step gives coincident end points and is drawn as a
                            ' pixel.
                            If dLoc(nStep) >= 0 Then
                                ' Points are converted to integer device coordinates, then
                                ' transformed by vMat2d, and only then shifted by the margins, so
                                ' the margins are never scaled.
                                Call prgGlobals.oModSxd(mIndex).SxdLngPoint(xGlCent, yGlCent, LngX1, LngY1)
                                Call prgGlobals.oModSxd(mIndex).SxdLngPoint(x2, y2, LngX2, LngY2)
                                If fIsScale Then
                                    Call TransLongXY(LngX1, LngY1, vMat2d, mIndex)
                                    Call TransLongXY(LngX2, LngY2, vMat2d, mIndex)
                                End If
                                LngX1 = LngX1 + LeftMarg
                                LngX2 = LngX2 + LeftMarg
                                LngY1 = LngY1 + TopMarg
                                LngY2 = LngY2 + TopMarg
                                ' LineTo draws nothing when start and end coincide, so a single
                                ' point needs SetPixelV.
                                If LngX1 = LngX2 And LngY1 = LngY2 Then
                                    SetPixelV(hDC, LngX1, LngY1, cColor)
                                Else
                                    MoveToEx(hDC, LngX1, LngY1, 0)
                                    LineTo(hDC, LngX2, LngY2)
                                End If
                            End If
                            ' Each step starts where the previous one ended, dashes and gaps
                            ' alike.
                            xGlCent = x2 : yGlCent = y2
                        Next
                    Next
                Next
            Else
                'Calcola y massima e minima del disegno e del primo e sec. punto
                yLMin = -(vClDy1 / (vDy(Lin) * MagnCoef))
                yLMax = vClDy2 / (vDy(Lin) * MagnCoef)
                For AbsDy = yLMin To yLMax Step If(yLMax < yLMin, -1, 1)
                    'Cerca xMin e xMax a partire dalla x=0 locale locale
                    'Trova il punto 1 e 2 della prima linea da tracciare
                    Cyrazo.prgNew2.Local2Global(xLnCent, yLnCent, -vClDx1, AbsDy * (vDy(Lin) * MagnCoef), vAngle(Lin), xGlCent, yGlCent)
                    Cyrazo.prgNew2.Local2Global(xLnCent, yLnCent, vClDx2, AbsDy * (vDy(Lin) * MagnCoef), vAngle(Lin), x2, y2)
                    Call prgGlobals.oModSxd(mIndex).SxdLngPoint(xGlCent, yGlCent, LngX1, LngY1)
                    Call prgGlobals.oModSxd(mIndex).SxdLngPoint(x2, y2, LngX2, LngY2)
                    If fIsScale Then
                        Call TransLongXY(LngX1, LngY1, vMat2d, mIndex)
                        Call TransLongXY(LngX2, LngY2, vMat2d, mIndex)
                    End If

                    LngX1 = LngX1 + LeftMarg
                    LngX2 = LngX2 + LeftMarg
                    LngY1 = LngY1 + TopMarg
                    LngY2 = LngY2 + TopMarg

                    If LngX1 = LngX2 And LngY1 = LngY2 Then
                        SetPixelV(hDC, LngX1, LngY1, cColor)
                    Else
                        MoveToEx(hDC, LngX1, LngY1, 0)
                        LineTo(hDC, LngX2, LngY2)
                    End If
                Next
            End If
        Next

    End Sub

    Public Function CreateCYRAZOPatternHatchString(ByRef sPatFile As String, ByVal sPatternName As String, ByRef xStart As Single, ByRef yStart As Single, ByRef RotAngle As Single, ByRef sScale As Single) As String
        'Routine che legge il file pattern dell acad e crea la stringa di hatch CYRAZO
        Dim hHatchString As String
        Dim iFileNum, hCount As Short
        Dim sLine, sKeyPar As String
        Dim iRetCode As Short
        Dim Params(), sWord As String
        Dim OffsetX, OffsetY, lKeyOffsetX, lKeyOffsetY As Single
        Dim lSSteps() As Short
        Dim lNumVertex, lVX(), lVY(), lAbsOffX(), lAbsOffY() As Integer
        Dim vVert() As Single
        Dim vXY() As Object
        Dim iParNum, iDex As Integer
        Dim iPos As Short
        Dim AcadPGeom As cAddString
        Dim Lin As Integer
        Dim segParams() As Single
        Dim Dummy$


        ' A zero or negative scale is stored as 1.
        If sScale <= 0 Then sScale = 1
        sPatternName = Trim$(sPatternName)
        ' On this exit and on every path through hEndRoutine without a match, the function returns
        ' Nothing.
        If IsFile(sPatFile) = False OrElse (Len(sPatternName) = 0 Or sPatternName = "*") Then Exit Function
        ' The leading asterisk is stripped so the name compares with header names, which are
        ' stripped the same way.
        If Mid$(sPatternName, 1, 1) = "*" Then sPatternName = Mid$(sPatternName, 2, Len(sPatternName) - 1)

        Dim sSep As String
        sSep = ","
        iFileNum = FreeFile()

        FileOpen(iFileNum, sPatFile, OpenMode.Input)

        While Not EOF(iFileNum)
            sLine = LineInput(iFileNum)
            Dummy$ = Trim$(sLine)
            sLine = RTrim$(sLine)
            ' Keyword tests use the fully trimmed text; the right-trimmed sLine is what gets
            ' tokenized. Lines starting with ";" are skipped.
            If Len(sLine) <> 0 AndAlso Mid$(Dummy$, 1, 1) <> ";" Then
                If UCase$(Mid$(Dummy$, 1, 1)) = "O" Or UCase$(Mid$(Dummy$, 1, 1)) = "Ο" Then
                    ' hCount counts header lines seen. A data line before any header ends parsing
                    ' with no result.
                    If hCount = 0 Then GoTo hEndRoutine
                    'Offset
                    ReDim Params(0)
                    ' A trailing separator is removed so the last token is not empty. Params(1)
                    ' holds the keyword and the values start at Params(2).
                    If Right$(sLine, 1) = sSep Then sLine = Mid$(sLine, 1, Len(sLine) - 1)
                    iParNum = GetToken(sLine, Params, sSep)
                    ' Only exactly three tokens are accepted; otherwise the earlier offset stays.
                    If iParNum = 3 Then
                        OffsetX = Val(Params(2)) : OffsetY = Val(Params(3))
                    End If
                ElseIf UCase$(Mid$(Dummy$, 1, 1)) = "D" Then
                    'Delta
                    If hCount = 0 Then GoTo hEndRoutine
                    ReDim Params(0)
                    If Right$(sLine, 1) = sSep Then sLine = Mid$(sLine, 1, Len(sLine) - 1)
                    iParNum = GetToken(sLine, Params, sSep)
                    If iParNum = 3 Then
                        lKeyOffsetX = Val(Params(2)) : lKeyOffsetY = Val(Params(3))
                    End If
                ElseIf UCase$(Mid$(Dummy$, 1, 1)) = "L" Or UCase$(Mid$(Dummy$, 1, 1)) = "P" Or UCase$(Mid$(Dummy$, 1, 1)) = "C" Then
                    'Passo Lineare nell Acaddoc.pat una volta incontrato una retta la allunga a praterire nel primo caso in cui intersechi, successivamente non lo fa più. In maniera egle continua a prolungare la retta
                    If hCount = 0 Then GoTo hEndRoutine
                    'solo lineare, salta il primo
                    ReDim Params(0)
                    If Right$(sLine, 1) = sSep Then sLine = Mid$(sLine, 1, Len(sLine) - 1)
                    iParNum = GetToken(sLine, Params, sSep)

                    ' A record needs the keyword, four integer fields and at least two step
                    ' values; shorter lines are ignored.
                    If iParNum >= 7 Then
                        'Salva il numero dei passi
                        lNumVertex = lNumVertex + 1
                        ReDim Preserve lSSteps(lNumVertex), lVX(lNumVertex), lVY(lNumVertex), lAbsOffX(lNumVertex), lAbsOffY(lNumVertex), vXY(lNumVertex)
                        If UCase$(Mid$(Dummy$, 1, 1)) = "L" Then
                            lSSteps(lNumVertex) = 1
                        ElseIf UCase$(Mid$(Dummy$, 1, 1)) = "P" Then
                            lSSteps(lNumVertex) = 2
                        ElseIf UCase$(Mid$(Dummy$, 1, 1)) = "C" Then
                            lSSteps(lNumVertex) = 3
                        End If

                        lVX(lNumVertex) = LibMath.CLngX(Val(Params(2)))
                        lVY(lNumVertex) = LibMath.CLngX(Val(Params(3)))
                        lAbsOffX(lNumVertex) = LibMath.CLngX(Val(Params(4)))
                        lAbsOffY(lNumVertex) = LibMath.CLngX(Val(Params(5)))

                        ' Step values go to indices 1..iParNum-5. For example, 9 tokens give 4
                        ' values.
                        ReDim vVert(iParNum - 5)
                        For iDex = 6 To iParNum
                            vVert(iDex - 5) = Val(Params(iDex))
                        Next
                        vXY(lNumVertex) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(vVert)

                    End If

                ElseIf Mid$(Dummy$, 1, 1) = "*" Then
                    ' A new header closes the previous pattern. If that pattern is the one
                    ' requested, and has records, the string is built now. The name match ignores
                    ' case.
                    If hCount <> 0 Then
                        If UCase$(sKeyPar) = UCase$(sPatternName) Then
                            If lNumVertex <= 0 Then GoTo hEndRoutine
                            iRetCode = 1 : GoTo hCreateHatchString
                        End If
                    End If
                    'pattern successivo, fine di quello da definire.........
                    hCount = hCount + 1
                    ' Offsets and records are reset for each pattern.
                    lKeyOffsetX = 0 : lKeyOffsetY = 0 : OffsetX = 0 : OffsetY = 0
                    lNumVertex = 0

                    ReDim lSSteps(lNumVertex), lVX(lNumVertex), lVY(lNumVertex), lAbsOffX(lNumVertex), lAbsOffY(lNumVertex), vXY(lNumVertex)

                    sKeyPar = vbNullString : sWord = vbNullString
                    ReDim Params(0)
                    If Right$(sLine, 1) = sSep Then sLine = Mid$(sLine, 1, Len(sLine) - 1)
                    iParNum = GetToken(sLine, Params, sSep)
                    If iParNum > 0 Then
                        sKeyPar = Trim$(Params(1))
                        If Mid$(sKeyPar, 1, 1) = "*" Then sKeyPar = Mid$(sKeyPar, 2, Len(sKeyPar) - 1)
                    End If
                    'Salva tutta la linea
                    If iParNum > 1 Then
                        iPos = modUpgradeFunctions.InStr(Dummy$, sSep)
                        If iPos <> 0 And Len(Dummy$) > iPos Then
                            sWord = Trim$(Mid$(Dummy$, iPos + 1, Len(Dummy$) - iPos))
                        End If
                    End If

                End If
            End If
        End While
        ' The last pattern in the file has no following header, so it is checked here.
        If Not hCount = 0 Then
            If UCase$(sKeyPar) = UCase$(sPatternName) Then
                If lNumVertex > 0 Then
                    iRetCode = 2
                    GoTo hCreateHatchString
                End If
            End If
        End If
' Every exit after FileOpen passes here so the file is closed.
hEndRoutine:
        Call LibFileIO.FileClose(iFileNum)
        CreateCYRAZOPatternHatchString = hHatchString
        Exit Function

' Field order and widths here must stay in step with GetCyrazoPatData, which reads 4 characters
' for each Mks/Mkl value and 2 for each Mki value. Any added field has to be added to the reader
' at the same position.
hCreateHatchString:

        'Da questo punto in poi la sim riconosce anche questo pattern
        AcadPGeom = New cAddString
        With AcadPGeom
            .BeginAdd()
            .Add2Strings(Mks(xStart), Mks(yStart))
            .Add2Strings(Mkl(Len(sKeyPar)), sKeyPar)
            .Add2Strings(Mkl(Len(sWord)), sWord)
            'Add tipo definizione (m o d) e segnale se plottare le linee in primo o secondo colore (0=primo colore 1=secondo colore)
            .AddString(New String(LibMath.Chr(0), 2))
            'Angolo e scala
            .AddString(Mks(RotAngle))
            .AddString(Mks(sScale))
            'Delta origine del pattenr
            .Add2Strings(Mks(OffsetX), Mks(OffsetY))
            'Delta AbsoluteOrigine dei vari salti (uguale all origine in questo momento)
            .Add2Strings(Mks(lKeyOffsetX), Mks(lKeyOffsetY))
            'Salva il numero delle variazioni
            .AddString(Mkl(lNumVertex))
            'Inserisce tutti i punti
            For Lin = 1 To lNumVertex
                .Add5Strings(Mki(lSSteps(Lin)), Mkl(lVX(Lin)), Mkl(lVY(Lin)), Mkl(lAbsOffX(Lin)), Mkl(lAbsOffY(Lin)))
                'Salva il numero e i parametri dei segmenti
                iParNum = UBound(vXY(Lin))
                ReDim segParams(iParNum)
                segParams = vXY(Lin)
                .AddString(Mkl(iParNum))
                If iParNum Then
                    For iDex = 1 To iParNum
                        .AddString(Mks(segParams(iDex)))
                    Next
                End If
            Next
        End With

        hHatchString = AcadPGeom.EndAdd
        AcadPGeom.Terminate()
        AcadPGeom = Nothing

        ' Both paths into hCreateHatchString set iRetCode to 1 or 2, so the built string is
        ' returned through hEndRoutine.
        If iRetCode = 1 OrElse iRetCode = 2 Then GoTo hEndRoutine

        MsgBox("Lab_CreateHatch_Ret error at CreateCYRAZOPatternHatchString")
    End Function

    Public Function GetCyrazoPatData(ByRef sHatchString As String, ByRef sPatName As String, ByRef sPatDescription As String, ByRef sAngle As Single, ByRef sScale As Single, ByRef xStart As Single, ByRef yStart As Single, ByRef avOrgX As Single, ByRef avOrgY As Single, ByRef avDX As Single, ByRef avDY As Single, ByRef lineCount As Integer, ByRef iDType() As Short, ByRef OutColorRGB() As Integer, ByRef OutWidth() As Integer, ByRef OutStyle() As Integer, ByRef InColorRGB() As Integer, ByRef vData() As Object) As Boolean
        'Questa routine restituisce i dati del pattern CYRAZO contenuto nella stringa
        'hHatchString, varibile alla quale viene assegnata una stringa "Create Hatch Pattern CYRAZO"
        'ottenuta attraverso la funzione CreateCYRAZOPatternHatchString della Simulxd
        'vedi modulo PRE2

        '********************************IMPORTANTE:*******************************
        'ogni volta che si modifica la routine controllare che sia modificata 
        'identicamente anche nella subroutine ExtractPatternInfo nel module prgSxd
        'sempre nella simulxd (V 5.1.6 in giù)

        Dim iParam As Integer, LL As Integer, CComp As Integer
        Dim vDummy As Object
        Dim i As Integer, j As Integer, iLen As Integer

        ' Any error while decoding returns False, possibly with the outputs already partly filled.
        On Error GoTo fine
        If Len(sHatchString) = 0 Then Exit Function

        ' iParam is the 1-based character position for Mid$.
        iParam = 1 : LL = 0                     'set up param & string length vars

        'XStart
        xStart = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4 'Incrementa il puntatore del numero dei byte impiegati

        'YStart
        yStart = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'sPatName LL
        LL = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4
        sPatName = Mid$(sHatchString, iParam, LL)
        iParam = iParam + LL


        'SPatDescription
        LL = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4
        sPatDescription = Mid$(sHatchString, iParam, LL)
        iParam = iParam + LL

        'Solid Fill)
        CComp = Cyrazo.LibMath.cvi(Mid$(sHatchString, iParam, 2))
        iParam = iParam + 2

        'sAngle)
        sAngle = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'sScale)
        sScale = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'avOrgX)
        avOrgX = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'avOrgY)
        avOrgY = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'avDX)
        avDX = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'avDY)
        avDY = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        'lineCount)
        lineCount = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
        iParam = iParam + 4

        ' With no records the function returns False, although the header values above are already
        ' set.
        If lineCount = 0 Then Exit Function

        ' Arrays are 1-based up to lineCount; index 0 is not filled.
        ReDim Preserve iDType(lineCount)
        ReDim Preserve OutColorRGB(lineCount)
        ReDim Preserve OutWidth(lineCount)
        ReDim Preserve OutStyle(lineCount)
        ReDim Preserve InColorRGB(lineCount)
        ReDim Preserve vData(lineCount)


        For i = 1 To lineCount
            iDType(i) = Cyrazo.LibMath.cvi(Mid$(sHatchString, iParam, 2))
            iParam = iParam + 2
            OutColorRGB(i) = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
            iParam = iParam + 4
            OutWidth(i) = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
            iParam = iParam + 4
            OutStyle(i) = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
            iParam = iParam + 4
            InColorRGB(i) = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
            iParam = iParam + 4
            iLen = Cyrazo.LibMath.cvl(Mid$(sHatchString, iParam, 4))
            iParam = iParam + 4
            ' ReDim makes a new array for each record, so the vData entries do not share storage.
            ' A count of zero leaves a one-element array whose UBound is 0.
            ReDim vDummy(iLen)
            For j = 1 To iLen
                vDummy(j) = Cyrazo.LibMath.cvs(Mid$(sHatchString, iParam, 4))
                iParam = iParam + 4
            Next
            vData(i) = vDummy
        Next

        GetCyrazoPatData = True
        Exit Function
fine:
        On Error GoTo 0
    End Function

    Public Function GethDCNearestColor(ByRef myHdc As Integer, ByRef lColor As Integer) As Integer
        'On a metafile hDC the color is returned unchanged,
        'otherwise the nearest color of the hDC is returned
        If IshDCMetafile(myHdc) Then
            GethDCNearestColor = lColor
        Else
            GethDCNearestColor = GetNearestColor(myHdc, lColor)
        End If
    End Function
End Module

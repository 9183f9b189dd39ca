' Keeps per-view drawing state and handles the compact text and shape records used for fast
' redraws. A text record is packed into, and parsed from, a fixed 62-character header followed by
' the font name and the hex-encoded text. SaveFastText and SaveFastShape move the record strings
' gathered so far into a memory block and store a 20-byte descriptor for it under sCurId. When
' memory is off or copying fails, they write the records to the open file instead. ShowFastTextStr
' decodes one text record and picks a selection or erase colour, then DrawFastText sizes, clips
' and renders it; DrawFastShape does the same for shape strings. Every helper object is looked up
' through avIndex, so that property must give the right index before any of these methods run.
Partial Friend Class cModSxd2
    Dim m_Index As Integer
    Public Property fNewZoom As Boolean
        Get
            fNewZoom = m_fNewZoom
        End Get
        Set(ByVal Value As Boolean)
            m_fNewZoom = Value
        End Set

    End Property
    ''' <summary>
    ''' Index used to find this view's helper objects. A stored value of zero counts as unset: the
    ''' getter then copies o_index into m_Index. Setting zero therefore makes the next read load
    ''' o_index again.
    ''' </summary>
    Public Property avIndex() As Integer
        Get
            If m_Index = 0 Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal a_index As Integer)
            m_Index = a_index
        End Set
    End Property

    Dim hasMchip As Short
    Dim OnlyS As Short
    Dim xx2 As Integer
    Dim xx1 As Integer
    Dim yy1 As Integer
    Dim yy2 As Integer
    Dim yminv As Integer
    Dim xminv As Integer
    Dim xmaxv As Integer
    Dim ymaxv As Integer
    Dim dxww As Single
    Dim danx As Single
    Dim Maxx As Single
    Dim Minx As Single
    Dim Miny As Single
    Dim Maxy As Single
    Dim dany As Single
    Dim dyww As Single
    Dim esely1m As Single
    Dim eselx1m As Single
    Dim eselx2m As Single
    Dim esely2m As Single
    Dim OnlyCircle As Short
    Dim EVert As String
    Dim DivVertOn As Short
    Dim VertRec As Short
    Dim ftojo As Short
    Dim DivIsOn As Short
    Dim tselx2 As Single
    Dim tselx1 As Single
    Dim tsely1 As Single
    Dim tsely2 As Single
    Dim dim3 As Short
    Dim NowPlane As Short
    Dim BlockZ1 As Single
    Dim BlockZ2 As Single
    Dim DrawStyle As Short
    Dim DrawPax As Short
    Dim CPolyOn As Short
    Dim Font0on As Short
    Dim NoWidthOn As Short
    Dim HeaderSpos() As Single
    Dim sxdlt() As Short
    Dim ExpEll As String
    Dim CurLWC As String
    Dim MathEnabl As Short
    Dim dmaxz1 As Single
    Dim dmaxy1 As Single
    Dim dmaxx1 As Single
    Dim dminx1 As Single
    Dim dminy1 As Single
    Dim dminz1 As Single
    Dim intersecoff As Short
    Dim okdfl As Short
    Dim tlx2m As Single
    Dim tlx1m As Single
    Dim tly1m As Single
    Dim tly2m As Single
    Dim MyClr As Short
    Dim RestRec As Integer
    Dim FatherZ As Single
    Dim xy(,) As Single
    Dim Tmp(,) As Single
    Dim maxStyle As Short
    Dim lType() As Short
    Dim LtypNum(,) As Single
    Dim LLn() As Single
    Dim LtypeScl As Single
    Dim PointWd As Single
    Dim LtypeName() As String
    Dim LinRec As Short
    Dim maxlns As Short
    ''' <summary>
    ''' File number that SaveFastText and SaveFastShape write to with FilePut when the records
    ''' cannot be kept in memory.
    ''' </summary>
    Dim fhandle As Short
    ''' <summary>
    ''' Counts and total character lengths of the record strings gathered in FastShape and FastText.
    ''' The Save routines use them to size the memory block and reset the counts to zero afterwards.
    ''' </summary>
    Dim nowlns As Short
    Dim iItemClr As Short
    Dim Lins() As Short
    Dim nowTextRec As Short
    Dim maxTextRec As Short
    Dim nowTextLen As Integer
    ''' <summary>
    ''' Key under which SaveFastText and SaveFastShape store a memory-block descriptor in oFastMem.
    ''' If it is empty, no descriptor is stored.
    ''' </summary>
    Dim sOpenTmpFl As String
    Dim sCurId As String
    Dim nowShapeRec As Short
    Dim maxShapeRec As Short
    Dim nowShapeLen As Integer
    Dim oFastMem As cMemStream
    Dim m_fNewZoom As Boolean
    Dim gOldx1 As Single
    Dim gOldvqx1 As Integer
    Dim gOldy1 As Single
    Dim gOldvqy1 As Integer
    Dim gOldx2 As Single
    Dim gOldvqx2 As Integer
    Dim gOldy2 As Single
    Dim gOldvqy2 As Integer

    Const fFastPointersInMem As Boolean = True

    ''' <summary>
    ''' Parses the layout that GetStrFromTextRec writes, using 1-based Mid positions. Chars 1-4 hold
    ''' the font-name length and 5-8 the encoded text length. Eleven 4-char numeric fields start at
    ''' 9, the three style flags take 2 chars each from 49, the charset takes 4 at 55, and colour
    ''' and alignment take 2 each at 59 and 61. The font name starts at 63. Example: with a
    ''' five-character font name, the encoded text starts at 63 + 5 = 68.
    ''' </summary>
    Private Sub GetTextRecFromStr(ByRef myTextRec As avTextRec, ByRef sStr As String)
        myTextRec.lFontLen = cvl(Mid(sStr, 1, 4))
        myTextRec.lStrLen = cvl(Mid(sStr, 5, 4))
        myTextRec.xx1 = cvs(Mid(sStr, 1 + 8, 4))
        myTextRec.yy1 = cvs(Mid(sStr, 1 + 12, 4))
        myTextRec.xx2 = cvs(Mid(sStr, 1 + 16, 4))
        myTextRec.yy2 = cvs(Mid(sStr, 1 + 20, 4))
        myTextRec.xIns = cvs(Mid(sStr, 1 + 24, 4))
        myTextRec.yIns = cvs(Mid(sStr, 1 + 28, 4))
        myTextRec.TxtHeight = cvs(Mid(sStr, 1 + 32, 4))
        myTextRec.TxtWidth = cvs(Mid(sStr, 1 + 36, 4))
        myTextRec.TxtEscapement = cvs(Mid(sStr, 1 + 40, 4))
        myTextRec.lTxtWeight = cvl(Mid(sStr, 1 + 44, 4))
        ' Any nonzero flag reads as True, so the -1 that CShort(True) writes comes back as True.
        myTextRec.fItalic = (cvi(Mid(sStr, 1 + 48, 2)) <> 0)
        myTextRec.fUnderline = (cvi(Mid(sStr, 1 + 50, 2)) <> 0)
        myTextRec.fStrikeOut = (cvi(Mid(sStr, 1 + 52, 2)) <> 0)
        myTextRec.lCharSet = cvl(Mid(sStr, 1 + 54, 4))
        myTextRec.iClr = cvi(Mid(sStr, 1 + 58, 2))
        myTextRec.iAlign = cvi(Mid(sStr, 1 + 60, 2))
        myTextRec.sFontName = Mid(sStr, 1 + 62, myTextRec.lFontLen)
        myTextRec.sText = TextFromUnicodeHex(Mid(sStr, 1 + 62 + myTextRec.lFontLen, myTextRec.lStrLen))
        ' The stored length counts the hex-encoded characters, so it is replaced with the length
        ' of the decoded text.
        myTextRec.lStrLen = myTextRec.sText.Length
    End Sub
    ''' <summary>
    ''' Builds the record in the same field order that GetTextRecFromStr reads and returns its
    ''' character length. The text length field is written as the length of the encoded text, not
    ''' lStrLen. The font-name length comes from lFontLen, so it must match sFontName or the parser
    ''' will split the name and text in the wrong place.
    ''' </summary>
    Private Function GetStrFromTextRec(ByRef sStr As String, ByRef myTextRec As avTextRec) As Integer
        sStr = vbNullString
        Dim sUnicode As String
        Dim sTextAdd As New cAddString
        sUnicode = UnicodeHexText(myTextRec.sText)
        If sUnicode Is Nothing Then
            sUnicode = vbNullString
        End If
        With sTextAdd
            .AddString(Mkl(myTextRec.lFontLen))
            .AddString(Mkl(sUnicode.Length))
            .AddString(Mks(myTextRec.xx1))
            .AddString(Mks(myTextRec.yy1))
            .AddString(Mks(myTextRec.xx2))
            .AddString(Mks(myTextRec.yy2))
            .AddString(Mks(myTextRec.xIns))
            .AddString(Mks(myTextRec.yIns))
            .AddString(Mks(myTextRec.TxtHeight))
            .AddString(Mks(myTextRec.TxtWidth))
            .AddString(Mks(myTextRec.TxtEscapement))
            .AddString(Mkl(myTextRec.lTxtWeight))
            .AddString(Mki(CShort(myTextRec.fItalic)))
            .AddString(Mki(CShort(myTextRec.fUnderline)))
            .AddString(Mki(CShort(myTextRec.fStrikeOut)))
            .AddString(Mkl(myTextRec.lCharSet))
            .AddString(Mki(myTextRec.iClr))
            .AddString(Mki(myTextRec.iAlign))
            .AddString(myTextRec.sFontName)
            ' An empty text adds nothing after the font name, and its length field was already
            ' written as zero.
            If sUnicode <> vbNullString Then
                .AddString(sUnicode)
            End If
            sStr = .EndAdd
        End With
        sTextAdd = Nothing
        GetStrFromTextRec = Len(sStr)
    End Function
    ''' <summary>
    ''' Builds a pattern record from font and style settings only. Position, insertion point,
    ''' escapement, colour and alignment are never assigned, so they are serialised with whatever
    ''' values myTextRec holds by default.
    ''' </summary>
    Public Function CreateTextPatternString(ByRef sText As String, ByRef sFontName As String, ByRef lCharSet As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef TxtHeight As Single, ByRef TxtWidth As Single) As String
        Dim myTextRec As avTextRec
        Dim sStr As String
        myTextRec.sText = sText
        myTextRec.lFontLen = Len(sFontName)
        myTextRec.lStrLen = Len(sText)
        myTextRec.lTxtWeight = TxtWeight
        myTextRec.fItalic = fItalic
        myTextRec.fUnderline = fUnderline
        myTextRec.fStrikeOut = fStrikeOut
        myTextRec.lCharSet = lCharSet
        myTextRec.sFontName = sFontName
        myTextRec.TxtHeight = TxtHeight
        myTextRec.TxtWidth = TxtWidth
        GetStrFromTextRec(sStr, myTextRec)
        CreateTextPatternString = sStr
    End Function
    ''' <summary>
    ''' Reverse of CreateTextPatternString: it parses sStr and returns only the font, style and size
    ''' fields, ignoring position and colour. The result is always True.
    ''' </summary>
    Public Function GetPatternStringTextData(ByRef sStr As String, ByRef sText As String, ByRef sFontName As String, ByRef lCharSet As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef TxtHeight As Single, ByRef TxtWidth As Single) As Boolean
        Dim myTextRec As avTextRec
        GetTextRecFromStr(myTextRec, sStr)
        sText = myTextRec.sText
        TxtWeight = myTextRec.lTxtWeight
        fItalic = myTextRec.fItalic
        fUnderline = myTextRec.fUnderline
        fStrikeOut = myTextRec.fStrikeOut
        lCharSet = myTextRec.lCharSet
        sFontName = myTextRec.sFontName
        TxtHeight = myTextRec.TxtHeight
        TxtWidth = myTextRec.TxtWidth
        GetPatternStringTextData = True
    End Function
    Dim FastTextRec As avFastRec
    Dim FastShapeRec As avFastRec
    Dim FastText() As String
    Dim FastShape() As String
    ''' <summary>
    ''' Stores the shape strings gathered so far, then clears them. Any nonzero count enters, unlike
    ''' the &gt; 0 test in SaveFastText. The array is first trimmed to the count, and the header is
    ''' tagged with FastId 2.
    ''' </summary>
    Public Sub SaveFastShape()
        If (nowShapeRec) Then
            ReDim Preserve FastShape(nowShapeRec - 1)
            FastShapeRec.FastCount = nowShapeRec
            FastShapeRec.FastLen = nowShapeLen
            FastShapeRec.FastId = 2
            Dim myRec() As Integer
            ReDim myRec(4)
            Dim vq As Short
            Dim vl As Integer, newoff As Single, myoffset As Single
            Dim vHandle As Integer
            Dim sStr() As Byte
            Dim i As Integer, D As String
            vq = 0
            If (oDim(avIndex).FastInMemory) Then
                ' The block size is the text length, plus 4 bytes per record for its length
                ' prefix, plus 1000 spare. Example: 3 records totalling 150 characters ask for 150
                ' + 12 + 1000 = 1162.
                vl = nowShapeLen + nowShapeRec * 4 + 1000
                oXmem(avIndex).openXmem(vl, vHandle, vq)
                If (vq = 0) Then
                    FastShapeRec.FastMemHandle = vHandle
                    FastShapeRec.FastMemType = 1
                    myoffset = 0
                    ' Each record is written as a 4-byte length, then its bytes converted from
                    ' Unicode. myoffset advances by the count the copy call returns in newoff. vq
                    ' = 1 stops the loop and sends the whole set to the file path below.
                    For i = 0 To nowShapeRec - 1
                        vl = Len(FastShape(i))
                        ReDim sStr(vl - 1)
                        sStr = modUpgradeFunctions.StrConv(FastShape(i), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                        newoff = 4
                        oXmem(avIndex).moveFromToXmemInteger(0, vHandle, myoffset, newoff, vl, vq, 0)
                        myoffset = myoffset + newoff
                        If (vq = 0) Then
                            newoff = vl
                            oXmem(avIndex).moveFromToXmem(0, vHandle, myoffset, newoff, sStr, vq, 0)
                            myoffset = myoffset + newoff
                        End If
                        If (vq = 1) Then
                            Exit For
                        End If

                    Next i
                End If
            Else
                ' Memory storage is off for this view, so the file path is taken.
                vq = 1
            End If

            ' File path: the header is written with handle and type 0 to mark file storage, then
            ' the string array follows.
            If (vq = 1) Then
                FastShapeRec.FastMemHandle = 0
                FastShapeRec.FastMemType = 0
                FilePut(fhandle, FastShapeRec)
                FilePut(fhandle, FastShape)
            Else
                ' Memory path: the five header integers (20 bytes) are copied raw into a
                ' 10-character string, whose 2-byte characters hold exactly 20 bytes. That string
                ' is kept in oFastMem under the current id.
                If (Len(sCurId)) Then
                    myRec(0) = FastShapeRec.FastId
                    myRec(1) = FastShapeRec.FastLen
                    myRec(2) = FastShapeRec.FastCount
                    myRec(3) = FastShapeRec.FastMemType
                    myRec(4) = FastShapeRec.FastMemHandle
                    D = Space(10)
                    CopyMemory4(StrPtr(D), VarPtr(myRec, 0), 20)
                    oFastMem.AddData(sCurId, D)
                End If
            End If

            ' The count and array are reset whichever path was taken, so the next batch starts
            ' empty. nowShapeLen is not reset here.
            nowShapeRec = 0
            Erase FastShape
        End If
    End Sub
    ''' <summary>
    ''' Drops every stored memory descriptor and then the view's document files, so no fast data is
    ''' left in either place.
    ''' </summary>
    Public Sub KillAllFastMem()
        oFastMem.DeleteAllData()
        oDim(avIndex).KillAllDocumentFiles()
    End Sub
    ''' <summary>
    ''' Same storage scheme as SaveFastShape, but for text record strings, tagged with FastId 1 and
    ''' entered only for a positive count.
    ''' </summary>
    Public Sub SaveFastText()
        If (nowTextRec > 0) Then
            ReDim Preserve FastText(nowTextRec - 1)
            FastTextRec.FastCount = nowTextRec
            FastTextRec.FastLen = nowTextLen
            FastTextRec.FastId = 1
            Dim myRec() As Integer
            ReDim myRec(4)
            Dim vq As Short
            Dim vl As Integer, newoff As Single, myoffset As Single
            Dim vHandle As Integer
            Dim sStr() As Byte
            Dim i As Integer, D As String
            vq = 0
            If (oDim(avIndex).FastInMemory) Then
                ' Block size follows the same rule: total length + 4 per record + 1000.
                vl = nowTextLen + nowTextRec * 4 + 1000
                oXmem(avIndex).openXmem(vl, vHandle, vq)
                If (vq = 0) Then
                    FastTextRec.FastMemHandle = vHandle
                    FastTextRec.FastMemType = 1
                    myoffset = 0
                    For i = 0 To nowTextRec - 1
                        vl = Len(FastText(i))
                        ReDim sStr(vl - 1)
                        sStr = modUpgradeFunctions.StrConv(FastText(i), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                        newoff = 4
                        oXmem(avIndex).moveFromToXmemInteger(0, vHandle, myoffset, newoff, vl, vq, 0)
                        myoffset = myoffset + newoff
                        If (vq = 0) Then
                            newoff = vl
                            oXmem(avIndex).moveFromToXmem(0, vHandle, myoffset, newoff, sStr, vq, 0)
                            myoffset = myoffset + newoff
                        End If
                        If (vq = 1) Then
                            Exit For
                        End If

                    Next i

                End If
            Else
                vq = 1
            End If
            ' File fallback: the header goes out marked with handle 0 and type 0, then the text
            ' array.
            If (vq = 1) Then
                FastTextRec.FastMemHandle = 0
                FastTextRec.FastMemType = 0
                FilePut(fhandle, FastTextRec)
                FilePut(fhandle, FastText)
            Else
                ' Descriptor packing matches SaveFastShape: 5 integers, 20 bytes, a 10-character
                ' string keyed by sCurId.
                If (Len(sCurId)) Then
                    myRec(0) = FastTextRec.FastId
                    myRec(1) = FastTextRec.FastLen
                    myRec(2) = FastTextRec.FastCount
                    myRec(3) = FastTextRec.FastMemType
                    myRec(4) = FastTextRec.FastMemHandle
                    D = Space(10)
                    CopyMemory4(StrPtr(D), VarPtr(myRec, 0), 20)
                    oFastMem.AddData(sCurId, D)
                End If
            End If
            nowTextRec = 0
            Erase FastText
        End If
    End Sub
    ''' <summary>
    ''' Decodes one shape string and draws it, or hit-tests it, depending on cclrb. With Nofast = 1,
    ''' cclrb = -1 runs a selection test, SelPoi draws in the selection colour and BakRnd draws
    ''' filled in the background colour. Any other non-negative cclrb draws the outline in the
    ''' shape's own fill colour, unselected.
    ''' </summary>
    Private Sub DrawFastShape(ByRef sStr As String, ByRef DoTrns As Short, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single, ByRef mat2(,) As Single, ByRef cclrb As Short, ByRef SelPoi As Short, ByRef SelClr As Short, ByRef BakRnd As Short, ByRef Nofast As Short, ByVal sProperties() As String)
        Dim myShapeDesc As CyrazoFill_t
        Dim xx() As Single, yy() As Single, zz() As Single, w_tY As Short, w_iFillClr As Short
        Dim vx2 As Single, vx1 As Single, vy1 As Single, vy2 As Single, vIsSelected As Boolean, DrawFilled As Boolean
        Dim ShapeSubType As Short, mOsnap As Short, mLaySnap As Short
        Dim myShapeType As CyrazoShapeType, vClr As Short, vnow As Integer
        Dim lStrLen As Integer, vCount As Integer
        vnow = prgSxd4.GetShapeDataFromStr(sStr, myShapeDesc, xx, yy, zz, w_iFillClr, vClr, lStrLen, w_tY, vx1, vy1, vx2, vy2, myShapeType, vIsSelected, vCount)
        Dim DrawOutlineClr As Short
        If (cclrb >= 0 And cclrb <> SelPoi And cclrb <> BakRnd) Then
            DrawOutlineClr = w_iFillClr
            vIsSelected = False
        Else
            DrawOutlineClr = cclrb
        End If
        Dim ShType As Short
        If (Nofast = 1) Then
            If (cclrb = -1) Then
                oModSxd(avIndex).GetCurrentOsnap(mOsnap, mLaySnap, ShapeSubType)
                ShType = myShapeDesc.iType
                ' Hit-test mode: if the shape is not picked, it returns with cclrb still -1. If it
                ' is picked, cclrb is set to -2, which reaches the caller through ByRef, and
                ' nothing is drawn.
                If (prgSxd4.SxdSelectShape(myShapeDesc, myShapeType, Minx1, Miny1, Maxx1, Maxy1, mOsnap, mLaySnap, ShapeSubType, vnow, xx, yy, ShType, avIndex) = False) Then
                    Exit Sub
                End If
                cclrb = -2
                Exit Sub
            ElseIf (cclrb = SelPoi) Then
                w_iFillClr = SelClr
                DrawOutlineClr = SelClr
                myShapeDesc.iInForeColor = w_iFillClr
                vIsSelected = True
            ElseIf (cclrb = BakRnd) Then
                w_iFillClr = BakRnd
                DrawOutlineClr = BakRnd
                myShapeDesc.iInForeColor = w_iFillClr
                DrawFilled = True
            End If
        End If
        ' Draws when the fill colour is negative or the shape lies in the zoom window. Only shapes
        ' with a real fill colour that fall outside the window are skipped.
        If Not (w_iFillClr >= 0 And Not prgSxd4.ShapeInZoom(myShapeDesc, myShapeType, Minx1, Miny1, Maxx1, Maxy1, vnow, xx, yy, avIndex)) Then
            ' A selected text shape keeps its own colour for the outline.
            If (myShapeType = CyrazoShapeType.Text_s) Then
                If (vIsSelected) Then
                    DrawOutlineClr = vClr
                End If
            End If
            prgGlobals.oCyrazo(avIndex).mFillPolygon(xx, yy, vnow, myShapeDesc, myShapeType, DrawOutlineClr, lStrLen, w_tY, vIsSelected, DrawFilled, Nothing, sProperties)

        End If

    End Sub
    ''' <summary>
    ''' Decodes one text record and redraws it as selected, as erased, or normally. DrawMchp stays 0
    ''' unless fIsSel or fToDel is set, and it is passed both as the colour mode and as ClrIndex.
    ''' The local MathEnabl is always 0, so DrawFastText always takes its non-Nofast branch from
    ''' here.
    ''' </summary>
    Public Sub ShowFastTextStr(ByRef sTextRec As String, ByRef pMinx1 As Single, ByRef pMaxx1 As Single, ByRef pMiny1 As Single, ByRef pMaxy1 As Single, ByRef fIsSel As Boolean, ByRef fToDel As Boolean)
        Dim DoTrns As Short, MathEnabl As Short, ClPattToIdx As Short, SelIndexC As Short
        Dim SelIndex As Short, BakRepIndex As Short, mat2(,) As Single, DrawMchp As Short
        Dim myTextRec As avTextRec
        GetTextRecFromStr(myTextRec, sTextRec)
        ' Also refreshes the shared DrawPax and DrawStyle fields from the current settings.
        oModSxd(avIndex).GetCurrentGraphClretc(ClPattToIdx, SelIndexC, SelIndex, DrawPax, DrawStyle, BakRepIndex)
        If (fIsSel) Then
            ' SelIndexC is passed to DrawFastText as SelClr, so this choice makes it mark the text
            ' as selected. BakRepIndex matches BakRnd, so the delete case draws in the background
            ' colour.
            DrawMchp = SelIndexC
        ElseIf (fToDel) Then
            DrawMchp = BakRepIndex
        End If
        DrawFastText(myTextRec, DoTrns, pMinx1, pMiny1, pMaxx1, pMaxy1, mat2, DrawMchp, DrawMchp, SelIndex, SelIndexC, BakRepIndex, MathEnabl)
    End Sub
    ''' <summary>
    ''' Draws one decoded text record, or hit-tests it against the window when cclrb = -1. An empty
    ''' text does nothing.
    ''' </summary>
    Private Sub DrawFastText(ByRef TextRec As avTextRec, ByRef DoTrns As Short, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single, ByRef mat2(,) As Single, ByRef cclrb As Short, ByVal ClrIndex As Short, ByRef SelPoi As Short, ByRef SelClr As Short, ByRef BakRnd As Short, ByRef Nofast As Short)
        Dim mtext As String
        mtext = TextRec.sText
        If (Len(mtext)) Then
            Dim sFaceName As String
            Dim fItalic As Boolean, fUnderline As Boolean, f_StrikeOut As Boolean, l_CharSet As Integer, TxtWeight As Integer
            Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single, xtins As Single, ytins As Single
            sFaceName = TextRec.sFontName
            x1 = TextRec.xx1
            y1 = TextRec.yy1
            x2 = TextRec.xx2
            y2 = TextRec.yy2
            xtins = TextRec.xIns
            ytins = TextRec.yIns
            Dim TxtHeight As Single, TxtWidth As Single, TxtEscape As Single, myfil As Integer
            TxtHeight = TextRec.TxtHeight
            TxtWidth = TextRec.TxtWidth
            TxtEscape = TextRec.TxtEscapement
            l_CharSet = TextRec.lCharSet
            TxtWeight = TextRec.lTxtWeight
            fItalic = TextRec.fItalic
            fUnderline = TextRec.fUnderline
            f_StrikeOut = TextRec.fStrikeOut
            Dim iClrOut As Short
            If (cclrb = BakRnd) Then
                iClrOut = BakRnd
            Else
                iClrOut = TextRec.iClr
            End If

            ' Alignment code 8 maps to fill mode 2 and 16 to 1; anything else gives 0. Fill mode
            ' is forced to 0 whenever PltTextQuality is not -1.
            If (TextRec.iAlign = 8) Then
                myfil = 2
            ElseIf (TextRec.iAlign = 16) Then
                myfil = 1
            Else
                myfil = 0
            End If
            If (oProp(avIndex).PltTextQuality <> -1) Then
                myfil = 0
            End If
            Dim yhgt As Integer, xwdh As Integer, db_escape As Integer
            Dim dx1 As Integer, dy1 As Integer, dx2 As Integer, dy2 As Integer, dxins As Integer, dyins As Integer
            Dim selectMe As Boolean
            Dim x1j As Integer, y1j As Integer, yhgtj As Integer, xwdhj As Integer
            Dim mOsnap As Short, mLaySnap As Short, ShapeSubType As Short
            ' Both branches hit-test the same way: inside the window and no layer snap sets cclrb
            ' to -2 for the caller, without drawing. They differ on selection: with Nofast = 1,
            ' cclrb is matched to SelPoi and the colour switches to SelClr; otherwise cclrb is
            ' matched to SelClr and the record's colour is kept.
            If (Nofast = 1) Then
                If (cclrb = -1) Then
                    If (BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) = False) Then
                        Exit Sub
                    End If
                    oModSxd(avIndex).GetCurrentOsnap(mOsnap, mLaySnap, ShapeSubType)
                    If (mLaySnap) Then
                        Exit Sub
                    End If
                    cclrb = -2
                    Exit Sub
                ElseIf (cclrb = SelPoi) Then
                    iClrOut = SelClr
                    selectMe = True
                ElseIf (cclrb = BakRnd) Then
                    iClrOut = cclrb
                End If
            Else
                If (cclrb = -1) Then
                    If (BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) = False) Then
                        Exit Sub
                    End If
                    oModSxd(avIndex).GetCurrentOsnap(mOsnap, mLaySnap, ShapeSubType)
                    If (mLaySnap) Then
                        Exit Sub
                    End If
                    cclrb = -2
                    Exit Sub
                ElseIf (cclrb = SelClr) Then
                    selectMe = True
                ElseIf (cclrb = BakRnd) Then
                    iClrOut = cclrb
                End If
            End If
            ' Off-window culling applies only when there is no zoom bitmap and erase is off.
            ' Zero-size boxes and negative colours are not culled.
            If (oBmpScreen(avIndex).oZoomBitmap.fHasBitmap = False And oModSxd(avIndex).GetEraseOn() = 0) Then
                If (x1 <> x2 Or y1 <> y2) Then
                    If (iClrOut >= 0 And BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) = False) Then
                        Exit Sub
                    End If
                End If
            End If
            ' Height and half the width become control units, with a floor of 1. db_escape scales
            ' degrees by ten, so 45.5 gives 455.
            yhgt = CtrlUnitsY(TxtHeight, avIndex)
            If (yhgt = 0) Then yhgt = 1
            xwdh = CtrlUnitsX(TxtWidth / 2, avIndex)
            If (xwdh = 0) Then xwdh = 1
            db_escape = CInt(TxtEscape * 10)
            oModSxd(avIndex).SxdLngPoint(xtins, ytins, dxins, dyins)
            Dim mBold As Boolean
            ' Only a weight of exactly 800 counts as bold for measuring; the raw weight is still
            ' passed to mText.
            If TxtWeight = 800 Then mBold = True

            If (iClrOut >= 0) Then
                ' Sizes up to 10000 control units are drawn as text. Larger sizes skip text
                ' drawing and call ColorCls with the palette colour of iClrOut instead.
                If (yhgt <= 10000& And xwdh <= 10000&) Then
                    If (yhgt > 0 And xwdh > 0 And TxtHeight <> 0 And (TextRec.xx1 <> TextRec.xx2 Or TextRec.yy1 <> TextRec.yy2)) Then
                        Dim tdx As Single, tdy As Single
                        GetShapeTextDxDy(mtext, sFaceName, TxtHeight, TxtEscape, fItalic, fUnderline, f_StrikeOut, mBold, l_CharSet, tdx, tdy, TextRec.xx1, TextRec.yy1, TextRec.xx2, TextRec.yy2, avIndex)
                        oModSxd(avIndex).SxdLngPoint(TextRec.xx1, TextRec.yy1, x1j, y1j)
                        oModSxd(avIndex).SxdLngPoint(TextRec.xx2, TextRec.yy2, xwdhj, yhgtj)
                        ' bDrawDocument is raised only while escaped (rotated) text is drawn and
                        ' is always lowered straight after.
                        If (TxtEscape) Then
                            oProp(avIndex).bDrawDocument = True
                        End If
                        prgGlobals.oCyrazo(avIndex).mText(mtext, sFaceName, dxins, dyins, yhgt, xwdh, db_escape, TxtWeight, fItalic, fUnderline, f_StrikeOut, l_CharSet, iClrOut, ClrIndex, selectMe, myfil, x1j, y1j, xwdhj, yhgtj)
                        oProp(avIndex).bDrawDocument = False
                        ' When a zoom bitmap exists, the text is drawn a second time in bitmap
                        ' coordinates, converted from the record's own values. The method then
                        ' returns.
                        If (oBmpScreen(avIndex).oZoomBitmap.fHasBitmap) Then
                            x1j = oBmpScreen(avIndex).oZoomBitmap.GetX(TextRec.xx1)
                            y1j = oBmpScreen(avIndex).oZoomBitmap.GetY(TextRec.yy1)
                            xwdhj = oBmpScreen(avIndex).oZoomBitmap.GetX(TextRec.xx2)
                            yhgtj = oBmpScreen(avIndex).oZoomBitmap.GetY(TextRec.yy2)
                            Dim X0 As Integer, Y0 As Integer, yhgti As Integer, xwdhi As Integer
                            X0 = oBmpScreen(avIndex).oZoomBitmap.GetX(xtins)
                            Y0 = oBmpScreen(avIndex).oZoomBitmap.GetY(ytins)
                            yhgti = oBmpScreen(avIndex).oZoomBitmap.GetHeight(TxtHeight)
                            xwdhi = oBmpScreen(avIndex).oZoomBitmap.GetWidth(TxtWidth / 2)
                            If (TxtEscape) Then
                                oProp(avIndex).bDrawDocument = True
                            End If
                            oBmpScreen(avIndex).oZoomBitmap.mText(mtext, sFaceName, X0, Y0, yhgti, xwdhi, db_escape, TxtWeight, fItalic, fUnderline, f_StrikeOut, l_CharSet, iClrOut, ClrIndex, selectMe, myfil, x1j, y1j, xwdhj, yhgtj)
                            oProp(avIndex).bDrawDocument = False
                            Exit Sub
                        End If
                    End If
                Else
                    Dim col As System.Drawing.Color
                    col = System.Drawing.ColorTranslator.FromOle(oProp(avIndex).GetPalColorHdc(iClrOut))
                    oCyrazo(avIndex).ColorCls(col)
                End If
            End If
        End If
    End Sub

End Class

' Helpers for the drawing engine that transform, select, copy, stretch and re-encode objects held
' as binary strings and Short arrays. They choose one transformation from the rotateon, mirroron,
' scaleon, moveon and TranformOn flags, always in that priority order. They build 4x4 matrices
' through oMath, combine them with a block's stored matrix, and write the result back with
' SetBlockTrans, which GetBlockTrans and GetBlocksParam read again. Each helper object is reached
' through the shared avIndex, and record fields are patched in place with the Mid statement at
' fixed character positions.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cModSxd1
    ''ΖΩΝΗ ΚΑΘΑΡΙΣΜΑΤΩΝ ΤΟΠΙΚΩΝ ΜΕΤΑΒΛΗΤΩΝ ΚΑΙ ΑΝΤΙΚΕΙΜΕΝΩΝ
    'ΔΕΝ ΧΡΕΙΑΣΤΗΚΑΝ
    ''ΖΩΝΗ ΔΙΑΧΕΙΡΙΣΗΣ ΤΡΙΤΟΕΙΔΩΝ ΟΝΤΟΤΗΤΩΝ
    Public Sub TransFindBoxMinMaxXY(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef x3 As Single, ByRef y3 As Single, ByRef x4 As Single, ByRef y4 As Single _
                   , ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef t2(,) As Single)
        ' The four corners are ByRef, so the caller's values are replaced by their transformed
        ' coordinates before the extremes are taken.
        oMath(avIndex).Transform2xy(x1, y1, t2)
        oMath(avIndex).Transform2xy(x2, y2, t2)
        oMath(avIndex).Transform2xy(x3, y3, t2)
        oMath(avIndex).Transform2xy(x4, y4, t2)
        ' Minimums are seeded from corner 1 and maximums from corner 2. All four corners then go
        ' through FindMaxMinXY with the running extremes, so corners 1 and 2 are compared as well.
        mnx = x1 : mny = y1 : mxx = x2 : mxy = y2
        FindMaxMinXY(x1, y1, mxx, mnx, mxy, mny)
        FindMaxMinXY(x2, y2, mxx, mnx, mxy, mny)
        FindMaxMinXY(x3, y3, mxx, mnx, mxy, mny)
        FindMaxMinXY(x4, y4, mxx, mnx, mxy, mny)
    End Sub

    ''' <summary>
    ''' Sets CancOn to 1 only when the first key read is Chr(27), the Escape code, and then reports
    ''' the cancel to cModSxd. Any other key leaves CancOn at 0.
    ''' </summary>
    Public Sub SeeForCancel(ByRef CancOn As Short)
        CancOn = 0
        Dim kchar As String
        oModLb1(avIndex).keystroke(kchar)
        If kchar = Chr(27) Then
            ' Further Escape codes are read and dropped until a different key comes back, so one
            ' held-down Escape counts as a single cancel.
            While kchar = Chr(27)
                oModLb1(avIndex).keystroke(kchar)
            End While
            CancOn = 1
            Call oModSxd(avIndex).SetSxdCancel()
        End If
    End Sub

    ''' <summary>
    ''' cs always comes back as Nothing; the button state read by MouseNow stays in the local mb.
    ''' </summary>
    Public Sub SeeForMouseButtonPress(ByRef cs As String)
        cs = Nothing
        Dim mb As Short
        MouseNow(mb)
    End Sub
    ''' <summary>
    ''' bSel stays 0 only when CheckPsalidisi returns 2 for both orderings of the two boxes. The
    ''' first result other than 2 sets bSel to 1 and ends the test.
    ''' </summary>
    Public Sub SxdSelectBox(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef bselx1 As Single, ByRef bsely1 As Single, ByRef bselx2 As Single, ByRef bsely2 As Single, ByRef bSel As Short)
        bSel = 0
        Dim psalidisi As Short = 0
        oModCyrazo(avIndex).CheckPsalidisi(x1, y1, x2, y2, bselx1, bsely1, bselx2, bsely2, psalidisi)
        If psalidisi <> 2 Then bSel = 1 : Exit Sub
        ' The same check runs with the selection box and the object box swapped, because the test
        ' is not symmetric in its two boxes.
        oModCyrazo(avIndex).CheckPsalidisi(bselx1, bsely1, bselx2, bsely2, _
            x1, y1, x2, y2, psalidisi)
        If psalidisi <> 2 Then bSel = 1 : Exit Sub
    End Sub
    ''' <summary>
    ''' Returns True unless a raised "before" event sets cancel. While PauseRaiseEvents is on, it
    ''' returns True and raises nothing.
    ''' </summary>
    Public Function BeforeTransformation(ByRef rotateon As Short, ByRef mirroron As Short, ByRef scaleon As Short, ByRef moveon As Short, ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef TranformOn As Short, ByRef TransArr(,) As Single) As Boolean
        Dim cancel As Boolean = False
        BeforeTransformation = True
        'select the "before" event according to transformation type
        If oDim(avIndex).PauseRaiseEvents Then Exit Function
        ' Only the first set flag raises an event. The move event reuses ScaleX and ScaleY as its
        ' two values, and the scale event also passes RotX and RotY.
        If rotateon = 1 Then
            'rotation
            oModEvents(avIndex).RaiseEventBeforeRotate(theta, RotX, RotY, cancel)
        ElseIf mirroron = 1 Then
            'Mirror
            oModEvents(avIndex).RaiseEventBeforeMirror(mirX1, mirY1, mirX2, mirY2, cancel)
        ElseIf scaleon = 1 Then
            'Scale
            oModEvents(avIndex).RaiseEventBeforeScale(ScaleX, ScaleY, RotX, RotY, cancel)
        ElseIf moveon = 1 Then
            'Move
            oModEvents(avIndex).RaiseEventBeforeMove(ScaleX, ScaleY, cancel)
        ElseIf TranformOn = 1 Then
            'transform
            oModEvents(avIndex).RaiseEventBeforeTransform(TransArr, cancel)
        End If
        If cancel Then BeforeTransformation = False
    End Function
    ''' <summary>
    ''' Builds mat2d only while rotm is 0, and sets rotm to 1 even when no flag is set, so later
    ''' calls with the same rotm change nothing. dnr is handed to the oMath builder.
    ''' </summary>
    Public Sub GetSxdTransFormation(ByRef rotm As Short, ByRef dnr As Short, ByRef rotateon As Short, ByRef mirroron As Short, ByRef scaleon As Short, ByRef moveon As Short, ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef mat2d(,) As Single, ByRef TranformOn As Short, ByRef TransArr(,) As Single)
        If rotm = 0 Then
            rotm = 1
            If rotateon = 1 Then
                oMath(avIndex).Rot2dMat(theta, RotX, RotY, dnr, mat2d) : Exit Sub
            ElseIf mirroron = 1 Then
                oMath(avIndex).Mirror2dMat(mirX1, mirY1, mirX2, mirY2, dnr, mat2d) : Exit Sub
            ElseIf scaleon = 1 Then

                oMath(avIndex).Scale2dMat(ScaleX, ScaleY, RotX, RotY, dnr, mat2d) : Exit Sub
            ElseIf moveon = 1 Then
                oMath(avIndex).Move2dMat(ScaleX, ScaleY, dnr, mat2d) : Exit Sub
            ElseIf TranformOn = 1 Then
                ' For a free transform the caller's TransArr is copied into a fresh 4x4 array, so
                ' later edits to mat2d leave TransArr untouched.
                ReDim mat2d(3, 3)
                mat2d = CopyArray(TransArr)
                Exit Sub
            End If
        End If
    End Sub


    ''' <summary>
    ''' Assembles a text object record in sObjStr. The order is points, then 48 zero characters,
    ''' then the length-prefixed text, then the binary transform, then the properties. That order is
    ''' the record layout, so the steps cannot be reordered.
    ''' </summary>
    Public Sub MakeWriteText(ByRef sObjStr As cAddString, ByRef TStyle As Short, ByRef sMyText As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef TextWX As Single, ByRef TextHY As Single, ByRef telch As Short, ByRef iTrns As Short, ByRef t2(,) As Single, ByRef sProperties() As String, ByRef tDrawStyle As Short)
        Dim sMyFont As String
        Dim sMyRec As String
        Dim sFontTrans As String
        Dim b As Boolean
        Dim dline, dchar, seena, iUnderline As Boolean
        Dim lnCh As Integer
        Dim itxtJust As Short
        Dim rad1, rad2, xx0, yy0, TotalLength, TotalHeight As Single
        Dim iMtxtHLim As Short
        Dim circleid, iArcText As Short
        Dim iSpace As Short
        Dim trSeena, trUnderline As Short

        ' When CurrentApiTextParam succeeds, the stored text is the SetApiTextParam prefix
        ' followed by UnicodeHexText of the text. Otherwise the plain text is stored, and a
        ' leading Chr(1) is turned into a space.
        If CurrentApiTextParam(TStyle, sMyFont, dline, dchar, seena, iUnderline, lnCh, avIndex) Then
            sMyRec = SetApiTextParam(TStyle, dline, dchar, seena, iUnderline, lnCh, avIndex) + _
                UnicodeHexText(sMyText)
        Else
            sMyRec = sMyText
            If Mid(sMyRec, 1, 1) = Chr(1) Then Mid(sMyRec, 1, 1) = Chr(32)
        End If
        iMtxtHLim = 6
        oModCyrazo(avIndex).BeginObjpoints(sObjStr, iMtxtHLim)
        iArcText = 1
        ' SxdText is called with iArcText 1 and fills xx0, yy0, rad1 and rad2, which are written
        ' as the first point sets just below.
        oModSxd2(avIndex).SxdText(0, sMyText, xx0, yy0, rad1, rad2, X, Y, scalX, _
            scalY, TextWX, TextHY, iSpace, iSpace, TStyle, iTrns, t2, iArcText, 0, 0, tDrawStyle, Nothing)

        ' TotalHeight and TotalLength are never assigned here, so they go out as their default of
        ' 0.
        WriteLinesPoints(xx0, yy0, TotalHeight, rad1, rad2, TotalLength)
        WriteLinesPoints(X, Y, z, scalX, scalY, z)
        oModSxd(avIndex).WritePoints(TextWX, TextHY, z)
        sObjStr.AddString(New String(Chr(0), 48))
        trSeena = 0
        trUnderline = 0
        ' trUnderline takes iTrns whenever it is nonzero; trSeena is always 0 here.
        If iTrns Then trUnderline = iTrns
        sObjStr.Add2Strings(Mki(Len(sMyRec)), sMyRec)
        ' The font part of the transform string is the 2-character Mki of TStyle padded with 6
        ' spaces.
        sFontTrans = Mki(TStyle) + Space(6)
        sObjStr.AddString(oModCyrazo(avIndex).sBinaryTrans(trSeena, trUnderline, telch, t2, sFontTrans))
        SetProperties(sObjStr, sProperties, avIndex)
        ' The telch character is appended only while Properties_On is set.
        If oDim(avIndex).Properties_On Then
            sObjStr.AddString(Chr(telch))
        End If
    End Sub
    ''' <summary>
    ''' Decodes a 6-character selection header. Characters 1 and 4 are the start and end item
    ''' indices, and characters 2-3 and 5-6 are cvi-encoded integers converted to Single.
    ''' </summary>
    Public Sub FindRangeSel(ByRef SelectStr As String, ByRef RangeI1 As Short, ByRef RangeR1 As Single, ByRef RangeI2 As Short, ByRef RangeR2 As Single)
        RangeI1 = Asc(Mid(SelectStr, 1, 1))
        RangeR1 = Fnr(cvi(Mid(SelectStr, 2, 2)))
        RangeI2 = Asc(Mid(SelectStr, 4, 1))
        RangeR2 = Fnr(cvi(Mid(SelectStr, 5, 2)))
    End Sub
    ''' <summary>
    ''' For item nowi, an item outside RangeI1..RangeI2 clears both ap1 and ap1end. The start item
    ''' sets ap1, and also ap1end when the range is a single item. The end item sets only ap1end.
    ''' Items strictly between leave both as the caller passed them. Example with range 2..5: nowi 2
    ''' sets ap1, nowi 5 sets ap1end, nowi 3 changes nothing, nowi 6 zeroes both.
    ''' </summary>
    Public Sub FindBasicStartEndContSelect(ByRef nowi As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef RangeI1 As Short, ByRef RangeR1 As Single, ByRef RangeI2 As Short, ByRef RangeR2 As Single)
        If nowi < RangeI1 Or nowi > RangeI2 Then
            ap1 = 0
            ap1end = 0
        ElseIf nowi = RangeI1 Then
            ap1 = Fni(RangeR1)
            If RangeI1 = RangeI2 Then ap1end = Fni(RangeR2)
        ElseIf nowi = RangeI2 Then
            ap1end = Fni(RangeR2)
        End If
    End Sub
    ''' <summary>
    ''' The first call stores LastRec twice; later calls overwrite only characters 4 to 6. Example:
    ''' "ABC" gives "ABCABC", then a call with "DEF" gives "ABCDEF".
    ''' </summary>
    Public Sub MakeExplodeStr(ByRef ExplodeStr As String, ByRef LastRec As String)
        If Len(ExplodeStr) = 0 Then ExplodeStr = LastRec + LastRec : Exit Sub
        Mid(ExplodeStr, 4, 3) = LastRec
    End Sub
    Public Sub MakeSelectString(ByRef scnrt As Short, ByRef llnff As Short, ByRef sxdarr() As Short, ByRef SelectStr As String, ByRef selecton As Short, ByRef clippos As Short, ByRef selpos As Short, ByRef nowi As Short, ByRef seladd As Short, ByRef bncnrt As Short, ByRef maxselect As Short, ByRef selectcnt As Single, ByRef bufmin As Single, ByRef bufmax As Single)
        Dim farr, fbyte As Single
        Dim addarr As Single
        ' Sizes the work buffer from the candidate count capped at maxselect. With scnrt 10 and
        ' llnff 6 this is 10*6/2 + 2*6 = 42, so mm gets indices 0 to 10042.
        addarr = Fnr(scnrt) * Fnr(llnff) / 2 + 2 * Fnr(llnff)
        If scnrt > maxselect Then addarr = Fnr(maxselect) * Fnr(llnff) / 2 + 2 * Fnr(llnff)
        Dim sxdnrtadd As Short
        Dim SxdAddSeg, DimiSimSeg, DiMiSomSeg, SxdPosSeg As Short

        Dim PosSelStr As Short
        Dim dx As Short
        Dim fd, vErro As Boolean
        Dim mm(CInt(Int(addarr) + 10000)) As Short
        Dim HowManyPoints As Single
        ' MakeSelectStr addresses both arrays through the segment and offset pairs that SegofDynar
        ' returns, so mm and sxdarr must stay allocated until it returns.
        SegofDynar(VarPtr(mm, 0), SxdAddSeg, DiMiSomSeg)
        SegofDynar(VarPtr(sxdarr, 0), SxdPosSeg, DimiSimSeg)
        ' Counts the whole llnff-length entries already in SelectStr. For example, 18 characters
        ' with llnff 6 give 3.
        PosSelStr = Int(Len(SelectStr) / llnff) 'an uparxei deutero string sto selectstr
        'rou8
        MakeSelectStr(selecton, clippos, selpos, nowi, SxdPosSeg, _
            DimiSimSeg, SelectStr, PosSelStr, SxdAddSeg, DiMiSomSeg, seladd, _
            bncnrt)
        'an bncnrt megalutero tote vale 3 catallhla gramata gia kathe defteerο
        'string pou afairei
        sxdnrtadd = Int(Fnr(bncnrt) / 3)
        'an prostithenai
        If PosSelStr + sxdnrtadd > maxselect And seladd = 1 Then
            'if maxnumber of selection exceded.
            sxdnrtadd = maxselect - PosSelStr
            ' When adding would pass maxselect, only the free slots are kept. With PosSelStr 8,
            ' maxselect 10 and 5 new items, 2 are kept and bncnrt becomes 12 for llnff 6. Message
            ' 15 shows only when at least one slot is left.
            bncnrt = llnff * sxdnrtadd
            If sxdnrtadd Then
                ShowMessage(15)
            End If
        End If

        ' selectcnt grows by the number of items kept after the cap, not by the number found.
        HowManyPoints = sxdnrtadd
        selectcnt = selectcnt + HowManyPoints
        'an bncnrt exei arxisei apo 0 tote 
        If bncnrt <> 0 Then
            farr = Fnr(bncnrt)
            'An prosttithetai
            'if exista elementa too buffer sto selectstr tote:
            If seladd = 1 Then
                ' When adding, the first bncnrt bytes of mm become a string that addinselstr
                ' merges into SelectStr within bufmin and bufmax. A dx of 0 from it gives three
                ' beeps.
                fbyte = 1
                Dim savestr As String
                ApoArrString(mm, fbyte, farr, savestr)
                oModSxd2(avIndex).addinselstr(SelectStr, savestr, bufmin, bufmax, dx)
                savestr = Nothing
                If dx = 0 Then threebeeps()
            Else
                ' When removing, the last bncnrt characters are cut off the end of SelectStr.
                SelectStr = Mid(SelectStr, 1, Len(SelectStr) - farr)
            End If
        End If
        mm = Nothing
    End Sub

    ''' <summary>
    ''' Writes the block transform into bdwb first, so the record copied out by ObjectRecord already
    ''' carries it. The transBl string built on the way is not returned.
    ''' </summary>
    Public Sub ExplodeArcText(ByRef StartPos As Short, ByRef bdwb() As Short, ByRef arxiobj As Short, ByRef LeObj As Short, ByRef apoblock2 As Single, ByRef bBLKT2(,) As Single, ByRef Kdim3 As Short, ByRef Ktrans As Short, ByRef BLKlen As Short, ByRef ObjWrite As String, ByRef ExplodeOn As Short, ByRef bDrawLay As Short)
        Dim transBl As String
        SetBlockTrans(bdwb, apoblock2, transBl, bBLKT2, Kdim3, Ktrans, BLKlen)
        ObjectRecord(bdwb, arxiobj, LeObj, ObjWrite)
        ReenableRec(StartPos, ObjWrite)
        Dim offr As Short = 6
        ' Character offr + 3 (the 9th) is overwritten with the layer number only when exploding.
        If ExplodeOn = 1 Then
            Mid(ObjWrite, offr + 3, 1) = Chr(bDrawLay)
        End If
    End Sub
    ''' <summary>
    ''' Copies dchrS over the record from character 4 on, then writes the 4-character Mks form of
    ''' -10000000 at StartPos + 3.
    ''' </summary>
    Public Sub ReenableRec(ByRef StartPos As Short, ByRef ObjWrite As String)
        Mid(ObjWrite, 4, Len(dchrS)) = dchrS
        Mid(ObjWrite, StartPos + 3, 4) = Mks(-10000000)
    End Sub
    ''' <summary>
    ''' Copies the span of bdwb that starts at arxiobj and is LeObj long into ObjRec through
    ''' ApoArrString, which takes Single positions.
    ''' </summary>
    Public Sub ObjectRecord(ByRef bdwb() As Short, ByRef arxiobj As Short, ByRef LeObj As Short, ByRef ObjRec As String)
        Dim gofr As Single = Fnr(arxiobj)
        Dim laf As Single = Fnr(LeObj)
        ApoArrString(bdwb, gofr, laf, ObjRec)
    End Sub
    ''' <summary>
    ''' Serializes a block transform as Chr(BLKdim3), Chr(BLKtrans), the MakeTransString matrix
    ''' text, Chr(0) and "]". It stores this in Temp at apob + 8, limited to BLKlen.
    ''' </summary>
    Public Sub SetBlockTrans(ByRef Temp() As Short, ByRef apob As Single, ByRef transBl As String, ByRef BLKT2(,) As Single, ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short)
        Dim mema, fdima As Single, th As Short = Asc("]")
        Dim stra As String
        MakeTransString(BLKT2, stra, BLKtrans)
        Dim addob As New cAddString
        addob.Add5Strings(Chr(BLKdim3), Chr(BLKtrans), stra, Chr(0), Chr(th))
        transBl = addob.EndAdd
        addob = Nothing
        stra = Nothing
        mema = 8
        fdima = Fnr(BLKlen)
        StoArrString(Temp, apob + mema, fdima, transBl)
    End Sub
    ''' <summary>
    ''' Puts the child block's own matrix times the parent's matrix into bdwb at apoblock2. At the
    ''' end it reloads the parent values, so on return BLKT2, BLKdim3, BLKtrans and BLKlen describe
    ''' ParentBL, not the child.
    ''' </summary>
    Public Sub MakeChildsBlock(ByRef bdwb() As Short, ByRef apoblock2 As Single, ByRef ParentBL As String, ByRef transBl As String, ByRef BLKT2(,) As Single, ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short)
        Dim ret As Short
        Dim bBlkObj As String
        oModSxd2(avIndex).GetBlocksParam(bdwb, apoblock2, bBlkObj, transBl, BLKT2, BLKdim3, _
             BLKtrans, BLKlen)
        Dim tempTrans(3, 3) As Single
        ' Keeps the child's matrix and flag, because the parent read just below overwrites BLKT2
        ' and BLKtrans.
        tempTrans = CopyArray(BLKT2)
        Dim bbtr As Short
        bbtr = BLKtrans
        If oModSxd2(avIndex).GetBlockTrans(ParentBL, BLKT2, BLKdim3, _
           BLKtrans, BLKlen) Then
            ' Composition happens only when the parent read succeeds and its transform flag is
            ' set. Otherwise the child's matrix and flag are written back unchanged.
            If BLKtrans Then
                ret = 0
                ' The operand order matters: the child matrix comes first and the parent second,
                ' and MATputRes puts the result into tempTrans.
                oMath(avIndex).MATmul(tempTrans, BLKT2, ret)
                oMath(avIndex).MATputRes(tempTrans, ret)
                bbtr = BLKtrans
            End If
        End If
        BLKT2 = CopyArray(tempTrans)
        tempTrans = Nothing
        BLKtrans = bbtr
        SetBlockTrans(bdwb, apoblock2, transBl, BLKT2, BLKdim3, BLKtrans, BLKlen)
        oModSxd2(avIndex).GetBlockTrans(ParentBL, _
            BLKT2, BLKdim3, BLKtrans, BLKlen)
    End Sub

    ''' <summary>
    ''' Loads the current transform from transBl and right-multiplies it by the one selected
    ''' operation. It then writes it back with SetBlockTrans and always sets drawtrans to 1.
    ''' </summary>
    Public Sub SetBlocksParam(ByRef Temp() As Short, ByRef apob As Single, ByRef transBl As String, ByRef BLKT2(,) As Single, ByRef BLKdim3 As Short, ByRef BLKtrans As Short, ByRef BLKlen As Short, ByRef mirroron As Short, ByRef scaleon As Short, ByRef moveon As Short, ByRef rotateon As Short, ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef TranformOn As Short, ByRef TransArr(,) As Single, ByRef drawtrans As Short, ByRef NewBlRange As Short)
        Dim ret As Short
        Dim bret As Short
        Dim t3(3, 3) As Single
        oModSxd2(avIndex).GetBlockTrans(transBl, BLKT2, BLKdim3, _
               BLKtrans, BLKlen)

        If rotateon = 1 Then
            ' ret is reset before every builder call, so only a builder that reports 1 in this
            ' call leads to a multiplication.
            ret = 0
            oMath(avIndex).Rot2dMat(theta, RotX, RotY, ret, t3)
            If ret = 1 Then
                bret = 0
                oMath(avIndex).MATmul(BLKT2, t3, bret)
                oMath(avIndex).MATputRes(BLKT2, bret)
                BLKtrans = 1
            End If
            ' NewBlRange is set for rotate and mirror only; scale, move and free transform leave
            ' it as passed.
            NewBlRange = 1
        ElseIf mirroron = 1 Then
            ret = 0
            oMath(avIndex).Mirror2dMat(mirX1, mirY1, mirX2, mirY2, ret, t3)
            If ret = 1 Then
                bret = 0
                oMath(avIndex).MATmul(BLKT2, t3, bret)
                oMath(avIndex).MATputRes(BLKT2, bret)
                BLKtrans = 1
            End If
            NewBlRange = 1
        ElseIf scaleon = 1 Then
            ret = 0
            oMath(avIndex).Scale2dMat(ScaleX, ScaleY, RotX, RotY, ret, t3)
            If ret = 1 Then
                bret = 0
                oMath(avIndex).MATmul(BLKT2, t3, bret)
                oMath(avIndex).MATputRes(BLKT2, bret)
                BLKtrans = 1
            End If
        ElseIf moveon = 1 Then
            ret = 0
            oMath(avIndex).Move2dMat(ScaleX, ScaleY, ret, t3)
            If ret = 1 Then
                bret = 0
                oMath(avIndex).MATmul(BLKT2, t3, bret)
                oMath(avIndex).MATputRes(BLKT2, bret)
                BLKtrans = 1
            End If
        ElseIf TranformOn = 1 Then
            ' A free transform multiplies by a copy of TransArr with no builder status check.
            t3 = CopyArray(TransArr)
            bret = 0
            oMath(avIndex).MATmul(BLKT2, t3, bret)
            oMath(avIndex).MATputRes(BLKT2, bret)
            BLKtrans = 1
        End If
        t3 = Nothing
        SetBlockTrans(Temp, apob, transBl, BLKT2, BLKdim3, BLKtrans, BLKlen)
        drawtrans = 1
    End Sub
    ''' <summary>
    ''' Returns in x1d and y1d the offset components from ParallelFromDistance, each signed by which
    ''' side of the point from VertFromPointToLine the pick lies on. Example: differences (-2, 5)
    ''' with components (3, 4) give (-3, 4). A zero difference gives 0 on that axis.
    ''' </summary>
    Public Sub OffsetLinePoint(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef x1d As Single, ByRef y1d As Single)
        Dim dofsetx1, dofsety1, dofsetz1 As Single
        ParallelFromDistance(x1, y1, x2, y2, OffsetD, dofsetx1, dofsety1)
        Dim dofsetd, gLine As Single
        oMath(avIndex).VertFromPointToLine(x1dist, y1dist, x1, y1, x2, y2, gLine, dofsetd)
        x1d = x1dist - gLine : y1d = y1dist - dofsetd
        x1d = Math.Sign(x1d) * dofsetx1 : y1d = Math.Sign(y1d) * dofsety1
    End Sub
    Public Sub PushDrawForCopy(ByRef OffsetOn As Short, ByRef OffsetD As Single, ByRef sObjStr As cAddString, ByRef ObjIdent As String, ByRef sxdarr() As Short, ByRef vCount As Short, ByRef ap As Short, ByRef spos As Short, ByRef apoblock As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef kindline As Short, ByRef drawtrans As Short, ByRef mhden As Short, ByRef selcpos As Short, ByRef xyz1() As Single, ByRef xyzE2() As Single, ByRef xyzE3() As Single, ByRef xyzE4() As Single, ByRef xyzE5() As Single, ByRef IsLine As Short, ByRef isBlock As Short, ByRef IsArc As Short, ByRef IsText As Short, ByRef BLKlen As Short, ByRef atr As Short, ByRef StayOld As Short, ByRef sProperties() As String)
        Dim before_sxd4 As String

        Dim objadd As cAddString
        Dim xxx1dist, yyy1dist, zzz1dist As Single
        ' Without offset, the copy shift is the pick displacement; offset mode replaces it. The z
        ' shift is always 0.
        xxx1dist = x1dist : yyy1dist = y1dist : zzz1dist = 0
        Dim x1d, y1d As Single
        Dim BLKTrans(,) As Single
        Dim btr, BlNam As String
        Dim Kdim3, ADRarr, SomSeg, Ktrans, BLKlen2, tdrawBl As Short
        Dim blKName, mm, BLKwrite As String
        Dim mystr2a As String
        ' The third header character is Chr(0) while SetProperty is on and Chr(1) otherwise.
        If oDim(avIndex).SetProperty Then
            mystr2a = Chr(0)
        Else
            mystr2a = Chr(1)
        End If

        If OffsetOn Then
            OffsetLinePoint(xyz1(1), xyz1(2), xyz1(4), xyz1(5), OffsetD, x1dist, y1dist, xxx1dist, yyy1dist)

            ' A zero offset on both axes clears sObjStr and ends the copy, so nothing is emitted.
            If xxx1dist = 0 And yyy1dist = 0 Then sObjStr.BeginAdd() : Exit Sub
            oModSxd(avIndex).SxdLine(xyz1(1) + xxx1dist, xyz1(2) + yyy1dist, xyz1(4) + xxx1dist, xyz1(5) + yyy1dist, atr)
        End If
        If isBlock = 0 Then
            ' A non-block object gets its header only when sObjStr is still empty, so repeated
            ' calls add only coordinates after the first. A block always starts a fresh buffer.
            If sObjStr.Length() = 0 Then
                sObjStr.Add6Strings(Chr(1), Chr(1), mystr2a, Chr(1), Chr(kindline), ObjIdent)
                If oDim(avIndex).SetProperty = False Then
                    SegofDynar(VarPtr(sxdarr, 0), SomSeg, ADRarr)
                    WriteInSxd(drawtrans, SomSeg, ADRarr, selcpos, mhden)
                End If
            End If
        Else
            sObjStr.BeginAdd()
            If oDim(avIndex).SetProperty = False Then
                SegofDynar(VarPtr(sxdarr, 0), SomSeg, ADRarr)
                WriteInSxd(drawtrans, SomSeg, ADRarr, selcpos, mhden)
            End If
        End If

        ' IsLine 2 writes one polyline segment shifted by the copy or offset; everything else goes
        ' through AddObjXYZdist2.
        If IsLine = 2 Then
            oModSxd2(avIndex).AddInPolylineAddstr(sObjStr, xyz1(1) + xxx1dist, xyz1(2) + yyy1dist, xyz1(3) + zzz1dist, _
            xyz1(4) + xxx1dist, xyz1(5) + yyy1dist, xyz1(6) + zzz1dist, BLKlen2)
        Else
            oModSxd2(avIndex).AddObjXYZdist2(sObjStr, xyz1, xxx1dist, yyy1dist, zzz1dist)
        End If
        If isBlock = 1 Then
            'this is what has to be done for 1st block level(s)
            ReDim BLKTrans(3, 3)
            oModSxd2(avIndex).GetBlocksParam(sxdarr, apoblock, BlNam, btr, BLKTrans, _
                    Kdim3, Ktrans, BLKlen)
            ' The copy displacement is folded into matrix entries (3,1) and (3,2). The moved
            ' matrix is then written into sxdarr so that ObjectRecord picks it up.
            BLKTrans(3, 1) = BLKTrans(3, 1) + x1dist
            BLKTrans(3, 2) = BLKTrans(3, 2) + y1dist
            ' the new block: dexontai moxlo
            tdrawBl = 1
            SetBlockTrans(sxdarr, apoblock, mm, BLKTrans, Kdim3, tdrawBl, BLKlen)
            'put the new child block inside the ParentBL
            BLKwrite = sObjStr.EndAdd
            ' blKName keeps the header and coordinates built so far, before BLKwrite is replaced
            ' by the block record.
            blKName = BLKwrite
            ObjectRecord(sxdarr, vCount, ap, BLKwrite)
            ' Reloads the values saved in btr and writes them back into sxdarr, so the source
            ' block keeps its original transform after the copy is taken.
            oModSxd2(avIndex).GetBlockTrans(btr, _
                BLKTrans, Kdim3, Ktrans, BLKlen)
            SetBlockTrans(sxdarr, apoblock, btr, BLKTrans, Kdim3, Ktrans, BLKlen)
            BlNam = Nothing : mm = Nothing : btr = Nothing

            ' Drops the first three characters and the last one. The header characters then
            ' overwrite the start, and the saved header-and-coordinates string goes in at spos.
            BLKwrite = Mid(BLKwrite, 4, Len(BLKwrite) - 4)
            '1okt98
            Mid(BLKwrite, 1, Fnr(spos) - 1) = Chr(1) + Chr(1) + _
                mystr2a + Chr(1) + Chr(kindline)
            Mid(BLKwrite, spos, Len(blKName)) = blKName
            blKName = Nothing
            ' Text blocks also carry four extra point sets, shifted by the pick displacement and
            ' not by an offset, and placed from spos + 60.
            If IsText = 1 Then
                objadd = New cAddString
                objadd.BeginAdd()
                oModSxd2(avIndex).AddObjXYZdist(objadd, xyzE2, x1dist, y1dist, zzz1dist)
                oModSxd2(avIndex).AddObjXYZdist(objadd, xyzE3, x1dist, y1dist, zzz1dist)
                oModSxd2(avIndex).AddObjXYZdist(objadd, xyzE4, x1dist, y1dist, zzz1dist)
                oModSxd2(avIndex).AddObjXYZdist(objadd, xyzE5, x1dist, y1dist, zzz1dist)
                Mid(BLKwrite, Fnr(spos) + 60, objadd.Length()) = objadd.EndAdd
                objadd = Nothing
            End If
            sObjStr.BeginAdd()
            sObjStr.AddString(BLKwrite)
            BLKTrans = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Outputs start as copies of the endpoints. With StretchOn 0, both endpoints move by xDist and
    ''' yDist and fsb is left alone.
    ''' </summary>
    Public Sub FindStretchXY(ByRef StretchOn As Short, ByRef selx1 As Single, ByRef sely1 As Single, ByRef selx2 As Single, ByRef sely2 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef xe1 As Single, ByRef ye1 As Single, ByRef xe2 As Single, ByRef ye2 As Single, ByRef xDist As Single, ByRef yDist As Single, ByRef fsb As String)

        xe1 = x1 : ye1 = y1 : xe2 = x2 : ye2 = y2
        If StretchOn = 0 Then

            xe1 = xe1 + xDist : ye1 = ye1 + yDist
            xe2 = xe2 + xDist : ye2 = ye2 + yDist
            Exit Sub
        End If
        Dim skao1, skao2 As Single
        Dim dob As Single

        ' Each endpoint that FnrSingle reports as 1 for the selection box moves. fsb records the
        ' result: Chr(0) for none, Chr(1) for the first, Chr(2) for the second, Chr(3) for both.
        ' Example: only the second endpoint inside with xDist 5 gives xe2 = x2 + 5 and fsb Chr(2).
        If StretchOn = 1 Then
            skao1 = FnrSingle(xe1, ye1, selx1, sely1, selx2, sely2)
            skao2 = FnrSingle(xe2, ye2, selx1, sely1, selx2, sely2)
            fsb = Chr(0)
            If skao1 = 1 Then
                xe1 = xe1 + xDist : ye1 = ye1 + yDist
                fsb = Chr(1)
            End If
            If skao2 = 1 Then
                xe2 = xe2 + xDist : ye2 = ye2 + yDist
                fsb = Chr(2)
            End If
            If skao1 = 1 And skao2 = 1 Then fsb = Chr(3) : Exit Sub
        ElseIf StretchOn = 2 And fsb <> Nothing Then
            dob = Asc(fsb)
            If dob = 1 Then
                xe1 = xe1 + xDist : ye1 = ye1 + yDist
            ElseIf dob = 2 Then
                xe2 = xe2 + xDist : ye2 = ye2 + yDist
            ElseIf dob = 3 Then
                xe1 = xe1 + xDist : ye1 = ye1 + yDist
                xe2 = xe2 + xDist : ye2 = ye2 + yDist
            End If
        End If
    End Sub

    Public Sub ShowSxdRecord(ByRef objct As String, ByRef atr As Short, ByRef fNoProp As Boolean, ByRef sProperties() As String)
        Dim gofr, lenf As Single
        lenf = Len(objct)
        Dim iLenRec As Short = Fni(lenf)
        ' Two characters fit in each Short, plus slack. A 10-character record gives a bound of 9,
        ' so indices 0 to 9.
        Dim bdwb(CInt(Int(lenf / 2) + 4)) As Short
        gofr = 1
        StoArrString(bdwb, gofr, lenf, objct)
        Dim iPRec, iSrec, iRassim, iFontProcessType As Short
        ' The whole record is shown as one range from position 1 to its length.
        iPRec = 1 : iSrec = iLenRec
        iRassim = 2
        iFontProcessType = 0
        Dim apostasi As Single
        ' apostasi is 2 only when Properties_On is set and fNoProp is False.
        If oDim(avIndex).Properties_On Then apostasi = 2 Else apostasi = 1
        If fNoProp Then apostasi = 1
        oModSxd(avIndex).ShowBlocks(bdwb, iLenRec, atr, iRassim, iPRec, iSrec, _
            sProperties, iFontProcessType, apostasi, False, Nothing, False)
        bdwb = Nothing
    End Sub
    ''' <summary>
    ''' Code 93 clears a LayerOff entry of 1, and code 94 sets an entry of 0. Any other code, or a
    ''' layer already in the target state, changes nothing and records no undo.
    ''' </summary>
    Public Sub UndoThawFreeze(ByRef energty As Short, ByRef LayerNo As Short, ByRef LayerOff() As Short, ByRef PutU As Short)
        Dim isdos As Short

        If energty = 93 And LayerOff(LayerNo) = 1 Then
            LayerOff(LayerNo) = 0
        ElseIf energty = 94 And LayerOff(LayerNo) = 0 Then
            LayerOff(LayerNo) = 1
        Else
            Exit Sub
        End If
        ' When PutU is 1, one undo record is pushed: Mki of 24 or 25 followed by the layer number.
        ' PutU is then reset to 0, which ends the caller's request.
        If PutU = 1 Then
            Dim ser As String
            If energty = 93 Then isdos = 24 Else isdos = 25
            ser = Mki(isdos) + Chr(LayerNo)
            PutU = 0
            UndoBuffer(1, ser)
            ser = Nothing
        End If
    End Sub


End Class

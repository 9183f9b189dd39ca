' Helper routines for one drawing document chosen by myIndex. They split file paths, fill pen and
' text-style defaults from oProp(myIndex), widen degenerate drawing extents, map undo and redo
' codes to CyrazoUndo values, and measure text through a transform matrix. They also build and
' parse the delimited strings that hold text style, fonts, layers and palettes. Nearly every
' routine reads or writes per-document objects (oDim, oProp, oModSxd, oModSxd1, oMath) through
' myIndex, so callers must pass an index valid for those arrays. Text style is stored as
' Chr(2)-separated fields framed by Chr(1): SetApiTextParam writes that frame, sRealCyrazoText
' strips it from displayed text, and GetApiTextParam reads the fields back, falling back to
' CurrentApiTextParam when a field is missing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module prgSxd4
    ''' <summary>
    ''' Default style string built on the first call to GetApiTextParam and compared there against
    ''' the incoming parameter. It holds the fields 1,0,0,0,0,161, each enclosed by Chr(2).
    ''' </summary>
    Private pk As String
    ''' <summary>
    ''' Returns the bare name between the slash position and the dot position that findinstrlast
    ''' reports. For "C:\dir\plan.avx" with reported positions 7 and 12, the result is Mid(sFile, 8,
    ''' 12-7-1=4) = "plan".
    ''' </summary>
    Public Function sTrimFName(ByRef sFile As String) As String
        Dim index As Single
        Dim mPeriod As Single
        Dim myFstring As String
        Dim indSlash As Single
        Dim indDot As Single

        ' Empty input exits with the unassigned (Nothing) result.
        If Len(sFile) = 0 Then Exit Function
        ' A name with neither a backslash nor a dot has nothing to strip and is returned as given.
        If InStr(sFile, "\") = 0 And InStr(sFile, ".") = 0 Then
            sTrimFName = sFile
            Exit Function
        End If

        ' The slash search runs on a copy with "/" turned into "\", so either separator counts;
        ' the dot search below uses the original text.
        index = 1 : myFstring = "\" : Call findinstrlast(index, sFile.Replace("/"c, "\"c), myFstring, indSlash)
        index = 1 : myFstring = "." : Call findinstrlast(index, sFile, myFstring, indDot)
        ' With no dot, the name runs to the end: indDot becomes Len+1, so the Mid length covers
        ' every character after the slash.
        If indDot = 0 Then indDot = Len(sFile) + 1
        ' A dot at or before the slash, as in "C:\my.dir\plan", would give a zero or negative
        ' length, so Nothing is returned instead.
        If indDot <= indSlash Then Exit Function
        sTrimFName = Mid$(sFile, indSlash + 1, indDot - indSlash - 1)
    End Function

    ''' <summary>
    ''' Returns the directory part including its trailing backslash, e.g. "C:\dir\" from
    ''' "C:\dir\plan.avx" when position 7 is reported. Unlike sTrimFName, only backslashes are
    ''' searched.
    ''' </summary>
    Public Function sTrimFPath(ByRef sFile As String) As String
        Dim index As Single
        Dim myFstring As String
        Dim indSlash As Single

        If Len(sFile) = 0 Then Exit Function
        If InStr(sFile, "\") = 0 And InStr(sFile, ".") = 0 Then
            sTrimFPath = vbNullString
            Exit Function
        End If
        index = 1 : myFstring = "\" : Call findinstrlast(index, sFile, myFstring, indSlash)
        ' With no backslash, as in "plan.avx", the result stays Nothing.
        If indSlash = 0 Then Exit Function
        sTrimFPath = Mid$(sFile, 1, indSlash)
    End Function

    ''' <summary>
    ''' True when the directory part of sPath is not a directory according to LibFileIO.isDirectory.
    ''' The extra parentheses pass a copy of mPath, so a ByRef parameter in isDirectory cannot alter
    ''' it.
    ''' </summary>
    Public Function WrongPath(ByVal sPath As String) As Boolean
        Dim mPath As String

        mPath = sTrimFPath(sPath)
        If Not LibFileIO.isDirectory((mPath)) Then WrongPath = True
    End Function

    ''' <summary>
    ''' mIndex 0 returns Nothing at once, so index 0 never reaches oDim. A non-blank name has its
    ''' .AVX ending removed and is then replaced by TrimDataDir's result. That result is
    ''' oDim(mIndex).sDataDir when the name holds no backslash, and Nothing when it does.
    ''' </summary>
    Public Function TrimFileName(ByRef sFile As String, ByRef mIndex As Integer) As String
        Dim sAux As String

        If mIndex = 0 Then Exit Function
        sAux = RTrim$(sFile)
        ' Len used as a condition: any non-zero length counts as True, so a name that is blank
        ' after RTrim is returned as the empty string.
        If Len(sAux) Then
            sAux = TrimCyrazoExt(sAux)
            sAux = TrimDataDir(sAux, mIndex)
        End If
        TrimFileName = sAux
    End Function

    Public Function GetFile3Ext(ByRef sFile) As String
        '**
        '** Returns the last 3 characters of the sFile, if the 4th character
        '** from the end is a period. So if in the sFile there is
        '** an extension of 3 letters, the returned string will be the
        '** extension; else the whole sFile is returned.
        '**
        GetFile3Ext = sFile
        ' Fewer than 4 characters cannot hold ".xxx", and Mid$ would get a start position of 0 or
        ' less. For "plan.dwg" (length 8), position 5 is "." and "dwg" is returned.
        If Len(sFile) < 4 Then Exit Function
        If Mid$(sFile, Len(sFile) - 3, 1) <> "." Then Exit Function
        GetFile3Ext = Mid$(sFile, Len(sFile) - 2, 3)
    End Function

    ''' <summary>
    ''' Removes a trailing ".AVX" in any letter case, e.g. "Plan.Avx" becomes "Plan"; other endings
    ''' are returned unchanged.
    ''' </summary>
    Public Function TrimCyrazoExt(ByRef sFile As String) As String
        Dim aux As String

        aux = sFile
        If Len(sFile) > 4 Then
            If VB.Right$(UCase(sFile), 4) = "." & UCase("AVX") Then
                aux = Mid$(sFile, 1, Len(sFile) - 4)
            End If
        Else
            If UCase(sFile) = "." & UCase("AVX") Then
                aux = vbNullString
            End If
        End If
        TrimCyrazoExt = aux
    End Function

    ''' <summary>
    ''' A blank name falls back to oDim(myIndex).sCyrazoFile. The result is never the name itself:
    ''' it is Nothing when the name holds a backslash or is still empty, otherwise
    ''' oDim(myIndex).sDataDir.
    ''' </summary>
    Public Function TrimDataDir(ByRef sFile As String, ByRef myIndex As Integer) As String
        Dim aux As String

        aux = Trim$(sFile)
        If Len(aux) = 0 Then aux = oDim(myIndex).sCyrazoFile
        If Len(aux) Then
            If InStr(aux, "\") Then Exit Function
            TrimDataDir = oDim(myIndex).sDataDir
        End If
    End Function

    ''' <summary>
    ''' A value of -1 means "use the document's current pen setting from oProp". Defaults are filled
    ''' first so they also pass the 0..255 range checks below. Example: iWidth -1 with WidthPen 0
    ''' becomes 0, then 1.
    ''' </summary>
    Public Sub CheckColorEtc(ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iPointStyle As Short, ByRef iLayer As Short, ByRef myIndex As Integer)
        If iClr = -1 Then iClr = oProp(myIndex).ColorPenIndex
        If iWidth = -1 Then iWidth = oProp(myIndex).WidthPen
        If iStyle = -1 Then iStyle = oProp(myIndex).LineStyle
        If iLayer = -1 Then iLayer = oProp(myIndex).LayerPen
        If iPointStyle = -1 Then iPointStyle = oProp(myIndex).PointStyle
        ' Width must be 1..255, so 0 becomes 1; out-of-range style, point style, layer and colour
        ' become 0.
        If iWidth <= 0 Or iWidth > 255 Then iWidth = 1
        If iStyle < 0 Or iStyle > 255 Then iStyle = 0
        If iPointStyle < 0 Or iPointStyle > 255 Then iPointStyle = 0
        If iLayer < 0 Or iLayer > 255 Then iLayer = 0
        If iClr < 0 Or iClr > 255 Then iClr = 0
    End Sub

    ''' <summary>
    ''' For each axis, the larger value is put in the max argument, and a span for which Fnzero
    ''' returns 1 is widened by 10 each way. For example, min = max = 5 becomes min -5 and max 15, a
    ''' span of 20.
    ''' </summary>
    Public Sub CheckDrawMinMax(ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single)
        Dim sqrdiff As Single 'Variant
        If dmaxx <= dminx Then Call SwapSng(dmaxx, dminx)
        sqrdiff = dmaxx - dminx
        If Fnzero(sqrdiff) = 1 Then
            dmaxx = dmaxx + 10
            dminx = dminx - 10
        End If

        If dmaxy <= dminy Then Call SwapSng(dmaxy, dminy)
        sqrdiff = dmaxy - dminy
        If Fnzero(sqrdiff) = 1 Then
            dmaxy = dmaxy + 10
            dminy = dminy - 10
        End If

        If dmaxz <= dminz Then Call SwapSng(dmaxz, dminz)
        sqrdiff = dmaxz - dminz
        If Fnzero(sqrdiff) = 1 Then
            dmaxz = dmaxz + 10
            dminz = dminz - 10
        End If
    End Sub
    ''' <summary>
    ''' Stored undo codes map to categories, most in pairs. Codes 13-15, 18, 19, 22, 23 and any
    ''' unlisted value all give Change_u. Callers pass Math.Abs of the stored code, so the sign is
    ''' already dropped.
    ''' </summary>
    Public Function UndoDescription(ByRef ukind As Short) As CyrazoUndo
        Select Case ukind
            Case 0 : UndoDescription = CyrazoUndo.None_u
            Case 1, 4 : UndoDescription = CyrazoUndo.Erase_u
            Case 2, 3 : UndoDescription = CyrazoUndo.Create_u
            Case 5, 6 : UndoDescription = CyrazoUndo.Rotate_u
            Case 7, 8 : UndoDescription = CyrazoUndo.Mirror_u
            Case 9, 10 : UndoDescription = CyrazoUndo.Scale_u
            Case 11, 12 : UndoDescription = CyrazoUndo.Move_u
            Case 13, 14, 15, 18, 19 : UndoDescription = CyrazoUndo.Change_u
            Case 16, 17 : UndoDescription = CyrazoUndo.Zoom_u
            Case 20, 21 : UndoDescription = CyrazoUndo.Stretch_u
            Case 24 : UndoDescription = CyrazoUndo.Thaw_u
            Case 25 : UndoDescription = CyrazoUndo.Freeze_u
            Case Else : UndoDescription = CyrazoUndo.Change_u
        End Select
    End Function

    ''' <summary>
    ''' UndoBuffer is called with ind preset to 4, and ind as left by that call becomes the return
    ''' value. This happens only when the trimmed undo string has at least 2 characters; otherwise
    ''' the result is 0 with None_u.
    ''' </summary>
    Public Function GetCurrentUndo(ByRef UndoType As CyrazoUndo, ByRef myIndex As Integer) As Integer
        Dim ind As Short 'Variant
        Dim cv As Short
        Dim mUndoStr As String
        ind = 4
        Call oModSxd1(myIndex).UndoBuffer(ind, mUndoStr)
        mUndoStr = Trim(mUndoStr)
        If Len(mUndoStr) > 1 Then
            ' The first two characters are decoded by cvi into the undo code, and Abs folds
            ' negative codes onto positive ones before the lookup.
            GetCurrentUndo = ind : cv = Math.Abs(cvi(Mid$(mUndoStr, 1, 2)))
            UndoType = UndoDescription(cv)
        Else
            GetCurrentUndo = 0 : UndoType = CyrazoUndo.None_u
        End If
    End Function
    ''' <summary>
    ''' Works like GetCurrentUndo but reads oModSxd(myIndex).GetRedoStr and returns 1, not a buffer
    ''' index, when a redo entry exists.
    ''' </summary>
    Public Function GetCurrentRedo(ByRef RedoType As CyrazoUndo, ByRef myIndex As Integer) As Integer
        Dim ind As Short 'Variant
        Dim cv As Short
        Dim mRedoString As String

        mRedoString = oModSxd(myIndex).GetRedoStr
        If Len(mRedoString) > 1 Then
            GetCurrentRedo = 1 : cv = Math.Abs(cvi(Mid$(mRedoString, 1, 2)))
            RedoType = UndoDescription(cv)
            ' A creation step is reported for redo as Unerase_u rather than Create_u.
            If RedoType = CyrazoUndo.Create_u Then RedoType = CyrazoUndo.Unerase_u
        Else : GetCurrentRedo = 0 : RedoType = CyrazoUndo.None_u
        End If
    End Function

    ''' <summary>
    ''' fExitAction and the handle type filter are set before GetMaxHandles runs and the flag is
    ''' cleared after it. If GetMaxHandles raises an error, fExitAction stays True.
    ''' </summary>
    Public Function GetAllHandlesCnt(ByRef iType As Short, ByRef myIndex As Integer) As Integer
        oDim(myIndex).fExitAction = True
        oDim(myIndex).GetAvxHandlesType = iType
        GetAllHandlesCnt = oModSxd(myIndex).GetMaxHandles
        oDim(myIndex).fExitAction = False
    End Function
    ''' <summary>
    ''' Angle of the text's x-axis under t2, taken with the two offset entries of t2 zeroed. The
    ''' origin and the point (1,0) are transformed, and oMath.LineInclination gives the angle of the
    ''' line between them.
    ''' </summary>
    Public Function GetTxtTheta(ByRef t2(,) As Single, ByRef myIndex As Integer) As Single
        Dim sx1 As Single
        Dim sy1 As Single
        Dim xx1 As Single
        Dim yy1 As Single
        Dim sx2 As Single
        Dim sy2 As Single
        Dim theta As Single
        Dim AspOffsx As Single
        Dim AspOffsy As Single

        ' t2 is passed ByRef, so the caller's matrix is changed until the restore below; an error
        ' in between leaves the offsets at zero.
        AspOffsx = t2(3, 1) : AspOffsy = t2(3, 2)
        t2(3, 1) = 0 : t2(3, 2) = 0
        sx1 = 0 : sy1 = 0
        Call FastTransForm2xy(sx1, sy1, t2)
        xx1 = 1 : yy1 = 0
        Call FastTransForm2xy(xx1, yy1, t2)
        Call oMath(myIndex).LineInclination(xx1, yy1, sx1, sy1, theta)
        GetTxtTheta = theta
        ' Put the saved offsets back so the caller's matrix is as it was.
        t2(3, 1) = AspOffsx : t2(3, 2) = AspOffsy
    End Function
    ''' <summary>
    ''' Counts the characters after "." in Str(a), which always uses a period. 2.25 gives "2.25",
    ''' the dot at 2 and length 4, so 2; 3 gives "3" and 0.
    ''' </summary>
    Public Function GetDecimals(ByRef a As Single) As Integer
        Dim s As String, ind As Integer

        s = Trim(Str(a))
        ind = InStr(s, ".")
        If ind = 0 Then
            GetDecimals = 0
        Else
            GetDecimals = Len(s) - ind
        End If
    End Function
    ''' <summary>
    ''' Transformed length of a vertical text height v: the images of (0,0) and (0,v) under t2, with
    ''' its offsets zeroed, are measured by oMath.Distance. The restore on the last line keeps the
    ''' caller's matrix unchanged.
    ''' </summary>
    Public Function GetTxtHeight(ByRef t2(,) As Single, ByRef v As Single, ByRef myIndex As Integer) As Single
        Dim sx1 As Single
        Dim sy1 As Single
        Dim xx1 As Single
        Dim yy1 As Single
        Dim leng As Single
        Dim AspOffsx As Single
        Dim AspOffsy As Single

        AspOffsx = t2(3, 1) : AspOffsy = t2(3, 2)
        t2(3, 1) = 0 : t2(3, 2) = 0
        ' Transform It
        sx1 = 0 : sy1 = 0
        Call FastTransForm2xy(sx1, sy1, t2)
        xx1 = 0 : yy1 = v ' Transform It
        Call FastTransForm2xy(xx1, yy1, t2)
        Call oMath(myIndex).Distance(sx1, sy1, xx1, yy1, leng)
        GetTxtHeight = leng
        t2(3, 1) = AspOffsx : t2(3, 2) = AspOffsy
    End Function

    ''' <summary>
    ''' Same as GetTxtHeight but measures the image of the horizontal vector (v,0), giving the drawn
    ''' text width.
    ''' </summary>
    Public Function GetTxtWidth(ByRef t2(,) As Single, ByRef v As Single, ByRef myIndex As Integer) As Single ' Textwidth
        Dim sx1 As Single
        Dim sy1 As Single
        Dim xx1 As Single
        Dim yy1 As Single
        Dim leng As Single
        Dim AspOffsx As Single
        Dim AspOffsy As Single

        AspOffsx = t2(3, 1) : AspOffsy = t2(3, 2)
        t2(3, 1) = 0 : t2(3, 2) = 0
        ' Transform It
        sx1 = 0 : sy1 = 0
        Call FastTransForm2xy(sx1, sy1, t2)
        xx1 = v : yy1 = 0 ' Transform It
        Call FastTransForm2xy(xx1, yy1, t2)
        Call oMath(myIndex).Distance(sx1, sy1, xx1, yy1, leng)
        GetTxtWidth = leng
        t2(3, 1) = AspOffsx : t2(3, 2) = AspOffsy
    End Function

    ''' <summary>
    ''' Converts a drawing-space width into integer point units. The drawing's minimum corner and
    ''' the point wX to its right go through SxdLngPoint, and their x difference is taken. Abs makes
    ''' the result independent of axis direction.
    ''' </summary>
    Public Function CtrlUnitsX(ByVal wX As Single, ByRef myIndex As Integer) As Integer
        Dim mX As Single
        Dim mY As Single
        Dim mPnx As Integer
        Dim mPny As Integer
        Dim mPntx As Integer
        Dim mPnty As Integer

        mX = oModSxd(myIndex).GetMinX
        mY = oModSxd(myIndex).GetMinY
        Call oModSxd(myIndex).SxdLngPoint(mX, mY, mPnx, mPny)
        Call oModSxd(myIndex).SxdLngPoint(mX + wX, mY, mPntx, mPnty)
        CtrlUnitsX = Math.Abs(mPntx - mPnx)
    End Function

    ''' <summary>
    ''' Vertical counterpart of CtrlUnitsX, using the point wY above the minimum corner and the y
    ''' difference.
    ''' </summary>
    Public Function CtrlUnitsY(ByVal wY As Single, ByRef myIndex As Integer) As Integer
        Dim mX As Single
        Dim mY As Single
        Dim mPnx As Integer
        Dim mPny As Integer
        Dim mPntx As Integer
        Dim mPnty As Integer

        mX = oModSxd(myIndex).GetMinX
        mY = oModSxd(myIndex).GetMinY
        Call oModSxd(myIndex).SxdLngPoint(mX, mY, mPnx, mPny)
        Call oModSxd(myIndex).SxdLngPoint(mX, mY + wY, mPntx, mPnty)
        CtrlUnitsY = Math.Abs(mPnty - mPny)
    End Function

    ''' <summary>
    ''' ap1 must point at a delimiter; pDel is compared against one character. Example: with
    ''' delimiters at 1, 4 and 6, ap1 = 1 gives sStr = characters 2-3 and ap1 = 4; the next call
    ''' gives character 5 and ap1 = 6. On False, ap1 and sStr are left unchanged.
    ''' </summary>
    Public Function GetNextToken(ByRef sParam As String, ByRef pDel As String, ByRef ap1 As Integer, ByRef ap2 As Integer, ByRef sStr As String) As Boolean
        'This function loads the sStr var with the information between the pDel var of
        'the sParam str. Checks if sParam has pDel at ap1 and finds the next pDel.
        If VB.Mid$(sParam, ap1, 1) = pDel Then
            ap2 = InStr(ap1 + 1, sParam, pDel)
            ' InStr gives 0 when no later delimiter exists, so this test means a closing delimiter
            ' was found.
            If ap2 >= ap1 + 1 Then
                ' Two adjacent delimiters give an empty token rather than a failure.
                If ap2 = ap1 + 1 Then
                    sStr = vbNullString
                Else
                    sStr = Mid$(sParam, ap1 + 1, ap2 - ap1 - 1)
                End If
                ap1 = ap2
                GetNextToken = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads style fields from a Chr(2)-separated string whose field order matches what
    ''' SetApiTextParam writes between its Chr(1) markers. Returns True on a full parse or on a
    ''' match with the default string pk. Any missing field leads to the fallback at the end.
    ''' </summary>
    Public Function GetApiTextParam(ByRef sParam As String, ByRef iFontIndex As Short, ByRef sFontName As String, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer, ByRef lFixedSizeText As Integer, ByRef myIndex As Integer) As Boolean
        Dim ntoken As Integer
        Dim ctoken As String
        Dim ind As Integer
        Dim del As String

        ' The first character of sParam must be this Chr(2), because parsing starts at ind = 1.
        del = Chr(2)

        ' A blank parameter skips all parsing and goes straight to the fallback.
        If Len(Trim(sParam)) Then
            '**
            '** 1st Parameter, Enabled by now is OK
            '** 2nd Parameter, FontName from array. If fontName isn't used as such,
            '**             it retrieves it from oProp()
            oProp(myIndex).GetFontName(iFontIndex, sFontName, lCharSet)
            ' GetFontName may also set lCharSet here; a parsed charset field replaces it later.
            sFontName = Trim$(sFontName)
            If Len(sFontName) = 0 Then
                sFontName = oProp(myIndex).FontName
            End If
            ind = 1

            ' pk is built once and kept for later calls.
            If Len(pk) = 0 Then pk = del & "1" & del & "0" & del & "0" & del & "0" & del & "0" & del & "161" & del

            '** Special case of defaults CAD_Def.FontSET
            '**
            If sParam = pk Then
                ' An exact match with the default string sets only the charset. The italic,
                ' underline, strikeout and bold outputs keep whatever the caller passed in.
                lCharSet = 161
                GetApiTextParam = True
                Exit Function
            End If

            ' The first token is the style number and is read but not used; then come italic,
            ' underline, strikeout and bold. Each flag is True only for "1" after trimming, and
            ' any other text gives False.
            If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                    '** Italic
                    If Trim$(ctoken) = "1" Then
                        fItalic = True
                    Else : fItalic = False
                    End If
                    If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                        '** Underline
                        If Trim$(ctoken) = "1" Then
                            fUnderline = True
                        Else : fUnderline = False
                        End If
                        If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                            '** Strikeout
                            If Trim$(ctoken) = "1" Then
                                fStrikeOut = True
                            Else : fStrikeOut = False
                            End If
                            If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                                '** Bold
                                If Trim$(ctoken) = "1" Then
                                    fBold = True
                                Else : fBold = False
                                End If
                                If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                                    '** Charset
                                    lCharSet = CInt(Val(ctoken))
                                    ' A stored charset of -1 means the document's default
                                    ' FontCharset.
                                    If lCharSet = -1 Then
                                        lCharSet = oProp(myIndex).FontCharset
                                    End If

                                    '** Correct if there is a mistake
                                    If oProp(myIndex).Language = CyrazoLanguage.Greek And lCharSet = 0 Then lCharSet = 161

                                    ' The fixed-size field is optional, so strings with only six
                                    ' fields still parse and take oProp's FixedSizeText.
                                    If GetNextToken(sParam, del, ind, ntoken, ctoken) Then
                                        '** FixedSize
                                        lFixedSizeText = CInt(Val(ctoken))
                                    Else : lFixedSizeText = oProp(myIndex).FixedSizeText
                                    End If
                                    ' Only reached after the charset field has been read; every
                                    ' earlier exit falls through to the fallback.
                                    GetApiTextParam = True 'So most of times charset, is defaults
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        '** Seems to be some error with the current. So, we construct the current string
        iFontIndex = 0
        ' The fallback returns whatever CurrentApiTextParam returns, so it is False when
        ' WinFontsEnabled is off. Flags already set by a partial parse then stay as parsed, and
        ' lFixedSizeText always takes the document default here.
        GetApiTextParam = CurrentApiTextParam(iFontIndex, sFontName, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, myIndex)
        lFixedSizeText = oProp(myIndex).FixedSizeText
    End Function

    ''' <summary>
    ''' Fills the font outputs from the document's current settings, with a blank name or a -1
    ''' charset replaced by oProp's defaults. When WinFontsEnabled is off, every output is left
    ''' untouched and False is returned.
    ''' </summary>
    Public Function CurrentApiTextParam(ByRef TStyle As Short, ByRef sFontName As String, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer, ByRef myIndex As Integer) As Boolean
        If oProp(myIndex).WinFontsEnabled Then

            oProp(myIndex).GetFontName(TStyle, sFontName, lCharSet)
            sFontName = Trim$(sFontName)
            If Len(sFontName) = 0 Then
                sFontName = oProp(myIndex).FontName
            End If
            If lCharSet = -1 Then
                lCharSet = oProp(myIndex).FontCharset
            End If
            fItalic = oProp(myIndex).FontItalic
            fUnderline = oProp(myIndex).FontUnderline
            fStrikeOut = oProp(myIndex).FontStrikethrough
            fBold = oProp(myIndex).FontBold
            CurrentApiTextParam = True
        End If
    End Function

    ''' <summary>
    ''' Builds Chr(1) Chr(2) style Chr(2) italic Chr(2) underline Chr(2) strikeout Chr(2) bold
    ''' Chr(2) charset Chr(2) fixedsize Chr(2) Chr(1). Style 3, italic and bold, charset 161 and
    ''' fixed size 0 give the fields 3,1,0,0,1,161,0.
    ''' </summary>
    Public Function SetApiTextParam(ByVal TStyle As Short, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer, ByRef myIndex As Integer) As String
        Dim del As String
        Dim sTxt As String
        Dim ctoken As String
        Dim s As cAddString

        del = Chr(1)
        ctoken = Chr(2)

        ' A style outside 1..255 is stored as 1.
        If TStyle <= 0 Or TStyle > 255 Then TStyle = 1
        '**
        '** Add func Checks if the string to be added is Vbnullstring. If it is, Then
        '** it doesnt destroy the token del (which is CHR(1)) which is needed when
        '** loading TEXT with STYLE. Old Version destroyed it, so loading was wrong.
        '**
        s = New cAddString
        Call s.AddString(del)
        Call s.AddString(ctoken)
        Call s.AddString(VB6.Format(TStyle))
        Call s.AddString(ctoken)
        If fItalic Then
            Call s.AddString("1")
        Else : Call s.AddString("0")
        End If
        Call s.AddString(ctoken)
        If fUnderline Then
            Call s.AddString("1")
        Else : Call s.AddString("0")
        End If
        Call s.AddString(ctoken)
        If fStrikeOut Then
            Call s.AddString("1")
        Else : Call s.AddString("0")
        End If
        Call s.AddString(ctoken)
        If fBold Then
            Call s.AddString("1")
        Else : Call s.AddString("0")
        End If
        Call s.AddString(ctoken)
        Call s.AddString(VB6.Format(lCharSet))
        Call s.AddString(ctoken)
        ' The fixed-size field always comes from oProp, not from a parameter.
        Call s.AddString(VB6.Format(oProp(myIndex).FixedSizeText))
        Call s.AddString(ctoken)
        Call s.AddString(del)
        ' The built string is taken before Terminate releases the builder.
        SetApiTextParam = s.EndAdd
        Call s.Terminate() : s = Nothing
    End Function
    ''' <summary>
    ''' Strips a leading Chr(1)...Chr(1) style header and returns the text after it. With the
    ''' closing Chr(1) at 20 and "Hello" after it, mPos is 21 and "Hello" is returned. A header with
    ''' nothing after it gives Nothing; a missing closing Chr(1) returns the whole input.
    ''' </summary>
    Public Function sRealCyrazoText(ByRef sText As String, ByRef myIndex As Integer) As String
        Dim Delim As String
        Dim ind As Integer
        Dim sAux As String

        sAux = sText
        Delim = Chr(1) : ind = 0
        If Mid$(sText, 1, 1) = Delim Then
            ind = InStr(2, sText, Delim)
            If ind > 1 Then
                Dim mPos As Integer
                mPos = ind + 1
                If (Len(sText) - mPos + 1) > 0 Then
                    sAux = VB.Right$(sText, Len(sText) - mPos + 1)
                Else : sAux = vbNullString
                End If
            End If
        Else
            ' Only text without a header is passed through wingreek, and only for Greek-language
            ' documents.
            If oProp(myIndex).Language = CyrazoLanguage.Greek Then wingreek(sAux)
        End If
        sRealCyrazoText = sAux
    End Function

    ''' <summary>
    ''' Runs SxdSelectBox with the first box tested against the second. Only when that gives 0 is it
    ''' run again with the roles swapped. The result is True only when res ends as 1; any other
    ''' first result skips the second call and gives False.
    ''' </summary>
    Public Function BoxClip(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal Minx1 As Single, ByVal Miny1 As Single, ByVal Maxx1 As Single, ByVal Maxy1 As Single, ByRef myIndex As Integer) As Boolean
        Dim res As Short

        '**
        '** 1st Clip: According to the 1st corner
        '**
        Call oModSxd1(myIndex).SxdSelectBox(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, res)

        If res = 0 Then
            Call oModSxd1(myIndex).SxdSelectBox(Minx1, Miny1, Maxx1, Maxy1, x1, y1, x2, y2, res)
        End If

        If res = 1 Then BoxClip = True

    End Function

    ''' <summary>
    ''' Tests a four-cornered shape, which need not be axis-aligned, against a selection box. The
    ''' test is True if any edge touches the box per LineInBox, or if ApiComparePolygons finds
    ''' either figure not outside the other.
    ''' </summary>
    Public Function TransBoxClip(ByVal xr1 As Single, ByVal yr1 As Single, ByVal xr2 As Single, ByVal yr2 As Single, ByVal xr3 As Single, ByVal yr3 As Single, ByVal xr4 As Single, ByVal yr4 As Single, ByVal eselx1m As Single, ByVal esely1m As Single, ByVal eselx2m As Single, ByVal esely2m As Single, ByRef myIndex As Integer) As Boolean
        Dim cltmp As CyrazoPolygonsComp
        Dim xmtx(5) As Single
        Dim ymtx(5) As Single
        Dim x(5) As Single
        Dim y(5) As Single
        Dim isecttheta1 As Boolean
        Dim iSide As Short

        '** A) CLIP THE CONTINUOUS LINES.  Testing if the multicut box lines
        '**    clip any of the object lines.
        '**
        Call SwapSingle(eselx1m, esely1m, eselx2m, esely2m)
        ' Both arrays are 1-based with a fifth point equal to the first, which closes each figure.
        xmtx(1) = eselx1m : ymtx(1) = esely1m
        xmtx(2) = eselx1m : ymtx(2) = esely2m
        xmtx(3) = eselx2m : ymtx(3) = esely2m
        xmtx(4) = eselx2m : ymtx(4) = esely1m
        xmtx(5) = eselx1m : ymtx(5) = esely1m

        x(1) = xr1 : y(1) = yr1
        x(2) = xr2 : y(2) = yr2
        x(3) = xr3 : y(3) = yr3
        x(4) = xr4 : y(4) = yr4
        x(5) = xr1 : y(5) = yr1

        ' Side iSide joins point iSide to point iSide+1, so side 4 runs from corner 4 back to
        ' corner 1.
        For iSide = 1 To 4
            If oMath(myIndex).LineInBox(eselx1m, esely1m, eselx2m, esely2m, x(iSide), y(iSide), x(iSide + 1), y(iSide + 1), False) Then
                TransBoxClip = True
                Exit Function
            End If
        Next iSide

        '** Checking if the frame is included in the object polygon. If it's in, find action
        If ApiComparePolygons(xmtx, ymtx, x, y, cltmp, myIndex) Then
            ' Any comparison result other than Out_p (inside or overlapping) counts as a hit. When
            ' ApiComparePolygons returns False, cltmp is not checked.
            If cltmp <> CyrazoPolygonsComp.Out_p Then
                TransBoxClip = True
                Exit Function
            End If
        End If

        '** Checking if the polygon is included in the frame. If it's in, find action
        If ApiComparePolygons(x, y, xmtx, ymtx, cltmp, myIndex) Then
            If cltmp <> CyrazoPolygonsComp.Out_p Then
                TransBoxClip = True
                Exit Function
            End If
        End If
    End Function

    ''' <summary>
    ''' Two passes: the first counts pieces, the second fills vText from index 1, leaving index 0
    ''' unused. lMaxWidth only grows, so the caller's value acts as a floor, and it is updated only
    ''' in the multi-piece branch.
    ''' </summary>
    Public Function TokenTextLines(ByRef sKeimeno As String, ByRef pDel As String, ByRef vText() As String, Optional ByRef lMaxWidth As Integer = 0) As Integer
        '**
        '** Input: sKeimeno row(s) + pdel.
        '** Output: function returns the number of the pieces in any row(string in text with pDelmitter pDel).
        '** Parametres: vText() contains the pieces between pDels in any row. 1st row in 1st vText() string, 2nd row in
        '** 2nd String etc.
        '**
        Dim auxText As String
        Dim indO As Integer
        Dim indN As Integer
        Dim TextLines As Integer

        '**
        '** Convert a row of long text (by using a pdel) to Array of
        '** coherent sTexts. Only the FIRST row of a big text.
        '**
        '** i.e.  "One wants to|to know about polytonic Fonts|and default Settings" will become:
        '** vText(1)= "One wants to"
        '** vText(2)= "to know about polytonic Fonts"
        '** vText(3)= "and default Settings"

        '** If keimeno="to know about|default Settings", starts with vText(1)="to Know about" and vText(2)="Default Settings"
        auxText = RTrim$(sKeimeno)
        ' Blank input, or input equal to the delimiter, gives one empty element.
        If Len(auxText) = 0 Or auxText = pDel Then
            TextLines = 1 : ReDim vText(1)
        ElseIf Len(auxText) < Len(pDel) Then
            TextLines = 1 : ReDim vText(1)
            vText(1) = auxText
        Else
            ' A closing delimiter is appended so the last piece is counted. "a|bc" becomes
            ' "a|bc|", giving 2 pieces: "a" and "bc".
            If Right$(auxText, Len(pDel)) <> pDel Then auxText = auxText & pDel

            indN = 1 : indO = 1 : TextLines = 0
            While indN
                indN = InStr(indO, auxText, pDel)
                If indN Then
                    TextLines = TextLines + 1
                    indO = indN + Len(pDel)
                End If
            End While

            If TextLines = 0 Then
                TextLines = 1 : ReDim vText(1)
            Else
                ReDim vText(TextLines)
                indN = 1 : indO = 1 : TextLines = 0
                While indN
                    indN = InStr(indO, auxText, pDel)
                    If indN Then
                        TextLines = TextLines + 1
                        If indN - indO > 0 Then
                            vText(TextLines) = Mid$(auxText, indO, indN - indO)
                        Else : vText(TextLines) = vbNullString
                        End If
                        ' lMaxWidth follows the longest piece: with a start value of 0, "a|bc"
                        ' leaves it at 2.
                        If Len(vText(TextLines)) > lMaxWidth Then lMaxWidth = Len(vText(TextLines))
                        indO = indN + Len(pDel)
                    End If
                End While
            End If
        End If
        TokenTextLines = TextLines
    End Function

    ''' <summary>
    ''' Reads the palette section after the first "\COLORS " tag: two characters decoded by cvi give
    ''' its length, and that many characters follow. Returns False when the tag is absent or the
    ''' length is not positive.
    ''' </summary>
    Function GiveMeFilePalette(ByRef vav As String, ByRef Palette() As Integer) As Boolean
        Dim etiket As String
        Dim ielen As Short 'Variant
        Dim elen As Single
        Dim indel As Integer
        Dim myStr As String
        Dim s As String

        If Len(vav) = 0 Then Exit Function
        s = "\COLORS "
        indel = InStr(vav, s)
        If indel = 0 Then Exit Function
        '**
        '** Check the palette Element. \COLOR XX XX XX XX.....XX
        '** XX is 2 char coding the len of following string
        '**
        myStr = Mid$(vav, indel + Len(s), 2)
        ielen = cvi(myStr)
        If ielen <= 0 Then Exit Function
        '**
        '** If ielen not in the role, there is a mistake
        '**
        etiket = Mid$(vav, indel + Len(s) + 2, ielen)
        ' The section length must be a multiple of 4, one group of 4 characters per entry.
        If Len(etiket) Mod 4 Then Exit Function
        ' One group is left out of the count: 64 characters give 16 groups, elen 15,
        ' Palette(0..14) and a length argument of (15-1)*4 = 56.
        elen = Len(etiket) / 4 - 1
        '**
        '** checking currently to EXCLUDE the "no default colors" (which are only) 13 in stored
        '** Should be in between 15 & 256 (for bitmaps)
        '**
        If (elen > 256 Or elen < 15) Then Exit Function

        ReDim Palette(elen - 1)
        Call StoArrLongString(Palette, 1, (elen - 1) * 4, etiket)
        GiveMeFilePalette = True
    End Function

    ''' <summary>
    ''' Splits the "\FONTS " section on Chr(13) into sFonts(1..n) and reads an optional "(charset)"
    ''' prefix on each name into lFontsSet. Index 0 of both arrays is unused.
    ''' </summary>
    Function GiveMeFileFonts(ByRef vav As String, ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Boolean
        Dim etiket As String
        Dim ielen As Short 'Variant
        Dim elen As Integer
        Dim indel As Integer
        Dim myStr As String
        Dim s As String
        Dim jj As Integer
        Dim jjk As Integer
        Dim sTempFonts() As String

        If Len(vav) = 0 Then Exit Function
        s = "\FONTS "
        indel = InStr(vav, s)
        If indel = 0 Then Exit Function
        '**
        '** Check the fonts Element. \FONTS XX XXX....XXX
        '** XX is 2 char coding the len of following FontStrings
        '**
        myStr = Mid$(vav, indel + Len(s), 2)
        ielen = cvi(myStr)
        If ielen <= 0 Then Exit Function
        '**
        etiket = Mid$(vav, indel + Len(s) + 2, ielen)
        '**
        '** 04/03/99  Now i take SubSet of Charsets, from current charset
        '** Old format: \Fonts 07Helvetica|Arial|Swiss
        '** New Format (SubSets) \Fonts 40(161)Helvetica|(13)Arial|Swiss
        '**

        Call TokenTextLines(etiket, Chr(13), sFonts)
        elen = UboundStrX(sFonts)
        ReDim lFontsSet(elen)

        For jj = 1 To elen
            ' A name without a usable prefix keeps charset -1: "(161)Helvetica" gives 161 and
            ' "Helvetica", "()Arial" gives -1 and "Arial", and "(12" without ")" stays as it is.
            lFontsSet(jj) = -1
            If Mid$(sFonts(jj), 1, 1) = "(" Then
                indel = InStr(sFonts(jj), ")")
                If indel Then
                    If indel > 2 Then lFontsSet(jj) = CInt(Val(Mid$(sFonts(jj), 2, indel - 2)))

                    If Len(sFonts(jj)) - indel > 0 Then
                        sFonts(jj) = VB.Right$(sFonts(jj), Len(sFonts(jj)) - indel)
                    Else : sFonts(jj) = vbNullString
                    End If
                End If
            End If
        Next jj

        GiveMeFileFonts = True
    End Function
    ''' <summary>
    ''' Splits the "\LAYERS " section on Chr(13) and returns the layer names starting at index 0.
    ''' </summary>
    Function GiveMeFileLayers(ByVal vav As String, ByRef sLayers() As String) As Boolean
        Dim etiket As String
        Dim ielen As Short 'Variant
        Dim elen As Integer
        Dim indel As Integer
        Dim myStr As String
        Dim s As String
        Dim jj As Single
        Dim jjk As Integer

        If Len(vav) = 0 Then Exit Function
        s = "\LAYERS "
        indel = InStr(vav, s)
        If indel = 0 Then Exit Function
        '**
        '** Check the layers Element. \LAYERS XX XXX....XXX
        '** XX is 2 char coding the len of following LayerStrings
        '**
        myStr = Mid$(vav, indel + Len(s), 2)
        ielen = cvi(myStr)
        If ielen <= 0 Then Exit Function
        '**
        etiket = Mid$(vav, indel + Len(s) + 2, ielen)

        Call TokenTextLines(etiket, Chr(13), sLayers)
        elen = UboundStrX(sLayers)
        ' Zero entries return False.
        If elen = 0 Then Exit Function
        '** Shift the layers down, so that they begin from index 0.
        For jjk = 0 To elen - 1
            sLayers(jjk) = sLayers(jjk + 1)
        Next jjk
        ReDim Preserve sLayers(elen - 1)
        GiveMeFileLayers = True
    End Function


End Module

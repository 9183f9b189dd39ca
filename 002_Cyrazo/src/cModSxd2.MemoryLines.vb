' Keeps a growable buffer of line segments that ShowMemLines fills, replays through ShowTranfLine
' and releases, depending on its Senrg code; EraseMemLines is a shortcut for the release step.
' SetLineStylesData installs line-type tables and writes their text form to ltype.opt in the
' options directory, and GetLtype rebuilds the same tables from that file. DrawFWidth turns a pen
' width into pixels. NearSxdCircle uses that width to thicken circle outlines after culling them
' and mapping them to the screen. NearSxdLineZoomBitmap raises the zoom-bitmap flag, which
' switches NearSxdCircle's coordinate mapping, around a NearSxdLine call.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class cModSxd2

''' <summary>
''' Senrg selects the step: 0 starts a buffer, 1 appends one segment, 2 draws the buffered segments
''' through mat2, and -1 frees the storage. The Static locals nLast, nMaxLines and iMode carry the
''' fill count, capacity and mode between calls, so the order 0, then repeated 1, then 2, then -1
''' matches how that state is set and cleared.
''' </summary>
Sub ShowMemLines(ByRef Senrg As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef atr As Short, ByRef mat2(,) As Single, ByRef horind As Single, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef synt As Single, ByVal sProperties() As String)
    Dim i As Integer, SaveCurTyp As Short
    Dim ibeg As Short, iType As Short, ToFastLines As Boolean, nFor As Integer, ix As Short, nFastFor As Short, iColor2 As Short
    Static nCurTyp As Short, iStore As Short, astore As Short, iMode As Short, First As Short, nLast As Integer, nMaxLines As Integer
    ToFastLines = True
    SaveCurTyp = nCurTyp : nCurTyp = 0 : iStore = 0 : astore = 0
    If oDim(avIndex).FastLinesOn And Not ToFastLines Then nMaxLines = 1500
    If Senrg = 0 Then
        nLast = 0
        ReDim Tmp(3, 3)
        If oDim(avIndex).FastLinesOn And Not ToFastLines Then
            KillFastLines(iStore, astore)
            iMode = 2
            OpenFastLines(0, iStore, astore)
            First = 1
        Else
            ' The buffer starts with room for 5000 segments, in columns from 1, with rows 1 to 4
            ' for the two endpoints. iMode 1 tells the release step to erase xy.
            nMaxLines = 5000 : ReDim xy(4, nMaxLines) : iMode = 1
        End If
    ElseIf Senrg = 1 Then
        nLast = nLast + 1
        ' When the count passes capacity, the buffer grows by 1000 at once and ReDim Preserve
        ' keeps the earlier columns, so the 5001st segment raises nMaxLines to 6001.
        If nLast > nMaxLines Then nMaxLines = nLast + 1000 : ReDim Preserve xy(4, nMaxLines)
        If oDim(avIndex).FastLinesOn And Not ToFastLines Then
            ibeg = 1 : iType = 0
            PushFastLines(x1, y1, x2, y2, atr, ibeg, iType)
        Else
            ' The endpoints go into column nLast, which the draw step reads back in order.
            Equal4Single(xy(1, nLast), xy(2, nLast), xy(3, nLast), xy(4, nLast), x1, y1, x2, y2)
        End If
    ElseIf Senrg = 2 Then
        If oDim(avIndex).FastLinesOn And Not ToFastLines Then
            If First = 1 Then CloseFastLines() : First = 0
            nFastFor = -1 : ibeg = 1 : ix = atr
            ShowFastLines(iType, iStore, astore, Minx, Maxx, Miny, Maxy, atr, nFastFor, ix, iColor2, ibeg, mat2, horind, minscrx, minscry, synt, sProperties)
            If iType = 3 Then Exit Sub
        Else
            If nLast > nMaxLines Then nLast = nMaxLines
            ' Above 3000 segments only every nFor-th one is drawn. The division result is rounded
            ' into the Integer, so 7500 segments give 2.5, rounded to 2, and 3750 lines are drawn,
            ' while 9000 give a step of 3.
            If nLast > 3000 Then nFor = nLast / 3000 Else nFor = 1
            For i = 1 To nLast Step nFor
                ShowTranfLine(xy(1, i), xy(2, i), xy(3, i), xy(4, i), mat2, atr)
            Next i
        End If
    ElseIf Senrg = -1 Then
        ' Only the buffer kind recorded in iMode is released. Tmp is erased in either case, and
        ' the counters reset so that a later 0 call starts clean.
        If iMode = 1 Then
            Erase xy
        ElseIf iMode = 2 Then
            If First = 1 Then CloseFastLines()
            KillFastLines(iStore, astore)
        End If
        Erase Tmp
        nLast = 0 : First = 0 : iMode = 0
    End If
    nCurTyp = SaveCurTyp
End Sub
''' <summary>
''' Runs the release step of ShowMemLines with dummy arguments. mat2 gets a 3 by 3 shape only so
''' that a real array is passed, and that step ignores the other values.
''' </summary>
Sub EraseMemLines()
    Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
    Dim atr As Short, mat2(,) As Single, Senrg As Short, horind As Single, minscrx As Integer, minscry As Integer, synt As Single
    Dim sProperties() As String
    Senrg = -1
    ReDim mat2(3, 3)
    ShowMemLines(Senrg, x1, y1, x2, y2, atr, mat2, horind, minscrx, minscry, synt, sProperties)
    Erase mat2
End Sub


''' <summary>
''' Copies the caller's tables into the module-level style arrays and saves the text form to
''' ltype.opt. The file holds the style count, the row count, then two lines per style from
''' sStyleData, which GetLtype reads back as the style name and its comma-separated dash values.
''' </summary>
Sub SetLineStylesData(ByRef maxStyle1 As Short, ByRef maxrw1 As Short, ByRef sStyleData(,) As String, ByRef lType1() As Short, ByRef LtypNum1(,) As Single, ByRef LLn1() As Single, ByRef StyleNames() As String)
Dim i As Short, iFile As Short, FileName As String
    maxStyle = maxStyle1
    ReDim lType(maxStyle1), LtypNum(maxStyle1, maxrw1), LLn(maxStyle1), LtypeName(maxStyle1)
    lType = VB6.CopyArray(lType1)
    LtypNum = VB6.CopyArray(LtypNum1)
    LLn = VB6.CopyArray(LLn1)
    LtypeName = VB6.CopyArray(StyleNames)
    FileName = oDim(avIndex).sDirOpt & "ltype.opt"
    OpenForOutAsciiFile(FileName, iFile)
    PrintLine(iFile, maxStyle1)
    PrintLine(iFile, maxrw1)
    For i = 1 To maxStyle1
        PrintLine(iFile, sStyleData(1, i))
        PrintLine(iFile, sStyleData(2, i))
    Next i
    FileClose(iFile)
End Sub

''' <summary>
''' Reads ltype.opt in the layout SetLineStylesData writes, and does nothing when the file is
''' absent. The ReDim at the start zeroes lType and LLn, which the parse loop then accumulates into.
''' </summary>
Sub GetLtype()
    Dim FileName As String, i As Short, iFile As Short, maxrw1 As Short
    Dim strng1 As String, j1 As Single, j2 As Single
    FileName = oDim(avIndex).sDirOpt & "ltype.opt"
    If IsFile(FileName) Then
        FileName = oDim(avIndex).sDirOpt & "ltype.opt"
        OpenForInAsciiFile(FileName, iFile)
        Input(iFile, maxStyle)
        Input(iFile, maxrw1)
        ReDim lType(maxStyle), LtypNum(maxStyle, maxrw1), LLn(maxStyle), LtypeName(maxStyle)
        For i = 1 To maxStyle
            strng1 = LineInput(iFile)
            LtypeName(i) = VB.UCase(Trim(strng1))
            strng1 = LineInput(iFile)
            dejikena(strng1)
            ' The trailing comma makes the last value end with a separator like the others. Each
            ' pass takes the text between j2 and the next comma, so 0.5,-0.25,0 yields three
            ' entries, with lType 3 and LLn 0.75, the sum of absolute lengths. A line must hold no
            ' more than maxrw1 values to fit LtypNum.
            strng1 = strng1 + ","
            j1 = 1 : j2 = 1
            Do While j1 <> 0
                j1 = modUpgradeFunctions.InStr(j2, strng1, ",")
                If j1 <> 0 Then
                    lType(i) = lType(i) + 1
                    LtypNum(i, lType(i)) = Val(VB.Mid(strng1, j2, j1 - j2))
                    LLn(i) = LLn(i) + Math.Abs(LtypNum(i, lType(i)))
                    j2 = j1 + 1
                End If
            Loop
        Next i
        FileClose(iFile)
        strng1 = Nothing
    End If
End Sub
Sub SetLtypeScale(ByRef LtpScl As Single, ByRef PWd As Single)
    LtypeScl = LtpScl
    PointWd = PWd
End Sub

''' <summary>
''' With NoWidthOn at 1, every width is 1. Otherwise a nonzero PixelResolution multiplies myW, so
''' resolution 2 and width 3 give 6, and any result at or below zero, such as width 0, is lifted to
''' 1.
''' </summary>
Public Function DrawFWidth(ByRef myW As Short) As Short
    ' Sets point width... if not return min 1 pixel
    Dim i As Short
    If NoWidthOn = 1 Then
        DrawFWidth = 1 : Exit Function
    End If
    If oCyrazo(avIndex).PixelResolution Then
        i = oCyrazo(avIndex).PixelResolution * myW
    Else
        i = myW
    End If
    If i <= 0 Then i = 1
    DrawFWidth = i
End Function

Public Sub NearSxdCircle(ByRef sx1 As Single, ByRef sy1 As Single, ByRef r As Single, ByRef atr As Short, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer, ByRef Xhorind As Single, ByRef synt As Single, ByRef scrwy As Integer, ByRef pointW As Single, ByRef where As Short, ByRef inwinsel As Short, ByRef SelClr As Short, ByRef SelPoi As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef BakRnd As Short, ByRef iStack As Integer)
    ' sx1 & y are center coordinates , r radix of circle and everything while in terms
    ' coordinates of dwg
    Dim zx1 As Integer, zy1 As Integer, myatr As Short, zr As Integer, bb As Boolean, j As Short, PLW As Short, zr2 As Integer
    Dim o As OsnapObject
    ' first leave out the totaly out of screen stuff to save time
    If Not oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
        ' The first test drops a circle whose bounding square misses the view. The second drops it
        ' when PointInCircle accepts all four view corners, where the view lies within the circle.
        ' With the zoom bitmap active, neither test runs.
        If Maxx < sx1 - r Or Maxy < sy1 - r Or Minx > sx1 + r Or Miny > sy1 + r Then Exit Sub
        If PointInCircle(Minx, Miny, sx1, sy1, r, avIndex) And PointInCircle(Maxx, Maxy, sx1, sy1, r, avIndex) And PointInCircle(Minx, Maxy, sx1, sy1, r, avIndex) And PointInCircle(Maxx, Miny, sx1, sy1, r, avIndex) Then Exit Sub
    End If
    ' now , use intensive display
    PLW = DrawFWidth(DrawPax)
    If oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
        zx1 = oBmpScreen(avIndex).oZoomBitmap.GetX(sx1)
        zy1 = oBmpScreen(avIndex).oZoomBitmap.GetY(sy1)
    Else
        ' Drawing units map to pixels linearly: sx1 15, Minx 10, Xhorind 4 and minscrx 20 give zx1
        ' 40. Without OriginTopLeft the offset is subtracted from minscry, so sy1 12, Miny 10,
        ' synt 5 and minscry 400 give 390.
        zx1 = (sx1 - Minx) * Xhorind : zx1 = zx1 + minscrx
        If oProp(avIndex).OriginTopLeft Then
            zy1 = (sy1 - Miny) * synt + minscry
        Else
            zy1 = (sy1 - Miny) * synt : zy1 = minscry - zy1
        End If
    End If
    zr = CtrlUnitsX(r, avIndex)
    myatr = atr : bb = False
    ' The selected item is drawn in SelClr, and bb True is passed to each circle call.
    If atr = SelPoi Then myatr = SelClr : bb = True
    ' Auto object snap receives the circle as an ellipse with equal radii and its bounding box,
    ' except while the crosshair is on.
    If oProp(avIndex).AutoOSnap AndAlso Not oDim(avIndex).CrossHairOn Then
        o.ObjectType = CyrazoItemType.Ellipse_i
        o.x1 = sx1 : o.y1 = sy1 : o.aR = r : o.bR = r
        o.Minx = sx1 - r : o.Miny = sy1 - r : o.Maxx = sx1 + r : o.Maxy = sy1 + r
        oProp(avIndex).oAutoOSnap.SetOSnapObject(o) ' Set Object
    End If
    ' A zr below 1 draws nothing.
    If zr >= 1 Then
        If PLW > 1 Then
            ' fixed width gives same eccen. when zoomed out. make it gradual zoom
            zr2 = zr
            Call oModSxd3(avIndex).CyrazoNoFilledCircle(zx1, zy1, zr2, myatr, bb)
            For j = 2 To PLW
                ' Extra outlines alternate outward and inward by a growing step, so zr 10 with PLW
                ' 5 draws radii 10, 11, 9, 12 and 8. The routine stops once a radius reaches zero
                ' or below.
                If (j - 1) Mod 2 = 1 Then zr2 = zr2 + j - 1 Else zr2 = zr2 - j + 1
                If zr2 <= 0 Then Exit Sub
                Call oModSxd3(avIndex).CyrazoNoFilledCircle(zx1, zy1, zr2, myatr, bb)
            Next j
            Exit Sub
        End If
        Call oModSxd3(avIndex).CyrazoNoFilledCircle(zx1, zy1, zr, myatr, bb)
    End If
End Sub


Sub NearSxdLineZoomBitmap(ByVal sx1 As Single, ByVal sy1 As Single, ByVal sx2 As Single, ByVal sy2 As Single, ByRef atr As Short, ByVal Minx As Single, ByVal Miny As Single, ByVal Maxx As Single, ByVal Maxy As Single, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef minscrx As Integer, ByRef minscry As Integer, ByVal Xhorind As Single, ByVal synt As Single, ByRef scrwy As Integer, ByVal pointW As Single, ByRef where As Short, ByRef inwinsel As Short, ByRef SelClr As Short, ByRef SelPoi As Short, ByVal DrawPax As Short, ByVal DrawStyle As Short, ByRef BakRnd As Short)
    ' Any of these conditions skips drawing: a paused bitmap, no bitmap, a nonzero where, a
    ' negative atr or the crosshair on.
    If oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw Then Exit Sub
    If Not oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Or where <> 0 Or atr < 0 Then Exit Sub
    If oDim(avIndex).CrossHairOn Then Exit Sub
    Dim LastKnownZoomLevel As Integer
    LastKnownZoomLevel = 1
    ' m_ZoomBitmap is True only while NearSxdLine runs. It is the flag NearSxdCircle checks to
    ' choose GetX and GetY mapping and to skip culling. A zoom level of 1 is always passed.
    oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = True
    Call NearSxdLine(sx1, sy1, sx2, sy2, atr, Minx, Miny, Maxx, Maxy, xminv, yminv, xmaxv, ymaxv, minscrx, minscry, Xhorind, synt, scrwy, pointW, where, inwinsel, SelClr, SelPoi, DrawPax, DrawStyle, BakRnd, LastKnownZoomLevel)
    oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False
End Sub


End Class

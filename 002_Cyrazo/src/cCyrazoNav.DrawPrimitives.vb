' Routes each drawing request for the active view (avIndex) to a recorder, the bitmap screen, the
' screen graph or the printer graph, and adds helpers that collect node points, pick polyline
' handles, measure text and report or clear the window. Every primitive follows the same order. It
' stops if FreezeDraw is set and passes a gate on AutoRedraw and DrawMode 13, and in most methods
' it then marks the view repainted. It next lets oBmpScreen take the item when DrawingBMPOn is set
' and the target is the window's own hDC, and finally draws on the screen graph when myHdc equals
' m_hDC, or on the printer graph otherwise. All shared state lives in the prgGlobals arrays
' indexed by avIndex, so every call acts on the current view only.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class cCyrazoNav


    '*** Miscelaneous Methods ***

    Public Function mFillPolygon(ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef nCount As Integer, ByRef mFillType As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean, ByRef fToDel As Boolean, ByRef sKey As String, ByRef sProperties() As String) As Boolean
        ' Sends one polygon or point set through recorders and backends. It returns False only
        ' when nothing is tried: SkipDraw or FreezeDraw is set, or the gate below fails. Once past
        ' the gate it returns True, whether a recorder captures the shape, a backend draws it, or
        ' point validation rejects it.
        With prgGlobals.oDim(avIndex)
            If Not .SkipDraw AndAlso Not .FreezeDraw Then
                ' The shape goes ahead when a selected shape is being deleted, or when any one of
                ' these holds: AutoRedraw is on, the zoom bitmap is on, DrawMode is not 13, or the
                ' document recorder is running. Only a non-delete call with AutoRedraw off, no
                ' zoom bitmap, DrawMode 13 and no document recording is skipped. These And
                ' operators do not short-circuit, so every term is evaluated.
                If (.ShapeWasSelected And fToDel) OrElse Not (prgGlobals.oProp(avIndex).AutoRedraw = False _
                  And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False _
                  And Me.DrawMode = 13 And .DocumentRecorderOn = False) Then
                    'make sure all the previous objects have been drawn
                    mFillPolygon = True
                    ' shPen carries the border width as a Short for ShowShapeBorder, lBrdStyle
                    ' only parks the previous ControlRecorderOn flag, nf becomes the usable vertex
                    ' count after validation, and fDrawn holds the screen backend's answer.
                    Dim shPen As Short
                    Dim lBrdStyle As Boolean
                    Dim nf As Integer
                    Dim fDrawn As Boolean
                    ' In DrawMode 13 the repaint flag and handle are set before any recorder is
                    ' consulted, so they stay set even when a recorder below captures the shape
                    ' and ends the call.
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        ' The doubled parentheses pass RepaintedHandle as a value expression, so a
                        ' ByRef parameter of AddRepaintHandle cannot write back into the property.
                        .AddRepaintHandle((.RepaintedHandle))
                    End If
                    ' Runs once here, ahead of every recorder and backend call below.
                    Call GetRealPenBrush()

                    ' Only one recorder is consulted, in this order: document, vector text, then
                    ' shape z-order. The document and vector-text recorders end the call only when
                    ' their Push returns True; otherwise the shape still falls through to drawing.
                    If prgGlobals.oDim(avIndex).DocumentRecorderOn Then
                        If prgGlobals.oDim(avIndex).PushDocumentShape(lpPointX, lpPointY, nCount,
                            mFillType, ShapeType, shBrdClr, lBrdWidth, shBrdStyle, fIsSel) Then
                            Exit Function
                        End If
                        ' For vector text during current operations
                    ElseIf prgGlobals.oDim(avIndex).VectorTextRecorderOn Then
                        If prgGlobals.oDim(avIndex).PushVectorTextShape(lpPointX, lpPointY, nCount,
                            mFillType, ShapeType, shBrdClr, lBrdWidth, shBrdStyle, fIsSel) Then
                            Exit Function
                        End If
                    ElseIf prgGlobals.oProp(avIndex).ShapeZorderOn AndAlso prgGlobals.oDim(avIndex).ShapeRecorderOn Then
                        ' This recorder needs both ShapeZorderOn and ShapeRecorderOn, ignores what
                        ' PushShape returns and always ends the call. It is the only recorder
                        ' given m_DrawHandle and sProperties.
                        Call prgGlobals.oDim(avIndex).PushShape(lpPointX, lpPointY, nCount, mFillType, ShapeType,
                               shBrdClr, lBrdWidth, shBrdStyle, fIsSel, prgGlobals.oDim(avIndex).m_DrawHandle, sProperties)
                        Exit Function
                    End If
                    'outside the zoom window
                    'use the rect and try drawing the lines if the polygon has no fill
                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                      AndAlso Me.myHdc() = m_hDC Then
                        ' The bitmap backend is tried only for the window's own hDC, never for a
                        ' printer target, and is the only backend that receives sKey; screen and
                        ' printer calls get Nothing in that slot. If it handles the polygon the
                        ' call ends still returning True.
                        If prgGlobals.oBmpScreen(avIndex).mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType,
                            shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, sKey) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    ' nf is the upper bound of lpPointX. Points are read from index 1 to nf, and
                    ' lpPointY is indexed with the same bounds without being measured.
                    nf = LibGen.UboundSngX(lpPointX)
                    ' Lines and polygons need nCount equal to that upper bound and at least two
                    ' points.
                    If ShapeType <> CyrazoShapeType.Point_s Then
                        If Not (nCount = nf) Or nf <= 1 Then
                            Exit Function
                        End If
                        ' A closing point that repeats the first is dropped from nf. For example,
                        ' a triangle passed as 4 points with point 4 equal to point 1 leaves nf =
                        ' 3, while two identical points leave nf = 1 and the call ends. nCount is
                        ' not reduced, so the backends get the original count and only
                        ' ShowShapeBorder gets nf.
                        If prgGlobals.oMath(avIndex).IsSamePoint(lpPointX(1), lpPointY(1), lpPointX(nf), lpPointY(nf)) Then
                            nf = nf - 1
                        End If
                        If nf <= 1 Then
                            Exit Function
                        End If
                    Else 'If ShapeType <> CyrazoShapeType.Point_s Then
                        If nf <= 0 Then
                            Exit Function
                        End If
                    End If
                    ' The Integer width is narrowed to Short implicitly, which Option Strict Off
                    ' allows.
                    shPen = lBrdWidth
                    ' A target hDC equal to the window's m_hDC means screen drawing; any other hDC
                    ' goes to the printer backend.
                    If Me.myHdc() = m_hDC Then
                        'to avoid the repetive recalculation of normal and other items
                        lBrdStyle = prgGlobals.oDim(avIndex).ControlRecorderOn
                        prgGlobals.oDim(avIndex).ControlRecorderOn = False
                        fDrawn = prgGlobals.oScreenGraph(avIndex).mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType,
                                shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, Nothing)
                        prgGlobals.oDim(avIndex).ControlRecorderOn = lBrdStyle
                        ' When the screen backend reports it did not draw, ShowShapeBorder draws
                        ' the outline using the trimmed count nf and the Short pen width.
                        If Not fDrawn Then
                            Call prgSxd4.ShowShapeBorder(mFillType, ShapeType,
                                    lpPointX, lpPointY, nf, shBrdClr, shPen, shBrdStyle, sProperties, avIndex)
                        End If
                    Else
                        ' bForPrint is raised only around the printer work and lowered at the end.
                        ' The fallback ShowShapeBorder call also runs while it is still set.
                        prgGlobals.oPrinterGraph(avIndex).bForPrint = True
                        If Not prgGlobals.oPrinterGraph(avIndex).mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType,
                               shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, Nothing) Then
                            Call prgSxd4.ShowShapeBorder(mFillType, ShapeType,
                                    lpPointX, lpPointY, nf, shBrdClr, shPen, shBrdStyle, sProperties, avIndex)
                        End If
                        prgGlobals.oPrinterGraph(avIndex).bForPrint = False
                    End If
                End If
            End If
        End With
    End Function

    Public Function mVectorText(ByRef sText As String, ByRef sFontName As String, ByRef sngTxtHeight As Single, ByRef xt2(,) As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef param As Short) As Boolean
        ' Routes vector text like the shape methods but has no recorder step and checks neither
        ' SkipDraw nor the zoom bitmap; with AutoRedraw off in DrawMode 13 it returns False
        ' without drawing. Its result is True when the bitmap backend takes the text or the
        ' DrawMode 13 exit is hit; otherwise it is the screen or printer backend's own result.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mVectorText = True
                    ' The repaint mark is set before any backend is tried, so it stays even when
                    ' the bitmap path ends the call.
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle(.RepaintedHandle)
                    End If
                    ' The bitmap backend gets the first try, but only for the window's own hDC;
                    ' taking the text there leaves the result True.
                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mVectorText(sText, sFontName, sngTxtHeight, xt2, fBold, fItalic, fUnderline,
                                fStrikeOut, lCharSet, atr, fIsSel, wFormat, param) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    ' The result is overwritten with the backend's answer, so a False from the
                    ' screen or printer graph reaches the caller.
                    If Me.myHdc() = m_hDC Then
                        mVectorText = prgGlobals.oScreenGraph(avIndex).mVectorText(sText, sFontName, sngTxtHeight,
                                        xt2, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, atr, fIsSel, wFormat, param)
                    Else
                        mVectorText = prgGlobals.oPrinterGraph(avIndex).mVectorText(sText, sFontName, sngTxtHeight,
                                    xt2, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, atr, fIsSel, wFormat, param)
                    End If
                End If
            End If
        End With
    End Function

    Public Function mText(ByRef sText As String, ByRef sFontName As String, ByRef xPos As Integer, ByRef yPos As Integer, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef ClrIndex As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer) As Boolean
        ' Handles positioned text with the same gate and routing as mVectorText: FreezeDraw and
        ' the AutoRedraw/DrawMode 13 test apply, SkipDraw and the zoom bitmap are not checked, and
        ' the drawing backend's result becomes the return value. bx1 through by2 are handed by
        ' reference to whichever backend runs.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mText = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If
                    ' If the bitmap backend declines in DrawMode 13 without WriteTohDC, the call
                    ' ends here still returning True, so True does not prove the text was drawn.
                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint the item
                        If prgGlobals.oBmpScreen(avIndex).mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight,
                            fItalic, fUnderline, fStrikeOut, lCharSet, atr, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    ' Screen or printer is chosen by comparing the current target hDC with m_hDC,
                    ' and that backend's result is returned.
                    If Me.myHdc() = m_hDC Then
                        mText = prgGlobals.oScreenGraph(avIndex).mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight,
                          fItalic, fUnderline, fStrikeOut, lCharSet, atr, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
                    Else
                        mText = prgGlobals.oPrinterGraph(avIndex).mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight,
                          fItalic, fUnderline, fStrikeOut, lCharSet, atr, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mArc(ByVal xc As Integer, ByVal yc As Integer, ByVal xStart As Integer, ByVal yStart As Integer, ByVal r As Integer, ByVal eStartAngle As Single, ByVal eEndAngle As Single, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' The gate includes the zoom-bitmap term, so with AutoRedraw off in DrawMode 13 the arc is
        ' still drawn while the zoom bitmap is active. Backend results are ignored: once past the
        ' gate it returns True.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False And Me.DrawMode = 13) Then
                    mArc = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle(.RepaintedHandle)
                    End If

                    ' The bitmap backend is offered the arc first for the window's own hDC; in
                    ' DrawMode 13 without WriteTohDC nothing further is drawn.
                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' Gate and routing match mArc, including the zoom-bitmap term. The return is True whenever
        ' the gate passes, whatever the backends report.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False And Me.DrawMode = 13) Then
                    mLine = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mLine(x1, y1, x2, y2, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mLine(x1, y1, x2, y2, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mLine(x1, y1, x2, y2, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mLineTo(ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' Unlike the other primitives, it neither sets fDrawingRepainted nor registers a repaint
        ' handle, and its gate has no zoom-bitmap term. Only the end point is passed on; the
        ' result is True whenever the gate passes.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mLineTo = True

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mLineTo(x2, y2, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mLineTo(x2, y2, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mLineTo(x2, y2, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' The gate has no zoom-bitmap term, so with AutoRedraw off in DrawMode 13 the circle is
        ' skipped even when the zoom bitmap is on. Backend results are ignored and True is
        ' returned once the gate passes.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mCircle = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mCircle(x11, y11, aR, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mCircle(x11, y11, aR, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mCircle(x11, y11, aR, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mNoFilledCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' Unlike mCircle, the gate includes the zoom-bitmap term, so the outline is still drawn
        ' with AutoRedraw off in DrawMode 13 while the zoom bitmap is active. Returns True
        ' whenever the gate passes.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False And Me.DrawMode = 13) Then
                    mNoFilledCircle = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mNoFilledCircle(x11, y11, aR, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mNoFilledCircle(x11, y11, aR, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mNoFilledCircle(x11, y11, aR, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mCircleSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean
        ' The gate has no zoom-bitmap term. fillatr travels with atr to whichever backend draws,
        ' and the result is True whenever the gate passes.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mCircleSolid = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mCircleSolid(x11, y11, aR, atr, fIsSel, fillatr) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mCircleSolid(x11, y11, aR, atr, fIsSel, fillatr)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mCircleSolid(x11, y11, aR, atr, fIsSel, fillatr)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mPlayWidthLine(ByRef xV() As Integer, ByRef yV() As Integer, ByRef atr As Short, ByRef iPaxos As Short, ByRef fIsSel As Boolean) As Boolean
        ' The gate includes the zoom-bitmap term. xV, yV and iPaxos are forwarded by reference
        ' unchanged, and the backend result is ignored.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False And Me.DrawMode = 13) Then
                    mPlayWidthLine = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mEllipse(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' The gate has no zoom-bitmap term. The two radii aR and bR are forwarded as given, and
        ' True is returned once the gate passes.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mEllipse = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mEllipse(x11, y11, aR, bR, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mEllipse(x11, y11, aR, bR, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mEllipse(x11, y11, aR, bR, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mEllipseSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean
        ' Same gate as mEllipse, with fillatr forwarded alongside atr; backend results are
        ' ignored.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mEllipseSolid = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mEllipseSolid(x11, y11, aR, bR, atr, fIsSel, fillatr) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mEllipseSolid(x11, y11, aR, bR, atr, fIsSel, fillatr)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mEllipseSolid(x11, y11, aR, bR, atr, fIsSel, fillatr)
                    End If
                End If
            End If
        End With
    End Function
    Public Function mPSet(ByRef x11 As Integer, ByRef y11 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        ' The gate has no zoom-bitmap term, and a single coordinate pair is forwarded with atr and
        ' fIsSel.
        With prgGlobals.oDim(avIndex)
            If Not .FreezeDraw Then
                'make sure the previous object have been drawn
                If Not (prgGlobals.oProp(avIndex).AutoRedraw = False And Me.DrawMode = 13) Then
                    mPSet = True
                    If Me.DrawMode = 13 Then
                        .fDrawingRepainted = True
                        .AddRepaintHandle((.RepaintedHandle))
                    End If

                    If prgGlobals.oDim(avIndex).DrawingBMPOn _
                        AndAlso Me.myHdc() = m_hDC Then
                        'for a text outside the zoom area, just return and let the screen paint it.
                        If prgGlobals.oBmpScreen(avIndex).mPSet(x11, y11, atr, fIsSel) Then
                            Exit Function
                        End If
                        'only paint directly in the screen for Dim.EN_CopyPen_ON otherwise use DIB
                        If Me.DrawMode = 13 And Not prgGlobals.oDim(avIndex).WriteTohDC Then
                            Exit Function
                        End If
                    End If
                    If Me.myHdc() = m_hDC Then
                        prgGlobals.oScreenGraph(avIndex).mPSet(x11, y11, atr, fIsSel)
                    Else
                        prgGlobals.oPrinterGraph(avIndex).mPSet(x11, y11, atr, fIsSel)
                    End If
                End If
            End If
        End With
    End Function

    ' 06/16/2011
    Public Function GetAllNodes(ByRef xNode() As Single, ByRef yNode() As Single) As Boolean
        ' Gathers the vertex coordinates of every handle from GetAllHandles into xNode and yNode.
        ' Each item's property array is read as triples from index 1, with x and y in the first
        ' two slots; a text item contributes only its first two triples. PX1 and PY1 start with
        ' one slot per handle, grow through Add_Point, and are trimmed to the n points found
        ' before GetDimPoints receives them.
        Dim iItems() As Integer
        Dim total As Integer
        Dim i As Integer
        Dim objectType() As CyrazoItemType
        Dim objectPropertyInfo() As Object
        Dim propList() As Object
        Dim px() As Single
        Dim n As Integer
        Dim ndx As Integer
        Dim PX1() As Single
        Dim PY1() As Single
        Dim ii As Integer
        Dim j As Integer
        With prgGlobals.oModSxd(avIndex)
            Dim lSkCmd As Short
            Dim iContinue As Boolean
            lSkCmd = 0
            iContinue = False
            ' total is the count of handles placed in iItems; the loop below reads entries 1
            ' through total of every parallel array.
            total = .GetAllHandles(iItems, lSkCmd, iContinue)
            If total > 0 Then
                ReDim PX1(total)
                ReDim PY1(total)
                ReDim objectType(total)
                ReDim objectPropertyInfo(total)
                ReDim propList(total)
                n = 0
                ' If GetProperties fails, no points are collected and n stays 0.
                If GetProperties(iItems, objectType, objectPropertyInfo, propList) Then
                    For i = 1 To total
                        If PrgRest.HasProperties(propList(i)) Then
                            px = propList(i)
                            ' The division gives a fraction that is rounded, not truncated, when
                            ' stored in the Integer ii: an upper bound of 9 gives 3 points, 8
                            ' gives 2.67 rounded to 3, and 7 gives 2.33 rounded to 2.
                            ii = Cyrazo.LibGen.UboundSngX(px) / 3
                            If objectType(i) = Cyrazo.CyrazoItemType.Text_i Then ii = 2
                            For j = 1 To ii
                                ' For j = 2, ndx = 3, so x and y come from px(4) and px(5); the
                                ' third value of each triple is never read.
                                ndx = (j - 1) * 3
                                ' Add_Point advances n before the writes, so the first point lands
                                ' in PX1(1) and index 0 is never filled.
                                Add_Point(n, total, PX1, PY1)
                                PX1(n) = px(ndx + 1)
                                PY1(n) = px(ndx + 2)
                            Next j
                        End If
                    Next i
                End If
            End If
            ' Trimming to n drops unused slots; with n = 0 each array keeps a single element at
            ' index 0.
            ReDim Preserve PX1(n)
            ReDim Preserve PY1(n)
            ' The two results are added and the sum is used as a Boolean, so the result is True
            ' unless they add to zero.
            If PrgRest.GetDimPoints(PX1, xNode) + PrgRest.GetDimPoints(PY1, yNode) Then
                GetAllNodes = True
            End If
        End With
    End Function
    ''' <summary>
    ''' Increments lCount and grows X and Y, keeping their values, only when the count passes lMax.
    ''' lMax is never raised, so past it each call grows the arrays by exactly one element; for
    ''' example, with lMax = 3, counts 4, 5 and 6 each cause a ReDim Preserve.
    ''' </summary>
    Private Sub Add_Point(ByRef lCount As Integer, ByRef lMax As Integer, ByRef X() As Single, ByRef Y() As Single)
        lCount = lCount + 1
        If lCount > lMax Then
            ReDim Preserve X(lCount)
            ReDim Preserve Y(lCount)
        End If
    End Sub

    ' 09/17/2011
    ''' <summary>  Get the ploygons handles; every polyline in the selection can be a polygon
    ''' </summary>
    ''' <param name="InHandles">Input handles, they are not necessary polygons</param>
    ''' <param name="polyHandles">Output handles which contain actual polygons</param>
    ''' <returns> Returns true if there are polylines and will return the polyline handles
    ''' </returns>
    Public Function GetClosedPolygons(ByRef InHandles() As Integer, ByRef polyHandles() As Integer) As Boolean
        ' The output is 1-based. polyHandles is sized to the input count, filled from index 1 with
        ' each accepted handle, then trimmed to iCnt.
        Dim i As Integer
        Dim objectType() As CyrazoItemType
        Dim objectPropertyInfo() As Object
        Dim propList() As Object
        Dim iCnt As Integer
        Dim X() As Single
        Dim Y() As Single
        Dim ZH() As Single
        Dim total As Integer = LibGen.UboundLngX(InHandles)
        ' With no input handles the result is False and polyHandles is left as the caller passed
        ' it.
        If total = 0 Then Exit Function
        Dim lHandles(total) As Integer
        ReDim polyHandles(total)
        ' lHandles is replaced by a copy of InHandles, so GetProperties works on the copy rather
        ' than on the caller's array.
        lHandles = VB6.CopyArray(InHandles)
        If GetProperties(lHandles, objectType, objectPropertyInfo, propList) Then
            For i = 1 To total
                ' Only polylines with properties are counted, and only when
                ' GetCyrazoPolyLineVertices accepts their vertices. X, Y and ZH are overwritten
                ' on each call and are not read afterwards.
                If (objectType(i) = CyrazoItemType.Polyline_i) AndAlso PrgRest.HasProperties(propList(i)) Then
                    Dim px() As Single = CType(propList(i), Single())
                    If prgSxd4.GetCyrazoPolyLineVertices(px, X, Y, ZH) Then
                        iCnt += 1
                        polyHandles(iCnt) = lHandles(i)
                    End If
                End If
            Next i
        End If
        ' With no accepted polylines, polyHandles ends with only index 0 and the result stays
        ' False; iCnt is used directly as a Boolean in the next test.
        ReDim Preserve polyHandles(iCnt)
        If iCnt Then GetClosedPolygons = True
    End Function

    '03/19/12 Bug found
    Public Function TextExtentPoint(ByRef sText As String, ByRef sFontName As String, ByRef TxtHeight As Integer,
            ByRef TxtWidth As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer,
            ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean,
            ByRef lCharSet As Integer, ByRef dX As Integer, ByRef dY As Integer) As Boolean
        ' Empty text returns True without calling the screen graph, so dX and dY keep whatever the
        ' caller passed in.
        If Len(sText) = 0 Then
            TextExtentPoint = True
            Exit Function
        End If
        ' The extents always come from the screen graph's mTextDxDy, even when the view is drawing
        ' to a printer.
        TextExtentPoint = prgGlobals.oScreenGraph(avIndex).mTextDxDy(sText, sFontName, TxtHeight, TxtEscapement, TxtWeight,
                                        fItalic, fUnderline, fStrikeOut, lCharSet, dX, dY)

    End Function

    Public Sub GetMyWindowRect(ByRef mLeft As Integer, ByRef mTop As Integer, Optional ByRef mRight As Integer = Nothing, Optional ByRef mBottom As Integer = Nothing)
        ' The right and bottom edges are derived from the left and top edges plus the scale size;
        ' for example, m_Left 10 with m_ScaleWidth 200 gives mRight 210. The last two parameters
        ' are Optional ByRef, so a caller can ask for the origin only.
        mLeft = m_Left
        mTop = m_Top
        mRight = mLeft + m_ScaleWidth
        mBottom = mTop + m_ScaleHeight
    End Sub

    ''' <summary>
    ''' 1/4/12 not used, there might be costom .Bmp 
    ''' but not yet tested
    ''' </summary>
    Public Sub ClearScreen()
        ' A set TilePictureFile takes precedence over BackgroundPictureFile. fi names the picture
        ' that Cls receives and stays unset when neither property is set.
        Dim fi As String
        If prgGlobals.oProp(avIndex).TilePictureFile <> Nothing Then
            fi = prgGlobals.oProp(avIndex).TilePictureFile
        ElseIf prgGlobals.oProp(avIndex).BackgroundPictureFile <> Nothing Then
            fi = prgGlobals.oProp(avIndex).BackgroundPictureFile
        End If
        With prgGlobals.oScreenGraph(avIndex)
            ' The screen graph is pointed at this window's hDC, scale size, back color and
            ' DrawMode before Cls, so the clear uses this window's current settings.
            .hdc = m_hDC
            .ScaleHeight = Me.ScaleHeight
            .ScaleWidth = Me.ScaleWidth
            .BackColor = Me.BackColor
            .DrawMode = Me.DrawMode
            .Cls(fi)
            ' fi was copied from whichever property was set, so this branch changes a property
            ' only when fi is empty after Cls. In that case it empties TilePictureFile if that has
            ' text, otherwise BackgroundPictureFile.
            If Len(fi) = 0 Then
                If Len(prgGlobals.oProp(avIndex).TilePictureFile) Then
                    prgGlobals.oProp(avIndex).TilePictureFile = fi
                ElseIf Len(prgGlobals.oProp(avIndex).BackgroundPictureFile) Then
                    prgGlobals.oProp(avIndex).BackgroundPictureFile = fi
                End If
            End If
        End With
    End Sub

    Public Sub BoundsDrawing_Calc()
        ' Command is set to CalcBounds_c before GetDrawingBounds runs, so the bounds pass sees
        ' that command as current.
        Me.Command = CyrazoCommand.CalcBounds_c
        Me.GetDrawingBounds()
    End Sub
End Class

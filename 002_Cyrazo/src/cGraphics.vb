' Draws lines, arcs, ellipses, filled shapes, text, pictures and AVI frames onto the GDI device
' context in hDC. Most drawing methods open with BeginDraw, which selects a pen coloured through
' AtrColor, scaled by PrintFactor and dotted for selected items, and may switch the DC to XOR
' drawing. The matching EndDraw puts the stored DrawMode back. Every device position passes
' through PX/PY, so the margins shift all output, and per-control settings are read from the
' prgGlobals arrays at slot avIndex. One pen is cached in m_hPen across calls, while brushes and
' other pens live only for one call; Finalize releases the cached pen and closes the AVI aliases
' this object opened.
Option Strict Off
Option Explicit On

''' <summary>
''' Renderer over one device context: the screen, the printer, the bitmap screen and the zoom
''' bitmap each own one. Positions come in device pixels, except mFillPolygon and mVectorText,
''' which take drawing units and map them through cModSxd.SxdLngPoint. Colours are palette
''' indexes (atr); a negative atr draws with ForeColor.
''' </summary>
Friend Class cGraphics
    ''' <summary>
    ''' Zero means no index given yet; the avIndex getter then falls back to the global current
    ''' index.
    ''' </summary>
    Private m_Index As Integer
    Private m_hDC As Integer
    Private m_BackColor As Integer
    Private m_ForeColor As Integer
    ''' <summary>
    ''' Raster mode written to the DC as soon as hDC is set, and restored by EndDraw after XOR
    ''' drawing.
    ''' </summary>
    Private m_DrawMode As Integer = 13
    Private m_DrawStyle As Integer
    Private m_pWidth As Integer = 1
    Private m_ScaleWidth As Integer
    Private m_ScaleHeight As Integer
    Private m_Left As Integer
    Private m_Top As Integer
    Private m_LeftMargin As Integer
    Private m_TopMargin As Integer
    ''' <summary>
    ''' With the default of 1, screen pen widths pass through PenWidth unscaled.
    ''' </summary>
    Private m_PrintFactor As Single = 1
    ''' <summary>
    ''' The cached pen and the colour, width and style it was created with; SelectPen compares new
    ''' requests against these three values to decide whether a new pen is needed.
    ''' </summary>
    Private m_hPen As Integer
    Private m_PenColor As Integer
    Private m_PenWidth As Integer
    Private m_PenStyle As Integer

    ''' <summary>Set by the printer path while a polygon goes to paper.</summary>
    Public bForPrint As Boolean
    ''' <summary>While set, lines are drawn with the XOR raster operation.</summary>
    Public m_fRopOn As Boolean

    ''' <summary>
    ''' Background modes for SetBkMode, used around hatched fills.
    ''' </summary>
    Private Const BK_TRANSPARENT As Integer = 1
    Private Const BK_OPAQUE As Integer = 2
    ''' <summary>
    ''' TA_CENTER_ also serves as a mask: its bits cover both the right and centre alignment flags,
    ''' so clearing it leaves left alignment before a new flag is ORed in.
    ''' </summary>
    Private Const TA_RIGHT_ As Integer = 2
    Private Const TA_CENTER_ As Integer = 6
    ''' <summary>
    ''' DT_ flags tested in mText's wFormat to choose the horizontal alignment.
    ''' </summary>
    Private Const DT_CENTER_ As Integer = 1
    Private Const DT_RIGHT_ As Integer = 2

    ''' <summary>
    ''' Read lazily: the first read with no index set copies prgGlobals.o_index into m_Index. While
    ''' both are 0, every read repeats the lookup. Methods that use per-control globals test avIndex
    ''' &lt;&gt; 0 first.
    ''' </summary>
    Public Property avIndex() As Integer
        Get
            If m_Index = 0 Then m_Index = prgGlobals.o_index
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property

    Public Property hDC() As Integer
        Get
            hDC = m_hDC
        End Get
        Set(ByVal Value As Integer)
            m_hDC = Value
            ' Applying the stored mode here lets DrawMode be set before the DC is known and still
            ' take effect once it is.
            If Value <> 0 Then LibApi.SetROP2(Value, m_DrawMode)
        End Set
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            BackColor = System.Drawing.ColorTranslator.FromOle(m_BackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Stored as an OLE colour integer, the form the GDI calls take; the DC's background
            ' colour changes at once when a DC exists.
            m_BackColor = System.Drawing.ColorTranslator.ToOle(Value)
            If m_hDC <> 0 Then LibApi.SetBkColor(m_hDC, m_BackColor)
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = System.Drawing.ColorTranslator.FromOle(m_ForeColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Only stored; it reaches the DC through AtrColor when atr is negative or no index is
            ' set.
            m_ForeColor = System.Drawing.ColorTranslator.ToOle(Value)
        End Set
    End Property

    ''' <summary>The ROP2 mode; it is set on the DC at once, and cCyrazoNav reads it back from there.</summary>
    Public Property DrawMode() As Integer
        Get
            DrawMode = m_DrawMode
        End Get
        Set(ByVal Value As Integer)
            m_DrawMode = Value
            If m_hDC <> 0 Then LibApi.SetROP2(m_hDC, Value)
        End Set
    End Property

    Public Property DrawStyle() As Integer
        Get
            DrawStyle = m_DrawStyle
        End Get
        Set(ByVal Value As Integer)
            m_DrawStyle = Value
        End Set
    End Property

    Public Property pWidth() As Integer
        Get
            pWidth = m_pWidth
        End Get
        Set(ByVal Value As Integer)
            m_pWidth = Value
        End Set
    End Property

    Public Property ScaleWidth() As Integer
        Get
            ScaleWidth = m_ScaleWidth
        End Get
        Set(ByVal Value As Integer)
            m_ScaleWidth = Value
        End Set
    End Property

    Public Property ScaleHeight() As Integer
        Get
            ScaleHeight = m_ScaleHeight
        End Get
        Set(ByVal Value As Integer)
            m_ScaleHeight = Value
        End Set
    End Property

    Public Property Left() As Integer
        Get
            Left = m_Left
        End Get
        Set(ByVal Value As Integer)
            m_Left = Value
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Top = m_Top
        End Get
        Set(ByVal Value As Integer)
            m_Top = Value
        End Set
    End Property

    ''' <summary>Device offset added to every x while printing (the printable area's start).</summary>
    Public Property LeftMargin() As Integer
        Get
            LeftMargin = m_LeftMargin
        End Get
        Set(ByVal Value As Integer)
            m_LeftMargin = Value
        End Set
    End Property

    Public Property TopMargin() As Integer
        Get
            TopMargin = m_TopMargin
        End Get
        Set(ByVal Value As Integer)
            m_TopMargin = Value
        End Set
    End Property

    ''' <summary>Printer pixels per screen pixel; pen widths are multiplied by it.</summary>
    Public Property PrintFactor() As Single
        Get
            PrintFactor = m_PrintFactor
        End Get
        Set(ByVal Value As Single)
            ' A zero or negative factor is replaced by 1, so PenWidth can never scale a width down
            ' to nothing.
            If Value <= 0 Then Value = 1
            m_PrintFactor = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the style, width and colour, and with a DC present selects the matching pen
    ''' immediately instead of waiting for the next BeginDraw.
    ''' </summary>
    Public Sub SetCurrentPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
        m_DrawStyle = lDrawStyle
        m_pWidth = lDrawWidth
        m_ForeColor = System.Drawing.ColorTranslator.ToOle(lForeColor)
        If m_hDC <> 0 Then SelectPen(m_ForeColor, PenWidth(m_pWidth), m_DrawStyle)
    End Sub

    '*** pens, colours, coordinates ***

    Private Function IsPrinterGraph() As Boolean
        ' True only when the printer graph slot for this index holds this very object. A missing
        ' array or an index beyond its bound gives False.
        If prgGlobals.oPrinterGraph Is Nothing Then Exit Function
        If avIndex > UBound(prgGlobals.oPrinterGraph) Then Exit Function
        IsPrinterGraph = prgGlobals.oPrinterGraph(avIndex) Is Me
    End Function

    ''' <summary>Palette colour of atr as the DC shows it; all black on paper when PrintAllBlackOn.</summary>
    Private Function AtrColor(ByVal atr As Short) As Integer
        ' A negative atr, or a graph with no index, uses ForeColor. For example, atr = -1 returns
        ' m_ForeColor, and atr = 3 with an index returns palette entry 3 as mapped for the DC.
        If atr >= 0 And avIndex <> 0 Then
            AtrColor = prgGlobals.oProp(avIndex).GetPalColorHdc(atr)
        Else
            AtrColor = m_ForeColor
        End If
        If avIndex <> 0 Then
            ' When printing with PrintAllBlackOn set, the colour becomes 0 whatever the palette
            ' says.
            If prgGlobals.oDim(avIndex).IsPrinting AndAlso prgGlobals.oProp(avIndex).PrintAllBlackOn Then AtrColor = 0
        End If
    End Function

    Private Function PenWidth(ByVal lWidth As Integer) As Integer
        ' Example: width 3 at factor 4.2 gives CInt(12.6) = 13. Width 1 at factor 0.4 rounds to 0
        ' and is raised to the minimum of 1.
        PenWidth = CInt(lWidth * m_PrintFactor)
        If PenWidth < 1 Then PenWidth = 1
    End Function

    ''' <summary>
    ''' Selects a pen of the given colour, width and style, making a new one only when one of them
    ''' changed. The printer graph follows the control's current width and style, which reach only
    ''' the screen graph.
    ''' </summary>
    Private Sub SelectPen(ByVal lColor As Integer, ByVal lWidth As Integer, ByVal lStyle As Integer)
        Dim hOld As Integer
        ' A new pen is made only when there is none or when its colour, width or style differ from
        ' the cached ones.
        If m_hPen = 0 Or lColor <> m_PenColor Or lWidth <> m_PenWidth Or lStyle <> m_PenStyle Then
            hOld = m_hPen
            m_hPen = LibApi.CreatePen(lStyle, lWidth, lColor)
            m_PenColor = lColor : m_PenWidth = lWidth : m_PenStyle = lStyle
            ' The new pen is selected before the old one is deleted, because a GDI object must not
            ' be deleted while it is still selected into a DC.
            LibApi.SelectObject(m_hDC, m_hPen)
            If hOld <> 0 Then LibApi.DeleteObject(hOld)
        Else
            ' Reselected even when unchanged, so the cached pen is current even if another pen was
            ' selected into the DC in the meantime.
            LibApi.SelectObject(m_hDC, m_hPen)
        End If
    End Sub

    ''' <summary>Readies the DC for one primitive in colour atr; selected items are dotted.</summary>
    Private Function BeginDraw(ByVal atr As Short, ByVal fIsSel As Boolean) As Boolean
        ' Returns False only when there is no DC. Every call that returns True must be followed by
        ' EndDraw so the XOR mode is undone.
        Dim lWidth As Integer = m_pWidth
        Dim lStyle As Integer = m_DrawStyle
        If m_hDC = 0 Then Exit Function
        ' The printer graph takes its width and style from the control, because SetCurrentPen
        ' reaches only the screen graph.
        If IsPrinterGraph() Then
            lWidth = prgGlobals.oCyrazo(avIndex).pWidth
            lStyle = prgGlobals.oCyrazo(avIndex).DrawStyle
        End If
        If fIsSel Then
            ' A selected item is always a 1-pixel dotted pen, unaffected by PrintFactor.
            SelectPen(AtrColor(atr), 1, LibApi.PS_DOT)
        Else
            SelectPen(AtrColor(atr), PenWidth(lWidth), lStyle)
        End If
        If m_fRopOn Then LibApi.SetROP2(m_hDC, LibApi.R2_XORPEN)
        BeginDraw = True
    End Function

    Private Sub EndDraw()
        ' Restores only while m_fRopOn is set, so the flag must not change between BeginDraw and
        ' EndDraw.
        If m_fRopOn Then LibApi.SetROP2(m_hDC, m_DrawMode)
    End Sub

    ''' <summary>
    ''' Example: with LeftMargin 50, x = 10 is drawn at 60. With zero margins, coordinates pass
    ''' through unchanged.
    ''' </summary>
    Private Function PX(ByVal x As Integer) As Integer
        PX = x + m_LeftMargin
    End Function

    Private Function PY(ByVal y As Integer) As Integer
        PY = y + m_TopMargin
    End Function

    ''' <summary>Drawing units to device points through the control's current mapping.</summary>
    Private Function DevicePoints(ByRef xV() As Single, ByRef yV() As Single, ByVal n As Integer, ByRef pts() As modUpgradeFunctions.POINTAPI) As Boolean
        Dim i As Integer
        Dim lx As Integer
        Dim ly As Integer
        If n <= 0 Then Exit Function
        ReDim pts(n - 1)
        For i = 1 To n
            prgGlobals.oModSxd(avIndex).SxdLngPoint(xV(i), yV(i), lx, ly)
            pts(i - 1).X = PX(lx)
            pts(i - 1).Y = PY(ly)
        Next
        DevicePoints = True
    End Function

    '*** clearing ***

    Function ColorCls(ByRef crColor As System.Drawing.Color) As Boolean
        Dim rc As Win.RECT
        Dim hBrush As Integer
        If m_hDC = 0 Then Exit Function
        ' The brush uses the nearest colour the DC can show, so the fill does not dither on
        ' palette devices.
        hBrush = LibApi.CreateSolidBrush(prgSxd4.GethDCNearestColor(m_hDC, System.Drawing.ColorTranslator.ToOle(crColor)))
        rc.Left = m_Left
        rc.Top = m_Top
        ' FillRect leaves out the right and bottom edges, so the +1 covers columns Left through
        ' Left+ScaleWidth. For example, Left 0 and ScaleWidth 799 give the rectangle 0..800, which
        ' fills pixels 0..799.
        rc.Right = m_Left + m_ScaleWidth + 1
        rc.Bottom = m_Top + m_ScaleHeight + 1
        If LibApi.FillRect(m_hDC, rc, hBrush) Then ColorCls = True
        LibApi.DeleteObject(hBrush)
        ' Afterwards the DC's background colour matches the cleared area, so opaque text and
        ' hatches blend with it.
        LibApi.SetBkColor(m_hDC, System.Drawing.ColorTranslator.ToOle(crColor))
    End Function

    ''' <summary>
    ''' Clears to BackColor, then lays the background picture sWMFFile over the area: placed by
    ''' its alignment when it is the control's background picture, tiled otherwise.
    ''' </summary>
    Function Cls(ByRef sWMFFile As String) As Boolean
        Dim oBack As cBackBitmap
        Dim crBack As System.Drawing.Color = BackColor
        If m_hDC = 0 Then Exit Function
        ' The result is the clear's result unless a picture is also drawn; an empty name or a
        ' missing file leaves just the colour.
        Cls = ColorCls(crBack)
        If Len(sWMFFile) = 0 OrElse Not LibFileIO.IsFile(sWMFFile) Then Exit Function
        oBack = New cBackBitmap
        oBack.Filename = sWMFFile
        ' The picture is aligned only when the control has an index and no tile file is set;
        ' otherwise, including when the index is 0, it is tiled.
        If avIndex <> 0 AndAlso Len(prgGlobals.oProp(avIndex).TilePictureFile) = 0 Then
            Cls = oBack.DisplayBackground(m_hDC, m_Left, m_Top, m_ScaleWidth + 1, m_ScaleHeight + 1, prgGlobals.oProp(avIndex).BackgroundPictureAlignment)
        Else
            Cls = oBack.TileArea(m_hDC, m_Left, m_Top, m_ScaleWidth + 1, m_ScaleHeight + 1)
        End If
    End Function

    '*** lines and points ***

    Function mLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        Dim pt As modUpgradeFunctions.POINTAPI
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' Selected lines go through avLine with the explicit colour. Plain lines use MoveToEx plus
        ' LineTo, which leaves the DC's current position at x2, y2 for a following mLineTo.
        If fIsSel Then
            mLine = prgSxd4.avLine(m_hDC, PX(x1), PY(y1), PX(x2), PY(y2), AtrColor(atr), fIsSel)
        Else
            LibApi.MoveToEx(m_hDC, PX(x1), PY(y1), pt)
            mLine = LibApi.LineTo(m_hDC, PX(x2), PY(y2)) <> 0
        End If
        EndDraw()
    End Function

    ''' <summary>Continues from the DC's current position, where the previous mLine ended.</summary>
    Function mLineTo(ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        mLineTo = LibApi.LineTo(m_hDC, PX(x2), PY(y2)) <> 0
        EndDraw()
    End Function

    Function mPSet(ByRef x11 As Integer, ByRef y11 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        Dim r As Integer
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' m_PenWidth is the width of the pen BeginDraw just selected. Width 5 gives r = 2 and a
        ' filled dot; width 1, or a selected item's 1-pixel pen, gives r = 0 and a single pixel.
        r = m_PenWidth \ 2
        If r < 1 Then
            mPSet = LibApi.SetPixelV(m_hDC, PX(x11), PY(y11), AtrColor(atr)) <> 0
        Else
            mPSet = SolidEllipse(PX(x11), PY(y11), r, r, AtrColor(atr))
        End If
        EndDraw()
    End Function

    ''' <summary>A wide line given as its outline polygon (xV, yV from 1), filled in colour atr.</summary>
    Function mPlayWidthLine(ByRef xV() As Integer, ByRef yV() As Integer, ByRef atr As Short, ByRef iPaxos As Short, ByRef fIsSel As Boolean) As Boolean
        Dim pts() As modUpgradeFunctions.POINTAPI
        Dim n As Integer
        Dim i As Integer
        Dim hBrush As Integer
        Dim hOldBrush As Integer
        Dim hPen As Integer
        Dim hOldPen As Integer
        ' The vertex count is the upper bound, because element 0 is not used. Fewer than two
        ' vertices return False.
        n = UBound(xV)
        If n < 2 Or m_hDC = 0 Then Exit Function
        ReDim pts(n - 1)
        For i = 1 To n
            pts(i - 1).X = PX(xV(i))
            pts(i - 1).Y = PY(yV(i))
        Next
        ' Selected: only the n vertices are traced with the dotted pen from BeginDraw, as a
        ' polyline.
        If fIsSel Then
            BeginDraw(atr, fIsSel)
            mPlayWidthLine = LibApi.Polyline(m_hDC, pts(0), n) <> 0
            EndDraw()
            Exit Function
        End If
        hBrush = LibApi.CreateSolidBrush(AtrColor(atr))
        ' A 1-pixel pen in the fill colour keeps the outline from widening the shape beyond its
        ' given polygon.
        hPen = LibApi.CreatePen(0, 1, AtrColor(atr))
        hOldBrush = LibApi.SelectObject(m_hDC, hBrush)
        hOldPen = LibApi.SelectObject(m_hDC, hPen)
        If m_fRopOn Then LibApi.SetROP2(m_hDC, LibApi.R2_XORPEN)
        mPlayWidthLine = LibApi.Polygon(m_hDC, pts(0), n) <> 0
        EndDraw()
        ' The previous brush and pen are selected back before the temporary ones are deleted.
        LibApi.SelectObject(m_hDC, hOldBrush)
        LibApi.SelectObject(m_hDC, hOldPen)
        LibApi.DeleteObject(hBrush)
        LibApi.DeleteObject(hPen)
    End Function

    '*** arcs, circles, ellipses ***

    ''' <summary>The arc runs counter-clockwise from eStartAngle to eEndAngle (degrees); equal angles draw the full circle.</summary>
    Function mArc(ByRef xc As Integer, ByRef yc As Integer, ByVal xStart As Integer, ByVal yStart As Integer, ByVal r As Integer, ByVal eStartAngle As Single, ByVal eEndAngle As Single, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        Dim pt As modUpgradeFunctions.POINTAPI
        Dim eSweep As Single
        ' A non-positive radius returns False before any pen is selected.
        If r <= 0 Then Exit Function
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' The sweep is brought into the range above 0 and up to 360. For example, start 350 and
        ' end 10 give -340, then 20. Equal angles give 0, then a full 360. Start 0 and end 720
        ' give 360.
        eSweep = eEndAngle - eStartAngle
        Do While eSweep <= 0
            eSweep = eSweep + 360
        Loop
        Do While eSweep > 360
            eSweep = eSweep - 360
        Loop
        ' AngleArc draws a straight line from the current position to the arc's start, so moving
        ' to xStart, yStart first keeps that line to zero length when the caller passes the arc's
        ' start point.
        LibApi.MoveToEx(m_hDC, PX(xStart), PY(yStart), pt)
        mArc = LibApi.AngleArc(m_hDC, PX(xc), PY(yc), r, eStartAngle, eSweep) <> 0
        EndDraw()
    End Function

    Function mEllipse(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        Dim x As Integer = PX(x11)
        Dim y As Integer = PY(y11)
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' Start and end on the same point give the whole outline, with nothing filled.
        mEllipse = LibApi.Arc(m_hDC, x - aR, y - bR, x + aR, y + bR, x + aR, y, x + aR, y) <> 0
        EndDraw()
    End Function

    Function mCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        mCircle = mEllipse(x11, y11, aR, aR, atr, fIsSel)
    End Function

    Function mNoFilledCircle(ByRef xC As Integer, ByRef yC As Integer, ByRef R As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        Dim pt As modUpgradeFunctions.POINTAPI
        If R <= 0 Then Exit Function
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' Starting at the circle's rightmost point, angle 0, makes AngleArc's joining segment zero
        ' length.
        LibApi.MoveToEx(m_hDC, PX(xC) + R, PY(yC), pt)
        mNoFilledCircle = LibApi.AngleArc(m_hDC, PX(xC), PY(yC), R, 0, 360) <> 0
        EndDraw()
    End Function

    Function mCircleSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean
        mCircleSolid = mEllipseSolid(x11, y11, aR, aR, atr, fIsSel, fillatr)
    End Function

    ''' <summary>Outline in atr, inside in fillatr.</summary>
    Function mEllipseSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean
        ' The outline comes from the pen BeginDraw selected in atr, dotted when selected, while
        ' the interior comes from the fillatr brush in SolidEllipse.
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        mEllipseSolid = SolidEllipse(PX(x11), PY(y11), aR, bR, AtrColor(fillatr))
        EndDraw()
    End Function

    Private Function SolidEllipse(ByVal x As Integer, ByVal y As Integer, ByVal aR As Integer, ByVal bR As Integer, ByVal lColor As Integer) As Boolean
        Dim hBrush As Integer
        Dim hOldBrush As Integer
        hBrush = LibApi.CreateSolidBrush(lColor)
        hOldBrush = LibApi.SelectObject(m_hDC, hBrush)
        ' The right and bottom edges are one past the box, because Ellipse excludes them. For
        ' example, x = 50 and aR = 2 give 48..53, covering pixels 48 to 52, centred on 50.
        SolidEllipse = LibApi.Ellipse(m_hDC, x - aR, y - bR, x + aR + 1, y + bR + 1) <> 0
        ' The caller's brush is restored before the temporary one is deleted; the pen is not
        ' changed.
        LibApi.SelectObject(m_hDC, hOldBrush)
        LibApi.DeleteObject(hBrush)
    End Function

    '*** polygons ***

    ''' <summary>
    ''' Fills a shape given in drawing units (vertices from 1) and draws its border. Fill types
    ''' drawn here: 0 solid (with an "&lt;OpacityPercent..&gt;" pattern, see-through), 1 GDI hatch,
    ''' 253 (a hatch being erased: solid in its fill colour) and the pictures 4, 5, 254 and 255; a
    ''' point shape becomes a dot. Any other type, an open polyline, or fewer than three vertices
    ''' returns False, and the caller then draws the border alone.
    ''' </summary>
    Function mFillPolygon(ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef nCount As Integer, ByRef mFillType As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean, ByRef fToDel As Boolean, ByRef sKey As String) As Boolean
        Dim pts() As modUpgradeFunctions.POINTAPI
        Dim n As Integer
        Dim fStretchXOn, fStretchYOn, fBackgroundOn, fBorderOff, fPolylineOn As Boolean
        Dim hBrush As Integer
        Dim hOldBrush As Integer
        Dim hPen As Integer
        Dim hOldPen As Integer
        Dim nOpacity As Single
        Dim lFill As Integer

        If m_hDC = 0 Or avIndex = 0 Then Exit Function
        n = nCount
        ' The count is capped by the size of the x array, so a larger nCount cannot read past the
        ' supplied vertices.
        If n > LibGen.UboundSngX(lpPointX) Then n = LibGen.UboundSngX(lpPointX)
        ' A point shape uses only its first vertex. It becomes a dot in the border colour whose
        ' radius is half the width of the pen BeginDraw selected.
        If ShapeType = CyrazoShapeType.Point_s Then
            If Not DevicePoints(lpPointX, lpPointY, 1, pts) Then Exit Function
            BeginDraw(shBrdClr, fIsSel)
            mFillPolygon = SolidEllipse(pts(0).X, pts(0).Y, m_PenWidth \ 2, m_PenWidth \ 2, AtrColor(shBrdClr))
            EndDraw()
            Exit Function
        End If
        If n < 3 Then Exit Function
        ' Unpacks the fill flags; only the background, border-off and polyline flags are used
        ' below.
        prgSxd4.DescriptFlags(mFillType.lFlags, fStretchXOn, fStretchYOn, fBackgroundOn, fBorderOff, fPolylineOn)
        If fPolylineOn Then Exit Function
        Select Case mFillType.iType
            ' These types fall through to the brush fill below the Select.
            Case 0, 1, 253
            Case 4, 5, 254, 255
                If Not DevicePoints(lpPointX, lpPointY, n, pts) Then Exit Function
                mFillPolygon = DrawShapePicture(mFillType, pts, n)
                ' The border is drawn only when the picture itself was drawn and the border is not
                ' switched off.
                If mFillPolygon And Not fBorderOff Then DrawOutline(pts, n, shBrdClr, lBrdWidth, shBrdStyle, fIsSel)
                Exit Function
            Case Else
                Exit Function
        End Select
        If Not DevicePoints(lpPointX, lpPointY, n, pts) Then Exit Function

        ' The fill colour comes from the fill's foreground palette index, through the same
        ' AtrColor rules, including black on paper.
        lFill = AtrColor(mFillType.iInForeColor)
        If fBorderOff Then
            ' With the border off, a null pen lets Polygon fill without drawing an outline.
            hPen = LibApi.CreatePen(LibApi.PS_NULL, 1, 0)
        ElseIf fIsSel Then
            hPen = LibApi.CreatePen(LibApi.PS_DOT, 1, AtrColor(shBrdClr))
        Else
            hPen = LibApi.CreatePen(shBrdStyle, PenWidth(lBrdWidth), AtrColor(shBrdClr))
        End If
        hOldPen = LibApi.SelectObject(m_hDC, hPen)

        nOpacity = prgSxd4.GetPatternOpacity(mFillType.sPattern)
        ' Only a solid fill uses the pattern's opacity. Example: an opacity of 40 blends the fill
        ' 40% into what is already drawn, clipped to the drawing area; 100 or more takes the plain
        ' brush path.
        If mFillType.iType = 0 And nOpacity < 100 Then
            ' Tells the zoom bitmap it is being built with see-through shapes in it.
            If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap Then prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fHasTransparentPolygons = True
            mFillPolygon = prgSxd4.TransparentPolygon(m_hDC, pts, n, lFill, nOpacity, m_Left, m_Top, m_Left + m_ScaleWidth, m_Top + m_ScaleHeight, fBorderOff, avIndex)
            ' The blended fill gets its border drawn afterwards by DrawOutline.
            If Not fBorderOff Then DrawOutline(pts, n, shBrdClr, lBrdWidth, shBrdStyle, fIsSel)
        Else
            If mFillType.iType = 1 Then
                hBrush = LibApi.CreateHatchBrush(mFillType.lHatchIndex, lFill)
                ' With its background flag set, a hatch paints the gaps between its lines in the
                ' fill's background colour; otherwise the gaps stay see-through.
                If fBackgroundOn Then
                    LibApi.SetBkMode(m_hDC, BK_OPAQUE)
                    LibApi.SetBkColor(m_hDC, AtrColor(mFillType.iInBackColor))
                Else
                    LibApi.SetBkMode(m_hDC, BK_TRANSPARENT)
                End If
            Else
                hBrush = LibApi.CreateSolidBrush(lFill)
            End If
            hOldBrush = LibApi.SelectObject(m_hDC, hBrush)
            ' With ALTERNATE filling, regions where a self-crossing outline overlaps itself an
            ' even number of times stay unfilled.
            LibApi.SetPolyFillMode(m_hDC, LibApi.ALTERNATE)
            If m_fRopOn Then LibApi.SetROP2(m_hDC, LibApi.R2_XORPEN)
            mFillPolygon = LibApi.Polygon(m_hDC, pts(0), n) <> 0
            EndDraw()
            LibApi.SelectObject(m_hDC, hOldBrush)
            LibApi.DeleteObject(hBrush)
            ' Hatch fills change the DC's background mode and colour, so both are put back to
            ' transparent and BackColor for later text and hatches.
            If mFillType.iType = 1 Then
                LibApi.SetBkMode(m_hDC, BK_TRANSPARENT)
                LibApi.SetBkColor(m_hDC, m_BackColor)
            End If
        End If
        ' The border pen is restored and deleted on every path that reaches the fill, including
        ' the blended one.
        LibApi.SelectObject(m_hDC, hOldPen)
        LibApi.DeleteObject(hPen)
    End Function

    ''' <summary>The closed outline of pts in the border pen of a shape.</summary>
    Private Sub DrawOutline(ByRef pts() As modUpgradeFunctions.POINTAPI, ByVal n As Integer, ByVal shBrdClr As Short, ByVal lBrdWidth As Integer, ByVal shBrdStyle As Short, ByVal fIsSel As Boolean)
        Dim pOut() As modUpgradeFunctions.POINTAPI
        Dim hPen As Integer
        Dim hOldPen As Integer
        Dim i As Integer
        ' One extra slot repeats the first vertex so Polyline closes the shape. For example, n = 4
        ' gives five points, with pOut(4) = pts(0).
        ReDim pOut(n)
        For i = 0 To n - 1
            pOut(i) = pts(i)
        Next
        pOut(n) = pts(0)
        ' This pen is made locally rather than through BeginDraw, so the cached pen stays as it
        ' was and no XOR mode is applied.
        If fIsSel Then
            hPen = LibApi.CreatePen(LibApi.PS_DOT, 1, AtrColor(shBrdClr))
        Else
            hPen = LibApi.CreatePen(shBrdStyle, PenWidth(lBrdWidth), AtrColor(shBrdClr))
        End If
        hOldPen = LibApi.SelectObject(m_hDC, hPen)
        LibApi.Polyline(m_hDC, pOut(0), n + 1)
        LibApi.SelectObject(m_hDC, hOldPen)
        LibApi.DeleteObject(hPen)
    End Sub

    ''' <summary>
    ''' A picture-filled shape: types 5 and 255 play a metafile from the metafile store (a rotated
    ''' five-point outline turns it), types 4 and 254 stretch a bitmap from the bitmap store over the
    ''' outline's bounding box, clipped to the outline. Types 254 and 255 carry their picture's name
    ''' after a transform in the pattern.
    ''' </summary>
    Private Function DrawShapePicture(ByRef mFillType As CyrazoFill_t, ByRef pts() As modUpgradeFunctions.POINTAPI, ByVal n As Integer) As Boolean
        Dim sFile As String = Nothing
        Dim xForm As Win.XFORM
        Dim vData As Object = Nothing
        Dim bData() As Byte
        Dim xMin, yMin, xMax, yMax As Integer
        Dim i As Integer
        Dim hMemDC, hBmp, hOldBmp, hRgn, iSaved As Integer
        Const SRCCOPY_ As Integer = &HCC0020

        If mFillType.iType = 254 Or mFillType.iType = 255 Then
            ' If the pattern cannot be split into a transform and a name, the whole pattern is
            ' used as the picture's name.
            If Not prgSxd4.GetShapePatternData(mFillType.sPattern, sFile, xForm) Then sFile = mFillType.sPattern
        Else
            sFile = mFillType.sPattern
        End If
        If Len(sFile) = 0 Then Exit Function
        ' The bounding box of the outline; the picture is stretched over it. A box with zero width
        ' or height returns False.
        xMin = pts(0).X : xMax = pts(0).X : yMin = pts(0).Y : yMax = pts(0).Y
        For i = 1 To n - 1
            If pts(i).X < xMin Then xMin = pts(i).X
            If pts(i).X > xMax Then xMax = pts(i).X
            If pts(i).Y < yMin Then yMin = pts(i).Y
            If pts(i).Y > yMax Then yMax = pts(i).Y
        Next
        If xMax = xMin Or yMax = yMin Then Exit Function

        If mFillType.iType = 5 Or mFillType.iType = 255 Then
            ' The metafile is fetched by its store id; a missing entry returns False.
            If Not prgGlobals.oMemWMF(avIndex).PopData(prgSxd4.sWMFId(sFile), vData) Then Exit Function
            bData = vData
            ' The outline points are passed along so the played picture follows the shape,
            ' together with the control's transparent-picture setting.
            Return PrgRest.PlayByteMetafileX(m_hDC, xMin, yMin, xMax, yMax, m_ScaleWidth, m_ScaleHeight, bData, 8, n, pts, True, prgGlobals.oProp(avIndex).TransparentPicOn, avIndex)
        End If

        If Not prgGlobals.oMemBMP(avIndex).PopData(prgSxd4.sBMPId(sFile), vData) Then Exit Function
        bData = vData
        ' The picture may be a metafile (IncludePictureFile writes one): drawn into a new bitmap,
        ' as GDI+ on Windows does, since libgdiplus keeps it a metafile that GetHbitmap can't take.
        Using oBitmap As New System.Drawing.Bitmap(System.Drawing.Image.FromStream(New System.IO.MemoryStream(bData)))
            ' GetHbitmap makes a separate GDI bitmap; it is selected into a memory DC to serve as
            ' the StretchBlt source.
            hBmp = oBitmap.GetHbitmap().ToInt32()
            hMemDC = LibApi.CreateCompatibleDC(m_hDC)
            hOldBmp = LibApi.SelectObject(hMemDC, hBmp)
            hRgn = LibApi.CreatePolygonRgn(pts(0), n, LibApi.ALTERNATE)
            ' SaveDC and RestoreDC bracket the clip region, so the DC's earlier clipping returns
            ' after the blit.
            iSaved = LibApi.SaveDC(m_hDC)
            LibApi.SelectClipRgn(m_hDC, hRgn)
            LibApi.SetStretchBltMode(m_hDC, 4)
            ' The whole source bitmap is stretched onto the bounding box, and the clip region
            ' limits it to the outline.
            DrawShapePicture = LibApi.StretchBlt(m_hDC, xMin, yMin, xMax - xMin, yMax - yMin, hMemDC, 0, 0, oBitmap.Width, oBitmap.Height, SRCCOPY_) <> 0
            ' The clip is undone before the region is deleted, and the bitmap is taken out of the
            ' memory DC before that DC and the bitmap are deleted.
            LibApi.RestoreDC(m_hDC, iSaved)
            LibApi.DeleteObject(hRgn)
            LibApi.SelectObject(hMemDC, hOldBmp)
            LibApi.DeleteDC(hMemDC)
            LibApi.DeleteObject(hBmp)
        End Using
    End Function

    '*** text ***

    ''' <summary>
    ''' Windows font text at xPos, yPos in colour atr. A wFormat of 1 centres it and 2 right-aligns
    ''' it within bx1..bx2 (device units).
    ''' </summary>
    Function mText(ByRef sText As String, ByRef sFontName As String, ByRef xPos As Integer, ByRef yPos As Integer, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef ClrIndex As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer) As Boolean
        Dim lOldAlign As Integer
        Dim x As Integer = xPos
        If m_hDC = 0 Then Exit Function
        ' The DC's alignment is saved so it can be restored after a centred or right-aligned draw.
        lOldAlign = LibApi.GetTextAlign(m_hDC)
        If (wFormat And DT_CENTER_) <> 0 Then
            ' Example: bx1 = 100 and bx2 = 300 give x = 200 with centre alignment. Right alignment
            ' anchors at the larger of bx1 and bx2, whichever order they come in.
            x = (bx1 + bx2) \ 2
            LibApi.SetTextAlign(m_hDC, (lOldAlign And Not TA_CENTER_) Or TA_CENTER_)
        ElseIf (wFormat And DT_RIGHT_) <> 0 Then
            x = System.Math.Max(bx1, bx2)
            LibApi.SetTextAlign(m_hDC, (lOldAlign And Not TA_CENTER_) Or TA_RIGHT_)
        End If
        ' The margin shift is applied after the anchor is chosen, so bx1 and bx2 are in the same
        ' margin-free units as xPos.
        mText = prgSxd4.DrawApiText(m_hDC, sText, sFontName, PX(x), PY(yPos), lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, System.Drawing.ColorTranslator.FromOle(AtrColor(atr)))
        If wFormat <> 0 Then LibApi.SetTextAlign(m_hDC, lOldAlign)
    End Function

    ''' <summary>Extent of sText in the font given, in device units (the font keeps its own width).</summary>
    Function mTextDxDy(ByRef sText As String, ByRef sFontName As String, ByRef TxtHeight As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef dX As Integer, ByRef dY As Integer) As Boolean
        If m_hDC = 0 Then Exit Function
        ' Measured at position 0,0; the extent is returned through dX and dY.
        mTextDxDy = prgSxd4.DrawApiTextDxDy(m_hDC, sText, sFontName, 0, 0, TxtHeight, 0, TxtEscapement, TxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, dX, dY)
    End Function

    ''' <summary>
    ''' Text drawn as strokes: the glyph outlines in text units are placed by the row-vector matrix
    ''' xt2 into drawing units, then mapped to the device.
    ''' </summary>
    Function mVectorText(ByRef sText As String, ByRef sFontName As String, ByRef sngTxtHeight As Single, ByRef xt2(,) As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef param As Short) As Boolean
        Dim x1() As Single
        Dim y1() As Single
        Dim x2() As Single
        Dim y2() As Single
        Dim n As Integer
        Dim i As Integer
        Dim lx1, ly1, lx2, ly2 As Integer
        Dim pt As modUpgradeFunctions.POINTAPI
        ' Empty text, no DC or no control index draws nothing and returns False.
        If m_hDC = 0 Or avIndex = 0 Or Len(sText) = 0 Then Exit Function
        ' Returns the number of stroke segments, whose endpoints are filled into the four arrays
        ' from index 1.
        n = PrgRest.GetTextVectorsAPI(sText, sFontName, sngTxtHeight, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)
        If n <= 0 Then Exit Function
        If Not BeginDraw(atr, fIsSel) Then Exit Function
        ' The loop is also capped by the array size, so a count larger than the arrays returns
        ' cannot index past them.
        For i = 1 To System.Math.Min(n, UBound(x1))
            ' Transforms the endpoints in place into drawing units, before SxdLngPoint maps them
            ' to device units.
            LibMath.Transform2xy(x1(i), y1(i), xt2)
            LibMath.Transform2xy(x2(i), y2(i), xt2)
            prgGlobals.oModSxd(avIndex).SxdLngPoint(x1(i), y1(i), lx1, ly1)
            prgGlobals.oModSxd(avIndex).SxdLngPoint(x2(i), y2(i), lx2, ly2)
            ' Each segment is drawn with its own move, so no stroke joins separate glyph pieces.
            ' The result is True once the loop ends, whatever each LineTo returned.
            LibApi.MoveToEx(m_hDC, PX(lx1), PY(ly1), pt)
            LibApi.LineTo(m_hDC, PX(lx2), PY(ly2))
        Next
        EndDraw()
        mVectorText = True
    End Function

    '*** pictures ***

    Function mPlayMetafile(ByRef hMetafile As Integer, ByRef xMin As Integer, ByRef yMin As Integer, ByRef xMax As Integer, ByRef yMax As Integer) As Boolean
        ' Returns False without a DC or with a zero metafile handle. The box corners are
        ' margin-shifted like the other primitives.
        If m_hDC = 0 Or hMetafile = 0 Then Exit Function
        mPlayMetafile = LibMetafile.PlayInPictureDC(m_hDC, PX(xMin), PY(yMin), PX(xMax), PY(yMax), hMetafile, 8)
    End Function

    ''' <summary>
    ''' Shows the AVI held in myByte in the box x1,y1 - x2,y2 of window hWnd through MCI. With
    ''' fPlay it loops in the window; otherwise its current frame is painted into hDC. The bytes go
    ''' to one work file per content, opened once under its own alias.
    ''' </summary>
    Function PlayByteAVI(ByRef hDC As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef pScaleWidth As Integer, ByRef pScaleHeight As Integer, ByRef myByte() As Byte, ByRef nMapMode As Integer, ByRef lMax As Integer, ByRef fPlay As Boolean, ByRef fCursorActive As Boolean, ByRef hWnd As Integer) As Boolean
        Dim sAlias As String
        Dim sFile As String
        Dim lSum As Integer
        Dim i As Integer
        Dim lWidth As Integer = System.Math.Abs(x2 - x1)
        Dim lHeight As Integer = System.Math.Abs(y2 - y1)
        Dim sBox As String
        ' Nothing is done for missing bytes, a zero-width or zero-height box, or data without an
        ' AVI header.
        If myByte Is Nothing OrElse lWidth = 0 OrElse lHeight = 0 Then Exit Function
        If Not LibMetafile.IsAVIHeader(myByte) Then Exit Function
        For i = 0 To UBound(myByte)
            ' A rolling checksum kept to 24 bits so it never overflows Integer. For example, bytes
            ' 1 then 2 give 1, then 1*31+2 = 33.
            lSum = (lSum * 31 + myByte(i)) And &HFFFFFF
        Next
        ' The alias is built from the checksum and the byte length, so repeated calls with the
        ' same bytes reuse the same file and alias.
        sAlias = "cyavi" & Hex(lSum) & "_" & (UBound(myByte) + 1)
        sFile = prgGlobals.oDim(avIndex).sWorkDir & "~" & sAlias & ".avi"
        ' The work file is written only once; later calls find it already there.
        If Not LibFileIO.IsFile(sFile) Then System.IO.File.WriteAllBytes(sFile, myByte)
        If m_AviOpen Is Nothing Then m_AviOpen = New System.Collections.Generic.List(Of String)
        ' m_AviOpen makes MCI open each alias only once per object. A failed open returns False
        ' and is not recorded, so the next call tries again.
        If Not m_AviOpen.Contains(sAlias) Then
            If LibApi.mciSendString("open " & Chr(34) & sFile & Chr(34) & " type avivideo alias " & sAlias & " parent " & hWnd & " style child", vbNullString, 0, 0) <> 0 Then Exit Function
            m_AviOpen.Add(sAlias)
        End If
        ' The box is built from the smaller corner and the absolute sizes, so reversed corners
        ' still work. For example, x1 = 300 and x2 = 100 give left 100 and width 200.
        sBox = System.Math.Min(x1, x2) & " " & System.Math.Min(y1, y2) & " " & lWidth & " " & lHeight
        If fPlay Then
            LibApi.mciSendString("put " & sAlias & " window at " & sBox, vbNullString, 0, 0)
            ' The clip keeps looping in the child window placed over the box. The result is True
            ' when MCI returns 0.
            PlayByteAVI = LibApi.mciSendString("play " & sAlias & " repeat", vbNullString, 0, 0) = 0
        Else
            LibApi.mciSendString("put " & sAlias & " destination at " & sBox, vbNullString, 0, 0)
            ' Paints the current frame into the hDC argument, not into this object's own DC.
            PlayByteAVI = LibApi.mciSendString("update " & sAlias & " hdc " & hDC, vbNullString, 0, 0) = 0
        End If
    End Function

    ''' <summary>
    ''' The aliases this instance has opened; the list is created on the first PlayByteAVI call, and
    ''' Finalize closes each of them.
    ''' </summary>
    Private m_AviOpen As System.Collections.Generic.List(Of String)

    Protected Overrides Sub Finalize()
        If Not m_AviOpen Is Nothing Then
            For Each sAlias As String In m_AviOpen
                LibApi.mciSendString("close " & sAlias, vbNullString, 0, 0)
            Next
        End If
        ' Frees the cached pen that SelectPen kept selected across calls.
        If m_hPen <> 0 Then LibApi.DeleteObject(m_hPen)
        MyBase.Finalize()
    End Sub
End Class

' Keeps an off-screen GDI memory device context and bitmap for one drawing window, and copies them
' to the window's screen DC when asked. Drawing calls first check the draw mode and the attribute
' value. If no memory DC exists yet they create one through GetNewMemHandle, then pass the call to
' a cGraphics object, or for several shapes to a cZoomBitmap object when its m_ZoomBitmap flag is
' set. Pen, colour and position settings are cached in fields and pushed to both helpers, several
' of them only once a memory DC exists. Zoom methods reshape a zoom rectangle to the window's
' aspect ratio before the zoom bitmap draws it, and Redraw or RedrawBox then copies the result to
' the screen. LockGraphics and UnLockGraphics must be called as a pair around drawing that should
' land in a temporary buffer instead of the screen.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms.Cursor

Friend Class cBmpScreen
    'This class represents the member variables related to a single graphics window
    'Following class conatins item related to BMP DC
    Private m_Index As Integer
    ''' <summary>
    ''' Screen DC handle set through hdc; LockGraphics temporarily replaces it with a buffer DC and
    ''' UnLockGraphics puts it back.
    ''' </summary>
    Private m_hDC As Integer
    ''' <summary>
    ''' Memory DC created by GetNewMemHandle; zero means none exists yet, and most drawing and
    ''' forwarding code tests for that.
    ''' </summary>
    Private m_MemDC As Integer
    ''' <summary>
    ''' Both scale values must be nonzero before a memory DC can be built, because GetNewMemHandle
    ''' exits early on a zero size.
    ''' </summary>
    Private m_ScaleWidth As Integer
    Private m_ScaleHeight As Integer
    Private m_DrawMode As Integer
    Private m_Left As Integer
    Private m_Top As Integer
    ''' <summary>
    ''' Colours are kept as OLE integers and converted back to Color in the getters.
    ''' </summary>
    Private m_ForeColor As Integer
    Private m_BackColor As Integer
    Private m_pWidth As Integer
    Private m_DrawStyle As Integer

    'unit stores if there bmp was painted in
    Private m_UnLockBMP As Boolean
    ''' <summary>
    ''' Bitmap selected into the memory DC; zero when none has been created.
    ''' </summary>
    Private m_BmpMemory As Integer
    ''' <summary>
    ''' State number returned by SaveDC on the fresh memory DC, used by DeleteBmpDC to restore that
    ''' state before deleting the DC.
    ''' </summary>
    Private m_SavedDC As Integer
    Private m_MaxWidth As Integer
    Private m_MaxHeight As Integer
    ''' <summary>
    ''' The three objects current in a newly created memory DC are recorded so DeleteBmpDC can
    ''' select them back before the DC is deleted.
    ''' </summary>
    Private m_OldPen As Integer
    Private m_OldBrush As Integer
    Private m_OldBitmap As Integer
    ''' <summary>
    ''' Hidden form whose Picture1 serves as a staging surface for SaveScreenToPictureFile; disposed
    ''' when the object is finalized.
    ''' </summary>
    Private m_Frm As FrmImageX

    ''' <summary>
    ''' Receives most drawing calls; the MemDC setter keeps its hDC equal to the memory DC.
    ''' </summary>
    Public oBMPGraph As cGraphics
    ''' <summary>
    ''' Holds the zoomed image; arcs, lines, hollow circles, wide lines and points go here instead
    ''' of oBMPGraph while its m_ZoomBitmap flag is set.
    ''' </summary>
    Public oZoomBitmap As cZoomBitmap
    ''' <summary>
    ''' Index into the prgGlobals collections (oProp, oDim, oAvControls and others) for this window.
    ''' A zero index is replaced by o_index on the first read, so the getter returns zero only while
    ''' o_index is zero too.
    ''' </summary>
    Public Property avIndex() As Integer
        Get
            'FOR SPEED not doing a test when setting propeties
            'just setting them
            If m_Index = 0 Then
                'this object attached to THE property We are
                'registring it as it is created
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property
    ''' <summary>
    ''' Drawing methods return True only while this flag is set. Cls sets it; GetNewMemHandle and a
    ''' successful Redraw clear it.
    ''' </summary>
    Public Property UnLockBMP() As Boolean
        Get
            UnLockBMP = m_UnLockBMP
        End Get
        Set(ByVal Value As Boolean)
            m_UnLockBMP = Value
        End Set
    End Property
    ''' <summary>
    ''' The width is always cached, but it is forwarded to the helpers only once a memory DC exists.
    ''' Before that, GetNewMemHandle applies it through SetCurrentPen when it builds the DC.
    ''' </summary>
    Public Property pWidth() As Integer
        Get
            pWidth = m_pWidth
        End Get
        Set(ByVal Value As Integer)
            m_pWidth = Value
            If Not MemDC = 0 Then oBMPGraph.pWidth = Value
            If Not MemDC = 0 Then oZoomBitmap.pWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' The value round-trips through an OLE integer, so the getter returns a colour rebuilt from
    ''' that integer, not the object that was assigned. Like pWidth, it reaches the helpers only
    ''' when a memory DC exists.
    ''' </summary>
    Public Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = ColorTranslator.FromOle(m_ForeColor)
        End Get
        Set
            m_ForeColor = ColorTranslator.ToOle(Value)
            If Not MemDC = 0 Then oBMPGraph.ForeColor = Value
            If Not MemDC = 0 Then oZoomBitmap.ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Cached like pWidth and forwarded to both helpers only after the memory DC has been created.
    ''' </summary>
    Public Property DrawStyle() As Integer
        Get
            DrawStyle = m_DrawStyle
        End Get
        Set(ByVal Value As Integer)
            m_DrawStyle = Value
            If Not MemDC = 0 Then oBMPGraph.DrawStyle = Value
            If Not MemDC = 0 Then oZoomBitmap.DrawStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as the fill colour by ClearScreen and as the clear colour in
    ''' RedrawCurrentZoomBitmapTohDC. It is forwarded to the helpers only once a memory DC exists.
    ''' </summary>
    Public Property BackColor() As System.Drawing.Color
        Get
            BackColor = ColorTranslator.FromOle(m_BackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_BackColor = ColorTranslator.ToOle(Value)
            If Not MemDC = 0 Then oBMPGraph.BackColor = Value
            If Not MemDC = 0 Then oZoomBitmap.BackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the colour and pen setters, this forwards with no memory DC check, so it relies on
    ''' both helpers having been created by the constructor.
    ''' </summary>
    Public Property Left() As Integer
        Get
            Left = m_Left
        End Get
        Set(ByVal Value As Integer)
            m_Left = Value
            oBMPGraph.Left = Value
            oZoomBitmap.Left = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded without a memory DC check, like Left.
    ''' </summary>
    Public Property Top() As Integer
        Get
            Top = m_Top
        End Get
        Set(ByVal Value As Integer)
            m_Top = Value
            oBMPGraph.Top = Value
            oZoomBitmap.Top = Value
        End Set
    End Property
    ''' <summary>
    ''' Every drawing method does nothing unless this equals vbCopyPen or the window's GridMaskPen
    ''' value.
    ''' </summary>
    Public Property DrawMode() As Integer
        Get
            DrawMode = m_DrawMode
        End Get
        Set(ByVal Value As Integer)
            m_DrawMode = Value
            oBMPGraph.DrawMode = Value
            oZoomBitmap.DrawMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Only oBMPGraph is told of the new width. The memory bitmap keeps its old size until
    ''' GetNewMemHandle runs again, for example through Cls or a change of hdc.
    ''' </summary>
    Public Property ScaleWidth() As Integer
        Get
            ScaleWidth = m_ScaleWidth
        End Get
        Set(ByVal Value As Integer)
            m_ScaleWidth = Value
            oBMPGraph.ScaleWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Same as ScaleWidth: the memory bitmap is resized only on the next GetNewMemHandle.
    ''' </summary>
    Public Property ScaleHeight() As Integer
        Get
            ScaleHeight = m_ScaleHeight
        End Get
        Set(ByVal Value As Integer)
            m_ScaleHeight = Value
            oBMPGraph.ScaleHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a different handle rebuilds the memory DC and bitmap; assigning the same handle
    ''' does nothing. LockGraphics and UnLockGraphics write m_hDC directly so that swapping DCs does
    ''' not trigger a rebuild.
    ''' </summary>
    Public Property hdc() As Integer
        Get
            hdc = m_hDC
        End Get
        Set(ByVal Value As Integer)
            If m_hDC <> Value Then
                m_hDC = Value
                GetNewMemHandle()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter keeps oBMPGraph.hDC in step with the memory DC; oZoomBitmap is not updated here.
    ''' </summary>
    Public Property MemDC() As Integer
        Get
            MemDC = m_MemDC
        End Get
        Set(ByVal Value As Integer)
            m_MemDC = Value
            oBMPGraph.hDC = Value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing until a memory DC exists, because the helpers have no DC to select a pen into.
    ''' </summary>
    Public Sub SetCurrentPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
        If Not MemDC = 0 Then
            oBMPGraph.SetCurrentPen(lDrawStyle, lDrawWidth, lForeColor)
            oZoomBitmap.SetCurrentPen(lDrawStyle, lDrawWidth, lForeColor)
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when a memory DC ends up nonzero. It releases any previous DC and bitmap,
    ''' creates a DC compatible with the screen DC, records the DC's original objects and state, and
    ''' selects in a bitmap one pixel larger than the scale size. For example, ScaleWidth 640 and
    ''' ScaleHeight 480 give a 641 by 481 bitmap, which matches the ScaleWidth + 1 by ScaleHeight +
    ''' 1 area that Redraw copies.
    ''' </summary>
    Private Function GetNewMemHandle() As Boolean

        'This routine is called when an Cyrazo HDC changes or is set.
        'It is here to make sure the BMP is the right size

        If hdc = 0 Or m_ScaleWidth = 0 Or m_ScaleHeight = 0 Then Exit Function

        ' The old DC and bitmap must be released first, otherwise each size or handle change would
        ' leave the previous GDI objects allocated.
        Call DeleteBmpDC()
        UnLockBMP = False
        'THIS IS A BAND AID TO GET AROUND AN APIX SIZE PROBLEM
        m_MaxWidth = m_ScaleWidth + 1
        m_MaxHeight = m_ScaleHeight + 1
        'Create memory DC compatiable with current display DC
        MemDC = CreateCompatibleDC(m_hDC)
        'Save old data and objects
        m_OldPen = GetCurrentObject(MemDC, OBJ_PEN)
        m_OldBrush = GetCurrentObject(MemDC, OBJ_BRUSH)
        m_OldBitmap = GetCurrentObject(MemDC, OBJ_BITMAP)
        m_SavedDC = SaveDC(MemDC)
        If m_BmpMemory Then
            DeleteObject(m_BmpMemory)
            m_BmpMemory = 0
        End If

        'Create the bitmap we want to draw on, compatible with current display DC
        m_BmpMemory = CreateDIBSectionBitmap(MemDC, m_MaxWidth, m_MaxHeight)
        ' If the DIB section cannot be created, a device-compatible bitmap of the same size is
        ' used instead.
        If m_BmpMemory = 0 Then m_BmpMemory = CreateCompatibleBitmap(MemDC, m_MaxWidth, m_MaxHeight)

        ' Select the new bitmap into the in-memory DC
        SelectObject(MemDC, m_BmpMemory)
        ' Now that MemDC is nonzero, the cached pen settings can reach both helpers.
        SetCurrentPen(DrawStyle, pWidth, ForeColor)

        If Not MemDC = 0 Then GetNewMemHandle = True

    End Function
    ''' <summary>
    ''' Copies one rectangle of the memory DC to the screen at the same coordinates. Width and
    ''' height include both edges: lLeft 10 and lRight 20 copy 11 pixels. Before the copy, the demo
    ''' text is drawn and the window's controls are refreshed onto the memory DC. Returns True only
    ''' when BitBlt succeeds.
    ''' </summary>
    Function RedrawBox(ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lRight As Integer, ByRef lBottom As Integer) As Boolean
        If Not MemDC = 0 And Not m_hDC = 0 Then

            Call DemoMessage()
            ' Copy the bitmap from the memory DC to the screen DC
            prgGlobals.oAvControls(avIndex).RefreshControls(MemDC)
            If BitBlt(m_hDC, lLeft, lTop, Abs(lRight - lLeft) + 1, Abs(lBottom - lTop) + 1, MemDC, lLeft, lTop, SRCCOPY) Then RedrawBox = True
        End If

    End Function
    ''' <summary>
    ''' Copies the whole window area, ScaleWidth + 1 by ScaleHeight + 1 starting at Left and Top,
    ''' and clears UnLockBMP on success. Pass False when the controls are already on the memory DC,
    ''' as DrawZoomBitmap does after drawing the controls bitmap.
    ''' </summary>
    Function Redraw(Optional ByVal fRefreshControls As Boolean = True) As Boolean
        'Copy the bitmap from the memory DC to the screen DC
        If Not MemDC = 0 And Not m_hDC = 0 Then
            Call DemoMessage()
            If fRefreshControls Then prgGlobals.oAvControls(avIndex).RefreshControls(MemDC)
            If BitBlt(m_hDC, Left, Top, ScaleWidth + 1, ScaleHeight + 1, MemDC, Left, Top, SRCCOPY) Then
                Redraw = True
                UnLockBMP = False
            End If
        End If

    End Function
    ''' <summary>
    ''' Fills the memory DC with BackColor through oBMPGraph, then copies the whole window area to
    ''' the screen.
    ''' </summary>
    Private Function ClearScreen() As Boolean

        'Copy the clearbmp into the screen DC
        If Not MemDC = 0 And Not m_hDC = 0 Then
            oBMPGraph.ColorCls(System.Drawing.ColorTranslator.FromOle(System.Drawing.ColorTranslator.ToOle(BackColor)))
            If BitBlt(m_hDC, Left, Top, ScaleWidth + 1, ScaleHeight + 1, MemDC, Left, Top, SRCCOPY) Then
                ClearScreen = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Copies the memory DC into the picture box image at Left and Top, creating the image first if
    ''' there is none. The picture box size sets how much is copied. Any error disposes the Graphics
    ''' object and returns False.
    ''' </summary>
    Function SaveToPicture(ByRef NewPicture As System.Windows.Forms.PictureBox) As Boolean
        On Error GoTo L0
        Dim g As System.Drawing.Graphics
        Dim dc As IntPtr
        If NewPicture.Image Is Nothing Then
            InitPictureboxImage(NewPicture)
        End If
        g = System.Drawing.Graphics.FromImage(NewPicture.Image)
        ' GetHdc locks the Graphics object, so ReleaseHdc must come before Dispose.
        dc = g.GetHdc
        BitBlt(dc, Left, Top, NewPicture.Width, NewPicture.Height, MemDC, Left, Top, SRCCOPY)
        g.ReleaseHdc(dc)
        g.Dispose()
        SaveToPicture = True
        Exit Function
L0:
        If g IsNot Nothing Then g.Dispose()
    End Function
    ''' <summary>
    ''' Loads an image file, selects its GDI bitmap into a temporary DC, copies it onto the memory
    ''' DC at Left and Top, frees the temporary objects, then redraws the screen. A missing file
    ''' returns False. Because of On Error Resume Next, a failed step does not stop the later ones.
    ''' </summary>
    Function LoadScreenFromPictureFile(ByRef sPicFile As String) As Boolean
        On Error Resume Next
        Dim myBitmap As System.Drawing.Bitmap
        Dim myImageHDC As Integer
        Dim myImageHDC_OldBmp As System.IntPtr
        Dim myHBitmap As System.IntPtr
        Dim lReturn As Integer
        Dim fDoRedraw As Boolean
        If Not IsFile(sPicFile) Then
            Exit Function
        End If
        'Load a File into a screen
        myBitmap = New System.Drawing.Bitmap(sPicFile)
        myImageHDC = CreateCompatibleDC(MemDC)
        myHBitmap = myBitmap.GetHbitmap
        myImageHDC_OldBmp = SelectObject(myImageHDC, myHBitmap)
        lReturn = BitBlt(MemDC, Left, Top, myBitmap.Width, myBitmap.Height, myImageHDC, Left, Top, SRCCOPY)
        SelectObject(myImageHDC, myImageHDC_OldBmp)
        DeleteObject(myHBitmap)
        DeleteDC(myImageHDC)
        ' Controls are refreshed during the redraw only when the zoom bitmap holds no image.
        fDoRedraw = Not oZoomBitmap.fHasBitmap
        ' The redraw and the True result happen only when BitBlt returned exactly 1.
        If lReturn = 1 Then
            Call Redraw(fDoRedraw)
            LoadScreenFromPictureFile = True
        End If
        myBitmap.Dispose()
    End Function
    ''' <summary>
    ''' Sizes the hidden picture box to the window plus one pixel, gives it a fresh image, and draws
    ''' the controls onto the memory DC. It then copies the memory DC into the image and writes the
    ''' image to the file. The result is True only if the file exists afterwards.
    ''' </summary>
    Function SaveScreenToPictureFile(ByRef sPicFile As String) As Boolean
        On Error Resume Next
        Dim lReturn As Integer
        With m_Frm.Picture1
            .BackColor = BackColor
            .Left = 0 : .Top = 0
            .Width = ScaleWidth + 1
            .Height = ScaleHeight + 1
            InitPictureboxImage(m_Frm.Picture1)
            Dim g As System.Drawing.Graphics
            Dim dc As IntPtr
            g = System.Drawing.Graphics.FromImage(.Image)
            dc = g.GetHdc
            Dim oldPt As POINTAPI

            prgGlobals.oAvControls(avIndex).RefreshControls(MemDC)
            SetStretchBltMode(dc, 4)
            SetBrushOrgEx(dc, 0, 0, oldPt)
            ' Source and destination sizes are equal, so this StretchBlt copies without scaling.
            lReturn = StretchBlt(dc, Left, Top, .Width, .Height, MemDC, Left, Top, .Width, .Height, SRCCOPY)
            g.ReleaseHdc(dc)
            g.Dispose()
            ' The old file is removed first, so the IsFile check below succeeds only if this save
            ' wrote the file.
            DeleteFile(sPicFile)
            .Image.Save(sPicFile)
            SaveScreenToPictureFile = IsFile(sPicFile)
            .Image.Dispose()
        End With
    End Function

    ''' <summary>
    ''' Returns the raw handle, which this object still owns. The handle becomes invalid when
    ''' DeleteBmpDC frees it on the next rebuild or at finalization.
    ''' </summary>
    Function GetCurrentBitmap() As Integer
        GetCurrentBitmap = m_BmpMemory
    End Function

    ''' <summary>
    ''' Frees the memory bitmap, then selects the recorded original objects back into the memory DC,
    ''' restores its saved state and deletes the DC. Any error moves on to the next statement, so
    ''' teardown continues past a failing call.
    ''' </summary>
    Private Sub DeleteBmpDC()
        On Error GoTo L0
        If Not m_BmpMemory = 0 Then
            DeleteObject(m_BmpMemory)
            m_BmpMemory = 0
        End If
        If Not MemDC = 0 Then
            DeleteObject(SelectObject(MemDC, m_OldPen))
            DeleteObject(SelectObject(MemDC, m_OldBrush))
            DeleteObject(SelectObject(MemDC, m_OldBitmap))
            If m_SavedDC Then
                RestoreDC(MemDC, m_SavedDC)
                m_SavedDC = 0
            End If
            DeleteDC(MemDC)
        End If
        Exit Sub
L0:
        Resume Next
    End Sub
    ''' <summary>
    ''' Pushes the current DC, size, background colour and draw mode to oBMPGraph before a clear, so
    ''' the clear uses the current window state.
    ''' </summary>
    Private Sub SeGraphHdc()

        oBMPGraph.hDC = MemDC
        oBMPGraph.ScaleHeight = ScaleHeight
        oBMPGraph.ScaleWidth = ScaleWidth
        oBMPGraph.BackColor = BackColor
        oBMPGraph.DrawMode = DrawMode

    End Sub

    ''' <summary>
    ''' The window's grid mask draw mode, read from its properties. It is the second draw mode,
    ''' besides vbCopyPen, that drawing methods accept.
    ''' </summary>
    Private Function GridMaskPen() As Integer
        GridMaskPen = prgGlobals.oProp(avIndex).GridMaskPen
    End Function
    ''' <summary>
    ''' Always rebuilds the memory DC, so a clear also picks up a new size. It then clears through
    ''' oBMPGraph and marks the zoom bitmap for clearing. Setting UnLockBMP last means later drawing
    ''' calls return True until the next Redraw.
    ''' </summary>
    Function Cls(ByRef sWMFFile As String) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If GetNewMemHandle() Then
            'get bmp DC values
            SeGraphHdc()
            oBMPGraph.Cls(sWMFFile)
            oZoomBitmap.fClearScreen = True
            Cls = True
            UnLockBMP = True
        End If
    End Function
    ''' <summary>
    ''' Unlike Cls, this reuses an existing memory DC and builds one only if none exists. It returns
    ''' True only if UnLockBMP was already set.
    ''' </summary>
    Function ColorCls(ByRef crColor As System.Drawing.Color) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            SeGraphHdc()
            oBMPGraph.ColorCls(crColor)
            If UnLockBMP Then ColorCls = True
        End If
    End Function
    ''' <summary>
    ''' Here the memory DC is built before the draw mode is checked, so a DC can be created even
    ''' when the draw mode then rejects the call. The polygon goes to both helpers, not one.
    ''' </summary>
    Function mFillPolygon(ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef nCount As Integer, ByRef mFillType As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean, ByRef fToDel As Boolean, ByRef sKey As String) As Boolean

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
            oBMPGraph.mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType, shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, sKey)
            oZoomBitmap.mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType, shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, sKey)
            If UnLockBMP Then mFillPolygon = True
        End If
    End Function
    ''' <summary>
    ''' A negative attribute rejects the call before any DC work is done. Text is drawn only through
    ''' oBMPGraph.
    ''' </summary>
    Function mText(ByRef sText As String, ByRef sFontName As String, ByRef xPos As Integer, ByRef Ypos As Integer, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef ClrIndex As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            oBMPGraph.mText(sText, sFontName, xPos, Ypos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, atr, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
            If UnLockBMP Then mText = True
        End If
    End Function

    'used to draw a vector char
    Function mVectorText(ByRef sText As String, ByRef sFontName As String, ByRef sngTxtHeight As Single, ByRef xt2(,) As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef wFormat As Integer, ByRef param As Short) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            oBMPGraph.mVectorText(sText, sFontName, sngTxtHeight, xt2, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, atr, fIsSel, wFormat, param)
            If UnLockBMP Then mVectorText = True
        End If
    End Function
    ''' <summary>
    ''' The arc goes to exactly one helper, chosen by the zoom bitmap's m_ZoomBitmap flag.
    ''' </summary>
    Function mArc(ByRef xc As Integer, ByRef yc As Integer, ByVal xStart As Integer, ByVal yStart As Integer, ByVal r As Integer, ByVal eStartAngle As Single, ByVal eEndAngle As Single, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If oZoomBitmap.m_ZoomBitmap Then
                oZoomBitmap.mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
            Else
                oBMPGraph.mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
            End If
            If UnLockBMP Then mArc = True
        End If
    End Function
    ''' <summary>
    ''' Routed like mArc: to oZoomBitmap when its flag is set, otherwise to oBMPGraph.
    ''' </summary>
    Function mLine(ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If oZoomBitmap.m_ZoomBitmap Then
                oZoomBitmap.mLine(x1, y1, x2, y2, atr, fIsSel)
            Else
                oBMPGraph.mLine(x1, y1, x2, y2, atr, fIsSel)
            End If
            If UnLockBMP Then mLine = True
        End If
    End Function
    ''' <summary>
    ''' Always draws through oBMPGraph, whatever the zoom flag says.
    ''' </summary>
    Function mLineTo(ByRef x2 As Integer, ByRef y2 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function
        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            oBMPGraph.mLineTo(x2, y2, atr, fIsSel)
            If UnLockBMP Then mLineTo = True
        End If
    End Function
    ''' <summary>
    ''' Filled circles always go through oBMPGraph.
    ''' </summary>
    Function mCircle(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            oBMPGraph.mCircle(x11, y11, aR, atr, fIsSel)
            If UnLockBMP Then mCircle = True
        End If
    End Function
    Function mNoFilledCircle(ByRef xC As Integer, ByRef yC As Integer, ByRef R As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If oZoomBitmap.m_ZoomBitmap Then
                oZoomBitmap.mNoFilledCircle(xC, yC, R, atr, fIsSel)
            Else
                oBMPGraph.mNoFilledCircle(xC, yC, R, atr, fIsSel)
            End If
            If UnLockBMP Then mNoFilledCircle = True
        End If
    End Function
    ''' <summary>
    ''' Passes both coordinate arrays and iPaxos to whichever helper the zoom flag selects.
    ''' </summary>
    Function mPlayWidthLine(ByRef xV() As Integer, ByRef yV() As Integer, ByRef atr As Short, ByRef iPaxos As Short, ByRef fIsSel As Boolean) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If oZoomBitmap.m_ZoomBitmap Then
                oZoomBitmap.mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel)
            Else
                oBMPGraph.mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel)
            End If
            If UnLockBMP Then mPlayWidthLine = True
        End If
    End Function
    Function mCircleSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            oBMPGraph.mCircleSolid(x11, y11, aR, atr, fIsSel, fillatr)
            If UnLockBMP = True Then mCircleSolid = True
        End If

    End Function
    ''' <summary>
    ''' Unlike most draw methods, the attribute is checked after the memory DC exists. A negative
    ''' value therefore still creates a DC but draws nothing.
    ''' </summary>
    Function mEllipse(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If atr >= 0 Then
                oBMPGraph.mEllipse(x11, y11, aR, bR, atr, fIsSel)
                If UnLockBMP Then mEllipse = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Same order as mEllipse: the DC is made first, and a negative attribute then skips the
    ''' drawing.
    ''' </summary>
    Function mEllipseSolid(ByRef x11 As Integer, ByRef y11 As Integer, ByRef aR As Integer, ByRef bR As Integer, ByRef atr As Short, ByRef fIsSel As Boolean, ByRef fillatr As Short) As Boolean

        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If atr >= 0 Then
                oBMPGraph.mEllipseSolid(x11, y11, aR, bR, atr, fIsSel, fillatr)
                If UnLockBMP Then mEllipseSolid = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Points follow the same zoom-flag routing as lines.
    ''' </summary>
    Function mPSet(ByRef x11 As Integer, ByRef y11 As Integer, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function
        If atr < 0 Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If oZoomBitmap.m_ZoomBitmap Then
                oZoomBitmap.mPSet(x11, y11, atr, fIsSel)
            Else
                oBMPGraph.mPSet(x11, y11, atr, fIsSel)
            End If
            If UnLockBMP Then mPSet = True
        End If
    End Function
    ''' <summary>
    ''' A zero metafile handle returns False without drawing, though a memory DC may already have
    ''' been created.
    ''' </summary>
    Function mPlayMetafile(ByRef hMetafile As Integer, ByRef xMin As Integer, ByRef yMin As Integer, ByRef xMax As Integer, ByRef yMax As Integer) As Boolean
        If Not DrawMode = vbCopyPen And Not DrawMode = GridMaskPen() Then Exit Function

        If Not MemDC = 0 OrElse GetNewMemHandle() Then
            If hMetafile Then
                oBMPGraph.mPlayMetafile(hMetafile, xMin, yMin, xMax, yMax)
                If UnLockBMP Then mPlayMetafile = True
            End If
        End If

    End Function

    'This fucntion was created to tell if you SHOULD be using the vCL and CBMP
    'or the members from the mPropJ
    Function IsSmallZoom(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single, ByRef energty As Short) As Boolean
        If prgGlobals.oDim(avIndex).MagnifyOn Or oZoomBitmap.LockBitmapDraw Then
            IsSmallZoom = True
        ElseIf oZoomBitmap.fIsCreatingBitmap Then
            IsSmallZoom = True
        ElseIf energty > 0 And Not energty = 202 And Not energty = 205 And Not energty = 209 And Not energty = 210 And Not energty = 50 Then
            IsSmallZoom = True
        ElseIf prgGlobals.oDim(avIndex).IsPrinting Then
            IsSmallZoom = True
        ElseIf ZoomX1 = 0 And ZoomY1 = 0 And ZoomX2 = 0 And ZoomY2 = 0 Then
            IsSmallZoom = True
        Else
            Dim sngZoomPercent As Single
            sngZoomPercent = ZoomPercent(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
            If sngZoomPercent = 0 Or sngZoomPercent > oZoomBitmap.ZoomFactorLimit Then
                IsSmallZoom = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Enlarges one side of the zoom rectangle so it matches the window's aspect ratio; equal edges
    ''' exit early, which also avoids dividing by zero. SwapSingle is applied before and after the
    ''' scaling with the same arguments. Example on the values after the first swap: window 640 by
    ''' 480 and rectangle (0,0)-(100,100) give nx 6.4 and ny 4.8, so the factor is 4.8. The width
    ''' becomes 100 × 640 / 480 ≈ 133.3 and the height stays 100, so X2 ≈ 133.3.
    ''' </summary>
    Private Sub ZoomRange(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single)
        'Self correcting procedure for zoom window

        If ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2 Then Exit Sub

        Call SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

        Dim vDCWidth As Single
        Dim vDCHeight As Single
        Dim nx As Single
        Dim ny As Single
        Dim ZoomWidth As Single
        Dim ZoomHeight As Single
        Dim ScalingFactor As Single
        Dim oldZoomHeight As Single
        Dim oldZoomWidth As Single

        'width and height of Control
        vDCWidth = ScaleWidth
        vDCHeight = ScaleHeight
        oldZoomWidth = ZoomX2 - ZoomX1
        oldZoomHeight = ZoomY2 - ZoomY1
        nx = vDCWidth / oldZoomWidth
        ny = vDCHeight / oldZoomHeight

        If (nx < ny) Then
            ScalingFactor = nx
        Else
            ScalingFactor = ny
        End If

        ZoomWidth = (vDCWidth / (oldZoomWidth * ScalingFactor))
        ZoomHeight = (vDCHeight / (oldZoomHeight * ScalingFactor))

        ZoomHeight = (oldZoomHeight) * ZoomHeight
        'New Zoom coordinates
        ZoomY2 = ZoomHeight + ZoomY1
        ZoomWidth = (oldZoomWidth) * ZoomWidth
        ZoomX2 = ZoomWidth + ZoomX1
        Call SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

    End Sub

    ''' <summary>
    ''' The arguments are ByVal copies, so reshaping them does not change the caller's rectangle.
    ''' </summary>
    Function ZoomPercent(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Single
        ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
        ZoomPercent = oZoomBitmap.ZoomPercent(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
    End Function
    ''' <summary>
    ''' Returns 0 when the zoom bitmap holds no image. Otherwise it measures the zoom bounds
    ''' reported by oModSxd.
    ''' </summary>
    Function CurrentZoomPercent() As Single
        Dim ZoomTop As Single
        Dim ZoomLeft As Single
        Dim ZoomRight As Single
        Dim ZoomBottom As Single
        If oZoomBitmap.fHasBitmap Then
            prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomLeft, ZoomRight, ZoomTop, ZoomBottom)
            CurrentZoomPercent = ZoomPercent(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom)
        End If
    End Function
    ''' <summary>
    ''' An all-zero rectangle returns False. Otherwise the rectangle is reshaped to the window
    ''' aspect and bounds-checked; out of bounds, the zoom bitmap is deleted and False returned.
    ''' After a successful draw into the memory DC, the controls bitmap is fetched, or created and
    ''' fetched once more. The selection region is then refreshed, and the screen is updated without
    ''' refreshing controls again.
    ''' </summary>
    Function DrawZoomBitmap(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Boolean

        If ZoomX1 = 0 And ZoomY1 = 0 And ZoomX2 = 0 And ZoomY2 = 0 Then Exit Function
        ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
        If CheckBounds(ZoomX1, ZoomY1, ZoomX2, ZoomY2) Then Exit Function
        If oZoomBitmap.DrawZoomBitmap(MemDC, Left, Top, ScaleWidth, ScaleHeight, ZoomX1, ZoomY1, ZoomX2, ZoomY2, SRCCOPY) = True Then
            If oZoomBitmap.GetControlsZoomBitmap(MemDC) = False Then
                If oZoomBitmap.CreateControlsZoomBitmap() Then
                    Call oZoomBitmap.GetControlsZoomBitmap(MemDC)
                End If
            End If
            prgGlobals.oCyrazo(avIndex).RefreshSelectRegion(False)
            Call Redraw(False)
            DrawZoomBitmap = True
        End If
    End Function
    ''' <summary>
    ''' Returns True when any edge lies outside the zoom bitmap's stored extents. By then the zoom
    ''' bitmap has been deleted, so the caller must regenerate it.
    ''' </summary>
    Private Function CheckBounds(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Boolean

        If ZoomX1 < oZoomBitmap.z_xMin Or ZoomY1 < oZoomBitmap.z_yMin Or ZoomX2 > oZoomBitmap.z_xMax Or ZoomY2 > oZoomBitmap.z_yMax Then
            ' Delete the bitmap and regen the whole thing
            Call DeleteZoomBitmap()
            CheckBounds = True
        End If
    End Function

    ''' <summary>
    ''' Follows the same path as DrawZoomBitmap, but draws into the caller's DC. It skips the
    ''' selection refresh and the screen copy.
    ''' </summary>
    Function DrawZoomBitmapTohDC(ByVal myHdc As Integer, ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Boolean

        If ZoomX1 = 0 And ZoomY1 = 0 And ZoomX2 = 0 And ZoomY2 = 0 Then Exit Function
        'Must preserve these settings across zooms and scrolls
        'this allows the aspect ration to be preserved
        ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
        If CheckBounds(ZoomX1, ZoomY1, ZoomX2, ZoomY2) Then Exit Function
        If oZoomBitmap.DrawZoomBitmap(myHdc, Left, Top, ScaleWidth, ScaleHeight, ZoomX1, ZoomY1, ZoomX2, ZoomY2, SRCCOPY) = True Then
            If oZoomBitmap.GetControlsZoomBitmap(myHdc) = False Then
                If oZoomBitmap.CreateControlsZoomBitmap() Then
                    Call oZoomBitmap.GetControlsZoomBitmap(myHdc)
                End If
            End If
            DrawZoomBitmapTohDC = True
        End If

    End Function

    ''' <summary>
    ''' Reshapes and bounds-checks the rectangle like the draw methods, then lets the zoom bitmap
    ''' clear the memory DC over that area.
    ''' </summary>
    Function ClearZoomBitmap(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Boolean

        If ZoomX1 = 0 And ZoomY1 = 0 And ZoomX2 = 0 And ZoomY2 = 0 Then Exit Function
        ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
        If CheckBounds(ZoomX1, ZoomY1, ZoomX2, ZoomY2) Then Exit Function
        'Copy the clearbmp into the screen DC
        ClearZoomBitmap = oZoomBitmap.ClearZoomBitmap(MemDC, Left, Top, ScaleWidth, ScaleHeight, ZoomX1, ZoomY1, ZoomX2, ZoomY2)

    End Function
    ''' <summary>
    ''' True only when the zoom bounds equal the drawing bounds exactly, comparing each Single edge
    ''' with =.
    ''' </summary>
    Function IsAllZoom() As Boolean
        Dim ZoomTop As Single
        Dim ZoomLeft As Single
        Dim ZoomRight As Single
        Dim ZoomBottom As Single

        prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom)
        Dim AvTop As Single
        Dim AvLeft As Single
        Dim AvRight As Single
        Dim AvBottom As Single
        Dim HandleLeft As Single
        prgGlobals.oModSxd(avIndex).GetCyrazoBounds(AvLeft, AvTop, AvRight, AvBottom, HandleLeft, 0)
        If AvLeft = ZoomLeft And AvTop = ZoomTop And AvRight = ZoomRight And AvBottom = ZoomBottom Then
            IsAllZoom = True
        End If
    End Function
    'This procedure regens the ControlsZoomBitmap in a zoom window and redraws with the others
    Function RegenControlsZoomBitmap() As Boolean

        ' A zero index means the window is not registered, so the function returns False. A window
        ' with no controls counts as success without a rebuild.
        If avIndex = 0 Then Exit Function

        'If no controls Ifthere than just exit
        'Or ifthere controls regen and add them to BMP
        If prgGlobals.oAvControls(avIndex).ExistingControls = 0 Then
            RegenControlsZoomBitmap = True
        Else
            If oZoomBitmap.CreateControlsZoomBitmap Then
                RegenControlsZoomBitmap = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Always deletes the zoom bitmap first. A wait cursor is shown only for large drawings that
    ''' will be drawn into the back bitmap. If the bitmap cannot be recreated, a repaint command is
    ''' queued instead, and the result stays False.
    ''' </summary>
    Function Regen() As Boolean
        'Regenerate the ZoomBitmap
        Dim Handle As Integer
        Dim fBlankScreen As Boolean
        If avIndex = 0 Then Exit Function
        Handle = prgGlobals.oHandle(avIndex).Handle
        Call DeleteZoomBitmap()
        If Handle >= oZoomBitmap.MaxHandles And Not oZoomBitmap.LockBitmapDraw And oZoomBitmap.MemoryBitmapRectSize > 0 AndAlso prgGlobals.oProp(avIndex).BackBitmapDrawingOn Then
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor : fBlankScreen = True
        End If

        If CreateZoomBitmap() Then
            'Redraw the scene
            Regen = RedrawCurrentZoomBitmap()
        Else
            prgGlobals.oCyrazo(avIndex).Command = CyrazoCommand.RePaint_c
        End If
        ' The cursor is restored only if this call changed it.
        If fBlankScreen Then Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function

    ''' <summary>
    ''' Returns False when there is no zoom image, AutoRedraw is off, or the current zoom counts as
    ''' small. In each of those cases nothing is drawn.
    ''' </summary>
    Function RedrawCurrentZoomBitmap() As Boolean
        Dim ZoomTop As Single
        Dim ZoomLeft As Single
        Dim ZoomRight As Single
        Dim ZoomBottom As Single

        If oZoomBitmap.fHasBitmap Then
            'Redraws current zoom window area from ZoomBitmap
            If prgGlobals.oProp(avIndex).AutoRedraw Then
                prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomLeft, ZoomRight, ZoomTop, ZoomBottom)
                If Not IsSmallZoom(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom, 0) Then
                    'This function is thingy with AV_P_CELL, vcl.SXDII.PosX position
                    'changes but withotu this line this will not work
                    RedrawCurrentZoomBitmap = DrawZoomBitmap(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom)
                    Call prgGlobals.oModSxd(avIndex).ResetMousePos()
                End If
            End If
        End If

    End Function
    'this is used for print preview, so that you can preview FASTER
    Function CurrentZoomIsSmall() As Boolean
        Dim ZoomTop As Single
        Dim ZoomLeft As Single
        Dim ZoomRight As Single
        Dim ZoomBottom As Single

        ' With no zoom image the zoom counts as small, so callers fall back to the other drawing
        ' path.
        If Not oZoomBitmap.fHasBitmap Then
            CurrentZoomIsSmall = True
            Exit Function
        End If
        prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomLeft, ZoomRight, ZoomTop, ZoomBottom)
        CurrentZoomIsSmall = IsSmallZoom(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom, 0)
    End Function
    ''' <summary>
    ''' Paints into the caller's DC. A tile file takes precedence over a background file. A plain
    ''' background is drawn over a BackColor fill using the configured alignment; a tile fills the
    ''' whole area. The zoomed image is drawn on top, then the demo text in demo mode unless the
    ''' bitmap is still being created. Returns False under the same conditions as
    ''' RedrawCurrentZoomBitmap.
    ''' </summary>
    Function RedrawCurrentZoomBitmapTohDC(ByRef myHdc As Integer) As Boolean
        Dim ZoomTop As Single
        Dim ZoomLeft As Single
        Dim ZoomRight As Single
        Dim ZoomBottom As Single
        Dim TextHeight As Integer
        Dim FontName As String
        Dim PicFile As String
        Dim lTxtOption As Integer
        Dim oBackBmp As cBackBitmap

        If oZoomBitmap.fHasBitmap Then
            If prgGlobals.oProp(avIndex).AutoRedraw Then

                'Redraws current zoom window area from ZoomBitmap
                prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomLeft, ZoomRight, ZoomTop, ZoomBottom)
                If IsSmallZoom(ZoomLeft, ZoomTop, ZoomRight, ZoomBottom, 0) = False Then
                    '*************************************************
                    'Redraw background pict
                    '*************************************************
                    If Len(prgGlobals.oProp(avIndex).TilePictureFile) <> 0 Then
                        PicFile = prgGlobals.oProp(avIndex).TilePictureFile
                    ElseIf Len(prgGlobals.oProp(avIndex).BackgroundPictureFile) <> 0 Then
                        PicFile = prgGlobals.oProp(avIndex).BackgroundPictureFile
                    End If
                    If IsFile(PicFile) Then
                        oBackBmp = New cBackBitmap
                        oBackBmp.Filename = PicFile
                        ' The BackColor fill happens only for a plain background, since a tile
                        ' covers the whole area by itself.
                        If Len(prgGlobals.oProp(avIndex).TilePictureFile) = 0 Then
                            Call ClearRect(myHdc, BackColor, 0, 0, ScaleWidth + 1, ScaleHeight + 1)
                            oBackBmp.DisplayBackground(myHdc, 0, 0, ScaleWidth + 1, ScaleHeight + 1, prgGlobals.oProp(avIndex).BackgroundPictureAlignment)
                        Else
                            oBackBmp.TileArea(myHdc, 0, 0, ScaleWidth + 1, ScaleHeight + 1)
                        End If
                        oBackBmp = Nothing
                    End If
                    '*************************************************
                    RedrawCurrentZoomBitmapTohDC = DrawZoomBitmapTohDC(myHdc, ZoomLeft, ZoomTop, ZoomRight, ZoomBottom)
                    If prgGlobals.oDim(avIndex).fDemoMode Then
                        'let's put the work Demo on the BKG
                        TextHeight = 20
                        FontName = prgGlobals.oProp(avIndex).FontName
                        If Len(FontName) = 0 Then FontName = "Arial"
                        If Not prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap Then
                            ApiText(myHdc, D_DemoMSG, FontName, 0, 0, TextHeight * prgGlobals.oProp(avIndex).MagnifyQualityScale, 0, 100, False, False, False, 0, 0, 0, False, 0, 0, 0, 0, System.Drawing.ColorTranslator.ToOle(BackColor), False, lTxtOption, avIndex)
                        End If

                    End If
                End If
                PicFile = Nothing
            End If
        End If

    End Function
    ''' <summary>
    ''' In demo mode, and while the zoom bitmap is not being built, draws the demo text at the
    ''' window origin with mText twice, the calls differing only in atr. The draw mode is forced to
    ''' vbCopyPen so mText's check passes, and FixedSizeText is switched off for scaled height. Both
    ''' settings are restored afterwards.
    ''' </summary>
    Private Sub DemoMessage()
        Dim TextHeight As Integer
        Dim FontName As String = ""
        Dim wFormat As Integer
        Dim bx1 As Integer
        Dim by1 As Integer
        Dim bx2 As Integer
        Dim by2 As Integer
        Dim wID As Short = 0
        Dim oldDrawMode As Integer
        Dim lFixedSizeText As Integer
        TextHeight = 20
        If prgGlobals.oProp(avIndex) IsNot Nothing Then
            FontName = prgGlobals.oProp(avIndex).FontName
        End If
        If Len(FontName) = 0 Then FontName = "Arial"
        If prgGlobals.oDim(avIndex).fDemoMode AndAlso Not oZoomBitmap.fIsCreatingBitmap Then
            oldDrawMode = prgGlobals.oBmpScreen(avIndex).DrawMode
            DrawMode = vbCopyPen

            lFixedSizeText = prgGlobals.oProp(avIndex).FixedSizeText
            prgGlobals.oProp(avIndex).FixedSizeText = False

            mText(D_DemoMSG, FontName, 0, 0, TextHeight * prgGlobals.oProp(avIndex).MagnifyQualityScale, 0, 0, 100, False, False, False, 0, &H100, wID, False, wFormat, bx1, by1, bx2, by2)
            mText(D_DemoMSG, FontName, 0, 0, TextHeight * prgGlobals.oProp(avIndex).MagnifyQualityScale, 0, 0, 100, False, False, False, 0, 0, wID, False, wFormat, bx1, by1, bx2, by2)

            prgGlobals.oProp(avIndex).FixedSizeText = lFixedSizeText
            ' Restoring the saved mode matters because mText and the other draw methods refuse any
            ' mode other than vbCopyPen and GridMaskPen.
            DrawMode = oldDrawMode
        End If
    End Sub

    Function CreateZoomBitmap() As Boolean
        CreateZoomBitmap = oZoomBitmap.CreateZoomBitmap
    End Function

    Sub DeleteZoomBitmap()
        oZoomBitmap.DeleteZoomBitmap()

    End Sub
    ''' <summary>
    ''' State saved by LockGraphics and consumed by UnLockGraphics: the buffer DC and bitmap, the
    ''' bitmap they replaced, and the real screen and memory DC handles.
    ''' </summary>
    Private oBuffer_hDC As Integer
    Private oBuffer_OldhDC As Integer
    Dim oldMemDC As Integer
    Private oBuffer_hBmp As Integer
    Private oBuffer_hOldBmp As Integer
    ''' <summary>
    ''' Creates a buffer DC and bitmap, copies the screen's contents for the rectangle into it, then
    ''' points m_hDC at the buffer. Until UnLockGraphics runs, Redraw and RedrawBox copy into the
    ''' buffer instead of the screen. Returns True only if the initial copy succeeded.
    ''' </summary>
    Function LockGraphics(ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lRight As Integer, ByRef lBottom As Integer) As Boolean
        'flip to new DC
        oldMemDC = m_MemDC
        oBuffer_hDC = CreateCompatibleDC(m_MemDC)
        If Not oBuffer_hDC = 0 Then
            ' The buffer reaches from the window origin through both far edges, so it shares the
            ' window's coordinates: lLeft 10 and lRight 20 give a bitmap 21 pixels wide.
            oBuffer_hBmp = CreateDIBSectionBitmap(oBuffer_hDC, lLeft + Abs(lRight - lLeft) + 1, lTop + Abs(lBottom - lTop) + 1)
            If Not oBuffer_hBmp = 0 Then
                oBuffer_hOldBmp = SelectObject(oBuffer_hDC, oBuffer_hBmp)
                Dim ret As Integer
                ret = BitBlt(oBuffer_hDC, lLeft, lTop, Abs(lRight - lLeft) + 1, Abs(lBottom - lTop) + 1, m_hDC, lLeft, lTop, SRCCOPY)
                oBuffer_OldhDC = m_hDC
                ' The swap happens whenever the bitmap was created, even if the copy failed.
                ' UnLockGraphics is therefore needed whenever the buffer exists, whatever this
                ' function returned.
                m_hDC = oBuffer_hDC
                If Not ret = 0 Then
                    LockGraphics = True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Copies the rectangle from the buffer back to the real screen DC, frees the buffer, and
    ''' restores both DC handles. It must get the same rectangle that was passed to LockGraphics. If
    ''' no buffer DC or saved handle exists, it does nothing.
    ''' </summary>
    Sub UnLockGraphics(ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lRight As Integer, ByRef lBottom As Integer)
        'get back to original
        If Not (oBuffer_hDC = 0 Or oBuffer_OldhDC = 0) Then
            BitBlt(oBuffer_OldhDC, lLeft, lTop, Abs(lRight - lLeft) + 1, Abs(lBottom - lTop) + 1, oBuffer_hDC, lLeft, lTop, SRCCOPY)
            SelectObject(oBuffer_hDC, oBuffer_hOldBmp)
            DeleteObject(oBuffer_hBmp)
            DeleteDC(oBuffer_hDC)
            m_hDC = oBuffer_OldhDC
            m_MemDC = oldMemDC
        End If
    End Sub
    ''' <summary>
    ''' The index must be set before oZoomBitmap is given it. Both helpers must exist before any
    ''' forwarding setter such as Left or DrawMode is used.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'set index to current index,no need for redunt test
        avIndex = o_index

        oBMPGraph = New cGraphics
        oZoomBitmap = New cZoomBitmap
        oZoomBitmap.avIndex = avIndex
        m_Frm = New FrmImageX
    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Releases the memory DC and bitmap, then the hidden form's image and the form itself.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        DeleteBmpDC()
        If m_Frm.Picture1.Image IsNot Nothing Then
            m_Frm.Picture1.Image.Dispose()
        End If
        m_Frm.Dispose()
    End Sub
    ''' <summary>
    ''' The GDI handles and hidden form are released only here, when the garbage collector finalizes
    ''' the object.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class

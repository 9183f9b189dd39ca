''' <summary>
''' Keeps an off-screen square bitmap of the drawing, rendered once over a padded world rectangle,
''' and serves zoomed views by stretching part of it onto a screen device context instead of
''' redrawing every shape. CreateZoomBitmap fixes the world rectangle z_xMin..z_yMax and the pixel
''' factors, renders into the hDC_2 memory DC and then has CreateControlsZoomBitmap render shape
''' controls into hDC_4. GetX and GetY map world coordinates to bitmap pixels with those factors,
''' and DrawZoomBitmap, ClearZoomBitmap and the region and rectangle helpers build on them. The m*
''' drawing methods forward edits to a cGraphics object bound to the same memory DC, so the cached
''' bitmap follows changes; they do nothing while fHasBitmap is False or a rebuild is running. Four
''' memory DC and bitmap pairs persist across calls, are recreated only when their size changes, and
''' are freed in Finalize.
''' </summary>
Public Class cZoomBitmap

	''' <summary>
	''' Side length in pixels of the square cache bitmap. It starts at 3000 on tablets and 6000
	''' otherwise, CreateZoomBitmap replaces it with BackBitmapSize when that property is non-zero,
	''' and it shrinks in steps of 1000 when allocation fails.
	''' </summary>
	Public MemoryBitmapRectSize As Integer

	Private m_Index As Integer
	''' <summary>
	''' Index into the prgGlobals per-document arrays. A stored 0 means no index is assigned yet, so
	''' the getter copies prgGlobals.o_index on first read. Nearly every method returns early while
	''' this is 0. The setter also passes the index to oBMPGraphics, which must already exist; the
	''' constructor creates it.
	''' </summary>
	Public Property avIndex() As Integer
		Get
			If m_Index = 0 Then
				m_Index = prgGlobals.o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal Value As Integer)
			m_Index = Value
			oBMPGraphics.avIndex = Value
		End Set
	End Property

	Private m_MemDC As Integer

	''' <summary>
	''' Assigning a DC binds oBMPGraphics to it and sets the ROP2 mode to R2_COPYPEN, so later pens
	''' overwrite pixels rather than combining with them. CreateZoomBitmap assigns hDC_2 here only
	''' after a successful render.
	''' </summary>
	Public Property MemDC() As Integer
		Get
			MemDC = m_MemDC
		End Get
		Set(ByVal Value As Integer)
			m_MemDC = Value
			oBMPGraphics.hDC = Value
			LibApi.SetROP2(Value, R2_COPYPEN)
		End Set
	End Property

	Private m_pWidth As Integer
	''' <summary>
	''' The value is stored even while no memory DC is attached, but it reaches oBMPGraphics only
	''' when MemDC is non-zero. The MemDC setter does not replay it later. ForeColor, DrawStyle and
	''' BackColor follow the same rule.
	''' </summary>
	Public Property pWidth() As Integer
		Get
			pWidth = m_pWidth
		End Get
		Set(ByVal Value As Integer)
			m_pWidth = Value
			If MemDC Then
				oBMPGraphics.pWidth = Value
			End If
		End Set
	End Property

	Private m_ForeColor As Integer
	''' <summary>
	''' Stored as an OLE color integer and converted back on each read, so the getter returns a
	''' Color rebuilt from that integer.
	''' </summary>
	Public Property ForeColor() As System.Drawing.Color
		Get
            ForeColor = System.Drawing.ColorTranslator.FromOle(m_ForeColor)
		End Get
		Set(ByVal Value As System.Drawing.Color)
            m_ForeColor = System.Drawing.ColorTranslator.ToOle(Value)
			If MemDC Then
				oBMPGraphics.ForeColor = Value
			End If
		End Set
	End Property

	Private m_DrawStyle As Integer
	Public Property DrawStyle() As Integer
		Get
			DrawStyle = m_DrawStyle
		End Get
		Set(ByVal Value As Integer)
			m_DrawStyle = Value
			If MemDC Then
				oBMPGraphics.DrawStyle = Value
			End If
		End Set
	End Property

	Private m_Backcolor As Integer
	Public Property BackColor() As System.Drawing.Color
		Get
            BackColor = System.Drawing.ColorTranslator.FromOle(m_Backcolor)
		End Get
		Set(ByVal Value As System.Drawing.Color)
            m_Backcolor = System.Drawing.ColorTranslator.ToOle(Value)
			If MemDC Then
				oBMPGraphics.BackColor = Value
			End If
		End Set
	End Property

	Private m_Left As Integer
	''' <summary>
	''' Pixel offset forwarded to oBMPGraphics. GetControlsZoomBitmap also uses Left and Top as the
	''' destination position passed to DrawZoomBitmap.
	''' </summary>
	Public Property Left() As Integer
		Get
			Left = m_Left
		End Get
		Set(ByVal Value As Integer)
			m_Left = Value
			oBMPGraphics.Left = Value
		End Set
	End Property

	Private m_Top As Integer
	Public Property Top() As Integer
		Get
			Top = m_Top
		End Get
		Set(ByVal Value As Integer)
			m_Top = Value
			oBMPGraphics.Top = Value
		End Set
	End Property

	Private m_DrawMode As Integer
	''' <summary>
	''' Forwarded to oBMPGraphics without checking MemDC. Every m* method draws nothing while this
	''' equals 10.
	''' </summary>
	Public Property DrawMode() As Integer
		Get
			DrawMode = m_DrawMode
		End Get
		Set(ByVal Value As Integer)
			m_DrawMode = Value
			oBMPGraphics.DrawMode = Value
		End Set
	End Property

	''' <summary>
	''' Has an effect only after a memory DC is attached; before that the call is dropped.
	''' </summary>
	Public Sub SetCurrentPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
		If MemDC Then
			oBMPGraphics.SetCurrentPen(lDrawStyle, lDrawWidth, lForeColor)
		End If
	End Sub

	''' <summary>
	''' World rectangle covered by the cache bitmap, set by CreateZoomBitmap and made square there.
	''' GetX measures from z_xMin, and GetY measures from z_yMin or z_yMax depending on the origin
	''' setting.
	''' </summary>
	Public z_xMin As Single
	Public z_yMin As Single
	Public z_xMax As Single
	Public z_yMax As Single

	''' <summary>
	''' Pixel size of the cache bitmap. After a successful CreateZoomBitmap both equal lSize, and
	''' several methods treat 0 as "no bitmap built yet".
	''' </summary>
	Private m_lWidth As Integer
	Private m_lHeight As Integer

	''' <summary>
	''' Pixels per world unit. Because the world rectangle is square and the bitmap is lSize by
	''' lSize, both factors are equal. Example: lSize 6000 over a span of 1200 gives 5.
	''' </summary>
	Private xFactor As Single
	Private yFactor As Single
	Private oBMPGraphics As cGraphics

	''' <summary>
	''' Result of the last full render. DeleteZoomBitmap clears it, and drawing, clearing and
	''' mapping methods return early while it is False.
	''' </summary>
	Public fHasBitmap As Boolean
	''' <summary>
	''' True while a full render is running. The m* methods ignore calls during that time, and the
	''' error handlers use it to tell whether the demo-mode flag was changed and must be restored.
	''' </summary>
	Public fIsCreatingBitmap As Boolean
	Public fDrawControls As Boolean
	''' <summary>
	''' Value from ZoomEqualFactor, recomputed after each successful CreateZoomBitmap.
	''' </summary>
	Public ZoomFactorLimit As Single
	Public PauseBitmapDraw As Boolean
	Public MaxHandles As Integer
	Public fClearScreen As Boolean
	Public fIsDrawingSmallZoom As Boolean
    ''' <summary>
    ''' Cleared by DeleteZoomBitmap before rendering and checked afterwards. If it is True after
    ''' PrintTohDC, the bitmap is dropped and bitmap drawing is locked.
    ''' </summary>
    Public fHasTransparentPolygons As Boolean
    ''' <summary>
    ''' Once True, CreateZoomBitmap returns at once and DrawZoomBitmap draws nothing. Nothing in
    ''' this class sets it back to False.
    ''' </summary>
    Public LockBitmapDraw As Boolean

    ''' <summary>
    ''' Marks the cache bitmap as absent and frees the controls bitmap in hDC_4. hDC_2 and its
    ''' bitmap are kept so the next CreateZoomBitmap can reuse them.
    ''' </summary>
    Public Sub DeleteZoomBitmap()
        fHasBitmap = False
        fHasTransparentPolygons = False
        ClearControlsZoomBitmap()
    End Sub
    ''' <summary>
    ''' Returns fHasBitmap only on the success path. It returns False when back-bitmap drawing is
    ''' off or locked, when allocation gives up, when the bounds are degenerate, when transparent
    ''' polygons were found, or on error.
    ''' </summary>
    Public Function CreateZoomBitmap() As Boolean

        Dim lSize As Integer
        Dim lw As Integer
        Dim lh As Integer
        Dim fOldDemoMode As Boolean

        Dim XRange As Single
        Dim YRange As Single
        Dim zXmin As Single
        Dim zYmin As Single
        Dim zXmax As Single
        Dim zYmax As Single
        Dim CyrazoLeft As Single
        Dim CyrazoRight As Single
        Dim CyrazoTop As Single
        Dim CyrazoBottom As Single
        Dim LocalRight As Single
        Dim LocalTop As Single

        If avIndex Then

            On Error GoTo Err_

            If prgGlobals.oProp(avIndex).BackBitmapDrawingOn = False Or LockBitmapDraw = True Then
                Exit Function
            End If

            ' The size is chosen again on every call, so a size reduced after a failed allocation
            ' is not remembered for the next rebuild.
            If prgGlobals.oProp(avIndex).BackBitmapSize = 0 Then
                If prgSxd4.IsTablet Then
                    MemoryBitmapRectSize = 3000
                Else
                    MemoryBitmapRectSize = 6000
                End If
            Else
                MemoryBitmapRectSize = prgGlobals.oProp(avIndex).BackBitmapSize
            End If

' Retry point for the shrinking loop below. A size of zero or less stops the attempt without
' changing any state.
Go_On_:
            If MemoryBitmapRectSize <= 0 Then
                Exit Function
            End If

            lSize = MemoryBitmapRectSize
            lw = prgGlobals.oProp(avIndex).ScaleWidth
            lh = prgGlobals.oProp(avIndex).ScaleHeight


            ' The memory DC is created once, compatible with the screen DC, and reused by later
            ' rebuilds.
            If hDC_2 = 0 Then
                hDC_2 = CreateCompatibleDC(prgGlobals.oBmpScreen(avIndex).hDC)
            End If


            ' The bitmap is recreated only when the requested size differs. The old bitmap is
            ' selected back into the DC first, because GDI will not delete a bitmap that is still
            ' selected into a DC.
            If hBmp_2 <> 0 And hBmpSize_2 <> lSize Then
                SelectObject(hDC_2, hOldBmp_2)
                DeleteObject(hBmp_2)
                hBmp_2 = 0
            End If

            If hBmp_2 = 0 Then
                ' The bitmap is one pixel larger than lSize in each direction, matching ColorCls,
                ' which fills up to lSize + 1.
                hBmp_2 = CreateDIBSectionBitmap(hDC_2, lSize + 1, lSize + 1)
                hBmpSize_2 = lSize
                If hBmp_2 Then
                    hOldBmp_2 = SelectObject(hDC_2, hBmp_2)
                End If
            End If

            ' On failed allocation the size drops by 1000 and the attempt repeats, until it would
            ' be smaller than the view. Example with a 1920 by 1080 view: 6000 fails, then 5000,
            ' 4000, 3000, 2000 and 1000 are tried; if 1000 also fails, 1000 < 1920 holds, so
            ' drawing is locked.
            If hDC_2 = 0 Or hBmp_2 = 0 Then
                If MemoryBitmapRectSize < lw Or MemoryBitmapRectSize < lh Or MemoryBitmapRectSize <= 0 Then
                    LockBitmapDraw = True
                    fHasBitmap = False
                    Exit Function
                End If
                MemoryBitmapRectSize = MemoryBitmapRectSize - 1000
                GoTo Go_On_
            End If

            ColorCls(hDC_2, lSize, lSize, System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor))
            ' Output order here is xmin, xmax, ymin, ymax. GetControlsZoomBitmap reads the bounds
            ' in the same order.
            prgGlobals.oModSxd(avIndex).GetZoomBounds(zXmin, zXmax, zYmin, zYmax)

            prgGlobals.oModSxd(avIndex).GetCyrazoBounds(CyrazoLeft, CyrazoRight, CyrazoTop, CyrazoBottom, LocalRight, LocalTop)
            ' Pads the drawing bounds by a tenth of their span on every side, then grows them to
            ' contain the current zoom rectangle. Example: x 0..1000 becomes -100..1100; a zoom
            ' reaching x = 1200 then moves the right edge to 1200.
            XRange = System.Math.Abs((CyrazoRight - CyrazoLeft) / 10)
            YRange = System.Math.Abs((CyrazoBottom - CyrazoTop) / 10)
            CyrazoLeft = CyrazoLeft - XRange
            CyrazoRight = CyrazoRight + XRange
            CyrazoTop = CyrazoTop - YRange
            CyrazoBottom = CyrazoBottom + YRange
            If CyrazoLeft > zXmin Then CyrazoLeft = zXmin
            If CyrazoTop > zYmin Then CyrazoTop = zYmin
            If CyrazoRight < zXmax Then CyrazoRight = zXmax
            If CyrazoBottom < zYmax Then CyrazoBottom = zYmax

            z_xMin = CyrazoLeft
            z_yMin = CyrazoTop
            z_xMax = CyrazoRight
            z_yMax = CyrazoBottom
            ' The bitmap is lSize x lSize, so the world rectangle is made square to keep xFactor
            ' equal to yFactor. The shorter span is extended. Example: x -100..1100 and y
            ' -50..550 give y -50..1150.
            If (z_xMax - z_xMin) > (z_yMax - z_yMin) Then
                z_yMax = z_yMin + (z_xMax - z_xMin)
            Else
                z_xMax = z_xMin + (z_yMax - z_yMin)
            End If

            ' Clearing first keeps fHasBitmap False during the render, so the m* methods ignore
            ' drawing calls, and it frees the stale controls bitmap.
            DeleteZoomBitmap()

            ' A zero-width or zero-height rectangle would make the factors below divide by zero,
            ' so the method stops here with no bitmap.
            If z_xMax - z_xMin = 0 Or z_yMax - z_yMin = 0 Then Exit Function
            fIsCreatingBitmap = True

            ' Demo mode is switched off only for the render. If an error occurs, the Err_ handler
            ' restores it because fIsCreatingBitmap is already True.
            fOldDemoMode = prgGlobals.oDim(avIndex).fDemoMode
            prgGlobals.oDim(avIndex).fDemoMode = False
            ' Renders the whole square world rectangle into the lSize by lSize bitmap. Its Boolean
            ' result becomes fHasBitmap.
            fHasBitmap = prgGlobals.oCyrazo(avIndex).PrintTohDC(hDC_2, lSize, lSize, False, 0, 0, z_xMin, z_yMin, z_xMax, z_yMax, 1)
            prgGlobals.oDim(avIndex).fDemoMode = fOldDemoMode

            ' Writes back the padded, zoom-enclosing bounds computed above, not the values read
            ' from GetCyrazoBounds.
            prgGlobals.oModSxd(avIndex).SetCyrazoBounds(CyrazoLeft, CyrazoRight, CyrazoTop, CyrazoBottom, LocalRight, LocalTop)
            fIsCreatingBitmap = False

            ' When the render reported transparent polygons, the cached bitmap is not used:
            ' fHasBitmap is cleared and further rebuilds are blocked.
            If fHasTransparentPolygons = True Then
                LockBitmapDraw = True
                fHasBitmap = False
                Exit Function
            End If

            CreateZoomBitmap = fHasBitmap

            ' The memory DC is bound only after a successful render, so oBMPGraphics draws later
            ' edits onto the same cached pixels, using the bitmap's own scale size.
            MemDC = hDC_2
            oBMPGraphics.ScaleWidth = lSize
            oBMPGraphics.ScaleHeight = lSize
            m_lWidth = lSize
            m_lHeight = lSize

            ' Pixels per world unit. Example: lSize 6000 and the span -100..1100 (1200 units) give
            ' xFactor = yFactor = 5.
            xFactor = m_lWidth / System.Math.Abs((z_xMax - z_xMin))
            yFactor = m_lHeight / System.Math.Abs((z_yMax - z_yMin))

            ' Must come after fHasBitmap is set, because ZoomEqualFactor returns 0 while it is
            ' False.
            ZoomFactorLimit = ZoomEqualFactor(z_xMin, z_yMin, z_xMax, z_yMax)

            ' The controls bitmap uses the same world rectangle and size. Its result does not
            ' affect this function's return value.
            CreateControlsZoomBitmap()

            Exit Function
' Restores demo mode only if it was changed, then discards the bitmap. LockBitmapDraw and the
' hDC_2 allocation are left as they are.
Err_:
            If fIsCreatingBitmap Then
                prgGlobals.oDim(avIndex).fDemoMode = fOldDemoMode
            End If
            fIsCreatingBitmap = False
            DeleteZoomBitmap()

        End If

    End Function

    ''' <summary>
    ''' Renders shape controls into a second bitmap in hDC_4 with the same size and world rectangle
    ''' as hDC_2, so the two can be stretched with identical source coordinates. It requires a prior
    ''' successful CreateZoomBitmap. It returns the PrintTohDC result, or False when
    ''' SelectAllShapeControls returns False or no DC exists.
    ''' </summary>
    Public Function CreateControlsZoomBitmap() As Boolean

        If avIndex Then

            On Error GoTo Err_

            If (m_lWidth = 0) Or (m_lHeight = 0) Or z_xMax = z_xMin Or z_yMax = z_yMin Or MemoryBitmapRectSize = 0 Then Exit Function

            If z_xMax - z_xMin = 0 Or z_yMax - z_yMin = 0 Then Exit Function

            If fHasBitmap = False Then Exit Function

            ' Clearing first zeroes hDC_4 and hBmp_4, so the allocations below always create a
            ' fresh DC and bitmap.
            ClearControlsZoomBitmap()

            Dim lSize As Integer
            Dim fOldDemoMode As Boolean

            Dim fOldAutoRedraw As Boolean

            lSize = MemoryBitmapRectSize
            ' Saved before any change so the Err_ handler can restore AutoRedraw even if the
            ' failure happens before the second save.
            fOldAutoRedraw = prgGlobals.oProp(avIndex).AutoRedraw
            fIsCreatingBitmap = True

            fOldDemoMode = prgGlobals.oDim(avIndex).fDemoMode
            prgGlobals.oDim(avIndex).fDemoMode = False

            If prgGlobals.oCyrazo(avIndex).SelectAllShapeControls() Then

                fDrawControls = True

                If hDC_4 = 0 Then
                    hDC_4 = CreateCompatibleDC(prgGlobals.oBmpScreen(avIndex).hDC)
                End If

                If hBmp_4 = 0 Then
                    hBmp_4 = CreateDIBSectionBitmap(hDC_4, lSize + 1, lSize + 1)
                End If

                ' The bitmap is selected only when it was created; the returned old bitmap is kept
                ' for ClearControlsZoomBitmap to select back.
                If hBmp_4 Then
                    hOldBmp_4 = SelectObject(hDC_4, hBmp_4)
                End If

                If hDC_4 Then

                    ColorCls(hDC_4, lSize, lSize, System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor))

                    fOldAutoRedraw = prgGlobals.oProp(avIndex).AutoRedraw
                    ' AutoRedraw is forced True only for this render and restored right after it.
                    prgGlobals.oProp(avIndex).AutoRedraw = True
                    CreateControlsZoomBitmap = prgGlobals.oCyrazo(avIndex).PrintTohDC(hDC_4, lSize, lSize, True, 0, 0, z_xMin, z_yMin, z_xMax, z_yMax, 1)
                    prgGlobals.oProp(avIndex).AutoRedraw = fOldAutoRedraw

                End If

                ' Runs only after SelectAllShapeControls succeeded, whether or not the DC could be
                ' created.
                prgGlobals.oModSxd(avIndex).EraseSelStr()
                fDrawControls = False

            End If

            prgGlobals.oDim(avIndex).fDemoMode = fOldDemoMode

            fIsCreatingBitmap = False
            Exit Function

' Frees the partial controls bitmap and restores AutoRedraw and demo mode only if the render had
' started changing them.
Err_:
            ClearControlsZoomBitmap()
            If fIsCreatingBitmap Then
                prgGlobals.oProp(avIndex).AutoRedraw = fOldAutoRedraw
                prgGlobals.oDim(avIndex).fDemoMode = fOldDemoMode
            End If
            fDrawControls = False
            fIsCreatingBitmap = False
        End If
    End Function


	''' <summary>
	''' Returns, as a percentage, the smaller ratio of bitmap pixels to view pixels, weighted by the
	''' zoom rectangle's aspect. For the square rectangle from CreateZoomBitmap both aspect weights
	''' are 1. Example: lSize 6000 on a 1200 by 800 view gives FactorX 500 and FactorY 750, so the
	''' result is 500. It returns 0 when the rectangle is degenerate, there is no bitmap, or the
	''' view size is 0.
	''' </summary>
	Private Function ZoomEqualFactor(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single) As Single

		Dim AspectRatioY As Single
		Dim AspectRatioX As Single
		Dim FactorY As Single
		Dim FactorX As Single
		Dim ScaleWidth1 As Integer
		Dim ScaleHeight1 As Integer

		If ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2 Then Exit Function

		If avIndex = 0 Then Exit Function
		If fHasBitmap = False Then Exit Function

		ScaleWidth1 = prgGlobals.oProp(avIndex).ScaleWidth
		ScaleHeight1 = prgGlobals.oProp(avIndex).ScaleHeight

		If ScaleWidth1 = 0 Or ScaleHeight1 = 0 Then Exit Function

		' The longer side gets weight 1 and the shorter side gets its ratio. Example: height/width
		' 0.5 gives AspectRatioX 1 and AspectRatioY 0.5.
		AspectRatioY = (ZoomY2 - ZoomY1) / (ZoomX2 - ZoomX1)
		AspectRatioX = 1 / AspectRatioY
		If AspectRatioY < 1 Then
			AspectRatioX = 1
		Else
			AspectRatioY = 1
		End If
		FactorX = (AspectRatioX * m_lWidth * 100) / ScaleWidth1
		FactorY = (AspectRatioY * m_lHeight * 100) / ScaleHeight1
		If FactorX > FactorY Then
			ZoomEqualFactor = FactorY
		Else
			ZoomEqualFactor = FactorX
		End If

	End Function


	''' <summary>
	''' Draws a picture file into hDC over lWidth + 1 by lHeight + 1 pixels and returns True on
	''' success. A missing file changes nothing and leaves sWMFFile intact. A drawing failure clears
	''' sWMFFile through ByRef, so DrawZoomBitmap then sees an empty name and takes its no-picture
	''' branch.
	''' </summary>
	Private Function Tile(ByRef hDC As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer, ByRef sWMFFile As String) As Boolean

		Dim cBkBitmap As cBackBitmap
		Dim fTiled As Boolean
		Dim crColor As System.Drawing.Color

		If avIndex = 0 Then Exit Function
		If hDC = 0 Then Exit Function

		crColor = System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor)

		If LibFileIO.IsFile(sWMFFile) = True Then
			cBkBitmap = New cBackBitmap

			cBkBitmap.Filename = sWMFFile

			' With no tile picture set, the file is the background picture: the area is cleared
			' first and the picture is placed by its alignment. Otherwise the file is tiled over the
			' whole area.
			If Len(prgGlobals.oProp(avIndex).TilePictureFile) = 0 Then

				ColorCls(hDC, lWidth, lHeight, crColor)

				fTiled = cBkBitmap.DisplayBackground(hDC, 0, 0, lWidth + 1, lHeight + 1, prgGlobals.oProp(avIndex).BackgroundPictureAlignment)
			Else
				fTiled = cBkBitmap.TileArea(hDC, 0, 0, lWidth + 1, lHeight + 1)
			End If

			If fTiled = True Then
				cBkBitmap = Nothing
				Tile = True
			Else
				sWMFFile = vbNullString
				cBkBitmap = Nothing
			End If
		End If

	End Function


	''' <summary>
	''' Fills the rectangle from (0,0) to (lWidth + 1, lHeight + 1) with the device's nearest match
	''' to crColor. FillRect excludes the right and bottom edges, so exactly the lWidth + 1 by
	''' lHeight + 1 bitmaps created in this class are covered. It returns True when FillRect
	''' succeeds. It also sets the DC's background color, which GDI uses for text backgrounds and
	''' hatch gaps.
	''' </summary>
	Private Function ColorCls(ByRef hDC As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer, ByRef crColor As System.Drawing.Color) As Boolean

		Dim rc As Win.RECT
		Dim hBrushOld As Integer
		Dim hNewBrush As Integer
		Dim lr As Integer

		If avIndex = 0 Then Exit Function
		If hDC = 0 Then Exit Function

		hNewBrush = CreateSolidBrush(prgSxd4.GethDCNearestColor(hDC, System.Drawing.ColorTranslator.ToOle(crColor)))

		' The brush is selected back out and deleted before returning, so each call leaves no
		' extra GDI brush behind.
		hBrushOld = SelectObject(hDC, hNewBrush)

		rc.Top = 0
		rc.Left = 0
		rc.Right = lWidth + 1
		rc.Bottom = lHeight + 1
		lr = FillRect(hDC, rc, hNewBrush)
		SelectObject(hDC, hBrushOld)
		DeleteObject(hNewBrush)

		hNewBrush = 0

		If lr Then
			ColorCls = True
		End If

		SetBkColor(hDC, System.Drawing.ColorTranslator.ToOle(crColor))


	End Function


	''' <summary>
	''' Returns how many percent the reference rectangle is of the zoom rectangle, taking the
	''' smaller of the X and Y ratios. The reference is the cache rectangle when a bitmap exists,
	''' and the drawing bounds otherwise. Example: reference 1200 wide and 1200 high, zoom 300 by
	''' 600, gives 400 and 200, so 200. It returns 0 when avIndex is 0 or the zoom has zero width or
	''' height.
	''' </summary>
	Public Function ZoomPercent(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Single
		Dim LeftX As Single
		Dim LeftY As Single
		Dim RightX As Single
		Dim RightY As Single
		Dim ZoomXPercent As Single
		Dim ZoomYPercent As Single

		If avIndex = 0 Then Exit Function
		If ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2 Then
			Exit Function
		End If

		If fHasBitmap = False Then
			Dim CyrazoBottom As Single
			Dim CyrazoTop As Single
			Dim CyrazoLeft As Single
			Dim CyrazoRight As Single
			Dim LocalRight As Single
			Dim LocalTop As Single

			prgGlobals.oModSxd(avIndex).GetCyrazoBounds(CyrazoLeft, CyrazoRight, CyrazoTop, CyrazoBottom, LocalRight, LocalTop)
			LeftX = CyrazoLeft
			LeftY = CyrazoTop
			RightX = CyrazoRight
			RightY = CyrazoBottom
		Else
			LeftX = z_xMin
			LeftY = z_yMin
			RightX = z_xMax
			RightY = z_yMax
		End If

		ZoomXPercent = 100 * (RightX - LeftX) / (ZoomX2 - ZoomX1)
		ZoomYPercent = 100 * (RightY - LeftY) / (ZoomY2 - ZoomY1)

		If ZoomXPercent > ZoomYPercent Then
			ZoomPercent = ZoomYPercent
		Else
			ZoomPercent = ZoomXPercent
		End If

	End Function

	''' <summary>
	''' Adjusts the zoom rectangle in place so that its aspect matches the view's ScaleWidth to
	''' ScaleHeight, by extending ZoomX2 or ZoomY2. Example: a 1200 by 800 view and zoom 0..100 by
	''' 0..100 give scales 12 and 8; the smaller, 8, is kept, so ZoomX2 becomes 150 and ZoomY2 stays
	''' 100. With On Error Resume Next, a failing statement is skipped and the remaining ones still
	''' run.
	''' </summary>
	Private Sub ZoomRange(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single)

		Dim SlopeX1 As Single
		Dim SlopeY1 As Single

		Dim ScaleWidth As Single
		Dim ScaleHeight As Single

		Dim Slope1 As Single
		Dim ZoomScale1 As Single
		Dim ScaleSlopeY1 As Single
		Dim ScaleSlopeX1 As Single

		Dim ScaleWidth1 As Integer
		Dim ScaleHeight1 As Integer

		On Error Resume Next

		If ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2 Then Exit Sub
		ScaleWidth1 = prgGlobals.oProp(avIndex).ScaleWidth
		ScaleHeight1 = prgGlobals.oProp(avIndex).ScaleHeight
		LibMath.SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

		ScaleWidth = ScaleWidth1
		ScaleHeight = ScaleHeight1

		Slope1 = ScaleWidth / (ZoomX2 - ZoomX1)

		ZoomScale1 = ScaleHeight / (ZoomY2 - ZoomY1)

		If Slope1 < ZoomScale1 Then
			ZoomScale1 = Slope1
		End If

		SlopeX1 = ScaleWidth / ((ZoomX2 - ZoomX1) * ZoomScale1)
		SlopeY1 = ScaleHeight / ((ZoomY2 - ZoomY1) * ZoomScale1)

		ScaleSlopeY1 = (ZoomY2 - ZoomY1) * SlopeY1
		ZoomY2 = ZoomY1 + ScaleSlopeY1
		ScaleSlopeX1 = (ZoomX2 - ZoomX1) * SlopeX1
		ZoomX2 = ZoomX1 + ScaleSlopeX1

		LibMath.SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

	End Sub

	''' <summary>
	''' Runs ZoomRange on the caller's bounds, then returns the source-size terms DrawZoomBitmap
	''' needs. SlopeX and SlopeY give the aspect, with 1 on the longer side. ZoomScale is 1000 times
	''' the smaller ratio of cache span to zoom span. Example: cache span 1200 and adjusted zoom 150
	''' by 100 give fTemp1 8000 and fTemp2 12000, so ZoomScale 8000, SlopeX 1 and SlopeY about
	''' 0.667.
	''' </summary>
	Private Function CalcZoomFactor(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single, ByRef ZoomScale As Double, ByRef SlopeX As Single, ByRef SlopeY As Single) As Boolean

		Dim fTemp1 As Double
		Dim Slope1 As Single
		Dim fTemp2 As Double

		If avIndex = 0 Then Exit Function

		If ZoomX2 = ZoomX1 Or ZoomY2 = ZoomY1 Then Exit Function
		If z_xMax = z_xMin Or z_yMax = z_yMin Then Exit Function

		ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

		Slope1 = (ZoomY2 - ZoomY1) / (ZoomX2 - ZoomX1)

		SlopeY = Slope1
		SlopeX = 1 / Slope1

		If Slope1 < 1 Then
			SlopeX = 1
		Else
			SlopeY = 1
		End If


		fTemp1 = 1000 * (z_xMax - z_xMin) / (ZoomX2 - ZoomX1)

		fTemp2 = 1000 * (z_yMax - z_yMin) / (ZoomY2 - ZoomY1)

		If fTemp1 > fTemp2 Then
			ZoomScale = fTemp2
		Else
			ZoomScale = fTemp1
		End If

		Return True

	End Function

	''' <summary>
	''' Draws the controls bitmap instead of the main cache. It temporarily points hDC_2 at hDC_4,
	''' so DrawZoomBitmap stretches from it with the same mapping, then restores hDC_2. It needs
	''' hDC_4 from CreateControlsZoomBitmap and a zoom rectangle that is not all zeros.
	''' </summary>
	Public Function GetControlsZoomBitmap(ByRef hDest As Integer) As Boolean

		Dim lOldScaleWidth As Integer
		Dim lOldScaleHeight As Integer

		Dim ZoomX1 As Single
		Dim ZoomX2 As Single
		Dim ZoomY1 As Single
		Dim ZoomY2 As Single

		Dim lhDC As Integer

		If avIndex = 0 Then Exit Function
		If fHasBitmap = False Then Exit Function
		If hDest = 0 Then Exit Function
		If hDC_4 = 0 Then Exit Function

		prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomX1, ZoomX2, ZoomY1, ZoomY2)
		If ZoomX1 = 0 And ZoomX2 = 0 And ZoomY1 = 0 And ZoomY2 = 0 Then Exit Function

		lOldScaleWidth = prgGlobals.oProp(avIndex).ScaleWidth
		lOldScaleHeight = prgGlobals.oProp(avIndex).ScaleHeight

		' The bounds are fitted to the view here. DrawZoomBitmap fits them again, but since they
		' already match the view's aspect, that second scaling uses factors of 1.
		ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

		' The real cache DC is saved and restored after the call, so later drawing still targets
		' the main bitmap.
		lhDC = hDC_2
		hDC_2 = hDC_4

        If DrawZoomBitmap(hDest, Left, Top, lOldScaleWidth, lOldScaleHeight, ZoomX1, ZoomY1, ZoomX2, ZoomY2, 8913094) = True Then
			GetControlsZoomBitmap = True
		End If

		hDC_2 = lhDC

	End Function

	''' <summary>
	''' Releases the controls bitmap in GDI order: select the old bitmap back, delete the bitmap,
	''' delete the DC. The handles are then zeroed so a repeated call does nothing and
	''' CreateControlsZoomBitmap allocates anew.
	''' </summary>
	Public Sub ClearControlsZoomBitmap()

		If hDC_4 Then
			SelectObject(hDC_4, hOldBmp_4)
			DeleteObject(hBmp_4)
			DeleteDC(hDC_4)
			hDC_4 = 0
			hOldBmp_4 = 0
			hBmp_4 = 0
		End If

	End Sub


    ''' <summary>
    ''' Set True around oBMPGraphics.mFillPolygon, through the oZoomBitmap held by
    ''' prgGlobals.oBmpScreen(avIndex), and reset to False afterwards.
    ''' </summary>
    Public m_ZoomBitmap As Boolean

	''' <summary>
	''' hDC_1 is the view-sized staging bitmap that DrawZoomBitmap composes and then copies to the
	''' destination. hDC_2 holds the cache, hDC_3 is ClearZoomBitmap's scratch fill, and hDC_4 holds
	''' the controls.
	''' </summary>
	Private hDC_1 As Integer
	Private hBmp_1 As Integer
	Private hOldBmp_1 As Integer

	Private hDC_2 As Integer
	Private hBmp_2 As Integer
	Private hOldBmp_2 As Integer
	Private hBmpSize_2 As Integer

	Private hDC_3 As Integer
	Private hBmp_3 As Integer
	Private hOldBmp_3 As Integer

	Private hDC_4 As Integer
	Private hBmp_4 As Integer
	Private hOldBmp_4 As Integer

	''' <summary>
	''' Last sizes used for hDC_1 and hDC_3; a mismatch triggers recreation of that bitmap.
	''' </summary>
	Private lOldScaleWidth1 As Integer
	Private lOldScaleHeight1 As Integer
	Private lOldScaleWidth3 As Integer
	Private lOldScaleHeight3 As Integer

	Private Const DIB_PAL_COLORS As Short = 1
	Private Const DIB_PAL_INDICES As Short = 2
	Private Const DIB_PAL_LOGINDICES As Short = 4
	Private Const DIB_PAL_PHYSINDICES As Short = 2
	Private Const DIB_RGB_COLORS As Short = 0
	Private Const SRCCOPY As Integer = 13369376

    ''' <summary>
    ''' Composes the view in hDC_1: clears it to BackColor, draws the tile or background picture
    ''' when one is named, then stretches the zoom rectangle's part of hDC_2 over it with dwRrop.
    ''' The result is copied to hDC1 at lLeft, lTop. It returns True only when the final copy
    ''' succeeds. The zoom bounds are ByVal, so the adjustments made by CalcZoomFactor stay local.
    ''' </summary>
    Public Function DrawZoomBitmap(ByRef hDC1 As Integer, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lScaleWidth As Integer, ByRef lScaleHeight As Integer, ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single, Optional ByVal dwRrop As Integer = SRCCOPY) As Boolean

        Dim X As Integer
        Dim Y As Integer
        Dim Scale As Double
        Dim Slope As Single
        Dim SlopeY As Single
        Dim bg_r As Single
        Dim sFile As String

        Dim PercentTransparent As Integer

        Dim i As modUpgradeFunctions.POINTAPI

        If avIndex Then
            If fHasBitmap Then
                If prgGlobals.oProp(avIndex).BackBitmapDrawingOn = True Then
                    If LockBitmapDraw = False Then
                        If hDC_2 Then

                            ' TilePictureFile takes precedence over BackgroundPictureFile.
                            If Len(prgGlobals.oProp(avIndex).TilePictureFile) Then
                                sFile = prgGlobals.oProp(avIndex).TilePictureFile
                            ElseIf Len(prgGlobals.oProp(avIndex).BackgroundPictureFile) Then
                                sFile = prgGlobals.oProp(avIndex).BackgroundPictureFile
                            End If

                            If m_lWidth <> 0 And m_lHeight <> 0 And ZoomX2 <> ZoomX1 And ZoomY2 <> ZoomY1 And z_xMax <> z_xMin And z_yMax <> z_yMin And hDC1 Then
                                If CalcZoomFactor(ZoomX1, ZoomY1, ZoomX2, ZoomY2, Scale, Slope, SlopeY) Then
                                    ' Source origin in cache pixels, computed from the bounds
                                    ' already adjusted by CalcZoomFactor. With cache x -100..1100
                                    ' and factor 5, ZoomX1 = 0 gives X = 500. For the bottom-left
                                    ' origin, GetY(ZoomY2) is the zoom rectangle's top row.
                                    X = GetX(ZoomX1)
                                    Y = GetY(ZoomY2)
                                    ' The staging bitmap matches the destination size plus one
                                    ' pixel and is recreated only when lScaleWidth or lScaleHeight
                                    ' changes.
                                    If hDC_1 = 0 Then
                                        hDC_1 = CreateCompatibleDC(prgGlobals.oBmpScreen(avIndex).hDC)
                                        hBmp_1 = CreateDIBSectionBitmap(hDC_1, lScaleWidth + 1, lScaleHeight + 1)
                                        hOldBmp_1 = SelectObject(hDC_1, hBmp_1)
                                        lOldScaleWidth1 = lScaleWidth
                                        lOldScaleHeight1 = lScaleHeight

                                    Else
                                        If hBmp_1 Then
                                            If lOldScaleWidth1 <> lScaleWidth Or lOldScaleHeight1 <> lScaleHeight Then
                                                SelectObject(hDC_1, hOldBmp_1)
                                                DeleteObject(hBmp_1)
                                                hBmp_1 = CreateDIBSectionBitmap(hDC_1, lScaleWidth + 1, lScaleHeight + 1)
                                                hOldBmp_1 = SelectObject(hDC_1, hBmp_1)
                                                lOldScaleWidth1 = lScaleWidth
                                                lOldScaleHeight1 = lScaleHeight
                                            End If
                                        End If
                                    End If

                                    If hDC_1 Then
                                        If hBmp_1 Then

                                            ColorCls(hDC_1, lScaleWidth, lScaleHeight, System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor))

                                            If Len(sFile) Then
                                                ' Tile may clear sFile when drawing the picture
                                                ' fails, which changes the branch chosen below.
                                                Tile(hDC_1, lScaleWidth, lScaleHeight, sFile)
                                            End If

                                            bg_r = 100

                                            ' The stretch mode depends on whether BackColor is
                                            ' exactly black, exactly white, or any other color.
                                            If prgGlobals.oProp(avIndex).BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then
                                                SetStretchBltMode(hDC_1, 2)
                                            ElseIf prgGlobals.oProp(avIndex).BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) Then
                                                SetStretchBltMode(hDC_1, 1)
                                            Else
                                                SetStretchBltMode(hDC_1, 4)
                                            End If

                                            SetBrushOrgEx(hDC_1, 0, 0, i)

                                            ' Source size in cache pixels. Example: SlopeX 1,
                                            ' m_lWidth 6000 and Scale 8000 give 750, which equals
                                            ' 150 world units times factor 5; SlopeY about 0.667
                                            ' gives 500 for 100 units.
                                            If StretchBlt(hDC_1, 0, 0, lScaleWidth, lScaleHeight, hDC_2, X, Y, CInt(Slope * m_lWidth * 1000 / Scale), CInt(SlopeY * m_lHeight * 1000 / Scale), dwRrop) = 1 Then

                                                ' When a picture file is still named, the staging
                                                ' bitmap is copied with the fixed raster code
                                                ' 8913094 rather than dwRrop.
                                                If Len(sFile) Then
                                                    If BitBlt(hDC1, lLeft, lTop, lScaleWidth, lScaleHeight, hDC_1, 0, 0, 8913094) = 1 Then
                                                        DrawZoomBitmap = True
                                                    End If

                                                ElseIf bg_r Then

                                                    If bg_r <> 0 And bg_r <> 100 Then
                                                        PercentTransparent = bg_r / 100 * 255
                                                        If AlphaBlend(hDC1, lLeft, lTop, lScaleWidth, lScaleHeight, hDC_1, lLeft, lTop, lScaleWidth, lScaleHeight, PercentTransparent * 65536) = 1 Then
                                                            DrawZoomBitmap = True
                                                        ElseIf BitBlt(hDC1, lLeft, lTop, lScaleWidth, lScaleHeight, hDC_1, 0, 0, dwRrop) = 1 Then
                                                            DrawZoomBitmap = True
                                                        End If
                                                    Else
                                                        If BitBlt(hDC1, lLeft, lTop, lScaleWidth, lScaleHeight, hDC_1, 0, 0, dwRrop) = 1 Then
                                                            DrawZoomBitmap = True
                                                        End If
                                                    End If
                                                Else
                                                    If BitBlt(hDC1, lLeft, lTop, lScaleWidth, lScaleHeight, hDC_1, 0, 0, dwRrop) = 1 Then
                                                        DrawZoomBitmap = True
                                                    End If
                                                End If
                                            End If

                                        End If
                                    End If

                                End If
                            End If

                            Exit Function

                        End If

                    End If
                End If

            End If
        End If

    End Function


    ''' <summary>
    ''' Blanks the area of the cache bitmap under a zoom rectangle. A scratch bitmap in hDC_3 is
    ''' filled with BackColor and copied into hDC_2 at the rectangle's pixel position, so later
    ''' DrawZoomBitmap calls show that area empty. It returns True when that copy succeeds.
    ''' </summary>
    Public Function ClearZoomBitmap(ByRef hDC1 As Integer, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lScaleWidth As Integer, ByRef lScaleHeight As Integer, ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Boolean

        Dim X As Integer
        Dim Y As Integer
        Dim Scale As Double
        Dim Slope As Single
        Dim SlopeY As Single
        Dim lScaleWidthOld As Integer
        Dim lScaleHeightOld As Integer

        Dim lWidth As Integer
        Dim lHeight As Integer

        If avIndex = 0 Then Exit Function
        If fHasBitmap = False Then Exit Function
        If (m_lWidth = 0) Or (m_lHeight = 0) Or ZoomX2 = ZoomX1 Or ZoomY2 = ZoomY1 Then Exit Function
        If z_xMax = z_xMin Or z_yMax = z_yMin Then Exit Function
        If hDC_2 = 0 Then Exit Function
        If hDC1 = 0 Then Exit Function

        lScaleWidthOld = prgGlobals.oProp(avIndex).ScaleWidth
        lScaleHeightOld = prgGlobals.oProp(avIndex).ScaleHeight
        If CalcZoomFactor(ZoomX1, ZoomY1, ZoomX2, ZoomY2, Scale, Slope, SlopeY) Then

            X = GetX(ZoomX1)
            Y = GetY(ZoomY2)

            ' The staging bitmap is rebuilt on every call at the document's current scale size and
            ' then cleared.
            If hDC_1 = 0 Then
                hDC_1 = CreateCompatibleDC(prgGlobals.oBmpScreen(avIndex).hDC)
                hBmp_1 = CreateDIBSectionBitmap(hDC_1, lScaleWidthOld + 1, lScaleHeightOld + 1)
                hOldBmp_1 = SelectObject(hDC_1, hBmp_1)


            Else
                If hBmp_1 Then
                    SelectObject(hDC_1, hOldBmp_1)
                    DeleteObject(hBmp_1)
                    hBmp_1 = CreateDIBSectionBitmap(hDC_1, lScaleWidthOld + 1, lScaleHeightOld + 1)
                    hOldBmp_1 = SelectObject(hDC_1, hBmp_1)

                End If
            End If

            If hDC_1 Then
                If hBmp_1 Then

                    ColorCls(hDC_1, lScaleWidthOld, lScaleHeightOld, System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor))

                    ' Pixel size of the adjusted zoom rectangle. Example: cache x -100..1100 with
                    ' factor 5 and zoom x 0..150 give X = 500 and GetX(150) = 1250, so lWidth =
                    ' 750.
                    lWidth = Math.Abs(X - GetX(ZoomX2))
                    lHeight = Math.Abs(Y - GetY(ZoomY1))
                    ' The scratch bitmap is created at the area's size and recreated only when
                    ' that size changes.
                    If hDC_3 = 0 Then

                        hDC_3 = CreateCompatibleDC(prgGlobals.oBmpScreen(avIndex).hDC)
                        hBmp_3 = CreateDIBSectionBitmap(hDC_3, lWidth + 1, lHeight + 1)
                        hOldBmp_3 = SelectObject(hDC_3, hBmp_3)

                        lOldScaleWidth3 = lWidth
                        lOldScaleHeight3 = lHeight


                    Else
                        If hBmp_3 Then
                            If lOldScaleWidth3 <> lWidth Or lOldScaleHeight3 <> lHeight Then
                                SelectObject(hDC_3, hOldBmp_3)
                                DeleteObject(hBmp_3)
                                hBmp_3 = CreateDIBSectionBitmap(hDC_3, lWidth + 1, lHeight + 1)
                                hOldBmp_3 = SelectObject(hDC_3, hBmp_3)

                                lOldScaleWidth3 = lWidth
                                lOldScaleHeight3 = lHeight
                            End If
                        End If
                    End If

                    If hDC_3 Then
                        If hBmp_3 Then

                            ColorCls(hDC_3, lWidth, lHeight, System.Drawing.ColorTranslator.FromOle(prgGlobals.oProp(avIndex).BackColor))

                            If BitBlt(hDC_2, X, Y, lWidth, lHeight, hDC_3, 0, 0, SRCCOPY) = 1 Then
                                ClearZoomBitmap = True
                            End If


                        End If

                    End If

                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns a GDI region for the current zoom rectangle in cache pixels, or 0. The caller owns
    ''' the region and must delete it, as the m* methods do.
    ''' </summary>
    Public Function CurrentZoomBitmapRegion() As Integer

        Dim ZoomY1 As Single
        Dim ZoomY2 As Single
        Dim ZoomX1 As Single
        Dim ZoomX2 As Single

        If avIndex Then
            ' The local names differ from GetZoomBounds's output order (xmin, xmax, ymin, ymax).
            ' Passing them as ZoomX1, ZoomX2, ZoomY1, ZoomY2 hands ZoomBitmapClipRegion its
            ' expected x1, y1, x2, y2 order.
            prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
            CurrentZoomBitmapRegion = ZoomBitmapClipRegion(ZoomX1, ZoomX2, ZoomY1, ZoomY2)

        End If

    End Function
    ''' <summary>
    ''' Fits the rectangle to the view with ZoomRange, maps its corners to cache pixels and builds a
    ''' rectangular region from them. It returns 0 when there is no bitmap size or either rectangle
    ''' is degenerate.
    ''' </summary>
    Public Function ZoomBitmapClipRegion(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single) As Integer
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer

        If avIndex Then
            If (m_lWidth = 0) Or (m_lHeight = 0) Or ZoomX2 = ZoomX1 Or ZoomY2 = ZoomY1 Then
                Exit Function
            End If

            If z_xMax = z_xMin Or z_yMax = z_yMin Then Exit Function

            ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

            X1 = GetX(ZoomX1)
            Y1 = GetY(ZoomY1)
            X2 = GetX(ZoomX2)
            Y2 = GetY(ZoomY2)

            ' Y2 goes first because, with the bottom-left origin, the higher world Y maps to the
            ' smaller pixel row.
            ZoomBitmapClipRegion = LibApi.CreateRectRgn(X1, Y2, X2, Y1)

        End If
    End Function

    Public Function CurrentZoomBitmapRect(ByRef xl1 As Integer, ByRef yl1 As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer) As Boolean

        Dim ZoomY1 As Single
        Dim ZoomY2 As Single
        Dim ZoomX1 As Single
        Dim ZoomX2 As Single

        If avIndex Then
            ' Same reordering as in CurrentZoomBitmapRegion: the arguments arrive at
            ' ZoomBitmapRect as x1, y1, x2, y2.
            prgGlobals.oModSxd(avIndex).GetZoomBounds(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
            CurrentZoomBitmapRect = ZoomBitmapRect(ZoomX1, ZoomX2, ZoomY1, ZoomY2, xl1, yl1, lWidth, lHeight)
        End If

    End Function

    ''' <summary>
    ''' Writes the pixel position of ZoomX1 and ZoomY1 and the absolute pixel width and height of
    ''' the fitted rectangle, then returns True. On a failed guard it returns False and leaves the
    ''' outputs unchanged.
    ''' </summary>
    Public Function ZoomBitmapRect(ByVal ZoomX1 As Single, ByVal ZoomY1 As Single, ByVal ZoomX2 As Single, ByVal ZoomY2 As Single, ByRef xl1 As Integer, ByRef yl1 As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer) As Boolean
        If avIndex Then
            If (m_lWidth = 0) Or (m_lHeight = 0) Or ZoomX2 = ZoomX1 Or ZoomY2 = ZoomY1 Then
                Exit Function
            End If
            If z_xMax = z_xMin Or z_yMax = z_yMin Then Exit Function
            ZoomRange(ZoomX1, ZoomY1, ZoomX2, ZoomY2)

            xl1 = GetX(ZoomX1)
            yl1 = GetY(ZoomY1)
            lWidth = Math.Abs(xl1 - GetX(ZoomX2))
            lHeight = Math.Abs(yl1 - GetY(ZoomY2))

            ZoomBitmapRect = True

        End If
    End Function

	''' <summary>
	''' Pixel column is the distance from z_xMin times xFactor, rounded to Integer. Example: z_xMin
	''' -100 and factor 5 map x = 0 to 500. Because of Abs, points left of z_xMin also give positive
	''' columns. Any error, such as an overflow, makes the result 0.
	''' </summary>
	Public Function GetX(ByVal X As Single) As Integer
		On Error GoTo Err_
		GetX = Math.Abs((z_xMin - X)) * xFactor
Err_:

	End Function
	''' <summary>
	''' With OriginTopLeft, rows count down from z_yMin; otherwise they count from z_yMax, so higher
	''' world Y gives smaller rows. It returns 0 when avIndex is 0 or an error occurs.
	''' </summary>
	Public Function GetY(ByVal Y As Single) As Integer
		On Error GoTo Err_
		If avIndex Then
			If prgGlobals.oProp(avIndex).OriginTopLeft = True Then
				GetY = Math.Abs((z_yMin - Y)) * yFactor
			Else
				GetY = Math.Abs((z_yMax - Y)) * yFactor
			End If
		End If

Err_:

	End Function

	''' <summary>
	''' Converts a world length to pixels by mapping both ends of a segment starting at z_yMin.
	''' Example: factor 5 and aLength 100 give 500.
	''' </summary>
	Public Function GetHeight(ByVal aLength As Single) As Integer

		Dim iY1 As Integer
		Dim iY2 As Integer

		iY1 = GetY(z_yMin)
		iY2 = GetY(z_yMin + aLength)
		GetHeight = Math.Abs(iY1 - iY2)

	End Function

	''' <summary>
	''' Same as GetHeight, but along X with xFactor.
	''' </summary>
	Public Function GetWidth(ByVal aLength As Single) As Integer

		Dim iX1 As Integer
		Dim iX2 As Integer

		iX1 = GetX(z_xMin)
		iX2 = GetX(z_xMin + aLength)
		GetWidth = Math.Abs(iX1 - iX2)

	End Function

	''' <summary>
	''' Draws an arc onto the cache bitmap through oBMPGraphics, but only when all of these hold:
	''' the document is not loading, a bitmap exists, DrawMode is not 10, the crosshair is off, no
	''' rebuild or pause is active, no document or vector-text recorder is on, and atr &gt;= 0.
	''' Otherwise it returns False. fIsSel is ByRef here, so the caller's flag is also set to False.
	''' </summary>
	Public Function mArc(ByVal xc As Integer, ByVal yc As Integer, ByVal xStart As Integer, ByVal yStart As Integer, ByVal r As Integer, ByVal eStartAngle As Single, ByVal eEndAngle As Single, ByRef atr As Short, ByRef fIsSel As Boolean) As Boolean

		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								fIsSel = False
								mArc = oBMPGraphics.mArc(xc, yc, xStart, yStart, r, eStartAngle, eEndAngle, atr, fIsSel)
							End If
						End If
					End If
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Same gates as mArc. fIsSel is ByVal, so forcing it False affects only the value passed on.
	''' </summary>
	Public Function mLine(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByRef atr As Short, ByVal fIsSel As Boolean) As Boolean

		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								fIsSel = False
								mLine = oBMPGraphics.mLine(X1, Y1, X2, Y2, atr, fIsSel)
							End If
						End If
					End If
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Same gates as mArc, for a single point.
	''' </summary>
	Public Function mPSet(ByVal X1 As Integer, ByVal Y1 As Integer, ByRef atr As Short, ByVal fIsSel As Boolean) As Boolean
		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								fIsSel = False
								mPSet = oBMPGraphics.mPSet(X1, Y1, atr, fIsSel)
							End If
						End If
					End If
				End If
			End If
		End If
	End Function

    ''' <summary>
    ''' Besides the common gates, this method also skips drawing while the shape recorder is on,
    ''' while writing to SVG, or when shBrdClr is negative. While a small zoom is drawn and erase is
    ''' off, output is clipped to the current zoom rectangle. The DC is saved, the region selected,
    ''' then the region deleted and the DC restored.
    ''' </summary>
    Public Function mFillPolygon(ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef nCount As Integer, ByRef mFillType As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByVal shBrdStyle As Short, ByVal fIsSel As Boolean, ByRef fToDel As Boolean, ByRef sKey As String) As Boolean

        Dim iTmp As Integer
        Dim hOldRgn As Integer

        If avIndex = 0 Then Exit Function
        If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
        If fHasBitmap Then
            If DrawMode <> 10 Then
                If prgGlobals.oDim(avIndex).CrossHairOn = False Then
                    If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
                        If Not (prgGlobals.oDim(avIndex).ShapeRecorderOn Or prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
                            If Not prgGlobals.oDim(avIndex).WriteToSVG Then
                                If shBrdClr >= 0 Then

                                    fIsSel = False

                                    prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = True

                                    If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
                                        hOldRgn = CurrentZoomBitmapRegion()
                                        iTmp = SaveDC(MemDC)
                                        ' SelectClipRgn keeps its own copy of the region, so the
                                        ' region handle can be deleted after drawing.
                                        SelectClipRgn(MemDC, hOldRgn)
                                    End If

                                    mFillPolygon = oBMPGraphics.mFillPolygon(lpPointX, lpPointY, nCount, mFillType, ShapeType, shBrdClr, lBrdWidth, shBrdStyle, fIsSel, fToDel, sKey)
                                    ' The condition is evaluated again and must give the same
                                    ' result as before drawing, so that the DC saved above is
                                    ' restored and the region freed.
                                    If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
                                        DeleteObject(hOldRgn)
                                        RestoreDC(MemDC, iTmp)
                                    End If
                                    prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

	''' <summary>
	''' Same gates and small-zoom clipping as mFillPolygon, but gated on atr rather than shBrdClr,
	''' with no shape-recorder or SVG check and no m_ZoomBitmap flag.
	''' </summary>
	Public Function mText(ByRef sText As String, ByRef sFontName As String, ByRef xPos As Integer, ByRef yPos As Integer, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef lTxtEscapement As Integer, ByRef lTxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByVal atr As Short, ByVal ClrIndex As Short, ByVal fIsSel As Boolean, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer) As Boolean

		Dim iTmp As Integer
		Dim hOldRgn As Integer

		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									hOldRgn = CurrentZoomBitmapRegion()
									iTmp = SaveDC(MemDC)
									SelectClipRgn(MemDC, hOldRgn)
								End If
								fIsSel = False
								mText = oBMPGraphics.mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, atr, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									DeleteObject(hOldRgn)
									RestoreDC(MemDC, iTmp)
								End If
							End If
						End If
					End If
				End If
			End If
		End If

	End Function

	''' <summary>
	''' Like mText, but it also skips drawing while the shape recorder is on.
	''' </summary>
	Public Function mVectorText(ByRef sText As String, ByRef sFontName As String, ByRef sngTxtHeight As Single, ByRef xt2(,) As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef atr As Short, ByVal fIsSel As Boolean, ByRef wFormat As Integer, ByRef param As Short) As Boolean

		Dim iTmp As Integer
		Dim hOldRgn As Integer

		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).ShapeRecorderOn Or prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									hOldRgn = CurrentZoomBitmapRegion()
									iTmp = SaveDC(MemDC)
									SelectClipRgn(MemDC, hOldRgn)
								End If
								fIsSel = False
								mVectorText = oBMPGraphics.mVectorText(sText, sFontName, sngTxtHeight, xt2, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, atr, fIsSel, wFormat, param)
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									DeleteObject(hOldRgn)
									RestoreDC(MemDC, iTmp)
								End If
							End If
						End If
					End If
				End If
			End If
		End If

	End Function


	''' <summary>
	''' Same gates as mLine, with no clipping to the zoom rectangle.
	''' </summary>
	Public Function mPlayWidthLine(ByRef xV() As Integer, ByRef yV() As Integer, ByRef atr As Short, ByRef iPaxos As Short, ByVal fIsSel As Boolean) As Boolean
		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								fIsSel = False
								mPlayWidthLine = oBMPGraphics.mPlayWidthLine(xV, yV, atr, iPaxos, fIsSel)
							End If
						End If
					End If
				End If
			End If
		End If
	End Function


	''' <summary>
	''' Same gates as mText, including clipping to the current zoom rectangle for small zooms.
	''' </summary>
	Public Function mNoFilledCircle(ByVal xc As Integer, ByVal yc As Integer, ByVal r As Integer, ByRef atr As Short, ByVal fIsSel As Boolean) As Boolean

		Dim iTmp As Integer
		Dim hOldRgn As Integer

		If avIndex = 0 Then Exit Function
		If prgGlobals.oDim(avIndex).Loading = True Then Exit Function
		If fHasBitmap Then
			If DrawMode <> 10 Then
				If prgGlobals.oDim(avIndex).CrossHairOn = False Then
					If Not (fIsCreatingBitmap Or PauseBitmapDraw) Then
						If Not (prgGlobals.oDim(avIndex).DocumentRecorderOn Or prgGlobals.oDim(avIndex).VectorTextRecorderOn) Then
							If atr >= 0 Then
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									hOldRgn = CurrentZoomBitmapRegion()
									iTmp = SaveDC(MemDC)
									SelectClipRgn(MemDC, hOldRgn)
								End If
								fIsSel = False
								mNoFilledCircle = oBMPGraphics.mNoFilledCircle(xc, yc, r, atr, fIsSel)
								If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True And prgGlobals.oModSxd(avIndex).GetEraseOn() = 0 Then
									DeleteObject(hOldRgn)
									RestoreDC(MemDC, iTmp)
								End If
							End If
						End If
					End If
				End If
			End If
		End If

	End Function

    ''' <summary>
    ''' oBMPGraphics must be created first, because the avIndex, MemDC, Left, Top and DrawMode
    ''' setters use it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        oBMPGraphics = New cGraphics
        If prgSxd4.IsTablet Then
            MemoryBitmapRectSize = 3000
        Else
            MemoryBitmapRectSize = 6000
        End If
        MaxHandles = 300

    End Sub

    ''' <summary>
    ''' Frees each of the four memory DC and bitmap pairs that exists, selecting the original bitmap
    ''' back before deleting. It runs only when the object is finalized, so these GDI handles stay
    ''' allocated until garbage collection.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        oBMPGraphics = Nothing

        If hDC_1 Then
            SelectObject(hDC_1, hOldBmp_1)
            DeleteObject(hBmp_1)
            DeleteDC(hDC_1)
        End If

        If hDC_2 Then
            SelectObject(hDC_2, hOldBmp_2)
            DeleteObject(hBmp_2)
            DeleteDC(hDC_2)
        End If

        If hDC_3 Then
            SelectObject(hDC_3, hOldBmp_3)
            DeleteObject(hBmp_3)
            DeleteDC(hDC_3)
        End If

        If hDC_4 Then
            SelectObject(hDC_4, hOldBmp_4)
            DeleteObject(hBmp_4)
            DeleteDC(hDC_4)
        End If

    End Sub

	''' <summary>
	''' True only when the main cache exists and a controls DC is present, which is what
	''' GetControlsZoomBitmap needs.
	''' </summary>
	Public Function HasControlsBackBitmap() As Boolean
        If fHasBitmap Then
            If hDC_4 Then
                HasControlsBackBitmap = True

            End If
        End If
    End Function
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
End Class
